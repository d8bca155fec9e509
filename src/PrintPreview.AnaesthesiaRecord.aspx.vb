' Builds a printable anaesthesia record by reading an HTML template from the application's html
' folder and replacing bracketed placeholders such as [DoctorName], [MONITORING] and [Vitals] with
' field values and generated HTML tables. Query-string values (pt_no, AnCode, DoCode, IPNO,
' VisitNo, OPIP, VisitDate) select which rows the business-layer objects return. The record header
' is fetched first, and the monitoring table and detail lists are filled only when that header row
' exists. Vitals are then built from outpatient or inpatient readings, depending on OPIP, with
' blood pressure chart markup produced through GetChart. The finished text is placed in
' PrintAreaDiv and, when the template carries a PDFFORMAT marker, is also passed to a PDF
' generator; every exception is logged and not rethrown.
Imports System.IO
Imports System.Data
Imports System.Reflection
Imports System.Text
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports CylazaFx40.Mediware.CAS.Core
Imports CylazaFx40.Mediware.CAS.Domain


Partial Class EMR_PrintPreview

    Inherits System.Web.UI.Page
#Region "OtherFunctionalityDetail"

#Region "LoadAnasthesiaRecord"
    ''' <summary>
    ''' The whole method runs inside one Try block, so any failure is only written to the log file.
    ''' Examples are a missing template file, no doctor row for DoCode, a non-numeric AnCode
    ''' reaching CLng, or a PDF error. If the failure comes before PrintAreaDiv is assigned, that
    ''' div is never filled. sGrid is the single working copy of the template, and every step below
    ''' rewrites it in turn.
    ''' </summary>
    Private Sub LoadAnasthesiaRecord()
        Dim g As GenFunction
        Dim OptoneBLL As New OperationNotesBLL
        Dim dt As New DataTable
        Dim sGrid As String = ""
        Dim dtValue As DataTable
        Dim dtInvestValue As DataTable

        Dim sb As StringBuilder
        Dim hospitalSetting As HospitalSettingsDto
        ' Running serial number shared by the Airway, IV access and Regional tables. It is set to
        ' zero once here and never reset between them, so the numbering carries on from one table
        ' to the next.
        Dim cnt As Integer
        ' Holds "Y" or "N" and decides at the end whether the finished HTML is also sent to the
        ' PDF generator.
        Dim sPDFFORMAT As String

        Dim sAbnormal As String = ""
        Dim sBloodgroup As String = ""
        Dim sHeight As String = ""
        Dim sWeight As String = ""
        Dim sIPNO As String = ""

        sb = New StringBuilder()

        g = New GenFunction

        cnt = 0
        sPDFFORMAT = "N"
        dtInvestValue = New DataTable
        dtValue = New DataTable
        hospitalSetting = New HospitalSettingsDto

        Try
            ' The template path is the application root plus html\AnasthesiaRecord.htm. HtmlDecode
            ' turns any entities in the stored file back into characters before any placeholder is
            ' searched for.
            Dim sPath As String = Server.MapPath("~") & "\html\"
            Dim file As FileInfo = New FileInfo(sPath & "AnasthesiaRecord.htm")
            Dim reader As StreamReader = file.OpenText()
            sGrid = Server.HtmlDecode(reader.ReadToEnd())
            reader.Close()
            ' Both helpers receive the whole template string before the doctor placeholders below
            ' are handled.
            g.HospitalInformation(sGrid, "")
            PatientDetails(sGrid)
            ' IndexOf returns -1 when the marker is absent and 0 when the template begins with it.
            ' Only a marker found after the first character switches PDF output on; a template
            ' whose text starts with PDFFORMAT stays "N".
            If sGrid.IndexOf("PDFFORMAT") > 0 Then
                sPDFFORMAT = "Y"
            End If

            Dim DoctorCriteria As Criteria
            Dim doctorBll As DoctorBLL
            Dim DoctorDet As DoctorDto
            Dim docrSetting As DoctorSettingsDto
            Dim objConsultBLL As IPConsultBLL
            Dim objSettingsBLL As SettingsBLL
            Dim sw As StringWriter
            Dim sWr As HtmlTextWriter

            DoctorDet = New DoctorDto
            doctorBll = New DoctorBLL
            objConsultBLL = New IPConsultBLL
            DoctorCriteria = New Criteria
            objSettingsBLL = New SettingsBLL()
            docrSetting = New DoctorSettingsDto

            ' Hospital settings are loaded once and reused much later as the temperature unit on
            ' the inpatient vitals path. Doctor settings are keyed by the same DoCode used for the
            ' doctor lookup.
            hospitalSetting = objSettingsBLL.GetHospitalSettings
            docrSetting = objSettingsBLL.GetDoctorSettings(Request("DoCode"))

            DoctorCriteria.Add("DoCode", "=", Request("DoCode"), "")

            ' Retrieve returns a collection and its first element is taken directly. If no doctor
            ' matches DoCode, the indexing throws and the rest of the page is skipped through the
            ' Catch.
            DoctorDet = doctorBll.Retrieve(DoctorCriteria)(0)

            sGrid = sGrid.Replace("[DoctorName]", DoctorDet.DocName.ToString())
            sGrid = sGrid.Replace("[DocQualification]", DoctorDet.DocQualification.ToString())
            sGrid = sGrid.Replace("[Speciality]", DoctorDet.Speciality.ToString())
            sGrid = sGrid.Replace("[capVisitDate]", "Date")

            ' In Visual Basic a Nothing string compares equal to "", so a null consult type or OPD
            ' number also takes the blank branch. Either way the bracket text is removed from the
            ' print.
            If docrSetting.DrConsultType <> "" Then
                sGrid = sGrid.Replace("[ConsultType]", docrSetting.DrConsultType)
            Else
                sGrid = sGrid.Replace("[ConsultType]", "")
            End If

            If docrSetting.DirectOPDNumber <> "" Then
                sGrid = sGrid.Replace("[OPDNumber]", docrSetting.DirectOPDNumber)
            Else
                sGrid = sGrid.Replace("[OPDNumber]", "")
            End If

            sw = New StringWriter()
            sWr = New HtmlTextWriter(sw)

            dtValue.Clear()
            ' The header row is fetched with CLng on AnCode, which throws for a non-numeric value.
            ' The later monitoring and detail calls use Val instead, which yields 0 for the same
            ' input.
            dtValue = OptoneBLL.GetAnaesthesiaRecord(Request("pt_no"), CLng(Request("AnCode")), Request("DoCode"), Request("IPNO"), Request("VisitNo"))

            ' Everything up to the matching End If depends on a header row. When none is returned,
            ' the record placeholders ([ORNO], [SURGEON], [MONITORING], [Airway] and the rest)
            ' stay in the text unchanged.
            If Not dtValue Is Nothing AndAlso dtValue.Rows.Count > 0 Then

                ' Concatenating an empty string turns a DBNull column into "" before HtmlEncode,
                ' so null fields print blank instead of raising an error.
                sGrid = sGrid.Replace("[ORNO]", Server.HtmlEncode(dtValue.Rows(0)("THC_DESC") & ""))
                sGrid = sGrid.Replace("[NPOSTATUS]", Server.HtmlEncode(dtValue.Rows(0)("NPOSTATUS") & ""))
                sGrid = sGrid.Replace("[PHSTATUS]", Server.HtmlEncode(dtValue.Rows(0)("PHSTATUS") & ""))

                ' A null date leaves [AN_DATE] in the output. Otherwise the value is formatted
                ' with day/month/year and a 12-hour clock, so a time of 14:05:09 prints as
                ' 02:05:09 PM.
                If Not IsDBNull(dtValue.Rows(0)("AN_DATE")) Then
                    sGrid = sGrid.Replace("[AN_DATE]", g.GetDateString(CDate(dtValue.Rows(0)("AN_DATE")), "dd/MM/yyyy hh:mm:ss tt"))
                End If

                ' These free-text fields escape only < and > by hand, so characters such as & and
                ' quotes pass through unchanged, unlike the HtmlEncode fields around them.
                ' ToString on a DBNull value gives an empty string.
                sGrid = sGrid.Replace("[LARYNGOSCOPY]", dtValue.Rows(0)("LARYNGOSCOPY").ToString().Replace("<", "&lt;").Replace(">", "&gt;") & "")
                sGrid = sGrid.Replace("[AIRWAY_PACK]", dtValue.Rows(0)("AIRWAY_PACK").ToString().Replace("<", "&lt;").Replace(">", "&gt;") & "")
                sGrid = sGrid.Replace("[REGIONAL_DETAILS]", dtValue.Rows(0)("REGIONAL_DETAILS").ToString().Replace("<", "&lt;").Replace(">", "&gt;") & "")
                sGrid = sGrid.Replace("[BLOODLOSS]", Server.HtmlEncode(dtValue.Rows(0)("BLOODLOSS") & ""))
                sGrid = sGrid.Replace("[DURSURGERY]", Server.HtmlEncode(dtValue.Rows(0)("DURSURGERY") & ""))
                sGrid = sGrid.Replace("[DURANAESTHASIA]", Server.HtmlEncode(dtValue.Rows(0)("DURANAESTHASIA") & ""))

                sGrid = sGrid.Replace("[SPECIALINSTRUCT]", dtValue.Rows(0)("SPECIALINSTRUCT").ToString().Replace("<", "&lt;").Replace(">", "&gt;") & "")
                sGrid = sGrid.Replace("[INTRAOP_INVEST]", dtValue.Rows(0)("INTRAOP_INVEST").ToString().Replace("<", "&lt;").Replace(">", "&gt;") & "")
                sGrid = sGrid.Replace("[INTRAOP_COURSE]", dtValue.Rows(0)("INTRAOP_COURSE").ToString().Replace("<", "&lt;").Replace(">", "&gt;") & "")


                sGrid = sGrid.Replace("[DURSURGERY_UNIT]", Server.HtmlEncode(dtValue.Rows(0)("DURSURGERY_UNIT") & ""))
                sGrid = sGrid.Replace("[DURANAESTHASIA_UNIT]", Server.HtmlEncode(dtValue.Rows(0)("DURANAESTHASIA_UNIT") & ""))
                sGrid = sGrid.Replace("[BLOOD_UNIT]", Server.HtmlEncode(dtValue.Rows(0)("BLOOD_UNIT") & ""))

                sGrid = sGrid.Replace("[AN_MEDICINE]", dtValue.Rows(0)("AN_MEDICINE").ToString().Replace("<", "&lt;").Replace(">", "&gt;") & "")

                ' From here on, dtValue is reassigned by each query. The monitoring call passes
                ' AnCode through Val and uses 0 as its second argument.
                dtValue = OptoneBLL.GetAnasthesiaMonitoring(Val(Request("AnCode")), 0)
                If dtValue.Rows.Count > 0 Then
                    ' Rows are copied into a new table ordered by AMD_TIMEFROM, so the header
                    ' cells and every data row below walk the intervals in the same order.
                    ' CopyToDataTable throws on an empty selection, which is why it is reached
                    ' only after the row count check.
                    dtValue = dtValue.Select("", "AMD_TIMEFROM").CopyToDataTable
                    Dim sbMonitoring As New System.Text.StringBuilder
                    ' The first table lists only intervals that have a medication value. Its
                    ' header and its single Medication row use the same filter and sort, so their
                    ' column counts match. An interval without medication appears only in the
                    ' second table.
                    sbMonitoring.AppendLine("<table class='ClsMonitoring' style='width:100%;' cellspacing='0' cellpadding='0'>")
                    sbMonitoring.AppendLine("<tr>")
                    sbMonitoring.AppendLine("<th class='TableHead' align='left' style='width:2%;' ></th>")
                    For Each dr As Data.DataRow In dtValue.Select("AMC_MEDICATION is not null", "AMD_TIMEFROM")
                        ' Each header shows the interval as two 12-hour times, for example
                        ' 09:00:00 AM to 09:15:00 AM. CDate throws if either time column is null,
                        ' and that ends the whole method through the Catch.
                        sbMonitoring.AppendLine("<th class='TableHead' align='left' style='width:5%;' >" & g.GetDateString(CDate(dr("AMD_TIMEFROM")), "hh:mm:ss tt") & " to " & g.GetDateString(CDate(dr("AMD_TIMETO")), "hh:mm:ss tt") & "</th>")
                    Next
                    sbMonitoring.AppendLine("</tr>")

                    sbMonitoring.AppendLine("<tr>")
                    sbMonitoring.AppendLine("<td class='TableData' style='vertical-align: top;'>Medication</td>")
                    For Each dr As Data.DataRow In dtValue.Select("AMC_MEDICATION is not null", "AMD_TIMEFROM")
                        sbMonitoring.AppendLine("<td align='left' style='width:5%;' >" & Server.HtmlEncode(dr("AMC_MEDICATION") & "") & "</td>")
                    Next
                    sbMonitoring.AppendLine("</tr>")
                    sbMonitoring.AppendLine("</table>")


                    ' The second table has one column for every interval. Its headers iterate
                    ' dtValue.Rows, which is already in AMD_TIMEFROM order after the copy above,
                    ' matching the value rows beneath.
                    sbMonitoring.AppendLine("<table class='ClsMonitoring' style='width:100%;' cellspacing='0' cellpadding='0'>")
                    sbMonitoring.AppendLine("<tr>")
                    sbMonitoring.AppendLine("<th class='TableHead' align='left' style='width:2%;' ></th>")
                    For Each dr As Data.DataRow In dtValue.Rows
                        sbMonitoring.AppendLine("<th class='TableHead' align='left' style='width:5%;' >" & g.GetDateString(CDate(dr("AMD_TIMEFROM")), "hh:mm:ss tt") & " to " & g.GetDateString(CDate(dr("AMD_TIMETO")), "hh:mm:ss tt") & "</th>")
                    Next
                    sbMonitoring.AppendLine("</tr>")

                    sbMonitoring.AppendLine("<tr>")
                    ' Flag rows print a check mark only when the column text is exactly "Y". Null,
                    ' "N", lowercase "y" or any other value leaves the cell empty.
                    sbMonitoring.AppendLine("<td class='TableData' style='vertical-align: top;'>INCISION</td>")
                    For Each dr As Data.DataRow In dtValue.Rows
                        sbMonitoring.AppendLine("<td align='left' style='width:5%;' >" & IIf(dr("AMC_INCISION") & "" = "Y", "<p>&#10004;</p>", "") & "</td>")
                    Next
                    sbMonitoring.AppendLine("</tr>")

                    sbMonitoring.AppendLine("<tr>")
                    sbMonitoring.AppendLine("<td class='TableData' style='vertical-align: top;'>CLOSURE</td>")
                    For Each dr As Data.DataRow In dtValue.Rows
                        sbMonitoring.AppendLine("<td align='left' style='width:5%;' >" & IIf(dr("AMC_CLOSURE") & "" = "Y", "<p>&#10004;</p>", "") & "</td>")
                    Next
                    sbMonitoring.AppendLine("</tr>")

                    sbMonitoring.AppendLine("<tr>")
                    sbMonitoring.AppendLine("<td class='TableData' style='vertical-align: top;'>ECG</td>")
                    For Each dr As Data.DataRow In dtValue.Rows
                        sbMonitoring.AppendLine("<td align='left' style='width:5%;' >" & IIf(dr("AMC_ECG") & "" = "Y", "<p>&#10004;</p>", "") & "</td>")
                    Next
                    sbMonitoring.AppendLine("</tr>")

                    sbMonitoring.AppendLine("<tr>")
                    sbMonitoring.AppendLine("<td class='TableData' style='vertical-align: top;'>NIBP</td>")
                    For Each dr As Data.DataRow In dtValue.Rows
                        sbMonitoring.AppendLine("<td align='left' style='width:5%;' >" & IIf(dr("AMC_NIBP") & "" = "Y", "<p>&#10004;</p>", "") & "</td>")
                    Next
                    sbMonitoring.AppendLine("</tr>")

                    sbMonitoring.AppendLine("<tr>")
                    sbMonitoring.AppendLine("<td class='TableData' style='vertical-align: top;'>ART BP</td>")
                    For Each dr As Data.DataRow In dtValue.Rows
                        sbMonitoring.AppendLine("<td align='left' style='width:5%;' >" & IIf(dr("AMC_ARTBP") & "" = "Y", "<p>&#10004;</p>", "") & "</td>")
                    Next
                    sbMonitoring.AppendLine("</tr>")

                    sbMonitoring.AppendLine("<tr>")
                    sbMonitoring.AppendLine("<td class='TableData' style='vertical-align: top;'>PULSE</td>")

                    For Each dr As Data.DataRow In dtValue.Rows
                        sbMonitoring.AppendLine("<td align='left' style='width:5%;' >" & IIf(dr("AMC_PULSE") & "" = "Y", "<p>&#10004;</p>", "") & "</td>")
                    Next
                    sbMonitoring.AppendLine("</tr>")

                    sbMonitoring.AppendLine("<tr>")
                    sbMonitoring.AppendLine("<td class='TableData' style='vertical-align: top;'>PNS</td>")
                    For Each dr As Data.DataRow In dtValue.Rows
                        sbMonitoring.AppendLine("<td align='left' style='width:5%;' >" & IIf(dr("AMC_PNS") & "" = "Y", "<p>&#10004;</p>", "") & "</td>")
                    Next
                    sbMonitoring.AppendLine("</tr>")


                    sbMonitoring.AppendLine("<tr>")
                    sbMonitoring.AppendLine("<td class='TableData' style='vertical-align: top;'>Ventilator</td>")
                    For Each dr As Data.DataRow In dtValue.Rows
                        ' Value rows print the stored text HTML-encoded, with null shown as an
                        ' empty cell. Each row again iterates dtValue.Rows, so cells line up under
                        ' the interval headers.
                        sbMonitoring.AppendLine("<td align='left' style='width:5%;' >" & Server.HtmlEncode(dr("AMC_Ventilator") & "") & "</td>")
                    Next
                    sbMonitoring.AppendLine("</tr>")

                    sbMonitoring.AppendLine("<tr>")
                    sbMonitoring.AppendLine("<td class='TableData' style='vertical-align: top;'>Tidal Volume</td>")
                    For Each dr As Data.DataRow In dtValue.Rows
                        sbMonitoring.AppendLine("<td align='left' style='width:5%;' >" & Server.HtmlEncode(dr("AMC_TidalVolume") & "") & "</td>")
                    Next
                    sbMonitoring.AppendLine("</tr>")

                    sbMonitoring.AppendLine("<tr>")
                    sbMonitoring.AppendLine("<td class='TableData' style='vertical-align: top;'>Frequency</td>")
                    For Each dr As Data.DataRow In dtValue.Rows
                        sbMonitoring.AppendLine("<td  align='left' style='width:5%;' >" & Server.HtmlEncode(dr("AMC_Frequency") & "") & "</td>")
                    Next
                    sbMonitoring.AppendLine("</tr>")

                    sbMonitoring.AppendLine("<tr>")
                    sbMonitoring.AppendLine("<td class='TableData' style='vertical-align: top;'>Position</td>")
                    For Each dr As Data.DataRow In dtValue.Rows
                        sbMonitoring.AppendLine("<td  align='left' style='width:5%;' >" & Server.HtmlEncode(dr("PO_DESC") & "") & "</td>")
                    Next
                    sbMonitoring.AppendLine("</tr>")


                    sbMonitoring.AppendLine("<tr>")
                    sbMonitoring.AppendLine("<td class='TableData' style='vertical-align: top;'>Fluids</td>")
                    For Each dr As Data.DataRow In dtValue.Rows
                        sbMonitoring.AppendLine("<td  align='left' style='width:5%;' >" & Server.HtmlEncode(dr("AMC_Fluids") & "") & "</td>")
                    Next
                    sbMonitoring.AppendLine("</tr>")

                    sbMonitoring.AppendLine("<tr>")
                    sbMonitoring.AppendLine("<td class='TableData' style='vertical-align: top;'>Urine Output</td>")
                    For Each dr As Data.DataRow In dtValue.Rows
                        sbMonitoring.AppendLine("<td align='left' style='width:5%;' >" & Server.HtmlEncode(dr("AMN_URINE") & "") & "</td>")
                    Next
                    sbMonitoring.AppendLine("</tr>")

                    sbMonitoring.AppendLine("<tr>")
                    sbMonitoring.AppendLine("<td class='TableData' style='vertical-align: top;'>Torniquet</td>")
                    For Each dr As Data.DataRow In dtValue.Rows
                        sbMonitoring.AppendLine("<td align='left' style='width:5%;' >" & Server.HtmlEncode(dr("AMC_Torniquet") & "") & "</td>")
                    Next
                    sbMonitoring.AppendLine("</tr>")

                    sbMonitoring.AppendLine("</table>")

                    ' Both tables replace the single [MONITORING] placeholder. When there are no
                    ' monitoring rows, the placeholder is simply removed.
                    sGrid = sGrid.Replace("[MONITORING]", sbMonitoring.ToString)
                Else
                    sGrid = sGrid.Replace("[MONITORING]", "")
                End If

                ' Clear and Reset empty the monitoring table and its schema before the variable is
                ' pointed at the next result. The later detail queries just reassign dtValue.
                dtValue.Clear()
                dtValue.Reset()
                ' Detail lists are fetched by a two-letter section code for the same AnCode. Each
                ' name is encoded and then joined with a bare comma, so rows A and B give "A,B".
                dtValue = OptoneBLL.GetAnaesthesiaRecordDetails("SU", CLng(Val(Request("AnCode"))))
                If dtValue.Rows.Count > 0 Then
                    Dim sDoctor As String = ""
                    For Each dr As Data.DataRow In dtValue.Rows
                        If sDoctor <> "" Then
                            sDoctor = sDoctor & ","
                        End If
                        sDoctor = sDoctor & Server.HtmlEncode(dr("DOC_NAME") & "")
                    Next
                    sGrid = sGrid.Replace("[SURGEON]", sDoctor)
                Else
                    sGrid = sGrid.Replace("[SURGEON]", "")
                End If

                ' Same join as above, filling [ANAESTHESIOLOGIST] from DOC_NAME; no rows removes
                ' the placeholder.
                dtValue = OptoneBLL.GetAnaesthesiaRecordDetails("AS", CLng(Val(Request("AnCode"))))
                If dtValue.Rows.Count > 0 Then
                    Dim sDoctor As String = ""
                    For Each dr As Data.DataRow In dtValue.Rows
                        If sDoctor <> "" Then
                            sDoctor = sDoctor & ","
                        End If
                        sDoctor = sDoctor & Server.HtmlEncode(dr("DOC_NAME") & "")
                    Next
                    sGrid = sGrid.Replace("[ANAESTHESIOLOGIST]", sDoctor)
                Else
                    sGrid = sGrid.Replace("[ANAESTHESIOLOGIST]", "")
                End If

                ' Joins the AS_DESC descriptions with commas into [ANAESTHESIA]; no rows removes
                ' the placeholder.
                dtValue = OptoneBLL.GetAnaesthesiaRecordDetails("AN", CLng(Val(Request("AnCode"))))
                If dtValue.Rows.Count > 0 Then
                    Dim sAnaesthesia As String = ""
                    For Each dr As Data.DataRow In dtValue.Rows
                        If sAnaesthesia <> "" Then
                            sAnaesthesia = sAnaesthesia & ","
                        End If
                        sAnaesthesia = sAnaesthesia & Server.HtmlEncode(dr("AS_DESC") & "")
                    Next
                    sGrid = sGrid.Replace("[ANAESTHESIA]", sAnaesthesia)
                Else
                    sGrid = sGrid.Replace("[ANAESTHESIA]", "")
                End If

                ' sb is shared with the IV and Regional tables, so it is cleared before each use,
                ' but cnt is not. For example, two airway rows are numbered 1 and 2, and the first
                ' IV row then gets 3.
                dtValue = OptoneBLL.GetAnaesthesiaRecordDetails("IM", CLng(Val(Request("AnCode"))))
                If dtValue.Rows.Count > 0 Then
                    sb.Clear()
                    sb.AppendLine("<table class='TableData' style='width:100%;' cellspacing='0' cellpadding='0'>")
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<th class='TableHead' align='left' style='width:2%;' >Sl#</th>")
                    sb.AppendLine("<th class='TableHead' align='left' style='width:43%;' >Airway</th>")
                    sb.AppendLine("<th class='TableHead' align='left' style='width:40%;' >Size(C)</th>")
                    sb.AppendLine("</tr>")
                    For Each dr As Data.DataRow In dtValue.Rows
                        cnt = cnt + 1
                        sb.AppendLine("<tr>")
                        sb.AppendLine("<td class='TableData' style='vertical-align: top;'>" & cnt & "</td>")
                        sb.AppendLine("<td class='TableData' style='white-space: pre-wrap;vertical-align: top;'>" & Server.HtmlEncode(dr("Ai_DESC") & "") & " </td>")
                        sb.AppendLine("<td  class='TableData'>" & Server.HtmlEncode(dr("Ai_SIZE") & "") & "</td>")
                        sb.AppendLine("</tr>")
                    Next
                    sGrid = sGrid.Replace("[Airway]", sb.ToString)
                Else
                    sGrid = sGrid.Replace("[Airway]", "")
                End If


                ' Joins SRC_DESC values with commas into [PROCEDURE], in the same way as the name
                ' lists above.
                dtValue = OptoneBLL.GetAnaesthesiaRecordDetails("PR", CLng(Val(Request("AnCode"))))
                If dtValue.Rows.Count > 0 Then
                    Dim sProcedure As String = ""
                    For Each dr As Data.DataRow In dtValue.Rows
                        If sProcedure <> "" Then
                            sProcedure = sProcedure & ","
                        End If
                        sProcedure = sProcedure & Server.HtmlEncode(dr("SRC_DESC") & "")
                    Next
                    sGrid = sGrid.Replace("[PROCEDURE]", sProcedure)
                Else
                    sGrid = sGrid.Replace("[PROCEDURE]", "")
                End If

                ' Single-column list whose serial numbers continue from wherever the Airway table
                ' left cnt.
                dtValue = OptoneBLL.GetAnaesthesiaRecordDetails("IV", CLng(Val(Request("AnCode"))))
                If dtValue.Rows.Count > 0 Then
                    sb.Clear()
                    sb.AppendLine("<table class='TableData' style='width:100%;' cellspacing='0' cellpadding='0'>")
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<th class='TableHead' align='left' style='width:2%;' >Sl#</th>")
                    sb.AppendLine("<th class='TableHead' align='left' style='width:43%;' >IV ACCESS & FLUIDS</th>")
                    sb.AppendLine("</tr>")
                    For Each dr As Data.DataRow In dtValue.Rows
                        cnt = cnt + 1
                        sb.AppendLine("<tr>")
                        sb.AppendLine("<td class='TableData' style='vertical-align: top;'>" & cnt & "</td>")
                        sb.AppendLine("<td class='TableData' style='white-space: pre-wrap;vertical-align: top;'>" & Server.HtmlEncode(dr("IV_DESC") & "") & " </td>")
                        sb.AppendLine("</tr>")
                    Next
                    sGrid = sGrid.Replace("[IVAccess]", sb.ToString)
                Else
                    sGrid = sGrid.Replace("[IVAccess]", "")
                End If


                ' Two-column table of technique and medication; its numbering continues from the
                ' Airway and IV tables.
                dtValue = OptoneBLL.GetAnaesthesiaRecordDetails("RE", CLng(Val(Request("AnCode"))))
                If dtValue.Rows.Count > 0 Then
                    sb.Clear()
                    sb.AppendLine("<table class='TableData' style='width:100%;'  cellspacing='0' cellpadding='0'>")
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<th class='TableHead' align='left' style='width:2%;' >Sl#</th>")
                    sb.AppendLine("<th class='TableHead' align='left' style='width:43%;' >TECHNIQUE</th>")
                    sb.AppendLine("<th class='TableHead' align='left' style='width:40%;' >MEDICATION</th>")
                    sb.AppendLine("</tr>")
                    For Each dr As Data.DataRow In dtValue.Rows
                        cnt = cnt + 1
                        sb.AppendLine("<tr>")
                        sb.AppendLine("<td class='TableData' style='vertical-align: top;'>" & cnt & "</td>")
                        sb.AppendLine("<td class='TableData' style='white-space: pre-wrap;vertical-align: top;'>" & Server.HtmlEncode(dr("RE_DESCTECH") & "") & " </td>")
                        sb.AppendLine("<td class='TableData' style='white-space: pre-wrap;vertical-align: top;'>" & Server.HtmlEncode(dr("RE_DESCMED") & "") & " </td>")
                        sb.AppendLine("</tr>")
                    Next
                    sGrid = sGrid.Replace("[Regional]", sb.ToString)
                Else
                    sGrid = sGrid.Replace("[Regional]", "")
                End If

            End If
            ' This Clear runs whether or not a header row was found, so sb starts empty for any
            ' later use.
            sb.Clear()

            Dim sbVitals As StringBuilder

            sbVitals = New StringBuilder
            ' Only "OP" or "O" select the outpatient path. Any other value, including a missing
            ' OPIP, falls through to the inpatient branch, which reads vitals by IPNO.
            If Request("OPIP") = "OP" Or Request("OPIP") = "O" Then
                Dim oVitalsBLL As VitalsBLL
                oVitalsBLL = New VitalsBLL
                Dim dtVisitDate As Date
                Dim Show_Vitals As Boolean
                g.ConvertToDate(Request("VisitDate"), dtVisitDate, "dd/MM/yyyy")
                ' Outpatient vitals are fetched by patient number and visit number.
                dtValue = oVitalsBLL.RetrieveByVisitDate(Request("pt_no"), eVisittype.Outpatient, Nothing, Request("VisitNo"), "N")

                ' dr1 is the earliest reading, by ENT_DATE, that has any non-zero vital. It serves
                ' only as the test for whether the vitals block is drawn at all, so a visit whose
                ' readings are all zero produces no vitals output.
                Dim dr1 As DataRow = dtValue.Select("Temperature<>0 or Pulse<>0 or Respiration<>0 or SBP<>0 or HR<>0  or SPO2<>0 or CRT<>0", "ENT_DATE").FirstOrDefault
                If dtValue.Rows.Count > 0 Then
                    ' The rows are copied again in ENT_DATE order so the header times and every
                    ' vital row line up column by column. All rows are kept, including ones whose
                    ' values are all zero; those show as blank columns.
                    dtValue = dtValue.Select("", "ENT_DATE").CopyToDataTable
                    If Not dr1 Is Nothing Then
                        ' Opens an outer table cell and the divTPRChart wrapper. Show_Vitals
                        ' records that these were opened, so the matching closing tags after the
                        ' chart are written only in that case.
                        sbVitals.AppendLine("<table style='width:100%;'><tr><td><div id='divTPRChart' class='TSDashBoard SixtyPerW W98' >")
                        Show_Vitals = True
                        Dim PRCaptionText As String = String.Empty

                        If Not dr1 Is Nothing Then
                            sbVitals.AppendLine("<table class='ClsMonitoring' style='width:100%;' cellspacing='0' cellpadding='0'>")
                            sbVitals.AppendLine("<tr>")
                            sbVitals.AppendLine("<th class='TableHead' align='left' style='width:2%;' ></th>")
                            For Each dr As Data.DataRow In dtValue.Rows
                                sbVitals.AppendLine("<th class='TableHead' align='left' style='width:5%;' >" & g.GetDateString(CDate(dr("ENT_DATE")), "hh:mm:ss tt") & "</th>")
                            Next
                            sbVitals.AppendLine("</tr>")

                            sbVitals.AppendLine("<tr>")
                            ' The temperature unit is taken from the first row's UNIT_TEMP and
                            ' decides the conversion for every column, not row by row.
                            sbVitals.AppendLine("<td class='TableData' style='vertical-align: top;'>Temperature(<sup>o</sup>" & dtValue.Rows(0)("UNIT_TEMP") & ")</td>")

                            For Each dr As Data.DataRow In dtValue.Rows
                                If dtValue.Rows(0)("UNIT_TEMP") & "" = "F" Then
                                    ' With unit F, the stored value is treated as Celsius and
                                    ' converted. For example, 37 becomes 37*9/5+32 = 98.60, shown
                                    ' with two decimals. A zero or non-numeric reading gives 0
                                    ' from Val and prints blank.
                                    sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("Temperature") & "") = 0, "", FormatNumber(((dr("Temperature") * 9) / 5 + 32), 2)) & "</td>")
                                Else
                                    sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("Temperature") & "") = 0, "", dr("Temperature")) & "</td>")
                                End If

                            Next
                            sbVitals.AppendLine("</tr>")

                            sbVitals.AppendLine("<tr>")
                            sbVitals.AppendLine("<td class='TableData' style='vertical-align: top;'>Pulse (/min)</td>")
                            For Each dr As Data.DataRow In dtValue.Rows
                                ' Val of the text form is tested, so a null, zero or non-numeric
                                ' reading prints an empty cell instead of 0.
                                sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("Pulse") & "") = 0, "", dr("Pulse")) & "</td>")
                            Next
                            sbVitals.AppendLine("</tr>")

                            sbVitals.AppendLine("<tr>")
                            sbVitals.AppendLine("<td class='TableData' style='vertical-align: top;'>Respiration (/min)</td>")
                            For Each dr As Data.DataRow In dtValue.Rows
                                sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("Respiration") & "") = 0, "", dr("Respiration")) & "</td>")
                            Next
                            sbVitals.AppendLine("</tr>")

                            sbVitals.AppendLine("<tr>")
                            sbVitals.AppendLine("<td class='TableData' style='vertical-align: top;'>BP  (mm Hg)</td>")
                            For Each dr As Data.DataRow In dtValue.Rows
                                ' The slash is written when SBP is positive or DBP is non-zero;
                                ' the DBP number is used as a Boolean here. So 120 and 80 give
                                ' 120/80, 0 and 80 give /80, 120 and 0 give 120/, and two zeros
                                ' give an empty cell.
                                sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("SBP") & "") = 0, "", dr("SBP")) & IIf(Val(dr("SBP") & "") > 0 Or Val(dr("DBP") & ""), "/", "") & IIf(Val(dr("DBP") & "") = 0, "", dr("DBP")) & "</td>")
                            Next
                            sbVitals.AppendLine("</tr>")

                            sbVitals.AppendLine("<tr>")
                            sbVitals.AppendLine("<td class='TableData' style='vertical-align: top;'>HR (/min)</td>")
                            For Each dr As Data.DataRow In dtValue.Rows
                                sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("HR") & "") = 0, "", dr("HR")) & "</td>")
                            Next
                            sbVitals.AppendLine("</tr>")

                            sbVitals.AppendLine("<tr>")
                            sbVitals.AppendLine("<td class='TableData' style='vertical-align: top;'>SPO<sub>2</sub> (%)</td>")
                            For Each dr As Data.DataRow In dtValue.Rows
                                sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("SPO2") & "") = 0, "", dr("SPO2")) & "</td>")
                            Next
                            sbVitals.AppendLine("</tr>")

                            sbVitals.AppendLine("<tr>")
                            sbVitals.AppendLine("<td class='TableData' style='vertical-align: top;'>CRT (sec)</td>")
                            For Each dr As Data.DataRow In dtValue.Rows
                                sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("CRT") & "") = 0, "", dr("CRT")) & "</td>")
                            Next
                            sbVitals.AppendLine("</tr>")
                            sbVitals.AppendLine("</table>")

                            ' The chart container opens after the table, still inside divTPRChart.
                            ' It is closed by the Show_Vitals block further down.
                            sbVitals.AppendLine("<div ID='divChart' style='width:70%;'>")
                        Else
                            sbVitals.AppendLine("<div ID='divChart' style='width:auto;'>")
                        End If

                        Dim sXML As String = ""
                        Dim strSBP As String = ""
                        Dim strDBP As String = ""
                        Dim strPulse As String = ""
                        Dim SettingsXML As String
                        SettingsXML = "useRoundEdges='1'  bgColor='FFFFFF,FFFFFF' showBorder='0'"
                        ' The chart uses only readings where SBP or DBP is non-zero, in time
                        ' order. Each reading adds one category label and one set to each dataset,
                        ' so the three lists stay the same length and index-aligned. For example,
                        ' 120/80 at 10:00 and 130/85 at 10:30 give two labels, SBP sets 120 and
                        ' 130, and DBP sets 80 and 85.
                        If dtValue.Select("SBP<>0 or DBP<>0", "ENT_DATE").Length > 0 Then
                            sXML = "<graph caption='" & "Blood pressure Charts" & "' subcaption='" & "" & "' " _
                           & " xAxisName='" & "Date" & "' yAxisName='" & "Values" & "'" _
                            & " showNames='1' showValues='0' decimalPrecision='0' formatNumberScale='0' " _
                           & " " & SettingsXML & " >"
                            strSBP = "<dataset seriesName='SBP'>"
                            strDBP = "<dataset seriesName='DBP'>"
                            sXML = sXML & "<categories>"
                            For Each drBP As Data.DataRow In dtValue.Select("SBP<>0 or DBP<>0", "ENT_DATE")
                                sXML = sXML & "<category Label='" & g.GetDateString(CDate(drBP("ENT_DATE")), "dd/MM/yy hh:mm tt") & "'/>"

                                strSBP = strSBP & "<set value='" & drBP("SBP") & "' /> "
                                strDBP = strDBP & "<set value='" & drBP("DBP") & "' /> "
                            Next

                            sXML = sXML & "</categories>"

                            strSBP = strSBP & "</dataset>"
                            strDBP = strDBP & "</dataset>"

                            sXML = sXML & strSBP & strDBP & "</graph>"
                            ' GetChart receives the series type, the width and height, the id of
                            ' the div just opened, and the assembled XML. Its returned text is
                            ' appended inside that div.
                            sbVitals.AppendLine(GetChart("MSLine", "100%", "250px", "divChart", sXML))
                        End If
                    End If
                End If
                ' Closes divChart and then the divTPRChart wrapper and outer table. When no
                ' reading had a non-zero vital, nothing was opened, and Show_Vitals keeps its
                ' default False so nothing is closed.
                If Show_Vitals = True Then
                    sbVitals.AppendLine("</div>")
                    sbVitals.AppendLine("</div></td></tr></table>")
                End If
            Else
                'IP
                Dim oIPVitalBLL As IPVitalSignsBLL
                oIPVitalBLL = New IPVitalSignsBLL
                ' Inpatient vitals are looked up by IPNO alone. Each row below re-runs Select with
                ' VTD_DATE ordering, so every row of the table walks the readings in the same
                ' order as the header.
                dtValue = oIPVitalBLL.GetIPPatientVitals(Request("IPNO"), Nothing, "")

                If dtValue.Rows.Count > 0 Then
                    sbVitals.AppendLine("<div ID='divVitals' style='width:100%;'>")

                    sbVitals.AppendLine("<table class='ClsMonitoring' style='width:100%;' cellspacing='0' cellpadding='0'>")
                    sbVitals.AppendLine("<tr>")
                    sbVitals.AppendLine("<th class='TableHead' align='left' style='width:2%;' ></th>")
                    For Each dr As Data.DataRow In dtValue.Select("", "VTD_DATE")
                        sbVitals.AppendLine("<th class='TableHead' align='left' style='width:5%;' >" & g.GetDateString(CDate(dr("VTD_DATE")), "hh:mm:ss tt") & "</th>")
                    Next
                    sbVitals.AppendLine("</tr>")

                    sbVitals.AppendLine("<tr>")
                    ' Unlike the outpatient path, the unit comes from hospital settings. With F,
                    ' the stored FarenHeat column is shown without conversion, and a zero in
                    ' either FarenHeat or Temperature blanks the cell.
                    sbVitals.AppendLine("<td class='TableData' style='vertical-align: top;'>Temperature (<sup>o</sup>" & hospitalSetting.DefaultUnitOfTemp & ")</td>")

                    For Each dr As Data.DataRow In dtValue.Select("", "VTD_DATE")
                        If hospitalSetting.DefaultUnitOfTemp = "F" Then
                            sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("FarenHeat") & "") = 0 Or Val(dr("Temperature") & "") = 0, "", dr("FarenHeat")) & "</td>")
                        Else
                            sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("Temperature") & "") = 0, "", dr("Temperature")) & "</td>")
                        End If
                    Next
                    sbVitals.AppendLine("</tr>")

                    sbVitals.AppendLine("<tr>")
                    sbVitals.AppendLine("<td class='TableData' style='vertical-align: top;'>Pulse (/min)</td>")
                    For Each dr As Data.DataRow In dtValue.Select("", "VTD_DATE")
                        sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("Pulse") & "") = 0, "", dr("Pulse")) & "</td>")
                    Next
                    sbVitals.AppendLine("</tr>")

                    sbVitals.AppendLine("<tr>")
                    sbVitals.AppendLine("<td class='TableData' style='vertical-align: top;'>Respiration (/min)</td>")
                    For Each dr As Data.DataRow In dtValue.Select("", "VTD_DATE")
                        sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("Respiration") & "") = 0, "", dr("Respiration")) & "</td>")
                    Next
                    sbVitals.AppendLine("</tr>")


                    sbVitals.AppendLine("<tr>")
                    sbVitals.AppendLine("<td class='TableData' style='vertical-align: top;'>BP (mm Hg)</td>")
                    For Each dr As Data.DataRow In dtValue.Select("", "VTD_DATE")

                        ' Same slash rule as the outpatient table: 120 and 80 give 120/80, and two
                        ' zeros give an empty cell.
                        sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("SBP") & "") = 0, "", dr("SBP")) & IIf(Val(dr("SBP") & "") > 0 Or Val(dr("DBP") & ""), "/", "") & IIf(Val(dr("DBP") & "") = 0, "", dr("DBP")) & "</td>")
                    Next
                    sbVitals.AppendLine("</tr>")

                    sbVitals.AppendLine("<tr>")
                    sbVitals.AppendLine("<td class='TableData' style='vertical-align: top;'>PCO<sub>2</sub> (%)</td>")
                    For Each dr As Data.DataRow In dtValue.Select("", "VTD_DATE")
                        sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("PCO2") & "") = 0, "", dr("PCO2")) & "</td>")
                    Next
                    sbVitals.AppendLine("</tr>")

                    sbVitals.AppendLine("<tr>")
                    sbVitals.AppendLine("<td class='TableData' style='vertical-align: top;'>SPO<sub>2</sub> (%)</td>")
                    For Each dr As Data.DataRow In dtValue.Select("", "VTD_DATE")
                        sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("SPO2") & "") = 0, "", dr("SPO2")) & "</td>")
                    Next
                    sbVitals.AppendLine("</tr>")

                    sbVitals.AppendLine("<tr>")
                    sbVitals.AppendLine("<td class='TableData' style='vertical-align: top;'>ETCO<sub>2</sub> (%)</td>")
                    For Each dr As Data.DataRow In dtValue.Select("", "VTD_DATE")
                        sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("ETCO2") & "") = 0, "", dr("ETCO2")) & "</td>")
                    Next
                    sbVitals.AppendLine("</tr>")

                    sbVitals.AppendLine("<tr>")
                    sbVitals.AppendLine("<td class='TableData' style='vertical-align: top;'>HCO<sub>3</sub> (%)</td>")
                    For Each dr As Data.DataRow In dtValue.Select("", "VTD_DATE")
                        sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("HCO3") & "") = 0, "", dr("HCO3")) & "</td>")
                    Next
                    sbVitals.AppendLine("</tr>")

                    sbVitals.AppendLine("<tr>")
                    sbVitals.AppendLine("<td class='TableData' style='vertical-align: top;'>CVP (mm H<sub>2</sub>O)</td>")
                    For Each dr As Data.DataRow In dtValue.Select("", "VTD_DATE")
                        sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("CVP") & "") = 0, "", dr("CVP")) & "</td>")
                    Next
                    sbVitals.AppendLine("</tr>")

                    sbVitals.AppendLine("<tr>")
                    sbVitals.AppendLine("<td class='TableData' style='vertical-align: top;'>pH</td>")
                    For Each dr As Data.DataRow In dtValue.Select("", "VTD_DATE")
                        sbVitals.AppendLine("<td align='left' style='width:5%;' >" & IIf(Val(dr("PH") & "") = 0, "", dr("PH")) & "</td>")
                    Next
                    sbVitals.AppendLine("</tr>")

                    sbVitals.AppendLine("</table>")
                    ' The vitals table is closed in its own div before the chart. The chart div
                    ' here is therefore a sibling of the table rather than nested in a wrapper as
                    ' on the outpatient path.
                    sbVitals.AppendLine("</div>")

                    Dim sXML As String = ""
                    Dim strSBP As String = ""
                    Dim strDBP As String = ""
                    Dim strPulse As String = ""
                    Dim SettingsXML As String
                    SettingsXML = "useRoundEdges='1'  bgColor='FFFFFF,FFFFFF' showBorder='0'"
                    ' Uses the same SBP/DBP chart rules as the outpatient path, keyed on VTD_DATE.
                    ' The chart div is opened and closed inside this block, so no flag is needed
                    ' to balance the tags.
                    If dtValue.Select("SBP<>0 or DBP<>0", "VTD_DATE").Length > 0 Then
                        sbVitals.AppendLine("<div ID='divChart' style='width:60%;'>")
                        sXML = "<graph caption='" & "Blood pressure Charts" & "' subcaption='" & "" & "' " _
                       & " xAxisName='" & "Date" & "' yAxisName='" & "Values" & "'" _
                        & " showNames='1' showValues='0' decimalPrecision='0' formatNumberScale='0' " _
                       & " " & SettingsXML & " >"
                        strSBP = "<dataset seriesName='SBP'>"
                        strDBP = "<dataset seriesName='DBP'>"
                        sXML = sXML & "<categories>"
                        For Each drBP As Data.DataRow In dtValue.Select("SBP<>0 or DBP<>0", "VTD_DATE")
                            sXML = sXML & "<category Label='" & g.GetDateString(CDate(drBP("VTD_DATE")), "dd/MM/yy hh:mm tt") & "'/>"

                            strSBP = strSBP & "<set value='" & drBP("SBP") & "' /> "
                            strDBP = strDBP & "<set value='" & drBP("DBP") & "' /> "
                        Next

                        sXML = sXML & "</categories>"

                        strSBP = strSBP & "</dataset>"
                        strDBP = strDBP & "</dataset>"

                        sXML = sXML & strSBP & strDBP & "</graph>"
                        sbVitals.AppendLine(GetChart("MSLine", "100%", "250px", "divChart", sXML))
                        sbVitals.AppendLine("</div>")
                    End If
                End If
            End If

            ' [Vitals] is always replaced, with an empty string when no readings qualified on
            ' either path.
            sGrid = sGrid.Replace("[Vitals]", sbVitals.ToString)

            ' The preview is filled before any PDF work, so a PDF failure below still leaves the
            ' rendered record on the page.
            PrintAreaDiv.InnerHtml = sGrid

            ' The PDF receives the same HTML as the preview and is named after the patient number,
            ' so pt_no 1234 gives AnasthesiaRecord_1234.pdf.
            If sPDFFORMAT = "Y" Then
                Dim sPDFFile As String
                Dim PdfGenerator As Cylaza.Sysatro.PdfGenerator.PDFGenerator = New Cylaza.Sysatro.PdfGenerator.PDFGenerator
                PdfGenerator.SourceHtmlString = sGrid

                sPDFFile = "AnasthesiaRecord_" & Request("pt_no") & ".pdf"

                ' ErrorString is read once generation returns. A non-blank value is logged with
                ' the method name and then thrown, and the Catch below logs it a second time.
                PdfGenerator.GenerateAndDownloadPdf(sPDFFile, False, False)
                Dim errorHere As String = PdfGenerator.ErrorString

                If Trim(errorHere).Length > 0 Then 'If triggered, something went wrong
                    g.AddToLogFile("LoadAnasthesiaRecord:" & errorHere, Nothing, "", "")
                    Throw New Exception(errorHere)
                End If
            End If
        Catch ex As Exception
            ' Every exception from the method ends here. It is logged with the method name,
            ' message and raw request URL and is not rethrown, so the caller sees no error.
            g.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

#End Region

#End Region

End Class
