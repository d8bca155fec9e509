Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' What a discharge summary (DS_SLNO) of an admission holds: the medicines to take after
    ''' discharge, the advice, the diagnoses.
    ''' </summary>
    Public Class IPDischargeBLL

#Region "Medicines"
        ''' <summary>
        ''' The dosage lines of a discharge medicine taken at several times (ItemMultiDose,
        ''' ItemMultiFreq, ItemMultiPeriod, ItemMultiPeriodDays), in their order.
        ''' </summary>
        Public Function GetDischargeMedicineMultiDosageDt(ByVal strIPNo As String, ByVal lngDsSlno As Long, ByVal strItemCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT DMD_SLNO, IP_NO, DS_SLNO, ItemCode, LINE_NO, ItemMultiDose, ItemMultiFreq, ItemMultiPeriod, ItemMultiPeriodDays " &
                                      "FROM DISCHARGE_MEDICINE_DOSAGE WHERE IP_NO = @p0 AND DS_SLNO = @p1 AND ItemCode = @p2 ORDER BY LINE_NO",
                                      strIPNo & "", lngDsSlno, strItemCode & "")
        End Function

        ''' <summary>
        ''' The medicines of the patient's discharge summary, in the order they were prescribed or
        ''' last changed (MedDate, when they were); an item code, when given, keeps only that one.
        ''' </summary>
        Public Function GetDischargeMedicines(ByVal strIPNo As String, ByVal strPtNo As String, ByVal lngDsSlno As Long, ByVal strItemCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT M.DSM_SLNO, M.IP_NO AS Ip_No, M.DS_SLNO AS ds_slno, M.ItemCode AS itemcode, M.PrescDate, M.MedDate, M.itemslno, M.MedicineName, " &
                                      "M.Dosage, M.UOM, M.MultiFrequency, M.Frequency, M.Route, M.Period, M.PeriodTypeDesc, M.Total_Qty, M.REMARKS " &
                                      "FROM DISCHARGE_MEDICINE M JOIN DISCHARGE_SUMMARY S ON S.DS_SLNO = M.DS_SLNO " &
                                      "WHERE M.IP_NO = @p0 AND S.PT_NO = @p1 AND M.DS_SLNO = @p2 AND (@p3 = '' OR M.ItemCode = @p3) " &
                                      "ORDER BY IFNULL(M.MedDate, M.PrescDate), M.itemslno", strIPNo & "", strPtNo & "", lngDsSlno, strItemCode & "")
        End Function
#End Region

#Region "Advice and diagnoses"
        ''' <summary>
        ''' The patient's discharge summary (OthAdvice, the advice in free text, and the rest). A
        ''' clinical visit or transfer serial, when given, keeps it only when it matches.
        ''' </summary>
        Public Function GetIpDischargeSummaryDt(ByVal strIPNo As String, ByVal strPtNo As String, ByVal lngDsSlno As Long, ByVal strCvSlno As String, ByVal strTrSlno As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT * FROM DISCHARGE_SUMMARY WHERE IP_NO = @p0 AND PT_NO = @p1 AND DS_SLNO = @p2 " &
                                      "AND (@p3 = '' OR CV_SLNO = @p3) AND (@p4 = '' OR TR_SLNO = @p4)",
                                      strIPNo & "", strPtNo & "", lngDsSlno, strCvSlno & "", strTrSlno & "")
        End Function

        ''' <summary>
        ''' The diagnoses of the patient's discharge summary (ICD_CODE, ICC_DESC, PRIMARY 1 principal
        ''' / 2 secondary, ODN_REPORT 1 provisional); a PRIMARY value, when given, keeps only those.
        ''' </summary>
        Public Function LoadDischargeDiagnosis(ByVal strPtNo As String, ByVal lngDsSlno As Long, ByVal strPrimary As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT DDG_SLNO, DS_SLNO, PT_NO, ICD_CODE, ICC_DESC, ""PRIMARY"", ODN_REPORT FROM DISCHARGE_DIAGNOSIS " &
                                      "WHERE PT_NO = @p0 AND DS_SLNO = @p1 AND (@p2 = '' OR ""PRIMARY"" = @p2) ORDER BY DDG_SLNO",
                                      strPtNo & "", lngDsSlno, strPrimary & "")
        End Function

        ''' <summary>
        ''' The advice of the discharge summary written as a list, in its order (OthItemSlno,
        ''' OthMedName, OthDosage, OthFreq, OthRoute, OthRemark, OthPeriod, OthPeriodTypeDesc).
        ''' </summary>
        Public Function LoadOtherAdvice(ByVal strIPNo As String, ByVal lngDsSlno As Long) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT OthItemSlno, OthMedName, OthDosage, OthFreq, OthRoute, OthRemark, OthPeriod, OthPeriodTypeDesc " &
                                      "FROM DISCHARGE_OTHER_ADVICE WHERE IP_NO = @p0 AND DS_SLNO = @p1 ORDER BY OthItemSlno", strIPNo & "", lngDsSlno)
        End Function
#End Region

    End Class

End Namespace
