Namespace Cylaza.Sysatro.CAS.Domain

    Public Class AccidentRegWoundCertificateBLL

        Public Function GetSpField(ByVal value1 As String, ByVal value2 As String, ByVal hoCode As String, ByVal value4 As String) As String
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

        Public Function LoadAccidentRegWoundCert(ByVal ptno As String, ByVal vscslno As String, ByVal docode As String, ByVal pttype As String) As AccidentRegWoundCertificateDto
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

        Public Function LoadPoliceIntimation(ByVal ptno As String, ByVal vscslno As String, ByVal docode As String) As PoliceIntimationDto
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

        Public Function LoadPrintCount(ByVal arSlno As String) As Integer
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

        Public Function SavePrintLog(ByVal arSlno As Object, ByVal ptNo As Object, ByVal visitNo As Object, ByVal rights As Object) As Boolean
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

    End Class

End Namespace
