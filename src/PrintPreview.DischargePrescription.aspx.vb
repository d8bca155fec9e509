' Builds the printable discharge prescription for an inpatient. It reads an HTML template from the
' site's html folder and fills the hospital, patient and doctor placeholders. It then replaces
' [PrescDetails], [Diagnosis] and [Allergies] with HTML tables built from business-layer data
' tables, and writes the finished markup into PrintAreaDiv. Query-string values (IPNo, PT_NO,
' DoCode, CVSLNO, TRSLNo) key the lookups. The discharge summary serial (ds_slno) is read first
' because the medicine, other-advice and diagnosis lookups all need it. One StringBuilder is
' reused section by section and cleared between sections.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Globalization
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Exceptions
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Text

Partial Public Class EMR_PrintPreview
    Inherits System.Web.UI.Page

#Region "Load Prescriptions for Dicharge"

    ''' <summary>
    ''' The caller gets no string back on any path, because the ending Return Nothing and the
    ''' function's default value are both Nothing. The real output is the markup assigned to
    ''' PrintAreaDiv, together with the label and text-box values set along the way. If an exception
    ''' occurs before the last assignment, it is logged and PrintAreaDiv is left untouched by this
    ''' method.
    ''' </summary>
    Private Function LoadDischargePrescription() As String
        Dim objDs As New DataTable
        Dim strDischargePresc As String = ""
        Dim fun As New GenFunction
        Dim IpinvestigationBLL As New IPInvestigationBLL
        Dim strAdditionalDetails As String = ""
        Dim debitCode As String = ""
        Dim icode As String = ""
        Dim sbDisch As New StringBuilder
        Dim sr3 As StreamReader
        Dim TimeFrom As DateTime
        Dim TimeTo As DateTime
        Dim TimeFromX As DateTime
        Dim date1 As DateTime
        Dim rt As DateTime
        Dim firstDate As DateTime
        Dim secondDate As DateTime

        Dim cnt As Integer = 0
        Dim BLL As New IPDischargeBLL
        Dim dtOtherAdvice As New DataTable
        ' Asks for the client script that hides #divPeriod, so the period selector does not appear
        ' on the printed page.
        RunScript("$('#divPeriod').hide();", True)

        ' The range is applied only when both hidden dates are non-empty, and both are parsed as
        ' dd/MM/yyyy. If From falls after To (for example the 10th of a month against the 5th),
        ' the method stops before any template or data is loaded.
        If hidFdte.Value <> "" AndAlso hidTdte.Value <> "" Then
            fun.ConvertToDate(hidFdte.Value, TimeFrom, "dd/MM/yyyy")
            fun.ConvertToDate(hidTdte.Value, TimeTo, "dd/MM/yyyy")
            If TimeFrom > TimeTo Then
                strDischargePresc = strDischargePresc.Replace("[Details]", "")
                Return Nothing
            Else
                ' For a valid range, the heading changes from a single date to "from … to …". Both
                ' dates are HTML-encoded before they are written.
                lblInvestOn.InnerHtml = "from"
                lblInvgstTo.Visible = True
                lblInvgstTo.InnerHtml = "to"
                lblFrom.InnerHtml = HtmlText(hidFdte.Value)
                lblTo.InnerHtml = HtmlText(hidTdte.Value)
            End If
        End If

        Try

            spTitle.InnerText = "Doctor's Orders"
            ' The template is read from the application root, so the html folder must exist beside
            ' the page.
            Dim sPath = Server.MapPath("~") + "\html\"
            Dim FI = New FileInfo(sPath + "DischargeMedicationSlip.html")
            sr3 = FI.OpenText()
            ' The template text is HTML-decoded before any placeholder is replaced, so the [..]
            ' tokens are matched against the decoded text.
            strDischargePresc = Server.HtmlDecode(sr3.ReadToEnd())
            sr3.Close()

            ' Hospital and patient details are filled before the doctor and admission placeholders
            ' below, all on the same template string.
            fun.HospitalInformation(strDischargePresc, "")
            PatientDetails(strDischargePresc)

            Dim ipConsultDTO As New IPConsultDto
            Dim consultbll As New IPConsultBLL
            Dim doctordto As New DoctorDto
            Dim doctorbll As New DoctorBLL
            Dim criteria As New Criteria

            Dim dateVal As DateTime = DateTime.Now
            ' The consultation is looked up as of the current time (dateVal). Its OpnKey is kept
            ' in hidOpnKey for the page.
            ipConsultDTO = consultbll.GetIPConsultation(Request("IPNo"), Request("pt_no"), Request("DoCode"), dateVal, Request("CVSLNO"), Request("TRSLNo"), DateTime.MinValue)

            Dim result As DataTable = consultbll.Get_IPAdmissDetails(Request("IPNo"))

            criteria.Add("DoCode", "=", Request("DoCode"), "")
            hidOpnKey.Value = ipConsultDTO.OpnKey
            ' The doctor is found by DoCode, and only the first matching record is used for name,
            ' qualification and speciality.
            doctordto = doctorbll.Retrieve(criteria)(0)
            strDischargePresc = strDischargePresc.Replace("[DoctorName]", HtmlText(doctordto.DocName))
            strDischargePresc = strDischargePresc.Replace("[DocQualification]", HtmlText(doctordto.DocQualification))
            strDischargePresc = strDischargePresc.Replace("[Speciality]", HtmlText(doctordto.Speciality))
            ' The admission date, and the txtFrom/txtTo values, are set only when an admission row
            ' exists for the IP number.
            If result IsNot Nothing AndAlso result.Rows.Count > 0 Then
                date1 = CType(result.Rows(0)("IPD_DATE"), DateTime)
                ' Shows the admission time with seconds and AM/PM, for example 09:05:30 PM.
                strDischargePresc = strDischargePresc.Replace("[AdmitDate]", date1.ToString("dd/MM/yyyy hh:mm:ss tt"))

                ' An explicit range is echoed back into the text boxes. Otherwise the To box shows
                ' today's date.
                If Not (hidFdte.Value = "") And Not (hidTdte.Value = "") Then
                    ' InvariantCulture keeps the "/" in dd/MM/yyyy literal; otherwise the server
                    ' culture's date separator would replace it.
                    txtFrom.Value = TimeFrom.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                    txtTo.Value = TimeTo.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                Else
                    txtFrom.Value = TimeFromX.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                    txtTo.Value = dateVal.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                End If
            End If
            objDs.Clear()

            '---------------- Load Discharge Prescriptions ------------------
            strDischargePresc = strDischargePresc.Replace("[InvgstDetails]", "")
            ' The investigation placeholders are cleared because this view shows only discharge
            ' data.
            strDischargePresc = strDischargePresc.Replace("[Details]", "")
            Dim Disbll As New DischargeSummaryBLL
            Dim BllDis As New IPDischargeBLL
            Dim dtPresc As New DataTable
            Dim dtCountData As New DataTable
            Dim dtPreviewCon As New DataTable
            Dim ds_slno As Int64 = 0
            ' ds_slno stays 0 when no discharge summary row exists. That 0 is then passed to the
            ' medicine, advice and diagnosis lookups.
            dtPreviewCon = Disbll.GetDischargeSummary(Request("IPNO"), Request("CVSLNO"), Request("TRSLNo"), "")
            If dtPreviewCon.Rows.Count > 0 Then
                ds_slno = dtPreviewCon.Rows(0)("DS_SLNO")
            End If

            sbDisch.AppendLine("<table class='TableData' style='width:100%;'>")

            dtPresc = BllDis.GetDischargeMedicines(Request("IPNo"), Request("PT_NO"), ds_slno, "")

            Dim slno As Integer = 1

            ' The columns are made writable so that PrescDate can be overwritten in the loop
            ' below.
            For Each col As DataColumn In dtPresc.Columns
                col.ReadOnly = False
            Next

            If dtPresc IsNot Nothing AndAlso dtPresc.Rows.Count > 0 Then

                For Each si As DataRow In dtPresc.Rows
                    ' A row's MedDate, when present, replaces its PrescDate. All grouping and time
                    ' labels after this point read PrescDate only.
                    If Not IsDBNull(si("MedDate")) Then
                        si("PrescDate") = si("MedDate")
                    Else
                        si("PrescDate") = si("PrescDate")
                    End If
                Next


                Dim dt As New DataTable

                ' dt holds one string per prescription row: the day part of its PrescDate, used as
                ' the grouping key.
                dt.Columns.Add("IPDate", Type.GetType("System.String"))
                Dim irow, irow1 As DataRow
                For i As Integer = 0 To dtPresc.Rows.Count - 1
                    irow = dtPresc.NewRow()
                    irow1 = dt.NewRow()
                    date1 = CType(dtPresc.Rows(i).Item("PrescDate"), DateTime)
                    ' rt is produced by formatting PrescDate to text and parsing it back with the
                    ' same pattern, so it carries the same date and time to the second.
                    fun.ConvertToDate(date1.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture), rt, "dd/MM/yyyy hh:mm:ss tt")
                    ' Rows at 8:00 AM and 9:30 PM on the same day give the same key, so they fall
                    ' under one date heading.
                    Dim dateVisit As String = rt.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                    Dim exists As Boolean
                    exists = dt.Columns("IPDate").ToString().Contains(dateVisit)
                    If exists Then Continue For
                    irow1("IPDate") = rt.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                    dt.Rows.Add(irow1)
                Next
                'Drop duplicate Dates
                Dim view As DataView = dt.DefaultView
                ' With distinct set to True, ToTable keeps the first occurrence of each day in
                ' insertion order. Days therefore print in the order they first appear in dtPresc,
                ' with no re-sorting.
                Dim distinctValues As DataTable = view.ToTable(True, "IPDate")

                ' The header row has ten cells. The first, Date, column holds the day and time
                ' labels; each medicine row leaves it empty.
                sbDisch.AppendLine("<tr>")
                sbDisch.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'>Date</td>")
                sbDisch.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Sl.No</td>")
                sbDisch.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Medicine Name</td>")
                sbDisch.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Dosage</td>")
                sbDisch.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> UOM</td>")
                sbDisch.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Frequency</td>")
                sbDisch.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Route</td>")
                sbDisch.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Period</td>")
                sbDisch.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Qty</td>")
                sbDisch.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Remarks</td>")
                sbDisch.AppendLine("</tr>")


                ' For each distinct day, the whole dtPresc table is scanned again, so the work
                ' grows with days × rows.
                For Each dr As DataRow In distinctValues.Rows
                    fun.ConvertToDate(dr("IPDate"), firstDate, "dd/MM/yyyy")
                    sbDisch.AppendLine("<tr>")
                    ' Each day gets a row with one red cell holding the date.
                    sbDisch.AppendLine("<td class='TableData' style='font-weight: bold; color :red;'>" & firstDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                    sbDisch.AppendLine("</tr>")

                    ' cnt1 counts the medicine rows printed for the current day. It decides
                    ' whether a time label is the first one for that day.
                    Dim cnt1 As Integer = 0


                    For Each dr3 As DataRow In dtPresc.Rows

                        date1 = CType(dr3("PrescDate"), DateTime)
                        fun.ConvertToDate(date1.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture), secondDate, "dd/MM/yyyy hh:mm:ss tt")

                        ' Rows are matched to the day by comparing their dd/MM/yyyy strings, so
                        ' the time of day is ignored here.
                        If firstDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) = secondDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) Then
                            ' The first medicine of a day always gets its time label row.
                            If cnt1 = 0 Then
                                sbDisch.AppendLine("<tr>")
                                sbDisch.AppendLine("<td class='TableData' style='font-weight: bold; color :rgb(196, 192, 101);'>" & secondDate.ToString("hh:mm:ss tt") & "</td>")
                                sbDisch.AppendLine("</tr>")
                            Else
                                If cnt1 > 0 Then
                                    ' Rows come in date order, so the row before this one in the
                                    ' table is the previous row of this date.
                                    If firstDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) = CDate(dtPresc.Rows(dtPresc.Rows.IndexOf(dr3) - 1)("PrescDate")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) AndAlso dtPresc.Rows(dtPresc.Rows.IndexOf(dr3) - 1)("PrescDate") <> dr3("PrescDate") Then
                                        sbDisch.AppendLine("<tr>")
                                        sbDisch.AppendLine("<td class='TableData' style='font-weight: bold;color:rgb(196, 192, 101);'>" & secondDate.ToString("hh:mm:ss tt") & " </td>")
                                        sbDisch.AppendLine("</tr>")
                                    ElseIf dtPresc.Rows(dtPresc.Rows.IndexOf(dr3))("PrescDate") <> dr3("PrescDate") Then
                                        sbDisch.AppendLine("<tr>")
                                        sbDisch.AppendLine("<td class='TableData' style='font-weight: bold;color:rgb(196, 192, 101);'>" & secondDate.ToString("hh:mm:ss tt") & " </td>")
                                        sbDisch.AppendLine("</tr>")
                                    End If
                                Else
                                    sbDisch.AppendLine("<tr>")
                                    sbDisch.AppendLine("<td class='TableData' style='font-weight: bold;color:rgb(196, 192, 101);'>" & secondDate.ToString("hh:mm:ss tt") & " </td>")
                                    sbDisch.AppendLine("</tr>")
                                End If
                            End If
                            ' cnt1 grows only for rows that matched this day.
                            cnt1 = cnt1 + 1


                            sbDisch.AppendLine("<tr>")
                            sbDisch.AppendLine("<td></td>")
                            ' slno is never reset per day. If the first day has three medicines,
                            ' the next day's first medicine is numbered 4.
                            sbDisch.AppendLine("<td>" & slno & "</td>")
                            sbDisch.AppendLine("<td> " & HtmlText(dr3("MedicineName")) & "</td>")

                            ' For multi-frequency items, the dosage and frequency cells are built
                            ' from the item's multi-dosage rows, fetched by IP number, summary
                            ' serial and item code. Each entry goes on its own line.
                            If dr3("MultiFrequency") = "Y" Then
                                Dim dtDischargeItemMultiDosage As New DataTable
                                dtDischargeItemMultiDosage = BLL.GetDischargeMedicineMultiDosageDt(dr3("Ip_No"), dr3("ds_slno"), dr3("itemcode"))
                                Dim strDosage As String = ""
                                Dim strFrequency As String = ""
                                Dim MultiDosage As Boolean = True
                                For Each drItemMultiDosage As DataRow In dtDischargeItemMultiDosage.Rows
                                    ' Val yields 0 for text that does not start with a number. So
                                    ' if any entry is zero, negative or non-numeric (for example
                                    ' "1" and ""), the cell falls back to the row's single Dosage
                                    ' value. The frequency cell still lists every entry.
                                    If Val(drItemMultiDosage("ItemMultiDose")) <= 0 Then
                                        MultiDosage = False
                                    End If
                                    strDosage = strDosage & HtmlText(drItemMultiDosage("ItemMultiDose")) & "<br />"
                                    ' Each frequency line is the frequency, a space, then period
                                    ' and period days joined with no separator. The whole line is
                                    ' encoded once.
                                    strFrequency = strFrequency & HtmlText(drItemMultiDosage("ItemMultiFreq") & " " & drItemMultiDosage("ItemMultiPeriod") & drItemMultiDosage("ItemMultiPeriodDays")) & "<br />"
                                Next
                                If MultiDosage Then
                                    sbDisch.AppendLine("<td class='TableData'>" & strDosage & "</td>")
                                Else
                                    sbDisch.AppendLine("<td class='TableData'>" & HtmlText(IIf(IsDBNull(dr3("Dosage")), "", dr3("Dosage"))) & "</td>")
                                End If
                                sbDisch.AppendLine("<td class='TableData'>" & HtmlText(dr3("UOM")) & "</td>")
                                sbDisch.AppendLine("<td class='TableData'>" & strFrequency & "</td>")
                            Else
                                sbDisch.AppendLine("<td class='TableData'>" & HtmlText(IIf(IsDBNull(dr3("Dosage")), "", dr3("Dosage"))) & "</td>")
                                sbDisch.AppendLine("<td class='TableData'>" & HtmlText(IIf(IsDBNull(dr3("UOM")), "", dr3("UOM"))) & "</td>")
                                sbDisch.AppendLine("<td class='TableData'>" & HtmlText(IIf(IsDBNull(dr3("Frequency")), "", dr3("Frequency"))) & "</td>")
                            End If
                            sbDisch.AppendLine("<td class='TableData'>" & HtmlText(IIf(IsDBNull(dr3("Route")), "", dr3("Route"))) & "</td>")
                            ' Period and its type description are joined with a space, for example
                            ' "5 Days". A null part becomes empty.
                            sbDisch.AppendLine("<td class='TableData'>" & HtmlText(IIf(IsDBNull(dr3("Period")), "", dr3("Period")) & " " & IIf(IsDBNull(dr3("PeriodTypeDesc")), "", dr3("PeriodTypeDesc"))) & "</td>")
                            sbDisch.AppendLine("<td> " & HtmlText(dr3("Total_Qty")) & "</td>")
                            sbDisch.AppendLine("<td> " & HtmlText(dr3("REMARKS")) & "</td>")

                            Dim remarks = ""

                            sbDisch.AppendLine("</tr>")
                            slno = slno + 1
                        End If

                    Next
                Next
            Else
                ' With no medicine rows, the table holds a single "Prescriptions not found" cell
                ' instead of the header and day rows.
                sbDisch.AppendLine("<tr>")
                sbDisch.AppendLine("<td>Prescriptions not found</td>")
                sbDisch.AppendLine("</tr>")

            End If

            sbDisch.AppendLine("</table>")

            Dim sOther As New StringBuilder
            ' TabularOtherAdv=Y shows other advice as a numbered item table. Any other value shows
            ' the free-text OthAdvice from the discharge summary.
            If Request("TabularOtherAdv") = "Y" Then
                dtOtherAdvice = BLL.LoadOtherAdvice(Request("IPNO"), ds_slno)
                If dtOtherAdvice.Rows.Count > 0 Then
                    sOther.AppendLine("<table class='TableData FS11 TableDataHover' style='width: 100%; text-align: left;'>")
                    sOther.AppendLine("<tr class='TableHead'> <td colspan='7'><strong>Other Advice</strong> </td>")
                    sOther.AppendLine("<tr class='TableHead'>")
                    sOther.AppendLine("<th width='1%'> Sl#  </th>")
                    sOther.AppendLine("<th width='20%'>Medicine </th>")
                    sOther.AppendLine("<th width='10%'>Dosage</th>")
                    sOther.AppendLine("<th width='10%'>Frequency</th>")
                    sOther.AppendLine("<th width='10%'>Route</th>")
                    sOther.AppendLine("<th width='10%'>Remarks</th>")
                    sOther.AppendLine("<th width='10%'>Period</th>")
                    For Each dro As DataRow In dtOtherAdvice.Rows
                        sOther.AppendLine("<tr>")
                        sOther.AppendLine("<td class='TableData'>" & HtmlText(IIf(IsDBNull(dro("OthItemSlno")), "", dro("OthItemSlno"))) & "</td>")
                        sOther.AppendLine("<td class='TableData'>" & HtmlText(IIf(IsDBNull(dro("OthMedName")), "", dro("OthMedName"))) & "</td>")
                        ' A dosage of 0 shows as blank rather than "0".
                        sOther.AppendLine("<td class='TableData'>" & HtmlText(IIf(dro("OthDosage") = 0, "", dro("OthDosage"))) & "</td>")
                        sOther.AppendLine("<td class='TableData'>" & HtmlText(IIf(IsDBNull(dro("OthFreq")), "", dro("OthFreq"))) & "</td>")
                        sOther.AppendLine("<td class='TableData'>" & HtmlText(IIf(IsDBNull(dro("OthRoute")), "", dro("OthRoute"))) & "</td>")
                        sOther.AppendLine("<td class='TableData'>" & HtmlText(IIf(IsDBNull(dro("OthRemark")), "", dro("OthRemark"))) & "</td>")
                        ' A period of 0 shows blank. Otherwise the period and its type description
                        ' are joined without a space.
                        sOther.AppendLine("<td class='TableData'>" & HtmlText(IIf(dro("OthPeriod") = 0, "", dro("OthPeriod") & IIf(IsDBNull(dro("OthPeriodTypeDesc")), "", dro("OthPeriodTypeDesc")))) & "</td>")
                        sOther.AppendLine("</tr>")
                    Next
                    sOther.AppendLine("</table>")
                End If
            Else
                dtOtherAdvice = BLL.GetIpDischargeSummaryDt(Request("IPNo"), Request("PT_NO"), ds_slno, "", "")
                ' The free-text block is added only when the summary row exists and OthAdvice is
                ' not null; otherwise no advice section appears.
                If dtOtherAdvice.Rows.Count > 0 AndAlso Not IsDBNull(dtOtherAdvice.Rows(0)("OthAdvice")) Then
                    sOther.AppendLine("<table class='TableData' style='width:100%;'>")
                    sOther.AppendLine("<tbody><tr>")
                    sOther.AppendLine("<td colspan='2'><b>Other Advices</b></td>")
                    sOther.AppendLine("</tr>")
                    sOther.AppendLine("<tr>")
                    ' The chain of white-space rules keeps the advice's own line breaks while
                    ' wrapping long words, whichever rule the browser supports.
                    sOther.AppendLine("<td colspan='2' style='  white-space: pre;  white-space: pre-wrap;  white-space: pre-line;  white-space: -pre-wrap;  white-space: -o-pre-wrap; white-space: -moz-pre-wrap;  white-space: -hp-pre-wrap;  word-wrap: break-word;'>" & HtmlText(dtOtherAdvice.Rows(0)("OthAdvice")) & "</td>")
                    sOther.AppendLine("</tr>")
                    sOther.AppendLine("</tbody></table>")
                End If
            End If
            strDischargePresc = strDischargePresc.Replace("[PrescHeading]", "Prescription Details")
            ' The medicine table and the other-advice block share one placeholder, with medicines
            ' first.
            strDischargePresc = strDischargePresc.Replace("[PrescDetails]", sbDisch.ToString() & sOther.ToString())
            ' Cleared so the diagnosis section starts from an empty builder.
            sbDisch.Clear()

            '----------------Load Discharge Diagnosis ------------------------------
            Dim diag As New DiagnosisBLL

            Dim isSecondaryShown As Boolean = False
            Dim Ispage2 As Boolean = False
            Dim dtDiagnosis As New DataTable
            Dim objDischargeBLL As New IPDischargeBLL
            ' Diagnoses are loaded by patient number and the same discharge summary serial as the
            ' medicines.
            dtDiagnosis = objDischargeBLL.LoadDischargeDiagnosis(Request("Pt_No"), ds_slno, "")
            ' The table tags are written only when rows exist. With none, [Diagnosis] is replaced
            ' by an empty string.
            If dtDiagnosis.Rows.Count > 0 Then
                sbDisch.AppendLine(" <table class='TableData' style='width:100%;'>")
                sbDisch.AppendLine("<tr ><td  class='PrintSubTitle'>Diagnosis</td><td>&nbsp;</td></tr>")
            End If
            ' Sorting on PRIMARY ascending puts principal rows (1) before secondary rows (2).
            ' Every principal row is labelled. Only the first secondary row gets the Secondary
            ' label, guarded by isSecondaryShown. Any other value gets an empty label cell.
            For Each dr1 As DataRow In dtDiagnosis.Select("", "PRIMARY")
                sbDisch.AppendLine("    <tr>")
                If dr1("PRIMARY") = 2 And isSecondaryShown = False Then
                    isSecondaryShown = True
                    sbDisch.AppendLine("   <td style='width:15%;' >Secondary Diagnosis </td>")
                ElseIf dr1("PRIMARY") = 1 Then
                    sbDisch.AppendLine("   <td>Principal Diagnosis </td>")
                Else
                    sbDisch.AppendLine("   <td>&nbsp;</td>")
                End If

                ' Rows with ODN_REPORT equal to 1 get a "? " before the ICD code.
                If (dr1("ODN_REPORT") = 1) Then
                    sbDisch.AppendLine("<td>? ")
                Else
                    sbDisch.AppendLine("<td> ")
                End If
                sbDisch.AppendLine("<b>" & HtmlText(dr1("ICD_CODE")) & "</b> - " & HtmlText(dr1("ICC_DESC")) & "</td></tr>")
            Next

            If dtDiagnosis.Rows.Count > 0 Then
                sbDisch.AppendLine("</table>")
            End If

            ' Only the diagnosis markup is in the builder at this point, because it was cleared
            ' after the prescription section.
            strDischargePresc = strDischargePresc.Replace("[Diagnosis]", sbDisch.ToString())

            '----------------Load Discharge Allergies ------------------------------
            Dim allergies As New AllergiesBLL
            Dim dtoAllergiesCon As New DataTable
            Dim dtOtherall As New DataTable
            sbDisch.Clear()
            ' Both lists come from the same call with the same count argument. The list fetched
            ' with "D" is shown under "Allergic to", and the one fetched with "X" is shown under
            ' "Other Allergies".
            dtoAllergiesCon = allergies.RetrieveAsDt(Request("PT_NO"), 50, "D")
            dtOtherall = allergies.RetrieveAsDt(Request("PT_NO"), 50, "X")

            ' As with diagnoses, each allergy table and its heading appear only when that list has
            ' rows, so an empty list adds nothing.
            If dtoAllergiesCon.Rows.Count > 0 Then
                sbDisch.AppendLine(" <table class='TableData' style='width:100%;'>")
            End If

            Dim count_drugs = 1

            If dtoAllergiesCon.Rows.Count > 0 Then
                sbDisch.AppendLine("    <tr>")
                sbDisch.AppendLine("   <td  style='color: #000; background-color: #DDDDDD; height: 25px; margin-bottom: 5px;font-weight: bold;'>Allergic to</td>")
                sbDisch.AppendLine("   </tr>")
            End If

            For Each dr2 As DataRow In dtoAllergiesCon.Rows
                sbDisch.AppendLine("    <tr>")
                ' Proper-case conversion covers the whole entry, including the medicine item in
                ' parentheses when that item is not null.
                sbDisch.AppendLine("   <td>" & count_drugs & ". " & HtmlText(StrConv(dr2("GenericName") & IIf(IsDBNull(dr2("MedicineItem")), "", " (" & dr2("MedicineItem") & ") "), VbStrConv.ProperCase)) & "</td>")
                sbDisch.AppendLine("   </tr>")
                count_drugs = count_drugs + 1
            Next
            If dtoAllergiesCon.Rows.Count > 0 Then
                sbDisch.AppendLine(" </table>")
            End If

            '''' Other Allegies Details

            If dtOtherall.Rows.Count > 0 Then
                sbDisch.AppendLine(" <table class='TableData' style='width:100%;'>")
            End If

            ' Numbering restarts at 1 for the second allergy list.
            count_drugs = 1
            If dtOtherall.Rows.Count > 0 Then
                sbDisch.AppendLine("    <tr>")
                sbDisch.AppendLine("   <td  class='PrintSubTitle'>Other Allergies</td>")
                sbDisch.AppendLine("   </tr>")
            End If
            For Each dr6 As DataRow In dtOtherall.Rows
                sbDisch.AppendLine("    <tr>")
                ' Each entry reads as the allergy type followed by the allergy text in
                ' parentheses, proper-cased as one string.
                sbDisch.AppendLine("   <td>" & count_drugs & ". " & HtmlText(StrConv(dr6("ALGYTYPE") & " (" & dr6("OtherAllergy") & ") ", VbStrConv.ProperCase)) & "</td>")
                sbDisch.AppendLine("   </tr>")
                count_drugs = count_drugs + 1
            Next
            If dtOtherall.Rows.Count > 0 Then
                sbDisch.AppendLine(" </table>")
            End If

            ' The combined allergy markup replaces [Allergies], which is the last placeholder this
            ' method fills.
            strDischargePresc = strDischargePresc.Replace("[Allergies]", sbDisch.ToString())

            ' The assembled page becomes visible only here. An exception at any earlier step
            ' leaves PrintAreaDiv unassigned by this method.
            PrintAreaDiv.InnerHtml = strDischargePresc

        Catch ex As Exception
            Dim objGen As New GenFunction
            ' The log entry records the method name, the exception message and the raw request
            ' URL, so a failed print can be traced to its query string.
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message() & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Function
#End Region

End Class
