''' <summary>
''' The physiotherapy prints (PHYSIOTHERAPYPREVIEW, PHYSIOTHERAPYPREVRESULTS,
''' PHYSIOTHERAPYREQPREVIEW, PHYSIORESULTPRINT) and the dynamic form print (EMR_DYNAMICPAGEPRINT).
''' </summary>
<TestFixture>
Public Class PhysiotherapyAndDynamicPageTests

    <Test>
    Public Sub PhysioPreview_ShowsEachPatientsNote()
        ' Each request in this test goes through this one client, which is built with the user
        ' code TU1.
        Dim client As New PageClient("TU1")
        ' TP1's request asks for one note on 02/09/2026 with a session description. The asserts
        ' expect that note's details, but not the text "Swelling reduced". They also expect no
        ' unfilled [DiagRemark] template field to be left in the page.
        Dim html = client.GetText("Page=PHYSIOTHERAPYPREVIEW&PT_NO=TP1&PhysioCode=811&Resultdate=02/09/2026&phycnt=1&SessionDesc=Dawn")
        Assert.That(html, Does.Contain("Marta Lopez"))
        ' The exact string expects the doctor's name and qualification joined by a comma with no
        ' space. The previous-results print later expects a different spacing for the same doctor.
        Assert.That(html, Does.Contain(": Dr.Grace Hopper,MBBS"))
        Assert.That(html, Does.Contain("Test Traction"))
        ' The regex allows any whitespace around the <br />. It expects two machines of one
        ' procedure in one cell, in this order, separated by a line break.
        Assert.That(html, Does.Match("Tractor X1\s*<br />\s*Tractor X2"))
        Assert.That(html, Does.Contain("Soft collar at night"))
        Assert.That(html, Does.Contain("Cervical spondylosis"))
        Assert.That(html, Does.Contain(":Traction for neck"))
        Assert.That(html, Does.Contain(":02/09/2026"))
        Assert.That(html, Does.Not.Contain("Swelling reduced"))
        Assert.That(html, Does.Not.Contain("[DiagRemark]"))

        ' Another patient and request, with no session description. The last assert checks that
        ' none of TP1's procedures leaks into TP2's slip.
        html = client.GetText("Page=PHYSIOTHERAPYPREVIEW&PT_NO=TP2&PhysioCode=812&Resultdate=22/11/2026&phycnt=1")
        Assert.That(html, Does.Contain("Kenji Sato"))
        Assert.That(html, Does.Contain("Knee swelling down"))
        Assert.That(html, Does.Contain("Knee sprain"))
        Assert.That(html, Does.Not.Contain("Test Traction"))

        ' A note count with no note: the slip without the procedure table.
        html = client.GetText("Page=PHYSIOTHERAPYPREVIEW&PT_NO=TP1&PhysioCode=811&Resultdate=02/09/2026&phycnt=9")
        Assert.That(html, Does.Contain("Marta Lopez"))
        ' Sl.No is a header of the procedure table. Its absence, together with the patient name
        ' above, shows that only the table is dropped.
        Assert.That(html, Does.Not.Contain("Sl.No"))

        ' A procedure row without procedure, machine, note or therapist: each empty cell kept in its column.
        html = client.GetText("Page=PHYSIOTHERAPYPREVIEW&PT_NO=16CP1&PhysioCode=967001&Resultdate=05/10/2026&phycnt=1")
        ' After the serial cell ">1</td>", {3} requires exactly three empty TableData cells, then
        ' the "Walk daily" cell, then one more empty cell and the row end. A dropped or extra
        ' empty cell shifts the columns and fails the match.
        Assert.That(html, Does.Match(">1</td>\s*(<td class='TableData'></td>\s*){3}<td [^>]*>Walk daily</td>\s*<td class='TableData'></td>\s*</tr>"))
    End Sub

    <Test>
    Public Sub PhysioPreviousResults_ListsTheNotesOfTheDays()
        Dim client As New PageClient("TU1")
        ' The September 2026 range covers both of TP1's notes.
        Dim html = client.GetText("Page=PHYSIOTHERAPYPREVRESULTS&PT_NO=TP1&PhysioCode=811&FromDate=01/09/2026&ToDate=30/09/2026")
        Assert.That(html, Does.Contain("Start Date"))
        ' This print has its own spacing: two spaces after the colon, two before "Day(s)", and no
        ' separator between the doctor's name and qualification.
        Assert.That(html, Does.Contain(":  02/09/2026"))
        Assert.That(html, Does.Contain("7  Day(s)"))
        Assert.That(html, Does.Contain(" : Dr. Grace HopperMBBS"))
        ' Both notes, the older first, numbered on across them.
        Assert.That(html.IndexOf("Note Date : 02/09/2026"), [Is].LessThan(html.IndexOf("Note Date : 05/09/2026")))
        Assert.That(html, Does.Contain("Session :Dawn Session"))
        ' A serial of 2 shows that the row numbers carry on from the first note instead of
        ' restarting at 1.
        Assert.That(html, Does.Contain(">2</td>"))
        Assert.That(html, Does.Contain("C5-C6"))

        html = client.GetText("Page=PHYSIOTHERAPYPREVRESULTS&PT_NO=TP2&PhysioCode=812&FromDate=01/11/2026&ToDate=30/11/2026")
        Assert.That(html, Does.Contain("Note Date : 22/11/2026"))
        Assert.That(html, Does.Contain("Knee swelling down"))
        Assert.That(html, Does.Not.Contain("Neck pain eased"))

        ' Days without notes: the page without any note.
        html = client.GetText("Page=PHYSIOTHERAPYPREVRESULTS&PT_NO=TP1&PhysioCode=811&FromDate=01/01/2020&ToDate=02/01/2020")
        Assert.That(html, Does.Contain("Marta Lopez"))
        Assert.That(html, Does.Not.Contain("Note Date :"))
        ' None of these bracketed template fields may be left in the page when the range holds no
        ' notes. This holds even though the notes are absent.
        Assert.That(html, Does.Not.Match("\[(Details|capStartDate|StartDate|capDuration|Duration|CAPREQDATE|REQDATE|CAPREQDOCTOR|REQDOCTOR)\]"))

        ' A procedure row without procedure, machine, note or therapist: each empty cell kept in its column.
        html = client.GetText("Page=PHYSIOTHERAPYPREVRESULTS&PT_NO=16CP1&PhysioCode=967001&FromDate=01/10/2026&ToDate=31/10/2026")
        ' Same row check as in the preview, except this print gives every cell a width. The three
        ' empty cells may have any percentage, and the last cell must be 20%.
        Assert.That(html, Does.Match(">1</td>\s*(<td class='TableData' style='width:\d+%;'></td>\s*){3}<td [^>]*>Walk daily</td>\s*<td class='TableData' style='width:20%;'></td>\s*</tr>"))
    End Sub

    <Test>
    Public Sub PhysioRequest_ShowsTheScheduleOfAnOutpatientAndAnInpatient()
        Dim client As New PageClient("TU1")
        ' An outpatient request, given with its visit number and doctor code.
        Dim html = client.GetText("Page=PHYSIOTHERAPYREQPREVIEW&PT_NO=TP1&PhysioCode=811&OPIP=OP&VisitNo=8TV1&DoCode=TD1")
        Assert.That(html, Does.Contain("Dr. Outside Referrer"))
        ' The asserts match the exact markup of a row: a label cell, a colon cell, and a value
        ' cell.
        Assert.That(html, Does.Contain("Requested By</td><td>:</td><td>Grace Hopper"))
        Assert.That(html, Does.Contain("Physiotherapist</td><td>:</td><td>Alan Turing"))
        Assert.That(html, Does.Contain("02/09/2026"))
        Assert.That(html, Does.Contain("7 days"))
        Assert.That(html, Does.Contain("Five kilograms"))
        ' Three spaces separate the procedure from the stopped marker. That marker is fixed page
        ' text, not a template field.
        Assert.That(html, Does.Contain("Test Cryotherapy   [Stopped Schedule]"))
        Assert.That(html, Does.Contain("Patient declined"))

        ' An inpatient request has no visit number or doctor code. It shows the requested session
        ' and frequency instead.
        html = client.GetText("Page=PHYSIOTHERAPYREQPREVIEW&PT_NO=TP2&PhysioCode=812&OPIP=IP")
        Assert.That(html, Does.Contain("Kenji Sato"))
        Assert.That(html, Does.Contain("Requested Session"))
        Assert.That(html, Does.Contain("Dawn Session"))
        Assert.That(html, Does.Contain("Twice daily"))
        Assert.That(html, Does.Contain("Ice and rest for knee"))
        Assert.That(html, Does.Not.Contain("Five kilograms"))

        ' Another patient's request: nothing of it is shown.
        html = client.GetText("Page=PHYSIOTHERAPYREQPREVIEW&PT_NO=TP2&PhysioCode=811&OPIP=OP")
        Assert.That(html, Does.Contain("Kenji Sato"))
        Assert.That(html, Does.Not.Contain("Five kilograms"))

        ' An address and a treatment holding '<' and '&' print as the text they are.
        html = client.GetText("Page=PHYSIOTHERAPYREQPREVIEW&PT_NO=16CP1&PhysioCode=967001&OPIP=OP&VisitNo=16CV1&DoCode=TD1")
        ' The '&' and '<' must come out HTML-encoded in both the address and the treatment.
        Assert.That(html, Does.Contain("12 Elm St &amp; 3rd Ave,Flat 4"))
        Assert.That(html, Does.Contain("Heat pack &lt; 20 min &amp; rest"))
    End Sub

    <Test>
    Public Sub PhysioResultPrint_ShowsTheNotesInBothLayouts()
        Dim client As New PageClient("TU1")
        ' Docode and ReqDoCode are separate parameters. Here ReqDoCode TD1 is expected to print as
        ' Grace Hopper.
        Dim html = client.GetText("Page=PHYSIORESULTPRINT&PT_NO=TP1&PhysioCode=811&Docode=TD2&ReqDoCode=TD1")
        ' The diagnosis is followed by its remark in parentheses and a trailing comma.
        Assert.That(html, Does.Contain("Cervical spondylosis(C5-C6),"))
        Assert.That(html, Does.Contain("Traction for neck"))
        Assert.That(html, Does.Contain("Session: Dawn Session"))
        ' This compares positions to check that the earlier note's text comes before the later
        ' note's date.
        Assert.That(html.IndexOf("Neck pain eased"), [Is].LessThan(html.IndexOf("05/09/2026")))
        Assert.That(html, Does.Contain("Swelling reduced"))
        Assert.That(html, Does.Contain("Grace Hopper"))

        ' PhyClose=Y selects the second layout. It is given for TP2's request only.
        html = client.GetText("Page=PHYSIORESULTPRINT&PT_NO=TP2&PhysioCode=812&PhyClose=Y&ReqDoCode=TD2")
        Assert.That(html, Does.Contain("Kenji Sato"))
        Assert.That(html, Does.Contain("22/11/2026"))
        Assert.That(html, Does.Contain("Keep leg raised"))
        Assert.That(html, Does.Not.Contain("Neck pain eased"))

        ' An unknown request: the patient without notes.
        html = client.GetText("Page=PHYSIORESULTPRINT&PT_NO=TP2&PhysioCode=899&ReqDoCode=TD2")
        Assert.That(html, Does.Contain("Kenji Sato"))
        ' An unknown request code leaves out the "Procedure" heading, but the patient still
        ' prints.
        Assert.That(html, Does.Not.Contain("Procedure</div>"))
    End Sub

    <Test>
    Public Sub DynamicPage_PrintsTheSavedFormOfAnOutpatientAndAnInpatient()
        Dim client As New PageClient("TU1")
        ' An outpatient form is looked up by its consultation key, doctor code and page action.
        Dim html = client.GetText("Page=EMR_DYNAMICPAGEPRINT&PAGETYPE=8TFORM&PAGENAME=Test+Form&PT_NO=TP1&PageFor=OP&OPNKEY=8TOPN1&DOCODE=TD1&PageAction=Consultation")
        Assert.That(html, Does.Contain("Test Form"))
        Assert.That(html, Does.Contain("<h4>Test Section</h4>"))
        ' A text value is wrapped in a pre-wrap span so that its line breaks and spacing print as
        ' saved.
        Assert.That(html, Does.Contain("<b>Test Field A</b> : <span style='white-space:pre-wrap;'>Alpha value</span>"))
        ' The jump field prints its answer plainly, without the span, and the inner value is
        ' expected too. "Test Field B" must not appear for this saved form.
        Assert.That(html, Does.Contain("<b>Test Jump</b> : Yes"))
        Assert.That(html, Does.Contain("Inner value"))
        Assert.That(html, Does.Not.Contain("Test Field B"))
        Assert.That(html, Does.Contain("display:block"))

        ' An inpatient form is looked up by its admission and consultation numbers instead of
        ' OPNKEY. The asserts expect the ward, bed and date on the header.
        html = client.GetText("Page=EMR_DYNAMICPAGEPRINT&PAGETYPE=8TFORM&PAGENAME=Test+Form&PT_NO=TP2&PageFor=IP&IPNO=TIP2&ICNSLNO=8TICN2")
        Assert.That(html, Does.Contain("Kenji Sato"))
        Assert.That(html, Does.Contain("Beta value"))
        Assert.That(html, Does.Contain("Test Ward"))
        Assert.That(html, Does.Contain("B-9"))
        Assert.That(html, Does.Contain("20/11/2026"))
        Assert.That(html, Does.Not.Contain("Alpha value"))
        Assert.That(html, Does.Not.Contain("Test Section"))

        ' An unknown form: the heading and patient without details.
        html = client.GetText("Page=EMR_DYNAMICPAGEPRINT&PAGETYPE=8NOFORM&PAGENAME=No+Form&PT_NO=TP1&PageFor=OP&OPNKEY=8TOPN1")
        ' An unknown form type still prints the page name given in the request.
        Assert.That(html, Does.Contain("No Form"))
        Assert.That(html, Does.Not.Contain("Alpha value"))
    End Sub

    <Test>
    Public Sub DynamicPage_PriorConsultationPrintsTheWholeForm_DatesLimitTheValues()
        Dim client As New PageClient("TU1")
        ' The key 8TNEW is paired with the prior key 8TOPN1. The asserts expect the prior form's
        ' values and every field of the form, with "Test Field B" printed as an empty span.
        Dim html = client.GetText("Page=EMR_DYNAMICPAGEPRINT&PAGETYPE=8TFORM&PAGENAME=Test+Form&PT_NO=TP1&PageFor=OP&OPNKEY=8TNEW&PriorOpnKey=8TOPN1")
        Assert.That(html, Does.Contain("Alpha value"))
        Assert.That(html, Does.Contain("<b>Test Field B</b> : <span style='white-space:pre-wrap;'></span>"))

        ' A date range starting 02/09/2026 removes both the "Alpha value" and its section from the
        ' same consultation's print.
        html = client.GetText("Page=EMR_DYNAMICPAGEPRINT&PAGETYPE=8TFORM&PAGENAME=Test+Form&PT_NO=TP1&PageFor=OP&OPNKEY=8TOPN1&FrmDate=02/09/2026&ToDate=30/09/2026")
        Assert.That(html, Does.Not.Contain("Alpha value"))
        Assert.That(html, Does.Not.Contain("Test Section"))
    End Sub

End Class
