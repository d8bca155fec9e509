Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core

Partial Class EMR_PrintPreview
    Inherits System.Web.UI.Page

#Region "Pre-Discharge Summary"

    Public Function LoadPreDischargeSummary()
        Dim objClinicalSummaryBLL As New ClinicalSummaryBLL
        Dim dtSummaryFields As DataTable
        Dim strTemplate As String
        Dim objGenFunction As New GenFunction
        dtSummaryFields = New DataTable
        Dim objIPConsultBLL As IPConsultBLL
        Dim objIPConsultDto As IPConsultDto
        Dim invBLL As IPInvestigationBLL
        Dim ipPresBLL As IPPrescriptionBLL
        Dim dtCS As New DataTable
        strTemplate = ""
        Dim strClinicalSummary As System.Text.StringBuilder
        Dim objGenFunc As GenFunction
        Dim objFileReader As StreamReader
        strClinicalSummary = New System.Text.StringBuilder
        Dim CvSlno As String = ""
        ipPresBLL = New IPPrescriptionBLL
        objIPConsultDto = New IPConsultDto
        objIPConsultBLL = New IPConsultBLL
        invBLL = New IPInvestigationBLL
        Dim nCtr As Integer = 0
        objGenFunc = New GenFunction

        Try
            ' The title is set before anything else that can fail, so it stays on the page even if
            ' a later step throws and the summary body is never filled.
            spTitle.InnerText = "Pre-Discharge Summary"
            Dim TemplatePath As String
            ' Templates are read from the "html" folder under the site root.
            TemplatePath = Server.MapPath("~") & "\html\"
            Dim templateFile As FileInfo = New FileInfo(TemplatePath & "PreDischargeSummaryPreview.html")
            objFileReader = templateFile.OpenText()
            ' The whole template is HTML-decoded before any placeholder is replaced, so the
            ' bracketed tokens are matched in their decoded form.
            strTemplate = Server.HtmlDecode(objFileReader.ReadToEnd())
            objFileReader.Close()
            objGenFunc.HospitalInformation(strTemplate, "")

            PatientDetails(strTemplate)
            Dim docResult As DoctorDto = New DoctorDto
            Dim bizDoc As DoctorBLL = New DoctorBLL()
            Dim crt As Criteria = New Criteria()

            Dim opnDate As DateTime = DateTime.Now
            ' The consultation is looked up from the IPNo, pt_no and DoCode query values, with the
            ' current time as the date argument. Its OpnKey is later used to choose where the
            ' advice prescription comes from.
            objIPConsultDto = objIPConsultBLL.GetIPConsultation(Request("IPNo"), Request("pt_no"), Request("DoCode"), opnDate, "", "", DateTime.MinValue)

            Dim ipAdmissDetls As DataTable

            ipAdmissDetls = objIPConsultBLL.Get_IPAdmissDetails(Request("IPNo"))
            crt.Add("DoCode", "=", Request("DoCode"), "")
            hidOpnKey.Value = objIPConsultDto.OpnKey
            ' Only the first matching doctor is used. If none is found, indexing the empty result
            ' throws, the Catch logs it, and PrintAreaDiv is left without the summary.
            docResult = bizDoc.Retrieve(crt)(0)

            ' Doctor fields are HTML-encoded before they go into the template, because the
            ' template is later assigned as raw inner HTML.
            strTemplate = strTemplate.Replace("[DoctorName]", Server.HtmlEncode(docResult.DocName.ToString()))
            strTemplate = strTemplate.Replace("[DocQualification]", Server.HtmlEncode(docResult.DocQualification.ToString()))
            strTemplate = strTemplate.Replace("[Speciality]", Server.HtmlEncode(docResult.Speciality.ToString()))

            Dim queryWriter = New IO.StringWriter()
            Dim htmlWriter = New HtmlTextWriter(queryWriter)

            dtSummaryFields.Clear()
            ' An empty or absent CvSlno falls back to TrSlno, because VB treats Nothing as equal
            ' to "". For example, CvSlno missing and TrSlno "12" gives CvSlno "12".
            If Request("CvSlno") <> "" Then
                CvSlno = Request("CvSlno")
            Else
                CvSlno = Request("TrSlno")
            End If

            ' Each row of the field template names a column of the clinical summary row in
            ' DTC_PREDISDBCOULMNNAME and its printed label in DTC_DISPLAYDESC. The labels drive
            ' which columns appear and in what order.
            dtSummaryFields = objClinicalSummaryBLL.ClinicalSummaryTemplate()
            dtCS = objClinicalSummaryBLL.GetClinicalSummary(Request("IPNo"), Request("DoCode"), Request("pt_no"), CvSlno, Request("OpnKey"))

            nCtr = dtSummaryFields.Rows.Count
            ' When there are template rows but the clinical summary query returns no rows, the
            ' table tags are still written with no rows between them.
            If Not dtSummaryFields Is Nothing AndAlso dtSummaryFields.Rows.Count > 0 Then
                strClinicalSummary.AppendLine("<table class='TableData' style='width:100%;'>")
                For kIndex As Integer = 0 To dtSummaryFields.Rows.Count - 1
                    If dtCS.Rows.Count > 0 Then
                        ' Only the first clinical summary row is read. A field whose column is
                        ' DBNull is skipped entirely, so no empty label lines are printed. Labels
                        ' are written unencoded, while values are encoded and trimmed.
                        If Not IsDBNull(dtCS.Rows(0)(dtSummaryFields.Rows(kIndex)("DTC_PREDISDBCOULMNNAME"))) Then
                            strClinicalSummary.AppendLine("<tr>")
                            strClinicalSummary.AppendLine("<td style='font-weight: bold;width: 36%;'>" & dtSummaryFields.Rows(kIndex).Item("DTC_DISPLAYDESC") & "</td>")
                            strClinicalSummary.AppendLine("<td>: " & Server.HtmlEncode(dtCS.Rows(0)(dtSummaryFields.Rows(kIndex)("DTC_PREDISDBCOULMNNAME")).ToString.Trim) & "</td>")
                            strClinicalSummary.AppendLine("</tr>")
                        End If
                    End If
                Next
                strClinicalSummary.AppendLine("</table>")
            End If
            ' The placeholder is always replaced, with an empty string when no summary fields
            ' exist, so the raw token never reaches the page.
            strTemplate = strTemplate.Replace("[ClinicalSummary]", strClinicalSummary.ToString)
            ' One StringBuilder is reused for every section, so it must be cleared after each
            ' Replace or the next section would repeat the previous HTML.
            strClinicalSummary.Clear()
            Dim dtSurgery As New DataTable
            ' Each surgery row produces one block. The date line appears only when OT_DATE is not
            ' null. The procedure, findings, description and post-operative diagnosis lines are
            ' always written, with an empty value cell when the column is DBNull.
            dtSurgery = objClinicalSummaryBLL.GetSurgeryDetails(Request("IPNo"), Request("pt_no"), Request("DoCode"), "", DateTime.MinValue)
            If dtSurgery.Rows.Count > 0 Then
                strClinicalSummary.AppendLine("<table class='TableData' style='width:100%;'>")
                For Each dr As DataRow In dtSurgery.Rows
                    Dim strOPDate As String
                    If Not IsDBNull(dr("OT_DATE")) Then
                        ' The format gives a day/month/year date followed by 12-hour time with an
                        ' AM/PM marker.
                        strOPDate = CDate(dr("OT_DATE")).ToString("dd/MM/yyyy hh:mm:ss tt")
                        strClinicalSummary.AppendLine("<tr>")
                        strClinicalSummary.AppendLine("<td style='font-weight: bold;width: 36%;'>Surgery Date</td>")
                        strClinicalSummary.AppendLine("<td>: " & strOPDate & "</td>")
                        strClinicalSummary.AppendLine("</tr>")
                    End If
                    strClinicalSummary.AppendLine("<tr>")
                    strClinicalSummary.AppendLine("<td style='font-weight: bold;width: 36%;'>Procedure Name</td>")
                    If Not IsDBNull(dr("SP_NAME")) Then
                        strClinicalSummary.AppendLine("<td>: " & Server.HtmlEncode(Convert.ToString(dr("SP_NAME"))) & "</td>")
                    Else
                        strClinicalSummary.AppendLine("<td>: </td>")
                    End If
                    strClinicalSummary.AppendLine("</tr>")

                    strClinicalSummary.AppendLine("<tr>")
                    strClinicalSummary.AppendLine("<td style='font-weight: bold;width: 36%;'>Operative Findings</td>")
                    If Not IsDBNull(dr("OPER_FINDINGS")) Then
                        strClinicalSummary.AppendLine("<td>: " & Server.HtmlEncode(Convert.ToString(dr("OPER_FINDINGS"))) & "</td>")
                    Else
                        strClinicalSummary.AppendLine("<td>: </td>")
                    End If
                    strClinicalSummary.AppendLine("</tr>")

                    strClinicalSummary.AppendLine("<tr>")
                    strClinicalSummary.AppendLine("<td style='font-weight: bold;width: 36%;'>Description</td>")
                    If Not IsDBNull(dr("DESC_PROC")) Then
                        strClinicalSummary.AppendLine("<td>: " & Server.HtmlEncode(Convert.ToString(dr("DESC_PROC"))) & "</td>")
                    Else
                        strClinicalSummary.AppendLine("<td>: </td>")
                    End If
                    strClinicalSummary.AppendLine("</tr>")
                    strClinicalSummary.AppendLine("<tr>")
                    strClinicalSummary.AppendLine("<td style='font-weight: bold;width: 36%;'>Post Operative Diagnosis</td>")
                    If Not IsDBNull(dr("POSTOPER")) Then
                        strClinicalSummary.AppendLine("<td>: " & Server.HtmlEncode(Convert.ToString(dr("POSTOPER"))) & "</td>")
                    Else
                        strClinicalSummary.AppendLine("<td>: </td>")
                    End If
                    strClinicalSummary.AppendLine("</tr>")
                Next
                strClinicalSummary.AppendLine("</table>")
                ' The caption and its content are replaced together, so when there are no
                ' surgeries the "Surgery Details" heading disappears along with the empty table.
                strTemplate = strTemplate.Replace("[SurgeryDetailsCaption]", "Surgery Details")
                strTemplate = strTemplate.Replace("[SurgeryDetails]", strClinicalSummary.ToString)
            Else
                strTemplate = strTemplate.Replace("[SurgeryDetailsCaption]", String.Empty)
                strTemplate = strTemplate.Replace("[SurgeryDetails]", String.Empty)
            End If
            strClinicalSummary.Clear()


            Dim dtPres As New DataTable
            ' A positive OpnKey first loads that consultation's prescription. Only a non-Nothing
            ' result with zero rows falls back to the previous prescription. An OpnKey of zero or
            ' less goes straight to the previous prescription.
            If objIPConsultDto.OpnKey > 0 Then
                dtPres = ipPresBLL.LoadPrescription(objIPConsultDto.OpnKey, "", Request("CvSlno"), Request("TrSlno"), "", "N", "N")
                If dtPres IsNot Nothing AndAlso dtPres.Rows.Count = 0 Then
                    dtPres = ipPresBLL.LoadPreviousPrescription(Request("pt_no"), Request("Docode"), 0, Request("IpNo"), False)
                End If
            Else
                dtPres = ipPresBLL.LoadPreviousPrescription(Request("pt_no"), Request("Docode"), 0, Request("IpNo"), False)
            End If

            If dtPres.Rows.Count > 0 Then
                strTemplate = strTemplate.Replace("[AdviceCaption]", "Advice")
                strClinicalSummary.AppendLine("<table class='TableData' style='width:100%;'>")
                strClinicalSummary.AppendLine("<tr>")
                strClinicalSummary.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Sl.No</td>")
                strClinicalSummary.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Medicine Name</td>")
                strClinicalSummary.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Dosage</td>")
                strClinicalSummary.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Days</td>")
                strClinicalSummary.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Qty</td>")
                strClinicalSummary.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Status</td>")
                strClinicalSummary.AppendLine("</tr>")
                ' The serial column counts printed rows from 1.
                Dim nChk = 1
                For Each dr As DataRow In dtPres.Rows
                    strClinicalSummary.AppendLine("<tr>")
                    strClinicalSummary.AppendLine("<td>" & nChk & "</td>")
                    strClinicalSummary.AppendLine("<td> " & Server.HtmlEncode(Convert.ToString(dr("MedicineName"))) & "</td>")
                    strClinicalSummary.AppendLine("<td> " & Server.HtmlEncode(Convert.ToString(dr("Frequency"))) & "</td>")
                    strClinicalSummary.AppendLine("<td> " & Server.HtmlEncode(Convert.ToString(dr("Period"))) & "</td>")
                    strClinicalSummary.AppendLine("<td> " & Server.HtmlEncode(Convert.ToString(dr("Total_Qty"))) & "</td>")
                    Dim strStatus As String = ""
                    ' The status code is compared against enumStatus members. A DBNull status, or
                    ' a value matching none of the five listed members, prints an empty cell.
                    If Not IsDBNull(dr("Status")) Then
                        If dr("Status") = enumStatus.Continue Then
                            strStatus = "Continue"
                        ElseIf dr("Status") = enumStatus.Stop Then
                            strStatus = "Stop"
                        ElseIf dr("Status") = enumStatus.StopAfterCourse Then
                            strStatus = "Stop After Course"
                        ElseIf dr("Status") = enumStatus.StatAndContinue Then
                            strStatus = "Stat & Continue"
                        ElseIf dr("Status") = enumStatus.Stat Then
                            strStatus = "Stat"
                        Else
                            strStatus = ""
                        End If
                    End If
                    strClinicalSummary.AppendLine("<td> " & strStatus & "</td>")
                    strClinicalSummary.AppendLine("</tr>")
                    nChk = nChk + 1
                Next
                strClinicalSummary.AppendLine("</table>")
                strTemplate = strTemplate.Replace("[Advice]", strClinicalSummary.ToString)
            Else
                strTemplate = strTemplate.Replace("[AdviceCaption]", String.Empty)
                strTemplate = strTemplate.Replace("[Advice]", String.Empty)
            End If

            ' The "Other Advices" caption and text are written only when the consultation's
            ' other-advice text is non-empty. The text is encoded before insertion.
            If (Not IsDBNull(objIPConsultDto.IPOthrAdvice)) AndAlso (objIPConsultDto.IPOthrAdvice <> "") Then
                strTemplate = strTemplate.Replace("[OtherAdvicecaption]", "Other Advices")
                strTemplate = strTemplate.Replace("[OtherAdvice]", Server.HtmlEncode(Convert.ToString(objIPConsultDto.IPOthrAdvice)))
            Else
                strTemplate = strTemplate.Replace("[OtherAdvicecaption]", String.Empty)
                strTemplate = strTemplate.Replace("[OtherAdvice]", String.Empty)
            End If

            ' PrintAreaDiv is filled only when every step above succeeded. Any exception skips
            ' this assignment.
            PrintAreaDiv.InnerHtml = strTemplate
        Catch ex As Exception
            ' The method name, message and raw request URL are logged, and the exception is not
            ' rethrown, so the caller sees no error.
            objGenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Function

#End Region
    ''' <summary>
    ''' The sort button reruns LoadIPInvestigations on postback.
    ''' </summary>
    Protected Sub btSort_ServerClick(sender As Object, e As EventArgs) Handles btSort.ServerClick
        LoadIPInvestigations()
    End Sub
    ''' <summary>
    ''' Builds HTML for the first scan result row only: an optional remarks box, group and test
    ''' titles, the scan date, the result body and an optional impression. Returns an empty string
    ''' when nothing matches or on error.
    ''' </summary>
    Private Function LoadRadiology() As String
        Dim objBLL As LabResultBLL = New LabResultBLL()
        Dim genFun As New GenFunction
        Dim resultdataTable As New DataTable
        Dim strItem As New Text.StringBuilder
        Dim fDate As Date
        Dim rDate As Date
        Dim screenName As String = ""
        Dim converted As String = ""
        Dim dtValidationRules As New DataTable
        Dim objhosBLL As New HospitalBLL
        Dim strRtfText As String = ""
        Try
            Dim iNoteNo As String = ""
            ' PdCode is passed as a filter only on the date-range search, not on the bill-number
            ' search.
            If Not IsNothing(Request("PdCode")) Then
                iNoteNo = Request("PdCode")
            End If
            ' VB's And binds tighter than Or, so the search runs when both Fdate and Tdate are
            ' non-empty, or when BillNo is non-empty. Otherwise resultdataTable stays empty and
            ' the method returns "".
            If Not Request("Fdate") = "" And Not Request("Tdate") = "" Or Len(Request("BillNo")) > 0 Then
                ' The Boolean results of both ConvertToDate calls are not acted on. Whatever fDate
                ' and rDate hold after the calls is passed to the date-range search.
                If genFun.ConvertToDate(Request("Fdate"), fDate, "dd/MM/yyyy") = True Then
                End If
                If genFun.ConvertToDate(Request("Tdate"), rDate, "dd/MM/yyyy") = True Then
                End If
                ' A bill number takes priority: the date range is passed as Date.MinValue, and the
                ' search uses the bill number and Serial instead.
                If Len(Request("BillNo")) > 0 Then
                    resultdataTable = objBLL.GetScanResult(Request("PT_NO"), Date.MinValue, Date.MinValue, Request("BillNo").Trim, Request("Serial"), "", Request("DoCode"), "", 0, "", 0)
                Else
                    resultdataTable = objBLL.GetScanResult(Request("PT_NO"), fDate, rDate, "", "", iNoteNo, Request("DoCode"), "", 0, "", 0)
                End If
            End If

            If resultdataTable.Rows.Count > 0 Then
                ' The remarks box is absolutely positioned on the right. It is emitted only when
                ' at least one of the two remark columns is not null.
                If Not IsDBNull(resultdataTable.Rows(0)("DoctorViewRemarks")) Or Not IsDBNull(resultdataTable.Rows(0)("PatientInformRemarks")) Then
                    strRtfText = strRtfText & "<div style='position:absolute;right:10px; width:50%; float:right;margin-top:-10px'>"
                    If Not IsDBNull(resultdataTable.Rows(0)("DoctorViewRemarks")) Then
                        strRtfText = strRtfText & "    <span class='TLabel'>Doctor Viewed Remarks</span> "
                        strRtfText = strRtfText & "    <span class='TValue'>" & Server.HtmlEncode(Trim(resultdataTable.Rows(0)("DoctorViewRemarks"))) & "</span> "
                    End If
                    If Not IsDBNull(resultdataTable.Rows(0)("PatientInformRemarks")) Then
                        ' The box's opening div has already been appended, so this length is
                        ' always non-zero here. A line break therefore always precedes the
                        ' patient-informed remarks.
                        If strRtfText.Length > 0 Then
                            strRtfText = strRtfText & "<br/>"
                        End If
                        strRtfText = strRtfText & "    <span class='TLabel'>Patient Informed Remarks</span> "
                        strRtfText = strRtfText & "   <span class='TValue'>" & Server.HtmlEncode(Trim(resultdataTable.Rows(0)("PatientInformRemarks"))) & "</span> "
                    End If
                    strRtfText = strRtfText & "</div>"
                End If
                If resultdataTable.Rows.Count > 0 Then
                    strRtfText = strRtfText & "<div class='ProcTitle'><u>" & Server.HtmlEncode(Convert.ToString(resultdataTable.Rows(0)("PGC_DESC"))) & "</u></div><br>"
                    strRtfText = strRtfText & "<div class='ProcTitle'>Test : " & Server.HtmlEncode(Convert.ToString(resultdataTable.Rows(0)("PDC_DESC"))) & "</div><br />"

                    strRtfText = strRtfText & "<div class='Radiology'><div class='DateClass'>Scan Date :" & genFun.GetDateString(resultdataTable.Rows(0)("SCAN_DATE"), "dd/MM/yyyy") & "</div></div>"
                    ' A RESULTFORMATINHTML value of "Y" renders SCANDATA as stored HTML. Any other
                    ' value treats it as RTF and converts it to text.
                    If resultdataTable.Rows(0)("RESULTFORMATINHTML") = "Y" Then

                        strRtfText = strRtfText & GetRadiologyResultHtml(resultdataTable.Rows(0)("SCANDATA"), False)
                    Else

                        strRtfText = strRtfText & ConvertRtfToText(resultdataTable.Rows(0)("SCANDATA"), True, True)
                    End If
                    If Not IsDBNull(resultdataTable.Rows(0)("impression")) Then
                        strRtfText = strRtfText & "<div class='ProcTitle'><b>Impression</b> </div>"

                        ' The impression uses the same format flag as the main result, so both
                        ' parts are rendered the same way.
                        If resultdataTable.Rows(0)("RESULTFORMATINHTML") = "Y" Then
                            strRtfText = strRtfText & "<div class='ProcTitle'>" & GetRadiologyResultHtml(resultdataTable.Rows(0)("impression"), False) & "</div><br>"
                        Else
                            strRtfText = strRtfText & "<div class='ProcTitle'>" & ConvertRtfToText(resultdataTable.Rows(0)("impression"), True, True) & "</div><br>"
                        End If
                    End If

                End If
            End If
            Return strRtfText
        Catch ex As Exception
            genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            ' After logging, a client-side error dialog is queued through RunScript, and an empty
            ' string is returned so the caller can still append it.
            RunScript("ShowError('Error','Failed to Load Previous Visits.');", False)
            Return ""
        End Try
    End Function

End Class
