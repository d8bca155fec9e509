' Builds the printable post-operative order sheet for one inpatient, whose number comes from the
' IPNo request value. It reads an HTML template from the site's html folder and hands it to the
' hospital and patient header helpers. It then renders the Post-Op prescriptions as a table and
' puts that table in place of the [PrescDetails] placeholder inside PrintAreaDiv. Prescriptions
' are grouped by their exact timestamp, and each group gets a date row and a time row followed by
' one row per medicine. Rows flagged for multiple frequencies take their dose and frequency lines
' from a separate multi-dosage table, matched by item code.
Imports System.IO
Imports Telerik.Web.UI
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.Drawing.Color
Imports System.Drawing
Imports System.Data.SqlClient
Imports Cylaza.Mediware.PdfGenerator

Imports ReportInfo

Partial Class EMR_PrintPreview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The page changes only in the last step, when PrintAreaDiv receives the filled template; an
    ''' exception thrown earlier, such as a missing template file at OpenText, leaves the div
    ''' untouched.
    ''' </summary>
    Private Function LoadPostOPOrderSchedule() As String
        Dim InnerHTML As String
        Dim PrescClass As New Cylaza.Sysatro.CAS.Domain.IPPrescriptionBLL
        Dim dtprescription As New DataTable
        Dim strReplace As String = ""
        Dim objGenFunction As New GenFunction
        Dim dtMultiDosage As New DataTable
        Dim sbPrescDetails As New StringBuilder
        Dim strTemplPath As String = Server.MapPath("~") & "\html\"

        Dim inf As New FileInfo(strTemplPath & "PostOpOrders.html")
        Dim sr As StreamReader = inf.OpenText()
        ' The template is HTML-decoded before any placeholder is replaced, so entity-encoded
        ' markup stored in the file becomes real tags in the output.
        strReplace = Server.HtmlDecode(sr.ReadToEnd())
        sr.Close()

        ' strReplace goes to the hospital and patient helpers before the table is built;
        ' [PrescDetails] is only replaced at the very end.
        objGenFunction.HospitalInformation(strReplace, "")

        PatientDetails(strReplace)

        sbPrescDetails.AppendLine("<table class='TableData' style='width:100%;'>")
        ' All prescriptions for the admission are loaded with fixed flag arguments, and the
        ' Post-Op filter is applied in memory below.
        dtprescription = PrescClass.LoadPrescription(0, Request("IPNo"), "", "", "", "Y", "N")

        ' The count is checked first because CopyToDataTable throws on an empty row array. The
        ' multi-dosage table is loaded only when Post-Op rows exist and otherwise stays empty.
        If dtprescription.Select("Presctype='Post-Op'", "").Length > 0 Then
            dtprescription = dtprescription.Select("Presctype='Post-Op'", "").CopyToDataTable()
            dtMultiDosage = PrescClass.LoadMultiDosage(0, Request("IPNo"))
        Else
            ' Clearing the table sends control to the branch that prints "Post Op Orders not
            ' found".
            dtprescription.Clear()
        End If

        If dtprescription IsNot Nothing AndAlso dtprescription.Rows.Count > 0 Then
            Dim dtPrescDate As New DataTable()
            dtPrescDate.Columns.Add("IPDate", Type.GetType("System.String"))
            Dim i As Integer = 0
            For i = 0 To dtprescription.Rows.Count - 1
                Dim drnew As DataRow = dtprescription.NewRow()
                Dim drPrscDates As DataRow = dtPrescDate.NewRow()
                Dim Prescdt As DateTime
                Dim PrescDate As String

                ' Each timestamp is parsed and then formatted back with an invariant culture down
                ' to the second, so timestamps can be compared as plain text.
                objGenFunction.ConvertToDate(dtprescription.Rows(i)("PrescDate"), Prescdt, "dd/MM/yyyy hh:mm:ss tt")

                PrescDate = Prescdt.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)

                If (Not dtPrescDate.Columns("IPDate").ToString().Contains(PrescDate)) Then
                    drPrscDates("IPDate") = Prescdt.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)
                    dtPrescDate.Rows.Add(drPrscDates)
                End If

            Next

            Dim view As DataView = dtPrescDate.DefaultView
            ' ToTable(True, ...) keeps one row per distinct timestamp string. No sort is applied,
            ' so groups print in this table's row order. Grouping is by second, not by day: two
            ' orders on the same day at 09:15:00 AM and 02:00:00 PM form two groups, each headed
            ' by that same date.
            Dim dtIPDates As DataTable = view.ToTable(True, "IPDate")

            ' The serial number runs across all groups and is not reset for each date.
            Dim sln As Integer = 1

            sbPrescDetails.AppendLine("<tr>")

            sbPrescDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'>Date</td>")
            sbPrescDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Sl.No</td>")
            sbPrescDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Medicine Name</td>")
            sbPrescDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Dosage</td>")
            sbPrescDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> UOM</td>")
            sbPrescDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Frequency</td>")
            sbPrescDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Period</td>")
            sbPrescDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;text-align:right;'> Qty</td>")
            sbPrescDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Status</td>")
            sbPrescDetails.AppendLine("</tr>")

            ' For each timestamp group, a red date row is written, then every prescription row
            ' with that timestamp is scanned for in the full table.
            For Each dr1 As DataRow In dtIPDates.Rows

                Dim IPDr1 As DateTime
                objGenFunction.ConvertToDate(dr1("IPDate"), IPDr1, "dd/MM/yyyy hh:mm:ss tt")

                sbPrescDetails.AppendLine("<tr>")
                sbPrescDetails.AppendLine("<td class='TableData' style='font-weight: bold; color :red;'>" & IPDr1.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                sbPrescDetails.AppendLine("</tr>")

                ' k counts the rows matched so far in the current group and decides whether a time
                ' row is needed.
                Dim k As Integer = 0
                For Each dr2 As DataRow In dtprescription.Rows
                    Dim IPDate As DateTime
                    objGenFunction.ConvertToDate(dr2("PrescDate"), IPDate, "dd/MM/yyyy hh:mm:ss tt")
                    Dim prscDate As String = IPDr1.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)
                    Dim LoopDate As String = IPDate.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)

                    ' A VB local declared without an initializer inside a loop keeps its value
                    ' between iterations, so TrackDt holds the timestamp of the previous matched
                    ' row.
                    Dim TrackDt As DateTime

                    ' Rows match a group only when their formatted timestamps are identical.
                    If (prscDate = LoopDate) Then

                        ' The first match in a group writes the gold time row.
                        If (k = 0) Then

                            sbPrescDetails.AppendLine("<tr>")
                            sbPrescDetails.AppendLine("<td class='TableData' style='font-weight: bold; color :rgb(196, 192, 101);'>" & IPDate.ToString("hh:mm:ss tt") & "</td>")
                            sbPrescDetails.AppendLine("</tr>")

                        ElseIf (k > 0 And dtprescription.Rows(k)("PrescDate") = dr2("PrescDate")) Then
                        Else
                            If (TrackDt = IPDate) Then
                            Else
                                sbPrescDetails.AppendLine("<tr>")
                                sbPrescDetails.AppendLine("<td class='TableData' style='font-weight: bold;color:rgb(196, 192, 101);'>" & IPDate.ToString("hh:mm:ss tt") & " </td>")
                                sbPrescDetails.AppendLine("</tr>")
                            End If
                        End If
                        k += 1

                        TrackDt = IPDate

                        sbPrescDetails.AppendLine("<tr>")
                        sbPrescDetails.AppendLine("<td></td>")
                        sbPrescDetails.AppendLine("<td>" & sln & "</td>")
                        sbPrescDetails.AppendLine("<td> " & Server.HtmlEncode(Convert.ToString(dr2("MedicineName"))) & "</td>")

                        ' Val reads the leading numeric part, so "2.5" gives 2.5 and text with no
                        ' leading digits gives 0.
                        Dim Dosage As Double = 0
                        If (Not IsDBNull(dr2("Dosage"))) Then
                            Dosage = Val(dr2("Dosage"))
                        Else
                            Dosage = 0
                        End If

                        ' Multi-frequency rows replace the dosage and frequency cells with one
                        ' line per multi-dosage entry.
                        If (Not IsDBNull(dr2("MultipleFreq"))) AndAlso (dr2("MultipleFreq") = "true") Then
                            Dim dRow_Dosage() As DataRow
                            If (dtMultiDosage IsNot Nothing AndAlso dtMultiDosage.Rows.Count > 0) Then
                                ' The filter string is built by concatenating the row's ItemCode
                                ' value.
                                dRow_Dosage = dtMultiDosage.Select("ItemCode='" & dr2("ItemCode") & "'", "")
                            End If

                            Dim strfrequency As String = ""
                            Dim strdose As String = ""
                            Dim Valid As Boolean = True

                            ' When no multi-dosage rows exist, both strings stay empty and Valid
                            ' stays True, so the dose and frequency cells print empty.
                            If dRow_Dosage IsNot Nothing Then
                                Dim i1 As Integer = 0
                                For Each r As DataRow In dRow_Dosage
                                    Dim Itemcode As String = ""

                                    ' Frequency lines join columns 7, 3 and 5 by position. The
                                    ' first line uses single spaces and the lines after it use
                                    ' double spaces.
                                    If i1 = 0 Then
                                        strfrequency = Server.HtmlEncode(Convert.ToString(r(7))) & " " & Server.HtmlEncode(Convert.ToString(r(3))) & " " & Server.HtmlEncode(Convert.ToString(r(5))) & "<br />"
                                    Else
                                        strfrequency = strfrequency & Server.HtmlEncode(Convert.ToString(r(7))) & "  " & Server.HtmlEncode(Convert.ToString(r(3))) & "  " & Server.HtmlEncode(Convert.ToString(r(5))) & "<br />"
                                    End If
                                    i1 += 1

                                    ' One non-positive dose rejects the whole list. Doses "1" and
                                    ' "0.5" print as two lines, but "1" and "0" fall back to the
                                    ' row's single Dosage value.
                                    If (Val(r("dose")) <= 0) Then
                                        Valid = False
                                    End If
                                    strdose = strdose & Server.HtmlEncode(Convert.ToString(r("Dose"))) & "<br />"
                                Next
                            End If
                            If (Valid = True) Then
                                sbPrescDetails.AppendLine("<td class='TableData'>" & strdose & "</td>")
                            Else
                                sbPrescDetails.AppendLine("<td class='TableData'>" & Dosage & "</td>")
                            End If

                            If (Not IsDBNull(dr2("UOM"))) Then
                                ' StrConv with vbProperCase turns "TABLET" into "Tablet".
                                sbPrescDetails.AppendLine("<td class='TableData'>" & Server.HtmlEncode(StrConv(dr2("UOM"), vbProperCase)) & "</td>")
                            Else
                                sbPrescDetails.AppendLine("<td class='TableData'></td>")
                            End If

                            sbPrescDetails.AppendLine("<td class='TableData'>" & strfrequency & "</td>")
                        Else
                            sbPrescDetails.AppendLine("<td class='TableData'>" & Dosage & "</td>")

                            If (Not IsDBNull(dr2("UOM"))) Then
                                sbPrescDetails.AppendLine("<td class='TableData'>" & Server.HtmlEncode(StrConv(dr2("UOM"), vbProperCase)) & "</td>")
                            Else
                                sbPrescDetails.AppendLine("<td class='TableData'></td>")
                            End If

                            ' Single-frequency rows take Frequency directly from the row and print
                            ' blank when it is null.
                            sbPrescDetails.AppendLine("<td class='TableData'>" & Server.HtmlEncode(Convert.ToString(IIf(IsDBNull(dr2("Frequency")), "", dr2("Frequency")))) & "</td>")
                        End If

                        ' Period and its unit are joined by a space, so 5 and "Days" print as "5
                        ' Days"; null parts print empty.
                        sbPrescDetails.AppendLine("<td class='TableData'>" & Server.HtmlEncode(Convert.ToString(IIf(IsDBNull(dr2("Period")), "", dr2("Period")))) & " " & Server.HtmlEncode(Convert.ToString(IIf(IsDBNull(dr2("PeriodTypeDesc")), "", dr2("PeriodTypeDesc")))) & "</td>")

                        sbPrescDetails.AppendLine("<td style='text-align:right;'> " & Server.HtmlEncode(Convert.ToString(dr2("Total_Qty"))) & "</td>")

                        Dim Status As String = ""
                        If (Not IsDBNull(dr2("Status"))) Then
                            ' Status codes map to fixed labels through enumStatus. A null status
                            ' or an unmapped code prints a blank cell.
                            If (dr2("Status") = enumStatus.Continue) Then
                                Status = "Continue"
                            ElseIf (dr2("Status") = enumStatus.Stop) Then
                                Status = "Stop"
                            ElseIf (dr2("Status") = enumStatus.StopAfterCourse) Then
                                Status = "Stop After Course"
                            ElseIf (dr2("Status") = enumStatus.StatAndContinue) Then
                                Status = "Stat & Continue"
                            ElseIf (dr2("Status") = enumStatus.Stat) Then
                                Status = "Stat"
                            Else
                                Status = ""
                            End If
                        End If
                        sbPrescDetails.AppendLine("<td> " & Status & "</td>")
                        sbPrescDetails.AppendLine("</tr>")
                        sln = sln + 1
                    End If
                Next
            Next

        Else
            sbPrescDetails.AppendLine("<tr>")
            sbPrescDetails.AppendLine("<td>Post Op Orders not found</td>")
            sbPrescDetails.AppendLine("</tr>")
        End If
        sbPrescDetails.AppendLine("</table>")

        ' The finished table replaces the placeholder, and the whole document becomes the print
        ' area's markup.
        strReplace = strReplace.Replace("[PrescDetails]", sbPrescDetails.ToString())
        PrintAreaDiv.InnerHtml = strReplace
    End Function

End Class
