Namespace Cylaza.Sysatro.CAS.Domain

    Public Class CANewRegistrationBLL

#Region "Methods"
        ''' <summary>
        ''' The doctors (DO_CODE, DOC_NAME, doc_qual), by name; a doctor code or department, when
        ''' given, keeps only the matching ones.
        ''' </summary>
        Public Function GetDoctors(ByVal strDoCode As String, ByVal strDepartment As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT DO_CODE, DOC_SALUTATION, DOC_NAME, DOC_QUALIFICATION AS doc_qual, DEPT_NAME FROM DOCTOR " &
                                      "WHERE (@p0 = '' OR DO_CODE = @p0) AND (@p1 = '' OR DEPT_NAME = @p1) ORDER BY DOC_NAME", strDoCode & "", strDepartment & "")
        End Function
#End Region

    End Class

End Namespace
