''' <summary>
''' Prints that came out wrong on good records: the vaccination schedule's order (IMMUNIZATIONDET),
''' the laser history of a visit (LASERHAIRREMOVAL), a complaint without a duration (PATIENTFILE),
''' an invalid day of the Doctor's Orders period, microbiology specimens by type (EMRMICROBIOLOGY), and
''' template fields that the code fills only on some branches.
''' </summary>
<TestFixture>
Public Class PrintBranchTests

    <Test>
    Public Sub Immunization_ListsTheScheduleByDueDay_WithEachAgeInOneGroup()
        Dim html = New PageClient("TU1").GetText("Page=IMMUNIZATIONDET&PT_NO=TP2&DoCode=TD2&Type=12S&OptionalVaccine=false&PrintSelected=false")
        Assert.That(html.IndexOf("TEST OPV 0"), [Is].GreaterThan(0).And.LessThan(html.IndexOf("TEST HEPB 0")))
        Assert.That(html.IndexOf("TEST HEPB 0"), [Is].LessThan(html.IndexOf("TEST OPV 1")))
        ' The second 'At birth' row sits under the first one's age cell.
        Assert.That(html, Does.Contain("rowspan='2' style='display:none;' class='TableData'>At birth"))
    End Sub

    <Test>
    Public Sub LaserHairRemoval_ShowsTheHistoryOfTheConsultationThatHasOne()
        Dim html = New PageClient("TU1").GetText("Page=LASERHAIRREMOVAL&PT_NO=TP2&DoCode=TD2&visitno=12L1&opnkey=")
        Assert.That(html, Does.Contain("Test session in 2025"))
        Assert.That(html, Does.Contain("Psoriasis:</td><td><b>Yes"))
        Assert.That(html, Does.Contain("H/O Diabetes :</td><td><b>Stable"))
        ' The history answers only the second medicine of the list.
        Assert.That(html, Does.Contain("<td>1</td><td>Minocycline</td>"))
    End Sub

    <Test>
    Public Sub PatientFile_PrintsAComplaintWithoutADuration()
        Dim html = New PageClient("TU1").GetText("Page=PATIENTFILE&PT_NO=TP2&VisitNo=12F1&DoCode=TD2&physlno=4102&imgCode=4103")
        Assert.That(html, Does.Contain("<td>Test cough </td>"))
        Assert.That(html, Does.Contain("Test fever (3 Days)"))
    End Sub

    <Test>
    Public Sub DoctorsOrders_AnInvalidFromDayGivesNoOrders()
        Dim client As New PageClient("TU1")
        Dim html = InpatientPrintTests.PostPeriod(client, "Page=IPPRESCRIPTIONS&PT_NO=TP1&IPNo=TIP1&DoCode=TD1", "31/02/2026", "31/12/2099")
        Assert.That(html, Does.Contain("Prescription Details"))
        Assert.That(html, Does.Not.Contain("INJ. TEST CEFAZOLIN"))
        Assert.That(html, Does.Not.Contain("TAB. TEST OLDCILLIN"))
        html = InpatientPrintTests.PostPeriod(client, "Page=IPINVESTIGATIONDETAILS&PT_NO=TP1&IPNo=TIP1&DoCode=TD1", "31/02/2026", "31/12/2099")
        Assert.That(html, Does.Contain("Investigation Details"))
        Assert.That(html, Does.Not.Contain("TEST CHEST X-RAY OLD"))
    End Sub

    <Test>
    Public Sub Microbiology_ListsTheSpecimensUnderOneHeadingPerType()
        Dim html = New PageClient("TU1").GetText("Page=EMRMICROBIOLOGY&PT_NO=TP2&DoCode=TD2&VisitNo=12M1&prslno=12401")
        Assert.That(Text.RegularExpressions.Regex.Matches(html, "colspan='3' >Test Blood</td>").Count, [Is].EqualTo(1))
        Assert.That(html.IndexOf("Zeta Blood Smear"), [Is].GreaterThan(0).And.LessThan(html.IndexOf("colspan='3' >Test Urine</td>")))
    End Sub

    <Test>
    Public Sub TemplateFields_LeaveNoBracketsOnTheBranchesThatDoNotFillThem()
        Dim client As New PageClient("TU1")
        ' Each branch, with a text of its record: no medicines; no prescriptions asked; an admission
        ' (Callfrom=IP) twice; a walk-in appointment without a patient number.
        For Each branch In {({"Page=PRESCRIPTIONDET&PT_NO=TP2&OpnKey=3104&DoCode=TD2", "No medicines needed."}),
                            ({"Page=INVESTIGATIONDET&PT_NO=TP1&OpnKey=3101&DoCode=TD1&Type=2&IncludeDiag=0&IncludePresc=0", "Marta Lopez"}),
                            ({"Page=INVESTIGATIONDET&Callfrom=IP&PT_NO=TP1&IPNo=TIP1&DoCode=TD1&Type=All&IncludeDiag=0&IncludePresc=0", "Admit Date"}),
                            ({"Page=EMRMICROBIOLOGY&Callfrom=IP&PT_NO=TP1&DoCode=TD1&IPNo=TIP1&prslno=12402", "Fever on the ward"}),
                            ({"Page=PATIENTINFOFROM&AppSerial=12501&AppLhCode=T01&Schedule=MORNING", "Walkin Lee"})}
            Dim html = Text.RegularExpressions.Regex.Replace(client.GetText(branch(0)), "<!--[\s\S]*?-->|<script[\s\S]*?</script>", "")
            Assert.That(html, Does.Contain(branch(1)), branch(0))
            Dim fields = Text.RegularExpressions.Regex.Matches(html, "\[[A-Za-z][\w ]*\]").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Value)
            Assert.That(fields, [Is].Empty, branch(0))
        Next
    End Sub

End Class
