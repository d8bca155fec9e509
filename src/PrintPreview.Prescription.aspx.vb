Imports Cylaza.Mediware.CAS.Domain

Imports Cylaza.Mediware.CAS.Core

Partial Public Class EMR_PrintPreview
    Inherits System.Web.UI.Page

#Region "Prescription Macros"

#Region "LoadPrescriptionDetails"

    ''' <summary>
    ''' Fills the PrescriptionSlip.html template from the OpnKey consultation and ends in one of
    ''' three outputs. In email mode it writes a status token to the response and returns. In PDF
    ''' mode it sends a PDF download. Otherwise it fills PrintAreaDiv and queues a browser print.
    ''' PrescRegLang is passed through to the prescription and multi-dosage queries.
    ''' </summary>
    Private Sub LoadPrescriptionDetails(Optional ByVal PrescRegLang As String = "N")

        Dim prescription As New PrescriptionBLL
        Dim dtScreen As New Data.DataTable
        Dim strScreenText As String = ""
        Dim strScreenHTML As New System.Text.StringBuilder
        Dim objGen As New GenFunction

        Dim strPeriod As String
        Dim DoctorSettings As New Cylaza.Sysatro.CAS.Core.DoctorSettingsDto
        Dim fi As System.IO.FileInfo
        Dim reader As System.IO.StreamReader
        Dim PrintFieldslst As PrintField
        Dim intItms As Integer = 0
        Dim strPdfStatus As String = "N"
        Dim strDischargeLabel As String = ""

        Dim PrintTables As PrintTable

        strPeriod = ""
        Dim Review As String = ""
        Dim Review1 As String = ""
        Dim tok As String = ""
        Dim strTotalQty As String = ""
        Dim PrintTals As New PrintTableList()
        PrintTables = New PrintTable()
        Try
            spTitle.InnerText = "Prescription"
            Dim path As String = Server.MapPath("~") + "\html\"
            fi = New System.IO.FileInfo(path + "PrescriptionSlip.html")
            reader = fi.OpenText()
            ' The template is HTML-decoded before the bracketed placeholders are replaced.
            strScreenText = Server.HtmlDecode(reader.ReadToEnd())
            reader.Close()
            objGen.HospitalInformation(strScreenText, "")
            PatientDetails(strScreenText)

            ' Table layouts defined inside the template are parsed here. If any exist, the item
            ' list is built from that configurable layout instead of the fixed default table.
            PrintTals = objGen.GetPrintTable(strScreenText)
            ' PDF output is chosen when the template contains the PDFFORMAT marker or the request
            ' has PrintPDF=Y. IndexOf > 0 means a marker at position 0 would not count.
            If strScreenText.IndexOf("PDFFORMAT") > 0 Or Request("PrintPDF") = "Y" Then
                strPdfStatus = "Y"
            End If

            Dim OpConsult As New Cylaza.Sysatro.CAS.Core.OpConsultDto
            Dim BLLOpConsult As New Cylaza.Sysatro.CAS.Domain.OpConsultBLL
            Dim Doctor As New Cylaza.Sysatro.CAS.Core.DoctorDto
            Dim BLLDoctor As New Cylaza.Sysatro.CAS.Domain.DoctorBLL
            Dim criteria As New Cylaza.Sysatro.CAS.Core.Criteria
            ' Most later values come from this consultation: insurance, visit date, doctor code,
            ' review date, other advices, other diagnosis and the signature flag.
            OpConsult = BLLOpConsult.GetOpConsultation(Request("OpnKey"))
            If OpConsult.InsuranceSlNo.Length > 0 Then

                Dim InsuranceBLL As New Cylaza.Sysatro.CAS.Domain.InsuranceBLL
                Dim InsuranceDto As New Cylaza.Sysatro.CAS.Core.InsuranceDto

                InsuranceDto = InsuranceBLL.GetInsurancesByInsSlNo(OpConsult.InsuranceSlNo)
                ' A blank or whitespace-only member ID is replaced by the policy number. For
                ' example, a member ID of "  " with policy "P1" prints "P1".
                If InsuranceDto.InsuranceMemberID.Trim().Length = 0 Then
                    InsuranceDto.InsuranceMemberID = InsuranceDto.PolicyNumber
                End If

                If InsuranceDto.InsuranceMemberID.Length > 0 Then
                    strScreenText = strScreenText.Replace("[MemberId]", InsuranceDto.InsuranceMemberID.Trim())
                Else
                    strScreenText = strScreenText.Replace("[MemberId]", "")

                End If
            Else
                strScreenText = strScreenText.Replace("[MemberId]", "")

            End If
            ' Height and weight are queried only if the template uses either placeholder. Val
            ' turns non-numeric text into 0, so a value that is non-positive or non-numeric prints
            ' "0", and so does a visit with no row.
            If strScreenText.IndexOf("[Weight]") > 0 Or strScreenText.IndexOf("[Height]") > 0 Then
                Dim pvDt As New Data.DataTable
                pvDt = BLLOpConsult.GetHeightAndWeightDetails(OpConsult.VisitSlNo, OpConsult.PatientNo, OpConsult.DoctorCode)
                If pvDt.Rows.Count > 0 Then
                    strScreenText = strScreenText.Replace("[Weight]", IIf(Val(pvDt.Rows(0)("OPN_WEIGHT").ToString) > 0, pvDt.Rows(0)("OPN_WEIGHT").ToString, "0"))
                    strScreenText = strScreenText.Replace("[Height]", IIf(Val(pvDt.Rows(0)("OPN_HEIGHT").ToString) > 0, pvDt.Rows(0)("OPN_HEIGHT").ToString, "0"))
                Else
                    strScreenText = strScreenText.Replace("[Weight]", "0")
                    strScreenText = strScreenText.Replace("[Height]", "0")
                End If
            End If
            Dim BLLSettings As New Cylaza.Sysatro.CAS.Domain.SettingsBLL
            DoctorSettings = BLLSettings.GetDoctorSettings(Request("DoCode"))
            ' Hiding the hospital header both writes "0" into the template and queues a client
            ' script that hides the element with id tblHospHeader.
            If DoctorSettings.HidePrescHospitalHead = "Y" Then
                strScreenText = strScreenText.Replace("[DispHospHead]", "0")
                RunScript("$('#tblHospHeader').hide();", True)
            Else
                strScreenText = strScreenText.Replace("[DispHospHead]", "")
            End If

            ' A review date equal to the default Date value counts as absent, and then the
            ' heading, date and token placeholders are all blanked. Otherwise the token for that
            ' doctor, patient and review date is printed with a "Token " prefix, or blanked if
            ' none exists.
            If OpConsult.ReviewDate <> Nothing Then
                strScreenText = strScreenText.Replace("[ReviewDateHead]", "Review On")
                strScreenText = strScreenText.Replace("[ReviewDate]", objGen.GetDateString(OpConsult.ReviewDate, "dd/MM/yyyy"))

                tok = prescription.GetToken(Request("DoCode"), Request("PT_NO"), OpConsult.ReviewDate)
                If tok <> "" Then
                    strScreenText = strScreenText.Replace("[Token]", "Token " & tok)

                Else
                    strScreenText = strScreenText.Replace("[Token]", "")

                End If
            Else
                strScreenText = strScreenText.Replace("[ReviewDateHead]", "")
                strScreenText = strScreenText.Replace("[ReviewDate]", "")
                strScreenText = strScreenText.Replace("[Token]", "")
            End If

            criteria.Add("DoCode", "=", OpConsult.DoctorCode, "")
            ' The printed doctor is the consultation's doctor, while the settings above were
            ' loaded for the DoCode request value. ElementAtOrDefault yields Nothing when no
            ' doctor matches, and the next line then throws into the Catch.
            Doctor = BLLDoctor.Retrieve(criteria).ElementAtOrDefault(0)
            strScreenText = strScreenText.Replace("[DoctorName]", Doctor.DocName)
            strScreenText = strScreenText.Replace("[DocQualification]", Doctor.DocQualification)
            strScreenText = strScreenText.Replace("[Speciality]", Doctor.Speciality)
            strScreenText = strScreenText.Replace("[Department]", Doctor.DepartmentName)
            If DoctorSettings.DrConsultType <> "" Then
                strScreenText = strScreenText.Replace("[ConsultType]", DoctorSettings.DrConsultType)
            Else
                strScreenText = strScreenText.Replace("[ConsultType]", "")
            End If
            If DoctorSettings.DirectOPDNumber <> "" Then
                strScreenText = strScreenText.Replace("[OPDNumber]", DoctorSettings.DirectOPDNumber)
            Else
                strScreenText = strScreenText.Replace("[OPDNumber]", "")
            End If

            If Request("REG") = "Y" Then
                strScreenText = strScreenText.Replace("[REGISTRATION]", "Reg No: " & Doctor.DocRegNo)
            Else
                strScreenText = strScreenText.Replace("[REGISTRATION]", "")
            End If
            Dim blnUppercase As Boolean = False
            ' An HTML comment marker in the template switches medicine names in the default layout
            ' from proper case to upper case, except in the generic-only case.
            If strScreenText.Contains("<!--[Uppercase=Y]-->") Then
                blnUppercase = True
            End If
            ' The invariant culture keeps "/" as the separator whatever the server culture is.
            strScreenText = strScreenText.Replace("[DoVisit]", OpConsult.VisitDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))


            If OpConsult.OtherPrescriptionAdvices <> "" Then
                strScreenHTML.AppendLine(" <table style='width:100%;'>")
                strScreenHTML.AppendLine("    <tr>")
                strScreenHTML.AppendLine("   <td><b>Other Advices</b></td>")
                strScreenHTML.AppendLine("   </tr>")
                strScreenHTML.AppendLine("    <tr>")
                ' Advices are encoded first, then line breaks become <br />. CRLF is replaced
                ' before lone CR and LF, so "a" CRLF "b" becomes one break, not two.
                strScreenHTML.AppendLine("   <td style='white-space:Normal;word-break: break-word;'>" & HttpUtility.HtmlEncode(OpConsult.OtherPrescriptionAdvices).Replace(Chr(13) & Chr(10), "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />") & "</td>")
                strScreenHTML.AppendLine("   </tr>")
                strScreenHTML.AppendLine("</table>")
            End If
            ' The placeholder is always replaced, with an empty string when there are no other
            ' advices.
            strScreenText = strScreenText.Replace("[OtherAdvices]", strScreenHTML.ToString)
            strScreenHTML.Clear()
            Dim HSetting As New Cylaza.Sysatro.CAS.Core.HospitalSettingsDto
            Dim objStringWriter As New System.IO.StringWriter() ' StringWriter object for catching the control's html as string 
            Dim objHtmlTextWriter As New System.Web.UI.HtmlTextWriter(objStringWriter)

            dtScreen.Clear()

            HSetting = BLLSettings.GetHospitalSettings()

            If HSetting.EmergencyPhoneNumber <> "" Then
                strScreenText = strScreenText.Replace("[EmergencyNo]", HSetting.EmergencyPhoneNumber)
            Else
                ' A missing emergency number prints as "0" rather than blank.
                strScreenText = strScreenText.Replace("[EmergencyNo]", "0")
            End If
            ' Val turns a missing or non-numeric OpnKey into 0. The multi-dosage rows are loaded
            ' for the consultation's own OpnKey and later matched to prescription rows.
            dtScreen = prescription.LoadPrescription(Val(Request("OpnKey")), PrescRegLang, "", "", "")
            Dim dtTable As Data.DataTable = prescription.LoadMultiDosage(OpConsult.OpnKey, "", PrescRegLang, "")
            Dim count As Integer = 0
            Dim dblDosage As Double = 0
            PrintTables = PrintTals.GetPrintTable("[item List]")
            If dtScreen.Rows.Count > 0 Then
                ' The e-prescription reference comes from the first prescription row only.
                strScreenText = strScreenText.Replace("[ErxRefNo]", dtScreen.Rows(0)("ERXREFNO").ToString)
                If PrintTals.PrintTables.Count > 0 Then
                    strScreenHTML.AppendLine("<table class='TableData tblOppresc' cellspacing='0' cellpadding='4' style='" & PrintTables.TableStyle & "'>")

                    strScreenHTML.AppendLine("<thead>")
                    strScreenHTML.AppendLine("      <tr style='" & PrintTables.HeaderRowStyle & "' >")
                    ' Header cells follow the template's field order and include only visible
                    ' fields. Each body row below walks the same list, so the columns line up.
                    For Each PrintFieldslst In PrintTables.Fields
                        If PrintFieldslst.Visible Then
                            strScreenHTML.AppendLine("        <th style='" & PrintFieldslst.HeaderStyle & PrintTables.HeaderDefaultCellStyle & "'>" & PrintFieldslst.Title & "</th>")
                        End If
                    Next
                    strScreenHTML.AppendLine("      </tr>")
                    strScreenHTML.AppendLine("     </thead>")
                    strScreenHTML.AppendLine("     <tbody >")

                    For Each row As Data.DataRow In dtScreen.Rows
                        count = count + 1
                        strScreenHTML.AppendLine("<tr style='" & PrintTables.ItemRowStyle & "' >")
                        For Each PrintFieldslst In PrintTables.Fields
                            If PrintFieldslst.Visible Then
                                ' Only the Ids listed here produce a body cell.
                                Select Case PrintFieldslst.Id
                                    Case "Sl#"
                                        strScreenHTML.AppendLine("<td style='" & PrintFieldslst.ItemStyle & PrintTables.ItemDefaultCellStyle & "'>" & count & "</td>")
                                    Case "GenericName"
                                        ' Names escape only < and >, while the remarks column
                                        ' below uses full HTML encoding.
                                        strScreenHTML.AppendLine("<td style='" & PrintFieldslst.ItemStyle & PrintTables.ItemDefaultCellStyle & "'>" & row("GenericName").ToString().Replace("<", "&lt;").Replace(">", "&gt;") & "</td>")
                                    Case "MedicineName"
                                        strScreenHTML.AppendLine("<td style='" & PrintFieldslst.ItemStyle & PrintTables.ItemDefaultCellStyle & "'>" & row("MedicineName").ToString().Replace("<", "&lt;").Replace(">", "&gt;") & "</td>")
                                    Case "GenericMedicine"
                                        strScreenHTML.AppendLine("<td style='" & PrintFieldslst.ItemStyle & PrintTables.ItemDefaultCellStyle & "'>" & row("GenericName").ToString().Replace("<", "&lt;").Replace(">", "&gt;") & " (" & row("MedicineName").ToString().Replace("<", "&lt;").Replace(">", "&gt;") & ") </td>")
                                    Case "MedicineGeneric"
                                        strScreenHTML.AppendLine("<td style='" & PrintFieldslst.ItemStyle & PrintTables.ItemDefaultCellStyle & "'>" & row("MedicineName").ToString().Replace("<", "&lt;").Replace(">", "&gt;") & " (" & row("GenericName").ToString().Replace("<", "&lt;").Replace(">", "&gt;") & ") </td>")
                                    Case "Strength"
                                        strScreenHTML.AppendLine("<td style='" & PrintFieldslst.ItemStyle & PrintTables.ItemDefaultCellStyle & "'>" & row("Strength").ToString() & "</td>")
                                    Case "Dosage"
                                        strScreenHTML.AppendLine("<td style='" & PrintFieldslst.ItemStyle & PrintTables.ItemDefaultCellStyle & "'>" & row("Dosage").ToString() & "</td>")

                                    Case "Uom"
                                        strScreenHTML.AppendLine("<td style='" & PrintFieldslst.ItemStyle & PrintTables.ItemDefaultCellStyle & "'>" & row("UOM").ToString() & "</td>")

                                    Case "Frequency"

                                        ' A MultipleFreq value of the string "true" builds one
                                        ' line per matching multi-dosage row. External medicines
                                        ' are matched by ExtMedCode, and others by ItemCode
                                        ' together with VSNORDER equal to itemslno.
                                        If Not IsDBNull(row("MultipleFreq")) AndAlso row("MultipleFreq") = "true" Then

                                            Dim PdosageRow() As Data.DataRow

                                            If Not IsDBNull(row("ExternalMedicine")) AndAlso row("ExternalMedicine") = "Y" Then

                                                PdosageRow = dtTable.Select("ExtMedCode='" & row("ExternalMedicineCode") & "'", "")
                                            Else
                                                PdosageRow = dtTable.Select("ItemCode='" & row("ItemCode") & "'  AND VSNORDER='" & row("itemslno") & "'", "")
                                            End If

                                            Dim strFrequencies As String = ""
                                            Dim strDosages As String = ""
                                            Dim blnShowDosages As Boolean = True
                                            Dim blnDosageFound As Boolean = False
                                            If Not PdosageRow Is Nothing Then
                                                Dim k As Integer = 0
                                                For Each prow As Data.DataRow In PdosageRow
                                                    Dim strDurationType As String = ""
                                                    ' The duration unit column is shortened to D, M, H
                                                    ' or W. Any other value gives no unit letter.
                                                    If prow(8) = "Days" Then
                                                        strDurationType = "D"
                                                    ElseIf prow(8) = "Months" Then
                                                        strDurationType = "M"
                                                    ElseIf prow(8) = "Hours" Then
                                                        strDurationType = "H"
                                                    ElseIf prow(8) = "Weeks" Then
                                                        strDurationType = "W"
                                                    End If

                                                    ' Each line joins prow(7) and prow(4) with the unit
                                                    ' letter, adds prow(12) in parentheses when present,
                                                    ' and ends with <br />. For example, "X", 5, "Days"
                                                    ' and a null prow(12) give "X 5  D<br />". Later
                                                    ' lines use two spaces after prow(7).
                                                    If k = 0 Then
                                                        strFrequencies = prow(7) & " " & prow(4) & "  " & strDurationType

                                                        If Not IsDBNull(prow(12)) Then

                                                            strFrequencies = strFrequencies & " (" & prow(12) & ")" & "<br />"
                                                        Else
                                                            strFrequencies = strFrequencies & "<br />"
                                                        End If

                                                    Else
                                                        strFrequencies = strFrequencies & prow(7) & "  " & prow(4) & "  " & strDurationType

                                                        If Not IsDBNull(prow(12)) Then
                                                            strFrequencies = strFrequencies & " (" & prow(12) & ")" & "<br />"
                                                        Else
                                                            strFrequencies = strFrequencies & "<br />"
                                                        End If
                                                    End If

                                                    k = k + 1
                                                    ' Once any row has a positive dosage, blnShowDosages
                                                    ' stays True for the rest of the loop. The final
                                                    ' value is True exactly when some row is positive.
                                                    ' For example, dosages 0, 2, 0 give False, True,
                                                    ' True.
                                                    If Val(prow(3)) > 0 Then
                                                        blnDosageFound = True
                                                        blnShowDosages = True
                                                    Else
                                                        If blnDosageFound = True Then
                                                            blnShowDosages = True
                                                        Else
                                                            blnShowDosages = False
                                                        End If
                                                    End If

                                                    strDosages = strDosages & prow(3) & "<br />"
                                                Next
                                            End If

                                            ' When no multi-dosage rows matched, the row's own
                                            ' MultiDosage text is shown instead.
                                            If strFrequencies.Trim = "" Then

                                                strFrequencies = row("MultiDosage").ToString

                                            End If
                                            strScreenHTML.AppendLine("<td style='" & PrintFieldslst.ItemStyle & PrintTables.ItemDefaultCellStyle & "'>" & strFrequencies & "</td>")
                                        Else

                                            strScreenHTML.AppendLine("<td style='" & PrintFieldslst.ItemStyle & PrintTables.ItemDefaultCellStyle & "'>" & row("Frequency").ToString() & "</td>")

                                        End If

                                    Case "Route"
                                        strScreenHTML.AppendLine("<td style='" & PrintFieldslst.ItemStyle & PrintTables.ItemDefaultCellStyle & "'>" & row("Route").ToString() & "</td>")

                                    Case "Period"
                                        ' The period number and its type description are printed
                                        ' together with no zero check, unlike the default layout.
                                        strScreenHTML.AppendLine("<td style='" & PrintFieldslst.ItemStyle & PrintTables.ItemDefaultCellStyle & "'>" & row("Period").ToString() & " " & row("PeriodTypeDesc").ToString() & "</td>")

                                    Case "Remarks"
                                        strScreenHTML.AppendLine("<td style='" & PrintFieldslst.ItemStyle & PrintTables.ItemDefaultCellStyle & "'>" & HttpUtility.HtmlEncode(row("Remarks").ToString()) & "</td>")

                                    Case "TotalQty"
                                        strScreenHTML.AppendLine("<td style='" & PrintFieldslst.ItemStyle & PrintTables.ItemDefaultCellStyle & "'>" & row("Total_Qty").ToString() & "</td>")

                                End Select
                            End If
                        Next

                        strScreenHTML.AppendLine("</tr>")

                    Next
                    strScreenHTML.AppendLine("        </tbody></table>")
                Else
                    ' The fixed layout is used when the template defines no table. The
                    ' HideUOMPrint check here must match the body checks further down, or the
                    ' header and body columns would drift apart.
                    strScreenHTML.AppendLine("<table class='TableData tblOppresc' style='width:100%;' cellspacing='0' cellpadding='4'>")
                    strScreenHTML.AppendLine("<tr>")
                    strScreenHTML.AppendLine("<th class='TableHead EMRPrescSlno' align='left' style='width:5%;' >Sl#</th>")
                    ' In the generic-only setting the column header reads "Generic Name", and the
                    ' body cell shows only the generic name.
                    If HSetting.chkGenericnameonly Then
                        strScreenHTML.AppendLine("<th class='TableHead EMRPrescMed' align='left'  style='width:25%;' >Generic Name</th>")
                    Else
                        strScreenHTML.AppendLine("<th class='TableHead EMRPrescMed' align='left'  style='width:25%;' >Medicine</th>")
                    End If
                    If Request("HideUOMPrint") = "Y" Then
                    Else
                        strScreenHTML.AppendLine("<th class='TableHead EMRPrescStrength' align='left' nowrap style='width:8%;' >Strength</th>")
                        strScreenHTML.AppendLine("<th class='TableHead EMRPrescDosage' align='left'  style='width:8%;' >Dosage</th>")
                        strScreenHTML.AppendLine("<th class='TableHead EMRPrescUOM' align='left' style='width:6%;' >UOM</th>")
                    End If

                    strScreenHTML.AppendLine("<th class='TableHead EMRPrescFreq' align='left' style='width:10%;' >Frequency</th>")
                    strScreenHTML.AppendLine("<th class='TableHead EMRPrescRoute' align='left' style='width:10%;'  >Route</th>")
                    strScreenHTML.AppendLine("<th class='TableHead EMRPrescPeriod' align='left' style='width:8%;'  >Period</th>")
                    strScreenHTML.AppendLine("<th class='TableHead EMRPrescRemarks' align='left' style='width:10%;'  >Remarks</th>")
                    strScreenHTML.AppendLine("<th class='TableHead EMRPrescQty' align='right' style='width:10%;'  >Total Qty</th>")
                    strScreenHTML.AppendLine("</tr>")
                    For Each row As Data.DataRow In dtScreen.Rows
                        count = count + 1
                        ' Val gives the numeric dosage. A zero result, from DBNull or non-numeric
                        ' text, later prints an empty dosage cell.
                        If IsDBNull(row("Dosage")) = False Then
                            dblDosage = Val(row("Dosage"))
                        Else
                            dblDosage = 0
                        End If
                        If row("DISCMEDICINE") = "Y" Then
                            strDischargeLabel = "<label class='ClsPrescdisMedicine'>(Discharge medicine)</label>"
                        Else
                            strDischargeLabel = ""
                        End If
                        strScreenHTML.AppendLine("<tr>")
                        ' External medicines get a red "E" marker after the serial number.
                        strScreenHTML.AppendLine("<td class='TableData EMRPrescSlno'>" & count & IIf(row("ExternalMedicine") = "Y", "<span style='color:red;text-align:right;font-weight:bold;'> E </span>", "") & "</td>")
                        ' Name precedence: the BrandOnlyinPrint request shows the brand only;
                        ' otherwise the generic-only setting shows the generic only; otherwise
                        ' CheckMedGen shows "generic (brand)"; otherwise "brand (generic)". The
                        ' Uppercase marker applies everywhere except the generic-only case.
                        If Request("BrandOnlyinPrint") = "Y" Then
                            If blnUppercase Then
                                strScreenHTML.AppendLine("<td class='TableData EMRPrescMed' style='white-space:normal;align:left;'><label class='EMRPrescBrand'>" & StrConv(row("MedicineName"), VbStrConv.Uppercase) & "</label>" & strDischargeLabel & "</td>")
                            Else
                                strScreenHTML.AppendLine("<td class='TableData EMRPrescMed' style='white-space:normal;align:left;'><label class='EMRPrescBrand'>" & StrConv(row("MedicineName"), VbStrConv.ProperCase) & "</label>" & strDischargeLabel & "</td>")
                            End If

                        ElseIf HSetting.chkGenericnameonly Then
                            strScreenHTML.AppendLine("<td class='TableData EMRPrescMed' style='white-space:normal;align:left;'><label class='EMRPrescGeneric'>" & StrConv(row("GenericName"), VbStrConv.ProperCase) & "</label>" & strDischargeLabel & "</td>")
                        Else
                            If HSetting.CheckMedGen Then

                                If blnUppercase Then
                                    strScreenHTML.AppendLine("<td class='TableData EMRPrescMed' style='white-space:normal;'><label class='EMRPrescGeneric'>" & StrConv(row("GenericName"), VbStrConv.Uppercase) & "</label><label class='EMRPrescBrand'> (" & StrConv(row("MedicineName"), VbStrConv.Uppercase) & ")</label>" & strDischargeLabel & "</td>")
                                Else
                                    strScreenHTML.AppendLine("<td class='TableData EMRPrescMed' style='white-space:normal;'><label class='EMRPrescGeneric'>" & StrConv(row("GenericName"), VbStrConv.ProperCase) & "</label><label class='EMRPrescBrand'> (" & StrConv(row("MedicineName"), VbStrConv.ProperCase) & ")</label>" & strDischargeLabel & "</td>")
                                End If
                            Else
                                If blnUppercase Then
                                    strScreenHTML.AppendLine("<td class='TableData EMRPrescMed' style='white-space:normal;'><label class='EMRPrescBrand'>" & StrConv(row("MedicineName"), VbStrConv.Uppercase) & "</label><label class='EMRPrescGeneric'> (" & StrConv(row("GenericName"), VbStrConv.Uppercase) & ")</label>" & strDischargeLabel & "</td>")
                                Else
                                    strScreenHTML.AppendLine("<td class='TableData EMRPrescMed' style='white-space:normal;'><label class='EMRPrescBrand'>" & StrConv(row("MedicineName"), VbStrConv.ProperCase) & "</label><label class='EMRPrescGeneric'> (" & StrConv(row("GenericName"), VbStrConv.ProperCase) & ")</label>" & strDischargeLabel & "</td>")
                                End If
                            End If
                        End If
                        ' With HideUOMPrint=Y the strength, dosage and UOM cells are all skipped,
                        ' matching the missing header columns.
                        If Request("HideUOMPrint") = "Y" Then

                        Else

                            strScreenHTML.AppendLine("<td class='TableData EMRPrescStrength'>" & IIf(IsDBNull(row("Strength")), "", row("Strength")) & "</td>")

                        End If

                        If Not IsDBNull(row("MultipleFreq")) AndAlso row("MultipleFreq") = "true" Then

                            Dim PdosageRow() As Data.DataRow

                            If Not IsDBNull(row("ExternalMedicine")) AndAlso row("ExternalMedicine") = "Y" Then

                                PdosageRow = dtTable.Select("ExtMedCode='" & row("ExternalMedicineCode") & "'", "")
                            Else

                                PdosageRow = dtTable.Select("ItemCode='" & row("ItemCode") & "'  AND VSNORDER='" & row("itemslno") & "'", "")
                            End If
                            Dim strFrequencies As String = ""
                            Dim strDosages As String = ""

                            Dim blnShowDosages As Boolean = True
                            Dim blnDosageFound As Boolean = False
                            If Not PdosageRow Is Nothing Then
                                Dim k As Integer = 0
                                For Each prow As Data.DataRow In PdosageRow
                                    Dim strDurationType As String = ""
                                    If prow(8) = "Days" Then
                                        strDurationType = "D"
                                    ElseIf prow(8) = "Months" Then
                                        strDurationType = "M"
                                    ElseIf prow(8) = "Hours" Then
                                        strDurationType = "H"
                                    ElseIf prow(8) = "Weeks" Then
                                        strDurationType = "W"
                                    End If

                                    If k = 0 Then
                                        strFrequencies = prow(7) & " " & prow(4) & "  " & strDurationType

                                        If Not IsDBNull(prow(12)) Then
                                            strFrequencies = strFrequencies & " (" & prow(12) & ")" & "<br />"
                                        Else
                                            strFrequencies = strFrequencies & "<br />"
                                        End If

                                    Else
                                        strFrequencies = strFrequencies & prow(7) & "  " & prow(4) & "  " & strDurationType

                                        If Not IsDBNull(prow(12)) Then
                                            strFrequencies = strFrequencies & " (" & prow(12) & ")" & "<br />"
                                        Else
                                            strFrequencies = strFrequencies & "<br />"
                                        End If
                                    End If

                                    k = k + 1
                                    If Val(prow(3)) > 0 Then
                                        blnDosageFound = True
                                        blnShowDosages = True
                                    Else
                                        If blnDosageFound = True Then
                                            blnShowDosages = True
                                        Else
                                            blnShowDosages = False
                                        End If
                                    End If

                                    strDosages = strDosages & prow(3) & "<br />"
                                Next
                            End If

                            If Request("HideUOMPrint") = "Y" Then
                            Else
                                ' When some multi-dosage line had a positive dosage, each line's
                                ' dosage is printed stacked with <br /> so it lines up with the
                                ' frequency lines. Otherwise the single row dosage is shown.
                                If blnShowDosages = True Then

                                    strScreenHTML.AppendLine("<td class='TableData EMRPrescDosage'>" & strDosages & "</td>")

                                    If Not IsDBNull(row("UOM")) Then
                                        strScreenHTML.AppendLine("<td class='TableData EMRPrescUOM'>" & StrConv(row("UOM"), VbStrConv.ProperCase) & "</td>")
                                    Else
                                        strScreenHTML.AppendLine("<td class='TableData EMRPrescUOM'></td>")
                                    End If
                                Else

                                    If Not dblDosage = 0 Then
                                        strScreenHTML.AppendLine("<td class='TableData EMRPrescDosage'>" & dblDosage & "</td>")
                                    Else
                                        strScreenHTML.AppendLine("<td class='TableData EMRPrescDosage'></td>")
                                    End If

                                    strScreenHTML.AppendLine("<td class='TableData'>" & StrConv(IIf(IsDBNull(row("UOM")), "", row("UOM")), VbStrConv.ProperCase) & "</td>")
                                End If
                            End If

                            If strFrequencies.Trim = "" Then

                                strFrequencies = row("MultiDosage").ToString

                            End If

                            strScreenHTML.AppendLine("<td class='TableData EMRPrescFreq'>" & strFrequencies & "</td>")
                        Else
                            ' Single-frequency rows print the numeric dosage, blank when zero, and
                            ' the proper-cased UOM.
                            If Request("HideUOMPrint") = "Y" Then

                            Else
                                If Not dblDosage = 0 Then
                                    strScreenHTML.AppendLine("<td class='TableData EMRPrescDosage'>" & dblDosage & "</td>")
                                Else
                                    strScreenHTML.AppendLine("<td class='TableData EMRPrescDosage'></td>")
                                End If
                                If Not IsDBNull(row("UOM")) Then
                                    strScreenHTML.AppendLine("<td class='TableData EMRPrescUOM'>" & StrConv(row("UOM"), VbStrConv.ProperCase) & "</td>")
                                Else
                                    strScreenHTML.AppendLine("<td class='TableData EMRPrescUOM'></td>")
                                End If
                            End If
                            strScreenHTML.AppendLine("<td class='TableData EMRPrescFreq'>" & IIf(IsDBNull(row("Frequency")), "", row("Frequency")) & "</td>")
                        End If
                        strScreenHTML.AppendLine("<td class='TableData EMRPrescRoute'>" & IIf(IsDBNull(row("Route")), "", row("Route")) & "</td>")
                        ' The period number is printed only when it is numerically positive. The
                        ' period type description is printed either way.
                        If Not IsDBNull(row("Period")) Then
                            If Val(row("Period")) > 0 Then

                                strPeriod = row("Period")
                            Else
                                strPeriod = ""
                            End If
                        Else
                            strPeriod = ""
                        End If
                        strScreenHTML.AppendLine("<td class='TableData EMRPrescPeriod'>" & strPeriod & " " & IIf(IsDBNull(row("PeriodTypeDesc")), "", row("PeriodTypeDesc")) & "</td>")
                        If Not IsDBNull(row("Remarks")) Then

                            ' Remarks are proper-cased before encoding, so the casing change
                            ' cannot affect the escaped entities.
                            strScreenHTML.AppendLine("<td class='TableData EMRPrescRemarks' style='white-space:normal;word-break: break-word;'>" & HttpUtility.HtmlEncode(StrConv(row("Remarks"), VbStrConv.ProperCase)) & "</td>")
                        Else
                            strScreenHTML.AppendLine("<td class='TableData EMRPrescRemarks' style='white-space:normal;word-break: break-word;'></td>")
                        End If

                        ' The total quantity is blank when it is DBNull, zero, negative or
                        ' non-numeric.
                        If Not IsDBNull(row("Total_Qty")) Then
                            If Val(row("Total_Qty")) > 0 Then
                                strTotalQty = row("Total_Qty")
                            Else
                                strTotalQty = ""
                            End If
                        Else
                            strTotalQty = ""
                        End If
                        strScreenHTML.AppendLine("<td class='TableData EMRPrescQty' style='text-align:right;' >" & strTotalQty & "</td>")
                        strScreenHTML.AppendLine("</tr>")
                    Next
                    strScreenHTML.AppendLine("</table>")
                End If

            Else
                ' With no prescription rows, the reference number is blanked, and [Details]
                ' receives an empty string.
                strScreenText = strScreenText.Replace("[ErxRefNo]", "")
            End If

            strScreenText = strScreenText.Replace("[Details]", strScreenHTML.ToString)
            strScreenHTML.Clear()

            Dim IsDiagnosis As Boolean = False
            ' Diagnoses appear only when the request has ShowDiag=Y. Otherwise the placeholder is
            ' blanked.
            If Request("ShowDiag") = "Y" Then
                Dim Diagnose As New Cylaza.Sysatro.CAS.Domain.DiagnosisBLL
                Dim blnCheck As Boolean = False
                Dim blnICD_LEVEL As Boolean = False
                If Request("OpnKey") <> 0 Then
                    dtScreen = Diagnose.LoadDiagnosis(Request("PT_NO"), Request("OpnKey"), "", "")
                    If dtScreen.Rows.Count > 0 Then
                        IsDiagnosis = True
                        strScreenHTML.AppendLine(" <table class='TableData clstblEMRPrescOthDiag' style='width:100%;' cellspacing='0' cellpadding='5'>")
                        strScreenHTML.AppendLine("<tr ><td  class='EMRPrescDiagnosis' colspan='2' style='color: #000; background-color: #DDDDDD; height: 25px; margin-bottom: 5px;font-weight: bold;'>Diagnosis</td></tr>")
                    End If
                    Dim row As Data.DataRow
                    ' Rows are sorted by ICD_LEVEL. Every level-1 row is labelled "Principal
                    ' Diagnosis", only the first level-2 row is labelled "Secondary Diagnosis",
                    ' and all other rows get a blank label. For example, levels 1, 2, 2 print
                    ' Principal, Secondary, blank.
                    For Each row In dtScreen.Select("", "ICD_LEVEL")
                        strScreenHTML.AppendLine("    <tr>")
                        If row("ICD_LEVEL") = 2 And blnICD_LEVEL = False Then
                            blnICD_LEVEL = True
                            strScreenHTML.AppendLine("   <td style='width:130px;' >Secondary Diagnosis </td>")
                        ElseIf row("ICD_LEVEL") = 1 Then
                            strScreenHTML.AppendLine("   <td style='width:130px;'>Principal Diagnosis </td>")

                        Else
                            strScreenHTML.AppendLine("   <td>&nbsp;</td>")
                        End If
                        If row("ICD_TYPE") = 1 Then
                            strScreenHTML.AppendLine("<td style='white-space: normal;word-break: break-word;'>" & " ")
                        Else

                            strScreenHTML.AppendLine("<td style='white-space: normal;word-break: break-word;'> ")
                        End If
                        strScreenHTML.AppendLine("<b>" & HttpUtility.HtmlEncode(row("ICD_CODE").ToString()) & "</b> - " & HttpUtility.HtmlEncode(row("ICD_DESC").ToString()) & "</td></tr>")

                    Next

                    ' Free-text other diagnosis opens its own table with a heading when no coded
                    ' diagnoses exist. Otherwise it is added to the open table after a spacer row.
                    ' LF characters become <br/> after encoding.
                    If OpConsult.OtherDiagnosis <> Nothing Then

                        If IsDiagnosis = False Then
                            strScreenHTML.AppendLine(" <table class='TableData clstblEMRPrescOthDiag' style='width:100%;' cellspacing='0' cellpadding='5'>")
                        End If
                        If IsDiagnosis = False Then
                            strScreenHTML.AppendLine("<tr>")
                            strScreenHTML.AppendLine("   <td class='EMRPrescDiagnosis' colspan='2' style='color: #000; background-color: #DDDDDD; height: 25px; margin-bottom: 5px;font-weight: bold;' >Other Diagnosis </td>")
                            strScreenHTML.AppendLine("</tr>")
                            strScreenHTML.AppendLine("<tr>")
                            strScreenHTML.AppendLine("<td style='white-space: pre-wrap;word-break: break-word;' colspan='2' >" & HttpUtility.HtmlEncode(OpConsult.OtherDiagnosis).Replace(Chr(10), "<br/>") & "</td>")
                            strScreenHTML.AppendLine("</tr>")
                        Else
                            strScreenHTML.AppendLine("<tr>")
                            strScreenHTML.AppendLine("   <td style='width:130px;' >  </td>")
                            strScreenHTML.AppendLine("</tr>")
                            strScreenHTML.AppendLine("<tr>")
                            strScreenHTML.AppendLine("   <td style='width:130px;'>Other Diagnosis </td>")
                            strScreenHTML.AppendLine("<td style='white-space: pre-wrap;word-break: break-word;'  >" & HttpUtility.HtmlEncode(OpConsult.OtherDiagnosis).Replace(Chr(10), "<br/>") & "</td>")
                            strScreenHTML.AppendLine("</tr>")
                        End If

                    End If
                    ' The closing tag is written whenever either branch opened a table, so the
                    ' table stays balanced.
                    If dtScreen.Rows.Count > 0 Or OpConsult.OtherDiagnosis <> Nothing Then
                        strScreenHTML.AppendLine("</table>")
                    End If
                End If
                strScreenText = strScreenText.Replace("[Diagnosis]", strScreenHTML.ToString)
            Else
                strScreenText = strScreenText.Replace("[Diagnosis]", "")

            End If

            Dim ALog As New Cylaza.Sysatro.CAS.Domain.AllergiesBLL
            Dim dtScreen1 As New Data.DataTable
            strScreenHTML.Clear()
            ' Two allergy lists are fetched: one queried with "D", listed under "Allergic to", and
            ' one with "X", listed under "Other Allergies". Each gets its own table only when it
            ' has rows.
            dtScreen = ALog.RetrieveAsDt(Request("PT_NO"), 50, "D")
            dtScreen1 = ALog.RetrieveAsDt(Request("PT_NO"), 50, "X")
            If dtScreen.Rows.Count > 0 Then
                strScreenHTML.AppendLine(" <table class='TableData' style='width:100%;' cellspacing='0' cellpadding='5'>")
            End If
            ' Numbering restarts at 1 for each allergy list.
            intItms = 1
            If dtScreen.Rows.Count > 0 Then
                strScreenHTML.AppendLine("    <tr>")
                strScreenHTML.AppendLine("   <td  class='EMRPrescAllergy' style='color: #000; background-color: #DDDDDD; height: 25px; margin-bottom: 5px;font-weight: bold;'><span>Allergic to</span></td>")
                strScreenHTML.AppendLine("   </tr>")
            End If
            For Each row As Data.DataRow In dtScreen.Rows
                strScreenHTML.AppendLine("    <tr>")
                ' The CheckMedGen setting orders the names as "generic (medicine)", and the other
                ' branch orders them as "medicine (generic)". A null second name is left out of
                ' the parentheses.
                If HSetting.CheckMedGen Then
                    strScreenHTML.AppendLine("   <td style='white-space: pre-wrap;'>" & intItms & ". " & StrConv(row("GenericName") & IIf(IsDBNull(row("MedicineItem")), "", " (" & row("MedicineItem") & ") "), VbStrConv.ProperCase) & "</td>")
                    strScreenHTML.AppendLine("   </tr>")
                Else
                    strScreenHTML.AppendLine("   <td style='white-space: pre-wrap;'>" & intItms & ". " & StrConv(row("MedicineItem") & IIf(IsDBNull(row("GenericName")), "", IIf(IsDBNull(row("MedicineItem")), row("GenericName"), " (" & row("GenericName") & ") ")), VbStrConv.ProperCase) & "</td>")
                    strScreenHTML.AppendLine("   </tr>")
                End If
                intItms = intItms + 1
            Next
            If dtScreen.Rows.Count > 0 Then
                strScreenHTML.AppendLine(" </table>")

            End If
            intItms = 1
            If dtScreen1.Rows.Count > 0 Then
                strScreenHTML.AppendLine(" <table class='TableData' style='width:100%;'>")
            End If
            If dtScreen1.Rows.Count > 0 Then
                strScreenHTML.AppendLine("    <tr>")
                strScreenHTML.AppendLine("   <td><b>Other Allergies</b></td>")
                strScreenHTML.AppendLine("   </tr>")
            End If
            For Each row As Data.DataRow In dtScreen1.Rows
                strScreenHTML.AppendLine("    <tr>")
                ' Other allergies print the type with its detail in parentheses, proper-cased and
                ' then encoded.
                strScreenHTML.AppendLine("   <td style='white-space: pre-wrap;'>" & intItms & ". " & HttpUtility.HtmlEncode(StrConv(row("ALGYTYPE") & " (" & row("OtherAllergy") & ") ", VbStrConv.ProperCase)) & "</td>")
                strScreenHTML.AppendLine("   </tr>")
                intItms = intItms + 1
            Next
            If dtScreen1.Rows.Count > 0 Then
                strScreenHTML.AppendLine(" </table>")
            End If
            strScreenText = strScreenText.Replace("[Allergies]", strScreenHTML.ToString)


            ' The signature and signing doctor code are printed only when the consultation is
            ' marked sign-authorized. Otherwise both placeholders are blanked.
            If OpConsult.SignAuthorized = "Y" Then
                strScreenText = strScreenText.Replace("[SignDoCode]", HttpUtility.HtmlEncode(Request("DoCode")))
                Dim sigdoc As New Cylaza.Sysatro.CAS.Domain.DoctorBLL
                Dim dt As New Data.DataTable
                Dim bytSig() As Byte
                Dim imgstr1 As String = ""
                Dim ImgStr As New System.Text.StringBuilder
                dt = sigdoc.GetDoctorSignature(Request("DoCode"))
                ' The image is embedded only if the signature bytes exist, are non-empty and pass
                ' IsValidImage. It is inlined as a base64 PNG data URI. In every other case the
                ' placeholder becomes an empty string.
                If dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0)("SIG")) AndAlso CType(dt.Rows(0)("SIG"), Byte()).Length > 0 Then
                    bytSig = CType(dt.Rows(0)("SIG"), Byte())
                    If IsValidImage(bytSig) Then
                        Dim ms As New System.IO.MemoryStream(bytSig)
                        Dim imgTemp As New System.Web.UI.HtmlControls.HtmlImage
                        imgstr1 = "data:image/png;base64," & System.Convert.ToBase64String(ms.ToArray(), 0, ms.ToArray().Length)
                        imgTemp.Src = imgstr1
                        ImgStr.AppendLine("<img src='" & imgstr1 & "'  alt='' />")
                    End If
                End If
                strScreenText = strScreenText.Replace("[Signature]", ImgStr.ToString)
            Else
                strScreenText = strScreenText.Replace("[Signature]", "")
                strScreenText = strScreenText.Replace("[SignDoCode]", "")

            End If

            ' Email mode never fills the print area. Each supplied address must match the email
            ' pattern, or the marker PRESCINVAILDEMAILID is written and the method stops before
            ' any PDF is built. Blank addresses are simply skipped.
            If Request("Email") = "Y" Then

                If Request("PatMailID") <> "" AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(Request("PatMailID"), "^([0-9a-zA-Z]([-\.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$") Then
                    Response.Write("PRESCINVAILDEMAILID")
                    Return
                End If
                If Request("PharmacyMailID") <> "" AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(Request("PharmacyMailID"), "^([0-9a-zA-Z]([-\.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$") Then
                    Response.Write("PRESCINVAILDEMAILID")
                    Return
                End If
                strScreenText = strScreenText.Replace("[PoweredBy]", "Powered By Brarenor")

                Dim strVisitDate As String = objGen.GetDateString(OpConsult.VisitDate, "dd/MM/yyyy")
                Dim PDFGenerator As New Cylaza.Sysatro.PdfGenerator.PDFGenerator
                PDFGenerator.SourceHtmlString = strScreenText
                Dim strFileName = "Prescription_" & Request("pt_no") & ".pdf"

                ' The PDF is generated once as bytes. Generator errors are logged, but the mails
                ' are still attempted.
                Dim Pdfbytes = PDFGenerator.GeneratePdfDocumentAsByte(False)
                Dim strpdfError As String = PDFGenerator.ErrorString
                If Trim(strpdfError).Length > 0 Then

                    objGen.AddToLogFile("Precription PDF : " & strpdfError, Nothing, "", "")

                End If
                ' Each send gets its own MemoryStream over the same bytes, so the pharmacy
                ' attachment starts at position zero even after the patient send has read its
                ' stream.
                Dim pdfStream = New System.IO.MemoryStream(Pdfbytes)
                Dim strMailStatus As String = ""

                If Request("PatMailID") <> "" Then
                    If objGen.SendAttachedMail(Request("PatMailID"), "Prescription_Patient ID  : " & Request("pt_no") & "_" & strVisitDate, strScreenText, "", "", True, pdfStream, strFileName) Then
                        strMailStatus = "PRESCEMAILSENT"
                    Else
                        strMailStatus = "PRESCEMAILERROR"
                    End If
                End If

                If Request("PharmacyMailID") <> "" Then
                    Dim pharmacyPdfStream = New System.IO.MemoryStream(Pdfbytes)

                    ' The pharmacy mail is sent even if the patient mail failed, because AndAlso
                    ' evaluates the send first. The final status is PRESCEMAILSENT only if no send
                    ' failed. For example, patient fails and pharmacy succeeds gives
                    ' PRESCEMAILERROR. With no address at all, an empty status is written.
                    If objGen.SendAttachedMail(Request("PharmacyMailID"), "Prescription_Patient ID  : " & Request("pt_no") & "_" & strVisitDate, strScreenText, "", "", True, pharmacyPdfStream, strFileName) AndAlso strMailStatus <> "PRESCEMAILERROR" Then
                        strMailStatus = "PRESCEMAILSENT"
                    Else
                        strMailStatus = "PRESCEMAILERROR"
                    End If
                End If
                Response.Write(strMailStatus)
                Return
            Else

                ' The credit-line placeholder is filled only in email mode and blanked in the
                ' print and PDF paths.
                strScreenText = strScreenText.Replace("[PoweredBy]", "")

                PrintAreaDiv.InnerHtml = strScreenText
                If strPdfStatus = "Y" Then

                    Dim PDFGenerator As New Cylaza.Sysatro.PdfGenerator.PDFGenerator
                    PDFGenerator.SourceHtmlString = strScreenText
                    Dim strFileName = "Prescription_" & Request("pt_no") & ".pdf"

                    ' In PDF mode a generator error is logged, then thrown, and the outer Catch
                    ' logs it a second time.
                    PDFGenerator.GenerateAndDownloadPdf(strFileName, False, False)
                    Dim strpdfError As String = PDFGenerator.ErrorString
                    If Trim(strpdfError).Length > 0 Then
                        objGen.AddToLogFile("LoadPrescriptionDetails:" & strpdfError, Nothing, "", "")
                        Throw New Exception(strpdfError)
                    End If
                Else
                    ' Without PDF output, the browser print dialog opens once the window has
                    ' loaded.
                    RunScript(" $(window).load(function () { window.print(); });", True)
                End If
            End If
        Catch ex As Exception
            ' Exceptions are logged with the method name and raw URL and then swallowed. Any
            ' output already written stays as it was.
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
#End Region

#End Region

End Class
