Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PrescriptionBLL

        ''' <summary>
        ''' The token of the patient's consultation with the doctor on the given day (the review
        ''' visit booked at the last consultation); "" when there is none.
        ''' </summary>
        Public Function GetToken(ByVal strDoCode As String, ByVal strPtNo As String, ByVal dtReviewDate As Date) As String
            Dim objDb As New DatabaseManager
            Dim dtToken As DataTable = objDb.GetDataTable("SELECT OPN_TOKEN FROM OP_CONSULTATION WHERE DO_CODE = @p0 AND PT_NO = @p1 AND date(VISIT_DATE) = date(@p2) " &
                                                          "AND IFNULL(OPN_TOKEN, '') <> '' ORDER BY OPN_KEY DESC LIMIT 1", strDoCode, strPtNo, dtReviewDate.ToString("yyyy-MM-dd"))
            If dtToken.Rows.Count = 0 Then Return ""
            Return dtToken.Rows(0)("OPN_TOKEN") & ""
        End Function

#Region "Emergency"
        ''' <summary>
        ''' The infusions given in an emergency consultation, in the order they were ordered:
        ''' OrderDate (dd/MM/yyyy), OrderTime (HH:mm), FluidName, InfTime, Additives, OrderedDRName,
        ''' StartTime and EndTime (dd/MM/yyyy HH:mm), GivenBy and CheckedBy (user codes).
        ''' </summary>
        Public Function LoadERInfusions(ByVal lngOpnKey As Long) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT I.INF_SLNO, strftime('%d/%m/%Y', I.ORDER_TIME) AS OrderDate, strftime('%H:%M', I.ORDER_TIME) AS OrderTime, " &
                                      "I.FLUID_NAME AS FluidName, I.INF_TIME AS InfTime, I.ADDITIVES AS Additives, D.DOC_NAME AS OrderedDRName, " &
                                      "strftime('%d/%m/%Y %H:%M', I.START_TIME) AS StartTime, strftime('%d/%m/%Y %H:%M', I.END_TIME) AS EndTime, " &
                                      "I.GIVEN_BY AS GivenBy, I.CHECKED_BY AS CheckedBy FROM ER_INFUSION I LEFT JOIN DOCTOR D ON D.DO_CODE = I.DO_CODE " &
                                      "WHERE I.OPN_KEY = @p0 ORDER BY I.ORDER_TIME, I.INF_SLNO", lngOpnKey)
        End Function

        ''' <summary>
        ''' The medicines given in an emergency consultation, in the order they were ordered:
        ''' EditTime (when ordered), FullMedicineName (name and generic name), Dosage, UOM, Route,
        ''' OrderedDoc, GivenTime (dd/MM/yyyy HH:mm), GivenBy and CheckedBy (user codes).
        ''' </summary>
        Public Function LoadERMedications(ByVal lngOpnKey As Long) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT M.ERM_SLNO, M.EDIT_TIME AS EditTime, M.MedicineName || IFNULL(' (' || M.GenericName || ')', '') AS FullMedicineName, " &
                                      "M.Dosage, M.UOM, M.Route, D.DOC_NAME AS OrderedDoc, strftime('%d/%m/%Y %H:%M', M.GIVEN_TIME) AS GivenTime, " &
                                      "M.GIVEN_BY AS GivenBy, M.CHECKED_BY AS CheckedBy FROM ER_MEDICATION M LEFT JOIN DOCTOR D ON D.DO_CODE = M.DO_CODE " &
                                      "WHERE M.OPN_KEY = @p0 ORDER BY M.EDIT_TIME, M.ERM_SLNO", lngOpnKey)
        End Function
#End Region

        ''' <summary>
        ''' The dosage lines of the consultation's medicines that are taken at several times. The
        ''' prints read them by position: 3 dosage, 4 duration, 7 frequency, 8 duration unit (Days,
        ''' Weeks, Months, Hours), 12 remarks; and by name: ItemCode, VSNORDER (the medicine's
        ''' itemslno), ExtMedCode. strPrescRegLang "Y" gives frequency and remarks in the regional
        ''' language where they were written in it. An item or external medicine code, when given,
        ''' keeps only that medicine's lines.
        ''' </summary>
        Public Function LoadMultiDosage(ByVal lngOpnKey As Long, ByVal strItemCode As String, ByVal strPrescRegLang As String, ByVal strExtMedCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT MDS_SLNO, OPN_KEY, ItemCode, Dosage, Duration, VSNORDER, ExtMedCode, " &
                                      "CASE WHEN @p2 = 'Y' AND IFNULL(Frequency_RL, '') <> '' THEN Frequency_RL ELSE Frequency END AS Frequency, " &
                                      "DurationType, UOM, DoseTime, LINE_NO, CASE WHEN @p2 = 'Y' AND IFNULL(Remarks_RL, '') <> '' THEN Remarks_RL ELSE Remarks END AS Remarks " &
                                      "FROM PRESCRIPTION_DOSAGE WHERE OPN_KEY = @p0 AND (@p1 = '' OR ItemCode = @p1) AND (@p3 = '' OR ExtMedCode = @p3) " &
                                      "ORDER BY VSNORDER, LINE_NO", lngOpnKey, strItemCode & "", strPrescRegLang & "", strExtMedCode & "")
        End Function

        ''' <summary>
        ''' The medicines prescribed in a consultation, in their order, with the consultation's
        ''' e-prescription reference (ERXREFNO). strPrescRegLang "Y" gives the frequency and remarks
        ''' in the regional language where they were written in it. An item code, external medicine
        ''' code or discharge flag, when given, keeps only the matching medicines.
        ''' </summary>
        Public Function LoadPrescription(ByVal lngOpnKey As Long, ByVal strPrescRegLang As String, ByVal strItemCode As String, ByVal strExtMedCode As String, ByVal strDiscMedicine As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT P.ItemCode, P.itemslno, P.ExternalMedicine, P.ExternalMedicineCode, P.MedicineName, P.GenericName, P.Strength, P.Dosage, P.UOM, " &
                                      "P.MultipleFreq, P.MultiDosage, CASE WHEN @p1 = 'Y' AND IFNULL(P.Frequency_RL, '') <> '' THEN P.Frequency_RL ELSE P.Frequency END AS Frequency, " &
                                      "P.Route, P.Period, P.PeriodTypeDesc, CASE WHEN @p1 = 'Y' AND IFNULL(P.Remarks_RL, '') <> '' THEN P.Remarks_RL ELSE P.Remarks END AS Remarks, " &
                                      "P.Total_Qty, P.DISCMEDICINE, C.ERXREFNO FROM PRESCRIPTION P JOIN OP_CONSULTATION C ON C.OPN_KEY = P.OPN_KEY " &
                                      "WHERE P.OPN_KEY = @p0 AND (@p2 = '' OR P.ItemCode = @p2) AND (@p3 = '' OR P.ExternalMedicineCode = @p3) AND (@p4 = '' OR P.DISCMEDICINE = @p4) " &
                                      "ORDER BY P.itemslno", lngOpnKey, strPrescRegLang & "", strItemCode & "", strExtMedCode & "", strDiscMedicine & "")
        End Function

    End Class

End Namespace
