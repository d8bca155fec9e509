Namespace Cylaza.Sysatro.CAS.Domain

    Public Class EMRIPDynamicPageGenerationBLL

        Public Function LoadHTMLForDynamicPagePrint(ByVal objdto As EMRIPDynamicPageGenerationDto, ByVal value2 As Object, ByVal bPrintSavedDataOnly As Boolean, ByVal value4 As String) As String
            Throw New NotImplementedException("Physiotherapy and dynamic forms (issue 8)")
        End Function

    End Class

End Namespace
