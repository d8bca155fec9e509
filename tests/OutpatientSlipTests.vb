Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

''' <summary>
''' The outpatient slips (prescription, CPOE medicines, investigations, certificate, immunization),
''' their API pages with the HMAC check, and the WhatsApp, mail and PDF sends.
''' </summary>
<TestFixture>
Public Class OutpatientSlipTests

    ''' <summary>
    ''' Reads a file from the .run folder two levels above the test output directory and returns ""
    ''' when it is absent. For chatbot.log an empty text splits into no lines, so Last() throws and
    ''' the test fails there. For mail.log it splits into a single empty message, so the lookup
    ''' finds no mail and the Null check fails.
    ''' </summary>
    Private Shared Function RunFile(ByVal name As String) As String
        Dim filePath = Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", ".run", name)
        Return If(File.Exists(filePath), File.ReadAllText(filePath), "")
    End Function

    ''' <summary>The Session= value the API pages expect: URL-safe Base64 HMAC-SHA256 under the key written in the page.</summary>
    Private Shared Function ApiSession(ByVal message As String) As String
        ' Callers sign the patient number joined directly to the record number, with no separator:
        ' for example "TP1" and "3101" give the message "TP13101".
        Using hmac As New HMACSHA256(Encoding.UTF8.GetBytes("<HMAC_KEY>"))
            ' The 32-byte hash is 44 Base64 characters ending in one "=". Trimming that and
            ' swapping "+" for "-" and "/" for "_" gives a 43-character value that can sit in a
            ' query string unescaped.
            Return Convert.ToBase64String(hmac.ComputeHash(Encoding.UTF8.GetBytes(message))).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
        End Using
    End Function

    ''' <summary>Decrypts a chat-bot link (IV + AES cipher text, URL-safe Base64) with the key of src/web.config.</summary>
    Private Shared Function DecryptLink(ByVal urlPath As String) As String
        Dim config As New XmlDocument
        ' web.config is read from src, two levels above the test output directory. This is the
        ' same relative root that RunFile and PageClient.LogText use.
        config.Load(Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "src", "web.config"))
        ' If the UrlEncryptionKey setting is absent, the cast yields Nothing and GetAttribute
        ' throws.
        Dim keyText = CType(config.SelectSingleNode("//appSettings/add[@key='UrlEncryptionKey']"), XmlElement).GetAttribute("value")
        ' Undoes the URL-safe substitutions that the link carries, so the standard Base64 decoder
        ' accepts the text.
        Dim base64 = urlPath.Replace("-"c, "+"c).Replace("_"c, "/"c)
        ' Restores the trimmed padding: a 43-character text gets (4 - 43 Mod 4) Mod 4 = 1 "=", and
        ' a 44-character text gets (4 - 0) Mod 4 = 0.
        Dim data = Convert.FromBase64String(base64.PadRight(base64.Length + (4 - base64.Length Mod 4) Mod 4, "="c))
        Using aes As Aes = Aes.Create(), sha As SHA256 = SHA256.Create()
            ' The AES key is the SHA-256 of the configured text, so any key text yields a 32-byte
            ' AES-256 key.
            aes.Key = sha.ComputeHash(Encoding.UTF8.GetBytes(keyText))
            ' The first 16 bytes are the IV and the rest is cipher text. Data shorter than 16
            ' bytes gives a negative count in TransformFinalBlock and throws.
            aes.IV = data.Take(16).ToArray()
            Return Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(data, 16, data.Length - 16))
        End Using
    End Function

    <Test>
    Public Sub Prescription_ShowsEachVisitsMedicinesDiagnosisAllergiesAndReview()
        ' Signs in as TU1; the client keeps the session cookie for every later request in this
        ' test.
        Dim client As New PageClient("TU1")
        Dim html = client.GetText("Page=PRESCRIPTIONDET&PT_NO=TP1&OpnKey=3101&DoCode=TD1&ShowDiag=Y")
        Assert.That(html, Does.Contain("GLUCOPHAGE (METFORMIN)"))
        Assert.That(html, Does.Contain("Twice daily"))
        ' The template's print table lays out the rows; a medicine taken at several times lists its dosage lines.
        Assert.That(html, Does.Contain("Medicine (Generic)</th>"))
        ' A medicine taken at two times prints one line per time, each ended by "<br />", inside a
        ' single cell.
        Assert.That(html, Does.Contain("Morning 10  D (Empty stomach)<br />Evening  10  W<br />"))
        Assert.That(html, Does.Contain("E11.9</b> - Type 2 diabetes mellitus"))
        Assert.That(html, Does.Contain("Poor sugar control"))
        Assert.That(html, Does.Contain("Sulfonamide"))
        ' No member ID on the insurance: its policy number stands in.
        Assert.That(html, Does.Contain("OM-999"))
        ' The review line combines the follow-up date with its token.
        Assert.That(html, Does.Contain("Review On 19/03/2026 Token 3-T9"))
        ' TP1's visit embeds an image as a data URI; TP2's slip, checked below, embeds none.
        Assert.That(html, Does.Contain("data:image/png;base64,iVBORw0KGgo"))
        Assert.That(html, Does.Contain("3ERX-1"))

        html = client.GetText("Page=PRESCRIPTIONDET&PT_NO=TP2&OpnKey=3102&DoCode=TD2&ShowDiag=Y")
        Assert.That(html, Does.Contain("CALPOL (PARACETAMOL)"))
        Assert.That(html, Does.Contain("G43.9"))
        Assert.That(html, Does.Contain("MEM-2"))
        Assert.That(html, Does.Contain("Sleep in a dark room."))
        ' Each visit's slip must hold only that visit's medicines, so TP1's medicine must not leak
        ' into TP2's slip.
        Assert.That(html, Does.Not.Contain("GLUCOPHAGE"))
        Assert.That(html, Does.Not.Contain("data:image"))

        ' A visit without medicines gives the slip without a medicines table.
        html = client.GetText("Page=PRESCRIPTIONDET&PT_NO=TP2&OpnKey=3104&DoCode=TD2")
        Assert.That(html, Does.Contain("No medicines needed."))
        ' The id tblOppresc marks the medicines table, so its absence shows the table was left
        ' out, not merely emptied.
        Assert.That(html, Does.Not.Contain("tblOppresc"))

        ' Free text and the signing doctor's code holding '<' or '&' print as written.
        html = client.GetText("Page=PRESCRIPTIONDET&PT_NO=TP1&OpnKey=966001&DoCode=16BO%26G&ShowDiag=Y")
        Assert.That(html, Does.Contain("BP &lt; 140 &amp; stable"))
        Assert.That(html, Does.Contain(">Hold if BP &lt; 100<"))
        Assert.That(html, Does.Contain("Hypertensive CKD &lt; stage 5"))
        Assert.That(html, Does.Contain("Hypertension &amp; CKD"))
        Assert.That(html, Does.Contain("data-docode=""16BO&amp;G"""))
    End Sub

    <Test>
    Public Sub CpoeMedicines_GivesFrequencyInTheRegionalLanguageWhenAsked()
        Dim client As New PageClient("TU1")
        Dim html = client.GetText("Page=CPOEMEDICINESOP&PT_NO=TP1&OpnKey=3101&DoCode=TD1&PrescRegLang=Y")
        ' PrescRegLang=Y swaps the frequency text for its regional form and drops the English one.
        ' The second request, without the flag, keeps English.
        Assert.That(html, Does.Contain("Deux fois par jour"))
        Assert.That(html, Does.Not.Contain("Twice daily"))
        html = client.GetText("Page=CPOEMEDICINESOP&PT_NO=TP2&OpnKey=3102&DoCode=TD2")
        Assert.That(html, Does.Contain("When needed"))
        Assert.That(html, Does.Not.Contain("Deux fois par jour"))
    End Sub

    <Test>
    Public Sub Investigations_ShowEachVisitsOrdersByType_AndAfterDischarge()
        Dim client As New PageClient("TU1")
        ' Type=All with both Include flags set to 1 adds the diagnosis, insurer and medicines to
        ' the orders, as the following checks show.
        Dim html = client.GetText("Page=INVESTIGATIONDET&PT_NO=TP1&OpnKey=3101&DoCode=TD1&Type=All&IncludeDiag=1&IncludePresc=1")
        Assert.That(html, Does.Contain("Glycated Haemoglobin"))
        Assert.That(html, Does.Contain("(Requested for 05/06/2026)"))
        Assert.That(html, Does.Contain("Ultrasound Abdomen"))
        Assert.That(html, Does.Contain("Fasting sample"))
        Assert.That(html, Does.Contain("E11.9"))
        Assert.That(html, Does.Contain("Old Mutual"))
        Assert.That(html, Does.Contain("Glucophage"))
        ' Type=2 narrows the orders to one type: the ultrasound stays and the HbA1c test goes.
        html = client.GetText("Page=INVESTIGATIONDET&PT_NO=TP1&OpnKey=3101&DoCode=TD1&Type=2&IncludeDiag=0&IncludePresc=0")
        Assert.That(html, Does.Contain("Ultrasound Abdomen"))
        Assert.That(html, Does.Not.Contain("Glycated Haemoglobin"))
        html = client.GetText("Page=INVESTIGATIONDET&PT_NO=TP2&OpnKey=3102&DoCode=TD2&Type=All&IncludeDiag=0&IncludePresc=0")
        Assert.That(html, Does.Contain("Mri Brain"))
        Assert.That(html, Does.Contain("North Star"))
        Assert.That(html, Does.Not.Contain("Ultrasound Abdomen"))
        ' Callfrom=IP with IPNo in place of OpnKey switches to the admission view, which shows the
        ' admit date and that stay's orders.
        html = client.GetText("Page=INVESTIGATIONDET&Callfrom=IP&PT_NO=TP1&IPNo=TIP1&DoCode=TD1&Type=All&IncludeDiag=0&IncludePresc=0")
        Assert.That(html, Does.Contain("Admit Date"))
        Assert.That(html, Does.Contain("Lipid Profile"))
        ' Without a visit the page still comes, with no orders.
        html = client.GetText("Page=INVESTIGATIONDET&PT_NO=TP1&DoCode=TD1&Type=All&IncludeDiag=0&IncludePresc=0")
        Assert.That(html, Does.Not.Contain("Glycated Haemoglobin"))
    End Sub

    <Test>
    Public Sub Certificate_ShowsEachCertificateWithItsSignatureWhenAsked()
        Dim client As New PageClient("TU1")
        Dim html = client.GetText("Page=CERTIFICATEPRINT&PT_NO=TP1&CertID=3101&DoCode=TD1")
        Assert.That(html, Does.Contain("Sick Leave Certificate"))
        Assert.That(html, Does.Contain("needs rest from 05/03/2026"))
        Assert.That(html, Does.Contain("Reg No: TR-1"))
        Assert.That(html, Does.Contain("data:image/png;base64,"))
        html = client.GetText("Page=CERTIFICATEPRINT&PT_NO=TP2&CertID=3102&DoCode=TD2")
        Assert.That(html, Does.Contain("Fitness Certificate"))
        Assert.That(html, Does.Contain("Kenji Sato is fit to work"))
        Assert.That(html, Does.Not.Contain("data:image"))
        ' CertID 3999 matches no certificate, so no certificate heading prints, though the page
        ' still answers 200.
        html = client.GetText("Page=CERTIFICATEPRINT&PT_NO=TP2&CertID=3999&DoCode=TD2")
        Assert.That(html, Does.Not.Contain("Certificate</h3>"))
    End Sub

    <Test>
    Public Sub Immunization_ShowsTheScheduleOptionalVaccinesAndGivenRecord()
        Dim client As New PageClient("TU1")
        ' Type=NIS with OptionalVaccine=false prints the schedule without optional vaccines, so
        ' rotavirus is absent. The next request turns the flag on.
        Dim html = client.GetText("Page=IMMUNIZATIONDET&PT_NO=TP1&DoCode=TD1&VisitDate=05/03/2026&Type=NIS&OptionalVaccine=false&PrintSelected=false")
        Assert.That(html, Does.Contain("05/03/2026"))
        Assert.That(html, Does.Contain("BCG"))
        Assert.That(html, Does.Contain("PENTAVALENT 1"))
        Assert.That(html, Does.Not.Contain("ROTAVIRUS 1"))
        html = client.GetText("Page=IMMUNIZATIONDET&PT_NO=TP1&DoCode=TD1&Type=NIS&OptionalVaccine=true&PrintSelected=false")
        Assert.That(html, Does.Contain("ROTAVIRUS 1"))
        ' mode=PR prints the record of doses given: TP1 has BCG but not Pentavalent 1, and TP2 has
        ' Tdap with its date.
        html = client.GetText("Page=IMMUNIZATIONDET&PT_NO=TP1&DoCode=TD1&mode=PR")
        Assert.That(html, Does.Contain("BCG"))
        Assert.That(html, Does.Not.Contain("PENTAVALENT 1"))
        html = client.GetText("Page=IMMUNIZATIONDET&PT_NO=TP2&DoCode=TD2&mode=PR")
        Assert.That(html, Does.Contain("TDAP"))
        Assert.That(html, Does.Contain("20/09/1980"))
        Assert.That(html, Does.Not.Contain("BCG"))
        ' Without the vaccine choices the page still comes, without the schedule.
        html = client.GetText("Page=IMMUNIZATIONDET&PT_NO=TP1&DoCode=TD1")
        Assert.That(html, Does.Not.Contain("BCG"))
    End Sub

    <Test>
    Public Sub ApiPages_ShowThePrintOnlyWithTheRightSession()
        ' Each case lists the API page, the patient, the record key=value pair and a text that
        ' only that record's print contains.
        For Each apiCase In {({"APIPRESCRIPTIONDET", "TP1", "OpnKey=3101", "GLUCOPHAGE"}),
                             ({"INVESTIGATIONDETAPI", "TP2", "OpnKey=3102", "Mri Brain"}),
                             ({"CERTIFICATEPRINTAPI", "TP1", "CertID=3101", "needs rest"})}
            ' TD1 is used for TP1 and TD2 for TP2, matching the doctor of each record.
            Dim query = "Page=" & apiCase(0) & "&PT_NO=" & apiCase(1) & "&" & apiCase(2) & "&DoCode=" & If(apiCase(1) = "TP1", "TD1", "TD2") &
                        "&HoCode=T01&Type=All&IncludeDiag=0&IncludePresc=0"
            ' No user code is passed, so there is no sign-in and a fresh cookie container. The
            ' print must come from the Session value alone.
            Dim apiClient As New PageClient()
            ' The signature covers the patient number and the bare record value taken after "=",
            ' for example "TP2" & "3102" for INVESTIGATIONDETAPI.
            Dim html = apiClient.GetText(query & "&Session=" & ApiSession(apiCase(1) & apiCase(2).Split("="c)(1)))
            Assert.That(html, Does.Contain(apiCase(3)), apiCase(0))
            Assert.That(html, Does.Contain("Printed by Tina Tester"), apiCase(0))
            ' The portal user's session ends with the print: other pages ask for a sign-in.
            Assert.That(CInt(apiClient.Get("Page=PATIENTINFO&PT_NO=TP1&DoCode=TD1").StatusCode), [Is].EqualTo(302), apiCase(0))
            ' Signed for another record.
            html = New PageClient().GetText(query & "&Session=" & ApiSession(apiCase(1) & "3999"))
            Assert.That(html, Does.StartWith("Authentication failed"), apiCase(0))
            Assert.That(html, Does.Not.Contain(apiCase(3)), apiCase(0))
        Next
    End Sub

    <Test>
    Public Sub Whatsapp_SendsTheEncryptedLinkOfTheApiPageToTheChatBot()
        Dim client As New PageClient("TU1")
        ' The last number is written in the international form, with a plus.
        For Each sendCase In {({"PRESCRIPTIONDET", "OpnKey=3101", "OPPRESC", "APIPRESCRIPTIONDET", "5550303"}),
                              ({"INVESTIGATIONDET", "OpnKey=3101", "OPINVGST", "INVESTIGATIONDETAPI", "5550303"}),
                              ({"CERTIFICATEPRINT", "CertID=3101", "CERT", "CERTIFICATEPRINTAPI", "+445550303"})}
            ' EscapeDataString turns the "+" into %2B; unescaped, it would arrive as a space.
            client.GetText("Page=" & sendCase(0) & "&PT_NO=TP1&" & sendCase(1) & "&DoCode=TD1&Type=All&IncludeDiag=0&IncludePresc=0&Whatsapp=" & Uri.EscapeDataString(sendCase(4)))
            ' Only the newest log line is checked, so each send must append exactly one line
            ' before the next case runs.
            Dim line = RunFile("chatbot.log").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Last()
            Assert.That(line, Does.Contain(" Mobileno=" & sendCase(4) & " receivername=TP1 HoCode=T01 ptno=TP1 "), sendCase(0))
            Assert.That(line, Does.EndWith(" API=Y Module=" & sendCase(2)), sendCase(0))
            ' "sUrlpath=" is 9 characters long, so Substring(9) leaves only the encrypted value.
            Dim link = DecryptLink(line.Split(" "c).First(Function(part) part.StartsWith("sUrlpath=")).Substring(9))
            Assert.That(link, Does.StartWith(PageClient.BaseUrl & "/EMR/PrintPreview.aspx?Page=" & sendCase(3) & "&"), sendCase(0))
            ' The link carries the same HMAC that ApiPages checks, so it works without a signed-in
            ' session.
            Assert.That(link, Does.EndWith("&Session=" & ApiSession("TP1" & sendCase(1).Split("="c)(1))), sendCase(0))
            ' The link opens the print without signing in.
            Assert.That(New PageClient().GetText(link.Substring(link.IndexOf("?"c) + 1)), Does.Contain("Marta Lopez"), sendCase(0))
        Next
    End Sub

    <Test>
    Public Sub Mail_SendsEachSlipAsAPdfAttachment_AndRefusesABadAddress()
        Dim client As New PageClient("TU1")
        ' Each send answers with a status word instead of the slip: one word per page on success,
        ' and CERTINVAILDEMAILID for a malformed address.
        Assert.That(client.GetText("Page=PRESCRIPTIONDET&PT_NO=TP1&OpnKey=3101&DoCode=TD1&Email=Y&PatMailID=marta3@example.com&PharmacyMailID=pharmacy3@testvalley.example"), Does.StartWith("PRESCEMAILSENT"))
        Assert.That(client.GetText("Page=INVESTIGATIONDET&PT_NO=TP2&OpnKey=3102&DoCode=TD2&Type=All&IncludeDiag=0&IncludePresc=0&Email=Y&LabMailID=lab3@testvalley.example"), Does.StartWith("INVGSTEMAILSENT"))
        Assert.That(client.GetText("Page=CERTIFICATEPRINT&PT_NO=TP2&CertID=3102&DoCode=TD2&Email=Y&PatMailID=kenji3@example.com"), Does.StartWith("CERTEMAILSENT"))
        Assert.That(client.GetText("Page=CERTIFICATEPRINT&PT_NO=TP2&CertID=3102&DoCode=TD2&Email=Y&PatMailID=kenji3-at-example"), Does.StartWith("CERTINVAILDEMAILID"))
        ' The log holds every message of every run, separated by "END MESSAGE".
        Dim mails = RunFile("mail.log").Split({"END MESSAGE"}, StringSplitOptions.None)
        For Each mailCase In {({"marta3@example.com", "Prescription_TP1.pdf", "GLUCOPHAGE"}),
                              ({"pharmacy3@testvalley.example", "Prescription_TP1.pdf", "GLUCOPHAGE"}),
                              ({"lab3@testvalley.example", "Investigation_TP2.pdf", "Mri Brain"}),
                              ({"kenji3@example.com", "Certificate_TP2.pdf", "fit to work"})}
            ' LastOrDefault picks the newest mail to the address, so older runs left in the log do
            ' not hide a failure of this one.
            Dim mail = mails.LastOrDefault(Function(text) text.Contains("To: " & mailCase(0)))
            Assert.That(mail, [Is].Not.Null, mailCase(0))
            Assert.That(mail, Does.Contain(mailCase(2)), mailCase(0))
            ' The attachment's first Base64 line is the start of a PDF.
            Dim attachment = mail.Substring(mail.IndexOf("filename=" & mailCase(1)))
            ' Trim strips a trailing CR from CRLF lines. The first empty line closes the part
            ' headers, and the line after it is the first Base64 line of the body.
            Dim firstLine = attachment.Split({vbLf}, StringSplitOptions.None).Select(Function(text) text.Trim()).SkipWhile(Function(text) text <> "").Skip(1).First()
            Assert.That(Encoding.ASCII.GetString(Convert.FromBase64String(firstLine)), Does.StartWith("%PDF"), mailCase(0))
        Next
        ' The refused address must never reach the mail log.
        Assert.That(mails.Any(Function(text) text.Contains("kenji3-at-example")), [Is].False)
    End Sub

    <Test>
    Public Sub PrintPdf_AnswersWithThePdfOfTheSlip()
        Dim client As New PageClient("TU1")
        For Each pdfCase In {({"Page=PRESCRIPTIONDET&PT_NO=TP1&OpnKey=3101&DoCode=TD1", "Prescription_TP1.pdf"}),
                             ({"Page=CERTIFICATEPRINT&PT_NO=TP2&CertID=3102&DoCode=TD2", "Certificate_TP2.pdf"})}
            ' PrintPDF=Y makes the same page answer with the PDF file instead of HTML.
            Dim answer = client.Get(pdfCase(0) & "&PrintPDF=Y")
            Assert.That(answer.Content.Headers.ContentType.MediaType, [Is].EqualTo("application/pdf"))
            ' The header may quote the file name, so the quotes are trimmed before comparing.
            Assert.That(answer.Content.Headers.ContentDisposition.FileName.Trim(""""c), [Is].EqualTo(pdfCase(1)))
            Dim bytes = answer.Content.ReadAsByteArrayAsync().Result
            Assert.That(Encoding.ASCII.GetString(bytes, 0, 5), [Is].EqualTo("%PDF-"))
            ' The last 6 bytes are searched because "%%EOF" is 5 bytes, which leaves room for one
            ' trailing line-end byte.
            Assert.That(Encoding.ASCII.GetString(bytes, bytes.Length - 6, 6), Does.Contain("%%EOF"))
        Next
    End Sub

End Class
