' Builds the HTML table of inpatient prescriptions for the print preview page, grouped by the time
' each prescription was written. LoadIPPrescriptions reads the request's patient and IP numbers
' and the page's hidden date or key fields, then fetches prescription rows and multi-dosage
' schedule rows. It groups rows by the prescription timestamp and writes a date heading, a time
' heading and one numbered row per medicine. The hospital setting AutoDrugSChedule controls both
' the query used and whether Period and Qty columns appear. EncodeCell HTML-encodes each database
' text value before it is written into the markup.
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebParts
Imports System.Web.UI.HtmlControls
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Runtime.CompilerServices
Imports System.Web.Services 'Namespace for webservices
Imports System.IO
Imports System.Text
Imports System.Web.UI.Page
Imports System.Math
Imports System.Xml.Serialization
Imports System.Web.Script.Services

Partial Public Class EMR_PrintPreview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns the table markup as a string. Rows are grouped by the distinct PrescDate timestamps
    ''' of the loaded data, and each group is rendered by rescanning the full data table for
    ''' matching rows.
    ''' </summary>
    Private Function LoadIPPrescriptions(Fdate As String, Tdate As String)
        Dim sb As New StringBuilder()
        Dim oIPPresBll As New IPPrescriptionBLL()
        Dim dtIPData As New DataTable()
        Dim strTemplate As String = ""
        Dim oGenFunction As New GenFunction()

        Dim dtMultiDosage As New DataTable()

        Dim finfo As System.IO.FileInfo = Nothing
        Dim rootPath As String = Server.MapPath("~") & "\html\"

        ' OpenText throws if this file is not present in the html folder under the application
        ' root, so the whole method fails with it.
        finfo = New FileInfo(rootPath & "IpInvestigationSlip.html")

        Dim oReader As StreamReader = finfo.OpenText()
        strTemplate = Server.HtmlDecode(oReader.ReadToEnd())
        oReader.Close()
        sb.AppendLine("<table class='TableData' style='width:100%;'>")

        Dim oSettings As New HospitalSettingsDto()
        Dim oSettingsBLL As New SettingsBLL()

        ' AutoDrugSChedule is read three times below: it is passed to LoadPrescription, and it
        ' decides whether Period and Qty appear in both the header and every medicine row.
        oSettings = oSettingsBLL.GetHospitalSettings()


        ' Both hidden dates must be non-empty to load by date range. Otherwise rows are loaded by
        ' the hidden key value, and the multi-dosage lookup gets that key instead of 0.
        If hidFdte.Value <> "" And hidTdte.Value <> "" Then
            dtIPData = oIPPresBll.LoadLastPrescriptions(Request("PT_NO"), Request("IPNo"), hidFdte.Value, hidTdte.Value)
            dtMultiDosage = oIPPresBll.LoadMultiDosage(0, Request("IPNo"))
        Else
            dtIPData = oIPPresBll.LoadPrescription(hidOpnKey.Value, Request("IPNo"), "", "", "", "Y", oSettings.AutoDrugSChedule)
            dtMultiDosage = oIPPresBll.loadmultidosage(hidOpnKey.Value, Request("IPNo"))
        End If


        Dim dt As New DataTable
        Dim PrescDate As String
        Dim oDate, iDate, prevDate As Date
        If dtIPData IsNot Nothing AndAlso dtIPData.Rows.Count > 0 Then
            dt.Columns.Add("IPDate", System.Type.GetType("System.String"))
            For i = 0 To dtIPData.Rows.Count - 1
                Dim dr As DataRow = dtIPData.NewRow()
                Dim drNdt As DataRow = dt.NewRow()

                ' The timestamp is normalised to a fixed invariant-culture string down to the
                ' second, and that string is the grouping key. Rows written in the same second
                ' therefore fall into one group.
                oGenFunction.ConvertToDate(dtIPData.Rows(i).Item("PrescDate"), iDate, "dd/MM/yyyy hh:mm:ss tt")
                PrescDate = iDate.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)

                If dt.Columns("IPDate").ToString.Contains(PrescDate) Then
                    Continue For
                End If

                drNdt("IPDate") = iDate.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)
                dt.Rows.Add(drNdt)
            Next

            Dim dtView As DataView = dt.DefaultView

            ' ToTable with distinct set to True removes duplicate timestamps. For example, three
            ' rows at 10:00:00 AM and one at 02:15:30 PM on the same day leave two rows here.
            Dim PrescNewtable As DataTable = dtView.ToTable(True, "IPDate")


            Dim counter As Integer = 1
            sb.AppendLine("<tr>")

            sb.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'>Date</td>")
            sb.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Sl.No</td>")
            sb.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Medicine Name</td>")
            sb.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Dosage</td>")
            sb.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> UOM</td>")
            sb.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Frequency</td>")
            ' The header's column count must match the medicine rows, which add the same two cells
            ' under the same setting.
            If oSettings.AutoDrugSChedule = "N" Then
                sb.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Period</td>")
                sb.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;text-align:right;'> Qty</td>")
            End If
            sb.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Status</td>")
            sb.AppendLine("</tr>")

            ' Each distinct timestamp gets its own date heading. Two timestamps on the same day
            ' therefore print that date twice, each followed by its own time heading.
            For Each dtR As DataRow In PrescNewtable.Rows()
                oGenFunction.ConvertToDate(dtR("IPDate"), oDate, "dd/MM/yyyy hh:mm:ss tt")
                sb.AppendLine("<tr>")
                sb.AppendLine("<td class='TableData' style='font-weight: bold; color :red;'>" & oDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                sb.AppendLine("</tr>")

                Dim iCount = 0
                ' All source rows are scanned for each group, and only those whose timestamp
                ' string equals the group's are rendered, in their original order.
                For Each dr As DataRow In dtIPData.Rows()
                    oGenFunction.ConvertToDate(dr("PrescDate"), iDate, "dd/MM/yyyy hh:mm:ss tt")
                    If (oDate.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) = iDate.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)) Then

                        ' The first matching row of a group writes the time heading.
                        If (iCount = 0) Then
                            sb.AppendLine("<tr>")
                            sb.AppendLine("<td class='TableData' style='font-weight: bold; color :rgb(196, 192, 101);'>" & iDate.ToString("hh:mm:ss tt") & "</td>")
                            sb.AppendLine("</tr>")
                        Else
                            ' For later rows in the same group iDate equals prevDate, so these
                            ' checks jump past the heading and only the medicine row is written.
                            If (iCount > 0 And dtIPData.Rows(iCount)("PrescDate") = dr("PrescDate")) Then
                                GoTo Cont
                            End If
                            If prevDate = iDate Then
                                GoTo Cont
                            End If
                            sb.AppendLine("<tr>")
                            sb.AppendLine("<td class='TableData' style='font-weight: bold;color:rgb(196, 192, 101);'>" & iDate.ToString("hh:mm:ss tt") & " </td>")
                            sb.AppendLine("</tr>")
                        End If
Cont:

                        iCount += 1
                        prevDate = iDate

                        sb.AppendLine("<tr>")
                        sb.AppendLine("<td></td>")
                        ' The serial number is not reset per group; it runs across the whole
                        ' table.
                        sb.AppendLine("<td>" & counter & "</td>")
                        sb.AppendLine("<td> " & EncodeCell(dr("MedicineName")) & "</td>")

                        Dim dosage As Double = 0.0

                        If Not IsDBNull(dr("Dosage")) Then
                            ' Val takes the leading number of the text, so "2.5 tab" gives 2.5 and
                            ' text without a leading number gives 0.
                            dosage = Val(dr("Dosage"))
                        Else
                            dosage = 0
                        End If

                        ' Multi-frequency medicines take their dose and schedule from the
                        ' multi-dosage rows with the same ItemCode.
                        If Not IsDBNull(dr("MultipleFreq")) AndAlso dr("MultipleFreq") = "true" Then
                            Dim drr As DataRow()
                            If dtMultiDosage IsNot Nothing AndAlso dtMultiDosage.Rows.Count > 0 Then
                                drr = dtMultiDosage.Select("ItemCode='" & dr("ItemCode") & "'", "")
                            End If
                            Dim drparam As String = ""
                            Dim drdose As String = ""
                            Dim dosevalue As Boolean = True
                            If drr IsNot Nothing Then
                                Dim kk = 0
                                For Each ddr In drr
                                    Dim drsess As String = ""
                                    If kk = 0 Then
                                        ' Columns 7, 3 and 5 of each schedule row are joined into
                                        ' one line, so each schedule row becomes one line in the
                                        ' Frequency cell.
                                        drparam = EncodeCell(ddr(7)) & " " & EncodeCell(ddr(3)) & " " & EncodeCell(ddr(5)) & "<br />"
                                    Else
                                        drparam = drparam & "" & EncodeCell(ddr(7)) & "  " & EncodeCell(ddr(3)) & "  " & EncodeCell(ddr(5)) & "<br />"
                                    End If
                                    kk = kk + 1
                                    ' A single non-positive dose switches the whole cell back to
                                    ' the row's own dosage value.
                                    If Val(ddr("dose")) <= 0 Then
                                        dosevalue = False
                                    End If
                                    drdose = drdose & "" & EncodeCell(ddr("Dose")) & "<br />"

                                Next
                            End If

                            ' With schedule doses 1 and 0.5 the cell shows "1<br />0.5<br />". If
                            ' one of those doses were 0, it would show the row's dosage instead.
                            ' With no matching ItemCode, dosevalue stays True and the cell is
                            ' empty.
                            If dosevalue = True Then
                                sb.AppendLine("<td class='TableData'>" & drdose & "</td>")
                            Else
                                sb.AppendLine("<td class='TableData'>" & dosage & "</td>")
                            End If
                            If Not IsDBNull(dr("UOM")) Then
                                ' ProperCase turns a unit such as "TABLET" into "Tablet".
                                sb.AppendLine("<td class='TableData'>" & EncodeCell(StrConv(dr("UOM"), VbStrConv.ProperCase)) & "</td>")
                            Else
                                sb.AppendLine("<td class='TableData'></td>")
                            End If

                            ' The Frequency cell holds the schedule lines built above, one per
                            ' matching multi-dosage row.
                            sb.AppendLine("<td class='TableData'>" & drparam & "</td>")
                        Else
                            sb.AppendLine("<td class='TableData'>" & dosage & "</td>")

                            If Not IsDBNull(dr("UOM")) Then
                                sb.AppendLine("<td class='TableData'>" & EncodeCell(StrConv(dr("UOM"), VbStrConv.ProperCase)) & "</td>")
                            Else
                                sb.AppendLine("<td class='TableData'></td>")
                            End If
                            ' For ordinary medicines a null Frequency becomes an empty cell rather
                            ' than an error.
                            sb.AppendLine("<td class='TableData'>" & EncodeCell(IIf(IsDBNull(dr("Frequency")), "", dr("Frequency"))) & "</td>")
                        End If

                        If oSettings.AutoDrugSChedule = "N" Then
                            ' Period and its type description share one cell, separated by a
                            ' space, and each is blank when null.
                            sb.AppendLine("<td class='TableData'>" & EncodeCell(IIf(IsDBNull(dr("Period")), "", dr("Period"))) & " " & EncodeCell(IIf(IsDBNull(dr("PeriodTypeDesc")), "", dr("PeriodTypeDesc"))) & "</td>")
                            sb.AppendLine("<td style='text-align:right;'> " & EncodeCell(dr("Total_Qty")) & "</td>")


                        End If
                        Dim _status As String = ""
                        If Not IsDBNull(dr("Status")) Then
                            ' The numeric status is mapped to a label. A null status or a value
                            ' outside these five leaves the cell empty.
                            If dr("Status") = enumStatus.Continue Then
                                _status = "Continue"

                            ElseIf dr("Status") = enumStatus.Stop Then
                                _status = "Stop"

                            ElseIf dr("Status") = enumStatus.StopAfterCourse Then
                                _status = "Stop After Course"
                            ElseIf dr("Status") = enumStatus.StatAndContinue Then
                                _status = "Stat & Continue"
                            ElseIf dr("Status") = enumStatus.Stat Then
                                _status = "Stat"
                            Else
                                _status = ""
                            End If
                        End If

                        sb.AppendLine("<td> " & _status & "</td>")

                        sb.AppendLine("</tr>")

                        counter += 1

                    End If
                Next

            Next
        Else
            ' An empty or null result still yields a valid table with a single message row.
            sb.AppendLine("<tr>")
            sb.AppendLine("<td>Prescriptions not found</td>")
            sb.AppendLine("</tr>")
        End If

        sb.AppendLine("</table>")

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Null and DBNull both become an empty string; any other value is converted to text and
    ''' HTML-encoded, so markup characters from the database appear as text.
    ''' </summary>
    Private Function EncodeCell(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then
            Return ""
        End If
        Return HttpUtility.HtmlEncode(CStr(value))
    End Function

End Class
