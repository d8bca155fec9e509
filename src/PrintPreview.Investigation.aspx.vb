Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Text.StringBuilder
Imports System.Drawing
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.WebControls.TextBox
Imports System.Web.UI.WebControls.DropDownList
Imports System.Web.UI.WebControls.Button
Imports System.Web.UI.WebControls.CheckBoxList
Imports System.Web.UI.WebControls.ImageButton
Imports System.Web.UI.WebControls.RadioButtonList
Imports System.Web.UI.WebControls.GridView
Imports System.Web.UI.WebControls.Panel
Imports System.Web.UI.WebControls.DataGrid
Imports System.Web.UI.WebControls.DataList
Imports System.Data.SqlClient
Imports System.Web.HttpRequest
Imports System.Reflection
Imports Cylaza.Sysatro.PdfGenerator
Imports System.Text.RegularExpressions
Imports System.Drawing.Imaging.Encoder
Imports System.Drawing.Imaging.ImageCodecInfo
Imports System.Drawing.Imaging.ImageFormat
Imports System.Web.HttpContext


Partial Class EMR_PrintPreview
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Builds the printable investigation slip. It reads the InvestigationSlip.html template and
    ''' replaces its bracketed tokens in order: visit or admission header, signature, investigation
    ''' table, then optional diagnosis and prescription sections. It then either emails the result
    ''' as a PDF and writes a status code, or places the HTML in PrintAreaDiv and optionally streams
    ''' a PDF. Any exception, including the one raised for a PDF error, ends in the Catch at the
    ''' bottom, which only logs it.
    ''' </summary>
    Private Sub LoadInvestigationDetails()
        Dim objInvBLL As InvestigationBLL = New InvestigationBLL
        Dim objResults As New DataTable
        Dim htmlcode As String = ""
        Dim lstrFilter As String = "", lstrGroup As String = ""
        Dim fstbDet As New System.Text.StringBuilder
        Dim objGenFun As New GenFunction
        Dim lintSlNo As Integer = 0
        Dim strPDF As String = "N"
        Try
            ' Only the exact value "IP" selects the inpatient title and path; any other Callfrom
            ' value, or none, is treated as an outpatient visit.
            If Request("Callfrom") = "IP" Then
                spTitle.InnerText = "Discharge Investigations"
            Else
                spTitle.InnerText = "OP Investigation"
            End If
            Dim path As String
            ' The template is read from the html folder under the application root, so the file
            ' must be deployed there next to the page.
            path = Server.MapPath("~") & "\html\"
            Dim file As New FileInfo(path & "InvestigationSlip.html")
            Dim readerfile As StreamReader = file.OpenText()
            ' HtmlDecode turns entity-encoded markup in the file back into literal characters
            ' before any token is replaced, so the tokens must match in their decoded form.
            htmlcode = Server.HtmlDecode(readerfile.ReadToEnd())
            readerfile.Close()

            objGenFun.HospitalInformation(htmlcode, "")

            PatientDetails(htmlcode)

            Dim opCons As New OpConsultDto()
            Dim OpBll As New OpConsultBLL
            Dim ipConsbll As New IPConsultBLL
            Dim dtAdmis As DataTable

            Dim objDoc As New DoctorDto()
            Dim docbll As New DoctorBLL
            Dim criteria As New Criteria

            ' The inpatient path takes its header date from the admission record and blanks the
            ' outpatient-only tokens; doctor name, qualification and speciality tokens are not
            ' filled on this path by this method.
            If Request("Callfrom") = "IP" Then
                dtAdmis = ipConsbll.Get_IPAdmissDetails(Request("IPNo"))
                If dtAdmis IsNot Nothing AndAlso dtAdmis.Rows.Count > 0 Then
                    ' IPD_DATE must hold a date value; a DBNull here would fail the conversion and
                    ' send control to the Catch.
                    Dim dtVisit As Date = dtAdmis.Rows(0).Item("IPD_DATE")
                    ' The admission date uses a 12-hour clock with seconds and the server
                    ' culture's date separator, e.g. 14:05 on 3 March 2024 prints as 03/03/2024
                    ' 02:05:00 PM on a culture that uses "/". With no admission row,
                    ' [capVisitDate] and [DoVisit] are left unreplaced here.
                    Dim strAdmitDate As String = dtVisit.ToString("dd/MM/yyyy hh:mm:ss tt")
                    htmlcode = htmlcode.Replace("[capVisitDate]", "Admit Date")
                    htmlcode = htmlcode.Replace("[DoVisit]", strAdmitDate)
                End If
                htmlcode = htmlcode.Replace("[Insurance]", "").Replace("[ConsultType]", "").Replace("[OPDNumber]", "").Replace("[REGISTRATION]", "").Replace("[DispHospHead]", "")
            Else
                ' The outpatient path first loads the consultation by OpnKey only to learn its
                ' doctor and visit serial; the consultation is loaded again below with more keys.
                opCons = OpBll.GetOpConsultation(Request("OpnKey"))
                criteria.Add("DoCode", "=", opCons.DoctorCode, "")
                ' Indexes the first doctor matching the consultation's DoctorCode, so a
                ' consultation whose doctor is not found raises an exception that ends in the
                ' Catch before anything is shown.
                objDoc = docbll.Retrieve(criteria)(0)

                htmlcode = htmlcode.Replace("[DoctorName]", Server.HtmlEncode(objDoc.DocName))
                htmlcode = htmlcode.Replace("[DocQualification]", Server.HtmlEncode(objDoc.DocQualification))
                htmlcode = htmlcode.Replace("[Speciality]", Server.HtmlEncode(objDoc.Speciality))
                htmlcode = htmlcode.Replace("[capVisitDate]", "Visit Date")
                ' InvariantCulture keeps "/" as the separator whatever the server culture is,
                ' unlike the admission date on the inpatient path.
                htmlcode = htmlcode.Replace("[DoVisit]", opCons.VisitDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))
                htmlcode = htmlcode.Replace("[REGISTRATION]", Server.HtmlEncode(objDoc.DocRegNo))

                'Start for hide hospital head in EMR print
                Dim objsettingBll As New SettingsBLL
                Dim objDoctorSettings As New DoctorSettingsDto()
                ' Doctor settings are looked up by the DoCode query value, not by the
                ' consultation's DoctorCode.
                objDoctorSettings = objsettingBll.GetDoctorSettings(Request("DoCode"))
                ' Hiding the hospital header takes two steps: the token is set to "0" for the
                ' template to use, and a client script hides the element with id tblHospHeader.
                If objDoctorSettings.HidePrescHospitalHead = "Y" Then
                    htmlcode = htmlcode.Replace("[DispHospHead]", "0")
                    RunScript("$('#tblHospHeader').hide();", True)
                Else
                    htmlcode = htmlcode.Replace("[DispHospHead]", "")
                End If

                If objDoctorSettings.DrConsultType <> "" Then
                    htmlcode = htmlcode.Replace("[ConsultType]", objDoctorSettings.DrConsultType)
                Else
                    htmlcode = htmlcode.Replace("[ConsultType]", "")
                End If
                If objDoctorSettings.DirectOPDNumber <> "" Then
                    htmlcode = htmlcode.Replace("[OPDNumber]", objDoctorSettings.DirectOPDNumber)
                Else
                    htmlcode = htmlcode.Replace("[OPDNumber]", "")
                End If
                'End
                If (htmlcode.IndexOf("PDFFORMAT") > 0) Then
                    strPDF = "Y"
                End If

                ' Replaces opCons with the consultation matched on visit serial, patient, doctor
                ' and "N". From here on OpnKey, OtherInvgst, OtherDiagnosis,
                ' OtherPrescriptionAdvices and VisitDate come from this second load.
                opCons = OpBll.GetOpConsultation(opCons.VisitSlNo, Request("PT_NO"), Request("DoCode"), "N")
                ' The insurance name is printed only when the consultation has an insurance serial
                ' and the lookup returns a non-empty name; otherwise the token is blanked.
                If opCons.InsuranceSlNo.Length > 0 Then
                    Dim objInsuBLL As New InsuranceBLL
                    Dim objInsuDTO As New InsuranceDto
                    objInsuDTO = objInsuBLL.GetInsurancesByInsSlNo(opCons.InsuranceSlNo)
                    If (objInsuDTO.InsuranceName.Length > 0) Then
                        htmlcode = htmlcode.Replace("[Insurance]", Server.HtmlEncode(objInsuDTO.InsuranceName.Trim()))
                    Else
                        htmlcode = htmlcode.Replace("[Insurance]", "")
                    End If
                Else
                    htmlcode = htmlcode.Replace("[Insurance]", "")
                End If
            End If
            Dim strStrinwriter As New StringWriter()
            Dim hw As New HtmlTextWriter(strStrinwriter)

            Dim strGroup As String
            objResults.Clear()

            Dim objDoctorBLL = New DoctorBLL

            Dim imgbytes As Byte()
            Dim dtSig As New DataTable
            Dim sbHmltDiv As New System.Text.StringBuilder
            ' The signature is fetched by the DoCode query value on both paths.
            dtSig = objDoctorBLL.GetDoctorSignature(Request("DoCode"))
            If dtSig.Rows.Count > 0 Then
                ' The image is embedded only when the SIG column is non-null, non-empty and passes
                ' IsValidImage; in every other case [Signature] becomes an empty string.
                If Not IsDBNull(dtSig.Rows(0).Item("SIG")) AndAlso CType(dtSig.Rows(0).Item("SIG"), Byte()).Length > 0 Then
                    imgbytes = dtSig.Rows(0).Item("SIG")
                    If IsValidImage(imgbytes) Then
                        Dim mss As New MemoryStream(imgbytes)
                        Dim image1 As New System.Web.UI.HtmlControls.HtmlImage
                        ' The bytes are inlined as a base64 data URI labelled PNG, so the page and
                        ' the PDF need no separate image request. Every 3 bytes become 4
                        ' characters, so a 3,000-byte image adds 4,000 characters to the HTML.
                        sbHmltDiv.AppendLine("<img src='" & "data:image/png;base64," & Convert.ToBase64String(mss.ToArray(), 0, mss.ToArray().Length) & "'/>")
                    End If
                End If
            End If
            htmlcode = htmlcode.Replace("[Signature]", sbHmltDiv.ToString())

            ' Inpatient slips list the discharge investigations of the admission; outpatient slips
            ' use the OpnKey of the reloaded consultation.
            If Request("Callfrom") = "IP" Then
                objResults = objInvBLL.LoadDischargeInvgst(Request("IPNo"), Request("DoCode"))
            Else
                objResults = objInvBLL.LoadInvestigations(opCons.OpnKey, 0, Request("DoCode"), "")
            End If
            ' Type is placed as-is inside a DataTable.Select "in" expression, e.g. Type=1,2 gives
            ' "Type in (1,2)". "All" gives an empty filter, which selects every row.
            If Request("Type") = "All" Then
                lstrFilter = ""
            Else
                lstrFilter = "Type in (" + Request("Type") + ")"
            End If

            ' The column header row is written only when the filter matches at least one row.
            If objResults.Select(lstrFilter, "Group Asc").Length > 0 Then
                fstbDet.AppendLine("<table class='' style='width:100%;color:black;'>")
                fstbDet.AppendLine("<tr>")
                fstbDet.AppendLine("<th class='TableHead' align='left' style='width:2%;' >Sl#</th>")
                fstbDet.AppendLine("<th class='TableHead' align='left' style='width:43%;' >Description</th>")
                fstbDet.AppendLine("<th class='TableHead' align='left' style='width:10%;'  >CPT Code</th>")
                fstbDet.AppendLine("<th class='TableHead' align='left' style='width:10%;'  >Quantity</th>")
                fstbDet.AppendLine("<th class='TableHead' align='left' style='width:35%;'  >Remarks</th>")
                fstbDet.AppendLine("</tr>")
            End If

            ' Rows are sorted by Group so that equal groups are next to each other, which the
            ' change check below depends on.
            For Each drDet As DataRow In objResults.Select(lstrFilter, "Group Asc")
                strGroup = drDet("Group")
                ' A bold group heading row is written each time Group differs from the previous
                ' row's. Example: groups Lab, Lab, Radiology give headings Lab and Radiology.
                ' lstrGroup starts empty, so the first non-empty group gets a heading.
                If strGroup <> lstrGroup Then
                    lstrGroup = strGroup
                    fstbDet.AppendLine("<tr>")
                    fstbDet.AppendLine("<td class='TableData' style='color:#0063C7;font-weight:bold;' colspan='4' >" + Server.HtmlEncode(strGroup) + "</td>")
                    fstbDet.AppendLine("</tr>")
                End If

                ' Serial numbers run on across groups rather than restarting for each group.
                lintSlNo = lintSlNo + 1
                fstbDet.AppendLine("<tr>")
                fstbDet.AppendLine("<td class='TableData' style='vertical-align: top;'>" & lintSlNo & "</td>")

                ' A non-empty FutureDate is appended in red after the description as a requested
                ' date.
                If Not IsDBNull(drDet("FutureDate")) AndAlso drDet("FutureDate") <> "" Then
                    ' ProperCase capitalises the first letter of each word and lower-cases the
                    ' rest, so an upper-case description such as "CBC TEST" prints as "Cbc Test".
                    fstbDet.AppendLine("<td class='TableData' style='white-space: pre-wrap;vertical-align: top;'>" & Server.HtmlEncode(StrConv(drDet("Description"), VbStrConv.ProperCase)) & "<span style='color:red;'>" & "(Requested for " & Server.HtmlEncode(drDet("FutureDate").ToString()) & ")</span>" & " </td>")
                Else
                    fstbDet.AppendLine("<td class='TableData' style='white-space: pre-wrap;vertical-align: top;'>" & Server.HtmlEncode(StrConv(drDet("Description"), VbStrConv.ProperCase)) & " </td>")
                End If

                fstbDet.AppendLine("<td class='TableData' style='white-space: pre-wrap;vertical-align: top;'>" + Server.HtmlEncode(drDet("CPT").ToString()) & " </td>")
                fstbDet.AppendLine("<td class='TableData' style='text-align:right;vertical-align: top;' >" & Server.HtmlEncode(IIf(IsDBNull(drDet("Qty")), "", drDet("Qty")).ToString()) & "</td>")
                fstbDet.AppendLine("<td  class='TableData'><span Style='white-space: pre-wrap; word-break: break-word;vertical-align: top;' >" & Server.HtmlEncode(IIf(IsDBNull(drDet("Remarks")), "", drDet("Remarks")).ToString()) & "</span></td>")
                fstbDet.AppendLine("</tr>")
            Next
            fstbDet.AppendLine("</table>")

            ' Free-text other investigations go in a separate table after the list. On the
            ' inpatient path opCons is the new empty DTO created above, so this text comes only
            ' from the outpatient consultation.
            If opCons.OtherInvgst.Trim() <> "" Then
                fstbDet.AppendLine("<table class='TableData' style='width:100%;'>")
                fstbDet.AppendLine("<tr>")
                ' The text is encoded first and the breaks are inserted afterwards, so the <br />
                ' tags stay markup. CRLF is replaced before lone CR or LF so that one Windows line
                ' break gives one <br />, not two.
                fstbDet.AppendLine("<td class='TableData' style='white-space: pre-wrap;vertical-align: top;'>" + Server.HtmlEncode(opCons.OtherInvgst).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") + " </td>")
                fstbDet.AppendLine("</tr>")
                fstbDet.AppendLine("</table>")
            End If

            htmlcode = htmlcode.Replace("[Details]", fstbDet.ToString())


            ' The same builder is reused for each section; clearing it keeps the investigation
            ' markup out of the diagnosis section.
            fstbDet.Clear()
            ' IncludeDiag is converted from the request string to Boolean by Visual Basic, so it
            ' is expected to carry a Boolean text such as "True" or "False".
            If Request("IncludeDiag") Then
                Dim objDiagBll As New DiagnosisBLL
                Dim isSingleDxHead As Boolean = False
                Dim isSecondaryShown As Boolean = False

                ' The string is compared numerically; an OpnKey of 0 skips the lookup and leaves
                ' the diagnosis section empty.
                If Request("OpnKey") <> 0 Then
                    objResults = objDiagBll.LoadDiagnosis(Request("PT_NO"), Request("OpnKey"), "", "")
                    If objResults.Rows.Count > 0 Then
                        ' isSingleDxHead records that the table and its Diagnosis heading were
                        ' opened, so the other-diagnosis block does not open a second table.
                        isSingleDxHead = True
                        fstbDet.AppendLine(" <table class='TableData' style='width:100%;' cellspacing='0' cellpadding='5'>")
                        fstbDet.AppendLine("<tr ><td  class='EMRPrescDiagnosis' colspan='2' style='color: #000; background-color: #DDDDDD; height: 25px; margin-bottom: 5px;font-weight: bold;'>Diagnosis</td></tr>")
                    End If
                    ' Sorting by ICD_LEVEL puts level 1 rows before level 2 rows.
                    For Each drDetail As DataRow In objResults.Select("", "ICD_LEVEL")
                        fstbDet.AppendLine("    <tr>")
                        ' Each level 1 row is labelled Principal, only the first level 2 row is
                        ' labelled Secondary, and later level 2 rows or any other level get a
                        ' blank label cell. Example: levels 1, 2, 2 give Principal, Secondary,
                        ' blank.
                        If drDetail("ICD_LEVEL") = 2 And isSecondaryShown = False Then
                            isSecondaryShown = True
                            fstbDet.AppendLine("   <td style='width:130px;' >Secondary Diagnosis </td>")
                        ElseIf drDetail("ICD_LEVEL") = 1 Then
                            fstbDet.AppendLine("   <td style='width:130px;'>Principal Diagnosis </td>")
                        Else
                            fstbDet.AppendLine("   <td>&nbsp;</td>")
                        End If
                        ' Rows with ICD_TYPE 1 get an extra leading character in the code cell;
                        ' other types get a space.
                        If drDetail("ICD_TYPE") = 1 Then
                            fstbDet.AppendLine("<td style='white-space: normal;word-break: break-word;'>?")
                        Else
                            fstbDet.AppendLine("<td style='white-space: normal;word-break: break-word;'> ")
                        End If
                        fstbDet.AppendLine("<b>" & Server.HtmlEncode(drDetail("ICD_CODE").ToString()) & "</b> - " & Server.HtmlEncode(drDetail("ICD_DESC").ToString()) & "</td></tr>")
                    Next

                    ' In Visual Basic a string compared with Nothing is treated as empty, so both
                    ' a null and an empty OtherDiagnosis skip this block.
                    If opCons.OtherDiagnosis <> Nothing Then
                        If isSingleDxHead = False Then
                            fstbDet.AppendLine(" <table class='TableData' style='width:100%;' cellspacing='0' cellpadding='5'>")
                        End If
                        fstbDet.AppendLine("<tr>")
                        fstbDet.AppendLine("   <td style='width:130px;' >Other Diagnosis </td>")
                        ' Only LF is turned into a break here, so a CR from a CRLF pair stays in
                        ' the encoded text.
                        fstbDet.AppendLine("<td style='white-space: pre-wrap;word-break: break-word;line-height:17px;'>" + Server.HtmlEncode(opCons.OtherDiagnosis).Replace(vbLf, "<br/>") + "</td>")
                        fstbDet.AppendLine("</tr>")
                    End If
                    ' The table is closed if either the coded rows or the free text opened it,
                    ' matching the two places that can write the opening tag.
                    If objResults.Rows.Count > 0 Or opCons.OtherDiagnosis <> Nothing Then
                        fstbDet.AppendLine("</table>")
                    End If
                End If
                ' When OpnKey was 0 the builder is still empty here, so the token is removed.
                htmlcode = htmlcode.Replace("[Diagnosis]", fstbDet.ToString())
            Else
                htmlcode = htmlcode.Replace("[Diagnosis]", "")
            End If


            fstbDet.Clear()
            Dim blnUpper As Boolean = False
            ' An Uppercase=Y HTML comment in the template makes medicine names print in capitals
            ' in the branches that check blnUpper; the generic-only branch ignores it.
            If htmlcode.Contains("<!--[Uppercase=Y]-->") Then
                blnUpper = True
            End If
            'OP Presciption
            If Request("IncludePresc") Then
                Dim totQty As String = ""
                Dim strPeriod As String = ""
                Dim strField As String = "N"
                Dim strDiscMedicine As String = ""
                Dim objPresBll As New PrescriptionBLL
                Dim objHospSetting As New HospitalSettingsDto()
                Dim objSettingBLL As New SettingsBLL
                ' Hospital settings decide whether medicines show by generic name, generic with
                ' brand, or brand with generic.
                objHospSetting = objSettingBLL.GetHospitalSettings()
                ' Val reads the leading number of OpnKey, so a non-numeric value gives 0.
                ' Multi-dosage rows are loaded by the reloaded consultation's OpnKey instead.
                objResults = objPresBll.LoadPrescription(Val(Request("OpnKey")), strField, "", "", "")
                Dim objMultiFreqDt As DataTable = objPresBll.LoadMultiDosage(opCons.OpnKey, "", strField, "")
                lintSlNo = 0
                Dim dosageRes As Double = 0
                If objResults.Rows.Count > 0 Then
                    ' The eRx reference comes from the first prescription row only; with no rows
                    ' the token is cleared further down.
                    htmlcode = htmlcode.Replace("[ErxRefNo]", Server.HtmlEncode(objResults.Rows(0).Item("ERXREFNO").ToString()))
                    fstbDet.AppendLine("<table class='TableData tblOppresc' style='width:100%;' cellspacing='0' cellpadding='1'>")
                    fstbDet.AppendLine("<tr>")
                    fstbDet.AppendLine("<th class='TableHead EMRPrescSlno' align='left' style='width:5%;' >Sl#</th>")

                    If objHospSetting.chkGenericnameonly = True Then
                        fstbDet.AppendLine("<th class='TableHead EMRPrescMed' align='left'  style='width:25%;' >Generic Name</th>")
                    Else
                        fstbDet.AppendLine("<th class='TableHead EMRPrescMed' align='left'  style='width:25%;' >Medicine</th>")

                    End If
                    ' With HideUOMPrint=Y the Strength, Dosage and UOM headers are left out. The
                    ' same test is repeated for each row below so that the body cells stay aligned
                    ' with the headers.
                    If Request("HideUOMPrint") = "Y" Then

                    Else
                        fstbDet.AppendLine("<th class='TableHead EMRPrescStrength' align='left' nowrap style='width:8%;' >Strength</th>")
                        fstbDet.AppendLine("<th class='TableHead EMRPrescDosage' align='left'  style='width:8%;' >Dosage</th>")
                        fstbDet.AppendLine("<th class='TableHead EMRPrescUOM' align='left' style='width:8%;' >UOM</th>")
                    End If
                    fstbDet.AppendLine("<th class='TableHead EMRPrescFreq' align='left' style='width:10%;' >Frequency</th>")
                    fstbDet.AppendLine("<th class='TableHead EMRPrescRoute' align='left' style='width:10%;'  >Route</th>")
                    fstbDet.AppendLine("<th class='TableHead EMRPrescPeriod' align='left' style='width:8%;'  >Period</th>")
                    fstbDet.AppendLine("<th class='TableHead EMRPrescRemarks' align='left' style='width:10%;'  >Remarks</th>")
                    fstbDet.AppendLine("<th class='TableHead EMRPrescQty' align='right' style='width:8%;'  >Total Qty</th>")
                    fstbDet.AppendLine("</tr>")
                    For Each dr As DataRow In objResults.Rows
                        lintSlNo = lintSlNo + 1
                        ' Val keeps only the leading number, e.g. "2.5 tab" gives 2.5 and "tab"
                        ' gives 0; a zero dosage is printed as an empty cell.
                        If Not IsDBNull(dr("Dosage")) Then
                            dosageRes = Val(dr("Dosage"))
                        Else
                            dosageRes = 0
                        End If

                        If dr("DISCMEDICINE") = "Y" Then
                            strDiscMedicine = "<label class='ClsPrescdisMedicine'>(Discharge medicine)</label>"
                        Else
                            strDiscMedicine = ""
                        End If
                        fstbDet.AppendLine("<tr>")
                        ' External medicines get a red E after the serial number.
                        fstbDet.AppendLine("<td class='TableData EMRPrescSlno'>" & lintSlNo & IIf(dr("ExternalMedicine") = "Y", "<span style='color:red;text-align:right;font-weight:bold;'> E </span>", "") & "</td>")

                        ' BrandOnlyinPrint=Y shows only the brand. Otherwise chkGenericnameonly
                        ' shows only the generic name, CheckMedGen shows generic then brand in
                        ' brackets, and the default shows brand then generic. Example with brand B
                        ' and generic G: "G (B)" under CheckMedGen, "B (G)" by default.
                        If Request("BrandOnlyinPrint") = "Y" Then

                            If blnUpper Then
                                fstbDet.AppendLine("<td class='TableData EMRPrescMed' style='white-space:normal;align:left;'><label class='EMRPrescBrand'>" & Server.HtmlEncode(StrConv(dr("MedicineName"), vbUpperCase)) & "</label>" & strDiscMedicine & "</td>")
                            Else
                                fstbDet.AppendLine("<td class='TableData EMRPrescMed' style='white-space:normal;align:left;'><label class='EMRPrescBrand'>" & Server.HtmlEncode(StrConv(dr("MedicineName"), VbStrConv.ProperCase)) & "</label>" & strDiscMedicine & "</td>")
                            End If

                        Else
                            If objHospSetting.chkGenericnameonly = True Then
                                fstbDet.AppendLine("<td class='TableData EMRPrescMed' style='white-space:normal;align:left;'><label class='EMRPrescGeneric'>" + Server.HtmlEncode(StrConv(dr("GenericName"), VbStrConv.ProperCase)) + "</label>" & strDiscMedicine & "</td>")
                            Else
                                If objHospSetting.CheckMedGen = True Then
                                    If blnUpper Then
                                        fstbDet.AppendLine("<td class='TableData EMRPrescMed' style='white-space:normal;'><label class='EMRPrescGeneric'>" & Server.HtmlEncode(StrConv(dr("GenericName"), VbStrConv.Uppercase)) & "</label><label class='EMRPrescBrand'> (" & Server.HtmlEncode(StrConv(dr("MedicineName"), VbStrConv.Uppercase)) & ")</label>" & strDiscMedicine & "</td>")
                                    Else
                                        fstbDet.AppendLine("<td class='TableData EMRPrescMed' style='white-space:normal;'><label class='EMRPrescGeneric'>" & Server.HtmlEncode(StrConv(dr("GenericName"), VbStrConv.ProperCase)) & "</label><label class='EMRPrescBrand'> (" & Server.HtmlEncode(StrConv(dr("MedicineName"), VbStrConv.ProperCase)) & ")</label>" & strDiscMedicine & "</td>")
                                    End If
                                Else
                                    If blnUpper Then
                                        fstbDet.AppendLine("<td class='TableData EMRPrescMed' style='white-space:normal;'><label class='EMRPrescBrand'>" & Server.HtmlEncode(StrConv(dr("MedicineName"), VbStrConv.Uppercase)) & "</label><label class='EMRPrescGeneric'> (" & Server.HtmlEncode(StrConv(dr("GenericName"), VbStrConv.Uppercase)) & ")</label>" & strDiscMedicine & "</td>")
                                    Else
                                        fstbDet.AppendLine("<td class='TableData EMRPrescMed' style='white-space:normal;'><label class='EMRPrescBrand'>" & Server.HtmlEncode(StrConv(dr("MedicineName"), VbStrConv.ProperCase)) & "</label><label class='EMRPrescGeneric'> (" & Server.HtmlEncode(StrConv(dr("GenericName"), VbStrConv.ProperCase)) & ")</label>" & strDiscMedicine & "</td>")
                                    End If
                                End If
                            End If
                        End If

                        If Request("HideUOMPrint") = "Y" Then

                        Else
                            fstbDet.AppendLine("<td class='TableData EMRPrescStrength'>" & Server.HtmlEncode(IIf(IsDBNull(dr("Strength")), "", dr("Strength")).ToString()) & "</td>")
                        End If


                        ' A MultipleFreq of "true" means the dosage and frequency cells are built
                        ' from the multi-dosage table rather than from this row's single values.
                        If Not IsDBNull(dr("MultipleFreq")) AndAlso dr("MultipleFreq") = "true" Then
                            Dim drMultiDos() As DataRow
                            If Not IsDBNull(dr("ExternalMedicine")) AndAlso dr("ExternalMedicine") = "Y" Then
                                ' External medicines are matched on ExtMedCode, others on ItemCode
                                ' together with VSNORDER equal to the row's itemslno. The values
                                ' are quoted inside the Select expression.
                                drMultiDos = objMultiFreqDt.Select("ExtMedCode='" & dr("ExternalMedicineCode") & "'", "")
                            Else
                                drMultiDos = objMultiFreqDt.Select("ItemCode='" & dr("ItemCode") & "'  AND VSNORDER='" & dr("itemslno") & "'", "")
                            End If
                            Dim fstrfequency As String = ""
                            Dim fstrtotDosage As String = ""
                            Dim dosageflag As Boolean = True
                            Dim cont As Boolean = False
                            If Not drMultiDos Is Nothing Then
                                Dim cnt As Integer = 0
                                For Each drMult As DataRow In drMultiDos
                                    Dim fstrDurUOMDesc As String = ""
                                    ' Column 8 holds the duration unit, abbreviated to D, M, H or
                                    ' W; any other value leaves the abbreviation empty.
                                    If drMult(8) = "Days" Then
                                        fstrDurUOMDesc = "D"
                                    ElseIf drMult(8) = "Months" Then
                                        fstrDurUOMDesc = "M"
                                    ElseIf drMult(8) = "Hours" Then
                                        fstrDurUOMDesc = "H"
                                    ElseIf drMult(8) = "Weeks" Then
                                        fstrDurUOMDesc = "W"
                                    End If
                                    If cnt = 0 Then
                                        ' Each dose row gives one line of columns 7 and 4 plus the
                                        ' unit letter, with column 12 in brackets when it is not
                                        ' null. Each line ends in <br /> so the doses stack in one
                                        ' cell.
                                        fstrfequency = Server.HtmlEncode(drMult(7).ToString()) & " " & Server.HtmlEncode(drMult(4).ToString()) & "  " & fstrDurUOMDesc
                                        If Not IsDBNull(drMult(12)) Then
                                            fstrfequency = fstrfequency & " (" & Server.HtmlEncode(drMult(12).ToString()) & ")" & "<br />"
                                        Else
                                            fstrfequency = fstrfequency + "<br />"
                                        End If
                                    Else
                                        fstrfequency = fstrfequency & Server.HtmlEncode(drMult(7).ToString()) & "  " & Server.HtmlEncode(drMult(4).ToString()) & "  " & fstrDurUOMDesc
                                        If Not IsDBNull(drMult(12)) Then
                                            fstrfequency = fstrfequency & " (" & Server.HtmlEncode(drMult(12).ToString()) & ")" & "<br />"
                                        Else
                                            fstrfequency = fstrfequency + "<br />"
                                        End If
                                    End If
                                    cnt = cnt + 1
                                    ' Once any dose row has a positive column 3, cont stays True
                                    ' and dosageflag stays True for the rest of the rows. Example:
                                    ' 0, 2, 0 ends True, 0, 0 ends False, and with no rows
                                    ' dosageflag keeps its initial True.
                                    If Val(drMult(3)) > 0 Then
                                        cont = True
                                        dosageflag = True
                                    Else
                                        If cont = True Then
                                            dosageflag = True
                                        Else
                                            dosageflag = False
                                        End If
                                    End If
                                    ' Every dose row's column 3, zeros included, is listed one per
                                    ' line for the dosage cell.
                                    fstrtotDosage = fstrtotDosage & Server.HtmlEncode(drMult(3).ToString()) & "<br />"
                                Next
                            End If
                            ' With HideUOMPrint=Y no dosage or UOM cell is written. Otherwise the
                            ' stacked per-row doses are shown when any dose is positive, and the
                            ' medicine's single dosage is shown when none is.
                            If Request("HideUOMPrint") = "Y" Then
                            ElseIf dosageflag = True Then
                                fstbDet.AppendLine("<td class='TableData EMRPrescDosage'>" + fstrtotDosage + "</td>")
                                If Not IsDBNull(dr("UOM")) Then
                                    fstbDet.AppendLine("<td class='TableData EMRPrescUOM'>" & Server.HtmlEncode(StrConv(dr("UOM"), VbStrConv.ProperCase)) & "</td>")
                                Else
                                    fstbDet.AppendLine("<td class='TableData EMRPrescUOM'></td>")
                                End If
                            Else
                                If dosageRes <> 0 Then
                                    fstbDet.AppendLine("<td class='TableData EMRPrescDosage'>" & dosageRes & "</td>")
                                Else
                                    fstbDet.AppendLine("<td class='TableData EMRPrescDosage'></td>")
                                End If
                                fstbDet.AppendLine("<td class='TableData'>" & Server.HtmlEncode(StrConv(IIf(IsDBNull(dr("UOM")), "", dr("UOM")), VbStrConv.ProperCase)) & "</td>")
                            End If
                            ' The frequency text was encoded piece by piece above, so it is
                            ' appended as-is to keep the <br /> tags working.
                            fstbDet.AppendLine("<td class='TableData EMRPrescFreq'>" + fstrfequency + "</td>")

                        Else
                            If Request("HideUOMPrint") = "Y" Then

                            Else
                                If dosageRes <> 0 Then
                                    fstbDet.AppendLine("<td class='TableData EMRPrescDosage'>" & dosageRes & "</td>")
                                Else
                                    fstbDet.AppendLine("<td class='TableData EMRPrescDosage'></td>")
                                End If

                                If Not IsDBNull(dr("UOM")) Then
                                    fstbDet.AppendLine("<td class='TableData EMRPrescUOM'>" & Server.HtmlEncode(StrConv(dr("UOM"), VbStrConv.ProperCase)) & "</td>")
                                Else
                                    fstbDet.AppendLine("<td class='TableData EMRPrescUOM'></td>")
                                End If
                            End If
                            fstbDet.AppendLine("<td class='TableData EMRPrescFreq'>" & Server.HtmlEncode(IIf(IsDBNull(dr("Frequency")), "", dr("Frequency")).ToString()) & "</td>")
                        End If

                        fstbDet.AppendLine("<td class='TableData EMRPrescRoute'>" & Server.HtmlEncode(IIf(IsDBNull(dr("Route")), "", dr("Route")).ToString()) & "</td>")

                        ' Period is shown only when its leading number is above zero;
                        ' PeriodTypeDesc is printed either way, so a period of 0 with "Days" shows
                        ' just " Days".
                        If Not IsDBNull(dr("Period")) Then
                            If Val(dr("Period")) > 0 Then
                                strPeriod = dr("Period")
                            Else
                                strPeriod = ""
                            End If
                        Else
                            strPeriod = ""
                        End If
                        fstbDet.AppendLine("<td class='TableData EMRPrescPeriod'" + ">" + Server.HtmlEncode(strPeriod) + " " & Server.HtmlEncode(IIf(IsDBNull(dr("PeriodTypeDesc")), "", dr("PeriodTypeDesc")).ToString()) & "</td>")

                        If Not IsDBNull(dr("Remarks")) Then
                            fstbDet.AppendLine("<td class='TableData EMRPrescRemarks' style='white-space:normal;word-break: break-word;'>" + Server.HtmlEncode(StrConv(dr("Remarks"), VbStrConv.ProperCase)) + "</td>")
                        Else
                            fstbDet.AppendLine("<td class='TableData EMRPrescRemarks' style='white-space:normal;word-break: break-word;'></td>")
                        End If

                        ' Total quantity follows the same rule: a missing or non-positive value
                        ' prints an empty cell.
                        If Not IsDBNull(dr("Total_Qty")) Then
                            If Val(dr("Total_Qty")) > 0 Then
                                totQty = dr("Total_Qty")
                            Else
                                totQty = ""
                            End If
                        Else
                            totQty = ""
                        End If
                        fstbDet.AppendLine("<td class='TableData EMRPrescQty' style='text-align:right;' >" + Server.HtmlEncode(totQty) + "</td>")
                        fstbDet.AppendLine("</tr>")
                    Next
                    fstbDet.AppendLine("</table>")
                End If
                htmlcode = htmlcode.Replace("[PrescDetails]", fstbDet.ToString())
                ' When there are no prescription rows the builder is still empty, so the advice is
                ' printed under its own Prescription heading. [PrescDetails] has already been
                ' replaced with the empty result.
                If opCons.OtherPrescriptionAdvices <> "" And fstbDet.ToString() = "" Then

                    '''''''''''''''''''''''added prescription if no presciption is there
                    fstbDet.AppendLine("<table class='TableData' style='width:100%;' cellspacing='0' cellpadding='5'>")
                    fstbDet.AppendLine("              <tr>")
                    fstbDet.AppendLine("     <td height='2' style='color:#000;background-color:#DDDDDD;height:25px;margin-bottom:5px;'>")
                    fstbDet.AppendLine("         <strong>")
                    fstbDet.AppendLine("             Prescription")
                    fstbDet.AppendLine("         </strong>")
                    fstbDet.AppendLine("     </td>")
                    fstbDet.AppendLine(" </tr>")
                    fstbDet.AppendLine(" </table>")
                    fstbDet.AppendLine(" <table class='TableData' style='width:100%;'>")
                    fstbDet.AppendLine("    <tr>")
                    ' CRLF is replaced before lone CR or LF so that each line break becomes a
                    ' single <br />.
                    fstbDet.AppendLine("   <td style='text-align:justify; white-space:normal;'>" + Server.HtmlEncode(opCons.OtherPrescriptionAdvices).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") + "</td>")
                    fstbDet.AppendLine("   </tr>")
                    fstbDet.AppendLine("</table>")

                    htmlcode = htmlcode.Replace("[OtherAdvices]", fstbDet.ToString())
                ElseIf opCons.OtherPrescriptionAdvices <> "" Then
                    ' The builder is cleared first so that the prescription table already placed
                    ' in [PrescDetails] is not repeated in [OtherAdvices]. Only LF is converted in
                    ' this branch.
                    fstbDet.Clear()
                    fstbDet.AppendLine(" <table class='TableData' style='width:100%;'>")
                    fstbDet.AppendLine("    <tr>")
                    fstbDet.AppendLine("   <td style='text-align:justify; white-space:normal;'>" + Server.HtmlEncode(opCons.OtherPrescriptionAdvices).Replace(vbLf, "<br/>") + "</td>")
                    fstbDet.AppendLine("   </tr>")
                    fstbDet.AppendLine("</table>")
                    htmlcode = htmlcode.Replace("[OtherAdvices]", fstbDet.ToString())
                Else
                    htmlcode = htmlcode.Replace("[OtherAdvices]", "")
                End If
            Else
                htmlcode = htmlcode.Replace("[OtherAdvices]", "")
                htmlcode = htmlcode.Replace("[PrescDetails]", "")
            End If
            ' Removes [ErxRefNo] when there were no prescription rows or prescriptions were not
            ' included; after an earlier replacement the token is no longer present.
            htmlcode = htmlcode.Replace("[ErxRefNo]", "")
            ' Unless From is "WE", the [DocNo] token becomes a display:none style.
            If Request("From") <> "WE" Then
                htmlcode = htmlcode.Replace("[DocNo]", "display:none;")
            End If

            ' Email mode sends the finished HTML as a PDF instead of showing the page, and answers
            ' with a status code via Response.Write.
            If Request("Email") = "Y" Then
                If Request("PatMailID") <> "" Then
                    If Not Regex.IsMatch(Request("PatMailID"), "^([0-9a-zA-Z]([-\.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$") Then
                        Response.Write("INVGSTINVAILDEMAILIDPAT")
                        Exit Sub
                    End If
                End If

                If Request("LabMailID") <> "" Then
                    If Not Regex.IsMatch(Request("LabMailID"), "^([0-9a-zA-Z]([-\.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$") Then
                        Response.Write("INVGSTINVAILDEMAILIDLAB")
                        Exit Sub
                    End If
                End If

                htmlcode = htmlcode.Replace("[PoweredBy]", "Powered By Brarenor")

                Dim strMailReturn As String
                ' The visit date used in the subject comes from opCons, which on the inpatient
                ' path is the new empty DTO.
                Dim strDoVisit As String = objGenFun.GetDateString(opCons.VisitDate, "dd/MM/yyyy")
                Dim pdfGen As New PDFGenerator
                pdfGen.SourceHtmlString = htmlcode
                Dim pdfname = "Investigation_" & Request("pt_no") & ".pdf"
                ' The PDF is built once for all recipients; a generation error is logged but does
                ' not stop the mails from being sent.
                Dim pdfBytes As Byte() = pdfGen.GeneratePdfDocumentAsByte(False)
                Dim strERROR = pdfGen.ErrorString
                If Trim(strERROR).Length > 0 Then
                    objGenFun.AddToLogFile("Investigation PDF : " + strERROR, Nothing, "", "")
                End If

                ' Each recipient gets its own stream over the same bytes, so each attachment is
                ' read from position 0.
                Dim pdfStream = New MemoryStream(pdfBytes)

                strMailReturn = ""
                If Request("PatMailID") <> "" Then
                    If objGenFun.SendAttachedMail(Request("PatMailID"), "Investigation_Patient ID  : " + Request("pt_no") + "_" + strDoVisit, htmlcode, "", "", True, pdfStream, pdfname) Then
                        strMailReturn = "INVGSTEMAILSENT"
                    Else
                        strMailReturn = "INVGSTEMAILERROR"
                    End If
                End If
                If Request("LabMailID") <> "" Then
                    Dim labPdfStream = New MemoryStream(pdfBytes)

                    ' The lab result only reports success if the patient mail did not fail.
                    ' Example: patient sent and lab failed gives ERROR, and patient failed with
                    ' lab sent still gives ERROR. With neither address set, an empty string is
                    ' written.
                    If objGenFun.SendAttachedMail(Request("LabMailID"), "Investigation_Patient ID  : " + Request("pt_no") + "_" + strDoVisit, htmlcode, "", "", True, labPdfStream, pdfname) AndAlso strMailReturn <> "INVGSTEMAILERROR" Then
                        strMailReturn = "INVGSTEMAILSENT"
                    Else
                        strMailReturn = "INVGSTEMAILERROR"
                    End If
                End If

                Response.Write(strMailReturn)
                ' Returning here means PrintAreaDiv is never filled in email mode.
                Exit Sub
            Else
                htmlcode = htmlcode.Replace("[PoweredBy]", "")
            End If
            ' In normal mode the finished HTML is shown in the page's print area.
            PrintAreaDiv.InnerHtml = htmlcode
            If strPDF = "Y" Then
                Dim pdfGen As New PDFGenerator
                pdfGen.SourceHtmlString = htmlcode
                Dim pdfname = "Investigation_" & Request("pt_no") & ".pdf"
                ' Only templates with the PDFFORMAT marker, on the outpatient path, are also sent
                ' to the browser as a download.
                pdfGen.GenerateAndDownloadPdf(pdfname, False, False)

                Dim strERROR = pdfGen.ErrorString
                If Trim(strERROR).Length > 0 Then
                    objGenFun.AddToLogFile("Investigation:" + strERROR, Nothing, "", "")
                    ' The thrown exception is caught by the Catch below, so the PDF error is
                    ' logged there a second time and no error reaches the caller.
                    Throw New Exception(strERROR)
                End If
            End If
        Catch ex As Exception
            ' Logs the method name, the message and the raw request URL, then swallows the
            ' exception; the page shows whatever was assigned before the failure, which is nothing
            ' if it happened before PrintAreaDiv was set.
            objGenFun.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod.Name & " , " + "Exception: " & ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
End Class
