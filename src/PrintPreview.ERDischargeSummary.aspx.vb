Imports System.IO
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Web
Imports System.Web.Services
Imports SautinSoft


Partial Class EMR_PrintPreview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the printable emergency-room discharge summary and writes it into PrintAreaDiv. It
    ''' reads an HTML template from the site's html folder and fills its bracketed placeholders with
    ''' data from the request, the session and several business-layer lookups. PatientDetails gets
    ''' the template first. The procedure looks up the consultation key, the attending doctor and
    ''' the nurse-note arrival time next, and then loads the discharge-summary row. That row, read
    ''' only at index 0, fills the content sections, the diagnoses, the infusion and medication
    ''' tables, the signature block and the hospital contact details. When no discharge-summary row
    ''' exists, every content placeholder is blanked and every section row is hidden. Any exception
    ''' is logged and swallowed, so PrintAreaDiv is left unassigned by this call.
    ''' </summary>
    Private Sub LoadERDischargeSummaryPrint()
        Dim objAntenatalBLL1 As New AntenatalBLL
        Dim objcaredk1 As CareDeskBLL
        Dim criteria As Criteria
        Dim objDocBll As DoctorBLL
        Dim objDrId As Datatable
        Dim objdrbll As DoctorBLL
        Dim patientDt, valDischargeSummary, valNursenotes, nursenotesdt As Datatable
        Dim strHtml As String
        Dim objBillingBLL As BillingBLL
        Dim objGen As New GenFunction
        patientDt = New Datatable
        Dim objCareDeskBLL As CareDeskBLL
        Dim objPatientBLL As PatientBLL
        Dim sbName As New StringBuilder()
        valNursenotes = New Datatable
        strHtml = ""
        Dim doclist As List(Of DoctorDto)
        Dim nurseDatetime As DateTime
        Dim nursenotesMaxSlNo As Integer
        Dim btntext As String
        Dim strFileName As String
        Dim firstname As String = ""
        Dim patientname As String = ""
        objdrbll = New DoctorBLL
        valDischargeSummary = New Datatable
        nursenotesdt = New Datatable
        objCareDeskBLL = New CareDeskBLL
        btntext = "Previous"
        nurseDatetime = DateTime.Now()
        nursenotesMaxSlNo = 0
        objBillingBLL = New BillingBLL
        objPatientBLL = New PatientBLL
        criteria = New Criteria
        doclist = New List(Of DoctorDto)
        objDrId = New Datatable
        objDocBll = New DoctorBLL
        objcaredk1 = New CareDeskBLL
        Try
            ' The template path is the application root plus "\html\". If the template file is
            ' absent, OpenText throws, the catch logs the error and the page renders without the
            ' summary.
            strFileName = Server.MapPath("~") + "\html\"
            Dim file As FileInfo = New FileInfo(strFileName + "ERDischargeSummary.html")
            Dim stremr As StreamReader = file.OpenText()
            ' The whole template is HtmlDecoded before any placeholder is replaced, so
            ' entity-encoded markup in the file becomes live tags. The bracketed placeholder names
            ' must match the decoded text exactly, because every later Replace is a literal,
            ' case-sensitive string match.
            strHtml = Server.HtmlDecode(stremr.ReadToEnd())
            stremr.Close()
            'Demographic and Visit data
            PatientDetails(strHtml)

            Dim objPrAdm As New PrescriptionBLL
            Dim StrTable1 As String = String.Empty
            Dim OpnKey As Integer = 0
            Dim blnShowDiagHeading As Boolean = False
            ' OpnKey stays 0 when no row comes back or OPN_KEY is DBNull. Zero is still passed to
            ' GetOpConsultation and LoadDiagnosis. It also makes the infusion and medication
            ' lookups further down skip entirely.
            Dim dtopnkey As DataTable = objdrbll.GetOpnKey(Request("DoCode"), Request("PT_NO"), Request("visitno"), Session("HoCode"))
            If (dtopnkey.Rows.Count > 0 AndAlso Not IsDBNull(dtopnkey.Rows(0)("OPN_KEY"))) Then
                OpnKey = dtopnkey.Rows(0)("OPN_KEY")
            End If
            patientDt = objPatientBLL.GetPatientById(Request("PT_NO"), "", "", "", "")
            criteria.Clear()

            Dim objOpConsultBLL1 As New OpConsultBLL
            Dim objOpConsultDto As New OpConsultDto
            ' The attending doctor comes from the consultation record, not from the DoCode request
            ' value. The consultation's doctor code is trimmed and used as an equality criterion,
            ' and only the first matching doctor's salutation and name are printed.
            objOpConsultDto = objOpConsultBLL1.GetOpConsultation(OpnKey)

            criteria.Add("DoCode", "=", objOpConsultDto.DoctorCode.Trim(), "")

            doclist = objDocBll.Retrieve(criteria)
            ' Two nurse-note queries work together. dt holds the patient's last nurse notes for
            ' the visit, and the ERASSESSMENT query supplies the NA_SLNO of its first row. That
            ' serial number then picks which row of dt provides the arrival time.
            Dim dt As DataTable = objcaredk1.GetLastNurseNotes(Request("PT_NO"), Request("visitno"))
            Dim dtnursenotesMaxSlNo As DataTable = objCareDeskBLL.GetNurseNotes(Request("pt_no"), Request("VisitNo"), "ERASSESSMENT")
            If (dtnursenotesMaxSlNo.Rows.Count > 0 AndAlso Not IsDBNull(dtnursenotesMaxSlNo.Rows(0)("NA_SLNO"))) Then
                nursenotesMaxSlNo = dtnursenotesMaxSlNo.Rows(0)("NA_SLNO")
            End If
            ' [AttendingDr] is filled before the discharge-summary check, so the doctor's name
            ' appears even when the summary itself is empty. With no matching doctor it becomes
            ' blank.
            If doclist IsNot Nothing AndAlso doclist.Count > 0 Then
                strHtml = strHtml.Replace("[AttendingDr]", doclist(0).Salutation & " " & doclist(0).DocName)

            Else
                strHtml = strHtml.Replace("[AttendingDr]", "")
            End If
            ' Everything below depends on whether this query returns at least one row. Only
            ' Rows(0) is ever read, so additional rows are ignored.
            valDischargeSummary = objCareDeskBLL.loadERDischargeSummary(Request("DoCode"), Request("PT_NO"), Request("visitno"), Session("HoCode"))

            If (valDischargeSummary.Rows.Count > 0) Then

                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' dt is filtered to the row whose Na_Slno equals the ERASSESSMENT serial
                    ' number. For example, if that number is 7 and dt has rows 5 and 7, row 7 is
                    ' kept. If no ERASSESSMENT note existed, the filter is "Na_Slno=0", which
                    ' normally matches nothing and falls through to the visit-date fallback.
                    If dt.Select("Na_Slno=" & nursenotesMaxSlNo & "").Count > 0 Then
                        dt = dt.Select("Na_Slno=" & nursenotesMaxSlNo & "").CopyToDataTable()
                        Dim datRow1 As DataRow = dt.Rows(0)
                        ' The same NAD_ARRIVALTIME value fills both [DateOfAdmission] and
                        ' [Arrivaldate], formatted by GetDateString with a 24-hour pattern. When
                        ' the value is DBNull, the fallback is the HTML-encoded visitdate request
                        ' parameter followed by the server's current clock time, such as
                        ' "<visitdate> 14:05:09".
                        If Not IsDBNull(datRow1("NAD_ARRIVALTIME")) Then
                            strHtml = strHtml.Replace("[DateOfAdmission]", objGen.GetDateString(datRow1("NAD_ARRIVALTIME"), "dd/MM/yyyy HH:mm:ss"))
                        Else
                            strHtml = strHtml.Replace("[DateOfAdmission]", Server.HtmlEncode(Request("visitdate")) & " " & DateTime.Now.ToString("HH:mm:ss"))
                        End If

                        If Not IsDBNull(datRow1("NAD_ARRIVALTIME")) Then
                            strHtml = strHtml.Replace("[Arrivaldate]", objGen.GetDateString(datRow1("NAD_ARRIVALTIME"), "dd/MM/yyyy HH:mm:ss"))
                        Else
                            strHtml = strHtml.Replace("[Arrivaldate]", Server.HtmlEncode(Request("visitdate")) & " " & DateTime.Now.ToString("HH:mm:ss"))
                        End If
                    Else
                        ' This is the same fallback used when no nurse row matches the serial
                        ' number. The visit date comes from the query string and the time is the
                        ' moment of printing, not a recorded event.
                        strHtml = strHtml.Replace("[Arrivaldate]", Server.HtmlEncode(Request("visitdate")) & " " & DateTime.Now.ToString("HH:mm:ss"))
                        strHtml = strHtml.Replace("[DateOfAdmission]", Server.HtmlEncode(Request("visitdate")) & " " & DateTime.Now.ToString("HH:mm:ss"))
                    End If
                Else
                    strHtml = strHtml.Replace("[Arrivaldate]", Server.HtmlEncode(Request("visitdate")) & " " & DateTime.Now.ToString("HH:mm:ss"))
                    strHtml = strHtml.Replace("[DateOfAdmission]", Server.HtmlEncode(Request("visitdate")) & " " & DateTime.Now.ToString("HH:mm:ss"))

                End If
                ' A null discharge date only blanks its value. Unlike the text sections below, it
                ' hides no row.
                If Not IsDBNull(valDischargeSummary.Rows(0)("ODC_DISDATE")) Then
                    strHtml = strHtml.Replace("[Discahrgedate]", objGen.GetDateString(valDischargeSummary.Rows(0)("ODC_DISDATE"), "dd/MM/yyyy HH:mm:ss"))
                Else
                    strHtml = strHtml.Replace("[Discahrgedate]", "")
                End If

                ' This text-section pattern repeats for admission reason, co-morbidities,
                ' findings, discharge condition and other instructions. A present value is
                ' HTML-encoded so stored text prints literally. A null value blanks the
                ' placeholder and sets both of the section's row-style placeholders to
                ' "display:none;", hiding the heading and the data row. The present-value branch
                ' does not touch those style placeholders.
                If Not IsDBNull(valDischargeSummary.Rows(0)("ODC_ADMISSIONREASON")) Then
                    strHtml = strHtml.Replace("[ReasonOfAdmission]", Server.HtmlEncode(valDischargeSummary.Rows(0)("ODC_ADMISSIONREASON").ToString()))
                Else
                    strHtml = strHtml.Replace("[ReasonOfAdmission]", "")
                    strHtml = strHtml.Replace("[tradmname]", "display:none;")
                    strHtml = strHtml.Replace("[tradmdata]", "display:none;")
                End If

                If Not IsDBNull(valDischargeSummary.Rows(0)("ODC_COMORBID")) Then
                    strHtml = strHtml.Replace("[CoMorbid]", Server.HtmlEncode(valDischargeSummary.Rows(0)("ODC_COMORBID").ToString()))
                Else
                    strHtml = strHtml.Replace("[CoMorbid]", "")
                    strHtml = strHtml.Replace("[trcomorbid]", "display:none;")
                    strHtml = strHtml.Replace("[trcomorbiddata]", "display:none;")
                End If

                If Not IsDBNull(valDischargeSummary.Rows(0)("ODC_FINDINGS")) Then
                    strHtml = strHtml.Replace("[SignificantFindings]", Server.HtmlEncode(valDischargeSummary.Rows(0)("ODC_FINDINGS").ToString()))
                Else
                    strHtml = strHtml.Replace("[SignificantFindings]", "")
                    strHtml = strHtml.Replace("[trsignificant]", "display:none;")
                    strHtml = strHtml.Replace("[trsignificantname]", "display:none;")
                End If

                If Not IsDBNull(valDischargeSummary.Rows(0)("ODC_DISCHARGECONDITION")) Then
                    strHtml = strHtml.Replace("[ConditiononDischarge]", Server.HtmlEncode(valDischargeSummary.Rows(0)("ODC_DISCHARGECONDITION").ToString()))
                Else
                    strHtml = strHtml.Replace("[ConditiononDischarge]", "")

                    strHtml = strHtml.Replace("[trcondition]", "display:none;")
                    strHtml = strHtml.Replace("[trconditionname]", "display:none;")
                End If


                If Not IsDBNull(valDischargeSummary.Rows(0)("ODC_OTHERINSTRUCTION")) Then
                    strHtml = strHtml.Replace("[otherInstructions]", Server.HtmlEncode(valDischargeSummary.Rows(0)("ODC_OTHERINSTRUCTION").ToString()))
                Else
                    strHtml = strHtml.Replace("[otherInstructions]", "")
                    strHtml = strHtml.Replace("[trotherInstructions]", "display:none;")
                    strHtml = strHtml.Replace("[trotherInstructionsdata]", "display:none;")
                End If

                Dim strAnswer As String
                ' Each instruction flag maps "Y" to "Yes" and "N" to "No". DBNull or any other
                ' stored value, such as an empty string, prints as "NA". The same three-way
                ' mapping is repeated for the medication, diet and home-care flags below.
                If Not IsDBNull(valDischargeSummary.Rows(0)("ODC_FOLLOWUPAPPREQ")) AndAlso valDischargeSummary.Rows(0)("ODC_FOLLOWUPAPPREQ").ToString() = "Y" Then
                    strAnswer = "Yes"
                ElseIf Not IsDBNull(valDischargeSummary.Rows(0)("ODC_FOLLOWUPAPPREQ")) AndAlso valDischargeSummary.Rows(0)("ODC_FOLLOWUPAPPREQ").ToString() = "N" Then
                    strAnswer = "No"
                Else
                    strAnswer = "NA"
                End If
                strHtml = strHtml.Replace("[followup]", strAnswer)
                ' strAnswer is reset between flags, although every branch of the next If assigns
                ' it again anyway.
                strAnswer = String.Empty
                If Not IsDBNull(valDischargeSummary.Rows(0)("ODC_MEDICATIONINSTRUCTION")) AndAlso valDischargeSummary.Rows(0)("ODC_MEDICATIONINSTRUCTION").ToString() = "Y" Then
                    strAnswer = "Yes"
                ElseIf Not IsDBNull(valDischargeSummary.Rows(0)("ODC_MEDICATIONINSTRUCTION")) AndAlso valDischargeSummary.Rows(0)("ODC_MEDICATIONINSTRUCTION").ToString() = "N" Then
                    strAnswer = "No"
                Else
                    strAnswer = "NA"
                End If
                strHtml = strHtml.Replace("[InsOnMed]", strAnswer)
                strAnswer = String.Empty
                If Not IsDBNull(valDischargeSummary.Rows(0)("ODC_DIETINSTRUCTION")) AndAlso valDischargeSummary.Rows(0)("ODC_DIETINSTRUCTION").ToString() = "Y" Then
                    strAnswer = "Yes"
                ElseIf Not IsDBNull(valDischargeSummary.Rows(0)("ODC_DIETINSTRUCTION")) AndAlso valDischargeSummary.Rows(0)("ODC_DIETINSTRUCTION").ToString() = "N" Then
                    strAnswer = "No"
                Else
                    strAnswer = "NA"
                End If
                strHtml = strHtml.Replace("[InsOnDiet]", strAnswer)

                strAnswer = String.Empty
                If Not IsDBNull(valDischargeSummary.Rows(0)("ODC_HOMECAREINSTRUCTION")) AndAlso valDischargeSummary.Rows(0)("ODC_HOMECAREINSTRUCTION").ToString() = "Y" Then
                    strAnswer = "Yes"
                ElseIf Not IsDBNull(valDischargeSummary.Rows(0)("ODC_HOMECAREINSTRUCTION")) AndAlso valDischargeSummary.Rows(0)("ODC_HOMECAREINSTRUCTION").ToString() = "N" Then
                    strAnswer = "No"
                Else
                    strAnswer = "NA"
                End If
                strHtml = strHtml.Replace("[HomeCareIns]", strAnswer)

                strAnswer = String.Empty
                ' The transport code "1" prints "Own Transport" and "4" prints "Ambulance". Every
                ' other code, including DBNull or values like "2" or "3", prints "Others".
                If Not IsDBNull(valDischargeSummary.Rows(0)("ODC_TRANSPORTATIONMODE")) AndAlso valDischargeSummary.Rows(0)("ODC_TRANSPORTATIONMODE").ToString() = "1" Then
                    strAnswer = "Own Transport"
                ElseIf Not IsDBNull(valDischargeSummary.Rows(0)("ODC_TRANSPORTATIONMODE")) AndAlso valDischargeSummary.Rows(0)("ODC_TRANSPORTATIONMODE").ToString() = "4" Then
                    strAnswer = "Ambulance"
                Else
                    strAnswer = "Others"
                End If
                strHtml = strHtml.Replace("[ModeOfTrans]", strAnswer)
                ' The free-text transport description is appended whenever its column is non-null,
                ' regardless of the mode chosen above. It is prefixed with non-breaking-space,
                ' colon, non-breaking-space, so it reads as "Ambulance : <text>" if both are
                ' stored.
                If Not IsDBNull(valDischargeSummary.Rows(0)("ODC_Transportationothdesc")) Then
                    strHtml = strHtml.Replace("[others]", "&nbsp; : &nbsp;" & Server.HtmlEncode(valDischargeSummary.Rows(0)("ODC_Transportationothdesc").ToString()))
                Else
                    strHtml = strHtml.Replace("[others]", "")
                End If
                Dim StrTable As String = String.Empty
                Dim objDiagnosisBLL As New DiagnosisBLL
                ' Diagnoses are fetched by patient number and OpnKey. The empty filter with sort
                ' "ICD_LEVEL" below returns every row ordered by ascending level, so principal
                ' (level 1) entries print before secondary (level 2) ones.
                Dim dtvalDiag As DataTable = objDiagnosisBLL.LoadDiagnosis(Request("PT_NO"), OpnKey, "", "")
                If dtvalDiag.Rows.Count > 0 Then

                    Dim draValDiag As DataRow()
                    StrTable &= "<tr>" & "<td>"
                    draValDiag = dtvalDiag.Select("", "ICD_LEVEL")
                    For Each dr As DataRow In draValDiag
                        ' The "Secondary Diagnosis" heading is emitted only once, guarded by
                        ' blnShowDiagHeading, but "Principal Diagnosis" is emitted for every
                        ' level-1 row. For example, levels 1, 1, 2, 2 produce Principal,
                        ' Principal, then one Secondary heading. Rows with any other level get no
                        ' heading.
                        If dr("ICD_LEVEL") = 2 And Not blnShowDiagHeading Then
                            blnShowDiagHeading = True
                            StrTable &= "<div class='SubText'> Secondary Diagnosis </div><br />"
                        ElseIf dr("ICD_LEVEL") = 1 Then
                            StrTable &= "<div class='SubText'> Principal Diagnosis </div><br />"
                        End If

                        StrTable &= "<article style='color: black;' > "
                        ' Only ICD_TYPE 1 rows get the bold "? " prefix before the code. Other
                        ' types print the code unbolded, followed by " - " and the description.
                        If dr("ICD_TYPE") = 1 Then

                            StrTable &= "<b>? "

                        End If
                        Dim strContent1 As String = ""
                        StrTable &= dr("ICD_CODE") & "</b>" & " - " & dr("ICD_DESC") & strContent1 & " </article>"

                    Next
                    ' When diagnoses exist, the heading-row style is hidden and the heading text
                    ' blanked, because the block above carries its own Principal and Secondary
                    ' headings. [trdiagnosisdata] is left for the data row.
                    strHtml = strHtml.Replace("[Diagnosis]", StrTable)
                    strHtml = strHtml.Replace("[DiagnosisName]", "")
                    strHtml = strHtml.Replace("[trdiagnosis]", "display:none;")
                Else
                    strHtml = strHtml.Replace("[Diagnosis]", "")
                    strHtml = strHtml.Replace("[DiagnosisName]", "")
                    strHtml = strHtml.Replace("[trdiagnosis]", "display:none;")
                    strHtml = strHtml.Replace("[trdiagnosisdata]", "display:none;")
                End If
                Dim dtInfusion As DataTable = New DataTable
                Dim dtmedication As DataTable = New DataTable
                ' Both tables start empty, so with OpnKey 0 the row counts below are 0 and neither
                ' the infusion nor the medication section is built.
                If (OpnKey > 0) Then
                    dtInfusion = objPrAdm.LoadERInfusions(OpnKey)
                    dtmedication = objPrAdm.LoadERMedications(OpnKey)
                End If


                ' The "Summary of procedure and Treatment" title appears if either table has rows.
                ' Otherwise the title is blanked and both of its rows are hidden.
                If dtInfusion.Rows.Count > 0 Or dtmedication.Rows.Count > 0 Then
                    strHtml = strHtml.Replace("[procedureandTreatmentName]", "Summary of procedure and Treatment")
                Else
                    strHtml = strHtml.Replace("[procedureandTreatmentName]", "")
                    strHtml = strHtml.Replace("[trProtreat]", "display:none;")
                    strHtml = strHtml.Replace("[trProTreatName]", "display:none;")

                End If


                ' The infusion section is a ten-column table built by string concatenation. Each
                ' null column becomes a non-breaking-space cell, so every data row keeps ten cells
                ' aligned with the ten headers.
                If dtInfusion.Rows.Count > 0 Then

                    StrTable1 &= "<div class='FLM10 LGBorder LGShadow' style='    width: 97.5%;color:black;margin-bottom: 1%;'>"
                    StrTable1 &= " <p class='DisHead' style='margin-bottom: 1%;margin-top:1%;'>Infusion Details</p>"
                    StrTable1 &= "<table  style='width:100%;'>"
                    StrTable1 &= " <tr>"
                    StrTable1 &= "<th style='text-align: left;' class='TableHead'>Date</th>"
                    StrTable1 &= "<th style='text-align: left;' class='TableHead'>Time</th>"
                    StrTable1 &= "<th style='text-align: left;' class='TableHead'>Fluid Type</th>"
                    StrTable1 &= "<th style='text-align: left;' class='TableHead'>INF. Time</th>"
                    StrTable1 &= "<th style='text-align: left;' class='TableHead'>Additives</th>"
                    StrTable1 &= "<th style='text-align: left;' class='TableHead'>Doctor</th>"
                    StrTable1 &= "<th style='text-align: left;' class='TableHead'>Start Time</th>"
                    StrTable1 &= "<th style='text-align: left;' class='TableHead'>End Time</th>"
                    StrTable1 &= "<th style='text-align: left;' class='TableHead'>Given by</th>"
                    StrTable1 &= "<th style='text-align: left;' class='TableHead'>Reviewed By</th>"
                    StrTable1 &= "</tr>"


                    For Each datRows As DataRow In dtInfusion.Rows

                        StrTable1 &= "<tr>"
                        If Not IsDBNull(datRows.Item("OrderDate")) Then
                            StrTable1 += "<td style='text-align: left;'>" & datRows.Item("OrderDate").ToString() & "</td>"
                        Else
                            StrTable1 += "<td>&nbsp;</td>"
                        End If
                        If Not IsDBNull(datRows.Item("OrderTime")) Then
                            StrTable1 += "<td style='text-align: left;'>" & datRows.Item("OrderTime").ToString() & "</td>"
                        Else
                            StrTable1 += "<td>&nbsp;</td>"
                        End If

                        If Not IsDBNull(datRows.Item("FluidName")) Then
                            StrTable1 += "<td style='text-align: left;'>" & datRows.Item("FluidName").ToString() & "</td>"
                        Else
                            StrTable1 += "<td>&nbsp;</td>"
                        End If
                        If Not IsDBNull(datRows.Item("InfTime")) Then
                            StrTable1 += "<td style='text-align: left;'>" & datRows.Item("InfTime").ToString() & "</td>"
                        Else
                            StrTable1 += "<td>&nbsp;</td>"
                        End If
                        If Not IsDBNull(datRows.Item("Additives")) Then
                            StrTable1 += "<td style='text-align: left;'>" & datRows.Item("Additives").ToString() & "</td>"
                        Else
                            StrTable1 += "<td>&nbsp;</td>"
                        End If

                        If Not IsDBNull(datRows.Item("OrderedDRName")) Then
                            StrTable1 += "<td style='text-align: left;'>" & datRows.Item("OrderedDRName").ToString() & "</td>"

                        Else
                            StrTable1 += "<td>&nbsp;</td>"
                        End If
                        If Not IsDBNull(datRows.Item("StartTime")) Then

                            StrTable1 += "<td style='text-align: left;'>" & datRows.Item("StartTime").ToString() & "</td>"
                        Else
                            StrTable1 += "<td>&nbsp;</td>"
                        End If
                        If Not IsDBNull(datRows.Item("EndTime")) Then

                            StrTable1 += "<td style='text-align: left;'>" & datRows.Item("EndTime").ToString() & "</td>"
                        Else
                            StrTable1 += "<td>&nbsp;</td>"
                        End If
                        ' GivenBy and CheckedBy hold user codes that are resolved to
                        ' UserShortName. Single quotes in the code are doubled so it stays inside
                        ' the filter's string literal. Each non-null code costs one query, so n
                        ' infusion rows can trigger up to 2n lookups. An unknown code prints an
                        ' empty cell.
                        Dim ObjUser As New UserProfileBLL
                        Dim Dtuser As New DataTable

                        If Not IsDBNull(datRows.Item("GivenBy")) Then
                            Dtuser = ObjUser.GetDatatable("A.US_CODE = '" & datRows.Item("GivenBy").Trim().Replace("'", "''") & "'")
                            If Dtuser.Rows.Count > 0 Then
                                StrTable1 += "<td style='text-align: left;'>" & Dtuser.Rows(0).Item("UserShortName").ToString() & "</td>"
                            Else
                                StrTable1 += "<td>&nbsp;</td>"

                            End If
                        Else
                            StrTable1 += "<td>&nbsp;</td>"
                        End If
                        If Not IsDBNull(datRows.Item("CheckedBy")) Then
                            Dtuser = ObjUser.GetDatatable("A.US_CODE = '" & datRows.Item("CheckedBy").Trim().Replace("'", "''") & "'")
                            If Dtuser.Rows.Count > 0 Then
                                StrTable1 += "<td style='text-align: left;'>" & Dtuser.Rows(0).Item("UserShortName").ToString() & "</td>"
                            Else
                                StrTable1 += "<td>&nbsp;</td>"
                            End If
                        Else
                            StrTable1 += "<td>&nbsp;</td>"
                        End If
                        StrTable1 &= "</tr>"


                    Next


                    StrTable1 &= "</table>"
                    StrTable1 &= "</div>"
                End If


                ' Medication details are appended to the same StrTable1 after the infusion table,
                ' so both land in the single [procedureandTreatment] placeholder with infusions
                ' first. The OpnKey test matches the earlier one, because dtmedication has rows
                ' only when OpnKey is positive.
                If OpnKey > 0 Then
                    sbName.Clear()
                    If dtmedication.Rows.Count > 0 Then

                        StrTable1 &= "<div class='FLM10 LGBorder LGShadow' style='    width: 97.5%;color:black;margin-bottom: 1%;'>"
                        StrTable1 &= "<p class='DisHead' style='margin-bottom: 1%;margin-top:1%;'>Medication Details</p>"
                        StrTable1 &= "<table style='width:100%;'>"
                        StrTable1 &= " <tr>"
                        StrTable1 &= "<th style='text-align: left;' class='TableHead'>Time ordered</th>"
                        StrTable1 &= "<th style='text-align: left;' class='TableHead'>Medication</th>"
                        StrTable1 &= "<th style='text-align: left;' class='TableHead'>Dose</th>"
                        StrTable1 &= "<th style='text-align: left;' class='TableHead'>Unit</th>"
                        StrTable1 &= "<th style='text-align: left;' class='TableHead'>Route</th>"
                        StrTable1 &= "<th style='text-align: left;' class='TableHead'>Ordered by</th>"
                        StrTable1 &= "<th style='text-align: left;' class='TableHead'>Time given</th>"
                        StrTable1 &= "<th style='text-align: left;' class='TableHead'>Given by</th>"
                        StrTable1 &= "<th style='text-align: left;' class='TableHead'>Reviewed by</th>"
                        StrTable1 &= "</tr>"


                        ' Each medication row produces nine cells matching the nine headers, with
                        ' a non-breaking-space cell for any null column.
                        For Each datRows As DataRow In dtmedication.Rows

                            StrTable1 &= "<tr>"
                            If Not IsDBNull(datRows.Item("EditTime")) Then
                                ' EditTime is formatted with the invariant culture as "dd/MM/yyyy
                                ' HH:mm:ss", so the output does not depend on the server's
                                ' regional settings.
                                StrTable1 += "<td style='text-align: left;'>" & CDate(datRows.Item("EditTime")).ToString("dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "</td>"
                            Else
                                StrTable1 += "<td>&nbsp;</td>"

                            End If

                            If Not IsDBNull(datRows.Item("FullMedicineName")) Then
                                ' Proper-casing rewrites the stored name word by word. For
                                ' example, "PARACETAMOL 500MG TAB" becomes "Paracetamol 500mg
                                ' Tab". The ordering doctor's name below is treated the same way.
                                StrTable1 += "<td style='text-align: left;'>" & StrConv(datRows.Item("FullMedicineName").ToString(), VbStrConv.ProperCase) & "</td>"

                            Else
                                StrTable1 += "<td>&nbsp;</td>"

                            End If
                            If Not IsDBNull(datRows.Item("Dosage")) Then
                                StrTable1 += "<td style='text-align: left;'>" & datRows.Item("Dosage").ToString() & "</td>"

                            Else
                                StrTable1 += "<td>&nbsp;</td>"

                            End If

                            If Not IsDBNull(datRows.Item("UOM")) Then
                                StrTable1 += "<td style='text-align: left;'>" & datRows.Item("UOM").ToString() & "</td>"

                            Else
                                StrTable1 += "<td>&nbsp;</td>"

                            End If

                            If Not IsDBNull(datRows.Item("Route")) Then
                                StrTable1 += "<td style='text-align: left;'>" & datRows.Item("Route").ToString() & "</td>"

                            Else
                                StrTable1 += "<td>&nbsp;</td>"

                            End If

                            If Not IsDBNull(datRows.Item("OrderedDoc")) Then
                                StrTable1 += "<td style='text-align: left;'>" & StrConv(datRows.Item("OrderedDoc").ToString(), VbStrConv.ProperCase) & "</td>"

                            Else
                                StrTable1 += "<td>&nbsp;</td>"

                            End If
                            ' GivenTime is concatenated without explicit formatting, so its text
                            ' follows the default conversion of whatever type the column holds.
                            If Not IsDBNull(datRows.Item("GivenTime")) Then
                                StrTable1 += "<td style='text-align: left;'>" & datRows.Item("GivenTime") & "</td>"

                            Else
                                StrTable1 += "<td>&nbsp;</td>"

                            End If
                            Dim ObjUser As New UserProfileBLL
                            Dim Dtuser As New DataTable

                            ' This is the same user-code lookup as in the infusion table,
                            ' resolving the administering and reviewing users to their short
                            ' names.
                            If Not IsDBNull(datRows.Item("GivenBy")) Then
                                Dtuser = ObjUser.GetDatatable("A.US_CODE = '" & datRows.Item("GivenBy").Trim().Replace("'", "''") & "'")
                                If Dtuser.Rows.Count > 0 Then
                                    StrTable1 += "<td style='text-align: left;'>" & Dtuser.Rows(0).Item("UserShortName").ToString() & "</td>"
                                Else
                                    StrTable1 += "<td>&nbsp;</td>"

                                End If
                            Else
                                StrTable1 += "<td>&nbsp;</td>"
                            End If
                            If Not IsDBNull(datRows.Item("CheckedBy")) Then
                                Dtuser = ObjUser.GetDatatable("A.US_CODE = '" & datRows.Item("CheckedBy").Trim().Replace("'", "''") & "'")
                                If Dtuser.Rows.Count > 0 Then
                                    StrTable1 += "<td style='text-align: left;'>" & Dtuser.Rows(0).Item("UserShortName").ToString() & "</td>"
                                Else
                                    StrTable1 += "<td>&nbsp;</td>"
                                End If
                            Else
                                StrTable1 += "<td>&nbsp;</td>"

                            End If
                            StrTable1 &= "</tr>"


                        Next

                        StrTable1 &= "</table>"
                        StrTable1 &= "</div>"
                    End If
                End If 'OpnKey > 0
                ' StrTable1 is empty when neither section was built, so the placeholder is cleared
                ' rather than left as bracket text.
                If StrTable1 <> String.Empty Then

                    strHtml = strHtml.Replace("[procedureandTreatment]", StrTable1)
                Else
                    strHtml = strHtml.Replace("[procedureandTreatment]", "")
                End If
                ' The print timestamp uses a 12-hour clock with AM/PM, unlike the 24-hour dates
                ' elsewhere in the document. For example, 14:05:09 prints as "02:05:09 PM".
                strHtml = strHtml.Replace("[Printdate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))

                Dim strb As New StringBuilder()
                Dim objSignature As New CANewRegistrationBLL
                Dim dtDropSign As New DataTable
                Dim dtRefDr As New DataTable

                Dim dttemp As New DataTable
                Dim valStatus As String = "N"
                ' The signature block is built only when DoCode is present in the request. All
                ' doctors are loaded and filtered in memory to DO_CODE equal to DoCode, with
                ' quotes doubled for the filter literal. If no doctor matches, dtRefDr stays empty
                ' and [DrSignature] becomes an empty string.
                dtDropSign = objSignature.GetDoctors("", "")
                If Not IsNothing(Request("DoCode")) Then

                    If dtDropSign.Rows.Count > 0 Then
                        If dtDropSign.Select("DO_CODE='" & Request("DoCode").Replace("'", "''") & "'").Count > 0 Then
                            dtRefDr = dtDropSign.Select("DO_CODE='" & Request("DoCode").Replace("'", "''") & "'").CopyToDataTable()
                        End If

                    End If
                    ' ODC_SIGNAUTH decides whether the signature image is shown. "Y" adds the
                    ' image beneath the name and qualification. Any other value, or DBNull, prints
                    ' the name and qualification only.
                    If Not IsDBNull(valDischargeSummary.Rows(0)("ODC_SIGNAUTH")) AndAlso valDischargeSummary.Rows(0)("ODC_SIGNAUTH") = "Y" Then
                        valStatus = "Y"
                    Else
                        valStatus = "N"
                    End If
                    If dtRefDr.Rows.Count > 0 Then
                        If valStatus = "Y" Then
                            strb.AppendLine("<div style='width:48%;margin-bottom: 38px;display: inline-block;margin-top: 26px;'><span style='font-weight: bold;font-size: 12px;'>Dr. " & dtRefDr.Rows(0)("DOC_NAME").ToString() & "</span>")
                            If Not IsDBNull(dtRefDr.Rows(0)("doc_qual")) Then
                                strb.AppendLine("<br /><span style='font-weight: bold;font-size: 12px;' class='DSApprovedDes'> " & dtRefDr.Rows(0)("doc_qual") & "</span>")
                            End If
                            ' DoCode is URL-encoded for the query string and then HTML-encoded
                            ' because it sits inside an attribute. The image bytes come from
                            ' AjaxRequest.aspx using the EMR-GetDocSignature request type.
                            strb.AppendLine("<br /><img SRC='../AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=" & Server.HtmlEncode(HttpUtility.UrlEncode(Request("DoCode"))) & "'>")
                            strb.AppendLine("</div>")
                        Else
                            strb.AppendLine("<div style='width:48%;margin-bottom: 38px;display: inline-block;margin-top: 26px;'><span style='font-weight: bold;font-size: 12px;'>Dr. " & dtRefDr.Rows(0)("DOC_NAME").ToString() & "</span>")
                            If Not IsDBNull(dtRefDr.Rows(0)("doc_qual")) Then
                                strb.AppendLine("<br /><span style='font-weight: bold;font-size: 12px;' class='DSApprovedDes'> " & dtRefDr.Rows(0)("doc_qual") & "</span>")
                            End If
                            strb.AppendLine("</div>")
                        End If
                    End If
                End If
                strHtml = strHtml.Replace("[DrSignature]", strb.ToString())

                ' The hospital phone number and name are keyed by the session's hospital code.
                ' Each is blanked individually when null, and both are blanked when no row comes
                ' back.
                Dim Hosdata As DataTable = objCareDeskBLL.GetEmergencyPhno(Session("HoCode"))
                If Hosdata.Rows.Count > 0 Then
                    If Not IsDBNull(Hosdata.Rows(0)("PHNO")) Then
                        strHtml = strHtml.Replace("[phoneNumber]", Hosdata.Rows(0)("PHNO"))
                    Else
                        strHtml = strHtml.Replace("[phoneNumber]", "")
                    End If
                    If Not IsDBNull(Hosdata.Rows(0)("MHC_DESC")) Then

                        strHtml = strHtml.Replace("[Hospital]", Hosdata.Rows(0)("MHC_DESC"))
                    Else
                        strHtml = strHtml.Replace("[Hospital]", "")
                    End If
                Else
                    strHtml = strHtml.Replace("[phoneNumber]", "")
                    strHtml = strHtml.Replace("[Hospital]", "")
                End If
            Else

                ' The empty-summary branch still fills the hospital contact details the same way,
                ' so the printed page keeps its header information.
                Dim dtHospData As DataTable = objCareDeskBLL.GetEmergencyPhno(Session("HoCode"))
                If dtHospData.Rows.Count > 0 Then
                    If Not IsDBNull(dtHospData.Rows(0)("PHNO")) Then
                        strHtml = strHtml.Replace("[phoneNumber]", dtHospData.Rows(0)("PHNO"))
                    Else
                        strHtml = strHtml.Replace("[phoneNumber]", "")
                    End If
                    If Not IsDBNull(dtHospData.Rows(0)("MHC_DESC")) Then

                        strHtml = strHtml.Replace("[Hospital]", dtHospData.Rows(0)("MHC_DESC"))
                    Else
                        strHtml = strHtml.Replace("[Hospital]", "")
                    End If
                Else
                    strHtml = strHtml.Replace("[phoneNumber]", "")
                    strHtml = strHtml.Replace("[Hospital]", "")
                End If
                ' Every content placeholder is blanked so no bracket text survives. Every section
                ' row is hidden, including [trfollow], [Discharge] and [Dischargedata], which the
                ' filled branch never touches.
                strHtml = strHtml.Replace("[Arrivaldate]", "")
                strHtml = strHtml.Replace("[DateOfAdmission]", "")
                strHtml = strHtml.Replace("[Discahrgedate]", "")
                strHtml = strHtml.Replace("[ReasonOfAdmission]", "")
                strHtml = strHtml.Replace("[CoMorbid]", "")
                strHtml = strHtml.Replace("[Diagnosis]", "")
                strHtml = strHtml.Replace("[SignificantFindings]", "")
                strHtml = strHtml.Replace("[DiagnosisName]", "")
                strHtml = strHtml.Replace("[procedureandTreatmentName]", "")
                strHtml = strHtml.Replace("[procedureandTreatment]", "")
                strHtml = strHtml.Replace("[ConditiononDischarge]", "")
                strHtml = strHtml.Replace("[otherInstructions]", "")
                strHtml = strHtml.Replace("[followup]", "")
                strHtml = strHtml.Replace("[InsOnMed]", "")
                strHtml = strHtml.Replace("[InsOnDiet]", "")
                strHtml = strHtml.Replace("[HomeCareIns]", "")
                strHtml = strHtml.Replace("[ModeOfTrans]", "")
                strHtml = strHtml.Replace("[others]", "")

                strHtml = strHtml.Replace("[DrSignature]", "")
                strHtml = strHtml.Replace("[Printdate]", "")
                strHtml = strHtml.Replace("[tradmname]", "display:none;")
                strHtml = strHtml.Replace("[tradmdata]", "display:none;")
                strHtml = strHtml.Replace("[trcomorbid]", "display:none;")
                strHtml = strHtml.Replace("[trcomorbiddata]", "display:none;")
                strHtml = strHtml.Replace("[trsignificant]", "display:none;")
                strHtml = strHtml.Replace("[trsignificantname]", "display:none;")
                strHtml = strHtml.Replace("[trcondition]", "display:none;")
                strHtml = strHtml.Replace("[trconditionname]", "display:none;")
                strHtml = strHtml.Replace("[trdiagnosis]", "display:none;")
                strHtml = strHtml.Replace("[trdiagnosisdata]", "display:none;")
                strHtml = strHtml.Replace("[trProtreat]", "display:none;")
                strHtml = strHtml.Replace("[trProTreatName]", "display:none;")
                strHtml = strHtml.Replace("[trfollow]", "display:none;")
                strHtml = strHtml.Replace("[Discharge]", "display:none;")
                strHtml = strHtml.Replace("[Dischargedata]", "display:none;")
                strHtml = strHtml.Replace("[trotherInstructions]", "display:none;")
                strHtml = strHtml.Replace("[trotherInstructionsdata]", "display:none;")

            End If
            ' The filled template is assigned as raw inner HTML. This line is reached only when
            ' nothing above threw.
            PrintAreaDiv.InnerHtml = strHtml
        Catch e As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL. The exception is not rethrown, so the page still renders, just without the
            ' summary.
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + e.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, e, "", "")
        End Try
    End Sub

End Class
