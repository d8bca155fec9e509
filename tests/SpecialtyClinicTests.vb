''' <summary>
''' The specialty clinic prints: gynecology (GYNECOLOGYPREVIEW), infertility (INFERTILITY), the
''' antenatal summary (ANTENATALSUMMARY), the spectacle prescriptions (SPECTACLEPRESCRIPTION,
''' SPECTACLEPRESCRIPTIONOLD), the eye examination summaries (EYEEXAMSUMMARY, EYEEXAMINSUMMARY),
''' laser hair removal (LASERHAIRREMOVAL) and the graphical assessment (GRAPHICALASESS).
''' </summary>
<TestFixture>
Public Class SpecialtyClinicTests

    ''' <summary>
    ''' Each request reads one gynecology record by visit number. The 7V1 and 7V2 pages must each
    ''' show their own complaint and never the other visit's, so a lookup that ignores VisitNo fails
    ''' here.
    ''' </summary>
    <Test>
    Public Sub Gynecology_ShowsEachVisitsRecord()
        Dim client As New PageClient("TU1")
        Dim html = client.GetText("Page=GYNECOLOGYPREVIEW&pt_no=TP1&VisitNo=7V1&DoCode=TD1&VisitDate=10/06/2026")
        Assert.That(html, Does.Contain("Gynecology Summary"))
        Assert.That(html, Does.Contain("No conception for 3 years"))
        ' The stored text's angle brackets must reach the page as &lt; and &gt;, so the page is
        ' expected to HTML-encode record text rather than write it raw.
        Assert.That(html, Does.Contain("Hypothyroid &lt;on thyroxine&gt;"))
        ' This pins the exact row markup: label cell, colon cell, then value cell. Any change to
        ' how these rows are built breaks this assertion even if the value still shows.
        Assert.That(html, Does.Contain("Marital Status</td><td>:</td><td>Married Test"))
        Assert.That(html, Does.Contain("28/05/2026"))
        Assert.That(html, Does.Contain("Grace Hopper"))
        Assert.That(html, Does.Not.Contain("Missed period"))

        ' VisitDate is left out here, so finding the 7V2 record cannot depend on that parameter.
        html = client.GetText("Page=GYNECOLOGYPREVIEW&pt_no=TP1&VisitNo=7V2&DoCode=TD1")
        Assert.That(html, Does.Contain("Missed period"))
        Assert.That(html, Does.Contain("Single live intrauterine gestation"))
        ' For 7V2 the Obst History heading must be absent altogether, not printed with an empty
        ' body.
        Assert.That(html, Does.Not.Contain("Obst History"))
        Assert.That(html, Does.Not.Contain("No conception"))

        ' No DoCode: the record without the doctor.
        html = client.GetText("Page=GYNECOLOGYPREVIEW&pt_no=TP1&VisitNo=7V1")
        Assert.That(html, Does.Contain("No conception for 3 years"))
        ' Without DoCode the record still comes, but the doctor's name does not, so the name is
        ' only printed when DoCode is given.
        Assert.That(html, Does.Not.Contain("Grace Hopper"))
    End Sub

    <Test>
    Public Sub GynecologyAndInfertility_DateSearchAndViewAll_ListTheVisitsUnderTheirDates()
        Dim client As New PageClient("TU1")
        ' VIEWALL gives no visit number and lists every visit under a date heading. Comparing
        ' IndexOf positions checks that the headings run in ascending date order: 10/06/2026, then
        ' 12/08/2026, then 20/09/2026. Dates are day first, as 20/09 shows.
        Dim html = client.GetText("Page=GYNECOLOGYPREVIEW&pt_no=TP1&DoCode=TD1&EntryFrom=VIEWALL")
        Assert.That(html.IndexOf("10/06/2026</div>"), [Is].LessThan(html.IndexOf("12/08/2026</div>")))
        Assert.That(html.IndexOf("12/08/2026</div>"), [Is].LessThan(html.IndexOf("20/09/2026</div>")))

        ' DSEARCH keeps visits whose dates fall inside FromD..ToD, both day first. The August
        ' range keeps only the 12/08/2026 visit and drops the June visit's complaint.
        html = client.GetText("Page=GYNECOLOGYPREVIEW&pt_no=TP1&DoCode=TD1&EntryFrom=DSEARCH&FromD=01/08/2026&ToD=31/08/2026")
        Assert.That(html, Does.Contain("12/08/2026</div>"))
        Assert.That(html, Does.Not.Contain("No conception"))

        ' The infertility page takes the same DSEARCH parameters. The June range keeps the
        ' 10/06/2026 visit and excludes the later pregnancy-test finding.
        html = client.GetText("Page=INFERTILITY&pt_no=TP1&DoCode=TD1&EntryFrom=DSEARCH&FromD=01/06/2026&ToD=30/06/2026")
        Assert.That(html, Does.Contain("10/06/2026</div>"))
        Assert.That(html, Does.Contain("Wants to conceive"))
        Assert.That(html, Does.Not.Contain("Positive urine pregnancy test"))
    End Sub

    <Test>
    Public Sub Infertility_ShowsEachVisitsRecord()
        Dim client As New PageClient("TU1")
        Dim html = client.GetText("Page=INFERTILITY&pt_no=TP1&VisitNo=7V1&DoCode=TD1&opnkey=7001")
        Assert.That(html, Does.Contain("Infertility Summary"))
        Assert.That(html, Does.Contain("Wants to conceive"))
        Assert.That(html, Does.Contain("Irregular"))
        Assert.That(html, Does.Contain("Occasional"))
        ' The full inline styles of the label, colon and value cells are pinned, so restyling this
        ' row breaks the test.
        Assert.That(html, Does.Contain("Dyspareunia</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>Absent"))
        ' BMI is printed with two decimals and the unit kg/m2.
        Assert.That(html, Does.Contain("28.13 kg/m2"))
        ' An ampersand in stored text must come out as &amp;.
        Assert.That(html, Does.Contain("Weight loss &amp; letrozole"))
        Assert.That(html, Does.Not.Contain("Conceived after ovulation induction"))

        ' opnkey is present but empty, and the 7V2 record is still found, so an empty key must not
        ' block the lookup.
        html = client.GetText("Page=INFERTILITY&pt_no=TP1&VisitNo=7V2&DoCode=TD1&opnkey=")
        Assert.That(html, Does.Contain("Conceived after ovulation induction"))
        Assert.That(html, Does.Contain("Regular"))
        Assert.That(html, Does.Not.Contain("Wants to conceive"))
        ' The husband's details section is left out entirely for 7V2.
        Assert.That(html, Does.Not.Contain("Details of Husband"))

        ' A visit without an infertility record: the patient, no record.
        html = client.GetText("Page=INFERTILITY&pt_no=TP1&VisitNo=7V4&DoCode=TD2")
        Assert.That(html, Does.Contain("Marta Lopez"))
        Assert.That(html, Does.Not.Contain("Chief Complaints"))
    End Sub

    <Test>
    Public Sub AntenatalSummary_ShowsEachNoteWithItsPregnancy()
        Dim client As New PageClient("TU1")
        ' This page takes upper-case PT_NO and OPN_KEY. CallFrom=VISITWISE limits the notes to the
        ' given consultation and visit.
        Dim html = client.GetText("Page=ANTENATALSUMMARY&PT_NO=TP1&DoCode=TD1&CallFrom=VISITWISE&OPN_KEY=7002&VisitNo=7V2")
        Assert.That(html, Does.Contain("Intrauterine pregnancy 7 weeks"))
        Assert.That(html, Does.Contain("Missed abortion, evacuated"))
        Assert.That(html, Does.Contain("First check-up"))
        ' A note line holding this text must not appear on the page.
        Assert.That(html, Does.Not.Contain("Struck out"))
        Assert.That(html, Does.Contain(": 31/03/2027"))
        ' Values follow the colon either with a space, as in ': 31/03/2027', or without one, as
        ' here. Each form is pinned separately, so changing the spacing of one field breaks only
        ' its own assertion.
        Assert.That(html, Does.Contain(":Thyroid not enlarged"))
        Assert.That(html, Does.Contain(": 12/08/2026"))
        Assert.That(html, Does.Contain("Expect SVD"))
        Assert.That(html, Does.Contain("14/08/2026"))
        Assert.That(html, Does.Contain("Dating scan normal"))
        Assert.That(html, Does.Contain("Normal breasts"))
        ' The visit-wise page also carries an INFERTILITY section, whose finding is checked on the
        ' next line.
        Assert.That(html, Does.Contain("INFERTILITY"))
        Assert.That(html, Does.Contain("Positive urine pregnancy test"))
        Assert.That(html, Does.Contain("Breech &amp; 2.4 kg"))
        ' The regex allows any whitespace between the two cells. The value cell spans three
        ' columns and starts with a colon.
        Assert.That(html, Does.Match("<td>Circumcision</td>\s*<td colspan='3'>:Test circumcision after six weeks</td>"))

        ' All notes and all infertility visits: each note its own gynaecology, each visit its day and its own BMI.
        html = client.GetText("Page=ANTENATALSUMMARY&PT_NO=TP1&DoCode=TD1&CallFrom=SHOWALL&EntryFrom=SHOWALL")
        ' Splitting on the text and getting two pieces means it occurs exactly once. This would
        ' fail if the gynaecology block were repeated under every note.
        Assert.That(html.Split({"Normal breasts"}, StringSplitOptions.None).Length, [Is].EqualTo(2))
        Assert.That(html, Does.Contain("<div class='SubText'> 10/06/2026</div>"))
        ' The regex requires BMI 28.13 to come before BMI 0.00. Because '.' does not match a
        ' newline by default in .NET regex, both values must also sit on one line of the output.
        Assert.That(html, Does.Match("BMI\s+28\.13 .*BMI\s+0\.00 "))

        ' RANGEWISE filters notes by Fromdate..ToDate. September keeps the 13-week note and
        ' excludes the earlier thyroid finding and the infertility section.
        html = client.GetText("Page=ANTENATALSUMMARY&PT_NO=TP1&DoCode=TD1&CallFrom=RANGEWISE&Fromdate=01/09/2026&ToDate=30/09/2026")
        Assert.That(html, Does.Contain("Pregnancy 13 weeks"))
        Assert.That(html, Does.Contain("Mild anaemia Hb 10.2"))
        Assert.That(html, Does.Contain("Review at 20 weeks"))
        Assert.That(html, Does.Not.Contain("Thyroid not enlarged"))
        Assert.That(html, Does.Not.Contain("INFERTILITY"))

        ' A consultation without an antenatal note: the patient, no notes.
        html = client.GetText("Page=ANTENATALSUMMARY&PT_NO=TP1&CallFrom=VISITWISE&OPN_KEY=7004&VisitNo=7V4")
        Assert.That(html, Does.Contain("Marta Lopez"))
        ' No Antenatal Notes heading is printed when the consultation has no note.
        Assert.That(html, Does.Not.Contain("Antenatal Notes"))
    End Sub

    <Test>
    Public Sub SpectaclePrescription_ShowsEachPatientsPrescription()
        Dim client As New PageClient("TU1")
        ' OPIP=OP selects the outpatient path. The patient's name is expected in upper case after
        ' the title.
        Dim html = client.GetText("Page=SPECTACLEPRESCRIPTION&pt_no=TP1&VisitNo=7E1&DoCode=TD1&OPIP=OP")
        Assert.That(html, Does.Contain("Ms. MARTA LOPEZ"))
        ' The prescription row is four cells in a fixed order, and the third carries the degree
        ' sign as the entity &#176;.
        Assert.That(html, Does.Contain("<td>-1.25</td><td>-0.50</td><td>90&#176;</td><td>6/6</td>"))
        Assert.That(html, Does.Contain("+1.50 (Add)"))
        Assert.That(html, Does.Contain("62mm"))
        ' The match is case-sensitive, so the first name must appear in lower case and the second
        ' capitalised, exactly as here.
        Assert.That(html, Does.Contain("Entered by tina tester; last changed by Tina Tester"))

        html = client.GetText("Page=SPECTACLEPRESCRIPTION&pt_no=TP2&VisitNo=7E2&DoCode=TD2&OPIP=OP")
        Assert.That(html, Does.Contain("Mr. KENJI SATO"))
        Assert.That(html, Does.Contain("<td>+1.75</td><td>+0.75</td><td>180&#176;</td>"))
        Assert.That(html, Does.Contain("Reading glasses"))
        ' Text from TP1's prescription must not leak into TP2's page.
        Assert.That(html, Does.Not.Contain("Kryptok"))

        ' No DoCode: no prescription of the visit is found, the page still comes.
        html = client.GetText("Page=SPECTACLEPRESCRIPTION&pt_no=TP1&VisitNo=7E1&OPIP=OP")
        Assert.That(html, Does.Contain("SPECTACLE PRESCRIPTION"))
        ' The heading still prints, but the patient block does not.
        Assert.That(html, Does.Not.Contain("MARTA LOPEZ"))

        ' The inpatient path is keyed by EyeCode. Address and advice text must be HTML-encoded,
        ' both & and <.
        html = client.GetText("Page=SPECTACLEPRESCRIPTION&pt_no=16EP1&VisitNo=16EE1&DoCode=TD2&OPIP=IP&EyeCode=969001")
        Assert.That(html, Does.Contain("Rose &amp; Crown Lane"))
        Assert.That(html, Does.Contain("Drops 4 times a day &amp; review &lt; 2 weeks"))
    End Sub

    <Test>
    Public Sub SpectaclePrescriptionOld_ShowsTheExaminationOfTheEyeCodeOrOfTheVisit()
        Dim client As New PageClient("TU1")
        ' With an EyeCode, the examination of that code is shown. The lines below check its values
        ' and its cataract remark.
        Dim html = client.GetText("Page=SPECTACLEPRESCRIPTIONOLD&pt_no=TP2&VisitNo=TIP2&DoCode=TD2&OPIP=IP&EyeCode=7003")
        Assert.That(html, Does.Contain("Mr. KENJI SATO"))
        Assert.That(html, Does.Contain("<td>-2.25</td><td>-0.75</td><td>45&#176;</td>"))
        Assert.That(html, Does.Contain("+2.00 (Add)"))
        Assert.That(html, Does.Contain("Early cataract"))

        ' Without an EyeCode, the visit's own examination is used instead, and the TP2 cataract
        ' remark must not appear.
        html = client.GetText("Page=SPECTACLEPRESCRIPTIONOLD&pt_no=TP1&VisitNo=7E1&DoCode=TD1&OPIP=OP")
        Assert.That(html, Does.Contain("Ms. MARTA LOPEZ"))
        Assert.That(html, Does.Contain("Right Eye Remarks</td><td>Quiet"))
        Assert.That(html, Does.Not.Contain("Early cataract"))

        ' Another patient's eye code: nothing of it is shown.
        html = client.GetText("Page=SPECTACLEPRESCRIPTIONOLD&pt_no=TP2&VisitNo=TIP2&DoCode=TD2&OPIP=IP&EyeCode=7001")
        ' Pairing TP2 with TP1's eye code must show neither TP1's name nor TP2's remark.
        Assert.That(html, Does.Not.Contain("MARTA LOPEZ"))
        Assert.That(html, Does.Not.Contain("Early cataract"))

        ' A right near sign without its value.
        html = client.GetText("Page=SPECTACLEPRESCRIPTIONOLD&pt_no=16EP1&VisitNo=16EE1&DoCode=TD2&OPIP=IP&EyeCode=969001")
        ' The value -1.50 must still print for this examination.
        Assert.That(html, Does.Contain("-1.50"))
        Assert.That(html, Does.Contain("Rose &amp; Crown Lane"))
        Assert.That(html, Does.Contain("Cornea clear &amp; quiet"))
    End Sub

    <Test>
    Public Sub EyeExamSummary_ShowsTheVisitsExaminationsOfTheType()
        Dim client As New PageClient("TU1")
        ' The heading repeats VisitDate as given, 'Eye Examination - 04/05/2026'. Type=OP limits
        ' the page to outpatient examinations.
        Dim html = client.GetText("Page=EYEEXAMSUMMARY&Pt_No=TP1&VisitNo=7E1&DoCode=TD1&Type=OP&VisitDate=04/05/2026")
        Assert.That(html, Does.Contain("Patient Treatment Summary"))
        Assert.That(html, Does.Contain("Coastal Region"))
        Assert.That(html, Does.Contain("Eye Examination - 04/05/2026"))
        ' Refraction is combined in one cell as 'sphere / cylinder x axis°', followed by a second
        ' value cell.
        Assert.That(html, Does.Contain("<td>Refraction (Distance)</td><td>-1.25 / -0.50 x 90&#176;</td><td>-1.00</td>"))
        Assert.That(html, Does.Contain("Myopic astigmatism"))

        ' er=1 adds the Emergency Record marker. Type=IP picks up the admission's examination.
        html = client.GetText("Page=EYEEXAMSUMMARY&Pt_No=TP2&VisitNo=TIP2&DoCode=TD2&Type=IP&VisitDate=21/11/2026&er=1")
        Assert.That(html, Does.Contain("Emergency Record"))
        Assert.That(html, Does.Contain("Hill Region"))
        Assert.That(html, Does.Contain("<td>Anterior Segment</td><td>Clear cornea</td><td>Early cataract</td>"))
        Assert.That(html, Does.Not.Contain("Myopic astigmatism"))

        ' The admission's examination is not an outpatient one: the patient, no examination.
        html = client.GetText("Page=EYEEXAMSUMMARY&Pt_No=TP2&VisitNo=TIP2&DoCode=TD2&Type=OP&VisitDate=21/11/2026")
        Assert.That(html, Does.Contain("Kenji Sato"))
        ' Without the heading there is no examination block, only the patient.
        Assert.That(html, Does.Not.Contain("Eye Examination -"))

        html = client.GetText("Page=EYEEXAMSUMMARY&Pt_No=16EP1&VisitNo=16EE1&DoCode=TD2&Type=IP&VisitDate=01/12/2026")
        Assert.That(html, Does.Contain("Rose &amp; Crown Lane"))
    End Sub

    <Test>
    Public Sub EyeExaminSummary_ShowsTheVisitsExaminations()
        Dim client As New PageClient("TU1")
        ' No Type parameter is passed, and the visit's examination still shows.
        Dim html = client.GetText("Page=EYEEXAMINSUMMARY&Pt_No=TP2&VisitNo=7E2&DoCode=TD2&VisitDate=06/05/2026")
        Assert.That(html, Does.Contain("Difficulty reading"))
        Assert.That(html, Does.Contain("<td>+2.00</td><td>+1.75 / +0.75 x 180&#176;</td>"))
        ' An empty cell is still printed when the second IOP value is missing.
        Assert.That(html, Does.Contain("<td>IOP (mmHg)</td><td>21</td><td></td>"))
        Assert.That(html, Does.Not.Contain("Post-operative check"))

        ' Switching to VisitNo TIP2 shows only that visit's examination.
        html = client.GetText("Page=EYEEXAMINSUMMARY&Pt_No=TP2&VisitNo=TIP2&DoCode=TD2&VisitDate=21/11/2026")
        Assert.That(html, Does.Contain("Post-operative check"))
        Assert.That(html, Does.Not.Contain("Difficulty reading"))

        ' Another doctor's view of the visit: no examination of theirs.
        html = client.GetText("Page=EYEEXAMINSUMMARY&Pt_No=TP1&VisitNo=7E1&DoCode=TD2&VisitDate=04/05/2026")
        Assert.That(html, Does.Contain("Marta Lopez"))
        ' The other doctor sees the patient but no examination.
        Assert.That(html, Does.Not.Contain("Eye Examination -"))

        html = client.GetText("Page=EYEEXAMINSUMMARY&Pt_No=16EP1&VisitNo=16EE1&DoCode=TD2&VisitDate=01/12/2026")
        Assert.That(html, Does.Contain("Rose &amp; Crown Lane"))
    End Sub

    <Test>
    Public Sub LaserHairRemoval_ShowsEachPatientsHistoryMedicinesAndSessions()
        Dim client As New PageClient("TU1")
        ' This page uses lower-case visitno and an empty opnkey.
        Dim html = client.GetText("Page=LASERHAIRREMOVAL&PT_NO=TP1&DoCode=TD1&visitno=7V6&opnkey=")
        Assert.That(html, Does.Contain("Three sessions at another clinic"))
        ' Yes/No answers come bold in the cell after the label.
        Assert.That(html, Does.Contain("Bleeding Abnormality:</td><td><b>No"))
        Assert.That(html, Does.Contain("Psoriasis:</td><td><b>Yes"))
        Assert.That(html, Does.Contain("H/O Diabetes :</td><td><b>Stable"))
        ' Medicines are numbered from 1, and TP2's medicine must not appear on TP1's page.
        Assert.That(html, Does.Contain("<td>1</td><td>Isotretinoin</td>"))
        Assert.That(html, Does.Not.Contain("Minocycline"))
        Assert.That(html, Does.Contain("01/10/2026"))
        Assert.That(html, Does.Contain("Upper lip"))

        ' Here opnkey is given, and TP2's own history, medicine and session area replace TP1's.
        html = client.GetText("Page=LASERHAIRREMOVAL&PT_NO=TP2&DoCode=TD2&visitno=7V3&opnkey=7003")
        Assert.That(html, Does.Contain("Keloid after a burn"))
        Assert.That(html, Does.Contain("Bleeding Abnormality:</td><td><b>Yes"))
        Assert.That(html, Does.Contain("Psoriasis:</td><td><b>No"))
        Assert.That(html, Does.Contain("<td>1</td><td>Minocycline</td>"))
        Assert.That(html, Does.Contain("Beard line"))
        Assert.That(html, Does.Not.Contain("Upper lip"))

        ' A consultation without a history: the answers' defaults, no medicine, no session.
        html = client.GetText("Page=LASERHAIRREMOVAL&PT_NO=TP1&DoCode=TD2&visitno=7V4&opnkey=")
        ' With no history the diabetes answer falls back to None.
        Assert.That(html, Does.Contain("H/O Diabetes :</td><td><b>None"))
        Assert.That(html, Does.Not.Contain("Isotretinoin</td>"))
        ' The medicine list and the sessions are empty as well.
        Assert.That(html, Does.Not.Contain("Fluence"))

        ' No consultation of the doctor, or of the key, in the visit: the same defaults.
        html = client.GetText("Page=LASERHAIRREMOVAL&PT_NO=TP1&DoCode=TD2&visitno=7V6&opnkey=")
        Assert.That(html, Does.Contain("H/O Diabetes :</td><td><b>None"))
        ' A key that matches no consultation gives the same fallback as a missing consultation.
        html = client.GetText("Page=LASERHAIRREMOVAL&PT_NO=TP1&DoCode=TD1&visitno=7V6&opnkey=969009")
        Assert.That(html, Does.Contain("H/O Diabetes :</td><td><b>None"))
    End Sub

    <Test>
    Public Sub GraphicalAssessment_ShowsTheImagesOfTheVisitOrAdmission()
        Dim client As New PageClient("TU1")
        Dim html = client.GetText("Page=GRAPHICALASESS&Pt_No=TP1&VisitNo=7V1&DoCode=TD1")
        Assert.That(html, Does.Contain("<img src='/TP1/Assessment/7pelvis.png' />"))
        Assert.That(html, Does.Contain("Pelvic diagram with left ovarian cyst"))

        ' IPNo replaces VisitNo, and images then come from the /<patient>/Ward Chart/ folder. The
        ' other image files must not appear.
        html = client.GetText("Page=GRAPHICALASESS&Pt_No=TP2&IPNo=TIP2&DoCode=TD2")
        Assert.That(html, Does.Contain("<img src='/TP2/Ward Chart/7knee.png' />"))
        Assert.That(html, Does.Not.Contain("7face.png"))
        Assert.That(html, Does.Not.Contain("7pelvis.png"))

        ' A visit without images: the patient, no image.
        html = client.GetText("Page=GRAPHICALASESS&Pt_No=TP1&VisitNo=7V4&DoCode=TD2")
        Assert.That(html, Does.Contain("Marta Lopez"))
        ' No image tag under TP1's folder is printed for this visit.
        Assert.That(html, Does.Not.Contain("<img src='/TP1"))

        html = client.GetText("Page=GRAPHICALASESS&Pt_No=16EP1&VisitNo=16EV1&DoCode=TD2")
        ' The caption is HTML-encoded inside its own div.
        Assert.That(html, Does.Contain("<div>Effusion &lt; 5 mm &amp; no tear</div>"))
    End Sub

End Class
