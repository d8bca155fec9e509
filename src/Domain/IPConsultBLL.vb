Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPConsultBLL

        ''' <summary>
        ''' The admission's row (IPD_DATE, the admission date, and the rest), with its ward (nsc_desc).
        ''' </summary>
        Public Function Get_IPAdmissDetails(ByVal strIPNo As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT A.*, W.nsc_desc FROM IP_ADMISSION A LEFT JOIN WARD W ON W.NSC_CODE = A.NSC_CODE WHERE A.IP_NO = @p0", strIPNo & "")
        End Function

        Public Function GetIPConsultation(ByVal iPNo As String, ByVal pt_no As String, ByVal doCode As String, ByVal dateVal As Date, ByVal cVSLNO As String, ByVal tRSLNo As String, ByVal value7 As Object) As IPConsultDto
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

    End Class

End Namespace
