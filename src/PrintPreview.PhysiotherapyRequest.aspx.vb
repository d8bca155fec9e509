Imports System.Web
Imports System.Web.Services
Imports System.Drawing
Imports System.Security.Permissions
Imports System.IO
Imports Microsoft.VisualBasic
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports CylazaFx40.Sysatro.CAS.Core
Imports System.Web.Script.Serialization
Imports CylazaFx40.Sysatro.CAS.Domain

Partial Public Class EMR_PrintPreview
    Inherits System.Web.UI.Page

#Region "Physiotherapy"
    Private Sub LoadPhysioTherapyRequest()
        Dim objPhysioSch As New PhysiotherapyBLL()
        Dim objPatientBll As New PatientBLL()
        Dim objPhyScheBLL As New PhysiotherapyScheduleBLL()
        Dim dtAdmissionDetails As New DataTable()
        Dim dt As New DataTable
        Dim Genfunc As New GenFunction()
        Dim dtPatient As New DataTable()
        Dim objcriteria As New Criteria()
        Dim objDocto As New DoctorDto()
        Dim objDocbll As New DoctorBLL()
        Dim objappotBll As New AppointmentBLL()
        Dim SourceHtml As String = ""
        Dim GetReferredDoctor As String = ""
        Dim phycode As String
        Dim Indent As String = ""
        Dim StrIndentGap As String = ""
        Dim sb As New System.Text.StringBuilder
        Dim linecount As Integer = 1
        ' Holds the current row's PHY_DATE in both procedure loops. Each loop's currdate holds the
        ' previous row's date, and comparing the two decides where a new date group starts.
        Dim dtrowdate As Date = Nothing
        Dim dtdata As DataTable
        Dim dtdataPhysio As DataTable
        Dim dtdataDiagnosis As DataTable
        Try
            ' The request printout uses no page title, so the title text is cleared and its
            ' container hidden before the template is built.
            spTitle.InnerText = ""
            divtitle.Visible = False
            ' The template PhysioRequest.html is read from the html folder under the site root. If
            ' the file is missing, OpenText throws and the Catch logs it, so PrintAreaDiv is never
            ' filled.
            Dim FilePath As String = Server.MapPath("~") & "\html\"
            Dim SourceFile As System.IO.FileInfo = New System.IO.FileInfo(FilePath & "PhysioRequest.html")
            Dim Reader As StreamReader = SourceFile.OpenText()
            ' The template is HTML-decoded once, before any placeholder is replaced, so values
            ' inserted later are not decoded.
            SourceHtml = Server.HtmlDecode(Reader.ReadToEnd())
            Reader.Close()
            Genfunc.HospitalInformation(SourceHtml, "")
            Dim StrAge As String
            ' Patient placeholders are filled only when the lookup by PT_NO returns a row, and
            ' only the first row is read. With no row, tokens such as [PatientName] and [Age] stay
            ' in the output as literal text.
            dtPatient = objPatientBll.GetPatientById(Request("PT_NO"), "", "", "", "")
            If dtPatient.Rows.Count > 0 Then
                SourceHtml = SourceHtml.Replace("[PatientID]", dtPatient.Rows(0)("PT_NO"))
                ' The name is converted to proper case, with each word capitalised, and then
                ' HTML-encoded.
                SourceHtml = SourceHtml.Replace("[PatientName]", Server.HtmlEncode(StrConv(dtPatient.Rows(0)("PTC_PTNAME"), VbStrConv.ProperCase)))

                ' DBNull.ToString is empty, so the two parts are joined with a comma only when
                ' both are present. For example "12 Main St" and "Block B" give "12 Main St,Block
                ' B", while "12 Main St" and null give "12 Main St".
                If Not IsDBNull(dtPatient.Rows(0)("PTC_LOADD1")) And Not IsDBNull(dtPatient.Rows(0)("PTC_LOADD2")) Then
                    SourceHtml = SourceHtml.Replace("[Address1]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_LOADD1").ToString + "," + dtPatient.Rows(0)("PTC_LOADD2").ToString))
                Else
                    SourceHtml = SourceHtml.Replace("[Address1]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_LOADD1").ToString + dtPatient.Rows(0)("PTC_LOADD2").ToString))
                End If
                ' The same rule applies to the third and fourth address lines, which fill
                ' [Address2].
                If Not IsDBNull(dtPatient.Rows(0)("PTC_LOADD3")) And Not IsDBNull(dtPatient.Rows(0)("PTC_LOADD4")) Then

                    SourceHtml = SourceHtml.Replace("[Address2]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_LOADD3").ToString + "," + dtPatient.Rows(0)("PTC_LOADD4").ToString))
                Else
                    SourceHtml = SourceHtml.Replace("[Address2]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_LOADD3").ToString + dtPatient.Rows(0)("PTC_LOADD4").ToString))

                End If

                SourceHtml = SourceHtml.Replace("[Sex]", GetGender(dtPatient.Rows(0)("PTC_SEX")))
                ' The unit letters of the age text are spelled out by case-sensitive Replace
                ' calls. For example "32Y 4M 10D" becomes "32Years 4Months 10Days". The order is
                ' safe because no inserted word contains a letter replaced later: "Years" has no M
                ' or D, and "Months" has no D.
                StrAge = dtPatient.Rows(0)("PtAge").ToString()
                StrAge = StrAge.Replace("Y", "Years")
                StrAge = StrAge.Replace("M", "Months")
                StrAge = StrAge.Replace("D", "Days")
                SourceHtml = SourceHtml.Replace("[Age]", StrAge)
            End If
            ' The print time uses the invariant culture, day/month/year, a 12-hour clock and an
            ' AM/PM marker, so the stamp looks the same whatever the server's culture is.
            SourceHtml = SourceHtml.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))
            SourceHtml = SourceHtml.Replace("[UserName]", StrConv(Session("UserName"), VbStrConv.ProperCase))
            SourceHtml = SourceHtml.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))
            SourceHtml = SourceHtml.Replace("[UserName]", StrConv(Session("UserName"), VbStrConv.ProperCase))
            ' Len of a missing parameter is 0, so a missing or empty DoCode falls through to the
            ' next test. A given code is looked up, and the first match fills the four doctor
            ' tokens. A code with no match throws on (0), and the Catch logs it and leaves the
            ' page empty.
            If Len(Request("DoCode")) > 0 Then
                objcriteria.Add("DoCode", "=", Request("DoCode"), "")
                objDocto = objDocbll.Retrieve(objcriteria)(0)
                SourceHtml = SourceHtml.Replace("[DoctorName]", objDocto.DocName.ToString())
                SourceHtml = SourceHtml.Replace("[DocQualification]", objDocto.DocQualification.ToString())
                SourceHtml = SourceHtml.Replace("[Speciality]", objDocto.Speciality.ToString())
                ' The department name is put into proper case, so "PHYSIOTHERAPY" prints as
                ' "Department of Physiotherapy".
                SourceHtml = SourceHtml.Replace("[Department]", "Department of " + StrConv(objDocto.DepartmentName.ToString(), VbStrConv.ProperCase))
            ElseIf Len(phycode) > 0 Then
                objcriteria.Add("DoCode", "=", phycode, "")
                objDocto = objDocbll.Retrieve(objcriteria)(0)
                SourceHtml = SourceHtml.Replace("[DoctorName]", "Dr." + objDocto.DocName.ToString())
                SourceHtml = SourceHtml.Replace("[DocQualification]", objDocto.DocQualification.ToString())
                SourceHtml = SourceHtml.Replace("[Speciality]", objDocto.Speciality.ToString())
                SourceHtml = SourceHtml.Replace("[Department]", "Department of " + StrConv(objDocto.DepartmentName.ToString(), VbStrConv.ProperCase))
            Else
                ' With no doctor code, the script text hides the element with id hideAbleDRLbl on
                ' the client. The four doctor tokens are blanked so no placeholder text is
                ' printed.
                Dim scriptGenFunc As New GenFunction()
                scriptGenFunc.RunScript(Me, "$('#hideAbleDRLbl').hide()", True)
                SourceHtml = SourceHtml.Replace("[DoctorName]", "")
                SourceHtml = SourceHtml.Replace("[DocQualification]", "")
                SourceHtml = SourceHtml.Replace("[Speciality]", "")
                SourceHtml = SourceHtml.Replace("[Department]", "")
            End If
            PatientDetails(SourceHtml)
            ' Order matters here. Every branch above replaces [DoctorName], [DocQualification],
            ' [Speciality] and [Department] first, so these Replace calls change the text only
            ' where those tokens still remain after that branch and PatientDetails.
            Dim dtPhyTherapist = objPhysioSch.GetPhyDocName(Request("PhysioCode"), Request("PT_NO"))


            ' A Nothing result and an empty table both skip this block. Otherwise only the first
            ' row is read, and a null column clears its token rather than leaving it.
            If dtPhyTherapist IsNot Nothing Then
                If dtPhyTherapist.Rows.Count > 0 Then
                    If Not IsDBNull(dtPhyTherapist.Rows(0)("doc_name")) Then
                        SourceHtml = SourceHtml.Replace("[DoctorName]", dtPhyTherapist.Rows(0)("doc_name").ToString())
                    Else
                        SourceHtml = SourceHtml.Replace("[DoctorName]", String.Empty)
                    End If
                    If Not IsDBNull(dtPhyTherapist.Rows(0)("DOC_QUAL")) Then
                        SourceHtml = SourceHtml.Replace("[DocQualification]", dtPhyTherapist.Rows(0)("DOC_QUAL").ToString())
                    Else
                        SourceHtml = SourceHtml.Replace("[DocQualification]", String.Empty)
                    End If
                    If Not IsDBNull(dtPhyTherapist.Rows(0)("spc_desc")) Then
                        SourceHtml = SourceHtml.Replace("[Speciality]", dtPhyTherapist.Rows(0)("spc_desc").ToString())
                    Else
                        SourceHtml = SourceHtml.Replace("[Speciality]", String.Empty)
                    End If
                    If Not IsDBNull(dtPhyTherapist.Rows(0)("dpc_desc")) Then
                        SourceHtml = SourceHtml.Replace("[Department]", "Department of " & dtPhyTherapist.Rows(0)("dpc_desc").ToString())
                    Else
                        SourceHtml = SourceHtml.Replace("[Department]", String.Empty)
                    End If
                End If
            End If

            Dim OPIP As String = Request("OPIP")
            ' The print details come from the first row only. If the query returns no rows,
            ' [REFDOCSECTION], [ReqBy], [Physiotherapist], [StartDate] and [Duration] stay
            ' unreplaced.
            dtdataPhysio = objPhyScheBLL.PhysiodetailsPrint(Request("PT_NO"), Request("PhysioCode"), Request("OPIP"), Request("VisitNo"), Request("DoCode"))
            If dtdataPhysio.Rows.Count > 0 Then
                ' The referring-doctor table row is built before the null test, where
                ' DBNull.ToString gives an empty string. It is inserted only when REFEREDDOCTOR is
                ' not null, and otherwise the section token is removed.
                Dim StrReferredDoctor As String = " <tr style='border: solid;border-width: 1px 0;' rowspan='2'><td style='padding-bottom:1em;'><b>Ref Doctor</b></td><td style='padding-bottom:1em;'><b>:&nbsp;</b></td>"
                StrReferredDoctor = StrReferredDoctor & "<td style='white-space:pre-wrap;padding-bottom:1em;'>" & Server.HtmlEncode(dtdataPhysio.Rows(0)("REFEREDDOCTOR").ToString()) & "</td></tr>"
                If Not IsDBNull(dtdataPhysio.Rows(0)("REFEREDDOCTOR")) Then
                    SourceHtml = SourceHtml.Replace("[REFDOCSECTION]", StrReferredDoctor)
                Else
                    SourceHtml = SourceHtml.Replace("[REFDOCSECTION]", "")
                End If
                SourceHtml = SourceHtml.Replace("[ReqBy]", dtdataPhysio.Rows(0)("REQDOCTOR").ToString())
                SourceHtml = SourceHtml.Replace("[Physiotherapist]", dtdataPhysio.Rows(0)("Physiotherapist").ToString())
                SourceHtml = SourceHtml.Replace("[StartDate]", dtdataPhysio.Rows(0)("PHY_STARTDATE").ToString())
                ' The duration gets a plain " days" suffix, so 14 prints as "14 days" and 1 as "1
                ' days".
                SourceHtml = SourceHtml.Replace("[Duration]", dtdataPhysio.Rows(0)("PHN_DURATION").ToString() + " days")
            End If
            ' One procedure query serves both layouts, and OPIP chooses between them. "OP" and
            ' "IP" are compared case-sensitively, and any other value, including a missing one,
            ' builds no table, so [Details] becomes empty.
            dtdata = objPhyScheBLL.PhysioProcedurePrintOPIP(Request("PT_NO"), Request("PhysioCode"), Request("VisitNo"), Request("DoCode"), Request("OPIP"))
            If Request("OPIP") = "OP" Then

                If dtdata.Rows.Count > 0 Then
                    ' currdate starts as Nothing, which for Date is its minimum value. The first
                    ' dated row therefore always differs from it and opens the first date group.
                    Dim currdate As Date = Nothing
                    Dim phyCurDesc As String = ""

                    sb.AppendLine("<table class='TableData' style='width:100%;margin-top:25px;border-spacing:0;'>")
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<th style='color: rgb(36, 36, 240); font-size: larger;border-bottom-style:groove;border-bottom-width:thin;width:10%;margin-left:0px;'><div style='float:left;'><b> Requested Date</b></div></th>")
                    sb.AppendLine("<th style='color: rgb(36, 36, 240); font-size: larger;border-bottom-style:groove;border-bottom-width:thin;width:40%;margin-left:0px;'><div style='float:left;'><b>Procedure</b></div></th>")
                    sb.AppendLine("<th style='color: rgb(36, 36, 240); font-size: larger;border-bottom-style:groove;border-bottom-width:thin;width:25%;margin-left:0px;'><div style='float:left;'> <b>Remarks</b></div></th>")
                    sb.AppendLine("<th style='color: rgb(36, 36, 240); font-size: larger;border-bottom-style:groove;border-bottom-width:thin;width:25%;margin-left:0px;'><div style='float:left;'><b> Stopped Reason</b></div></th>")
                    sb.AppendLine("</tr>")

                    ' Rows are grouped by consecutive PHY_DATE, so they are expected to arrive
                    ' sorted by date, and the same date in non-adjacent rows gets a second header.
                    ' The comparison uses the full Date value, so different times on one day start
                    ' separate groups.
                    For Each dtdatarow As DataRow In dtdata.Rows
                        sb.AppendLine("<tr>")
                        If Not IsDBNull(dtdatarow("PHY_DATE")) Then
                            dtrowdate = dtdatarow("PHY_DATE")
                            If currdate <> dtrowdate Then
                                ' When the date changes, the row opened above becomes a blank
                                ' spacer, followed by a date row and a small gap row. A new row
                                ' then starts with an empty date cell so the procedure columns
                                ' line up under their headings.
                                sb.AppendLine("<td colspan='5' style='border-bottom-color:white;'></td><tr>")

                                sb.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: top;width:10%;'><div>" & CDate(dtdatarow("PHY_DATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</div></td><td colspan='3'></td></tr><tr style='height:4px;'><td colspan='4' style='border-bottom-color:white;' ></td></tr><tr><td style='border-bottom-color:white;width:10%;'></td>")
                            Else
                                ' Later rows on the same date get only an empty date cell.
                                sb.AppendLine("<td class='TableData' style='border-bottom-color:white;width:10%;'></td>")
                            End If
                        End If
                        ' A row with no procedure description gets a single blank cell, and its
                        ' remarks and stop reason are not written.
                        If Not IsDBNull(dtdatarow("PDC_DESC")) Then
                            ' A non-null PHY_STOPDATE adds "[Stopped Schedule]" after the encoded
                            ' procedure description.
                            If Not IsDBNull(dtdatarow("PHY_STOPDATE")) Then
                                sb.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: top;border-bottom-color:white;width:40%;'><div style='overflow:hidden;text-overflow:ellipsis;width:100%;height:20px;'>" & Server.HtmlEncode(dtdatarow("PDC_DESC").ToString()) & "   [Stopped Schedule]</div></td>")
                            Else
                                sb.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: top;border-bottom-color:white;width:40%;'><div style='overflow:hidden;text-overflow:ellipsis;width:100%;height:20px;'>" & Server.HtmlEncode(dtdatarow("PDC_DESC").ToString()) & "</div></td>")
                            End If
                            If Not IsDBNull(dtdatarow("PHY_REMARKS")) Then
                                sb.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: top;border-bottom-color:white;width:25%;'><div style='overflow:hidden;text-overflow:ellipsis;width:100%;white-space:normal;'>" & Server.HtmlEncode(dtdatarow("PHY_REMARKS").ToString()) & "</div></td>")
                            Else
                                sb.AppendLine("<td class='TableData' style='border-bottom-color:white;width:25%;'><div style='overflow:hidden;text-overflow:ellipsis;width:100%;'></div></td>")
                            End If

                            ' currdate still holds the previous row's date here, because it is
                            ' updated only at the end of the iteration. The stop reason therefore
                            ' prints only on the first row of a date group. For example, two rows
                            ' on the same day that both give the reason "pain" show it once, on
                            ' the first row.
                            If Not IsDBNull(dtdatarow("PHY_STOPREASON")) Then
                                dtrowdate = dtdatarow("PHY_DATE")
                                If currdate <> dtrowdate Then
                                    sb.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: top;border-bottom-color:white;width:25%;white-space:normal;'>" & Server.HtmlEncode(dtdatarow("PHY_STOPREASON").ToString()) & "</td>")
                                Else
                                    sb.AppendLine("<td class='TableData' style='border-bottom-color:white;width:25%;'></td>")
                                End If
                            Else
                                sb.AppendLine("<td class='TableData' style='border-bottom-color:white;width:25%;'></td>")
                            End If
                        Else
                            sb.AppendLine("<td class='TableData' style='border-bottom-color:white;width:25%;'></td>")
                        End If
                        ' CDate on a null PHY_DATE throws InvalidCastException, so a single row
                        ' without a date aborts the whole printout through the Catch.
                        currdate = CDate(dtdatarow("PHY_DATE"))
                    Next
                    sb.AppendLine("</tr>")
                    sb.AppendLine("</table>")
                    sb.AppendLine("</div>")
                End If
            ElseIf Request("OPIP") = "IP" Then

                If dtdata.Rows.Count > 0 Then
                    ' The date grouping is the same as in the OP layout, with an extra Requested
                    ' Session column and no fixed column widths.
                    Dim currdate As Date = Nothing
                    Dim StrCurrentDesc As String = ""

                    sb.AppendLine("<table class='TableData' style='width:100%;margin-top:25px;border-spacing:0;'>")
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b> Requested Date</b></td>")
                    sb.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b> Requested Session</b></td>")
                    sb.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>Procedure</b></td>")
                    sb.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b> Remarks</b></td>")
                    sb.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b> Stopped Reason</b></td>")
                    sb.AppendLine("</tr>")

                    For Each dtdatarow As DataRow In dtdata.Rows
                        sb.AppendLine("<tr>")
                        If Not IsDBNull(dtdatarow("PHY_DATE")) Then
                            dtrowdate = dtdatarow("PHY_DATE")
                            If currdate <> dtrowdate Then
                                sb.AppendLine("<td colspan='5' style='border-bottom-color:white;'></td><tr>")

                                sb.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: top;'>" & CDate(dtdatarow("PHY_DATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</td><td></td><td></td><td></td><td></td></tr><tr style='height:10px;'><td colspan='5' style='border-bottom-color:white;' ></td></tr><tr><td style='border-bottom-color:white;'></td>")
                                ' The session tracker is reset on each new date, so the first
                                ' session of every date is printed even when it matches the last
                                ' session of the previous date.
                                StrCurrentDesc = ""
                            Else
                                sb.AppendLine("<td class='TableData' style='border-bottom-color:white;'></td>")
                            End If
                        End If
                        If Not IsDBNull(dtdatarow("PSC_DESC")) Then

                            ' A session name is printed once per consecutive run within a date.
                            ' When it changes, the current row is padded with a blank cell
                            ' spanning three columns and closed, and a new row starts with a blank
                            ' date cell before the session name. For example, Morning/A, Morning/B
                            ' and Evening/C on one date print "Morning" once beside A and
                            ' "Evening" once beside C. A null session writes no cell.
                            If StrCurrentDesc <> dtdatarow("PSC_DESC") Then

                                sb.AppendLine("<td colspan='3' style='border-bottom-color:white;' ></td></tr><td style='border-bottom-color:white;'></td><td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: top;border-bottom-color:white;height:30px;'>" & Server.HtmlEncode(dtdatarow("PSC_DESC").ToString()) & "</td>")
                                StrCurrentDesc = dtdatarow("PSC_DESC")
                            Else
                                sb.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: top;border-bottom-color:white;'></td>")

                            End If
                        End If
                        ' Unlike the OP layout, a null procedure description writes no cell here,
                        ' and the remarks and stop reason below are still written.
                        If Not IsDBNull(dtdatarow("PDC_DESC")) Then

                            If Not IsDBNull(dtdatarow("PHY_STOPDATE")) Then
                                sb.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: top;border-bottom-color:white;height:30px;'>" & Server.HtmlEncode(dtdatarow("PDC_DESC").ToString()) & "   [Stopped Schedule]</td>")
                            Else
                                sb.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: top;border-bottom-color:white;height:30px;'>" & Server.HtmlEncode(dtdatarow("PDC_DESC").ToString()) & "</td>")
                            End If
                        End If

                        If Not IsDBNull(dtdatarow("PHY_REMARKS")) Then

                            sb.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: top;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & Server.HtmlEncode(dtdatarow("PHY_REMARKS").ToString()) & "</td>")
                        Else
                            sb.AppendLine("<td class='TableData' style='border-bottom-color:white;'></td>")
                        End If
                        ' As in the OP layout, the stop reason appears only on the first row of a
                        ' date group, because currdate is updated at the end of the iteration.
                        If Not IsDBNull(dtdatarow("PHY_STOPREASON")) Then
                            dtrowdate = dtdatarow("PHY_DATE")
                            If currdate <> dtrowdate Then
                                sb.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: top;border-bottom-color:white;word-wrap:break-word;max-width:80%;white-space:normal;'>" & Server.HtmlEncode(dtdatarow("PHY_STOPREASON").ToString()) & "</td>")
                            Else
                                sb.AppendLine("<td class='TableData' style='border-bottom-color:white;'></td>")
                            End If
                        Else
                            sb.AppendLine("<td class='TableData' style='border-bottom-color:white;'></td>")

                        End If
                        ' As in the OP layout, a null PHY_DATE throws here and the Catch logs it.
                        currdate = CDate(dtdatarow("PHY_DATE"))
                    Next

                    sb.AppendLine("</tr>")
                    sb.AppendLine("</table>")
                    sb.AppendLine("</div>")
                End If
            End If


            ' The procedure table is inserted before the builder is cleared and reused for the
            ' diagnosis list.
            SourceHtml = SourceHtml.Replace("[Details]", sb.ToString())
            sb.Clear()

            dtdataDiagnosis = objPhysioSch.GetPhysioTherapyDiagnosis(Request("PhysioCode"))
            If dtdataDiagnosis IsNot Nothing AndAlso dtdataDiagnosis.Rows.Count > 0 Then
                Dim diagcheck As Integer = 0
                ' Every diagnosis ends with </p>, but only the entries after the first open with
                ' <p>. Each description is followed by six non-breaking spaces and its encoded
                ' remarks. For example, "Neck pain" with remark "acute" followed by "Sciatica"
                ' with remark "left" gives "Neck pain", the spaced "acute", "</p>", then "<p>",
                ' "Sciatica", the spaced "left" and "</p>".
                For Each row1 As DataRow In dtdataDiagnosis.Rows


                    If diagcheck > 0 Then
                        sb.AppendLine("<p>")
                    End If
                    If diagcheck = 0 Then
                        If Not IsDBNull(row1("DIAG_DESC")) Then
                            sb.AppendLine(Server.HtmlEncode(row1("DIAG_DESC").ToString))
                        End If
                    Else
                        If Not IsDBNull(row1("DIAG_DESC")) Then
                            sb.AppendLine(Server.HtmlEncode(row1("DIAG_DESC").ToString))
                        End If
                    End If
                    If Not IsDBNull("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & row1("PDC_REMARKS")) Then
                        sb.AppendLine("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & Server.HtmlEncode(row1("PDC_REMARKS").ToString()))
                    End If
                    sb.AppendLine("</p>")
                    diagcheck = diagcheck + 1
                Next

                ' If the diagnosis query returns Nothing or no rows, the [Diagnosis] token is
                ' cleared.
                SourceHtml = SourceHtml.Replace("[Diagnosis]", sb.ToString())
            Else
                SourceHtml = SourceHtml.Replace("[Diagnosis]", String.Empty)
            End If
            sb.Clear()
            ' dtdata is reused here once the procedure table is built. The treatment text comes
            ' from the first row of the physiotherapy record for PhysioCode and is HTML-encoded.
            ' With no record, the [Treatment] token is removed.
            dtdata = objPhysioSch.Physiotherapy(Request("PhysioCode"))
            If dtdata IsNot Nothing AndAlso dtdata.Rows.Count > 0 Then
                sb.AppendLine(Server.HtmlEncode(dtdata.Rows(0)("TREATMENT").ToString()))
                SourceHtml = SourceHtml.Replace("[Treatment]", sb.ToString())
            Else
                SourceHtml = SourceHtml.Replace("[Treatment]", String.Empty)
            End If

            ' The assembled page is assigned only after every step above succeeds. An exception
            ' anywhere earlier skips this assignment, so PrintAreaDiv keeps whatever it held
            ' before.
            PrintAreaDiv.InnerHtml = SourceHtml
        Catch ex As Exception
            ' Any exception is logged with the method name, message and raw URL and then
            ' swallowed, so the page still renders, only without the request form.
            Dim Obj As GenFunction = New GenFunction()
            Obj.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region
End Class
