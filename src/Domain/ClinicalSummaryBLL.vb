Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' The pre-discharge clinical summary of an admission, the items its print shows, and the
    ''' operations done on the admission.
    ''' </summary>
    Public Class ClinicalSummaryBLL

#Region "Methods"
        ''' <summary>
        ''' The items of the pre-discharge summary in print order: the CLINICAL_SUMMARY column each
        ''' shows (DTC_PREDISDBCOULMNNAME) and its caption (DTC_DISPLAYDESC).
        ''' </summary>
        Public Function ClinicalSummaryTemplate() As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT DTC_SLNO, DTC_DISPLAYDESC, DTC_PREDISDBCOULMNNAME, DTC_ORDER FROM CLINICAL_SUMMARY_TEMPLATE ORDER BY DTC_ORDER, DTC_SLNO")
        End Function

        ''' <summary>
        ''' The latest clinical summary written for the patient on the admission, with all its
        ''' columns. A doctor, clinical visit or inpatient consultation, when given, keeps only the
        ''' summaries written there.
        ''' </summary>
        Public Function GetClinicalSummary(ByVal strIPNo As String, ByVal strDoCode As String, ByVal strPtNo As String, ByVal strCvSlno As String, ByVal strOpnKey As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT * FROM CLINICAL_SUMMARY WHERE IP_NO = @p0 AND PT_NO = @p2 AND (@p1 = '' OR DO_CODE = @p1) " &
                                      "AND (@p3 = '' OR CV_SLNO = @p3) AND (@p4 = '' OR OPN_KEY = @p4) ORDER BY CS_DATE DESC, CS_SLNO DESC LIMIT 1",
                                      strIPNo & "", strDoCode & "", strPtNo & "", strCvSlno & "", strOpnKey & "")
        End Function

        ''' <summary>
        ''' The operations done on the patient's admission (OT_DATE, SP_NAME, OPER_FINDINGS,
        ''' DESC_PROC, POSTOPER), the earliest first. A doctor, procedure code or day (unless
        ''' Date.MinValue), when given, keeps only the matching ones.
        ''' </summary>
        Public Function GetSurgeryDetails(ByVal strIPNo As String, ByVal strPtNo As String, ByVal strDoCode As String, ByVal strSpCode As String, ByVal dtOTDate As Date) As DataTable
            Dim objDb As New DatabaseManager
            Dim strOTDate As String = ""
            If dtOTDate <> Date.MinValue Then strOTDate = dtOTDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
            Return objDb.GetDataTable("SELECT OPR_SLNO, OT_DATE, SP_CODE, SP_NAME, OPER_FINDINGS, DESC_PROC, POSTOPER FROM OPERATION_NOTE " &
                                      "WHERE IP_NO = @p0 AND PT_NO = @p1 AND (@p2 = '' OR DO_CODE = @p2) AND (@p3 = '' OR SP_CODE = @p3) " &
                                      "AND (@p4 = '' OR date(OT_DATE) = @p4) ORDER BY OT_DATE, OPR_SLNO",
                                      strIPNo & "", strPtNo & "", strDoCode & "", strSpCode & "", strOTDate)
        End Function
#End Region

    End Class

End Namespace
