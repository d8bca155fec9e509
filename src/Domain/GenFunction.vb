#Region "Imports"
Imports System.Globalization
Imports System.IO
Imports System.Web.Hosting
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
            ScriptManager.RegisterClientScriptBlock(objPage, objPage.GetType(), Guid.NewGuid().ToString("N"), strScript, True)
        End Sub
#End Region

#Region "Outside Services"
        Public Function GetHMACSHA256(ByVal strMessage As String, ByVal strKey As String, ByVal blnUrlSafe As Boolean) As String
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

        Public Function GetEncriptData(ByVal strData As String, ByVal strMode As String) As String
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

        Public Function SendRequest(ByVal strUrl As String, ByVal strBody As String, ByVal strMethod As String, ByRef strResponse As String, ByVal objHeaders As Object) As Boolean
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

        Public Function SendAttachedMail(ByVal strTo As String, ByVal strSubject As String, ByVal strBody As String, ByVal strCc As String, ByVal strBcc As String, ByVal blnIsHtml As Boolean, ByVal objAttachment As Object, ByVal strFileName As String) As Boolean
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

        Public Function GetPrintTable(ByVal strTemplate As String) As PrintTableList
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function
#End Region

    End Class

End Namespace
