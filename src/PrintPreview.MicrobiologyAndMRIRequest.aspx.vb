Imports System.Web.UI.WebControls
Imports System.Text
Imports Cylaza.Mediware.CAS.Domain
Imports System.Drawing
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain.Administration
Imports Cylaza.Mediware.CAS.Domain.ValueTypes
Imports System.IO
Imports System.Linq
Imports System.Web.UI
Imports Cylaza.Sysatro.PdfGenerator

Partial Class EMR_PrintPreview
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Maps a one-letter gender code from patient data to the word shown on printouts: M, F, T and
    ''' O map to Male, Female, Transgender and Other. Any other code, including an empty string,
    ''' also yields Other, so the function never returns blank.
    ''' </summary>
    Private Function GetGender(ByVal GenderCode As String) As String
        Select Case GenderCode
            Case "M"
                Return "Male"
            Case "F"
                Return "Female"
            Case "T"
                Return "Transgender"
            Case "O"
                Return "Other"
            Case Else
                Return "Other"
        End Select
    End Function
    ''' <summary>
    ''' Fills the microbiology request template for the patient given in the query string and shows
    ''' it in PrintAreaDiv. It also streams it as a PDF when the template asks for one. Any failure,
    ''' including a missing template file or a failed PDF, is logged by the Catch at the end and not
    ''' rethrown. In that case PrintAreaDiv keeps whatever it held before.
    ''' </summary>
    Private Sub LoadMicroBiologyRequest()
        Dim objMicroBio As New MicroBiologyBLL
        Dim dt As New DataTable
        Dim retStr As String = ""

        Dim sbFormatted As New StringBuilder
        Dim intCnt As Integer
        Dim objGenFun As New GenFunction
        Dim strPdf As String

        ''1.Loading Template
        Dim strPath As String
        Dim srTemplate As System.IO.StreamReader 'To Read File Data
        Dim strDate As String = ""
        Dim strAddress1 As String = ""
        Dim strAddress2 As String = ""
        Dim Code As String = ""
        Dim strLastHead As String = ""

        ' intCnt numbers the rows of both specimen tables, and strLastHead tracks the last group
        ' heading written. Both carry over from the regular table into the special table.
        intCnt = 0
        strPdf = "N"


        Try
            ' Templates are read from the html folder under the application root, and HTML
            ' entities in the file are decoded before placeholders are replaced.
            strPath = Server.MapPath("~") + "\html\"
            Dim fiTemplate As New IO.FileInfo(strPath + "MicrobiologyRequest.htm")
            srTemplate = fiTemplate.OpenText()
            retStr = Server.HtmlDecode(srTemplate.ReadToEnd)
            srTemplate.Close()
            ' Hospital and patient placeholders are filled first. The request-specific
            ' replacements below only touch the tags that remain.
            objGenFun.HospitalInformation(retStr, "")
            PatientDetails(retStr)

            ' PDF output is chosen when the text PDFFORMAT occurs in the template anywhere after
            ' its first character.
            If (retStr.IndexOf("PDFFORMAT") > 0) Then strPdf = "Y"

            Dim ObjDoctorDto As New DoctorDto()
            Dim ObjDoctorBLL As New DoctorBLL()
            Dim ObjIPConsultBLL As New IPConsultBLL()
            Dim objDocCrite As New Criteria()
            ' An IP call takes its visit date from the admission record and labels it "Admit
            ' Date". It blanks the consult type and OPD number instead of looking up doctor
            ' settings.
            If (Request("Callfrom") = "IP") Then
                Dim dtIPAdmiss As DataTable = ObjIPConsultBLL.Get_IPAdmissDetails(Request("IPNo"))
                If Not (dtIPAdmiss Is Nothing) Then
                    If (dtIPAdmiss.Rows.Count > 0) Then
                        ' If no admission row is found, [capVisitDate] and [DoVisit] stay in place
                        ' here and are handled later by the specimen data or not at all.
                        Dim strdoDate As String = (objGenFun.GetDateString(dtIPAdmiss.Rows(0)("IPD_DATE"), "dd/MM/yyyy hh:mm:ss tt"))
                        retStr = retStr.Replace("[capVisitDate]", "Admit Date")
                        retStr = retStr.Replace("[DoVisit]", strdoDate)
                    End If
                End If
                retStr = retStr.Replace("[ConsultType]", "").Replace("[OPDNumber]", "")
            Else
                Dim objSettingsBLL As New SettingsBLL()
                Dim objSettingsDto As New DoctorSettingsDto()
                objSettingsDto = objSettingsBLL.GetDoctorSettings(Request("DoCode"))

                objDocCrite.Add("DoCode", "=", Request("DoCode"), "")
                ' ElementAtOrDefault(0) gives Nothing when no doctor matches DoCode. The DocName
                ' access below then raises, and the Catch logs it, so nothing is rendered.
                ObjDoctorDto = ObjDoctorBLL.Retrieve(objDocCrite).ElementAtOrDefault(0)
                retStr = retStr.Replace("[DoctorName]", ObjDoctorDto.DocName.ToString())
                retStr = retStr.Replace("[DocQualification]", ObjDoctorDto.DocQualification.ToString())
                retStr = retStr.Replace("[Speciality]", ObjDoctorDto.Speciality.ToString())
                retStr = retStr.Replace("[capVisitDate]", "Visit Date")
                ' Empty settings values are written as empty strings so that the bracketed tag
                ' never shows on the printout.
                If (objSettingsDto.DrConsultType <> "") Then
                    retStr = retStr.Replace("[ConsultType]", objSettingsDto.DrConsultType)
                Else
                    retStr = retStr.Replace("[ConsultType]", "")
                End If
                If (objSettingsDto.DirectOPDNumber <> "") Then
                    retStr = retStr.Replace("[OPDNumber]", objSettingsDto.DirectOPDNumber)
                Else
                    retStr = retStr.Replace("[OPDNumber]", "")
                End If
            End If
            Dim SW As StringWriter = New StringWriter
            Dim htmlTW As HtmlTextWriter = New HtmlTextWriter(SW)

            dt.Clear()
            ' When IPNo is present the visit number is passed as empty, so specimens are looked up
            ' by admission. Otherwise they are looked up by visit.
            If (Request("IPNo") <> "") Then
                dt = objMicroBio.GetSpecimens(Request("PdCode"), Request("Pt_No"), Request("IPNo"), Request("prslno"), "")
            Else
                dt = objMicroBio.GetSpecimens(Request("PdCode"), Request("Pt_No"), Request("IPNo"), Request("prslno"), Request("VisitNo"))
            End If
            ' Header fields come from the first specimen row only. With no rows, [Type],
            ' [ClinicalNotes], [Antibiotic], [ReqDate] and [DoVisit] are left untouched.
            If (dt IsNot Nothing AndAlso dt.Rows.Count > 0) Then
                Dim dr As DataRow = dt.Rows(0)
                If Not IsDBNull(dr("PMC_REQTYPE")) Then
                    ' Only the codes R, U and E are translated. Any other non-null code leaves
                    ' [Type] unreplaced in the output.
                    If dr("PMC_REQTYPE") = "R" Then
                        retStr = retStr.Replace("[Type]", "Routine")
                    ElseIf dr("PMC_REQTYPE") = "U" Then
                        retStr = retStr.Replace("[Type]", "Urgent")
                    ElseIf dr("PMC_REQTYPE") = "E" Then
                        retStr = retStr.Replace("[Type]", "Emergency")
                    End If
                Else
                    retStr = retStr.Replace("[Type]", "")
                End If
                If Not IsDBNull(dr("PMC_CLINICALNOTES")) Then
                    ' The text is HTML-encoded before line breaks become <br /> tags, so the
                    ' inserted tags survive. CrLf is replaced first so a Windows line end gives
                    ' one break, not two.
                    retStr = retStr.Replace("[ClinicalNotes]", Server.HtmlEncode(dr("PMC_CLINICALNOTES").ToString()).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />"))
                Else
                    retStr = retStr.Replace("[ClinicalNotes]", "")
                End If
                If Not IsDBNull(dr("PMC_ANTIBIOTIC")) Then
                    retStr = retStr.Replace("[Antibiotic]", Server.HtmlEncode(dr("PMC_ANTIBIOTIC").ToString()).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />"))
                Else
                    retStr = retStr.Replace("[Antibiotic]", "")
                End If
                If Not IsDBNull(dr("PMD_REQDATE")) Then
                    retStr = retStr.Replace("[ReqDate]", objGenFun.GetDateString(dr("PMD_REQDATE"), "dd/MM/yyyy hh:mm tt"))
                Else
                    retStr = retStr.Replace("[ReqDate]", "")
                End If
                If Not IsDBNull(dr("PMD_VSTDATE")) Then
                    ' For IP calls [DoVisit] was already replaced with the admission date above.
                    ' This replacement then finds no tag, so the admission date wins.
                    retStr = retStr.Replace("[DoVisit]", objGenFun.GetDateString(dr("PMD_VSTDATE"), "dd/MM/yyyy hh:mm:ss tt"))
                Else
                    retStr = retStr.Replace("[DoVisit]", "")
                End If
            End If
            ''Regular Specimens
            Dim strHtmlStr = New StringBuilder
            strHtmlStr.AppendLine("<table class='TableData' style='width:100%;'>")
            strHtmlStr.AppendLine("<tr>")
            strHtmlStr.AppendLine("<th class='TableHead' align='left' style='width:2%;' >Sl#</th>")
            strHtmlStr.AppendLine("<th class='TableHead' align='left' style='width:43%;' >Description</th>")
            strHtmlStr.AppendLine("<th class='TableHead' align='left' style='width:40%;'  >Remarks</th>")
            strHtmlStr.AppendLine("</tr>")

            ' Rows with a description are sorted so that rows of the same specimen type sit
            ' together within each PRSLNO. A bold heading row is written whenever SpecimenType
            ' differs from the previous row's. For example, rows Blood, Blood, Urine produce the
            ' headings Blood and Urine and the serials 1, 2, 3.
            For Each dr As DataRow In dt.Select("Description is not null", "PRSLNO, SpecimenType, PMS_SLNO")
                Code = dr("SpecimenType")
                If Code <> strLastHead Then
                    strLastHead = Code
                    strHtmlStr.AppendLine("<tr>")
                    strHtmlStr.AppendLine("<td class='TableData' style='color:#0063C7;font-weight:bold;' colspan='3' >" & Code & "</td>")
                    strHtmlStr.AppendLine("</tr>")
                End If
                intCnt = intCnt + 1
                strHtmlStr.AppendLine("<tr>")
                strHtmlStr.AppendLine("<td class='TableData' style='vertical-align: top;'>" & intCnt & "</td>")
                ' ProperCase turns a description such as "BLOOD CULTURE" into "Blood Culture".
                ' Pre-wrap keeps any line breaks stored in it.
                strHtmlStr.AppendLine("<td class='TableData' style='white-space: pre-wrap;vertical-align: top;'>" & StrConv(dr("Description"), VbStrConv.ProperCase) & " </td>")
                ' A null remark prints as an empty cell. Non-null remarks are HTML-encoded, and
                ' pre-wrap with break-word keeps long free text inside the column.
                strHtmlStr.AppendLine("<td  class='TableData'><span Style='white-space: pre-wrap; word-break: break-word;vertical-align: top;' >" & Server.HtmlEncode(Convert.ToString(IIf(IsDBNull(dr("PMC_REMARKS")), "", dr("PMC_REMARKS")))) & "</span></td>")
                strHtmlStr.AppendLine("</tr>")
            Next
            strHtmlStr.AppendLine("</table>")
            retStr = retStr.Replace("[Specimens]", strHtmlStr.ToString())

            sbFormatted.Clear()
            sbFormatted.AppendLine("<table class='TableData' style='width:100%;'>")
            ' Special specimens reuse intCnt and strLastHead from the regular table. If the
            ' regular table ended at serial 3, the first special row is 4. If its type equals the
            ' last regular heading, no new heading is written for it.
            For Each dr As DataRow In dt.Select("SpecialDesc is not null", "PRSLNO, SpecialType, PMS_SLNO")
                Code = dr("SpecialType")
                If Code <> strLastHead Then
                    strLastHead = Code
                    sbFormatted.AppendLine("<tr>")
                    sbFormatted.AppendLine("<td class='TableData' style='color:#0063C7;font-weight:bold;' colspan='3' >" & Code & "</td>")
                    sbFormatted.AppendLine("</tr>")
                End If
                intCnt = intCnt + 1
                sbFormatted.AppendLine("<tr>")
                sbFormatted.AppendLine("<td class='TableData' style='vertical-align: top;'>" & intCnt & "</td>")
                sbFormatted.AppendLine("<td class='TableData' style='white-space: pre-wrap;vertical-align: top;'>" & StrConv(dr("SpecialDesc"), VbStrConv.ProperCase) & " </td>")
                sbFormatted.AppendLine("<td  class='TableData'><span Style='white-space: pre-wrap; word-break: break-word;vertical-align: top;' >" & Server.HtmlEncode(Convert.ToString(IIf(IsDBNull(dr("PMC_REMARKS")), "", dr("PMC_REMARKS")))) & "</span></td>")
                sbFormatted.AppendLine("</tr>")

            Next
            sbFormatted.AppendLine("</table>")
            retStr = retStr.Replace("[Specialspecimens]", sbFormatted.ToString())

            sbFormatted.Clear()

            ' The preview is set before PDF generation, so the on-screen copy exists even if the
            ' PDF step fails.
            PrintAreaDiv.InnerHtml = retStr

            If strPdf = "Y" Then
                Dim pdfGen As New PDFGenerator
                pdfGen.SourceHtmlString = retStr
                Dim pdfFileName As String = "Prescription_" + Request("pt_no") + ".pdf"
                pdfGen.GenerateAndDownloadPdf(pdfFileName, False, False)
                Dim ErrorString As String = pdfGen.ErrorString
                ' A non-blank ErrorString is logged and then thrown. The Catch below logs it a
                ' second time with the method name and URL.
                If Trim(ErrorString).Length > 0 Then
                    objGenFun.AddToLogFile("LoadMicroBiologyRequest:" + ErrorString, Nothing, "", "")
                    Throw New Exception(ErrorString)
                End If
            End If

        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds the MRI request form from its template for the patient, doctor and visit in the query
    ''' string, shows it in PrintAreaDiv and optionally downloads it as a PDF. Errors are logged by
    ''' the Catch and not rethrown.
    ''' </summary>
    Private Sub LoadMRIRequestForm()
        Dim objNewInvestigation As New InvestigationBLL
        Dim dt As New DataTable
        Dim retStr As String = ""

        Dim sbFormatted As New StringBuilder
        Dim intCnt As Integer
        Dim objGenFun As New GenFunction
        Dim strPdf As String

        ''1.Loading Template
        Dim strPath As String
        Dim srTemplate As System.IO.StreamReader 'To Read File Data
        Dim strDate As String = ""
        Dim strAddress1 As String = ""
        Dim strAddress2 As String = ""
        Dim Code As String = ""
        Dim strLastHead As String = ""

        intCnt = 0
        strPdf = "N"

        ' dtDetails starts as an empty table, so the study Selects below return no rows when no
        ' MRI request is found.
        Dim dtDetails As New DataTable
        Try
            strPath = Server.MapPath("~") + "\html\"
            Dim fiTemplate As New IO.FileInfo(strPath + "MRIRequestForm.htm")
            srTemplate = fiTemplate.OpenText()
            retStr = Server.HtmlDecode(srTemplate.ReadToEnd)
            srTemplate.Close()
            objGenFun.HospitalInformation(retStr, "")
            PatientDetails(retStr)

            ' As in the microbiology form, the PDF download is chosen when PDFFORMAT appears past
            ' the template's first character.
            If (retStr.IndexOf("PDFFORMAT") > 0) Then strPdf = "Y"
            Dim ObjDoctorDto As New DoctorDto()
            Dim ObjDoctorBLL As New DoctorBLL()
            Dim ObjIPConsultBLL As New IPConsultBLL()
            Dim objDocCrite As New Criteria()
            Dim objSettingsBLL As New SettingsBLL()
            Dim objSettingsDto As New DoctorSettingsDto()
            ' Unlike the microbiology form, this form always uses the outpatient path: doctor
            ' details and settings come from DoCode, and the caption is "Date".
            objSettingsDto = objSettingsBLL.GetDoctorSettings(Request("DoCode"))

            objDocCrite.Add("DoCode", "=", Request("DoCode"), "")
            ObjDoctorDto = ObjDoctorBLL.Retrieve(objDocCrite).ElementAtOrDefault(0)
            retStr = retStr.Replace("[DoctorName]", ObjDoctorDto.DocName.ToString())
            retStr = retStr.Replace("[DocQualification]", ObjDoctorDto.DocQualification.ToString())
            retStr = retStr.Replace("[Speciality]", ObjDoctorDto.Speciality.ToString())
            retStr = retStr.Replace("[capVisitDate]", "Date")
            If (objSettingsDto.DrConsultType <> "") Then
                retStr = retStr.Replace("[ConsultType]", objSettingsDto.DrConsultType)
            Else
                retStr = retStr.Replace("[ConsultType]", "")
            End If
            If (objSettingsDto.DirectOPDNumber <> "") Then
                retStr = retStr.Replace("[OPDNumber]", objSettingsDto.DirectOPDNumber)
            Else
                retStr = retStr.Replace("[OPDNumber]", "")
            End If


            Dim SW As StringWriter = New StringWriter
            Dim htmlTW As HtmlTextWriter = New HtmlTextWriter(SW)

            dt.Clear()

            ' Only the first returned request row is used, and its MR_SLNO selects the studies
            ' listed in the three tables.
            dt = objNewInvestigation.GetMRIRequest(Request("pt_no"), Request("DoCode"), Request("VisitNo"))
            If (dt IsNot Nothing AndAlso dt.Rows.Count > 0) Then
                dtDetails = objNewInvestigation.GetMRIStudies(dt.Rows(0)("MR_SLNO"))
                Dim dr As DataRow = dt.Rows(0)
                If Not IsDBNull(dr("Diagnosis")) Then
                    retStr = retStr.Replace("[Diagnosis]", Server.HtmlEncode(dr("Diagnosis").ToString()).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />"))
                Else
                    retStr = retStr.Replace("[Diagnosis]", "")
                End If
                If Not IsDBNull(dr("MR_HISTORY")) Then
                    retStr = retStr.Replace("[History]", Server.HtmlEncode(dr("MR_HISTORY").ToString()).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />"))
                Else
                    retStr = retStr.Replace("[History]", "")
                End If

                ' The request and visit dates print as date only, while the appointment date below
                ' includes the time.
                If Not IsDBNull(dr("MR_REQDATE")) Then
                    retStr = retStr.Replace("[ReqDate]", objGenFun.GetDateString(dr("MR_REQDATE"), "dd/MM/yyyy"))
                Else
                    retStr = retStr.Replace("[ReqDate]", "")
                End If
                If Not IsDBNull(dr("VSD_DATE")) Then
                    retStr = retStr.Replace("[DoVisit]", objGenFun.GetDateString(dr("VSD_DATE"), "dd/MM/yyyy"))
                Else
                    retStr = retStr.Replace("[DoVisit]", "")
                End If
                If Not IsDBNull(dr("MR_APPDATE")) Then
                    retStr = retStr.Replace("[AppDate]", objGenFun.GetDateString(dr("MR_APPDATE"), "dd/MM/yyyy hh:mm:ss tt"))
                Else
                    retStr = retStr.Replace("[AppDate]", "")
                End If
                If Not IsDBNull(dr("METTALICIMPLANT")) Then
                    ' A value of Y prints Yes, and any other non-null value prints No.
                    retStr = retStr.Replace("[Implants]", IIf(dr("METTALICIMPLANT") = "Y", "Yes", "No"))
                Else
                    retStr = retStr.Replace("[Implants]", "")
                End If
            End If
            sbFormatted.AppendLine("<table id='tblRoutine'  style='width:100%;'>")
            ' Routine studies are those with MRI_TYPE R, listed alphabetically by description, one
            ' row each.
            For Each dr As DataRow In dtDetails.Select("MRI_TYPE='R'", "MRI_DESC")
                sbFormatted.AppendLine("<tr>")
                sbFormatted.AppendLine("<td  style='white-space: pre-wrap;vertical-align: top;'>" & StrConv(dr("MRI_DESC"), VbStrConv.ProperCase) & " </td>")
                sbFormatted.AppendLine("</tr>")

            Next
            ' This reads the first request row even when none was returned. With an empty result
            ' the lookup raises, the Catch logs it, and the page stays unfilled.
            If Not IsDBNull(dt.Rows(0)("OTHERS")) Then
                sbFormatted.AppendLine("<tr>")
                ' The free-text OTHERS column is appended as the last row of the routine table,
                ' not in the [OTHERS] table, which lists type O studies.
                sbFormatted.AppendLine("<td class='TableData' style='white-space: pre-wrap;vertical-align: top;'>" & Server.HtmlEncode(dt.Rows(0)("OTHERS").ToString()).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") & " </td>")
                sbFormatted.AppendLine("</tr>")
            End If
            ' Each study table ends with an empty row, so it is never wholly empty in the markup.
            sbFormatted.AppendLine("<tr>")
            sbFormatted.AppendLine("<td></td>")
            sbFormatted.AppendLine("</tr>")
            sbFormatted.AppendLine("</table>")
            retStr = retStr.Replace("[ROUTINE]", sbFormatted.ToString())

            sbFormatted.Clear()
            sbFormatted.AppendLine("<table id='tblSpecial'style='width:100%;'>")
            For Each dr As DataRow In dtDetails.Select("MRI_TYPE='S'", "MRI_DESC")
                sbFormatted.AppendLine("<tr>")
                sbFormatted.AppendLine("<td style='white-space: pre-wrap;vertical-align: top;'>" & StrConv(dr("MRI_DESC"), VbStrConv.ProperCase) & " </td>")
                sbFormatted.AppendLine("</tr>")
            Next
            sbFormatted.AppendLine("<tr>")
            sbFormatted.AppendLine("<td></td>")
            sbFormatted.AppendLine("</tr>")
            sbFormatted.AppendLine("</table>")
            retStr = retStr.Replace("[SPECIAL]", sbFormatted.ToString())

            sbFormatted.Clear()
            sbFormatted.AppendLine("<table id='tblOthers' style='width:100%;'>")
            For Each dr As DataRow In dtDetails.Select("MRI_TYPE='O'", "MRI_DESC")
                sbFormatted.AppendLine("<tr>")
                sbFormatted.AppendLine("<td style='white-space: pre-wrap;vertical-align: top;'>" & StrConv(dr("MRI_DESC"), VbStrConv.ProperCase) & " </td>")
                sbFormatted.AppendLine("</tr>")
            Next
            sbFormatted.AppendLine("<tr>")
            sbFormatted.AppendLine("<td></td>")
            sbFormatted.AppendLine("</tr>")
            sbFormatted.AppendLine("</table>")
            retStr = retStr.Replace("[OTHERS]", sbFormatted.ToString())

            sbFormatted.Clear()
            PrintAreaDiv.InnerHtml = retStr

            If strPdf = "Y" Then
                Dim pdfGen As New PDFGenerator
                pdfGen.SourceHtmlString = retStr
                ' The download name is MRIRequest_ followed by the patient number and .pdf.
                Dim pdfFileName As String = "MRIRequest_" + Request("pt_no") + ".pdf"
                pdfGen.GenerateAndDownloadPdf(pdfFileName, False, False)
                Dim ErrorString As String = pdfGen.ErrorString
                If Trim(ErrorString).Length > 0 Then
                    objGenFun.AddToLogFile("LoadMRIRequestForm:" + ErrorString, Nothing, "", "")
                    Throw New Exception(ErrorString)
                End If
            End If

        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


End Class
