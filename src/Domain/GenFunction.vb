#Region "Imports"
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Configuration
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Web.Hosting
Imports System.Xml
#End Region

Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Helpers that every print of the page shares: logging, dates, the sign-in check, the
    ''' hospital header of a template, scripts, and the outside services.
    ''' </summary>
    Public Class GenFunction

#Region "Logging"
        ''' <summary>
        ''' Appends a line (and the exception, if any) to the log file named by the LogFile app
        ''' setting, a path under the site.
        ''' </summary>
        Public Sub AddToLogFile(ByVal strMessage As String, Optional ByVal ex As Exception = Nothing, Optional ByVal strModule As String = "", Optional ByVal strUser As String = "")
            Try
                Dim strPath As String = HostingEnvironment.MapPath(ConfigurationManager.AppSettings("LogFile"))
                Dim sbLine As New StringBuilder()
                sbLine.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & " " & strMessage)
                If strModule <> "" Then sbLine.Append(" Module : " & strModule)
                If strUser <> "" Then sbLine.Append(" User : " & strUser)
                If ex IsNot Nothing Then sbLine.Append(Environment.NewLine & ex.ToString())
                Directory.CreateDirectory(Path.GetDirectoryName(strPath))
                File.AppendAllText(strPath, sbLine.ToString() & Environment.NewLine)
            Catch
                ' A log that cannot be written must not break the print.
            End Try
        End Sub
#End Region

#Region "Session"
        ''' <summary>
        ''' Sends a browser with no signed-in user to the sign-in page (LoginUrl app setting),
        ''' with the page it asked for as ReturnUrl, and ends the request.
        ''' </summary>
        Public Sub CheckSession()
            Dim objContext As HttpContext = HttpContext.Current
            If objContext.Session("UserCode") Is Nothing OrElse objContext.Session("UserCode").ToString() = "" Then
                objContext.Response.Redirect(ConfigurationManager.AppSettings("LoginUrl") & "?ReturnUrl=" & HttpUtility.UrlEncode(objContext.Request.RawUrl), True)
            End If
        End Sub
#End Region

#Region "Dates"
        ''' <summary>
        ''' Reads a date written in strFormat (or a Date value) into dtResult. Returns False, and
        ''' leaves dtResult as it was, when the value is empty or not such a date.
        ''' </summary>
        Public Function ConvertToDate(ByVal objValue As Object, ByRef dtResult As Date, ByVal strFormat As String) As Boolean
            If objValue Is Nothing OrElse IsDBNull(objValue) Then Return False
            If TypeOf objValue Is Date Then
                dtResult = CDate(objValue)
                Return True
            End If
            Dim dtParsed As Date
            If Date.TryParseExact(objValue.ToString().Trim(), strFormat, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, dtParsed) Then
                dtResult = dtParsed
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Writes a date in strFormat; an empty value, or text that is not a date, gives "".
        ''' </summary>
        Public Function GetDateString(ByVal objValue As Object, ByVal strFormat As String) As String
            If objValue Is Nothing OrElse IsDBNull(objValue) Then Return ""
            Dim dtValue As Date
            If TypeOf objValue Is Date Then
                dtValue = CDate(objValue)
            ElseIf Not Date.TryParse(objValue.ToString(), CultureInfo.InvariantCulture, DateTimeStyles.None, dtValue) Then
                Return ""
            End If
            Return dtValue.ToString(strFormat, CultureInfo.InvariantCulture)
        End Function
#End Region

#Region "Templates"
        ''' <summary>
        ''' Fills the hospital header placeholders of a template from the hospital table, for the
        ''' given hospital code or else the signed-in user's (Session("HoCode")).
        ''' </summary>
        Public Sub HospitalInformation(ByRef strHtml As String, Optional ByVal strHoCode As String = "")
            Dim dtHospital As DataTable = New HospitalBLL().RetrieveAsDt(strHoCode)
            If dtHospital.Rows.Count = 0 Then
                AddToLogFile("Method : HospitalInformation, no hospital row for HoCode " & strHoCode)
                Return
            End If
            Dim drHospital As DataRow = dtHospital.Rows(0)
            Dim strAddress As String = String.Join(", ", New String() {drHospital("MHC_ADDRESS1") & "", drHospital("MHC_ADDRESS2") & ""}.Where(Function(s) s <> "").ToArray())
            strHtml = strHtml.Replace("[Hospital Name]", HttpUtility.HtmlEncode(drHospital("MHC_DESC") & ""))
            strHtml = strHtml.Replace("[HospitalAddress]", HttpUtility.HtmlEncode(strAddress))
            strHtml = strHtml.Replace("[HospitalPhone]", HttpUtility.HtmlEncode(drHospital("MHC_PHONE") & ""))
            strHtml = strHtml.Replace("[HospitalEmail]", HttpUtility.HtmlEncode(drHospital("MHC_EMAIL") & ""))
        End Sub
#End Region

#Region "Scripts"
        ''' <summary>
        ''' Registers a script block on the page, run when the page's DOM is ready if asked.
        ''' </summary>
        Public Sub RunScript(ByVal objPage As Page, ByVal strScript As String, Optional ByVal blnAddScriptTag As Boolean = False)
            If blnAddScriptTag Then
                strScript = "$(document).ready(function() { " & strScript & " });"
            End If
            ' Through the page's ClientScript, as ASP.NET does for a page without a ScriptManager (Mono's
            ' ScriptManager drops the block then).
            objPage.ClientScript.RegisterClientScriptBlock(objPage.GetType(), Guid.NewGuid().ToString("N"), strScript, True)
        End Sub
#End Region

#Region "Outside Services"
        ''' <summary>
        ''' The HMAC-SHA256 of a message under a key (both UTF-8), in Base64; with blnUrlSafe in the
        ''' URL-safe Base64 alphabet without padding, so that it travels in a query string as it is.
        ''' </summary>
        Public Function GetHMACSHA256(ByVal strMessage As String, ByVal strKey As String, ByVal blnUrlSafe As Boolean) As String
            Using objHmac As New HMACSHA256(Encoding.UTF8.GetBytes(strKey))
                Dim strHash As String = Convert.ToBase64String(objHmac.ComputeHash(Encoding.UTF8.GetBytes(strMessage)))
                If blnUrlSafe Then strHash = ToUrlSafe(strHash)
                Return strHash
            End Using
        End Function

        ''' <summary>
        ''' Encrypts a text (a screen URL sent to the chat-bot) with AES ("A", the one mode) under
        ''' the key of the UrlEncryptionKey app setting (its SHA-256). The result is the random IV
        ''' followed by the cipher text, in URL-safe Base64 without padding.
        ''' </summary>
        Public Function GetEncriptData(ByVal strData As String, ByVal strMode As String) As String
            Using objSha As SHA256 = SHA256.Create(), objAes As Aes = Aes.Create()
                objAes.Key = objSha.ComputeHash(Encoding.UTF8.GetBytes(ConfigurationManager.AppSettings("UrlEncryptionKey")))
                objAes.GenerateIV()
                Using objEncryptor As ICryptoTransform = objAes.CreateEncryptor()
                    Dim bytData As Byte() = Encoding.UTF8.GetBytes(strData)
                    Dim bytCipher As Byte() = objEncryptor.TransformFinalBlock(bytData, 0, bytData.Length)
                    Return ToUrlSafe(Convert.ToBase64String(objAes.IV.Concat(bytCipher).ToArray()))
                End Using
            End Using
        End Function

        Private Function ToUrlSafe(ByVal strBase64 As String) As String
            Return strBase64.TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
        End Function

        ''' <summary>
        ''' Sends an HTTP request (strMethod, with strBody when not empty, and the given headers) and
        ''' puts the answer's text in strResponse. True when the server answered with success; on a
        ''' failure the error (or the server's error text) is logged and False returned.
        ''' </summary>
        Public Function SendRequest(ByVal strUrl As String, ByVal strBody As String, ByVal strMethod As String, ByRef strResponse As String, ByVal objHeaders As NameValueCollection) As Boolean
            Try
                Dim objRequest As HttpWebRequest = CType(WebRequest.Create(strUrl), HttpWebRequest)
                objRequest.Method = strMethod
                objRequest.Timeout = 30000
                If objHeaders IsNot Nothing Then objRequest.Headers.Add(objHeaders)
                If strBody <> "" Then
                    Dim bytBody As Byte() = Encoding.UTF8.GetBytes(strBody)
                    objRequest.ContentLength = bytBody.Length
                    Using objStream As Stream = objRequest.GetRequestStream()
                        objStream.Write(bytBody, 0, bytBody.Length)
                    End Using
                End If
                Using objAnswer As HttpWebResponse = CType(objRequest.GetResponse(), HttpWebResponse)
                    Using objReader As New StreamReader(objAnswer.GetResponseStream())
                        strResponse = objReader.ReadToEnd()
                    End Using
                End Using
                Return True
            Catch ex As WebException
                If ex.Response IsNot Nothing Then
                    Using objReader As New StreamReader(ex.Response.GetResponseStream())
                        strResponse = objReader.ReadToEnd()
                    End Using
                End If
                AddToLogFile("Method : SendRequest, " & strMethod & " " & strUrl & " failed: " & ex.Message & " " & strResponse, ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Mails a message with one attachment (read from objAttachment, named strFileName) through
        ''' the SMTP server of web.config (system.net/mailSettings), from its sender address. Cc and
        ''' Bcc are used when not empty. False, with the error logged, when the mail could not go.
        ''' </summary>
        Public Function SendAttachedMail(ByVal strTo As String, ByVal strSubject As String, ByVal strBody As String, ByVal strCc As String, ByVal strBcc As String, ByVal blnIsHtml As Boolean, ByVal objAttachment As Stream, ByVal strFileName As String) As Boolean
            Try
                Dim objSmtpSettings As SmtpSection = CType(ConfigurationManager.GetSection("system.net/mailSettings/smtp"), SmtpSection)
                Using objMail As New MailMessage(), objSmtp As New SmtpClient(objSmtpSettings.Network.Host, objSmtpSettings.Network.Port)
                    objMail.From = New MailAddress(objSmtpSettings.From)
                    objMail.To.Add(strTo)
                    If strCc <> "" Then objMail.CC.Add(strCc)
                    If strBcc <> "" Then objMail.Bcc.Add(strBcc)
                    objMail.Subject = strSubject
                    objMail.Body = strBody
                    objMail.IsBodyHtml = blnIsHtml
                    objMail.Attachments.Add(New Attachment(objAttachment, strFileName, MimeMapping.GetMimeMapping(strFileName)))
                    objSmtp.Send(objMail)
                End Using
                Return True
            Catch ex As Exception
                AddToLogFile("Method : SendAttachedMail, to " & strTo & " failed: " & ex.Message, ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The print tables that a template defines for the print to lay out its rows with. Each is
        ''' written in the template (inside an HTML comment, so it does not show) as
        ''' &lt;PrintTable Name="[item List]" TableStyle="..." HeaderRowStyle="..." HeaderDefaultCellStyle="..."
        ''' ItemRowStyle="..." ItemDefaultCellStyle="..."&gt; holding one &lt;PrintField Id="MedicineName"
        ''' Title="Medicine" Visible="Y" HeaderStyle="..." ItemStyle="..." /&gt; per column, in order.
        ''' An empty list when the template defines none.
        ''' </summary>
        Public Function GetPrintTable(ByVal strTemplate As String) As PrintTableList
            Dim objList As New PrintTableList
            For Each objMatch As Match In Regex.Matches(strTemplate, "<PrintTable\b[\s\S]*?</PrintTable>")
                Dim objXml As New XmlDocument
                objXml.LoadXml(objMatch.Value)
                Dim xmlTable As XmlElement = objXml.DocumentElement
                Dim objTable As New PrintTable With {
                    .Name = xmlTable.GetAttribute("Name"),
                    .TableStyle = xmlTable.GetAttribute("TableStyle"),
                    .HeaderRowStyle = xmlTable.GetAttribute("HeaderRowStyle"),
                    .HeaderDefaultCellStyle = xmlTable.GetAttribute("HeaderDefaultCellStyle"),
                    .ItemRowStyle = xmlTable.GetAttribute("ItemRowStyle"),
                    .ItemDefaultCellStyle = xmlTable.GetAttribute("ItemDefaultCellStyle")}
                For Each xmlField As XmlElement In xmlTable.GetElementsByTagName("PrintField")
                    objTable.Fields.Add(New PrintField With {
                        .Id = xmlField.GetAttribute("Id"),
                        .Title = xmlField.GetAttribute("Title"),
                        .Visible = (xmlField.GetAttribute("Visible").ToUpper() <> "N"),
                        .HeaderStyle = xmlField.GetAttribute("HeaderStyle"),
                        .ItemStyle = xmlField.GetAttribute("ItemStyle")})
                Next
                objList.PrintTables.Add(objTable)
            Next
            Return objList
        End Function
#End Region

    End Class

End Namespace
