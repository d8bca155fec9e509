Imports System.Text

''' <summary>
''' Certificates and request forms: the accident register cum wound certificate with its print
''' rights and print count (the page method SavePrintCount), the police intimation, the surgery
''' request, the surgery declaration, the informed consent, the reference request and the
''' electro-neurophysiology request.
''' </summary>
<TestFixture>
Public Class CertificateAndRequestFormTests

    ''' <summary>
    ''' Drives the print-preview page through PageClient for the certificate and request-form
    ''' prints. Each test loads one Page value with different patient, visit and serial keys, checks
    ''' the HTML for the matching record, checks that another record's text is absent, and checks
    ''' that an unknown key renders without the record. Wound is the wound-certificate query prefix
    ''' with DoCode and OPIP left empty; it ends in "&amp;" so callers append pt_no, VisitNo and
    ''' ArSlno. The print-count test is order-dependent: each SavePrintCount post changes the copy
    ''' mark that the next GET of the same entry shows.
    ''' </summary>
    Private Const Wound As String = "Page=WOUNDCERTIFICATE&DoCode=&OPIP=&"

    ''' <summary>
    ''' Posts a JSON body shaped as an ASP.NET page-method call, {"paramData":{...}}, with PtNo TP2,
    ''' visitNo 603 and Rights D fixed so only ArSlno varies. It asserts HTTP 200 and returns the
    ''' raw body, which callers compare whole against the {"d":...} wrapper the page method answers
    ''' with.
    ''' </summary>
    Private Shared Function SavePrintCount(ByVal client As PageClient, ByVal arSlNo As String) As String
        Dim json = "{""paramData"":{""ArSlno"":""" & arSlNo & """,""PtNo"":""TP2"",""visitNo"":""603"",""Rights"":""D""}}"
        ' .Result blocks until the response arrives, so the next GET in the calling test already
        ' sees the stored print.
        Dim answer = client.Client.PostAsync(PageClient.BaseUrl & "/EMR/PrintPreview.aspx/SavePrintCount", New StringContent(json, Encoding.UTF8, "application/json")).Result
        Assert.That(CInt(answer.StatusCode), [Is].EqualTo(200), "SavePrintCount " & arSlNo)
        Return answer.Content.ReadAsStringAsync().Result
    End Function

    <Test>
    Public Sub WoundCertificate_ShowsEachEntryWithItsPatientAdmissionAndHospital()
        Dim client As New PageClient("TU1")
        ' ArSlno 6001 for TP1, visit 601: the expected texts come from the entry itself, the
        ' patient, the admission and the hospital, so each source has to reach the print.
        Dim html = client.GetText(Wound & "pt_no=TP1&VisitNo=601&ArSlno=6001")
        Assert.That(html, Does.Contain("MARTA LOPEZ"))
        Assert.That(html, Does.Contain("Kitchen knife cut"))
        Assert.That(html, Does.Contain("Mr.Pedro Lopez"))
        Assert.That(html, Does.Contain("01/12/2026 08:00:00 AM"), "admitted on, from the admission TIP1")
        Assert.That(html, Does.Contain("Dr.Grace Hopper"))
        Assert.That(html, Does.Contain("Medical Officer, Test Valley Hospital"))
        ' DD No shows for this entry but is absent for TP2's entry below, so the field prints per
        ' entry and not as fixed template text.
        Assert.That(html, Does.Contain("DD No"))
        ' Printed once before, and this user holds no print right: a copy.
        Assert.That(html, Does.Contain("ACCIDENT REGISTER CUM WOUND CERTIFICATE(SECOND  COPY)"))

        ' A second patient's entry proves that nothing from the first patient is carried over into
        ' the print.
        html = client.GetText(Wound & "pt_no=TP2&VisitNo=602&ArSlno=6002")
        Assert.That(html, Does.Contain("KENJI SATO"))
        Assert.That(html, Does.Contain("Dog bite, category III"))
        Assert.That(html, Does.Not.Contain("MARTA LOPEZ"))
        Assert.That(html, Does.Not.Contain("DD No"))

        ' Visit 699 has no entry, so no certificate heading prints, and the page's log, read
        ' through PageClient.LogText, names the missing patient and visit.
        html = client.GetText(Wound & "pt_no=TP2&VisitNo=699&ArSlno=6999")
        Assert.That(html, Does.Not.Contain("CUM WOUND CERTIFICATE"))
        Assert.That(PageClient.LogText(), Does.Contain("no accident register entry for PT_NO TP2, visit 699"))

        ' Stored text prints as text, its < and & encoded.
        html = client.GetText(Wound & "pt_no=TP1&VisitNo=16DV1&ArSlno=968001")
        Assert.That(html, Does.Contain("BP &lt; 140 &amp; stable"))
    End Sub

    <Test>
    Public Sub WoundCertificate_MarksCopiesByTheUsersPrintRight()
        ' A client made with 6U1 gets the O right in hiduserRights, and the heading has no COPY
        ' mark although this entry was printed before.
        Dim original = New PageClient("6U1").GetText(Wound & "pt_no=TP1&VisitNo=601&ArSlno=6001")
        Assert.That(original, Does.Contain("ACCIDENT REGISTER CUM WOUND CERTIFICATE"))
        Assert.That(original, Does.Not.Contain("COPY)"))
        Assert.That(original, Does.Contain("id=""hiduserRights"" type=""hidden"" value=""O"""))

        ' With 6U2 the hidden field holds D, and the same already-printed entry gets the SECOND
        ' COPY heading, so the mark depends on the user's right as well as on the print count.
        Dim duplicate As New PageClient("6U2")
        Dim html = duplicate.GetText(Wound & "pt_no=TP1&VisitNo=601&ArSlno=6001")
        Assert.That(html, Does.Contain("ACCIDENT REGISTER CUM WOUND CERTIFICATE(SECOND  COPY)"))
        Assert.That(html, Does.Contain("id=""hiduserRights"" type=""hidden"" value=""D"""))
        ' Never printed: no copy mark even for the duplicate right.
        Assert.That(duplicate.GetText(Wound & "pt_no=TP2&VisitNo=602&ArSlno=6002"), Does.Not.Contain("COPY)"))
        ' The medico-legal form is not counted.
        html = duplicate.GetText(Wound & "pt_no=TP1&VisitNo=601&ArSlno=6001&type=form2")
        ' type=form2 switches the same entry to the medico-legal report layout, which still
        ' carries the patient's name.
        Assert.That(html, Does.Contain("Medico-Legal Report"))
        Assert.That(html, Does.Contain("MARTA LOPEZ"))
    End Sub

    <Test>
    Public Sub SavePrintCount_StoresAPrintThatTheNextPrintCounts()
        ' Entry 6003 starts unprinted. After one stored print the heading reads SECOND COPY and
        ' after two it reads THIRD COPY, so the copy ordinal is the stored count plus one for the
        ' D right.
        Dim client As New PageClient("6U2")
        Dim query = Wound & "pt_no=TP2&VisitNo=603&ArSlno=6003"
        Assert.That(client.GetText(query), Does.Not.Contain("COPY)"))
        ' The page method answers the string "true" inside the d wrapper, not a JSON boolean, so
        ' the comparison is against the exact text.
        Assert.That(SavePrintCount(client, "6003"), [Is].EqualTo("{""d"":""true""}"))
        Assert.That(client.GetText(query), Does.Contain("(SECOND  COPY)"))
        Assert.That(SavePrintCount(client, "6003"), [Is].EqualTo("{""d"":""true""}"))
        Assert.That(client.GetText(query), Does.Contain("(THIRD  COPY)"))
        ' No register entry: nothing is stored.
        Assert.That(SavePrintCount(client, ""), [Is].EqualTo("{""d"":""false""}"))
        ' An unknown serial such as 6999 answers false just like an empty one.
        Assert.That(SavePrintCount(client, "6999"), [Is].EqualTo("{""d"":""false""}"))
    End Sub

    <Test>
    Public Sub PoliceIntimation_ShowsEachFormWithItsCheckedState()
        Dim client As New PageClient("TU1")
        ' Each form is told apart by its form number and patient. The checked option shows as a
        ' disabled checked box, followed by the ward and floor underlined with padding spaces.
        Dim html = client.GetText("Page=POLICEINTIMATION&pt_no=TP1&VisitNo=601&DoCode=TD1")
        Assert.That(html, Does.Contain("PI/T601"))
        Assert.That(html, Does.Contain("MARTA LOPEZ"))
        Assert.That(html, Does.Contain("checked disabled/> Is being admitted to the hospital in <u>    Surgical    </u>ward<u>    Third    </u>floor."))
        Assert.That(html, Does.Contain("Grace Hopper"))

        html = client.GetText("Page=POLICEINTIMATION&pt_no=TP2&VisitNo=602&DoCode=TD2")
        Assert.That(html, Does.Contain("PI/T602"))
        Assert.That(html, Does.Contain("KENJI SATO"))
        ' TP2's form has the expired option checked instead, with its date and time underlined in
        ' the same way.
        Assert.That(html, Does.Contain("checked disabled/> Has expired on<u>    16/11/2026    </u>at<u>    01:15 AM"))
        Assert.That(html, Does.Contain("15/11/2026"))

        ' Visit 699 has no form, so no form number beginning PI/T60 prints.
        Assert.That(client.GetText("Page=POLICEINTIMATION&pt_no=TP2&VisitNo=699&DoCode=TD2"), Does.Not.Contain("PI/T60"))
    End Sub

    <Test>
    Public Sub SurgeryRequest_ShowsEachRequestsDiagnosesAllergiesAndSchedule()
        Dim client As New PageClient("TU1")
        ' SrSlno picks the request. TP1's request shows its ICD code in bold before the
        ' description, along with the allergy, the procedure, the surgeon, the date and the
        ' anaesthesia.
        Dim html = client.GetText("Page=SURGERYREQUESTDETAILS&PT_NO=TP1&DoCode=TD1&SrSlno=6001")
        Assert.That(html, Does.Contain("Marta Lopez"))
        Assert.That(html, Does.Contain("<b>S66.0</b> - Injury of long flexor muscle of thumb"))
        Assert.That(html, Does.Contain("Sulfonamide"))
        Assert.That(html, Does.Contain("Tendon repair, left palm"))
        Assert.That(html, Does.Contain("Surgeon:Grace Hopper"))
        Assert.That(html, Does.Contain("03/12/2026"))
        Assert.That(html, Does.Contain("Regional block"))

        ' srCode is passed only here. TP2's request lists a secondary diagnosis marked
        ' Non-Confirmed, and TP1's procedure text is absent.
        html = client.GetText("Page=SURGERYREQUESTDETAILS&PT_NO=TP2&DoCode=TD2&SrSlno=6002&srCode=6S2")
        Assert.That(html, Does.Contain("Kenji Sato"))
        Assert.That(html, Does.Contain("Secondary Diagnosis"))
        Assert.That(html, Does.Contain("<b>A82</b> - Rabies"))
        Assert.That(html, Does.Contain("Non-Confirmed"))
        Assert.That(html, Does.Not.Contain("Tendon repair"))

        ' With the unknown SrSlno 6999 the patient header still prints, but the procedure section
        ' does not.
        html = client.GetText("Page=SURGERYREQUESTDETAILS&PT_NO=TP2&DoCode=TD2&SrSlno=6999")
        Assert.That(html, Does.Contain("Kenji Sato"))
        Assert.That(html, Does.Not.Contain("Procedure to be performed"))

        html = client.GetText("Page=SURGERYREQUESTDETAILS&PT_NO=TP1&DoCode=TD1&SrSlno=968001")
        ' Stored free text is HTML-encoded here as it is in the wound certificate.
        Assert.That(html, Does.Contain("Suture &lt; 3-0 &amp; dressing"))
    End Sub

    <Test>
    Public Sub SurgeryDeclaration_ShowsEachBookingsSurgeriesAndCost()
        Dim client As New PageClient("TU1")
        ' TbSlno together with date picks the booking. The surgeries are joined by a comma with no
        ' space, and the cost prints as a plain number.
        Dim html = client.GetText("Page=SURGERYDECLARATIONFORM&PT_NO=TP1&DoCode=TD1&IPNo=TIP1&TbSlno=6001&date=03/12/2026")
        Assert.That(html, Does.Contain("Marta Lopez"))
        Assert.That(html, Does.Contain("Test Ward"))
        Assert.That(html, Does.Contain("Flexor tendon repair,Skin closure"))
        Assert.That(html, Does.Contain("Rupture of the repair"))
        Assert.That(html, Does.Contain("31000"))

        ' TP2 is addressed by visitno instead of IPNo and still finds its own booking.
        html = client.GetText("Page=SURGERYDECLARATIONFORM&PT_NO=TP2&DoCode=TD2&visitno=602&TbSlno=6002")
        Assert.That(html, Does.Contain("Calf wound debridement"))
        Assert.That(html, Does.Contain("Wound infection"))
        Assert.That(html, Does.Contain("7200"))
        Assert.That(html, Does.Not.Contain("Flexor tendon repair"))

        ' A booking on another day is not this one.
        html = client.GetText("Page=SURGERYDECLARATIONFORM&PT_NO=TP1&DoCode=TD1&IPNo=TIP1&TbSlno=6001&date=04/12/2026")
        ' The patient header prints even when the date does not match the booking.
        Assert.That(html, Does.Contain("Marta Lopez"))
        Assert.That(html, Does.Not.Contain("Flexor tendon repair"))
    End Sub

    <Test>
    Public Sub InformedConsent_ShowsEachConsentInItsLanguage()
        Dim client As New PageClient("TU1")
        ' consentcode selects the consent. With no Language given, the block that is hidden is the
        ' one whose table starts with the non-English date label.
        Dim html = client.GetText("Page=INFORMEDCONSENT&PT_NO=TP1&DoCode=TD1&IPNo=TIP1&consentcode=6001")
        Assert.That(html, Does.Contain("Repair of the thumb flexor tendon"))
        Assert.That(html, Does.Contain("Flexor tendon repair,Regional block"))
        Assert.That(html, Does.Contain("Grace Hopper (TD1)"))
        Assert.That(html, Does.Contain("03/12/2026 10:00:00 AM"))
        Assert.That(html, Does.Contain("B-7"))
        ' The other language's block is hidden.
        Assert.That(html, Does.Match("display:none;"">\s*<table[^>]*>\s*<tr><td>തീയതി"))

        ' Language=M reverses this: the block whose table starts with the English Date label is
        ' the hidden one.
        html = client.GetText("Page=INFORMEDCONSENT&PT_NO=TP2&DoCode=TD2&visitno=602&consentcode=6002&Type=S&Language=M")
        Assert.That(html, Does.Contain("Debridement of the calf wound"))
        Assert.That(html, Does.Contain("Kenji Sato"))
        Assert.That(html, Does.Match("display:none;"">\s*<table[^>]*>\s*<tr><td>Date"))

        ' The unknown consentcode 6999 prints the patient but not the consent text.
        html = client.GetText("Page=INFORMEDCONSENT&PT_NO=TP2&DoCode=TD2&visitno=602&consentcode=6999")
        Assert.That(html, Does.Contain("Kenji Sato"))
        Assert.That(html, Does.Not.Contain("calf wound"))
    End Sub

    <Test>
    Public Sub ReferenceRequest_ShowsEachRequestWithItsPriorityAndReply()
        Dim client As New PageClient("TU1")
        ' The chosen priority gets the check-mark entity &#10004; in bold before its label, and
        ' the reply, the consultant and the department print with the request.
        Dim html = client.GetText("Page=REFERENCEREQUEST&PT_NO=TP1&DoCode=TD1&VrqSlno=6001&Cmodule=EMR")
        Assert.That(html, Does.Contain("Thumb numbness: nerve injury?"))
        Assert.That(html, Does.Contain("Digital nerve intact."))
        Assert.That(html, Does.Contain("Alan Turing, NEUROLOGY"))
        Assert.That(html, Does.Contain("&#10004;</b> Urgent"))
        Assert.That(html, Does.Contain("02/12/2026 11:15 AM"))

        ' TP2's request prints without Cmodule and is marked Emergency.
        html = client.GetText("Page=REFERENCEREQUEST&PT_NO=TP2&DoCode=TD2&VrqSlno=6002")
        Assert.That(html, Does.Contain("Chest pain during the stay."))
        Assert.That(html, Does.Contain("&#10004;</b> Emergency"))
        Assert.That(html, Does.Contain("Grace Hopper, CARDIOLOGY"))
        Assert.That(html, Does.Not.Contain("Thumb numbness"))

        ' The unknown VrqSlno 6999 prints the patient header but not the request.
        html = client.GetText("Page=REFERENCEREQUEST&PT_NO=TP2&DoCode=TD2&VrqSlno=6999")
        Assert.That(html, Does.Contain("Kenji Sato"))
        Assert.That(html, Does.Not.Contain("Chest pain"))
    End Sub

    <Test>
    Public Sub ElectroNeurophysiology_ShowsEachRequestsStudies()
        Dim client As New PageClient("TU1")
        ' Passing IPNo gives the IP title and passing VisitNo gives the OP title. Each requested
        ' study is a table row whose first cell holds the check mark.
        Dim html = client.GetText("Page=ELECTRONEURO&PT_NO=TP1&DoCode=TD1&IPNo=TIP1&encode=6E1")
        Assert.That(html, Does.Contain("Electro-Neurophysiology Request (IP)"))
        Assert.That(html, Does.Contain("Thumb numbness after tendon injury"))
        Assert.That(html, Does.Contain("Cefazolin 1 g"))
        Assert.That(html, Does.Contain("Consultant</td><td colspan=""3"">Alan Turing"))
        Assert.That(html, Does.Contain("&#10004;</td><td>Nerve conduction: upper limbs"))
        Assert.That(html, Does.Contain("&#10004;</td><td>EMG"))

        html = client.GetText("Page=ELECTRONEURO&PT_NO=TP2&DoCode=TD2&VisitNo=602")
        Assert.That(html, Does.Contain("Electro-Neurophysiology Request (OP)"))
        Assert.That(html, Does.Contain("Rabies vaccine"))
        Assert.That(html, Does.Contain("&#10004;</td><td>Visual evoked potentials"))
        Assert.That(html, Does.Contain("&#10004;</td><td>EEG"))
        Assert.That(html, Does.Not.Contain("Cefazolin"))

        ' encode 6E9 matches no request, so the patient prints without TP2's medicines or studies.
        html = client.GetText("Page=ELECTRONEURO&PT_NO=TP2&DoCode=TD2&VisitNo=602&encode=6E9")
        Assert.That(html, Does.Contain("Kenji Sato"))
        Assert.That(html, Does.Not.Contain("Rabies vaccine"))
    End Sub

End Class
