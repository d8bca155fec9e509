#Region "Imports"
Imports System.IO
#End Region

Namespace Cylaza.Sysatro.PdfGenerator

    ''' <summary>
    ''' Turns the HTML of a print (SourceHtmlString) into a PDF with wkhtmltopdf, through temporary
    ''' files. A failed rendering leaves its reason in ErrorString ("" after a good one).
    ''' </summary>
    Public Class PDFGenerator

        Public Property ErrorString As String = ""
        Public Property SourceHtmlString As String = ""

#Region "Methods"
        ''' <summary>
        ''' Sends the PDF to the browser as the whole answer, as a download named strFileName (shown
        ''' in the browser with blnInline). Nothing is sent when the rendering fails.
        ''' </summary>
        Public Sub GenerateAndDownloadPdf(ByVal strFileName As String, ByVal blnLandscape As Boolean, ByVal blnInline As Boolean)
            Dim bytPdf As Byte() = GeneratePdfDocumentAsByte(blnLandscape)
            If ErrorString <> "" Then Return
            Dim objContext As HttpContext = HttpContext.Current
            objContext.Response.Clear()
            objContext.Response.ContentType = "application/pdf"
            objContext.Response.AddHeader("Content-Disposition", If(blnInline, "inline", "attachment") & "; filename=""" & strFileName & """")
            objContext.Response.BinaryWrite(bytPdf)
            objContext.Response.Flush()
            ' The page goes on to render its markup; none of it may follow the PDF.
            objContext.Response.SuppressContent = True
            objContext.ApplicationInstance.CompleteRequest()
        End Sub

        ''' <summary>
        ''' The PDF of SourceHtmlString (a whole document, or a fragment that is wrapped in one), in
        ''' portrait or landscape A4; Nothing, with ErrorString set, when wkhtmltopdf fails.
        ''' </summary>
        Public Function GeneratePdfDocumentAsByte(ByVal blnLandscape As Boolean) As Byte()
            ErrorString = ""
            Dim strBase As String = Path.Combine(Path.GetTempPath(), "emr-pdf-" & Guid.NewGuid().ToString("N"))
            Dim strHtmlFile As String = strBase & ".html"
            Dim strPdfFile As String = strBase & ".pdf"
            Try
                Dim strHtml As String = SourceHtmlString & ""
                If strHtml.IndexOf("<html", StringComparison.OrdinalIgnoreCase) < 0 Then
                    strHtml = "<!DOCTYPE html><html><head><meta charset=""utf-8"" /></head><body>" & strHtml & "</body></html>"
                End If
                ' The print's links (../img/..., /PatientFiles/...) resolve as in the browser: against the page's
                ' own address on the site, not the temporary file.
                If HttpContext.Current IsNot Nothing Then
                    strHtml = Regex.Replace(strHtml, "<head(\s[^>]*)?>", "$0<base href=""" & HttpUtility.HtmlAttributeEncode(HttpContext.Current.Request.Url.AbsoluteUri) & """ />", RegexOptions.IgnoreCase)
                End If
                File.WriteAllText(strHtmlFile, strHtml, New UTF8Encoding(False))
                Dim objStart As New ProcessStartInfo("wkhtmltopdf", "--quiet --encoding utf-8 --page-size A4 --orientation " & If(blnLandscape, "Landscape", "Portrait") &
                                                     " """ & strHtmlFile & """ """ & strPdfFile & """") With {
                    .UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True, .CreateNoWindow = True}
                Using objProcess As Process = Process.Start(objStart)
                    Dim strErrors As String = objProcess.StandardError.ReadToEnd()
                    objProcess.StandardOutput.ReadToEnd()
                    objProcess.WaitForExit()
                    ' A link that still fails to load (exit code 1) leaves the PDF without it; the PDF written is sent.
                    If Not File.Exists(strPdfFile) OrElse New FileInfo(strPdfFile).Length = 0 Then
                        ErrorString = "wkhtmltopdf exited with " & objProcess.ExitCode & ": " & strErrors.Trim()
                        Return Nothing
                    End If
                End Using
                Return File.ReadAllBytes(strPdfFile)
            Catch ex As Exception
                ErrorString = ex.Message
                Return Nothing
            Finally
                If File.Exists(strHtmlFile) Then File.Delete(strHtmlFile)
                If File.Exists(strPdfFile) Then File.Delete(strPdfFile)
            End Try
        End Function
#End Region

    End Class

End Namespace
