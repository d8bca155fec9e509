Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' The medicines ordered for inpatients on the ward (the doctor's orders), read by the prints
    ''' as PrescDate, ItemCode, MedicineName, Dosage, UOM, MultipleFreq, Frequency, Route, Period,
    ''' PeriodTypeDesc, Total_Qty, Status (1 Stop, 2 Continue, 3 Stop after course, 4 Stat and
    ''' continue, 5 Stat) and Presctype ('Post-Op' for the post-operative orders).
    ''' </summary>
    Public Class IPPrescriptionBLL

        Private Const PrescriptionColumns As String = "SELECT P.IPP_SLNO, P.OPN_KEY, P.IP_NO, P.PrescDate, P.itemslno, P.ItemCode, P.MedicineName, P.Dosage, P.UOM, " &
                                                      "P.MultipleFreq, P.Frequency, P.Route, P.Period, P.PeriodTypeDesc, P.Total_Qty, P.Status, P.Presctype " &
                                                      "FROM IP_PRESCRIPTION P JOIN IP_CONSULTATION C ON C.OPN_KEY = P.OPN_KEY "

#Region "Methods"
        ''' <summary>
        ''' The medicines ordered on the admission between two days (dd/MM/yyyy, both included), in
        ''' the order they were ordered; none when a day is not such a date.
        ''' </summary>
        Public Function LoadLastPrescriptions(ByVal strPtNo As String, ByVal strIPNo As String, ByVal strFromDate As String, ByVal strToDate As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable(PrescriptionColumns & "WHERE P.IP_NO = @p1 AND C.PT_NO = @p0 AND date(P.PrescDate) BETWEEN NULLIF(@p2, '') AND @p3 " &
                                      "ORDER BY P.PrescDate, P.itemslno", strPtNo & "", strIPNo & "", DatabaseManager.ToSqlDate(strFromDate), DatabaseManager.ToSqlDate(strToDate))
        End Function

        ''' <summary>
        ''' The dosage lines of the ordered medicines taken at several times, of one consultation
        ''' or, with lngOpnKey 0, of the whole admission. The prints read them by position: 3 dose,
        ''' 5 time of the dose, 7 frequency; and by name: ItemCode, Dose.
        ''' </summary>
        Public Function LoadMultiDosage(ByVal lngOpnKey As Long, ByVal strIPNo As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT IMD_SLNO, OPN_KEY, ItemCode, Dose, IP_NO, DoseTime, LINE_NO, Frequency FROM IP_PRESCRIPTION_DOSAGE " &
                                      "WHERE (OPN_KEY = @p0 OR (@p0 = 0 AND IP_NO = @p1)) AND (@p1 = '' OR IP_NO = @p1) ORDER BY ItemCode, LINE_NO",
                                      lngOpnKey, strIPNo & "")
        End Function

        ''' <summary>
        ''' The medicines ordered in a consultation or, with lngOpnKey 0, on the whole admission, in
        ''' the order they were ordered. An admission, clinical visit, transfer serial or item code,
        ''' when given, keeps only the matching orders; strWithStopped "N" leaves out the stopped
        ''' ones (Status 1). The hospital's automatic drug schedule (strAutoDrugSchedule) does not
        ''' narrow the list: under it the prints leave out period and quantity.
        ''' </summary>
        Public Function LoadPrescription(ByVal lngOpnKey As Long, ByVal strIPNo As String, ByVal strCvSlno As String, ByVal strTrSlno As String, ByVal strItemCode As String, ByVal strWithStopped As String, ByVal strAutoDrugSchedule As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable(PrescriptionColumns & "WHERE (P.OPN_KEY = @p0 OR (@p0 = 0 AND P.IP_NO = @p1)) AND (@p1 = '' OR P.IP_NO = @p1) " &
                                      "AND (@p2 = '' OR C.CV_SLNO = @p2) AND (@p3 = '' OR C.TR_SLNO = @p3) AND (@p4 = '' OR P.ItemCode = @p4) " &
                                      "AND (@p5 <> 'N' OR IFNULL(P.Status, 0) <> 1) ORDER BY P.PrescDate, P.itemslno",
                                      lngOpnKey, strIPNo & "", strCvSlno & "", strTrSlno & "", strItemCode & "", strWithStopped & "")
        End Function

        ''' <summary>
        ''' The medicines of the doctor's latest consultation on the admission that ordered any (one
        ''' before the consultation lngBeforeOpnKey, unless 0); the stopped ones (Status 1) count, and
        ''' are listed, only with blnWithStopped.
        ''' </summary>
        Public Function LoadPreviousPrescription(ByVal strPtNo As String, ByVal strDoCode As String, ByVal lngBeforeOpnKey As Long, ByVal strIPNo As String, ByVal blnWithStopped As Boolean) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable(PrescriptionColumns & "WHERE P.OPN_KEY = (SELECT L.OPN_KEY FROM IP_CONSULTATION L WHERE L.PT_NO = @p0 AND L.IP_NO = @p3 " &
                                      "AND (@p1 = '' OR L.DO_CODE = @p1) AND EXISTS (SELECT 1 FROM IP_PRESCRIPTION X WHERE X.OPN_KEY = L.OPN_KEY AND (@p4 = 'Y' OR IFNULL(X.Status, 0) <> 1)) " &
                                      "AND (@p2 = 0 OR L.ICN_DATE < (SELECT B.ICN_DATE FROM IP_CONSULTATION B WHERE B.OPN_KEY = @p2)) " &
                                      "ORDER BY L.ICN_DATE DESC, L.OPN_KEY DESC LIMIT 1) AND (@p4 = 'Y' OR IFNULL(P.Status, 0) <> 1) ORDER BY P.PrescDate, P.itemslno",
                                      strPtNo & "", strDoCode & "", lngBeforeOpnKey, strIPNo & "", If(blnWithStopped, "Y", "N"))
        End Function
#End Region

    End Class

End Namespace
