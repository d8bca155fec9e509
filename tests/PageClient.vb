Imports System.IO

''' <summary>
''' Sends requests to the page served by the running host (EMR_URL, default 127.0.0.1:8471),
''' signed in through the sign-in stand-in when asked.
''' </summary>
Public Class PageClient

    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("EMR_URL"), "http://127.0.0.1:8471")

    Public ReadOnly Client As HttpClient

    Public Sub New(Optional ByVal userCode As String = Nothing)
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = False})
        If userCode IsNot Nothing Then
            Dim answer = Client.GetAsync(BaseUrl & "/SignIn.aspx?UserCode=" & userCode & "&ReturnUrl=/").Result
            Assert.That(CInt(answer.StatusCode), [Is].EqualTo(302), "sign-in of " & userCode)
        End If
    End Sub

    Public Function [Get](ByVal query As String) As HttpResponseMessage
        Return Client.GetAsync(BaseUrl & "/EMR/PrintPreview.aspx?" & query).Result
    End Function

    Public Function GetText(ByVal query As String) As String
        Dim answer = [Get](query)
        Assert.That(CInt(answer.StatusCode), [Is].EqualTo(200), query)
        Return answer.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>The site's log file (src/App_Data/emr.log), or "" while there is none.</summary>
    Public Shared Function LogText() As String
        Dim logPath = Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "src", "App_Data", "emr.log")
        Return If(File.Exists(logPath), File.ReadAllText(logPath), "")
    End Function

End Class
