' Builds the printable physiotherapy note for the preview page. It loads an HTML template from the
' site's html folder, fills the patient, hospital and doctor placeholders, and then builds a
' diagnosis and treatment table followed by a results table grouped by date, which replaces the
' [Details] marker. Query string values drive all of it: PT_NO, Mhcode, Docode, ReqDoCode,
' PhysioCode and PhyClose. PhyClose chooses between two nearly identical result layouts. The
' finished markup is written to PrintAreaDiv, and any exception is logged instead, which leaves
' that div unchanged.
Imports System.Data
Imports System.IO
Imports Cylaza.Sysatro.PdfGenerator
Imports System.Text
Imports System.Web.UI

Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Core.[Enum]
Imports Cylaza.Sysatro.CAS.Core.Utilities
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Web.UI.HtmlControls
Imports System.Linq

Partial Class EMR_PrintPreview
    Inherits System.Web.UI.Page


#Region "  Physiotherapy "

    ''' <summary>
    ''' Work happens in a fixed order: template text first, then placeholder replacement, then the
    ''' generated blocks in sbPhysiotherapy, which are merged into the template only at the end.
    ''' Every step runs inside one Try, so a failure at any point skips the final assignment to
    ''' PrintAreaDiv.
    ''' </summary>
    Private Sub LoadPhysiotherapyResult()
        Dim txtHtml As String = ""
        Dim gen As New GenFunction
        Dim objGen As New GenFunction
        Dim dtPatientDetails As New DataTable
        Dim clsPatientBll As New PatientBLL
        Dim dtPhysiotherapy As New DataTable
        Dim clsPhysiotherapyBll As New PhysiotherapyBLL
        Dim sbPhysiotherapy As New StringBuilder
        Dim dtPhysiotherapyDiagnosis As New DataTable
        Dim tabno As String = ""
        Dim clsHospitalBll As New HospitalBLL
        Dim clsVitalsBll As New VitalsBLL
        Dim strTreatment As String = String.Empty
        Dim nullCount As Integer


        ' Set to 1 when every result row has all four display fields null. It is checked only
        ' after the result loop, to add the "No data available." cell.
        Dim allNull As Integer = 0
        Try
            Dim dtPhysiotherapyResult As New DataTable
            Dim ResultClosing As New StringBuilder
            Dim intRowHasData As Integer = 0

            ' The patient lookup is used here only to decide whether hospital details are filled
            ' in. The same variable is later overwritten with the physiotherapy result rows.
            dtPhysiotherapyResult = clsPatientBll.GetPatientById(Request("PT_NO"), "", "", "", "")

            Dim settingsBll As New SettingsBLL()
            Dim _settings As New HospitalSettingsDto()
            _settings = settingsBll.GetHospitalSettings()


            spTitle.InnerText = "Physiotherapy Note Preview"

            ' The template path is built from the application root, so the template must be at
            ' html\PhysiotherapyResult.html under the site root. A missing file throws and ends up
            ' in the Catch.
            Dim filepath As String = Server.MapPath("~") & "\html\"
            Dim fileinfo As FileInfo = New FileInfo(filepath & "PhysiotherapyResult.html")
            Dim reader As StreamReader = fileinfo.OpenText()
            ' The template is HTML-decoded before any replacement. Entities written in the
            ' template file become literal characters, while the values inserted afterwards are
            ' HTML-encoded one by one.
            txtHtml = Server.HtmlDecode(reader.ReadToEnd())
            reader.Close()
            ' Patient placeholders are handled before hospital and doctor placeholders. Each later
            ' step works on the same txtHtml string.
            PatientDetails(txtHtml)
            If dtPhysiotherapyResult.Rows.Count > 0 Then
                gen.HospitalInformation(txtHtml, Request("Mhcode"))
            End If

            Dim objDoctor As New DoctorDto
            Dim doFun As New DoctorBLL

            Dim criteriaDo As New Criteria
            ' In VB, comparing a string with Nothing treats Nothing as an empty string, so a
            ' missing Docode and an empty Docode both skip the doctor block. Its
            ' [DoctorName]-style markers then stay in the output as they are.
            If Request("Docode") <> Nothing Then
                criteriaDo.Add("DoCode", "=", Request("Docode"), "")
                ' Only the first doctor returned for the code is used. Each field is HTML-encoded
                ' before it replaces its marker.
                objDoctor = doFun.Retrieve(criteriaDo)(0)
                txtHtml = txtHtml.Replace("[DoctorName]", Server.HtmlEncode(objDoctor.DocName))
                txtHtml = txtHtml.Replace("[DocQualification]", Server.HtmlEncode(objDoctor.DocQualification))
                txtHtml = txtHtml.Replace("[Speciality]", Server.HtmlEncode(objDoctor.Speciality))

            End If
            Dim DocRequest As New Criteria
            ' Handles the requesting doctor the same way, using ReqDoCode and the [Request...]
            ' markers. objDoctor is reused, so it holds the requesting doctor from here on.
            If Request("ReqDoCode") <> Nothing Then
                DocRequest.Add("DoCode", "=", Request("ReqDoCode"), "")
                objDoctor = doFun.Retrieve(DocRequest)(0)
                txtHtml = txtHtml.Replace("[RequestDoctorName]", Server.HtmlEncode(objDoctor.DocName))
                txtHtml = txtHtml.Replace("[RequestDocQualification]", Server.HtmlEncode(objDoctor.DocQualification))
                txtHtml = txtHtml.Replace("[RequestSpeciality]", Server.HtmlEncode(objDoctor.Speciality))

            End If



            'Header 
            sbPhysiotherapy.AppendLine("<div>")

            ' The main physiotherapy record supplies the treatment text. The diagnosis/treatment
            ' table is produced only when this record exists.
            dtPhysiotherapy = clsPhysiotherapyBll.Physiotherapy(Request("PhysioCode"))


            If dtPhysiotherapy.Rows.Count > 0 Then

                sbPhysiotherapy.AppendLine("<table style='width: 100%;' ><tr>")
                dtPhysiotherapyDiagnosis = clsPhysiotherapyBll.GetPhysioTherapyDiagnosis(Request("PhysioCode"))

                ' Builds the diagnosis text as each description, followed by its remarks in
                ' brackets, with a comma after every row. For example, "Neck pain" with remark
                ' "left" and "Back pain" with no remark give "Neck pain(left),Back pain,". A row
                ' with both fields null still adds a comma.
                If dtPhysiotherapyDiagnosis IsNot Nothing AndAlso dtPhysiotherapyDiagnosis.Rows.Count > 0 Then
                    Dim diag As String = ""

                    For Each diagdrow As DataRow In dtPhysiotherapyDiagnosis.Rows
                        If Not IsDBNull(diagdrow("DIAG_DESC")) Then
                            diag = diag & Server.HtmlEncode(diagdrow("DIAG_DESC").ToString())
                        End If

                        If Not IsDBNull(diagdrow("PDC_REMARKS")) Then
                            diag = diag & "(" & Server.HtmlEncode(diagdrow("PDC_REMARKS").ToString()) & ")"
                        End If
                        diag = diag & ","
                    Next

                    ' The Diagnosis cell is added only when diagnosis rows exist, so the Treatment
                    ' cell can be the only cell in the row.
                    sbPhysiotherapy.AppendLine("<td style='width:50%;vertical-align: top;white-space:normal;'><div style='width:100%;float: left;'><h3 style='color:#000102 !important;padding-top:4px;padding-bottom:4px;background-color:rgba(224,224,224,0.85);'>Diagnosis</h3><div style='color:black;padding-right:8px;word-break: break-word;;white-space:normal;padding-top:5px;'>" & diag & "</div></div></td>")
                End If
                strTreatment = String.Empty

                ' Only the first physiotherapy row's TREATMENT is read. A DBNull value turns into
                ' an empty string through ToString, so the test below leaves out the Treatment
                ' cell for null and empty values alike.
                strTreatment = Server.HtmlEncode(dtPhysiotherapy(0)("TREATMENT").ToString)
                If strTreatment <> "" Then
                    sbPhysiotherapy.AppendLine("<td style='width:50%;vertical-align: top;white-space:normal;'><div style='width:100%;float: left;'><h3 style='color:#000102 !important;padding-top:4px;padding-bottom:4px;background-color:rgba(224,224,224,0.85);'>Treatment</h3><div style='color:black;;padding-right:8px;word-break: break-word;;white-space:normal;padding-top:5px;'>" & strTreatment & "</div></div></td>")

                End If
                sbPhysiotherapy.AppendLine("</tr></table>")
            End If

            'Result 
            dtPhysiotherapyResult = clsPhysiotherapyBll.PhysioTherapyResult(Request("PhysioCode"))

            ' This counts rows whose four display fields are all null. When that count equals the
            ' row count, allNull becomes 1. With 3 rows all empty, 3 = 3 and "No data available."
            ' is added; with 3 rows where one has advice, the count is 2 and no message appears.
            ' An empty table also gives 0 = 0, but both layouts build a table only when rows
            ' exist.
            nullCount = dtPhysiotherapyResult.Select("SESSIONDESC is null and PDC_DESC is null and SRESULT is null and ADVICE is null").Count()

            ' An empty result table also gives 0 = 0 and sets allNull. The flag is only read
            ' inside the blocks that require at least one row, though.
            If dtPhysiotherapyResult.Rows.Count = nullCount Then
                allNull = 1
            End If
            ' PhyClose = "Y" uses the layout where the date heading depends on procedure, note or
            ' advice only. A session label in this layout also appears on the first row of a date
            ' whenever SESSIONDESC is present. Any other value uses the second layout below.
            If Request("PhyClose") = "Y" Then
                If dtPhysiotherapyResult IsNot Nothing AndAlso dtPhysiotherapyResult.Rows.Count > 0 Then
                    sbPhysiotherapy.AppendLine("<table class='TableData CommonTable' style='width:100%;margin-top:15px;'>")
                    sbPhysiotherapy.AppendLine("<tr>")
                    sbPhysiotherapy.AppendLine("<td style='width:20%;background-color:rgba(224,224,224,0.85);font-weight: bold;font-size: 14px;padding-top:2px;padding-bottom:2px;padding-left:2px;'>Date</td>")
                    sbPhysiotherapy.AppendLine("<td style='width:20%;font-weight: bold;font-size: 14px;padding-top:2px;padding-bottom:2px;background-color:rgba(224,224,224,0.85);'>Procedure</div></td>")
                    sbPhysiotherapy.AppendLine("<td style='width:30%;font-weight: bold;font-size: 14px;padding-top:2px;padding-bottom:2px;background-color:rgba(224,224,224,0.85);'>Note</div></td>")
                    sbPhysiotherapy.AppendLine("<td style='width:30%;font-weight: bold;font-size: 14px;padding-top:2px;padding-bottom:2px;background-color:rgba(224,224,224,0.85);'>Advice</div></td>")
                    sbPhysiotherapy.AppendLine("</tr>")

                    ' sbHeader holds the previous row's formatted date and _intPreviousVal holds
                    ' its session code. Grouping compares each row only with the row directly
                    ' before it. Rows with the same date therefore form one group only when they
                    ' are adjacent in the table.
                    Dim sbHeader As String = ""
                    Dim sbvalue As String = ""
                    Dim _intPreviousVal As Integer = 0
                    For i = 0 To dtPhysiotherapyResult.Rows.Count - 1
                        ' intRowHasData is 1 only for a row with at least one of the four
                        ' fields, and it is reset to 0 after that row. Placeholder cells are
                        ' emitted only when it is 1, so an all-null row becomes an empty table row
                        ' instead of four blank cells.
                        If Not IsDBNull(dtPhysiotherapyResult(i).Item("PDC_DESC")) Or Not IsDBNull(dtPhysiotherapyResult(i).Item("SRESULT")) Or Not IsDBNull(dtPhysiotherapyResult(i).Item("ADVICE")) Or Not IsDBNull(dtPhysiotherapyResult(i).Item("SESSIONDESC")) Then
                            intRowHasData = 1
                        End If
                        ' The date is formatted as dd/MM/yyyy with the invariant culture, so two
                        ' rows on the same day but at different times fall in the same group. A
                        ' null PHY_RESULTDATE makes CDate throw, which ends the whole method in
                        ' the Catch.
                        sbvalue = CDate(dtPhysiotherapyResult.Rows(i)("PHY_RESULTDATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                        ' The date heading row is written only when the date changes and the row
                        ' has a procedure, note or advice. A row that has only a session
                        ' description never starts a heading here.
                        If Not IsDBNull(dtPhysiotherapyResult(i).Item("PDC_DESC")) Or Not IsDBNull(dtPhysiotherapyResult(i).Item("SRESULT")) Or Not IsDBNull(dtPhysiotherapyResult(i).Item("ADVICE")) Then
                            If sbHeader <> sbvalue Then
                                sbPhysiotherapy.AppendLine("<tr>")
                                sbPhysiotherapy.AppendLine("<td colspan='4' style='width:20%;background-color:rgba(238,231,231,0.25);'> <h3 style='color:#000000;background:rgba(204,204,204,0.85);display:inline-block;padding: 5px 30px;border-radius: 0px 25px 25px 0px;'>" & CDate(dtPhysiotherapyResult.Rows(i)("PHY_RESULTDATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</h3></td>")
                                sbPhysiotherapy.AppendLine("</tr>")
                            End If
                        End If


                        sbPhysiotherapy.AppendLine("<tr>")
                        ' On the first row of a new date, the session label is shown whenever
                        ' SESSIONDESC is present. The sessioncode test inside the Or adds nothing
                        ' beyond that SESSIONDESC check.
                        If sbHeader <> sbvalue Then
                            If (Not IsDBNull(dtPhysiotherapyResult(i).Item("sessioncode")) AndAlso dtPhysiotherapyResult(i).Item("sessioncode") <> 0 AndAlso Not IsDBNull(dtPhysiotherapyResult(i).Item("SESSIONDESC"))) Or Not IsDBNull(dtPhysiotherapyResult(i).Item("SESSIONDESC")) Then

                                sbPhysiotherapy.AppendLine("<td style='width:20%; colspan='1'>Session: " & Server.HtmlEncode(dtPhysiotherapyResult(i).Item("SESSIONDESC").ToString) & "</td>")

                            Else
                                If intRowHasData = 1 Then
                                    sbPhysiotherapy.AppendLine("<td style='width:20%; colspan='1'></td>")
                                End If
                            End If
                        ElseIf Not IsDBNull(dtPhysiotherapyResult(i).Item("sessioncode")) AndAlso dtPhysiotherapyResult(i).Item("sessioncode") <> 0 AndAlso _intPreviousVal <> dtPhysiotherapyResult(i).Item("sessioncode") AndAlso Not IsDBNull(dtPhysiotherapyResult(i).Item("SESSIONDESC")) Then
                            ' Within the same date, a label is printed only when the nonzero
                            ' session code differs from the previous row's. For example, rows with
                            ' codes 5, 5, 6 on one date show the session on the first row, a blank
                            ' cell on the second and the new session on the third.
                            sbPhysiotherapy.AppendLine("<td style='width:20%; colspan='1'>Session: " & Server.HtmlEncode(dtPhysiotherapyResult(i).Item("SESSIONDESC").ToString) & "</td>")
                        Else
                            If intRowHasData = 1 Then
                                sbPhysiotherapy.AppendLine("<td style='width:20%; colspan='1'></td>")
                            End If
                        End If


                        ' The procedure, note and advice cells follow the same rule. A value is
                        ' HTML-encoded and written when present. An empty cell is written only
                        ' when the row has data. Note and advice keep line breaks through
                        ' pre-wrap.
                        If Not IsDBNull(dtPhysiotherapyResult(i).Item("PDC_DESC")) Then
                            sbPhysiotherapy.AppendLine("<td style='width:20%;'>" & Server.HtmlEncode(dtPhysiotherapyResult(i).Item("PDC_DESC").ToString) & "</td>")
                        Else
                            If intRowHasData = 1 Then
                                sbPhysiotherapy.AppendLine("<td style='width:20%;'></td>")
                            End If
                        End If
                        If Not IsDBNull(dtPhysiotherapyResult(i).Item("SRESULT")) Then
                            sbPhysiotherapy.AppendLine("<td style='white-space:pre-wrap;width:30%;'>" & Server.HtmlEncode(dtPhysiotherapyResult(i).Item("SRESULT").ToString) & "</td>")
                        Else
                            If intRowHasData = 1 Then
                                sbPhysiotherapy.AppendLine("<td style='width:30%;'></td>")
                            End If
                        End If
                        If Not IsDBNull(dtPhysiotherapyResult(i).Item("ADVICE")) Then
                            sbPhysiotherapy.AppendLine("<td style='white-space:pre-wrap;width:30%;'>" & Server.HtmlEncode(dtPhysiotherapyResult(i).Item("ADVICE").ToString) & "</td>")
                        Else
                            If intRowHasData = 1 Then
                                sbPhysiotherapy.AppendLine("<td style='width:30%;'></td>")
                            End If
                        End If
                        sbPhysiotherapy.AppendLine("</tr>")

                        ' The date and session code are stored only after the row is written, so
                        ' the comparisons above always see the previous row's values.
                        sbHeader = CDate(dtPhysiotherapyResult.Rows(i)("PHY_RESULTDATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                        _intPreviousVal = If(IsDBNull(dtPhysiotherapyResult.Rows(i)("sessioncode")), 0, CInt(dtPhysiotherapyResult.Rows(i)("sessioncode")))
                        intRowHasData = 0
                    Next
                    ' The message cell is added after all the data rows as a single four-column
                    ' cell, and only when every row was all-null.
                    If allNull = 1 Then
                        sbPhysiotherapy.AppendLine("<td colspan='4' style='text-align:center;'>No data available.</td>")

                    End If

                    sbPhysiotherapy.AppendLine("</table>")
                End If

            Else
                ' The second layout is used for any PhyClose other than "Y". Here the date heading
                ' also counts SESSIONDESC as data, and a session label needs a nonzero sessioncode
                ' even on a new date.
                If dtPhysiotherapyResult IsNot Nothing AndAlso dtPhysiotherapyResult.Rows.Count > 0 Then
                    sbPhysiotherapy.AppendLine("<table class='TableData CommonTable ' style='width:100%;margin-top:15px;'>")
                    sbPhysiotherapy.AppendLine("<tr>")

                    sbPhysiotherapy.AppendLine("<td style='width:20%;background-color:rgba(224,224,224,0.85);font-weight: bold;font-size: 14px;padding-top:2px;padding-bottom:2px;padding-left:2px;'>Date</td>")
                    sbPhysiotherapy.AppendLine("<td style='width:20%;font-weight: bold;font-size: 14px;padding-top:2px;padding-bottom:2px;background-color:rgba(224,224,224,0.85);'>Procedure</div></td>")
                    sbPhysiotherapy.AppendLine("<td style='width:30%;font-weight: bold;font-size: 14px;padding-top:2px;padding-bottom:2px;background-color:rgba(224,224,224,0.85);'>Note</div></td>")
                    sbPhysiotherapy.AppendLine("<td style='width:30%;font-weight: bold;font-size: 14px;padding-top:2px;padding-bottom:2px;background-color:rgba(224,224,224,0.85);'>Advice</div></td>")
                    sbPhysiotherapy.AppendLine("</tr>")

                    Dim sbHeader As String = ""
                    Dim sbvalue As String = ""
                    Dim _intPreviousVal As Integer = 0

                    For i = 0 To dtPhysiotherapyResult.Rows.Count - 1
                        If Not IsDBNull(dtPhysiotherapyResult(i).Item("PDC_DESC")) Or Not IsDBNull(dtPhysiotherapyResult(i).Item("SRESULT")) Or Not IsDBNull(dtPhysiotherapyResult(i).Item("ADVICE")) Or Not IsDBNull(dtPhysiotherapyResult(i).Item("SESSIONDESC")) Then
                            intRowHasData = 1
                        End If
                        ' A table row is opened for the heading slot on every result row. When no
                        ' heading is due, this gives an empty row before the data row.
                        sbPhysiotherapy.AppendLine("<tr>")
                        sbvalue = CDate(dtPhysiotherapyResult.Rows(i)("PHY_RESULTDATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)

                        If Not IsDBNull(dtPhysiotherapyResult(i).Item("PDC_DESC")) Or Not IsDBNull(dtPhysiotherapyResult(i).Item("SRESULT")) Or Not IsDBNull(dtPhysiotherapyResult(i).Item("ADVICE")) Or Not IsDBNull(dtPhysiotherapyResult(i).Item("SESSIONDESC")) Then
                            If sbHeader <> sbvalue Then

                                ' Both branches write the same heading markup, so a date equal to
                                ' today looks the same as any other date.
                                If CDate(dtPhysiotherapyResult.Rows(i)("PHY_RESULTDATE")).Equals(Today.Date) Then
                                    sbPhysiotherapy.AppendLine("<td colspan='4' style='background-color:rgba(238,231,231,0.25);'> <h3 style='color:#000000;background:rgba(204,204,204,0.85);display:inline-block;padding: 5px 30px;border-radius: 0px 25px 25px 0px;'>" & CDate(dtPhysiotherapyResult.Rows(i)("PHY_RESULTDATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</h3></td>")
                                Else
                                    sbPhysiotherapy.AppendLine("<td colspan='4' style='background-color:rgba(238,231,231,0.25);'> <h3 style='color:#000000;background:rgba(204,204,204,0.85);display:inline-block;padding: 5px 30px;border-radius: 0px 25px 25px 0px;'>" & CDate(dtPhysiotherapyResult.Rows(i)("PHY_RESULTDATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</h3></td>")
                                End If

                            End If
                        End If
                        sbPhysiotherapy.AppendLine("</tr>")
                        sbPhysiotherapy.AppendLine("<tr>")
                        If sbHeader <> sbvalue Then
                            ' On a new date, the session label needs a non-null, nonzero
                            ' sessioncode and a SESSIONDESC. A description without a code gives
                            ' only the placeholder cell, and only when the row has data.
                            If Not IsDBNull(dtPhysiotherapyResult(i).Item("sessioncode")) AndAlso dtPhysiotherapyResult(i).Item("sessioncode") <> 0 AndAlso Not IsDBNull(dtPhysiotherapyResult(i).Item("SESSIONDESC")) Then

                                sbPhysiotherapy.AppendLine("<td style='width:20%; colspan='1'>Session: " & Server.HtmlEncode(dtPhysiotherapyResult(i).Item("SESSIONDESC").ToString) & "</td>")

                            Else
                                If intRowHasData = 1 Then
                                    sbPhysiotherapy.AppendLine("<td style='width:20%; colspan='1'></td>")
                                End If
                            End If
                        ElseIf Not IsDBNull(dtPhysiotherapyResult(i).Item("sessioncode")) AndAlso dtPhysiotherapyResult(i).Item("sessioncode") <> 0 AndAlso _intPreviousVal <> dtPhysiotherapyResult(i).Item("sessioncode") AndAlso Not IsDBNull(dtPhysiotherapyResult(i).Item("SESSIONDESC")) Then
                            ' Within the same date, the rule matches the first layout. The label
                            ' appears only when the nonzero session code differs from the previous
                            ' row's stored code.
                            sbPhysiotherapy.AppendLine("<td style='width:20%; colspan='1'>Session: " & Server.HtmlEncode(dtPhysiotherapyResult(i).Item("SESSIONDESC").ToString) & "</td>")
                        Else
                            If intRowHasData = 1 Then
                                sbPhysiotherapy.AppendLine("<td style='width:20%; colspan='1'></td>")
                            End If
                        End If

                        ' The procedure, note and advice cells are written the same way as in the
                        ' first layout. The empty placeholders depend on intRowHasData, which is
                        ' cleared at the end of each row.
                        If Not IsDBNull(dtPhysiotherapyResult(i).Item("PDC_DESC")) Then
                            sbPhysiotherapy.AppendLine("<td style='width:20%;'>" & Server.HtmlEncode(dtPhysiotherapyResult(i).Item("PDC_DESC").ToString) & "</td>")
                        Else
                            If intRowHasData = 1 Then
                                sbPhysiotherapy.AppendLine("<td style='width:20%;'></td>")
                            End If
                        End If
                        If Not IsDBNull(dtPhysiotherapyResult(i).Item("SRESULT")) Then
                            sbPhysiotherapy.AppendLine("<td style='white-space:pre-wrap;width:30%;'>" & Server.HtmlEncode(dtPhysiotherapyResult(i).Item("SRESULT").ToString) & "</td>")
                        Else
                            If intRowHasData = 1 Then
                                sbPhysiotherapy.AppendLine("<td style='width:30%;'></td>")
                            End If
                        End If
                        If Not IsDBNull(dtPhysiotherapyResult(i).Item("ADVICE")) Then
                            sbPhysiotherapy.AppendLine("<td style='white-space:pre-wrap;width:30%;'>" & Server.HtmlEncode(dtPhysiotherapyResult(i).Item("ADVICE").ToString) & "</td>")
                        Else
                            If intRowHasData = 1 Then
                                sbPhysiotherapy.AppendLine("<td style='width:30%;'></td>")
                            End If
                        End If
                        sbPhysiotherapy.AppendLine("</tr>")
                        sbHeader = CDate(dtPhysiotherapyResult.Rows(i)("PHY_RESULTDATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                        ' A null sessioncode counts as no session (0).
                        _intPreviousVal = If(IsDBNull(dtPhysiotherapyResult.Rows(i)("sessioncode")), 0, CInt(dtPhysiotherapyResult.Rows(i)("sessioncode")))
                        intRowHasData = 0
                    Next
                    ' As in the first layout, the message cell comes after the rows, and only when
                    ' every result row had all four fields null.
                    If allNull = 1 Then
                        sbPhysiotherapy.AppendLine("<td colspan='4' style='text-align:center;'>No data available.</td>")

                    End If

                    sbPhysiotherapy.AppendLine("</table>")
                End If
            End If

            ' The result table and builder are cleared only after the builder's text has been
            ' merged into the template. Swapping the order of these steps would insert empty
            ' details.
            dtPhysiotherapyResult.Clear()
            txtHtml = txtHtml.Replace("[Details]", sbPhysiotherapy.ToString)
            sbPhysiotherapy.Clear()
            ' The print area receives the full filled template. This is the only place output is
            ' written, so any exception above leaves it unset.
            PrintAreaDiv.InnerHtml = txtHtml
        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL. The exception is not rethrown, so the page still renders without the note.
            gen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

#End Region


End Class
