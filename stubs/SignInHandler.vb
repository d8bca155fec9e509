' Stand-in for the product's sign-in page, which is not part of this project. It runs inside the
' same application (so it shares the session), signs in a user code that exists in the USERS
' table, sets UserCode, UserName and HoCode, and returns to ReturnUrl. It checks no password.
Imports Cylaza.Sysatro.CAS.Domain

Namespace Stubs

    Public Class SignInHandler
        Implements IHttpHandler, IRequiresSessionState

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                Return True
            End Get
        End Property

        Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
            Dim strUserCode As String = context.Request("UserCode") & ""
            Dim strReturnUrl As String = context.Request("ReturnUrl") & ""
            If strUserCode <> "" Then
                Dim dtUser As DataTable = New DatabaseManager().GetDataTable("SELECT USC_CODE, USC_NAME, HO_CODE FROM USERS WHERE USC_CODE = @p0", strUserCode)
                If dtUser.Rows.Count > 0 Then
                    context.Session("UserCode") = dtUser.Rows(0)("USC_CODE") & ""
                    context.Session("UserName") = dtUser.Rows(0)("USC_NAME") & ""
                    context.Session("HoCode") = dtUser.Rows(0)("HO_CODE") & ""
                    ' Only a path on this site is followed.
                    context.Response.Redirect(If(strReturnUrl.StartsWith("/") AndAlso Not strReturnUrl.StartsWith("//"), strReturnUrl, "/"), False)
                    Return
                End If
                context.Response.StatusCode = 403
            End If
            context.Response.ContentType = "text/html"
            context.Response.Write("<html><body><form method='post'>" & If(strUserCode <> "", "<p>Unknown user code.</p>", "") &
                                   "User code: <input name='UserCode' /><input type='hidden' name='ReturnUrl' value='" & HttpUtility.HtmlAttributeEncode(strReturnUrl) & "' />" &
                                   "<input type='submit' value='Sign in' /></form></body></html>")
        End Sub

    End Class

End Namespace
