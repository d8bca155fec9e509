#Region " Namespaces "

#Region " System Namespaces "

Imports System.Xml.XPath

Imports System.IO
Imports System.Text
Imports System.Web.HttpContext
Imports System.Globalization
Imports Microsoft.VisualBasic.Information
Imports System.Text.RegularExpressions

Imports System.Data
Imports System.Web.UI.WebControls

#End Region

#Region " CAS Namespaces "

Imports Cylaza.Sysatro.PdfGenerator

Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Web.UI

#End Region

#End Region

Partial Class EMR_PrintPreview

    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    Private Sub LoadAntinatalSummaryPrint()
        ' One business-layer instance serves every antenatal query in this method: the notes for
        ' the summary rows, previous pregnancies, the course table, per-visit notes and obstetric
        ' remarks.
        Dim AntenatalBlls As AntenatalBLL = New AntenatalBLL()
        Dim dt As DataTable
        ' Supplies the date conversion and formatting, the hospital header step and the error
        ' logging used throughout; created once and reused for every row.
        Dim objGenFun As GenFunction = New GenFunction
        ' Starts as an empty table and is replaced by whichever infertility query the request
        ' selects near the end of the method.
        Dim dtinfert As DataTable = New DataTable()
        ' Accumulates the whole [Details] fragment: one outer table with one or more table rows
        ' per summary row. It is only turned into a string when that placeholder is replaced,
        ' after the loop.
        Dim htmlStr As StringBuilder = New StringBuilder()
        ' Starts as an empty table rather than Nothing. If CallFrom matches none of the three
        ' modes, or RANGEWISE arrives without both dates, no query runs, the row-count check below
        ' sees zero rows and [Details] is simply blanked.
        Dim dtSummaryData As DataTable = New DataTable()
        ' Holds the template text while placeholders are replaced one after another; its final
        ' value is what the page shows.
        Dim sBody As String = ""
        ' Declared outside the Try so that both the notes query and the later infertility query
        ' can receive them. In RANGEWISE mode they are converted again from the request before the
        ' infertility query.
        Dim sStartDate As Date
        Dim sEndDate As Date

        Try

            ' InnerText encodes its value, so the title shows as plain text even if it later holds
            ' markup characters.
            spTitle.InnerText = "Antenatal Summary"
            ' Resolves the application root to a physical folder and appends the html subfolder
            ' with Windows separators; the template file name is added on the next line.
            Dim sPath As String = Server.MapPath("~") & "\html\"
            Dim infoAnti As System.IO.FileInfo = New System.IO.FileInfo(sPath + "Antenatal.html")
            ' Opens the template as text. A missing file throws here, and the Catch at the end of
            ' the method logs it, so the page is left without any printed content.
            Dim sr = infoAnti.OpenText()
            ' Decodes HTML entities in the file so that escaped characters in the template become
            ' literal before the [Heading], [Details] and [Infertility] markers are searched for.
            sBody = Server.HtmlDecode(sr.ReadToEnd())
            ' The reader is closed as soon as the text is in memory; nothing below reads the file
            ' again.
            sr.Close()

            ' Both calls receive the template text before this method replaces any of its own
            ' placeholders, so the hospital and patient steps see the raw template with all
            ' markers intact.
            objGenFun.HospitalInformation(sBody, "")
            PatientDetails(sBody)
            ' Replaces every occurrence of [Heading] in the template, not only the first.
            sBody = sBody.Replace("[Heading]", "Antenatal Summary")
            ' Holds the current summary row's OPN_KEY. It keys the previous-pregnancy query and
            ' the per-visit notes query for that row.
            Dim iOpnKey As Integer
            ' Each section string is built separately and inserted later, either into htmlStr or
            ' through its own placeholder.
            Dim InfertilityPath As String = ""
            Dim MedicalPath As String = ""
            Dim GynaePath As String = ""


            ' Chooses which note rows become summary sections. Request(...) looks the key up
            ' across the query string, form, cookies and server variables. VB string comparison
            ' treats a missing key as "", so RANGEWISE without a from-date or to-date fails this
            ' test and falls through both ElseIf branches. And and AndAlso share precedence and
            ' group left to right, so all three conditions must hold.
            If Request("CallFrom") = "RANGEWISE" AndAlso Request("Fromdate") <> "" And Request("ToDate") <> "" Then
                ' Both dates are parsed with the day-first pattern. The two Date locals handed to
                ' ConvertToDate are the values that reach LoadAntenatalNotes on the next line.
                objGenFun.ConvertToDate(Request("Fromdate"), sStartDate, "dd/MM/yyyy")
                objGenFun.ConvertToDate(Request("ToDate"), sEndDate, "dd/MM/yyyy")
                ' The range query passes 0 as the visit key and filters by patient number and the
                ' two dates; the doctor code and last argument are empty.
                dtSummaryData = AntenatalBlls.LoadAntenatalNotes(0, Request("PT_NO"), "", sStartDate, sEndDate, "")
            ElseIf Request("CallFrom") = "SHOWALL" Then
                ' SHOWALL passes Nothing for both dates and 0 for the visit key, so only the
                ' patient number narrows the query.
                dtSummaryData = AntenatalBlls.LoadAntenatalNotes(0, Request("PT_NO"), "", Nothing, Nothing, "")
            ElseIf Request("CallFrom") = "VISITWISE" Then
                ' VISITWISE narrows the query to one visit key from the request. CInt throws on a
                ' missing or non-numeric OPN_KEY, and that exception ends the whole build through
                ' the Catch below.
                dtSummaryData = AntenatalBlls.LoadAntenatalNotes(CInt(Request("OPN_KEY")), Request("PT_NO"), "", Nothing, Nothing, "")

            End If
            ' Guards the entire per-row rendering. With no rows, the outer table is never opened
            ' and [Details] is replaced with an empty string in the Else branch.
            If dtSummaryData IsNot Nothing AndAlso dtSummaryData.Rows.Count > 0 Then
                ' Opens the single outer table that wraps every summary row's sections. It is
                ' closed after the loop, so each section appended inside the loop must be a
                ' complete table row.
                htmlStr.AppendLine("<table class='W100 LGShadow LGBorder' style='width:100%;repeat-header:yes'>")
                ' Each summary row yields, in order: a date heading, an optional diagnosis,
                ' previous pregnancies, antenatal courses, the detailed notes with their
                ' sub-sections, obstetric remarks and tests, USG, diet, counselling, then the
                ' gynaecology block.
                For Each row As DataRow In dtSummaryData.Rows

                    ' CInt throws if OPN_KEY is DBNull, ending the build through the Catch; the
                    ' key feeds both the previous-pregnancy query and the per-visit notes query
                    ' below.
                    iOpnKey = CInt(row("OPN_KEY"))
                    ' Previous pregnancies are fetched per summary row using that row's key, the
                    ' patient number from the request, and the "SUMMARY" mode string.
                    dt = AntenatalBlls.LoadPrevPregnancyDetails(iOpnKey, Request("PT_NO"), "SUMMARY", Nothing, Nothing)
                    htmlStr.AppendLine("<tr>")
                    ' Each summary row starts with its ANT_DATE shown day-first, which separates
                    ' one visit's sections from the next in the printout.
                    htmlStr.AppendLine("<td ><div class='SubText'>" & objGenFun.GetDateString(row("ANT_DATE"), "dd/MM/yyyy") & "</div></td>")
                    htmlStr.AppendLine("</tr>")

                    Dim objConsult = New OpConsultDto()
                    Dim bllConsultation As OpConsultBLL = New OpConsultBLL()
                    ' Looks up the consultation by the row's IP_NO, pt_no and Do_Code with a fixed
                    ' "N" flag. The result's OpnKey is tested next to decide whether anything was
                    ' found.
                    objConsult = bllConsultation.GetOpConsultation(row("IP_NO"), row("pt_no"), row("Do_Code"), "N")
                    ' A non-positive OpnKey is treated as "no consultation", and the diagnosis
                    ' block is skipped entirely.
                    If objConsult.OpnKey > 0 Then
                        ' A diagnosis made only of whitespace also suppresses the block, because
                        ' the trimmed text is compared with "".
                        If objConsult.OtherDiagnosis.Trim() <> "" Then
                            htmlStr.AppendLine("<tr>")
                            htmlStr.AppendLine("<td>")
                            htmlStr.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder  W98' style='box-sizing: border-box;'>")
                            htmlStr.AppendLine("<h4>Diagnosis</h4>")
                            ' The diagnosis text is HTML-encoded so that characters such as < or &
                            ' print literally. The pre-wrap style keeps its line breaks.
                            htmlStr.AppendLine("<div class='' style='margin-bottom: 0px;white-space:pre-wrap;word-break:break-word;padding:8px;'>" & Server.HtmlEncode(objConsult.OtherDiagnosis) & "")
                            htmlStr.AppendLine("</div>")
                            htmlStr.AppendLine("</div>")
                            htmlStr.AppendLine("</td>")
                            htmlStr.AppendLine("</tr>")
                        End If
                    End If
                    ' The previous-pregnancies table is emitted only when the query returned rows,
                    ' so an empty or missing result adds nothing for this visit.
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        htmlStr.AppendLine("<tr>")
                        htmlStr.AppendLine("<td>")
                        htmlStr.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                        htmlStr.AppendLine("<h4>Previous Pregnancies </h4>")
                        htmlStr.AppendLine("<div class='DashContent' style='margin-bottom: 0px;margin-top: 2px;'>")
                        htmlStr.AppendLine("<table class='TableData  TableDataHover' style='width:100%;' cellspacing='0' cellpadding='5'>")

                        ' The header has ten columns. Each data row below writes cells in the same
                        ' order: serial, year, gender, gestational age, birth weight, delivery
                        ' type, place, duration, status, comments.
                        htmlStr.AppendLine("<tr>")
                        htmlStr.AppendLine("<td class='TableHead'>Sl.No</td>")
                        htmlStr.AppendLine("<td class='TableHead'> Year</td>")
                        htmlStr.AppendLine("<td class='TableHead'> Gender</td>")
                        htmlStr.AppendLine("<td class='TableHead'> Gest.age(weeks)</td>")
                        htmlStr.AppendLine("<td class='TableHead'> Birth wt.(kg)</td>")
                        htmlStr.AppendLine("<td class='TableHead'> Type of delivery</td>")
                        htmlStr.AppendLine("<td class='TableHead'> Place of birth</td>")
                        htmlStr.AppendLine("<td class='TableHead'> Duration</td>")
                        htmlStr.AppendLine("<td class='TableHead'> Current status</td>")
                        htmlStr.AppendLine("<td class='TableHead'> Comments</td>")
                        htmlStr.AppendLine("</tr>")
                        ' Serial numbers start at 1 and are incremented after each row, so three
                        ' pregnancies are numbered 1, 2 and 3.
                        Dim iCount As Integer = 1
                        For Each dr As DataRow In dt.Rows
                            htmlStr.AppendLine("<tr>")
                            htmlStr.AppendLine("<td class='TableData'>" & iCount & "</td>")
                            htmlStr.AppendLine("<td class='TableData'>" & dr("PP_YEAR") & "</td>")
                            ' Gender codes map F to Female and M to Male. A DBNull value writes an
                            ' empty cell; any other non-null code matches neither branch and
                            ' writes no gender cell for that row.
                            If Not IsDBNull(dr("PP_GENDER")) Then
                                If dr("PP_GENDER") = "F" Then
                                    htmlStr.AppendLine("<td class='TableData'>" & "Female" & "</td>")
                                ElseIf dr("PP_GENDER") = "M" Then
                                    htmlStr.AppendLine("<td class='TableData'>" & "Male" & "</td>")
                                End If
                            Else
                                htmlStr.AppendLine("<td class='TableData'></td>")
                            End If
                            ' Text columns go through ToString first, so DBNull becomes "" before
                            ' encoding and prints as an empty cell.
                            htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("PP_GESTAGE").ToString()) & "</td>")
                            ' Birth weight is concatenated as stored, with no unit conversion or
                            ' formatting; the kg unit appears only in the column header.
                            htmlStr.AppendLine("<td class='TableData'>" & dr("PP_BIRTHWT") & "</td>")
                            htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("PP_DELTYPE").ToString()) & "</td>")
                            htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("PP_BIRTHPLACE").ToString()) & "</td>")
                            htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("PP_DURATION").ToString()) & "</td>")
                            htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("PPC_CURRSTATUS").ToString()) & "</td>")
                            ' The wrapping styles let long comment text break anywhere and keep
                            ' its own line breaks, so the ten-column table does not stretch past
                            ' the page width.
                            htmlStr.AppendLine("<td class='TableData' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>" & Server.HtmlEncode(dr("PP_COMMENTS").ToString()) & "</td>")
                            htmlStr.AppendLine("</tr>")
                            ' Incremented at the end of the row, after the serial has been
                            ' written, which is why the counter starts at 1.
                            iCount = iCount + 1

                        Next
                        ' These closers must match the five openers written before the header row
                        ' (table row, cell, two divs, inner table); otherwise the outer table's
                        ' structure is broken.
                        htmlStr.AppendLine("</table>")
                        htmlStr.AppendLine("</div>")
                        htmlStr.AppendLine("</div>")
                        htmlStr.AppendLine("</td>")
                        htmlStr.AppendLine("</tr>")
                    End If
                    ' Empties the previous-pregnancy result before the variable is pointed at the
                    ' course query's result.
                    dt.Clear()

                    ' The arguments do not depend on the current summary row: visit key 0, patient
                    ' number from the request and flag "Y". The same course table is therefore
                    ' fetched and printed again under every summary row.
                    dt = AntenatalBlls.LoadAntenatalCourse(0, Request("PT_NO"), "Y")
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                        htmlStr.AppendLine("<tr>")
                        htmlStr.AppendLine("<td>")
                        htmlStr.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                        htmlStr.AppendLine("<h4>Antenatal Courses </h4>")
                        htmlStr.AppendLine("<div class='DashContent' style='margin-bottom: 0px;margin-top: 2px;'>")
                        ' The extra clsantentaldata class is on this table and on the notes table
                        ' below, but not on the previous-pregnancies table.
                        htmlStr.AppendLine("<table class='clsantentaldata TableData  TableDataHover' style='width:100%;' cellspacing='0' cellpadding='5'>")

                        ' The header has eighteen columns, and the data loop writes exactly
                        ' eighteen cells per row in the same order. Adding or removing a column
                        ' means changing both places together.
                        htmlStr.AppendLine("<tr>")
                        htmlStr.AppendLine("<td class='TableHead'>Sl.No</td>")
                        htmlStr.AppendLine("<td class='TableHead'>Date</td>")
                        htmlStr.AppendLine("<td class='TableHead'> Weight(Kg)</td>")
                        htmlStr.AppendLine("<td class='TableHead'> BP</td>")
                        htmlStr.AppendLine("<td class='TableHead'> Complaint</td>")
                        htmlStr.AppendLine("<td class='TableHead'> Gest.age(U)</td>")
                        htmlStr.AppendLine("<td class='TableHead clsNewFormat'> Gest.age(D)</td>")
                        htmlStr.AppendLine("<td class='TableHead'> Fundal Ht(cm)</td>")
                        htmlStr.AppendLine("<td class='TableHead clsNewFormat'> Urine Sug/Pro</td>")
                        htmlStr.AppendLine("<td class='TableHead clsNewFormat'> Hb(gm%)</td>")
                        htmlStr.AppendLine("<td class='TableHead'> Presentation</td>")
                        htmlStr.AppendLine("<td class='TableHead'> FHS</td>")
                        htmlStr.AppendLine("<td class='TableHead clsNewFormat'> Liquor status</td>")
                        htmlStr.AppendLine("<td class='TableHead'> Odema.ft</td>")
                        htmlStr.AppendLine("<td class='TableHead clsNewFormat'> Return visit</td>")
                        htmlStr.AppendLine("<td class='TableHead clsNewFormat'> Signature</td>")
                        htmlStr.AppendLine("<td class='TableHead clsNewFormat'> High Risk</td>")
                        htmlStr.AppendLine("<td class='TableHead'> Comments</td>")
                        htmlStr.AppendLine("</tr>")
                        ' This counter starts at 0 and is incremented before use, so the printed
                        ' serials still begin at 1.
                        Dim ictr As Integer = 0
                        For Each dr As DataRow In dt.Rows
                            ictr = ictr + 1
                            htmlStr.AppendLine("<tr>")
                            htmlStr.AppendLine("<td class='TableData'>" & ictr & "</td>")
                            ' AC_DATE is concatenated as stored, so its printed form depends on
                            ' how the query returns it, not on the dd/MM/yyyy pattern used
                            ' elsewhere.
                            htmlStr.AppendLine("<td class='TableData'>" & dr("AC_DATE") & "</td>")
                            ' Val on the text reads the leading number, so "", DBNull (which
                            ' becomes "") and "0" all print as a blank cell, while "58.5" prints
                            ' as 58.5. IIf evaluates both branches, which is harmless here because
                            ' both are plain values.
                            htmlStr.AppendLine("<td class='TableData'>" & IIf(Val(dr("AC_WEIGHT").ToString()) = 0, "", dr("AC_WEIGHT")) & "</td>")

                            ' From blood pressure onward, every course value is text run through
                            ' HtmlEncode, with DBNull printing as an empty cell.
                            htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("AC_BP").ToString()) & "</td>")
                            ' Complaints and comments get the break-anywhere, pre-wrap style so
                            ' long free text stays inside its column.
                            htmlStr.AppendLine("<td class='TableData' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>" & Server.HtmlEncode(dr("ACC_COMPLAINTS").ToString()) & "</td>")
                            htmlStr.AppendLine("<td class='TableData' style='text-align:center;'>" & Server.HtmlEncode(dr("AC_GESTAGEU").ToString()) & "</td>")
                            htmlStr.AppendLine("<td class='TableData clsNewFormat' style='text-align:center;'>" & Server.HtmlEncode(dr("AC_GESTAGE").ToString()) & "</td>")
                            htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("AC_FUNDALHT").ToString()) & "</td>")
                            htmlStr.AppendLine("<td class='TableData clsNewFormat'>" & Server.HtmlEncode(dr("AC_URINESUG").ToString()) & "</td>")
                            htmlStr.AppendLine("<td class='TableData clsNewFormat'>" & Server.HtmlEncode(dr("AC_HB").ToString()) & "</td>")
                            htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("AC_PRESENTN").ToString()) & "</td>")
                            htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("AC_FH").ToString()) & "</td>")
                            htmlStr.AppendLine("<td class='TableData clsNewFormat'>" & Server.HtmlEncode(dr("ACC_LIQUORSTATE").ToString()) & "</td>")

                            htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("AC_ODEMAFT").ToString()) & "</td>")
                            ' AND_RETVISIT comes from the same course row as the AC_ and ACC_
                            ' columns; the column names differ, but one row supplies them all.
                            htmlStr.AppendLine("<td class='TableData clsNewFormat'>" & Server.HtmlEncode(dr("AND_RETVISIT").ToString()) & "</td>")

                            htmlStr.AppendLine("<td class='TableData clsNewFormat' style='text-align:center;'>" & Server.HtmlEncode(dr("AC_SIGN").ToString()) & "</td>")
                            htmlStr.AppendLine("<td class='TableData clsNewFormat'>" & Server.HtmlEncode(dr("AC_HRISK").ToString()) & "</td>")
                            htmlStr.AppendLine("<td class='TableData' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>" & Server.HtmlEncode(dr("AC_COMM").ToString()) & "</td>")
                            htmlStr.AppendLine("</tr>")
                        Next
                        ' Closes the course table and its wrappers in the reverse order they were
                        ' opened above.
                        htmlStr.AppendLine("</table>")
                        htmlStr.AppendLine("</div>")
                        htmlStr.AppendLine("</div>")
                        htmlStr.AppendLine("</td>")
                        htmlStr.AppendLine("</tr>")
                    End If
                    ' Empties the course result before dt is reused for the per-visit notes query.
                    dt.Clear()
                    ' This notes query is keyed by the summary row's OPN_KEY and the request's
                    ' DoCode, with the patient number left empty. It supplies the detailed notes,
                    ' tests, USG, diet and counselling for this visit.
                    dt = AntenatalBlls.LoadAntenatalNotes(iOpnKey, "", Request("DoCode"), Nothing, Nothing, "")

                    ' Everything from here to the end of the notes section, including obstetric
                    ' remarks and the test list, is printed only when this visit returned at least
                    ' one note row.
                    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                        ' Only the first returned row is used. Any further rows from the same
                        ' query are ignored by every section below.
                        Dim ANTROW As DataRow = dt.Rows(0)
                        ' LMP gates only the History, Physical Exam, Pelvic, Ultra Sound, Delivery
                        ' Assessment and Discussion blocks. The obstetric remarks and later blocks
                        ' appear even when LMP is DBNull.
                        If Not IsDBNull(dt.Rows(0)("LMP")) Then
                            htmlStr.AppendLine("<tr>")
                            htmlStr.AppendLine("<td>")
                            htmlStr.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                            htmlStr.AppendLine("<h4>Antenatal Notes</h4>")
                            htmlStr.AppendLine("<div class='DashContent' style='margin-bottom: 0px;margin-top: 2px;'>")
                            htmlStr.AppendLine("<table class='clsantentaldata TableData  TableDataHover' style='width:100%;'>")
                            htmlStr.AppendLine("<tr>")
                            ' The blue bold full-width rows act as sub-headings inside one
                            ' four-column table; colspan 4 matches the label/value pairs used
                            ' below.
                            htmlStr.AppendLine("<td colspan='4' style='color: #2196f3; font-size: larger;font-weight: bold;'>History</td>")
                            htmlStr.AppendLine("</tr>")
                            htmlStr.AppendLine("<tr>")
                            htmlStr.AppendLine("<td style='width:18%;'>LMP</td>")
                            ' LMP is passed straight to GetDateString because the enclosing test
                            ' has already excluded DBNull.
                            htmlStr.AppendLine("<td  style='width:14%;'>: " & objGenFun.GetDateString(ANTROW("LMP"), "dd/MM/yyyy") & "</td>")
                            htmlStr.AppendLine("<td  style='width:16%;'>EDD by date</td>")
                            ' The VB If operator evaluates only the chosen branch, so
                            ' GetDateString is never given a DBNull EDD; a missing date prints as
                            ' ": " followed by nothing.
                            htmlStr.AppendLine("<td>: " & If(Not IsDBNull(ANTROW("EDD")), objGenFun.GetDateString(ANTROW("EDD"), "dd/MM/yyyy"), "") & "</td>")

                            htmlStr.AppendLine("</tr>")
                            htmlStr.AppendLine("<tr>")
                            htmlStr.AppendLine("<td>US EDD</td>")
                            ' The US and EDD_REVISED dates use the same null-guarded pattern,
                            ' filling the second row of the four-column grid.
                            htmlStr.AppendLine("<td>: " & If(Not IsDBNull(ANTROW("US")), objGenFun.GetDateString(ANTROW("US"), "dd/MM/yyyy"), "") & "</td>")

                            htmlStr.AppendLine("<td>Revised EDD</td>")
                            htmlStr.AppendLine("<td>: " & If(Not IsDBNull(ANTROW("EDD_REVISED")), objGenFun.GetDateString(ANTROW("EDD_REVISED"), "dd/MM/yyyy"), "") & "</td>")

                            htmlStr.AppendLine("</tr>")
                            ' Menarche and marital years are printed even when DBNull, as ": "
                            ' with an empty value; the clsNewFormat class on the row is the only
                            ' styling hook.
                            htmlStr.AppendLine("<tr class='clsNewFormat'>")
                            htmlStr.AppendLine("<td>Menarche Year</td>")
                            htmlStr.AppendLine("<td>: " & Server.HtmlEncode(ANTROW("ANN_MENARCH").ToString()) & "</td>")
                            htmlStr.AppendLine("<td>Marital Year</td>")
                            htmlStr.AppendLine("<td>: " & Server.HtmlEncode(ANTROW("ANN_MARITAL").ToString()) & "</td>")

                            htmlStr.AppendLine("</tr>")
                            ' Previous cycles takes a full row with the value spanning three
                            ' columns, and is skipped entirely when DBNull.
                            If Not IsDBNull(ANTROW("LMP_CYCLE")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Previous cycles</td>")
                                htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("LMP_CYCLE").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            ' Gravida and Para share one row. Either pair is left out when its
                            ' value is DBNull, and the row is still opened and closed, so an empty
                            ' row appears when both are missing.
                            htmlStr.AppendLine("<tr>")
                            If Not IsDBNull(ANTROW("GRAVIDA")) Then
                                htmlStr.AppendLine("<td>Gravida</td>")
                                ' Numeric counts are concatenated without encoding or formatting.
                                htmlStr.AppendLine("<td>: " & ANTROW("GRAVIDA") & "</td>")
                            End If
                            If Not IsDBNull(ANTROW("para")) Then
                                htmlStr.AppendLine("<td>Para</td>")
                                htmlStr.AppendLine("<td>: " & ANTROW("para") & "</td>")
                            End If

                            htmlStr.AppendLine("</tr>")
                            htmlStr.AppendLine("<tr>")
                            ' Live births and abortions follow the same shared-row pattern: each
                            ' label/value pair appears only for a non-null value.
                            If Not IsDBNull(ANTROW("TOT_LIVE_BIRTH")) Then
                                htmlStr.AppendLine("<td>Total live births</td>")
                                htmlStr.AppendLine("<td>: " & ANTROW("TOT_LIVE_BIRTH") & "</td>")
                            End If
                            If Not IsDBNull(ANTROW("TOT_ABORTION")) Then
                                htmlStr.AppendLine("<td>Total abortions</td>")
                                htmlStr.AppendLine("<td>: " & ANTROW("TOT_ABORTION") & " </td>")
                            End If

                            htmlStr.AppendLine("</tr>")
                            htmlStr.AppendLine("<tr>")
                            ' Ectopic and stillbirth counts use the same shared-row, null-skipping
                            ' pattern.
                            If Not IsDBNull(ANTROW("TOT_ECTOPIC")) Then
                                htmlStr.AppendLine("<td>Total ectopic</td>")
                                htmlStr.AppendLine("<td>: " & ANTROW("TOT_ECTOPIC") & "</td>")
                            End If
                            If Not IsDBNull(ANTROW("TOT_STILLBIRTH")) Then
                                htmlStr.AppendLine("<td>Total stillbirths</td>")
                                htmlStr.AppendLine("<td>: " & ANTROW("TOT_STILLBIRTH") & " </td>")
                            End If

                            htmlStr.AppendLine("</tr>")

                            htmlStr.AppendLine("<tr>")

                            ' AndAlso keeps the numeric comparison from running on DBNull. Unlike
                            ' the counts above, a stored zero is also hidden here, so 0 neonatal
                            ' deaths prints nothing.
                            If Not IsDBNull(ANTROW("TOT_NEONATAL_DEATH")) AndAlso ANTROW("TOT_NEONATAL_DEATH") <> 0 Then
                                htmlStr.AppendLine("<td>Total neonatal deaths</td>")
                                htmlStr.AppendLine("<td>: " & ANTROW("TOT_NEONATAL_DEATH") & "</td>")
                            End If

                            ' The unit is appended as text, so a stored 3.2 prints as ": 3.2kg";
                            ' zero and DBNull are both suppressed.
                            If Not IsDBNull(ANTROW("HEAVY_BIRTH_WEIGHT")) AndAlso ANTROW("HEAVY_BIRTH_WEIGHT") <> 0 Then
                                htmlStr.AppendLine("<td>Heaviest birth weight</td>")
                                htmlStr.AppendLine("<td>: " & ANTROW("HEAVY_BIRTH_WEIGHT") & "kg</td>")
                            End If
                            htmlStr.AppendLine("</tr>")
                            htmlStr.AppendLine("<tr>")
                            ' Total pregnancies and lowest birth weight repeat the null-and-zero
                            ' suppression used for the previous row.
                            If Not IsDBNull(ANTROW("TOT_PREGNANCY")) AndAlso ANTROW("TOT_PREGNANCY") <> 0 Then
                                htmlStr.AppendLine("<td>Total pregnancies</td>")
                                htmlStr.AppendLine("<td>: " & ANTROW("TOT_PREGNANCY") & "</td>")
                            End If

                            If Not IsDBNull(ANTROW("LOW_BIRTH_WEIGHT")) AndAlso ANTROW("LOW_BIRTH_WEIGHT") <> 0 Then
                                htmlStr.AppendLine("<td>Lowest birth weight</td>")
                                htmlStr.AppendLine("<td>: " & ANTROW("LOW_BIRTH_WEIGHT") & "kg</td>")
                            End If
                            htmlStr.AppendLine("</tr>")

                            ' From medical history down to dysmenorrhoea, each non-null field gets
                            ' its own row with the label in the first column and the encoded value
                            ' spanning the other three.
                            If Not IsDBNull(ANTROW("ANC_MEDICALHIST")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Medical History</td>")
                                htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("ANC_MEDICALHIST").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If

                            ' The ANC_AANEMIA column is printed under the label Anaemia; the
                            ' column name is used as it stands in the query result.
                            If Not IsDBNull(ANTROW("ANC_AANEMIA")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Anaemia</td>")
                                htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("ANC_AANEMIA").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("ANC_UTI")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>UTI</td>")
                                htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("ANC_UTI").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(ANTROW("ANC_TORCHINFEC")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>TORCH Infections</td>")
                                htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("ANC_TORCHINFEC").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("ANC_OTHERS")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Others</td>")
                                htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("ANC_OTHERS").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If

                            ' Micturition, bowels, flow and dysmenorrhoea follow the same
                            ' one-row-per-non-null-field pattern as the history items above.
                            If Not IsDBNull(ANTROW("MICTURITION")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Micturition</td>")
                                htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("MICTURITION").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("bowels")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Bowels</td>")
                                htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("bowels").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(ANTROW("FLOW")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Flow</td>")
                                htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("FLOW").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(ANTROW("DYMENO")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Dysmenorrhoea</td>")
                                htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("DYMENO").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If

                            ' The three bleeding flags print Yes only for the exact value "Y". Any
                            ' other non-null value, including "N" or "", prints No, and DBNull
                            ' leaves the row out.
                            If Not IsDBNull(ANTROW("IMB")) Then
                                htmlStr.AppendLine("<tr class='clsNewFormat'>")
                                htmlStr.AppendLine("<td>Inter Menstrual Bleeding</td>")
                                If ANTROW("IMB") = "Y" Then
                                    htmlStr.AppendLine("<td colspan='3'>: Yes</td>")
                                Else
                                    htmlStr.AppendLine("<td colspan='3'>: No</td>")
                                End If
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("PCB")) Then
                                htmlStr.AppendLine("<tr class='clsNewFormat'>")
                                htmlStr.AppendLine("<td>Post Coital Bleeding</td>")
                                If ANTROW("PCB") = "Y" Then
                                    htmlStr.AppendLine("<td colspan='3'>: Yes</td>")
                                Else
                                    htmlStr.AppendLine("<td colspan='3'>: No</td>")
                                End If
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("PMB")) Then
                                htmlStr.AppendLine("<tr class='clsNewFormat'>")
                                htmlStr.AppendLine("<td>Post Menopausal Bleeding</td>")
                                If ANTROW("PMB") = "Y" Then
                                    htmlStr.AppendLine("<td colspan='3'>: Yes</td>")
                                Else
                                    htmlStr.AppendLine("<td colspan='3'>: No</td>")
                                End If
                                htmlStr.AppendLine("</tr>")
                            End If

                            ' Reused as a gate for the Ultra Sound, Delivery Assessment and
                            ' Discussion Topics blocks. Each block resets it, scans its own
                            ' columns, and prints its heading only if at least one column
                            ' qualifies.
                            Dim bShowSection As Boolean = False

                            ' Unlike the gated blocks below, the Physical Exam heading is printed
                            ' for every note row that passed the LMP test, even if no examination
                            ' item follows.
                            htmlStr.AppendLine("<tr>")
                            htmlStr.AppendLine("<td colspan='4' style='color: #2196f3; font-size: larger;font-weight: bold;'>Physical Exam</td>")
                            htmlStr.AppendLine("</tr>")

                            ' The examination date is concatenated as stored, without the
                            ' day-first formatting used for the history dates.
                            If Not IsDBNull(ANTROW("AND_PHYEXAMDATE")) Then

                                htmlStr.AppendLine("<tr>")

                                htmlStr.AppendLine("<td>Physical Examination Date</td>")
                                htmlStr.AppendLine("<td colspan='3'>: " & ANTROW("AND_PHYEXAMDATE") & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If

                            ' Each examination item is controlled by its flag column: only the
                            ' exact value "Y" prints the matching _REM text. A remark whose flag
                            ' is not "Y" is never shown.
                            If Not IsDBNull(ANTROW("PE_HEAD")) AndAlso ANTROW("PE_HEAD") = "Y" Then
                                htmlStr.AppendLine("<tr>")

                                htmlStr.AppendLine("<td>Head/Neck/Thyroid</td>")
                                htmlStr.AppendLine("<td colspan='3'>:" & Server.HtmlEncode(ANTROW("PE_HEAD_REM").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("PE_ENT")) AndAlso ANTROW("PE_ENT") = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>ENT</td>")
                                htmlStr.AppendLine("<td colspan='3'> :" & Server.HtmlEncode(ANTROW("PE_ENT_REM").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(ANTROW("PE_TEETH")) AndAlso ANTROW("PE_TEETH") = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Teeth</td>")
                                htmlStr.AppendLine("<td colspan='3'>" & ":" & Server.HtmlEncode(ANTROW("PE_TEETH_REM").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(ANTROW("PE_BREAST")) AndAlso ANTROW("PE_BREAST") = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Breast/Nipple</td>")
                                htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("PE_BREAST_REM").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("PE_RESP")) AndAlso ANTROW("PE_RESP") = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Respiratory System</td>")
                                htmlStr.AppendLine("<td colspan='3'>" & ":" & Server.HtmlEncode(ANTROW("PE_RESP_REM").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("PE_ABDOMEN")) AndAlso ANTROW("PE_ABDOMEN") = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Abdomen</td>")
                                htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("PE_ABDOMEN_REM").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If

                            ' The label CVS is paired with the PE_CYTOLOGY and PE_CYTOLOGY_REM
                            ' columns; changing the label does not change which columns are read.
                            If Not IsDBNull(ANTROW("PE_CYTOLOGY")) AndAlso ANTROW("PE_CYTOLOGY") = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>CVS</td>")
                                htmlStr.AppendLine("<td colspan='3'> " & ":" & Server.HtmlEncode(ANTROW("PE_CYTOLOGY_REM").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(ANTROW("PE_NEURO")) AndAlso ANTROW("PE_NEURO") = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Neurology</td>")
                                htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("PE_NEURO_REM").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("PE_HEART")) AndAlso ANTROW("PE_HEART") = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Heart/Vascular</td>")
                                htmlStr.AppendLine("<td colspan='3'> " & ":" & Server.HtmlEncode(ANTROW("PE_HEART_REM").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If

                            ' The Pelvic Examination heading is unconditional, as with Physical
                            ' Exam, so it shows even when no pelvic flag is "Y".
                            htmlStr.AppendLine("<tr class='clsNewFormat'>")
                            htmlStr.AppendLine("<td colspan='4' style='color: #2196f3; font-size: larger;font-weight: bold;'>Pelvic Examination</td>")
                            htmlStr.AppendLine("</tr>")
                            ' The Vulva row is driven by the PE_PELVIS flag and PE_PELVIS_REM
                            ' text; the remaining pelvic items use their own PE_ flag and _REM
                            ' pairs.
                            If Not IsDBNull(ANTROW("PE_PELVIS")) AndAlso ANTROW("PE_PELVIS") = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Vulva</td>")
                                htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("PE_PELVIS_REM").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("PE_VAGINA")) AndAlso ANTROW("PE_VAGINA") = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Vagina</td>")
                                htmlStr.AppendLine("<td colspan='3'> " & ":" & Server.HtmlEncode(ANTROW("PE_VAGINA_REM").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("PE_FORNICES")) AndAlso ANTROW("PE_FORNICES") = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Fornices</td>")
                                htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("PE_FORNICES_REM").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("PE_UTERUS")) AndAlso ANTROW("PE_UTERUS") = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Uterus</td>")
                                htmlStr.AppendLine("<td colspan='3'> " & ":" & Server.HtmlEncode(ANTROW("PE_UTERUS_REM").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(ANTROW("PE_CERVIX")) AndAlso ANTROW("PE_CERVIX") = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Cervix</td>")
                                htmlStr.AppendLine("<td colspan='3'>" & ":" & Server.HtmlEncode(ANTROW("PE_CERVIX_REM").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("PE_ADNEXA")) AndAlso ANTROW("PE_ADNEXA") = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>Adnexa</td>")

                                htmlStr.AppendLine("<td colspan='3'>" & ":" & Server.HtmlEncode(ANTROW("PE_ADNEXA_REM").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If

                            ' Reset before the ultrasound scan. Any single non-null column in the
                            ' list below is enough to show the block.
                            bShowSection = False

                            ' This list must match the columns tested inside the block at 598. A
                            ' column added to the rows but not here would stay hidden whenever it
                            ' is the only ultrasound value present.
                            If Not IsDBNull(ANTROW("US_DATE")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_GESTAGE")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_AMNOFLUID")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_PRESENTATION")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("ANC_MATURITY")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_PLASANTA")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_BPD")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_FL")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_AC")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_EFW")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_CRL")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_PL")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_GS")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_YS")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_NT")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_HC")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_AFI")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_FH")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("ANC_DOPPLER")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("ANC_RATIO")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("ANC_ECTOPIC")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_COMMENTS")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("US_GENDER")) Then
                                bShowSection = True
                            End If

                            ' When no ultrasound column has a value, the heading and all its rows
                            ' are skipped together, so no empty Ultra Sound heading is printed.
                            If bShowSection = True Then

                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td colspan='4' style='color: #2196f3; font-size: larger;font-weight: bold;'>Ultra Sound</td>")
                                htmlStr.AppendLine("</tr>")

                                ' The ultrasound date is printed as stored, without day-first
                                ' formatting.
                                If Not IsDBNull(ANTROW("US_DATE")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Ultra Sound Date</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & ANTROW("US_DATE") & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If


                                ' Only US_GESTAGE is tested. The duration and day columns become
                                ' "" when DBNull, so a lone gestational age of 12 prints as ": 12
                                ' Days", with three spaces left by the separators.
                                If Not IsDBNull(ANTROW("US_GESTAGE")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Gest age</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("US_GESTAGE").ToString()) & " " & Server.HtmlEncode(ANTROW("US_AGEDURATION").ToString()) & " " & Server.HtmlEncode(ANTROW("US_GESTAGEDAYS").ToString()) & " Days</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If

                                If Not IsDBNull(ANTROW("US_AMNOFLUID")) Then
                                    htmlStr.AppendLine("<tr>")
                                    ' The row label keeps the spelling Amnotic; the value comes
                                    ' from US_AMNOFLUID.
                                    htmlStr.AppendLine("<td>Amnotic fluid</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("US_AMNOFLUID").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("US_PRESENTATION")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Presentations</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("US_PRESENTATION").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("ANC_MATURITY")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Maturity</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("ANC_MATURITY").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("US_PLASANTA")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Placenta</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("US_PLASANTA").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                ' The measurement rows from BPD to FH each print their encoded
                                ' value under a short label that matches the column suffix.
                                If Not IsDBNull(ANTROW("US_BPD")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>BPD</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("US_BPD").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("US_FL")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>FL</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("US_FL").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("US_AC")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>AC</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("US_AC").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("US_EFW")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>EFW</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("US_EFW").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("US_CRL")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>CRL</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("US_CRL").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("US_PL")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>PL</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("US_PL").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("US_GS")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>GS</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("US_GS").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("US_YS")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>YS</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("US_YS").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("US_NT")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>NT</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("US_NT").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("US_HC")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>HC</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("US_HC").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("US_AFI")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>AFI</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("US_AFI").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If

                                If Not IsDBNull(ANTROW("US_FH")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>FH</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("US_FH").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                ' The Doppler, ratio and ectopic rows read ANC_ columns rather
                                ' than US_ columns, and they are included in the gate above.
                                If Not IsDBNull(ANTROW("ANC_DOPPLER")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Doppler</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("ANC_DOPPLER").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("ANC_RATIO")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Ratio's</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("ANC_RATIO").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("ANC_ECTOPIC")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Ectopic</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("ANC_ECTOPIC").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If


                                ' Comments and the gender description get the wrapping styles used
                                ' for free text, so long entries break inside the three-column
                                ' span.
                                If Not IsDBNull(ANTROW("US_COMMENTS")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Comments</td>")
                                    htmlStr.AppendLine("<td colspan='3' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>: " & Server.HtmlEncode(ANTROW("US_COMMENTS").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("US_GENDER")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Gender Description</td>")
                                    htmlStr.AppendLine("<td colspan='3' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>: " & Server.HtmlEncode(ANTROW("US_GENDER").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If

                            End If

                            ' Reset before the delivery assessment scan. The four columns listed
                            ' next decide whether that block appears.
                            bShowSection = False

                            If Not IsDBNull(ANTROW("DA_ASSESS")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("AND_PELVICASESDATE")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("DA_ANTENOTES")) Then
                                bShowSection = True
                            End If
                            If Not IsDBNull(ANTROW("DA_GENETIC")) Then
                                bShowSection = True
                            End If

                            ' The heading is printed only if at least one of the four assessment
                            ' columns is non-null.
                            If bShowSection = True Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td colspan='4' style='color: #2196f3; font-size: larger;font-weight: bold;'>36 Weeks Delivery Assessment</td>")
                                htmlStr.AppendLine("</tr>")

                                ' Maps the stored code to display text: S gives Expect SVD, T
                                ' gives Trial of labour, E gives Elective-CS, and any other
                                ' non-null value, including "", gives Repeat-CS.
                                If Not IsDBNull(ANTROW("DA_ASSESS")) Then
                                    Dim sDeliveryAssessText As String = ""
                                    htmlStr.AppendLine("<tr>")

                                    htmlStr.AppendLine("<td>36-37 weeks delivery assessment</td>")
                                    If ANTROW("DA_ASSESS") = "S" Then
                                        sDeliveryAssessText = "Expect SVD"
                                    ElseIf ANTROW("DA_ASSESS") = "T" Then
                                        sDeliveryAssessText = "Trial of labour"
                                    ElseIf ANTROW("DA_ASSESS") = "E" Then
                                        sDeliveryAssessText = "Elective-CS"
                                    Else
                                        sDeliveryAssessText = "Repeat-CS"
                                    End If

                                    htmlStr.AppendLine("<td colspan='3'>: " & sDeliveryAssessText & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If

                                ' The pelvic assessment date is printed as stored, with no
                                ' formatting.
                                If Not IsDBNull(ANTROW("AND_PELVICASESDATE")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Pelvic assesssment date</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & ANTROW("AND_PELVICASESDATE") & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                ' Antenatal notes and genetic counselling are free text, encoded
                                ' and wrapped like the other long fields.
                                If Not IsDBNull(ANTROW("DA_ANTENOTES")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Antenatal Notes</td>")
                                    htmlStr.AppendLine("<td colspan='3' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>: " & Server.HtmlEncode(ANTROW("DA_ANTENOTES").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DA_GENETIC")) Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Genetic Counselling</td>")
                                    htmlStr.AppendLine("<td colspan='3' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>: " & Server.HtmlEncode(ANTROW("DA_GENETIC").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If

                            End If

                            ' Reset before the discussion-topic scan. A topic counts only when its
                            ' flag is exactly "Y", not merely non-null.
                            bShowSection = False

                            ' Each topic flag checked here must also be checked in the block after
                            ' 916. If a topic is added to one list but not the other, the heading
                            ' could show with no rows, or a topic could stay hidden.
                            If Not IsDBNull(ANTROW("DT_SMOKE")) AndAlso ANTROW("DT_SMOKE") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_ALCOHOL")) AndAlso ANTROW("DT_ALCOHOL") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_DRUG")) AndAlso ANTROW("DT_DRUG") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_WORKPLAN")) AndAlso ANTROW("DT_WORKPLAN") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_EXERCISE")) AndAlso ANTROW("DT_EXERCISE") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_COITUS")) AndAlso ANTROW("DT_COITUS") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_REST")) AndAlso ANTROW("DT_REST") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_TRAVEL")) AndAlso ANTROW("DT_TRAVEL") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_PREMATURE")) AndAlso ANTROW("DT_PREMATURE") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_PREGNANCY")) AndAlso ANTROW("DT_PREGNANCY") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_PRENATAL")) AndAlso ANTROW("DT_PRENATAL") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_DENTAL")) AndAlso ANTROW("DT_DENTAL") = "Y" Then
                                bShowSection = True

                            End If
                            ' ANC_RSKJVD is one of the topic flags even though its prefix differs
                            ' from the DT_ ones; its remark column is ANC_RSKJVDREM.
                            If Not IsDBNull(ANTROW("ANC_RSKJVD")) AndAlso ANTROW("ANC_RSKJVD") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_BREASTFEED")) AndAlso ANTROW("DT_BREASTFEED") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_NUTRITION")) AndAlso ANTROW("DT_NUTRITION") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_DIET")) AndAlso ANTROW("DT_DIET") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_BREASTCARE")) AndAlso ANTROW("DT_BREASTCARE") = "Y" Then
                                bShowSection = True

                            End If

                            If Not IsDBNull(ANTROW("DT_FMCOUNTS")) AndAlso ANTROW("DT_FMCOUNTS") = "Y" Then
                                bShowSection = True

                            End If

                            If Not IsDBNull(ANTROW("DT_PAINRELIEF")) AndAlso ANTROW("DT_PAINRELIEF") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_DELIVERYTYPE")) AndAlso ANTROW("DT_DELIVERYTYPE") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_LABOURSUPP")) AndAlso ANTROW("DT_LABOURSUPP") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_EARLYDISCHARGE")) AndAlso ANTROW("DT_EARLYDISCHARGE") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_CIRCUM")) AndAlso ANTROW("DT_CIRCUM") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("DT_ROOM")) AndAlso ANTROW("DT_ROOM") = "Y" Then
                                bShowSection = True

                            End If
                            If Not IsDBNull(ANTROW("ANC_DTOTHER")) AndAlso ANTROW("ANC_DTOTHER") = "Y" Then
                                bShowSection = True

                            End If

                            ' Topics print in the same order as the scan above, each with its
                            ' remark column, which is the flag name plus REM.
                            If bShowSection = True Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td colspan='4' style='color: #2196f3; font-size: larger;font-weight: bold;'>Discussion Topics</td>")
                                htmlStr.AppendLine("</tr>")

                                ' Only the remark text is shown; the flag just decides whether the
                                ' row exists. An empty remark prints the label followed by ":".
                                If Not IsDBNull(ANTROW("DT_SMOKE")) AndAlso ANTROW("DT_SMOKE") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Smoking</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("DT_SMOKEREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_ALCOHOL")) AndAlso ANTROW("DT_ALCOHOL") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Alcohol</td>")
                                    htmlStr.AppendLine("<td colspan='3'>:" & Server.HtmlEncode(ANTROW("DT_ALCOHOLREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_DRUG")) AndAlso ANTROW("DT_DRUG") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Drug use</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("DT_DRUGREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_WORKPLAN")) AndAlso ANTROW("DT_WORKPLAN") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Work plan</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("DT_WORKPLANREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_EXERCISE")) AndAlso ANTROW("DT_EXERCISE") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Exercise</td>")
                                    htmlStr.AppendLine("<td colspan='3'> " & ":" & Server.HtmlEncode(ANTROW("DT_EXERCISEREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If

                                If Not IsDBNull(ANTROW("DT_COITUS")) AndAlso ANTROW("DT_COITUS") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Coitus</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("DT_COITUSREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_REST")) AndAlso ANTROW("DT_REST") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Rest</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("DT_RESTREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_TRAVEL")) AndAlso ANTROW("DT_TRAVEL") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Travel</td>")
                                    htmlStr.AppendLine("<td colspan='3'> " & ":" & Server.HtmlEncode(ANTROW("DT_TRAVELREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_PREMATURE")) AndAlso ANTROW("DT_PREMATURE") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Premature labour</td>")
                                    htmlStr.AppendLine("<td colspan='3'> " & ":" & Server.HtmlEncode(ANTROW("DT_PREMATUREREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_PREGNANCY")) AndAlso ANTROW("DT_PREGNANCY") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Pregnancy Complications</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("DT_PREGNANCYREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_PRENATAL")) AndAlso ANTROW("DT_PRENATAL") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Prenatal classes</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("DT_PRENATALREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_DENTAL")) AndAlso ANTROW("DT_DENTAL") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Dental care</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("DT_DENTALREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("ANC_RSKJVD")) AndAlso ANTROW("ANC_RSKJVD") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Risk of IVD</td>")
                                    htmlStr.AppendLine("<td colspan='3'> " & ":" & Server.HtmlEncode(ANTROW("ANC_RSKJVDREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_BREASTFEED")) AndAlso ANTROW("DT_BREASTFEED") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Breast feeding</td>")
                                    htmlStr.AppendLine("<td colspan='3'>" & ":" & Server.HtmlEncode(ANTROW("DT_BREASTFEEDREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_NUTRITION")) AndAlso ANTROW("DT_NUTRITION") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Nutrition</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("DT_NUTRITIONREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_DIET")) AndAlso ANTROW("DT_DIET") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Diet</td>")
                                    htmlStr.AppendLine("<td colspan='3'> " & ":" & Server.HtmlEncode(ANTROW("DT_DIETREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_BREASTCARE")) AndAlso ANTROW("DT_BREASTCARE") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Breast care</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("DT_BREASTCAREREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_FMCOUNTS")) AndAlso ANTROW("DT_FMCOUNTS") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>FM Counts</td>")
                                    htmlStr.AppendLine("<td colspan='3'> " & ":" & Server.HtmlEncode(ANTROW("DT_FMCOUNTSREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_PAINRELIEF")) AndAlso ANTROW("DT_PAINRELIEF") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Pain relief</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("DT_PAINRELIEFREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_DELIVERYTYPE")) AndAlso ANTROW("DT_DELIVERYTYPE") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Delivery type</td>")
                                    htmlStr.AppendLine("<td colspan='3'> " & ":" & Server.HtmlEncode(ANTROW("DT_DELIVERYTYPEREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_LABOURSUPP")) AndAlso ANTROW("DT_LABOURSUPP") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Labour support</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("DT_LABOURSUPPREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_EARLYDISCHARGE")) AndAlso ANTROW("DT_EARLYDISCHARGE") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Early discharge</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("DT_EARLYDISCHARGEREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_CIRCUM")) AndAlso ANTROW("DT_CIRCUM") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Circumcision</td>")
                                    htmlStr.AppendLine("<td colspan='3'>:" & Server.HtmlEncode(ANTROW("DT_CIRCUMREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                If Not IsDBNull(ANTROW("DT_ROOM")) AndAlso ANTROW("DT_ROOM") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Room -in</td>")
                                    htmlStr.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(ANTROW("DT_ROOMREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If
                                ' The remark column for this flag is ANC_DTOTHERSREM, which is not
                                ' simply the flag name plus REM.
                                If Not IsDBNull(ANTROW("ANC_DTOTHER")) AndAlso ANTROW("ANC_DTOTHER") = "Y" Then
                                    htmlStr.AppendLine("<tr>")
                                    htmlStr.AppendLine("<td>Others</td>")
                                    htmlStr.AppendLine("<td colspan='3'>:" & Server.HtmlEncode(ANTROW("ANC_DTOTHERSREM").ToString()) & "</td>")
                                    htmlStr.AppendLine("</tr>")
                                End If

                            End If

                            ' Closes the notes table and its wrappers opened under the LMP test,
                            ' so those five closers stay inside that If.
                            htmlStr.AppendLine("</table>")
                            htmlStr.AppendLine("</div>")
                            htmlStr.AppendLine("</div>")
                            htmlStr.AppendLine("</td>")
                            htmlStr.AppendLine("</tr>")
                        End If
                        ' From here on, output depends only on the visit having note rows, not on
                        ' LMP. The Obstetrics Remarks card is always opened, even when its remarks
                        ' table turns out empty.
                        htmlStr.AppendLine("<tr>")
                        htmlStr.AppendLine("<td>")
                        htmlStr.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder  W98'>")
                        htmlStr.AppendLine("<h4>Obstetrics Remarks</h4>")
                        htmlStr.AppendLine("<div class='DashContent' style='margin-bottom: 0px;margin-top: 2px;'>")
                        Dim dtObsRe As DataTable = New DataTable
                        ' Visit key 0 and the request's patient number do not depend on the
                        ' summary row, so the same remarks are fetched and printed under every
                        ' visit.
                        dtObsRe = AntenatalBlls.LoadObstetricsRemarks(0, Request("PT_NO"))
                        ' With no remark rows, only the heading card and the investigation table
                        ' below are printed.
                        If dtObsRe.Rows.Count > 0 Then
                            htmlStr.AppendLine("<table id='tblantObtetricsRem' class='TableData  TableDataHover CommonTable' cellspacing='0' cellpadding='5' style='width:100%;'>")
                            ' The header has seventeen columns, matched one for one by the cells
                            ' in the loop below.
                            htmlStr.AppendLine("<tr>")
                            htmlStr.AppendLine("<td class='TableData'>Sl.No</td>")
                            htmlStr.AppendLine("<td class='TableData'> Date</td>")
                            htmlStr.AppendLine("<td class='TableData'> Blood Group</td>")
                            htmlStr.AppendLine("<td class='TableData'> Haemoglobin</td>")
                            htmlStr.AppendLine("<td class='TableData'> Urine</td>")
                            htmlStr.AppendLine("<td class='TableData'> RBS</td>")
                            htmlStr.AppendLine("<td class='TableData'> GCT</td>")
                            htmlStr.AppendLine("<td class='TableData'> GTT</td>")
                            htmlStr.AppendLine("<td class='TableData'> HBSAG</td>")
                            htmlStr.AppendLine("<td class='TableData'> HIV</td>")
                            htmlStr.AppendLine("<td class='TableData'> VRDL</td>")
                            htmlStr.AppendLine("<td class='TableData'> TSH</td>")
                            htmlStr.AppendLine("<td class='TableData'> Platelet</td>")
                            htmlStr.AppendLine("<td class='TableData'> HCV</td>")
                            htmlStr.AppendLine("<td class='TableData'> HBA<sub>1</sub>C</td>")
                            htmlStr.AppendLine("<td class='TableData'> FBS</td>")
                            htmlStr.AppendLine("<td class='TableData'> PPBS</td>")
                            htmlStr.AppendLine("</tr>")
                            ' Serials start at 1 because the counter is incremented before it is
                            ' written.
                            Dim i As Integer = 0
                            For Each dr As DataRow In dtObsRe.Rows
                                htmlStr.AppendLine("<tr>")
                                i = i + 1
                                htmlStr.AppendLine("<td class='TableData'>" & i & "</td>")
                                ' ORD_Date is printed with ToString only, so its format follows
                                ' the value's type and the server culture.
                                htmlStr.AppendLine("<td class='TableData'>" & dr("ORD_Date").ToString() & "</td>")

                                htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("ORC_BloodGroup").ToString()) & "</td>")
                                htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("ORC_Haemoglobin").ToString()) & "</td>")
                                htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("ORC_Urine").ToString()) & "</td>")
                                htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("ORC_RBS").ToString()) & "</td>")
                                htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("ORC_GCT").ToString()) & "</td>")
                                htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("ORC_GTT").ToString()) & "</td>")
                                htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("ORC_HBSAG").ToString()) & "</td>")
                                htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("ORC_HIV").ToString()) & "</td>")
                                htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("ORC_VRDL").ToString()) & "</td>")
                                htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("ORC_TSH").ToString()) & "</td>")
                                htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("ORC_Platelet").ToString()) & "</td>")
                                htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("ORC_HCV").ToString()) & "</td>")
                                htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("ORC_HBA1C").ToString()) & "</td>")
                                htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("ORC_FBS").ToString()) & "</td>")
                                htmlStr.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr("ORC_PPBS").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            Next
                            htmlStr.AppendLine("</table>")
                        End If
                        ' The investigation table is written inside the same Obstetrics Remarks
                        ' card, after the remarks table if there is one.
                        htmlStr.AppendLine("<table id='tblantinvgst' class='TableData  TableDataHover CommonTable' cellspacing='0' cellpadding='5' style='width:100%;'>")

                        htmlStr.AppendLine("<tr>")
                        htmlStr.AppendLine("<td style='width:15%;'>Investigation Remarks :</td>")
                        ' Investigation remarks and DM/NIPT are printed even when DBNull, as a
                        ' label with an empty cell.
                        htmlStr.AppendLine("<td style='width:85%;'>" & Server.HtmlEncode(ANTROW("ANC_REVIEW").ToString()) & "</td>")
                        htmlStr.AppendLine("</tr>")
                        htmlStr.AppendLine("<tr>")
                        htmlStr.AppendLine("<td style='width:15%;'>DM/NIPT :</td>")
                        htmlStr.AppendLine("<td style='width:85%;'>" & Server.HtmlEncode(ANTROW("ACC_NIPT").ToString()) & "</td>")
                        htmlStr.AppendLine("</tr>")
                        ' Each vaccine or injection row appears only when its date is non-null and
                        ' is formatted day-first. The five rows follow the same pattern.
                        If Not IsDBNull(ANTROW("AND_TD1")) Then
                            htmlStr.AppendLine("<tr>")
                            htmlStr.AppendLine("<td>TD<sub>1</sub></td>")
                            htmlStr.AppendLine("<td>" & objGenFun.GetDateString(ANTROW("AND_TD1"), "dd/MM/yyyy") & "</td>")
                            htmlStr.AppendLine("</tr>")
                        End If
                        If Not IsDBNull(ANTROW("AND_TD2")) Then
                            htmlStr.AppendLine("<tr>")
                            htmlStr.AppendLine("<td>TD<sub>2</sub></td>")
                            htmlStr.AppendLine("<td>" & objGenFun.GetDateString(ANTROW("AND_TD2"), "dd/MM/yyyy") & "</td>")
                            htmlStr.AppendLine("</tr>")
                        End If
                        If Not IsDBNull(ANTROW("AND_TDAP")) Then
                            htmlStr.AppendLine("<tr>")
                            htmlStr.AppendLine("<td>TDAP</td>")
                            htmlStr.AppendLine("<td>" & objGenFun.GetDateString(ANTROW("AND_TDAP"), "dd/MM/yyyy") & "</td>")
                            htmlStr.AppendLine("</tr>")
                        End If
                        If Not IsDBNull(ANTROW("AND_ANTID")) Then
                            htmlStr.AppendLine("<tr>")
                            htmlStr.AppendLine("<td>ANTINATAL ANTI D</td>")
                            htmlStr.AppendLine("<td>" & objGenFun.GetDateString(ANTROW("AND_ANTID"), "dd/MM/yyyy") & "</td>")
                            htmlStr.AppendLine("</tr>")
                        End If
                        If Not IsDBNull(ANTROW("AND_INFLUVAC")) Then
                            htmlStr.AppendLine("<tr>")
                            htmlStr.AppendLine("<td>INFLUVAC</td>")
                            htmlStr.AppendLine("<td>" & objGenFun.GetDateString(ANTROW("AND_INFLUVAC"), "dd/MM/yyyy") & "</td>")
                            htmlStr.AppendLine("</tr>")
                        End If
                        ' These closers finish the investigation table and the Obstetrics Remarks
                        ' card opened at 1081.
                        htmlStr.AppendLine("</table>")
                        htmlStr.AppendLine("</div>")
                        htmlStr.AppendLine("</div>")
                        htmlStr.AppendLine("</td>")
                        htmlStr.AppendLine("</tr>")
                        ' Or evaluates all six tests, and the USG card is printed when any of them
                        ' is non-null. Inside, each non-null entry gets its own numbered row.
                        If Not IsDBNull(ANTROW("ANC_USG1")) Or Not IsDBNull(ANTROW("ANC_USG2")) Or Not IsDBNull(ANTROW("ANC_USG3")) Or Not IsDBNull(ANTROW("ANC_USG4")) Or Not IsDBNull(ANTROW("ANC_USG5")) Or Not IsDBNull(ANTROW("ANC_USG6")) Then
                            htmlStr.AppendLine("<tr>")
                            htmlStr.AppendLine("<td>")
                            htmlStr.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder  W98'>")
                            htmlStr.AppendLine("<h4>USG</h4>")
                            htmlStr.AppendLine("<div class='DashContent' style='margin-bottom: 0px;margin-top: 2px;'>")
                            htmlStr.AppendLine("<table id='tblantUSG' class='TableData  TableDataHover CommonTable' cellspacing='0' cellpadding='5' style='width:100%;'>")
                            ' The first row sets the 15/85 column widths; the later rows follow
                            ' them within the same table.
                            If Not IsDBNull(ANTROW("ANC_USG1")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td style='width:15%;'>1<sup>st</sup></td>")
                                htmlStr.AppendLine("<td style='width:85%;'>" & Server.HtmlEncode(ANTROW("ANC_USG1").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("ANC_USG2")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>2<sup>st</sup></td>")
                                htmlStr.AppendLine("<td>" & Server.HtmlEncode(ANTROW("ANC_USG2").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("ANC_USG3")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>3<sup>st</sup></td>")
                                htmlStr.AppendLine("<td>" & Server.HtmlEncode(ANTROW("ANC_USG3").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("ANC_USG4")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>4<sup>st</sup></td>")
                                htmlStr.AppendLine("<td>" & Server.HtmlEncode(ANTROW("ANC_USG4").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("ANC_USG5")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>5<sup>st</sup></td>")
                                htmlStr.AppendLine("<td>" & Server.HtmlEncode(ANTROW("ANC_USG5").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("ANC_USG6")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td>6<sup>st</sup></td>")
                                htmlStr.AppendLine("<td>" & Server.HtmlEncode(ANTROW("ANC_USG6").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            htmlStr.AppendLine("</table>")
                            htmlStr.AppendLine("</div>")
                            htmlStr.AppendLine("</div>")
                            htmlStr.AppendLine("</td>")
                            htmlStr.AppendLine("</tr>")
                        End If
                        ' These flags are compared through ToString, so DBNull becomes "" and
                        ' simply fails the "Y" test. This is why no separate IsDBNull guard is
                        ' needed here.
                        If ANTROW("ANC_ANTENATALDIET").ToString() = "Y" Or ANTROW("ANC_POSTNATALDIET").ToString() = "Y" Or ANTROW("ANC_HIGHPROTEIN").ToString() = "Y" Or ANTROW("ANC_DIABETICDIET").ToString() = "Y" Or ANTROW("ANC_PCOSDIET").ToString() = "Y" Or ANTROW("ANC_IRONRICHDIET").ToString() = "Y" Or ANTROW("ANC_LOWSODIUM").ToString() = "Y" Or ANTROW("ANC_LOWCHOLESTROL").ToString() = "Y" Then
                            htmlStr.AppendLine("<tr>")
                            htmlStr.AppendLine("<td>")
                            htmlStr.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder  W98'>")
                            htmlStr.AppendLine("<h4>Therapeutic Diet</h4>")
                            htmlStr.AppendLine("<div class='DashContent' style='margin-bottom: 0px;margin-top: 2px;'>")
                            htmlStr.AppendLine("<table id='tblantTherapeuticDiet' class='TableData  TableDataHover CommonTable' cellspacing='0' cellpadding='5' style='width:100%;'>")
                            ' The rows print in a fixed order (antenatal, post natal, diabetic,
                            ' PCOS, iron rich, low sodium, low cholesterol, high protein) that
                            ' differs from the order in the gate condition.
                            If ANTROW("ANC_ANTENATALDIET").ToString() = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td colspan='2'>Antenatal Diet</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If ANTROW("ANC_POSTNATALDIET").ToString() = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td colspan='2' >Post Natal Diet</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If ANTROW("ANC_DIABETICDIET").ToString() = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td colspan='2'>Diabetic Diet</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If ANTROW("ANC_PCOSDIET").ToString() = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td colspan='2'>PCOS Diet</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If ANTROW("ANC_IRONRICHDIET").ToString() = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td colspan='2'>Iron Rich Diet</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If ANTROW("ANC_LOWSODIUM").ToString() = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td colspan='2'>Low Sodium</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If ANTROW("ANC_LOWCHOLESTROL").ToString() = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td colspan='2'>Low Cholestrol</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If ANTROW("ANC_HIGHPROTEIN").ToString() = "Y" Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td colspan='2'>High Protein Diet</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            htmlStr.AppendLine("</table>")
                            htmlStr.AppendLine("</div>")
                            htmlStr.AppendLine("</div>")
                            htmlStr.AppendLine("</td>")
                            htmlStr.AppendLine("</tr>")
                        End If
                        ' Counselling and follow-up share one table, and each row appears only
                        ' when its column is non-null.
                        If Not IsDBNull(ANTROW("ANC_COUNSELING")) Or Not IsDBNull(ANTROW("ANC_FOLLOWUP")) Then
                            htmlStr.AppendLine("<tr>")
                            htmlStr.AppendLine("<td>")
                            htmlStr.AppendLine("<div class='DashContent' style='margin-bottom: 0px;margin-top: 2px;'>")
                            htmlStr.AppendLine("<table id='tblantUSG' class='TableData  TableDataHover CommonTable' cellspacing='0' cellpadding='5' style='width:100%;'>")
                            If Not IsDBNull(ANTROW("ANC_COUNSELING")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td style='width:15%;'>Counseling</td>")
                                htmlStr.AppendLine("<td style='width:85%;'>" & Server.HtmlEncode(ANTROW("ANC_COUNSELING").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            If Not IsDBNull(ANTROW("ANC_FOLLOWUP")) Then
                                htmlStr.AppendLine("<tr>")
                                htmlStr.AppendLine("<td style='width:15%;'>Review/Follow up </td>")
                                htmlStr.AppendLine("<td style='width:85%;'>" & Server.HtmlEncode(ANTROW("ANC_FOLLOWUP").ToString()) & "</td>")
                                htmlStr.AppendLine("</tr>")
                            End If
                            htmlStr.AppendLine("</table>")
                            htmlStr.AppendLine("</div>")
                            htmlStr.AppendLine("</td>")
                            htmlStr.AppendLine("</tr>")
                        End If
                    End If
                    ' This repeats the loop's outer condition, which is already true inside the
                    ' loop, so the gynaecology block is built for every summary row.
                    If dtSummaryData IsNot Nothing AndAlso dtSummaryData.Rows.Count > 0 Then
                        ' drSummary refers to the same DataRow as the loop variable. The
                        ' gynaecology fields come from the summary query, not from the per-visit
                        ' notes query.
                        Dim drSummary As DataRow = row

                        ' Assigned with = rather than +=, so each summary row starts a fresh
                        ' gynaecology string instead of adding to the previous row's.
                        GynaePath = "<tr>"
                        GynaePath += "<td>"
                        GynaePath += "                       <div class='SubText'>"
                        GynaePath += "                           GYNAECOLOGY</div>"
                        GynaePath += "  <div id='divGynaecologyant' style='width: 100%; padding: 10px; box-sizing: border-box;color: black;'>"
                        GynaePath += "                  <table style='width: 100%;'>"
                        GynaePath += "                      <tr>"
                        GynaePath += "                          <td style='width:20%;'>"
                        GynaePath += "                             "
                        GynaePath += "                          </td>"
                        GynaePath += "                          <td style='width:80%;'></td>"
                        GynaePath += "                      </tr>"
                        ' Each field is trimmed before the test, so a value of only spaces, as
                        ' well as DBNull, leaves its row out.
                        If drSummary.Item("ANC_GYNBREAST").ToString().Trim() <> "" Then

                            GynaePath += "                      <tr>"
                            GynaePath += "                          <td>"
                            GynaePath += "                              Breast"
                            GynaePath += "                          </td>"
                            GynaePath += "                          <td>" & Server.HtmlEncode(drSummary.Item("ANC_GYNBREAST").ToString()) & "</td>"
                            GynaePath += "                      </tr>"

                        End If
                        If drSummary.Item("ANC_GYNPERABDOMEN").ToString().Trim() <> "" Then
                            GynaePath += "                      <tr>"
                            GynaePath += "                          <td>"
                            GynaePath += "                              Per Abdomen"
                            GynaePath += "                          </td>"
                            GynaePath += "                          <td>" & Server.HtmlEncode(drSummary.Item("ANC_GYNPERABDOMEN").ToString()) & "</td>"
                            GynaePath += "                      </tr>"
                        End If
                        If drSummary.Item("ANC_GYNSUI").ToString().Trim() <> "" Then
                            GynaePath += "                      <tr>"
                            GynaePath += "                          <td>"
                            GynaePath += "                              SUI"
                            GynaePath += "                          </td>"
                            ' SUI codes map A to Absent and P to Present. Any other non-blank code
                            ' shows the label with an empty cell.
                            GynaePath += "                          <td>" & IIf(drSummary.Item("ANC_GYNSUI").ToString() = "A", "Absent", IIf(drSummary.Item("ANC_GYNSUI").ToString() = "P", "Present", "")) & "</td>"
                            GynaePath += "                      </tr>"
                        End If
                        If drSummary.Item("ANC_GYNVULVA").ToString().Trim() <> "" Then
                            GynaePath += "                      <tr>"
                            GynaePath += "                          <td>"
                            GynaePath += "                              Vulva"
                            GynaePath += "                          </td>"
                            GynaePath += "                          <td>" & Server.HtmlEncode(drSummary.Item("ANC_GYNVULVA").ToString()) & "</td>"
                            GynaePath += "                      </tr>"
                        End If
                        If drSummary.Item("ANC_GYNVAGINA").ToString().Trim() <> "" Then
                            GynaePath += "                      <tr>"
                            GynaePath += "                          <td>"
                            GynaePath += "                              Vagina"
                            GynaePath += "                          </td>"
                            GynaePath += "                          <td>" & Server.HtmlEncode(drSummary.Item("ANC_GYNVAGINA").ToString()) & "</td>"
                            GynaePath += "                      </tr>"
                        End If
                        If drSummary.Item("ANC_GYNSPECULAUM").ToString().Trim() <> "" Then
                            GynaePath += "                      <tr>"
                            GynaePath += "                          <td>"
                            GynaePath += "                              Per Speculum"
                            GynaePath += "                          </td>"
                            GynaePath += "                          <td>" & Server.HtmlEncode(drSummary.Item("ANC_GYNSPECULAUM").ToString()) & "</td>"
                            GynaePath += "                      </tr>"
                        End If
                        If drSummary.Item("ANC_GYNVIGINALEXAM").ToString().Trim() <> "" Then
                            GynaePath += "                      <tr>"
                            GynaePath += "                          <td>"
                            GynaePath += "                              Per Vaginal Examination"
                            GynaePath += "                          </td>"
                            GynaePath += "                          <td>" & Server.HtmlEncode(drSummary.Item("ANC_GYNVIGINALEXAM").ToString()) & "</td>"
                            GynaePath += "                      </tr>"
                        End If
                        If drSummary.Item("ANC_GYNFORCINES").ToString().Trim() <> "" Then
                            GynaePath += "                      <tr>"
                            GynaePath += "                          <td>"
                            GynaePath += "                              Forcines"
                            GynaePath += "                          </td>"
                            GynaePath += "                          <td>" & Server.HtmlEncode(drSummary.Item("ANC_GYNFORCINES").ToString()) & "</td>"
                            GynaePath += "                      </tr>"
                        End If
                        If drSummary.Item("ANC_GYNDIAGNOSIS").ToString().Trim() <> "" Then
                            GynaePath += "                      <tr>"
                            GynaePath += "                          <td>"
                            GynaePath += "                              Diagnosis"
                            GynaePath += "                          </td>"
                            GynaePath += "                          <td>" & Server.HtmlEncode(drSummary.Item("ANC_GYNDIAGNOSIS").ToString()) & "</td>"
                            GynaePath += "                      </tr>"
                        End If
                        If drSummary.Item("ANC_GYNSPCOMMENTS").ToString().Trim() <> "" Then
                            GynaePath += "                      <tr>"
                            GynaePath += "                          <td>"
                            GynaePath += "                              Special Comments"
                            GynaePath += "                          </td>"
                            GynaePath += "                          <td>" & Server.HtmlEncode(drSummary.Item("ANC_GYNSPCOMMENTS").ToString()) & "</td>"
                            GynaePath += "                      </tr>"
                        End If
                        If drSummary.Item("ANC_GYNADVICE").ToString().Trim() <> "" Then
                            GynaePath += "                      <tr>"
                            GynaePath += "                          <td>"
                            GynaePath += "                              Advice"
                            GynaePath += "                          </td>"
                            GynaePath += "                          <td>" & Server.HtmlEncode(drSummary.Item("ANC_GYNADVICE").ToString()) & "</td>"
                            GynaePath += "                      </tr>"
                        End If
                        If drSummary.Item("ANC_GYNFOLLOWUP").ToString().Trim() <> "" Then
                            GynaePath += "                      <tr>"
                            GynaePath += "                          <td>"
                            GynaePath += "                              Follow up"
                            GynaePath += "                          </td>"
                            GynaePath += "                          <td>" & Server.HtmlEncode(drSummary.Item("ANC_GYNFOLLOWUP").ToString()) & "</td>"
                            GynaePath += "                      </tr>"
                        End If
                        ' The Nutrition and Therapeutic Diet rows are printed for every summary
                        ' row. If no flag is "Y", the nested table holds an empty row.
                        GynaePath += "                      <tr>"
                        GynaePath += "                          <td>"
                        GynaePath += "                              Nutrition"
                        GynaePath += "                          </td>"
                        GynaePath += "                          <td>"
                        GynaePath += "                                   <table style='width: 100%;' class='CommonTable' cellspacing='0' cellpadding='5'>"
                        GynaePath += "                                       <tr>"
                        ' Each nutrition flag that is exactly "Y" adds one cell to the same row,
                        ' so several flags print side by side.
                        If drSummary.Item("ANC_GYNWELLBUILT").ToString() = "Y" Then

                            GynaePath += "                                           <td style='width: 15%;'> Well Built</td>"

                        End If
                        If drSummary.Item("ANC_GYNUnderWeight").ToString() = "Y" Then
                            GynaePath += "                                           <td style='width: 15%;'> Under Weight</td>"

                        End If
                        If drSummary.Item("ANC_GYNOverWeight").ToString() = "Y" Then
                            GynaePath += "                                           <td style='width: 15%;'> Over Weight</td>"

                        End If
                        If drSummary.Item("ANC_GYNObese").ToString() = "Y" Then
                            GynaePath += "                                           <td style='width: 15%;'> Obese</td>"

                        End If
                        If drSummary.Item("ANC_GYNMorbidObese").ToString() = "Y" Then
                            GynaePath += "                                           <td style='width: 15%;'> Morbid Obese</td>"

                        End If
                        GynaePath += "                                       </tr>"
                        GynaePath += "                                   </table>"
                        GynaePath += "                          </td>"
                        GynaePath += "                      </tr>"
                        GynaePath += "                      <tr>"
                        GynaePath += "                          <td>"
                        GynaePath += "                              Therapeutic Diet"
                        GynaePath += "                          </td>"
                        GynaePath += "                          <td>"
                        GynaePath += "                                   <table style='width: 100%;' class='CommonTable' cellspacing='0' cellpadding='5'>"
                        GynaePath += "                                       <tr>"
                        ' The diet flags add cells to one row in the order tested here, using
                        ' padding instead of the fixed widths of the nutrition cells.
                        If drSummary.Item("ANC_GYNDiabeticDiet").ToString() = "Y" Then
                            GynaePath += "                                           <td style='padding-right:5px;'> Diabetic Diet</td>"

                        End If
                        If drSummary.Item("ANC_GYNIronRich").ToString() = "Y" Then
                            GynaePath += "                                           <td style='padding-right:5px;'> Iron Rich Diet</td>"

                        End If
                        If drSummary.Item("ANC_GYNRenalDiet").ToString() = "Y" Then
                            GynaePath += "                                           <td style='padding-right:5px;'> Renal Diet</td>"

                        End If
                        If drSummary.Item("ANC_GYNHighSodium").ToString() = "Y" Then
                            GynaePath += "                                           <td style='padding-right:5px;'> High Sodium</td>"

                        End If
                        If drSummary.Item("ANC_GYNHighProtein").ToString() = "Y" Then
                            GynaePath += "                                           <td style='padding-right:5px;'>High Protein Diet</td>"

                        End If
                        If drSummary.Item("ANC_GYNLowFat").ToString() = "Y" Then
                            GynaePath += "                                           <td style='padding-right:5px;'> Low Fat Low Cholestrol Diet</td>"

                        End If
                        If drSummary.Item("ANC_GYNLowPurine").ToString() = "Y" Then
                            GynaePath += "                                           <td style='padding-right:5px;'>Low Purine Diet</td>"

                        End If
                        If drSummary.Item("ANC_GYNPCODiet").ToString() = "Y" Then
                            GynaePath += "                                           <td style='padding-right:5px;'> PCOS Diet</td>"

                        End If
                        GynaePath += "                                       </tr>"
                        GynaePath += "                                   </table>"
                        GynaePath += "                          </td>"
                        GynaePath += "                      </tr>"
                        GynaePath += "                  </table>"
                        GynaePath += "              </div>"
                        GynaePath += "</td>"
                        GynaePath += "</tr>"
                        ' The finished gynaecology block becomes one more table row of the outer
                        ' table, after the visit's notes.
                        htmlStr.AppendLine(GynaePath)
                    End If
                    ' Empties the per-visit notes result at the end of the iteration; the next
                    ' row's queries assign dt again.
                    dt.Clear()
                Next
                ' Closes the outer table opened before the loop, and is reached only when there
                ' was at least one summary row.
                htmlStr.AppendLine("</table>")
                ' The entire accumulated fragment replaces the [Details] marker in one step.
                sBody = sBody.Replace("[Details]", htmlStr.ToString())
            Else
                ' With no summary rows the marker is removed, so no placeholder text reaches the
                ' printout.
                sBody = sBody.Replace("[Details]", "")
            End If
            ' Reset to "" so the infertility markup starts empty; rows are then appended with +=.
            InfertilityPath = ""
            Dim InfertBLL As InfertilityBLL = New InfertilityBLL()
            ' Range mode is chosen by CallFrom, but the all-records branch and the per-row date
            ' heading read EntryFrom. Request keys match without regard to case in ASP.NET, so
            ' Todate reads the same value as ToDate above. A request matching neither test takes
            ' the visit lookup in the Else.
            If Request("CallFrom") = "RANGEWISE" Then
                objGenFun.ConvertToDate(Request("Fromdate"), sStartDate, "dd/MM/yyyy")
                objGenFun.ConvertToDate(Request("Todate"), sEndDate, "dd/MM/yyyy")
                ' Unlike the notes query, this branch does not check that both dates were supplied
                ' before converting them.
                dtinfert = InfertBLL.GetInfertilityDatabyDate(Request("pt_no"), sStartDate, sEndDate, Request("DoCode"))
            ElseIf Request("EntryFrom") = "SHOWALL" Then
                ' Nothing for both dates asks for all infertility records of the patient, narrowed
                ' by doctor code.
                dtinfert = InfertBLL.GetInfertilityDatabyDate(Request("pt_no"), Nothing, Nothing, Request("DoCode"))
            Else
                ' The visit lookup uses VisitNo, opn_key and DoCode from the request, in addition
                ' to the patient number.
                dtinfert = InfertBLL.GetInfertilityData(Request("pt_no"), Request("VisitNo"), Request("opn_key"), Request("DoCode"))
            End If

            ' With no infertility rows, InfertilityPath stays "" and the [Infertility] marker is
            ' cleared below.
            If dtinfert.Rows.Count > 0 Then
                InfertilityPath += "<div class='SubText'>INFERTILITY</div>"
                ' Each infertility row produces one complete block of tables, and the blocks are
                ' appended one after another.
                For iLoop As Integer = 0 To dtinfert.Rows.Count - 1
                    ' The date heading is added only in the multi-record modes, where it separates
                    ' the blocks; a single-visit print has no per-record date.
                    If Request("EntryFrom") = "RANGEWISE" Or Request("EntryFrom") = "SHOWALL" Then
                        ' A DBNull VSD_DATE prints an empty heading. Otherwise, formatting with
                        ' the invariant culture keeps "/" as the separator in the day-first
                        ' output, whatever the server culture.
                        InfertilityPath += "<br/><br/><div class='SubText'> " & If(IsDBNull(dtinfert.Rows(iLoop)("VSD_DATE")), "", CDate(dtinfert.Rows(iLoop)("VSD_DATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)) & "</div><br />"
                    End If
                    InfertilityPath += "   <div id='divInfertility' style='width: 100%; padding: 10px;"
                    InfertilityPath += "                       box-sizing: border-box;'>"
                    InfertilityPath += "                       <table style='width: 100%;'>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td style='width: 20%;'>"
                    InfertilityPath += "                                   Chief Complaints"
                    InfertilityPath += "                               </td>"
                    ' Free-text infertility fields are encoded. DBNull becomes "" through
                    ' ToString, so each labelled row is always printed, even when it is blank.
                    InfertilityPath += "                               <td style='width: 80%;'>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_CHIEFCOMPLAINT").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Married Life"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_MARRIEDLIFR").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Medical History"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_MEDICALHISTORY").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Surgical History"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_SURGICALHISTORY").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Previous Infertility Treatment"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_PREVTREATMENT").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                       </table>"
                    InfertilityPath += "                       <div class='SubText'>"
                    InfertilityPath += "                           MENSTRUAL HISTORY</div>"
                    InfertilityPath += "                       <table style='width: 100%;'>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td style='width: 20%;'>"
                    InfertilityPath += "                                   LMP"
                    InfertilityPath += "                               </td>"
                    ' LMP and PMP are each converted with CDate only when non-null; otherwise an
                    ' empty cell keeps the row's two-column shape.
                    If Not IsDBNull(dtinfert.Rows(iLoop).Item("IFD_LMP")) Then

                        InfertilityPath += "                               <td>" & objGenFun.GetDateString(CDate(dtinfert.Rows(iLoop).Item("IFD_LMP")), "dd/MM/yyyy") & "</td>"
                    Else
                        InfertilityPath += "                               <td></td>"
                    End If
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   PMP"
                    InfertilityPath += "                               </td>"
                    If Not IsDBNull(dtinfert.Rows(iLoop).Item("IFD_PMP")) Then
                        InfertilityPath += "                               <td>" & objGenFun.GetDateString(CDate(dtinfert.Rows(iLoop).Item("IFD_PMP")), "dd/MM/yyyy") & "</td>"
                    Else
                        InfertilityPath += "                               <td></td>"
                    End If
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                       </table>"
                    InfertilityPath += "                       <div class='SubText'>"
                    InfertilityPath += "                           CYCLES</div>"
                    InfertilityPath += "                       <table style='width: 100%;'>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td style='width: 20%;'>"
                    InfertilityPath += IIf(dtinfert.Rows(iLoop).Item("IFC_CYCLE").ToString() = "R", "Regular", IIf(dtinfert.Rows(iLoop).Item("IFC_CYCLE").ToString() = "I", "Irregular", "")) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Remarks"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_CYCLEREMARKS").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                       </table>"
                    InfertilityPath += "                       <div class='SubText'>"
                    InfertilityPath += "                           OBSTETRICS HISTORY</div>"
                    InfertilityPath += "                       <table style='width: 100%;'>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td style='width: 20%;'>"
                    InfertilityPath += "                                   P"
                    InfertilityPath += "                               </td>"
                    ' The P, L, A and E counts are concatenated from ToString without encoding, so
                    ' DBNull shows as an empty cell.
                    InfertilityPath += "                               <td>" & dtinfert.Rows(iLoop).Item("IFN_P").ToString() & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   L"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & dtinfert.Rows(iLoop).Item("IFN_L").ToString() & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   A"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & dtinfert.Rows(iLoop).Item("IFN_A").ToString() & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   E"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & dtinfert.Rows(iLoop).Item("IFN_E").ToString() & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                       </table>"
                    InfertilityPath += "                       <table style='width: 100%;'>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td style='width: 20%;'>"
                    InfertilityPath += "                                   LCB"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_LCB").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Family History"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_FAMILYHISTORY").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Drug History"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_DRUGHISTORY").ToString()) & " </td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                       </table>"
                    InfertilityPath += "                       <div class='SubText'>"
                    InfertilityPath += "                           DETAILS OF HUSBAND</div>"
                    InfertilityPath += "                       <table style='width: 100%;'>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td style='width: 20%;'>"
                    InfertilityPath += "                                   Age"
                    InfertilityPath += "                               </td>"
                    ' The husband's age is printed as stored, with no unit.
                    InfertilityPath += "                               <td>" & dtinfert.Rows(iLoop).Item("IN_HUSAGE").ToString() & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Smoking"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>"
                    ' Smoking codes map Y to Yes and N to No; any other value prints blank.
                    InfertilityPath += IIf(dtinfert.Rows(iLoop).Item("IFC_SMOKING").ToString() = "Y", "Yes", IIf(dtinfert.Rows(iLoop).Item("IFC_SMOKING").ToString() = "N", "No", "")) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Remarks"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_INFERTREMARKS").ToString()) & " </td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Alcoholic"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>"
                    ' Nested IIf maps A to Alcoholic, N to Non-Alcoholic and O to Occasional; any
                    ' other value gives "".
                    InfertilityPath += IIf(dtinfert.Rows(iLoop).Item("IFC_ALCOHOLIC").ToString() = "A", "Alcoholic", IIf(dtinfert.Rows(iLoop).Item("IFC_ALCOHOLIC").ToString() = "N", "Non-Alcoholic", IIf(dtinfert.Rows(iLoop).Item("IFC_ALCOHOLIC").ToString() = "O", "Occasional", ""))) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Past Medical History"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_PASTMEDHISTORY").ToString()) & " </td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Past Surgical History"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_PASTSURGHISTORY").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                       </table>"
                    InfertilityPath += "                       <div class='SubText'>"
                    InfertilityPath += "                           SEXUAL FUNCTION</div>"
                    InfertilityPath += "                       <table style='width: 100%;'>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td style='width: 20%;'>"
                    InfertilityPath += "                                   Dyspareunia"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>"
                    ' The sexual-function items share one mapping: A prints Absent, P prints
                    ' Present, and anything else prints nothing.
                    InfertilityPath += IIf(dtinfert.Rows(iLoop).Item("IFC_DYSPAREUNIA").ToString() = "A", "Absent", IIf(dtinfert.Rows(iLoop).Item("IFC_DYSPAREUNIA").ToString() = "P", "Present", "")) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Coital dysfunction"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += IIf(dtinfert.Rows(iLoop).Item("IFC_COITALDYSINFUNCTION").ToString() = "A", "Absent", IIf(dtinfert.Rows(iLoop).Item("IFC_COITALDYSINFUNCTION").ToString() = "P", "Present", "")) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Knowledge of fertile period"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += IIf(dtinfert.Rows(iLoop).Item("IFC_KNOWLEDGE").ToString() = "A", "Absent", IIf(dtinfert.Rows(iLoop).Item("IFC_KNOWLEDGE").ToString() = "P", "Present", "")) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                       </table>"
                    InfertilityPath += "                       <div class='SubText'>"
                    InfertilityPath += "                           CLINICAL EVALUATION</div>"
                    InfertilityPath += "                       <table style='width: 100%;'>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td style='width: 20%;'>"
                    InfertilityPath += "                                   Weight"
                    InfertilityPath += "                               </td>"
                    ' The unit is appended as text, so a DBNull weight prints as " kg" with no
                    ' number.
                    InfertilityPath += "                               <td style='width: 10%;'>" & dtinfert.Rows(iLoop).Item("IFN_WEIGHT").ToString() & " kg</td>"
                    InfertilityPath += "                               <td style='width: 15%;'>"
                    InfertilityPath += "                                   Height "
                    InfertilityPath += "                                   " & dtinfert.Rows(iLoop).Item("IFN_HEIGHT").ToString() & " cm"
                    InfertilityPath += "                               </td>"
                    ' Defaults to 0, so when either measure is missing the BMI cell prints 0.00
                    ' rather than being omitted.
                    Dim dBMI As Double = 0
                    Dim dHeightSquared As Double
                    ' Val reads the leading number of each text, so "", DBNull and non-numeric
                    ' values count as 0 and skip the calculation. Because the condition requires
                    ' both values above zero, the division below never divides by zero.
                    If Val(dtinfert.Rows(iLoop).Item("IFN_WEIGHT").ToString()) > 0 And Val(dtinfert.Rows(iLoop).Item("IFN_HEIGHT").ToString()) > 0 Then

                        ' Height is stored in centimetres and converted to metres before squaring:
                        ' 160 becomes 1.6, and 1.6 × 1.6 = 2.56.
                        dHeightSquared = (((Val(dtinfert.Rows(iLoop).Item("IFN_HEIGHT").ToString())) / 100) * ((Val(dtinfert.Rows(iLoop).Item("IFN_HEIGHT").ToString())) / 100))
                        ' Continuing the example, a weight of 60 divided by 2.56 gives 23.4375.
                        dBMI = Val(dtinfert.Rows(iLoop).Item("IFN_WEIGHT").ToString()) / dHeightSquared

                    End If
                    InfertilityPath += "                               <td style='width: 55%;'>"
                    InfertilityPath += "                                   BMI"
                    ' FormatNumber rounds to two decimals, so 23.4375 prints as 23.44, followed by
                    ' the kg/m² unit.
                    InfertilityPath += "                                  " & FormatNumber(dBMI, 2) & "  (kg/m<sup>2</sup>)"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                       </table>"
                    InfertilityPath += "                       <table style='width: 100%;'>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td style='width: 20%;'>"
                    InfertilityPath += "                                   General Examination"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_GENERALEXAM").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td style='width: 20%;'>"
                    InfertilityPath += "                                   Breast Examination"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_BREASTEXAM").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td style='width: 20%;'>"
                    InfertilityPath += "                                   Abdominal Examination"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_ABDOMINALEXAM").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                       </table>"
                    InfertilityPath += "                       <div class='SubText'>"
                    InfertilityPath += "                           LOCAL EXAMINATION</div>"
                    InfertilityPath += "                       <table style='width: 100%;'>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td style='width: 20%;'>"
                    InfertilityPath += "                                   SUI"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>"
                    ' The local-examination SUI uses the same mapping as the gynaecology block: A
                    ' prints Absent, P prints Present, and other values print blank.
                    InfertilityPath += IIf(dtinfert.Rows(iLoop).Item("IFC_SUI").ToString() = "A", "Absent", IIf(dtinfert.Rows(iLoop).Item("IFC_SUI").ToString() = "P", "Present", "")) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Remarks"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_LOCALREMARKS").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Vulva"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_VULVA").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Vagina"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_VAGINA").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Per Speculum"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_PERSPECULUM").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Per Vaginal Examination"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_PERVIGINALEXAM").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                       </table>"
                    InfertilityPath += "                       <div class='SubText'>"
                    InfertilityPath += "                           INVESTIGATIONS</div>"
                    InfertilityPath += "                       <table style='width: 100%;'>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td style='width: 20%;'>"
                    InfertilityPath += "                                   Blood"
                    InfertilityPath += "                               </td>"
                    ' Investigations lay out three label/value pairs per row, and the widths add
                    ' up to 100%.
                    InfertilityPath += "                               <td style='width: 20%;'>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_BLOOD").ToString()) & "</td>"
                    InfertilityPath += "                               <td style='width: 10%; text-align: right;'>"
                    InfertilityPath += "                                   Urine"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td style='width: 20%;'>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_URINE").ToString()) & "</td>"
                    InfertilityPath += "                               <td style='width: 10%; text-align: right;'>"
                    InfertilityPath += "                                   USG"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td style='width: 20%;'>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_USG").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td style='width: 20%;'>"
                    InfertilityPath += "                                   Semen Analysis"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td style='width: 20%;'>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_SEMEN").ToString()) & "</td>"
                    InfertilityPath += "                               <td style='width: 10%; text-align: right;'>"
                    InfertilityPath += "                                   HSG"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td style='width: 20%;'>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_HSG").ToString()) & "</td>"
                    ' Two empty cells pad the second row to the six columns of the first.
                    InfertilityPath += "                               <td style='width: 10%;'>"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                       </table>"
                    InfertilityPath += "                       <table style='width: 100%;'>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td style='width: 20%;'>"
                    InfertilityPath += "                                   Diagnsosis"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_DISGNOSIS").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Nutritional Status"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   <table style='width: 100%;' class='CommonTable' cellspacing='0' cellpadding='5'>"
                    InfertilityPath += "                                       <tr>"
                    ' The nutritional-status flags each add a cell only for an exact "Y", as in
                    ' the gynaecology nutrition row.
                    If dtinfert.Rows(iLoop).Item("IFC_WELLBUILT").ToString() = "Y" Then

                        InfertilityPath += "                                           <td style='width: 15%;'> Well Built</td>"

                    End If
                    If dtinfert.Rows(iLoop).Item("IFC_UNDERWEIGHT").ToString() = "Y" Then
                        InfertilityPath += "                                           <td style='width: 15%;'> Under Weight</td>"

                    End If
                    If dtinfert.Rows(iLoop).Item("IFC_OVERWEIGHT").ToString() = "Y" Then
                        InfertilityPath += "                                           <td style='width: 15%;'> Over Weight</td>"

                    End If
                    If dtinfert.Rows(iLoop).Item("IFC_OBESE").ToString() = "Y" Then
                        InfertilityPath += "                                           <td style='width: 15%;'> Obese</td>"

                    End If
                    If dtinfert.Rows(iLoop).Item("IFC_MORBIDOBESE").ToString() = "Y" Then
                        InfertilityPath += "                                           <td style='width: 15%;'> Morbid Obese</td>"

                    End If
                    InfertilityPath += "                                       </tr>"
                    InfertilityPath += "                                   </table>"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Therapeutic Diet"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   <table style='width: 100%;' class='CommonTable' cellspacing='0' cellpadding='5'>"
                    InfertilityPath += "                                       <tr>"
                    ' The therapeutic-diet flags follow the same pattern; this list has six diets,
                    ' not the eight checked in the gynaecology block.
                    If dtinfert.Rows(iLoop).Item("IFC_DIABETICDIET").ToString() = "Y" Then
                        InfertilityPath += "                                           <td style='width: 15%;'> Diabetic Diet</td>"

                    End If
                    If dtinfert.Rows(iLoop).Item("IFC_PCODIET").ToString() = "Y" Then
                        InfertilityPath += "                                           <td style='width: 15%;'> PCOS Diet</td>"

                    End If
                    If dtinfert.Rows(iLoop).Item("IFC_IRONRICH").ToString() = "Y" Then
                        InfertilityPath += "                                           <td style='width: 15%;'> Iron Rich Diet</td>"

                    End If
                    If dtinfert.Rows(iLoop).Item("IFC_LOWSODIUM").ToString() = "Y" Then
                        InfertilityPath += "                                           <td style='width: 15%;'> Low Sodium Diet</td>"

                    End If
                    If dtinfert.Rows(iLoop).Item("IFC_LOWCHOLESTROL").ToString() = "Y" Then
                        InfertilityPath += "                                           <td style='width: 15%;'> Low Cholestrol</td>"

                    End If
                    If dtinfert.Rows(iLoop).Item("IFC_HIGHPROTEIN").ToString() = "Y" Then
                        InfertilityPath += "                                           <td style='width: 15%;'>High Protein Diet</td>"

                    End If
                    InfertilityPath += "                                       </tr>"
                    InfertilityPath += "                                   </table>"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td style='width: 20%;'>"
                    InfertilityPath += "                                   Advice"
                    InfertilityPath += "                               </td>"
                    ' Advice and follow-up end each infertility block and are printed even when
                    ' empty.
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_ADVICE").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                           <tr>"
                    InfertilityPath += "                               <td>"
                    InfertilityPath += "                                   Follow up"
                    InfertilityPath += "                               </td>"
                    InfertilityPath += "                               <td>" & Server.HtmlEncode(dtinfert.Rows(iLoop).Item("IFC_FOLLOWUP").ToString()) & "</td>"
                    InfertilityPath += "                           </tr>"
                    InfertilityPath += "                       </table>"
                    InfertilityPath += "                   </div>"

                Next
            End If
            ' Runs whether or not any infertility rows exist, so the marker never survives into
            ' the printout.
            sBody = sBody.Replace("[Infertility]", InfertilityPath)

            ' The assembled template is assigned as raw markup. This is the only place the page
            ' content is set, so it happens only if every step above succeeded.
            PrintAreaDiv.InnerHtml = sBody

        Catch Ex As Exception
            ' The exception is logged with the method name from reflection, its message and the
            ' request's raw URL, and is not rethrown. The page then renders without this method's
            ' content.
            objGenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + Ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl + "", Ex, "", "")
        End Try
    End Sub

End Class
