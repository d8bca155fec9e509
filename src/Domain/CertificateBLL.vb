Namespace Cylaza.Sysatro.CAS.Domain

    Public Class CertificateBLL

#Region "Methods"
        ''' <summary>
        ''' One issued certificate: its text (Certificate, HTML), the name of its template
        ''' (TemplateName), the doctor who issued it (DoctorCode) and whether it shows the doctor's
        ''' signature (ShowSignature Y/N).
        ''' </summary>
        Public Function LoadCertificate(ByVal strCertID As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT CERT_ID, PT_NO, DO_CODE AS DoctorCode, CERT_DATE, TemplateName, Certificate, ShowSignature FROM CERTIFICATE WHERE CERT_ID = @p0",
                                      strCertID & "")
        End Function
#End Region

    End Class

End Namespace
