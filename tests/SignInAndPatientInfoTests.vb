''' <summary>
''' The sign-in check and the patient information prints (PATIENTINFO, PATIENTINFOFROM).
''' </summary>
<TestFixture>
Public Class SignInAndPatientInfoTests

    <Test>
    Public Sub NotSignedIn_IsSentToSignIn()
        ' A client built without a user code; Get returns the response itself rather than its
        ' text. That lets the status and headers be checked; the 302 shows that the redirect is
        ' not followed.
        Dim answer = New PageClient().Get("Page=PATIENTINFO&PT_NO=TP1")
        Assert.That(CInt(answer.StatusCode), [Is].EqualTo(302))
        Assert.That(answer.Headers.Location.ToString(), Does.StartWith("/SignIn.aspx?ReturnUrl="))
    End Sub

    <Test>
    Public Sub UnknownUser_IsNotSignedIn()
        Dim client As New PageClient()
        ' Signing in with an unknown user code is refused with 403. The page request after it
        ' still gets 302, so the refused sign-in leaves this client signed out.
        Dim answer = client.Client.GetAsync(PageClient.BaseUrl & "/SignIn.aspx?UserCode=NOBODY&ReturnUrl=/").Result
        Assert.That(CInt(answer.StatusCode), [Is].EqualTo(403))
        Assert.That(CInt(client.Get("Page=PATIENTINFO&PT_NO=TP1").StatusCode), [Is].EqualTo(302))
    End Sub

    <Test>
    Public Sub PatientInfo_ShowsThePatientDoctorAndInsurances()
        Dim html = New PageClient("TU1").GetText("Page=PATIENTINFO&PT_NO=TP1&DoCode=TD1")
        Assert.That(html, Does.Contain("Marta Lopez"))
        Assert.That(html, Does.Contain("Female"))
        Assert.That(html, Does.Contain("01/06/1985"))
        Assert.That(html, Does.Contain("7 Lake Road,Unit 5"))
        Assert.That(html, Does.Contain("Dr.Grace Hopper"))
        Assert.That(html, Does.Contain("Department of Cardiology"))
        Assert.That(html, Does.Contain("Test Valley Hospital"))
        Assert.That(html, Does.Contain("Printed by Tina Tester"))
        ' Both insurances, the newest first, each with its status.
        Assert.That(html.IndexOf("Harbor Health"), [Is].LessThan(html.IndexOf("Old Mutual")))
        Assert.That(html, Does.Contain("Active"))
        Assert.That(html, Does.Contain("Expired"))
    End Sub

    <Test>
    Public Sub PatientInfoFrom_ShowsAnotherPatientWithItsRegisteredDoctor()
        Dim html = New PageClient("TU1").GetText("Page=PATIENTINFOFROM&PT_NO=TP2&ValidIns=1")
        Assert.That(html, Does.Contain("Kenji Sato"))
        Assert.That(html, Does.Contain("Male"))
        Assert.That(html, Does.Contain("Dr.Alan Turing"))
        Assert.That(html, Does.Contain("North Star"))
        Assert.That(html, Does.Not.Contain("Marta Lopez"))
    End Sub

    <Test>
    Public Sub PatientInfo_ValidInsOnly_LeavesOutExpiredInsurances()
        ' ValidIns=1 leaves out "Old Mutual", which the earlier test shows as TP1's other
        ' insurance, while "Harbor Health" stays.
        Dim html = New PageClient("TU1").GetText("Page=PATIENTINFO&PT_NO=TP1&ValidIns=1")
        Assert.That(html, Does.Contain("Harbor Health"))
        Assert.That(html, Does.Not.Contain("Old Mutual"))
    End Sub

    <Test>
    Public Sub PatientInfo_UnknownPatient_GivesThePageAndALogLine()
        ' An unknown patient number still gets a page, with the no-insurance message. The test
        ' then expects the server log, read through PageClient.LogText, to name that number.
        Dim html = New PageClient("TU1").GetText("Page=PATIENTINFO&PT_NO=NOPE1")
        Assert.That(html, Does.Contain("No Insurance details Found"))
        Assert.That(html, Does.Not.Contain("Marta Lopez"))
        Assert.That(PageClient.LogText(), Does.Contain("NOPE1"))
    End Sub

    <Test>
    Public Sub Page_HoldsTheWholeHeadScriptAndItsLinksAnswer()
        Dim client As New PageClient("TU1")
        Dim html = client.GetText("Page=PATIENTINFO&PT_NO=TP1")
        Assert.That(html, Does.Contain("paramData.visitNo"))
        Assert.That(html, Does.Contain("id=""divtitle"""))
        ' Each link is fetched with the same signed-in client and must answer 200. The link is
        ' passed as the assert message so that a failure names it.
        For Each link In {"/jqueryui/js/jquery-1.9.0.js", "/CSS/bluestyle.css", "/css/EMRPatientRecord.css", "/Img/Icon_Print.jpg", "/img/Icon_Close.jpg"}
            Assert.That(CInt(client.Client.GetAsync(PageClient.BaseUrl & link).Result.StatusCode), [Is].EqualTo(200), link)
        Next
    End Sub

End Class
