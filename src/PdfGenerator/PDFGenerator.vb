Namespace Cylaza.Sysatro.PdfGenerator

    Public Class PDFGenerator

        Public Property ErrorString As String
        Public Sub GenerateAndDownloadPdf(ByVal fileName As String, ByVal value2 As Boolean, ByVal value3 As Boolean)
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Sub

        Public Function GeneratePdfDocumentAsByte(ByVal value1 As Boolean) As Byte()
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

        Public Property SourceHtmlString As String
    End Class

End Namespace
