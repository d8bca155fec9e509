Imports System
Imports System.Collections.Generic
Imports System.Text
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Data
Imports SautinSoft
Imports System.IO
Imports System.Web.UI
Imports System.Text.encoding

Partial Public Class EMR_PrintPreview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the printable radiology order. It fills GraphicalRadiology.html with patient, doctor
    ''' and electronic-signature details, then lists the saved radiology orders for the patient,
    ''' visit and doctor as an HTML table grouped by order date, with later dates under a Future
    ''' Orders heading. The result goes into PrintAreaDiv, and the browser's print dialog opens once
    ''' the window has loaded.
    ''' </summary>
    Private Sub GraphicalRadOrder()
        Dim ODoctor As New DoctorBLL
        Dim dtPatient As New DataTable
        Dim dtDoctorDetails As New DataTable
        Dim objGenFunction As New GenFunction
        Dim hospital As New HospitalBLL
        Dim patient As New PatientBLL
        Dim PtData As String = ""
        Dim Title As String = ""
        Dim StrHtml As String = ""
        Dim StrFileName As String = "GraphicalRadiology.html"
        Dim sPhysicalPath As String
        Dim filHtml As FileInfo
        Dim HtmlReader As System.IO.StreamReader
        Try
            RunScript("$('#divPeriod').hide();", True)
            spTitle.InnerText = ""
            Dim strRegDate As String
            Dim PrintDate As DateTime
            sPhysicalPath = Server.MapPath("~") & "\html\"
            filHtml = New FileInfo(sPhysicalPath & StrFileName)
            HtmlReader = filHtml.OpenText()
            StrHtml = Server.HtmlDecode(HtmlReader.ReadToEnd())
            HtmlReader.Close()
            dtPatient = patient.GetPatientById(Request("PT_NO"), "", "", "", "")
            dtDoctorDetails = ODoctor.GetDatatable("A.DO_CODE = '" & Replace(Request("DoCode"), "'", "''") & "'", "", "", "")
            ' An empty doctor lookup gets one blank row, so the Rows(0) reads below find every
            ' column as DBNull, which ToString turns into an empty string.
            If dtDoctorDetails.Rows.Count = 0 Then dtDoctorDetails.Rows.Add(dtDoctorDetails.NewRow())
            If dtPatient.Rows.Count > 0 Then
                objGenFunction.HospitalInformation(StrHtml, "")
                StrHtml = StrHtml.Replace("[PatientID]", dtPatient.Rows(0)("PT_NO"))
                ' The patient name is proper-cased first and then HtmlEncoded.
                StrHtml = StrHtml.Replace("[PatientName]", Server.HtmlEncode(StrConv(dtPatient.Rows(0)("PTC_PTNAME"), VbStrConv.ProperCase)))
                StrHtml = StrHtml.Replace("[Sex]", GetGender(dtPatient.Rows(0)("PTC_SEX")))
                StrHtml = StrHtml.Replace("[Age]", dtPatient.Rows(0)("PtAge").ToString())
                If IsDBNull(dtPatient.Rows(0)("PTD_DOB")) Then
                    StrHtml = StrHtml.Replace("[DOB]", "")
                Else
                    StrHtml = StrHtml.Replace("[DOB]", CType(dtPatient.Rows(0)("PTD_DOB"), Date).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))
                End If
                If Request("VisitDate").Trim.Length > 0 Then
                    StrHtml = StrHtml.Replace("[DoVisit]", Server.HtmlEncode(Request("VisitDate")))
                Else

                    StrHtml = StrHtml.Replace("[DoVisit]", "")
                End If
                PrintDate = Date.Now()
                StrHtml = StrHtml.Replace("[Mobile]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_MOBILE").ToString()))
                StrHtml = StrHtml.Replace("[Mobile]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_MOBILE").ToString()))
                StrHtml = StrHtml.Replace("[DoctorName]", dtDoctorDetails.Rows(0)("DocName").ToString())
                ' The signature line repeats the doctor's name, qualification and speciality and
                ' stamps it with the same PrintDate used for [PrintDate], so both show the
                ' identical time.
                StrHtml = StrHtml.Replace("[DoctorNameBelow]", "Electronically signed by <strong style='white-space: pre-wrap;'>" + "Dr. " + dtDoctorDetails.Rows(0)("DocName").ToString() + ", " + dtDoctorDetails.Rows(0)("DocQualification").ToString() + ", " + dtDoctorDetails.Rows(0)("DocSpeciality").ToString() + "</strong> on " + PrintDate.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))
                StrHtml = StrHtml.Replace("[DocQualification]", dtDoctorDetails.Rows(0)("DocQualification").ToString())
                StrHtml = StrHtml.Replace("[Speciality]", dtDoctorDetails.Rows(0)("DocSpeciality").ToString())
                StrHtml = StrHtml.Replace("[Nationality]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_NATIONALITY").ToString()))
                StrHtml = StrHtml.Replace("[PrintDate]", PrintDate.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))
                If IsDBNull(dtPatient.Rows(0)("PTD_DATE")) Then
                    strRegDate = ""
                Else
                    strRegDate = CType(dtPatient.Rows(0)("PTD_DATE"), Date).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                End If
                StrHtml = StrHtml.Replace("[RegDate]", strRegDate)
                StrHtml = StrHtml.Replace("[UserName]", StrConv(Session("UserName"), VbStrConv.ProperCase))
                Dim builder As New System.Text.StringBuilder
                ' The browser fetches the signature image from AjaxRequest.aspx by the doctor
                ' row's docode column, resolving the ../ path relative to this page's URL.
                StrHtml = StrHtml.Replace("[DigSign]", "<div><img SRC='../AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=" & dtDoctorDetails.Rows(0)("docode") & "' /></div>")
            End If

            Dim objgenF As New GenFunction
            Dim writer As New StringWriter()
            Dim htmlWriter As New HtmlTextWriter(writer)
            Dim blRadOrder As New GraphicalRadiologyBLL
            Dim BuilderMain As New System.Text.StringBuilder
            Dim dtRadOrder As New DataTable
            Dim Slno As Integer = 0
            Dim ISFuture As Boolean = False
            ' [Head] is fixed text for this print.
            StrHtml = StrHtml.Replace("[Head]", "Radiology Order")
            Dim dtVisitDate As Date
            dtRadOrder = blRadOrder.GetSavedData(Request("pt_no"), Request("VisitNo"), Request("DoCode"), Nothing)
            ' Rows are sorted ascending by Vsd_date through Select with an empty filter. The count
            ' check is needed because CopyToDataTable throws when the selection has no rows.
            If dtRadOrder.Rows.Count > 0 Then dtRadOrder = dtRadOrder.Select("", "Vsd_date").CopyToDataTable
            ' dtVisitDate is passed here with the VisitDate query value and the dd/MM/yyyy
            ' pattern, and is compared with each order date below; the call's return value is not
            ' used.
            objGenFunction.ConvertToDate(Request("VisitDate"), dtVisitDate, "dd/MM/yyyy")
            ' With no orders the table is skipped and [Details] becomes empty.
            If dtRadOrder.Rows.Count > 0 Then
                BuilderMain.AppendLine("<table id='GraphRadTable' class='TableData' width='100%'>")
                BuilderMain.AppendLine("<tr>")
                BuilderMain.AppendLine("<th style='text-align:left;width:2%;color:black;' bgcolor='#F5F5F5'>Sl#</th>")
                BuilderMain.AppendLine("<th style='text-align:left; width:8%;color:black;' bgcolor='#F5F5F5'>CPT Code</th>")
                BuilderMain.AppendLine("<th style='text-align:left;width:30%;color:black;' bgcolor='#F5F5F5'>Body Part/Organ</th>")
                BuilderMain.AppendLine("<th style='text-align:left;width:10%;color:black;' bgcolor='#F5F5F5'>Direction</th>")
                BuilderMain.AppendLine("<th style='text-align:left;width:10%;display:none;color:black;' bgcolor='#F5F5F5'>Total no view</th>")
                BuilderMain.AppendLine("<th style='text-align:left; width:15%;color:black;' bgcolor='#F5F5F5'>Clinical info</th>")
                BuilderMain.AppendLine("<th style='text-align:left;width:15%;color:black;' bgcolor='#F5F5F5'>Instruction to technician</th>")
                BuilderMain.AppendLine("<th style='text-align:right;width:10%;display:none;color:black; ' bgcolor='#F5F5F5'>Rate</th>")
                BuilderMain.AppendLine("</tr>")

                Dim VSdate As Date
                For Each RadRow As DataRow In dtRadOrder.Rows
                    Slno = Slno + 1
                    ' "Future Orders" is written once, before the first row whose date differs
                    ' from the visit date. For example, visit date D with sorted rows on D, D and
                    ' D+2 gives a D date header, rows 1 and 2, then Future Orders, a D+2 header
                    ' and row 3.
                    If dtVisitDate <> RadRow("vsd_date") And Not ISFuture Then
                        BuilderMain.AppendLine("<tr>")
                        BuilderMain.AppendLine("<td colspan='8' style='font-weight:bold;'>Future Orders</td>")
                        BuilderMain.AppendLine("</tr>")
                        ISFuture = True
                    End If
                    ' VSdate starts at the Date default, so the first row gets a date header and
                    ' each later date change starts a new group. Slno keeps counting across
                    ' groups.
                    If VSdate <> RadRow("vsd_date") Then
                        BuilderMain.AppendLine("<tr>")
                        BuilderMain.AppendLine("<td colspan='8' style='font-weight:bold;'>" & objGenFunction.GetDateString(RadRow("vsd_date"), "dd/MM/yyyy") & "</td>")
                        BuilderMain.AppendLine("</tr>")
                    End If
                    BuilderMain.AppendLine("<tr>")
                    BuilderMain.AppendLine("<td>" & Slno & "</td>")
                    ' Visible text cells are HtmlEncoded, and the TotalView and rate cells are
                    ' hidden with display:none to match the hidden header columns.
                    BuilderMain.AppendLine("<td>" & Server.HtmlEncode(RadRow("cpt_code").ToString) & "</td>")
                    BuilderMain.AppendLine("<td style='white-space:pre-wrap;word-break: break-all;' ><label class='GraphTd'>" & Server.HtmlEncode(RadRow("Organs").ToString) & "</label>")
                    BuilderMain.AppendLine("<br/><b>CPT Desc :</b>" & Server.HtmlEncode(RadRow("pdc_desc").ToString) & "</td>")
                    BuilderMain.AppendLine("<td>" & Server.HtmlEncode(RadRow("Direction").ToString) & "</td>")
                    BuilderMain.AppendLine("<td style='display:none;'>" & RadRow("TotalView") & "</td>")
                    BuilderMain.AppendLine("<td style='white-space:pre-wrap;word-break: break-all;' class='GraphTd'>" & Server.HtmlEncode(RadRow("ClinicalInfo").ToString) & "</td>")
                    BuilderMain.AppendLine("<td style='white-space:pre-wrap;word-break: break-all;' class='GraphTd'>" & Server.HtmlEncode(RadRow("Instructions").ToString) & "</td>")
                    BuilderMain.AppendLine("<td style='text-align:right;display:none;'>" & RadRow("PDN_RATE") & "</td>")
                    BuilderMain.AppendLine("</tr>")
                    ' The row's date is remembered so the next iteration adds a header only when
                    ' the date changes.
                    VSdate = RadRow("vsd_date")
                Next
                BuilderMain.AppendLine("</table>")
            End If
            StrHtml = StrHtml.Replace("[Details]", BuilderMain.ToString)
            PrintAreaDiv.InnerHtml = StrHtml
            ' Printing is queued for the window load event, so the dialog opens after the page,
            ' including the signature image, has loaded.
            RunScript(" $(window).load(function () { window.print(); });", True)
        Catch ex As Exception
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Checks the session user's menu rights for the two wound-certificate print entries. Each
    ''' matching row shows the certificate print button and sets hiduserRights. Rights is returned
    ''' by reference as "O" if any original-print entry exists, else "D" if a duplicate entry
    ''' exists, else it is left unchanged. For example, rows DUP then ORG leave hiduserRights "O",
    ''' and rows ORG then DUP leave it "D", while Rights is "O" in both cases. Returns True, or
    ''' False after logging an exception.
    ''' </summary>
    Private Function LoadSpecificRights(ByRef Rights As String) As Boolean
        Dim blMenu As New MenuBLL
        Dim dtuserRights As New DataTable
        Dim objGenFunction As New GenFunction
        Dim Originalright As String = ""
        Dim Duplicateright As String = ""

        Try

            dtuserRights = blMenu.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "WE", "S", "")
            If dtuserRights.Rows.Count > 0 Then
                For Each dr As DataRow In dtuserRights.Select()
                    ' IIf evaluates both arms, so the IsDBNull test maps a null unique id to ""
                    ' before the comparison. The direct reads inside the block only run for rows
                    ' that already matched a non-null id.
                    If (IIf(IsDBNull(dr("CMENU_UNIQUEID")), "", dr("CMENU_UNIQUEID")) = "ACCWOUNDREGPRINTORG" Or IIf(IsDBNull(dr("CMENU_UNIQUEID")), "", dr("CMENU_UNIQUEID")) = "ACCWOUNDREGPRINTDUP") Then
                        RunScript("$('#imgPrintCertificate').show();", True)
                        If dr("CMENU_UNIQUEID") = "ACCWOUNDREGPRINTORG" Then
                            hiduserRights.Value = "O"
                            Originalright = "O"
                        ElseIf dr("CMENU_UNIQUEID") = "ACCWOUNDREGPRINTDUP" Then
                            hiduserRights.Value = "D"
                            Duplicateright = "D"
                        End If
                    End If
                Next
            End If
            If Originalright <> "" Then
                Rights = "O"
            ElseIf Duplicateright <> "" Then
                Rights = "D"
            End If
            Return True

        Catch ex As Exception
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Page method called from client script to log a certificate print. An empty ArSlno returns
    ''' "false" without saving; otherwise the result of SavePrintLog becomes "true" or "false". A
    ''' missing dictionary key or any other exception is logged and returns an empty string, so
    ''' callers see three distinct outcomes.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function SavePrintCount(ByVal paramData As Dictionary(Of String, String)) As String
        Dim blCertificate As New AccidentRegWoundCertificateBLL
        Try
            If paramData("ArSlno") <> "" Then
                If blCertificate.SavePrintLog(paramData("ArSlno"), paramData("PtNo"), paramData("visitNo"), paramData("Rights")) Then
                    Return "true"
                Else
                    Return "false"
                End If
            Else
                Return "false"
            End If
        Catch ex As Exception
            Dim objGenFunction As New GenFunction
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Builds the radiology results HTML for the patient in PT_NO. A BillNo in the request selects
    ''' results by bill and Serial; otherwise, when both Fdate and Tdate are present, results are
    ''' selected by that date range and the optional PdCode. Returns an empty string when neither is
    ''' given, when nothing is found, or after an error, which it logs and reports through
    ''' ShowError.
    ''' </summary>
    Private Function LoadRadiologyFormatI() As String
        Dim objLabOrder As New LabResultBLL
        Dim objGenFunction As New GenFunction
        Dim dtLabD As New DataTable
        Dim TempBuilder As New System.Text.StringBuilder
        Dim tmpI As Integer
        Dim BaseOPDate As Date
        Dim TillOpDate As Date
        Dim VisitNo As String = ""
        Dim dtSecond As New DataTable
        Dim hospital As New HospitalBLL
        Dim Hospitalinfo As String = ""
        Dim strResultHtml As String = ""
        Dim strPdCode As String
        Try

            strPdCode = ""
            ' PdCode is optional, and its absence means an empty procedure filter.
            If Not IsNothing(Request("PdCode")) Then
                strPdCode = Request("PdCode")
            End If
            ' BillNo takes precedence: when it has any length, the dates are still parsed but not
            ' used in the query.
            If (Request("Fdate") <> "" And Request("Tdate") <> "") Or Len(Request("BillNo")) > 0 Then
                ' The parse results are not used here; an unparsable date leaves its variable at
                ' the Date default.
                If objGenFunction.ConvertToDate(Request("Fdate"), BaseOPDate, "dd/MM/yyyy") Then
                End If
                If objGenFunction.ConvertToDate(Request("Tdate"), TillOpDate, "dd/MM/yyyy") Then
                End If
                If Len(Request("BillNo")) > 0 Then
                    dtLabD = objLabOrder.GetScanResult(Request("PT_NO"), Nothing, Nothing, Request("BillNo").Trim, Request("Serial"), "", "", "", 0, "", 0)

                Else
                    dtLabD = objLabOrder.GetScanResult(Request("PT_NO"), BaseOPDate, TillOpDate, "", "", strPdCode, "", "", 0, "", 0)

                End If
            End If
            ' The remarks box uses only the first result row and is placed once, above all
            ' examinations.
            If dtLabD.Rows.Count > 0 Then

                ' If doctor-viewed or patient-informed remarks exist, show them
                ' in one cell at the top of the html, floating to the right.

                If (Not IsDBNull(dtLabD.Rows(0).Item("DoctorViewRemarks")) Or Not IsDBNull(dtLabD.Rows(0).Item("PatientInformRemarks"))) Then
                    strResultHtml = strResultHtml + "<div style='position:absolute;right:10px; width:50%; float:right;margin-top:-10px'>"
                    If Not IsDBNull(dtLabD.Rows(0).Item("DoctorViewRemarks")) Then
                        strResultHtml = strResultHtml + "    <span class='TLabel'>Doctor Viewed Remarks</span> "
                        strResultHtml = strResultHtml + "    <span class='TValue'>" & Server.HtmlEncode(Trim(dtLabD.Rows(0).Item("DoctorViewRemarks"))) & "</span> "
                    End If
                    If Not IsDBNull(dtLabD.Rows(0).Item("PatientInformRemarks")) Then
                        ' The opening div is already in strResultHtml at this point, so the break
                        ' is added whenever patient remarks follow, separating the two labels.
                        If strResultHtml.Length > 0 Then
                            strResultHtml = strResultHtml + "<br/>"
                        End If
                        strResultHtml = strResultHtml + "    <span class='TLabel'>Patient Informed Remarks</span> "
                        strResultHtml = strResultHtml + "   <span class='TValue'>" & Server.HtmlEncode(Trim(dtLabD.Rows(0).Item("PatientInformRemarks"))) & "</span> "
                    End If
                    strResultHtml = strResultHtml + "</div>"
                End If
                ' Each result row becomes an examination-date header followed by its scan text
                ' and, when present, its impression.
                For tmpI = 0 To (dtLabD.Rows.Count - 1)

                    strResultHtml = strResultHtml + "<div class='Radiology' style='margin-bottom: 12px;'>" +
                        "<div class='DateClass' style='color:black;'>Examination Date : " & objGenFunction.GetDateString(dtLabD.Rows(tmpI).Item("SCAN_DATE"), "dd/MM/yyyy") & "</div>" +
                        "</div>"
                    ' RESULTFORMATINHTML "Y" marks scan data stored as HTML, which is rendered
                    ' through GetRadiologyResultHtml. Any other value is treated as RTF and
                    ' converted with ConvertRtfToText.
                    If dtLabD.Rows(tmpI).Item("RESULTFORMATINHTML") = "Y" Then

                        strResultHtml = strResultHtml + "" & GetRadiologyResultHtml(dtLabD.Rows(tmpI).Item("SCANDATA"), False)
                    Else

                        strResultHtml = strResultHtml + "" & ConvertRtfToText(dtLabD.Rows(tmpI).Item("SCANDATA"), True, True)
                    End If
                    If Not IsDBNull(dtLabD.Rows(tmpI).Item("impression")) Then
                        strResultHtml = strResultHtml + "" & "<div class='ProcTitle' style='color:black;'><b>Impression</b> </div>"
                        ' The impression follows the same format flag as the scan data of its row.
                        If dtLabD.Rows(tmpI).Item("RESULTFORMATINHTML") = "Y" Then

                            strResultHtml = strResultHtml + "<div class='ProcTitle'>" & GetRadiologyResultHtml(dtLabD.Rows(tmpI).Item("impression"), False) & "</div>"
                        Else

                            strResultHtml = strResultHtml + "<div class='ProcTitle'>" & ConvertRtfToText(dtLabD.Rows(tmpI).Item("impression"), True, True) & "</div>"
                        End If

                        strResultHtml = strResultHtml + "<br>"

                    End If
                Next

            End If
            LoadRadiologyFormatI = strResultHtml

        Catch ex As Exception
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            ' On failure the user sees an error dialog and the caller receives an empty string,
            ' which LoadRadiologyPrintFormatI treats as no results.
            RunScript("ShowError('Error','Failed to Load LoadRadiologyFormatI');", False)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Fills RadiologyPrint.html with the same patient and doctor header fields as
    ''' LoadRadiologyPrint. It then inserts radiology results from LoadRadiologyFormatI when Page is
    ''' RADIOLOGY, or lab results from LoadLabResult otherwise, and writes the page into
    ''' PrintAreaDiv.
    ''' </summary>
    Private Sub LoadRadiologyPrintFormatI()
        Dim ODoctor As New DoctorBLL
        Dim dtPatient As New DataTable
        Dim dtDoctorDetails As New DataTable
        Dim objGenFunction As New GenFunction
        Dim hospital As New HospitalBLL
        Dim patient As New PatientBLL
        Dim StrHtml As String = ""
        Dim StrFileName As String = "RadiologyPrint.html"
        Dim sPhysicalPath As String
        Dim filHtml As FileInfo
        Dim HtmlReader As System.IO.StreamReader
        Dim PtDetails As String = ""
        Try
            spTitle.InnerText = ""
            Dim strRegDate As String
            sPhysicalPath = Server.MapPath("~") & "\html\"
            filHtml = New FileInfo(sPhysicalPath & StrFileName)
            HtmlReader = filHtml.OpenText()
            StrHtml = Server.HtmlDecode(HtmlReader.ReadToEnd())
            HtmlReader.Close()
            dtPatient = patient.GetPatientById(Request("PT_NO"), "", "", "", "")
            dtDoctorDetails = ODoctor.GetDatatable("A.DO_CODE = '" & Replace(Request("DoCode"), "'", "''") & "'", "", "", "")
            ' Same blank-row padding as in GraphicalRadOrder, so doctor placeholders print empty
            ' when the code matches no doctor.
            If dtDoctorDetails.Rows.Count = 0 Then dtDoctorDetails.Rows.Add(dtDoctorDetails.NewRow())
            If dtPatient.Rows.Count > 0 Then
                objGenFunction.HospitalInformation(StrHtml, "")
                StrHtml = StrHtml.Replace("[PatientID]", dtPatient.Rows(0)("PT_NO"))
                StrHtml = StrHtml.Replace("[PatientName]", Server.HtmlEncode(StrConv(dtPatient.Rows(0)("PTC_PTNAME"), VbStrConv.ProperCase)))
                StrHtml = StrHtml.Replace("[Sex]", GetGender(dtPatient.Rows(0)("PTC_SEX")))
                StrHtml = StrHtml.Replace("[Age]", dtPatient.Rows(0)("PtAge").ToString())
                If IsDBNull(dtPatient.Rows(0)("PTD_DOB")) Then
                    StrHtml = StrHtml.Replace("[DOB]", "")
                Else
                    StrHtml = StrHtml.Replace("[DOB]", CType(dtPatient.Rows(0)("PTD_DOB"), Date).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))
                End If
                If Request("VisitDate").Trim.Length > 0 Then
                    StrHtml = StrHtml.Replace("[DoVisit]", Server.HtmlEncode(Request("VisitDate")))
                Else

                    StrHtml = StrHtml.Replace("[DoVisit]", "")
                End If

                StrHtml = StrHtml.Replace("[Mobile]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_MOBILE").ToString()))

                StrHtml = StrHtml.Replace("[DoctorName]", dtDoctorDetails.Rows(0)("DocName").ToString())
                StrHtml = StrHtml.Replace("[DocQualification]", dtDoctorDetails.Rows(0)("DocQualification").ToString())
                StrHtml = StrHtml.Replace("[Speciality]", dtDoctorDetails.Rows(0)("DocSpeciality").ToString())
                StrHtml = StrHtml.Replace("[Nationality]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_NATIONALITY").ToString()))

                StrHtml = StrHtml.Replace("[PrintDate]", Date.Now.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))
                If IsDBNull(dtPatient.Rows(0)("PTD_DATE")) Then
                    strRegDate = ""
                Else
                    strRegDate = CType(dtPatient.Rows(0)("PTD_DATE"), Date).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                End If
                StrHtml = StrHtml.Replace("[RegDate]", strRegDate)
                StrHtml = StrHtml.Replace("[UserName]", StrConv(Session("UserName"), VbStrConv.ProperCase))
            End If

            Dim Writter As New StringWriter()
            Dim htmlWriter As New HtmlTextWriter(Writter)
            Dim blOpConsult As New OpConsultBLL
            Dim dtls As New OpConsultDto
            Dim sTreatment As String = ""
            Dim LbData As String = ""
            StrHtml = StrHtml.Replace("[Details]", "")
            StrHtml = StrHtml.Replace("[Treatment]", "")
            dtls = blOpConsult.GetOpConsultation(Request("VisitNo"), Request("pt_no"), Request("DoCode"), "N")
            ' Any Page value other than RADIOLOGY, including none, takes the lab results path.
            If Request("Page") = "RADIOLOGY" Then

                LbData = LoadRadiologyFormatI()

                StrHtml = StrHtml.Replace("[Patient Treatment Summary]", "Radiology Results")
            Else
                LbData = LoadLabResult()
                StrHtml = StrHtml.Replace("[Patient Treatment Summary]", "Lab Results")
            End If
            ' Empty result markup gets no subtitle, and [Lab] is simply cleared.
            If LbData <> "" Then
                If Request("Page") = "RADIOLOGY" Then


                    ' The radiology subtitle is still prepended but hidden with display:none, so
                    ' the results start directly under the page heading set above.
                    LbData = "<h3 class='PrintSubTitle' style='display:none;'>Radiology Results</h3> <br/>" & LbData

                Else
                    LbData = "<h3 class='PrintSubTitle' >Lab Resul</h3> <br/>" & LbData
                End If
            End If

            StrHtml = StrHtml.Replace("[Lab]", LbData)

            PrintAreaDiv.InnerHtml = StrHtml

        Catch ex As Exception
            ' The failure is only logged, and the print area keeps its previous content.
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
