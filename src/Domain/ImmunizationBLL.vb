Namespace Cylaza.Sysatro.CAS.Domain

    Public Class ImmunizationBLL

#Region "Methods"
        ''' <summary>
        ''' The patient's vaccination schedule in order of due date: AGE, VACCINATION, Due_date,
        ''' End_duedate and GIVEN_DATE (dates as dd/MM/yyyy). A schedule type, when given, keeps its
        ''' vaccines only; optional vaccines come only with blnOptional; blnSelectedOnly keeps those
        ''' marked for printing; strMode "PR" keeps those already given (the record of what was given,
        ''' whatever the other filters); a vaccine code, when given, keeps only that vaccine.
        ''' </summary>
        Public Function LoadImmunization(ByVal strPtNo As String, ByVal strType As String, ByVal blnOptional As Boolean, ByVal blnSelectedOnly As Boolean, ByVal strMode As String, ByVal strVaccineCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT IMM_SLNO, AGE, VACCINATION, strftime('%d/%m/%Y', DUE_DATE) AS Due_date, strftime('%d/%m/%Y', END_DUEDATE) AS End_duedate, " &
                                      "strftime('%d/%m/%Y', GIVEN_DATE) AS GIVEN_DATE FROM IMMUNIZATION WHERE PT_NO = @p0 AND " &
                                      "(CASE WHEN @p4 = 'PR' THEN GIVEN_DATE IS NOT NULL " &
                                      "ELSE (@p1 = '' OR IMM_TYPE = @p1) AND (@p2 = 1 OR IMM_OPTIONAL = 'N') AND (@p3 = 0 OR IMM_SELECTED = 'Y') END) " &
                                      "AND (@p5 = '' OR VACC_CODE = @p5) ORDER BY IMMUNIZATION.DUE_DATE, IMM_SLNO",
                                      strPtNo & "", strType & "", If(blnOptional, 1, 0), If(blnSelectedOnly, 1, 0), strMode & "", strVaccineCode & "")
        End Function
#End Region

    End Class

End Namespace
