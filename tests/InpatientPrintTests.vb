Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' The inpatient prints: the Doctor's Orders (IPINVESTIGATIONDETAILS, IPPRESCRIPTIONS,
''' CPOEMEDICINESIP) and their period postback, PREDISCHARGESUMMARY, DISCHARGEPRESCRIPTION,
''' ADMISSIONHISTORY, EMR_ERDISCHARGESUMMARY, POSTOPORDERS, NURSEASSESSMENTSUMMARY, ANASTHESIARECORD.
''' </summary>
<TestFixture>
Public Class InpatientPrintTests

    ''' <summary>
    ''' Drives the inpatient prints through PageClient. For each admission or visit it checks that
    ''' the right records show, that another patient's records do not, and that an unknown key gives
    ''' the empty-state text or a blank template rather than an error. Today is the current date as
    ''' dd/MM/yyyy in the invariant culture, which is the default period the Doctor's Orders pages
    ''' display, so the assertions hold whatever the machine's culture. PostPeriod replays a period
    ''' postback by scraping the ASP.NET hidden fields from a GET through FieldValue. The PDF test
    ''' rewrites a template on disk and restores it in Finally.
    ''' </summary>
    Private Shared ReadOnly Today As String = Date.Today.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)

    ''' <summary>
    ''' The pattern takes the first tag whose id attribute starts with the given id and reads its
    ''' value attribute, matching lazily so the nearest value after the id is used. It needs id to
    ''' come before value within the tag, and it returns an empty string when nothing matches,
    ''' because Groups(1).Value of a failed match is empty.
    ''' </summary>
    Private Shared Function FieldValue(ByVal html As String, ByVal id As String) As String
        Return Regex.Match(html, "id=""" & id & """[^>]*?value=""([^""]*)""").Groups(1).Value
    End Function

    ''' <summary>
    ''' Opens a Doctor's Orders page, then posts it back as its period bar does: the period in
    ''' hidFdte and hidTdte, btSort as the event target.
    ''' </summary>
    Friend Shared Function PostPeriod(ByVal client As PageClient, ByVal query As String, ByVal fromDate As String, ByVal toDate As String) As String
        ' The GET supplies the view state, event validation and hidOpnKey that this page issued,
        ' so the postback carries the state ASP.NET expects from its own form.
        Dim html = client.GetText(query)
        ' __EVENTTARGET set to btSort is ASP.NET's way of naming the control whose postback event
        ' the server raises. The hidden hidFdte and hidTdte and the visible txtFrom and txtTo all
        ' receive the same two dates.
        Dim fields As New Dictionary(Of String, String) From {
            {"__EVENTTARGET", "btSort"}, {"__EVENTARGUMENT", ""},
            {"__VIEWSTATE", FieldValue(html, "__VIEWSTATE")}, {"__EVENTVALIDATION", FieldValue(html, "__EVENTVALIDATION")},
            {"hidFdte", fromDate}, {"hidTdte", toDate}, {"hidOpnKey", FieldValue(html, "hidOpnKey")},
            {"txtFrom", fromDate}, {"txtTo", toDate}}
        ' The postback goes to the same URL with the same query string, as the page's own form
        ' would post it.
        Dim answer = client.Client.PostAsync(PageClient.BaseUrl & "/EMR/PrintPreview.aspx?" & query, New FormUrlEncodedContent(fields)).Result
        Assert.That(CInt(answer.StatusCode), [Is].EqualTo(200), query)
        Return answer.Content.ReadAsStringAsync().Result
    End Function

    <Test>
    Public Sub IPInvestigations_ShowEachAdmissionsInvestigationsOfTheDay()
        Dim client As New PageClient("TU1")
        ' Without a period the page defaults to today: lblFrom shows Today and only that day's
        ' investigations print, so the older X-ray is absent.
        Dim html = client.GetText("Page=IPINVESTIGATIONDETAILS&PT_NO=TP1&IPNo=TIP1&DoCode=TD1")
        Assert.That(html, Does.Contain("<label id=""lblFrom"" style=""font-weight: bold; color: rgb(23, 133, 230);"">" & Today & "</label>"))
        Assert.That(html, Does.Contain("Admitted on</td><td>01/12/2026 08:00:00 AM</td><td>Ward / Bed</td><td>Test Ward / B-7"))
        Assert.That(html, Does.Contain("TEST SERUM SODIUM"))
        Assert.That(html, Does.Not.Contain("TEST CHEST X-RAY OLD"))

        html = client.GetText("Page=IPINVESTIGATIONDETAILS&PT_NO=TP2&IPNo=TIP2&DoCode=TD2")
        Assert.That(html, Does.Contain("TEST MRI BRAIN WITH CONTRAST"))
        Assert.That(html, Does.Not.Contain("TEST SERUM SODIUM"))

        ' An IP number without orders: the page with its empty table.
        html = client.GetText("Page=IPINVESTIGATIONDETAILS&PT_NO=TP1&IPNo=5NOIP&DoCode=TD1")
        Assert.That(html, Does.Contain("Investigations not found"))
    End Sub

    <Test>
    Public Sub IPPrescriptions_ShowTheDaysMedicinesWithTheirStatus()
        Dim client As New PageClient("TU1")
        ' Each medicine's status prints in its own cell after a leading space.
        Dim html = client.GetText("Page=IPPRESCRIPTIONS&PT_NO=TP1&IPNo=TIP1&DoCode=TD1")
        Assert.That(html, Does.Contain("INJ. TEST CEFAZOLIN"))
        Assert.That(html, Does.Contain("<td> Continue</td>"))
        ' A medicine given at several times: one dose and one frequency line per time.
        Assert.That(html, Does.Contain("Early 2 07:00<br />Late  1  19:00<br />"))
        Assert.That(html, Does.Contain("<td> Stat & Continue</td>"))
        Assert.That(html, Does.Not.Contain("TAB. TEST OLDCILLIN"))
        ' The test hospital has no automatic drug schedule setting "N": no period and quantity columns.
        Assert.That(html, Does.Not.Contain("> Qty</td>"))

        html = client.GetText("Page=IPPRESCRIPTIONS&PT_NO=TP2&IPNo=TIP2&DoCode=TD2")
        Assert.That(html, Does.Contain("SYP. TEST LACTULOSE"))
        Assert.That(html, Does.Not.Contain("INJ. TEST CEFAZOLIN"))

        html = client.GetText("Page=IPPRESCRIPTIONS&PT_NO=TP1&IPNo=5NOIP&DoCode=TD1")
        Assert.That(html, Does.Contain("Prescriptions not found"))

        ' A doctor without a round on the admission today has no orders of the day.
        html = client.GetText("Page=IPPRESCRIPTIONS&PT_NO=TP1&IPNo=TIP1&DoCode=TD2")
        Assert.That(html, Does.Contain("Prescriptions not found"))
        Assert.That(html, Does.Not.Contain("CEFAZOLIN"))
    End Sub

    <Test>
    Public Sub CpoeMedicinesIP_ShowTheDaysMedicinesWithoutThePeriodBar()
        Dim client As New PageClient("TU1")
        ' This page shows the same kind of medicine list as IPPRESCRIPTIONS, but the divPeriod bar
        ' is left out of the markup.
        Dim html = client.GetText("Page=CPOEMEDICINESIP&PT_NO=TP2&IPNo=TIP2&DoCode=TD2")
        Assert.That(html, Does.Contain("SYP. TEST LACTULOSE"))
        Assert.That(html, Does.Contain("<td> Stop</td>"))
        Assert.That(html, Does.Not.Contain("id=""divPeriod"""))

        html = client.GetText("Page=CPOEMEDICINESIP&PT_NO=TP1&IPNo=TIP1&DoCode=TD1")
        Assert.That(html, Does.Contain("INJ. TEST CEFAZOLIN"))
        Assert.That(html, Does.Not.Contain("SYP. TEST LACTULOSE"))
    End Sub

    <Test>
    Public Sub DoctorsOrders_PeriodPostBackShowsTheOrdersOfThoseDays()
        Dim client As New PageClient("TU1")
        ' The period runs from the admission day to Today. The labels switch to from and to, and
        ' txtFrom shows the posted value back.
        Dim html = PostPeriod(client, "Page=IPPRESCRIPTIONS&PT_NO=TP1&IPNo=TIP1&DoCode=TD1", "01/12/2026", Today)
        Assert.That(html, Does.Contain("<label id=""lblInvestOn"">from</label>"))
        Assert.That(html, Does.Contain("<label id=""lblInvgstTo"">to</label>"))
        Assert.That(html, Does.Contain("name=""txtFrom"" id=""txtFrom"" type=""text"" value=""01/12/2026"""))
        ' The older round's stopped medicine and post-op order under their own day, then today's.
        Assert.That(html, Does.Contain("color :red;'>02/12/2026</td>"))
        ' GreaterThan(0) rules out -1 for a missing name, and LessThan the CEFAZOLIN position
        ' proves the older day's medicine prints before today's.
        Assert.That(html.IndexOf("TAB. TEST OLDCILLIN"), [Is].GreaterThan(0).And.LessThan(html.IndexOf("INJ. TEST CEFAZOLIN")))
        Assert.That(html, Does.Contain("INJ. TEST OPIOID"))

        ' A period that ends before today brings in the older X-ray and leaves out today's sodium
        ' test.
        html = PostPeriod(client, "Page=IPINVESTIGATIONDETAILS&PT_NO=TP1&IPNo=TIP1&DoCode=TD1", "01/12/2026", "03/12/2026")
        Assert.That(html, Does.Contain("TEST CHEST X-RAY OLD"))
        Assert.That(html, Does.Not.Contain("TEST SERUM SODIUM"))

        ' An empty To date: the orders of the day again.
        html = PostPeriod(client, "Page=IPPRESCRIPTIONS&PT_NO=TP1&IPNo=TIP1&DoCode=TD1", "01/12/2026", "")
        Assert.That(html, Does.Contain("INJ. TEST CEFAZOLIN"))
        Assert.That(html, Does.Not.Contain("TAB. TEST OLDCILLIN"))
    End Sub

    <Test>
    Public Sub PreDischargeSummary_ShowsTheSummaryItemsSurgeryAndTheMedicinesGoingOn()
        Dim client As New PageClient("TU1")
        ' Each summary item prints as a label cell followed by a ": value" cell, with an ampersand
        ' in the stored text encoded.
        Dim html = client.GetText("Page=PREDISCHARGESUMMARY&PT_NO=TP1&IPNo=TIP1&DoCode=TD1")
        Assert.That(html, Does.Contain("Test Complaints</td>"))
        Assert.That(html, Does.Contain("<td>: Palpitations &amp; breathlessness</td>"))
        ' An item the summary leaves empty is not printed.
        Assert.That(html, Does.Not.Contain("Test Condition"))
        ' This admission has no surgery, so the Surgery Details section does not print at all.
        Assert.That(html, Does.Not.Contain("Surgery Details"))
        Assert.That(html, Does.Contain("INJ. TEST CEFAZOLIN"))
        Assert.That(html, Does.Contain("Test advice: daily weight"))

        ' Today's round stopped its only medicine: the advice comes from the previous round.
        html = client.GetText("Page=PREDISCHARGESUMMARY&PT_NO=TP2&IPNo=TIP2&DoCode=TD2")
        Assert.That(html, Does.Contain("<td>: Fully alert</td>"))
        ' Times on this print use a lower-case am/pm suffix, which the exact match depends on.
        Assert.That(html, Does.Contain("<td>: 21/11/2026 03:30:00 pm</td>"))
        Assert.That(html, Does.Contain("<td>: Test lumbar drain</td>"))
        Assert.That(html, Does.Contain("TAB. TEST LEVETIRACETAM"))
        Assert.That(html, Does.Contain("<td> Stat</td>"))
        Assert.That(html, Does.Not.Contain("SYP. TEST LACTULOSE"))
        Assert.That(html, Does.Not.Contain("Palpitations"))

        ' With an empty IPNo the patient header prints without the medicine table, since its Sl.No
        ' header is absent.
        html = client.GetText("Page=PREDISCHARGESUMMARY&PT_NO=TP2&IPNo=&DoCode=TD2")
        Assert.That(html, Does.Contain("Kenji Sato"))
        Assert.That(html, Does.Not.Contain("Sl.No"))
    End Sub

    <Test>
    Public Sub DischargePrescription_ShowsEachSummarysMedicinesAdviceDiagnosesAndAllergies()
        Dim client As New PageClient("TU1")
        ' The admission time here also uses the lower-case suffix.
        Dim html = client.GetText("Page=DISCHARGEPRESCRIPTION&PT_NO=TP1&IPNo=TIP1&DoCode=TD1")
        Assert.That(html, Does.Contain("Admitted on</td><td>01/12/2026 08:00:00 am"))
        Assert.That(html, Does.Contain("TAB. TEST BISOPROLOL"))
        ' Dose and frequency cells stack one value per time, each followed by <br />; for example,
        ' two times give 5<br />2.5<br />.
        Assert.That(html, Does.Contain("<td class='TableData'>5<br />2.5<br /></td>"))
        Assert.That(html, Does.Contain("Mon-Fri 4Weeks<br />Sat-Sun 4Weeks<br />"))
        Assert.That(html, Does.Contain("<b>I48.9</b> - Atrial fibrillation"))
        ' The secondary diagnosis prints prefixed by "? " before its bold code, and the regex
        ' allows whitespace between the cells.
        Assert.That(html, Does.Match("Secondary Diagnosis </td>\s*<td>\? \s*<b>I10</b>"))
        Assert.That(html, Does.Contain("1. Sulfonamide"))
        Assert.That(html, Does.Contain("Test advice: low salt diet"))

        ' TIP2's medicine was changed later; its advice is asked for as a list.
        html = client.GetText("Page=DISCHARGEPRESCRIPTION&PT_NO=TP2&IPNo=TIP2&DoCode=TD2&TabularOtherAdv=Y")
        ' A medicine changed after admission gets a red date row for the day it changed.
        Assert.That(html, Does.Contain("color :red;'>26/11/2026</td>"))
        Assert.That(html, Does.Contain("TAB. TEST TOPIRAMATE"))
        ' TabularOtherAdv=Y puts the advice and its duration into table cells, so the plain advice
        ' sentence is absent.
        Assert.That(html, Does.Contain("<td class='TableData'>Test seizure diary</td>"))
        Assert.That(html, Does.Contain("<td class='TableData'>3Months</td>"))
        Assert.That(html, Does.Not.Contain("Test advice: no driving"))
        Assert.That(html, Does.Contain("<b>G40.9</b>"))
        Assert.That(html, Does.Not.Contain("BISOPROLOL"))

        html = client.GetText("Page=DISCHARGEPRESCRIPTION&PT_NO=TP2&IPNo=5NOIP&DoCode=TD2")
        Assert.That(html, Does.Contain("Prescriptions not found"))

        ' The second day's two medicines of 09:00 under one time; a zero dose of several: the single dose and its UOM.
        html = client.GetText("Page=DISCHARGEPRESCRIPTION&PT_NO=16CP1&IPNo=16CIP1&DoCode=TD1")
        ' Exactly three elements carry the colour rgb(196, 192, 101), so an extra time row or two
        ' times merged wrongly would change the count.
        Assert.That(Regex.Matches(html, "rgb\(196, 192, 101\)").Count, [Is].EqualTo(3))
        ' The regex fixes the column order: the medicine, then the single dose 2, then TABLET as
        ' the UOM, then the frequency.
        Assert.That(html, Does.Match("16C FOUR</td>\s*<td class='TableData'>2</td>\s*<td class='TableData'>TABLET</td>\s*<td class='TableData'>Morning 5Days"))
    End Sub

    <Test>
    Public Sub AdmissionHistory_ShowsEachVisitsHistoryAndGoesOutAsPdfWhenTheTemplateAsks()
        Dim client As New PageClient("TU1")
        ' Each visit's history shows its complaint, vitals, bed, author and a number cell, and
        ' that number differs between the two patients.
        Dim html = client.GetText("Page=ADMISSIONHISTORY&PT_NO=TP1&VisitNo=5IP1&OPIP=IP&DoCode=TD1")
        Assert.That(html, Does.Contain("<td>Test palpitations</td>"))
        Assert.That(html, Does.Contain("Pulse 132 /min, BP 140/90"))
        Assert.That(html, Does.Contain("<td>Bed</td><td>B-5</td>"))
        Assert.That(html, Does.Contain("Prepared by Grace Hopper on 01/12/2026 09:00:00 AM"))
        Assert.That(html, Does.Contain("<td>5100</td>"))

        html = client.GetText("Page=ADMISSIONHISTORY&PT_NO=TP2&VisitNo=TIP2&OPIP=IP&DoCode=TD2")
        Assert.That(html, Does.Contain("<td>Test seizure at work</td>"))
        Assert.That(html, Does.Contain("<td>5200</td>"))
        Assert.That(html, Does.Not.Contain("Test palpitations"))

        ' A visit without a history: the template as it is, no server error.
        html = client.GetText("Page=ADMISSIONHISTORY&PT_NO=TP1&VisitNo=5NOVISIT&OPIP=IP&DoCode=TD1")
        Assert.That(html, Does.Contain("Marta Lopez"))
        Assert.That(html, Does.Not.Contain("Test palpitations"))

        ' A hospital whose template holds PDFFORMAT gets the history as a PDF download.
        Dim templatePath = Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "src", "html", "AdmissionHistory.htm")
        Dim template = File.ReadAllText(templatePath)
        Try
            File.WriteAllText(templatePath, template & "<!-- PDFFORMAT -->")
            ' client.Get returns the raw response, which is needed to read its headers and bytes
            ' instead of text.
            Dim answer = client.Get("Page=ADMISSIONHISTORY&PT_NO=TP2&VisitNo=TIP2&OPIP=IP&DoCode=TD2")
            Assert.That(answer.Content.Headers.ContentType.MediaType, [Is].EqualTo("application/pdf"))
            ' The download file name ends in the patient number followed by .pdf.
            Assert.That(answer.Content.Headers.ContentDisposition.ToString(), Does.Contain("_TP2.pdf"))
            Dim bytes = answer.Content.ReadAsByteArrayAsync().Result
            ' Every PDF file starts with the five ASCII bytes %PDF-, so this confirms the body is
            ' a real PDF and not HTML sent with a PDF header.
            Assert.That(Text.Encoding.ASCII.GetString(bytes, 0, 5), [Is].EqualTo("%PDF-"))
        Finally
            File.WriteAllText(templatePath, template)
        End Try
    End Sub

    <Test>
    Public Sub ERDischargeSummary_ShowsEachVisitsSummaryTreatmentAndSignature()
        Dim client As New PageClient("TU1")
        ' visitdate goes with VisitNo. The summary shows the hospital, the doctor, the arrival
        ' time, complaint, diagnosis, treatment, nurse and mode of arrival.
        Dim html = client.GetText("Page=EMR_ERDISCHARGESUMMARY&PT_NO=TP1&VisitNo=5TV1&DoCode=TD1&visitdate=30/11/2026")
        Assert.That(html, Does.Contain("<h2>Test Valley Hospital</h2>"))
        Assert.That(html, Does.Contain("<td>Attending doctor</td><td>Dr. Grace Hopper</td>"))
        Assert.That(html, Does.Contain("<td>Arrived on</td><td>30/11/2026 22:50:00</td>"))
        Assert.That(html, Does.Contain("Test fast heart beat"))
        Assert.That(html, Does.Contain("> R00.2</b> - Test palpitations diagnosis"))
        Assert.That(html, Does.Contain("Test dextrose 5%"))
        Assert.That(html, Does.Contain("<td style='text-align: left;'>Tina T.</td>"))
        Assert.That(html, Does.Contain("<td>Ambulance</td>"))
        ' A signed summary embeds the signature as an image request that carries the doctor code.
        Assert.That(html, Does.Contain("EMR-GetDocSignature&docode=TD1"))

        html = client.GetText("Page=EMR_ERDISCHARGESUMMARY&PT_NO=TP2&VisitNo=5TV2&DoCode=TD2&visitdate=20/11/2026")
        Assert.That(html, Does.Contain("<b>? R56.9</b>"))
        Assert.That(html, Does.Contain("Inj. Test Ativan (Lorazepam)"))
        Assert.That(html, Does.Contain("<td>Own Transport</td>"))
        Assert.That(html, Does.Contain("Test asthma"))
        Assert.That(html, Does.Not.Contain("Test fast heart beat"))
        ' Not signed: the doctor's name without the signature image.
        Assert.That(html, Does.Contain("Dr. Alan Turing</span>"))
        Assert.That(html, Does.Not.Contain("EMR-GetDocSignature"))

        ' A visit without a discharge summary: its rows hidden, no server error.
        html = client.GetText("Page=EMR_ERDISCHARGESUMMARY&PT_NO=TP2&VisitNo=5NOVISIT&DoCode=TD2&visitdate=20/11/2026")
        Assert.That(html, Does.Contain("Kenji Sato"))
        ' Sections without data stay in the markup as rows hidden with display:none.
        Assert.That(html, Does.Contain("<tr style=""display:none;""><td class=""DisHead"">Reason for admission</td></tr>"))

        html = client.GetText("Page=EMR_ERDISCHARGESUMMARY&PT_NO=TP1&VisitNo=16DV1&DoCode=TD1&visitdate=03/12/2026")
        ' The summary encodes stored text in the same way as the other prints.
        Assert.That(html, Does.Contain("BP &lt; 140 &amp; stable"))
    End Sub

    <Test>
    Public Sub PostOpOrders_ShowEachAdmissionsPostOperativeOrdersOnly()
        Dim client As New PageClient("TU1")
        ' Only post-operative orders print, with a status such as Stop After Course, and the
        ' admission's ordinary medicine is left out.
        Dim html = client.GetText("Page=POSTOPORDERS&PT_NO=TP1&IPNo=TIP1&DoCode=TD1")
        Assert.That(html, Does.Contain("INJ. TEST OPIOID"))
        Assert.That(html, Does.Contain("<td> Stop After Course</td>"))
        Assert.That(html, Does.Not.Contain("INJ. TEST CEFAZOLIN"))

        html = client.GetText("Page=POSTOPORDERS&PT_NO=TP2&IPNo=TIP2&DoCode=TD2")
        Assert.That(html, Does.Contain("INJ. TEST POSTOPAMOL"))
        Assert.That(html, Does.Not.Contain("INJ. TEST OPIOID"))

        html = client.GetText("Page=POSTOPORDERS&PT_NO=TP2&IPNo=5NOIP&DoCode=TD2")
        Assert.That(html, Does.Contain("Post Op Orders not found"))

        ' A zero dose among several: the single dose, then its UOM.
        html = client.GetText("Page=POSTOPORDERS&PT_NO=16CP1&IPNo=16CIP1&DoCode=TD1")
        ' As in the discharge prescription, the regex fixes the order of single dose 2, UOM Mg and
        ' frequency.
        Assert.That(html, Does.Match("16C MORPHINE</td>\s*<td class='TableData'>2</td>\s*<td class='TableData'>Mg</td>\s*<td class='TableData'>Morning"))
    End Sub

    <Test>
    Public Sub NurseAssessmentSummary_ShowsEachVisitsSavedAssessment()
        Dim client As New PageClient("TU1")
        ' AssDoCode and VisitDate select the saved assessment, and the approver prints with the
        ' qualification after the name.
        Dim html = client.GetText("Page=NURSEASSESSMENTSUMMARY&PT_NO=TP1&AssDoCode=TD1&DoCode=TD1&VisitNo=TIP1&CModule=NURSEASSESSMENT&VisitDate=02/12/2026")
        Assert.That(html, Does.Contain("<p>Test Morse fall score 25</p>"))
        Assert.That(html, Does.Contain("<td>Visit Date</td><td>02/12/2026</td>"))
        Assert.That(html, Does.Contain("<td>Approved by</td><td>Grace Hopper MBBS</td>"))

        html = client.GetText("Page=NURSEASSESSMENTSUMMARY&PT_NO=TP2&AssDoCode=TD2&DoCode=TD2&VisitNo=TIP2&CModule=NURSEASSESSMENT&VisitDate=21/11/2026")
        Assert.That(html, Does.Contain("<p>Test Glasgow coma scale 15</p>"))
        Assert.That(html, Does.Not.Contain("Morse"))

        ' Without the approving doctor: the assessment approved by the visit's doctor.
        html = client.GetText("Page=NURSEASSESSMENTSUMMARY&PT_NO=TP1&DoCode=TD1&VisitNo=TIP1")
        Assert.That(html, Does.Contain("<p>Test Morse fall score 25</p>"))
    End Sub

    <Test>
    Public Sub AnaesthesiaRecord_ShowsEachRecordWithItsInpatientOrOutpatientVitals()
        Dim client As New PageClient("TU1")
        ' OPIP=IP with IPNO reads the admission's vitals, while OPIP=OP with VisitNo reads the
        ' visit's vitals further down.
        Dim html = client.GetText("Page=ANASTHESIARECORD&PT_NO=TP1&AnCode=5101&DoCode=TD1&IPNO=TIP1&OPIP=IP")
        Assert.That(html, Does.Contain("<td>Theatre</td><td>Test Theatre One</td>"))
        Assert.That(html, Does.Contain("<td>Surgeon</td><td>Grace Hopper</td><td>Anaesthesiologist</td><td>Alan Turing</td>"))
        ' Angle brackets in stored text are encoded as &lt; and &gt;.
        Assert.That(html, Does.Contain("Test grade &lt;2&gt;"))
        ' The airway and IV tables number on from each other.
        Assert.That(html, Does.Match("top;'>1</td>\s*<td[^>]*>Test laryngeal mask"))
        ' The laryngeal mask is number 1 in the airway table and the cannula is number 2 in the IV
        ' table, so the numbering carries on across the two tables.
        Assert.That(html, Does.Match("top;'>2</td>\s*<td[^>]*>Test 20G cannula"))
        Assert.That(html, Does.Contain("Test etomidate 14 mg"))
        Assert.That(html, Does.Contain(">Test Prone</td>"))
        ' Inpatient vitals of the admission.
        Assert.That(html, Does.Contain(">141</td>"))
        Assert.That(html, Does.Contain("PCO<sub>2</sub>"))

        ' An outpatient record: the visit's vitals that stand, not the struck-out reading.
        html = client.GetText("Page=ANASTHESIARECORD&PT_NO=TP2&AnCode=5102&DoCode=TD2&VisitNo=5TV2&OPIP=OP")
        Assert.That(html, Does.Contain("<td>Anaesthesia</td><td>Test spinal anaesthesia</td>"))
        Assert.That(html, Does.Contain("<td>Theatre</td><td>Test Theatre Two</td>"))
        Assert.That(html, Does.Contain(">67</td>"))
        ' The struck-out reading's value does not appear in any cell.
        Assert.That(html, Does.Not.Contain(">99</td>"))
        Assert.That(html, Does.Contain("CRT (sec)"))
        Assert.That(html, Does.Not.Contain("Test laryngeal mask"))

        ' An unknown record: the template's fields stay empty, no server error.
        html = client.GetText("Page=ANASTHESIARECORD&PT_NO=TP1&AnCode=5999&DoCode=TD1&IPNO=TIP1&OPIP=IP")
        ' With the unknown AnCode 5999 the patient header still prints, but no theatre does.
        Assert.That(html, Does.Contain("Marta Lopez"))
        Assert.That(html, Does.Not.Contain("Test Theatre One"))
    End Sub

End Class
