''' <summary>
''' Patient files, lab and radiology: PATIENTFILE, DSPATIENTFILE, LAB, RADIOLOGY (and its
''' FormatI), RADIOLOGYORDER, EMRMICROBIOLOGY and MRIREQUESTFORM, with the grouping of lab results
''' and results stored as RTF.
''' </summary>
<TestFixture>
Public Class PatientFileLabAndRadiologyTests

    Private Const Lab As String = "Page=LAB&DoCode=TD1&VisitNo=4T1&VisitDate=10/05/2026&PT_NO=TP1&Fdate=01/05/2026&Tdate=31/05/2026"

    <Test>
    Public Sub PatientFile_ShowsEachVisitsComplaintsDiagnosisAndPickedFiles()
        Dim client As New PageClient("TU1")
        Dim html = client.GetText("Page=PATIENTFILE&PT_NO=TP1&VisitNo=4T1&DoCode=TD1&physlno=4101&imgCode=4101")
        Assert.That(html, Does.Contain("Headache (2 Days)"))
        Assert.That(html, Does.Contain("Throbbing, left side"))
        Assert.That(html, Does.Contain("G44.2</b> - Tension-type headache"))
        Assert.That(html, Does.Contain("Rest and fluids"))
        Assert.That(html, Does.Contain("Avoid screens at night"))
        ' Only the picked file, from the folder's logical name under the PatientFileFolder setting.
        Assert.That(html, Does.Contain("src='/PatientFiles/TP1/Scans/ct-head.png'"))
        Assert.That(html, Does.Contain("Old CT head <b />"))
        Assert.That(html, Does.Contain("Document Date:01/12/2025"))
        Assert.That(html, Does.Not.Contain("File left out"))

        html = client.GetText("Page=PATIENTFILE&PT_NO=TP2&VisitNo=4T2&DoCode=TD2&physlno=4102&imgCode=4103")
        Assert.That(html, Does.Contain("Dizzy spells since Monday"))
        Assert.That(html, Does.Contain("H81.1"))
        Assert.That(html, Does.Contain("/PatientFiles/TP2/Letters/gp-letter.png"))
        Assert.That(html, Does.Not.Contain("Headache"))

        ' A visit without a consultation: the files without complaints or diagnosis.
        html = client.GetText("Page=PATIENTFILE&PT_NO=TP1&VisitNo=4T9&DoCode=TD1&physlno=4101&imgCode=4101")
        Assert.That(html, Does.Contain("Old CT head"))
        Assert.That(html, Does.Not.Contain("Tension-type headache"))

        ' Complaints, plan, diagnosis and file descriptions holding '<' or '&' print as written.
        html = client.GetText("Page=PATIENTFILE&PT_NO=TP1&VisitNo=16BV2&DoCode=TD1&physlno=4101&imgCode=966001")
        For Each expected In {"Chest pain &amp; breathlessness (2 Days)", ">Lasts &lt; 5 minutes<", "Worse on stairs &amp; at night",
                              ">Salt &lt; 5 g &amp; rest<", "Angina &amp; dyspnoea", "ECG &amp; echo report"}
            Assert.That(html, Does.Contain(expected))
        Next
    End Sub

    <Test>
    Public Sub DSPatientFile_ShowsTheFilesOfEachDischargeSummary()
        Dim client As New PageClient("TU1")
        Dim html = client.GetText("Page=DSPATIENTFILE&PT_NO=TP1&DoCode=TD1&dsslno=4101&imgCode=4104")
        Assert.That(html, Does.Contain("src='/PatientFiles/TP1//ds-tp1.png'"))
        Assert.That(html, Does.Contain("TP1 discharge photo"))
        Assert.That(html, Does.Contain("Document Date:05/12/2026"))

        html = client.GetText("Page=DSPATIENTFILE&PT_NO=TP2&DoCode=TD2&dsslno=4102&imgCode=4105")
        Assert.That(html, Does.Contain("TP2 discharge sheet"))
        Assert.That(html, Does.Not.Contain("TP1 discharge photo"))

        ' A summary without files: the page without any.
        html = client.GetText("Page=DSPATIENTFILE&PT_NO=TP2&DoCode=TD2&dsslno=4999&imgCode=4105")
        Assert.That(html, Does.Contain("Kenji Sato"))
        Assert.That(html, Does.Not.Contain("DivFileList"))

        html = client.GetText("Page=DSPATIENTFILE&PT_NO=TP1&DoCode=TD1&dsslno=968001&imgCode=968001")
        Assert.That(html, Does.Contain("X-ray &lt; 1 week &amp; CT"))
    End Sub

    <Test>
    Public Sub Lab_ShowsEachPatientsResultsAndMarksThoseOutOfRange()
        Dim client As New PageClient("TU1")
        Dim html = client.GetText(Lab & "&ViewType=G")
        Assert.That(html, Does.Contain("Test Haemoglobin</td><td  class='TableData FB'><span style='color:red'>10.1  </span>"))
        Assert.That(html, Does.Contain("Test Blood Urea</td><td  class='TableData FB'>30  </td><td class='TableData'>15-40</td>"))
        Assert.That(html, Does.Contain("Coastal Region"))
        Assert.That(html, Does.Contain("MEM-1"))
        Assert.That(html, Does.Contain("TR-1"))
        ' A test without a result yet is left out.
        Assert.That(html, Does.Not.Contain("Test Creatinine"))

        html = client.GetText("Page=LAB&DoCode=TD2&VisitNo=4T2&VisitDate=15/06/2026&PT_NO=TP2&Fdate=01/06/2026&Tdate=30/06/2026&ViewType=G")
        Assert.That(html, Does.Contain("Test Haemoglobin</td><td  class='TableData FB'>14.2  </td>"))
        Assert.That(html, Does.Contain("<span style='color:red'>55  </span>"))
        Assert.That(html, Does.Not.Contain("10.1"))

        ' A bad from-date, and days without results: the slip without results.
        For Each query In {Lab.Replace("Fdate=01/05/2026", "Fdate=31/02/2026"), Lab.Replace("2026&Tdate", "2020&Tdate").Replace("31/05/2026", "31/05/2020")}
            html = client.GetText(query & "&ViewType=G")
            Assert.That(html, Does.Contain("Marta Lopez"))
            Assert.That(html, Does.Not.Contain("Test Haemoglobin"))
        Next

        ' A biopsy without its report after one with it, and a report written in two parts: each
        ' report once, both parts. Picked procedures: only those, or none when none match.
        Dim labBiopsyDay = "Page=LAB&DoCode=TD1&VisitNo=4T1&VisitDate=16/09/2025&PT_NO=TP1&Fdate=16/09/2025&Tdate=16/09/2025&ViewType=G"
        html = client.GetText(labBiopsyDay)
        Assert.That(html.IndexOf("LN-970001"), [Is].GreaterThan(0).And.EqualTo(html.LastIndexOf("LN-970001")))
        Assert.That(html, Does.Contain("Marrow part one: cellular.").And.Contain("Marrow part two: no blasts."))
        html = client.GetText(labBiopsyDay & "&pdcode=16FH1&Bmcslno=970001")
        Assert.That(html, Does.Contain("LN-970001").And.Not.Contain("Marrow part"))
        html = client.GetText(labBiopsyDay & "&pdcode=16FH9&Bmcslno=970001")
        Assert.That(html, Does.Contain("Marta Lopez").And.Not.Contain("LN-970001"))
    End Sub

    <Test>
    Public Sub Lab_GroupsByTheGroupsOrderOrByTheDayOfCollection()
        Dim client As New PageClient("TU1")
        ' By group: the groups in their own order (Biochemistry first), not as entered.
        Dim html = client.GetText(Lab & "&ViewType=G")
        Assert.That(html.IndexOf(">Test Biochemistry</div>"), [Is].GreaterThan(0).And.LessThan(html.IndexOf(">Test Haematology</div>")))
        ' A result written on its own takes its heading, which names its group when it opens one
        ' (by procedure, each procedure opens a group).
        Assert.That(html, Does.Contain("<div class='Categorize' style='padding:4px 0px;'><b>Test Smear Study</b> <span class='DateClass'>(Bill Date : 10/05/2026)</span></div>"))
        Assert.That(client.GetText(Lab & "&ViewType=P"), Does.Contain("<span class='SubText'>Test Haematology</span> : <b>Test Smear Study</b>"))
        ' By day of collection: the latest day first, each table of result lines closed before the next day.
        html = client.GetText(Lab & "&ViewType=D")
        Dim day11 = html.IndexOf("class='SubText'>11/05/2026</div>")
        Dim day10 = html.IndexOf("class='SubText'>10/05/2026</div>")
        Assert.That(day11, [Is].GreaterThan(0).And.LessThan(day10))
        Assert.That(html.Substring(day11, day10 - day11), Does.Contain("Test Blood Urea").And.EndsWith("</tbody></table></div><div class='Clear'></div><div  id='DivGroup' "))
    End Sub

    <Test>
    Public Sub RtfResults_PrintAsTheirText()
        Dim client As New PageClient("TU1")
        ' A formatted lab result: the text of its body (code page characters, \u, tabs, paragraphs),
        ' the font table and generator left out; its RTF impression, the printed interpretation and
        ' the addendum meant for the EMR follow.
        Dim html = client.GetText(Lab & "&ViewType=G")
        Assert.That(html, Does.Contain("<div class=""RtfText"">Red cells: hypochromic&emsp;microcytic.<br />Target cells " & ChrW(&H2013) & " few; size 7&#181;m.</div>"))
        Assert.That(html, Does.Contain("& Impression:<style type=""text/css"">.RtfText { white-space: normal; }</style> <div class=""RtfText"">Iron deficiency picture.</div>"))
        Assert.That(html, Does.Contain("Printed interpretation"))
        Assert.That(html, Does.Contain("Addendum:Addendum for the EMR<br />"))
        For Each leftOut In {"Calibri", "Riched20", "\par", "\rtf", "Draft interpretation", "for the lab only"}
            Assert.That(html, Does.Not.Contain(leftOut))
        Next
        ' A radiology report stored as RTF.
        html = client.GetText("Page=RADIOLOGY&PT_NO=TP1&DoCode=TD1&VisitNo=4T1&VisitDate=10/05/2026&Fdate=01/05/2026&Tdate=31/05/2026")
        Assert.That(html, Does.Contain("<div class=""RtfText"">No intracranial bleed.<br />Ventricles normal.</div>"))
        Assert.That(html, Does.Not.Contain("Arial"))
    End Sub

    <Test>
    Public Sub Radiology_ShowsEachPatientsReportsByDaysOrBill()
        Dim client As New PageClient("TU1")
        Dim html = client.GetText("Page=RADIOLOGY&PT_NO=TP1&DoCode=TD1&VisitNo=4T1&VisitDate=10/05/2026&Fdate=01/05/2026&Tdate=31/05/2026")
        Assert.That(html, Does.Contain("Test : CT HEAD PLAIN"))
        Assert.That(html, Does.Contain("Scan Date :12/05/2026"))
        Assert.That(html, Does.Contain("Normal CT head."))
        ' By bill number: TP2's HTML report as written, with the doctor's remarks.
        html = client.GetText("Page=RADIOLOGY&PT_NO=TP2&DoCode=TD2&VisitNo=4T2&VisitDate=15/06/2026&BillNo=TRB-4104&Serial=1")
        Assert.That(html, Does.Contain("<p>Joint space <b>narrowed</b> medially.</p>"))
        Assert.That(html, Does.Contain("Seen by Dr Turing"))
        Assert.That(html, Does.Not.Contain("CT HEAD"))
        ' FormatI lists every report of the days with its examination date.
        html = client.GetText("Page=RADIOLOGY&RadFormat=FormatI&PT_NO=TP1&DoCode=TD1&VisitNo=4T1&VisitDate=10/05/2026&Fdate=01/05/2026&Tdate=30/06/2026")
        Assert.That(html, Does.Contain("Examination Date : 12/05/2026"))
        Assert.That(html, Does.Contain("No intracranial bleed."))
        Assert.That(html, Does.Not.Contain("Joint space"))
        ' Days without reports: the page without any.
        html = client.GetText("Page=RADIOLOGY&PT_NO=TP1&DoCode=TD1&VisitNo=4T1&VisitDate=10/05/2026&Fdate=01/01/2020&Tdate=31/01/2020")
        Assert.That(html, Does.Contain("Marta Lopez"))
        Assert.That(html, Does.Not.Contain("CT HEAD"))
    End Sub

    <Test>
    Public Sub RadiologyOrder_ListsEachVisitsOrdersWithTheLaterOnesAsFuture()
        Dim client As New PageClient("TU1")
        Dim html = client.GetText("Page=RADIOLOGYORDER&PT_NO=TP1&DoCode=TD1&VisitNo=4T1&VisitDate=10/05/2026")
        Dim head = html.IndexOf("Test Head")
        Dim future = html.IndexOf("Future Orders")
        Assert.That(head, [Is].GreaterThan(0).And.LessThan(future))
        Assert.That(future, [Is].LessThan(html.IndexOf("Test Left Knee")))
        Assert.That(html, Does.Contain("<td>70450</td>"))
        Assert.That(html, Does.Contain("CPT Desc :</b>CT HEAD PLAIN"))
        Assert.That(html, Does.Contain("Electronically signed by <strong style='white-space: pre-wrap;'>Dr. Grace Hopper"))

        html = client.GetText("Page=RADIOLOGYORDER&PT_NO=TP2&DoCode=TD2&VisitNo=4T2&VisitDate=15/06/2026")
        Assert.That(html, Does.Contain("Test Right Knee"))
        Assert.That(html, Does.Contain("Standing view"))
        Assert.That(html, Does.Not.Contain("Future Orders"))
        Assert.That(html, Does.Not.Contain("Test Head"))

        ' A visit date that is not a date: every order counts as a future one.
        html = client.GetText("Page=RADIOLOGYORDER&PT_NO=TP2&DoCode=TD2&VisitNo=4T2&VisitDate=15-06-2026")
        Assert.That(html.IndexOf("Future Orders"), [Is].GreaterThan(0).And.LessThan(html.IndexOf("Test Right Knee")))

        html = client.GetText("Page=RADIOLOGYORDER&PT_NO=16EP1&DoCode=TD2&VisitNo=16EV1&VisitDate=01/12/2026")
        Assert.That(html, Does.Contain("Pain &lt; 2 weeks &amp; swelling"))
        Assert.That(html, Does.Contain("Weight bearing &amp; lateral"))

        ' A visit without orders: the patient, no orders.
        html = client.GetText("Page=RADIOLOGYORDER&PT_NO=16EP1&DoCode=TD2&VisitNo=16EV9&VisitDate=01/12/2026")
        Assert.That(html, Does.Contain("Rosa Klein"))
        Assert.That(html, Does.Not.Contain("GraphRadTable"))
    End Sub

    <Test>
    Public Sub MicrobiologyRequest_ShowsEachRequestsSpecimensByType()
        Dim client As New PageClient("TU1")
        Dim html = client.GetText("Page=EMRMICROBIOLOGY&PT_NO=TP1&DoCode=TD1&VisitNo=4T1&prslno=4101")
        Assert.That(html, Does.Contain("Emergency"))
        Assert.That(html, Does.Contain("Fever with chills"))
        Assert.That(html, Does.Contain("10/05/2026 09:30 AM"))
        Assert.That(html, Does.Contain("colspan='3' >Test Blood</td>"))
        Assert.That(html, Does.Contain("Blood Culture Aerobic"))
        Assert.That(html, Does.Contain("Two sites"))
        ' The special specimen goes to its own table.
        Assert.That(html.IndexOf("Csf For Culture"), [Is].GreaterThan(html.IndexOf("Special Specimens")))

        html = client.GetText("Page=EMRMICROBIOLOGY&PT_NO=TP2&DoCode=TD2&VisitNo=4T2")
        Assert.That(html, Does.Contain("Routine"))
        Assert.That(html, Does.Contain("Sputum Afb"))
        Assert.That(html, Does.Not.Contain("Blood Culture"))

        ' A request that is not there: the form without specimens.
        html = client.GetText("Page=EMRMICROBIOLOGY&PT_NO=TP2&DoCode=TD2&VisitNo=4T2&prslno=4999")
        Assert.That(html, Does.Contain("Kenji Sato"))
        Assert.That(html, Does.Not.Contain("Sputum"))
    End Sub

    <Test>
    Public Sub MriRequestForm_ShowsEachVisitsRequestAndStudies()
        Dim client As New PageClient("TU1")
        Dim html = client.GetText("Page=MRIREQUESTFORM&PT_NO=TP1&DoCode=TD1&VisitNo=4T1")
        Assert.That(html, Does.Contain("Chronic migraine"))
        Assert.That(html, Does.Contain("20/05/2026 09:00:00 AM"))
        Assert.That(html, Does.Contain("<td>No</td>"))
        Assert.That(html.IndexOf("Brain With Contrast"), [Is].LessThan(html.IndexOf("Special Studies")))
        Assert.That(html.IndexOf("Mr Venography"), [Is].GreaterThan(html.IndexOf("Special Studies")))
        Assert.That(html, Does.Contain("Sedation not needed"))

        html = client.GetText("Page=MRIREQUESTFORM&PT_NO=TP2&DoCode=TD2&VisitNo=4T2")
        Assert.That(html, Does.Contain("Vertigo"))
        Assert.That(html, Does.Contain("<td>Yes</td>"))
        Assert.That(html, Does.Contain("Internal Auditory Canals"))
        Assert.That(html, Does.Not.Contain("migraine"))

        ' A visit without a request: the page, without a form, and the error in the log.
        html = client.GetText("Page=MRIREQUESTFORM&PT_NO=TP2&DoCode=TD2&VisitNo=4T9")
        Assert.That(html, Does.Not.Contain("Vertigo"))
        Assert.That(PageClient.LogText(), Does.Contain("LoadMRIRequestForm").And.Contain("VisitNo=4T9"))
    End Sub

End Class
