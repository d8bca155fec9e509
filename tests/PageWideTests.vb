Imports System.IO

''' <summary>
''' Page-wide parts that meet the running site: registered scripts, the character set, day-first
''' dates, the doctor's signature page, the anaesthesia chart's FusionCharts and PDFs with images.
''' </summary>
<TestFixture>
Public Class PageWideTests

    <Test>
    Public Sub RegisteredScripts_ReachThePage()
        Dim client As New PageClient("TU1")
        ' The page's own RunScript, and GenFunction.RunScript (no doctor code on the gynecology print).
        Dim html = client.GetText("Page=DISCHARGEPRESCRIPTION&PT_NO=TP1&IPNo=TIP1&DoCode=TD1")
        Assert.That(html, Does.Contain("$(document).ready(function() {   $('#divPeriod').hide();});"))
        html = client.GetText("Page=GYNECOLOGYPREVIEW&pt_no=TP1&VisitNo=7V1")
        Assert.That(html, Does.Contain("$(document).ready(function() { $('#hideAbleDRLbl').hide() });"))
    End Sub

    <Test>
    Public Sub Pages_AreUtf8AndPrintDatesDayFirst()
        Dim client As New PageClient("TU1")
        Dim answer = client.Get("Page=LAB&DoCode=TD2&VisitNo=4T2&VisitDate=15/06/2026&PT_NO=TP2&Fdate=01/06/2026&Tdate=30/06/2026&ViewType=G")
        Assert.That(answer.Content.Headers.ContentType.CharSet, [Is].EqualTo("utf-8"))
        ' The culture result's collection date, a Date turned into text without a format.
        Assert.That(answer.Content.ReadAsStringAsync().Result, Does.Contain("Date:</div>12/06/2026 08:00:00"))
    End Sub

    <Test>
    Public Sub DoctorSignature_AnswersTheImageOfADoctorWithOne()
        Dim client As New PageClient("TU1")
        Dim answer = client.Client.GetAsync(PageClient.BaseUrl & "/AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=TD1").Result
        Assert.That(CInt(answer.StatusCode), [Is].EqualTo(200))
        Assert.That(answer.Content.Headers.ContentType.MediaType, [Is].EqualTo("image/png"))
        Assert.That(answer.Content.ReadAsByteArrayAsync().Result.Take(4).ToArray(), [Is].EqualTo(New Byte() {&H89, &H50, &H4E, &H47}))

        answer = client.Client.GetAsync(PageClient.BaseUrl & "/AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=TD2").Result
        Assert.That(CInt(answer.StatusCode), [Is].EqualTo(404))
        Assert.That(answer.Content.ReadAsByteArrayAsync().Result, [Is].Empty)
    End Sub

    <Test>
    Public Sub AnaesthesiaRecord_LoadsFusionChartsBeforeItsChart()
        Dim client As New PageClient("TU1")
        Dim html = client.GetText("Page=ANASTHESIARECORD&PT_NO=TP1&AnCode=5101&DoCode=TD1&IPNO=TIP1&OPIP=IP")
        Dim chart = html.IndexOf("FusionCharts.setCurrentRenderer")
        Assert.That(html.IndexOf("src=""../fusioncharts/fusioncharts.js"""), [Is].GreaterThan(0).And.LessThan(chart))
        Assert.That(html.IndexOf("src=""../fusioncharts/fusioncharts.charts.js"""), [Is].GreaterThan(0).And.LessThan(chart))
        Dim script = client.Client.GetAsync(PageClient.BaseUrl & "/fusioncharts/fusioncharts.charts.js").Result
        Assert.That(CInt(script.StatusCode), [Is].EqualTo(200))
    End Sub

    <Test>
    Public Sub GraphicalAssessmentWithImages_IsAPdfThatHoldsThem()
        ' The visit's image, at the site path the print links (no web image path is set).
        Dim imagePath = Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "src", "TP1", "Assessment", "7pelvis.png")
        Directory.CreateDirectory(Path.GetDirectoryName(imagePath))
        File.WriteAllBytes(imagePath, Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAABgAAAAICAAAAADGymC/AAAAGklEQVR42mP4jwMwkC7BAJbEhkgTBptEouUAjdqnWVjf4jMAAAAASUVORK5CYII="))
        Try
            Dim answer = New PageClient("TU1").Get("Page=GRAPHICALASESS&Pt_No=TP1&VisitNo=7V1&DoCode=TD1&PrintPDF=Y")
            Assert.That(answer.Content.Headers.ContentType.MediaType, [Is].EqualTo("application/pdf"))
            ' The 24 x 8 image itself, not the broken-image mark.
            Assert.That(System.Text.Encoding.ASCII.GetString(answer.Content.ReadAsByteArrayAsync().Result), Does.Contain("/Width 24"))
        Finally
            Directory.Delete(Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "src", "TP1"), True)
        End Try
    End Sub

End Class
