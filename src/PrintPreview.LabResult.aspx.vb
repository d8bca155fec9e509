Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports Datamate.Mediware.CAS.Domain
Imports DatamateFx40.Mediware.CAS.Domain
Imports DatamateFx40.Mediware.CAS.Core.BaseEntities
Imports DatamateFx40.Mediware.CAS.Domain.Models
Imports System.Data.SqlClient
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Text

Partial Class EMR_PrintPreview
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Builds the lab-result print preview as one HTML string from query-string values. It reads
    ''' the patient's results for a date range and can narrow them to chosen procedures and samples.
    ''' It then sorts them according to ViewType and walks the sorted rows, appending a block per
    ''' row whose markup depends on PDC_REPTYPE. Missing dates, an unknown ViewType or no matching
    ''' rows give an empty string. A date that fails to convert jumps to the end label before the
    ''' return value is set, so the function then returns Nothing.
    ''' </summary>
    Private Function LoadLabResult() As String

        ' dtResult is scratch space: it holds the row's BMD_DATE for the date column of I/N/X
        ' rows, and later BMD_COLL in the glucose tolerance block.
        Dim dtResult As Date
        Dim dtFromDate As Date
        Dim dtToDate As Date
        Dim lngCnt As Integer = 1
        ' dTable starts as an empty table, so the row-count test before the render loop works even
        ' when the dates are missing and no query runs.
        Dim dTable As New DataTable
        ' ClassDbFunctions supplies the date parsing used on Fdate and Tdate and the date
        ' formatting used in the glucose tolerance block.
        Dim db As New ClassDbFunctions
        ' SerResult collects the whole HTML output; every block is concatenated onto it in row
        ' order and it becomes the return value.
        Dim SerResult As String = ""
        Dim DtAnti As New DataTable
        ' These tables each receive the detail rows for one report type, fetched per row inside
        ' the loop using that row's BMC_SLNO.
        Dim HPDATA As New DataTable
        Dim dtglucose As New DataTable
        Dim dtDeferent As New DataTable
        Dim dtMicro As New DataTable
        Dim dtFreeForm As New DataTable
        Dim dtformatedResult As New DataTable
        ' TestGroup holds the PG_CODE of the previous accepted row. It starts empty, so the first
        ' row counts as a new group unless its own PG_CODE is empty too.
        Dim TestGroup As String = ""
        Dim ProcedureCode As String = ""
        ' strRowAttr and strProvisional are set again for every row, so a provisional marker never
        ' carries over from one row to the next.
        Dim strRowAttr As String = ""
        Dim strProvisional As String = ""
        Dim blnProvisional As Boolean = False
        ' RowFiltered stays Nothing unless ViewType is G, P or D; Nothing makes the render loop
        ' skip entirely and the result is an empty string.
        Dim RowFiltered As DataRow()
        Dim ctrcnt As Integer
        Dim strCollDate As String
        Dim i As Integer
        ' rowcount counts the table rows written for I, N and X results across the whole report.
        ' It is passed to NIXString before every other kind of block and once after the loop, and
        ' it is never reset.
        Dim rowcount As Integer = 0
        Dim oLabResultBLL As New LabResultBLL
        ' strHisto is one builder shared by all the non-tabular blocks. Each case clears it before
        ' filling it, then copies its text into SerResult at the end of that case.
        Dim strHisto As New StringBuilder

        ' cpcode and bbmcSlno hold the comma lists from pdcode and Bmcslno after they have been
        ' rewritten into quoted IN lists.
        Dim cpcode As String = ""
        Dim bbmcSlno As String = ""
        Dim FreeFormResult As String

        Dim FmFormated As String


        ' strResultFile holds the full path of a formatted result stored on disk, built from the
        ' folder and file name columns.
        Dim strResultFile As String


        ' Both Fdate and Tdate must be present. If either is empty nothing is fetched, dTable
        ' stays empty and the function returns an empty string.
        If Request("Fdate") <> "" And Request("Tdate") <> "" Then

            ' Dates are converted with the exact day/month/year pattern. When ConvertToDate
            ' returns False for either date, the GoTo leaves before LoadLabResult is set, so the
            ' caller receives Nothing rather than an empty string.
            If db.ConvertToDate(Request("Fdate"), dtFromDate, "dd/MM/yyyy") = False Then GoTo Lab_TEST_DONE
            If db.ConvertToDate(Request("Tdate"), dtToDate, "dd/MM/yyyy") = False Then GoTo Lab_TEST_DONE

            ' Fetches all results for the patient in PT_NO between the two converted dates, also
            ' passing DoCode; the other arguments are fixed values.
            dTable = oLabResultBLL.GetLabResults(Request("PT_NO"), dtFromDate, dtToDate, "", "", "", "", Request("DoCode"), "N", 0, "", 0, "")

            ' When pdcode is supplied, the results are narrowed to the listed procedure codes and
            ' sample numbers, with the matching list read from Bmcslno.
            If Request("pdcode") <> "" Then
                ' Replacing each comma with "','" builds a quoted IN list. For example, pdcode
                ' "A1,B2" becomes A1','B2, and inside the quotes of the filter below this gives
                ' pd_code in ('A1','B2').
                cpcode = Request("pdcode").Replace(",", "','")
                bbmcSlno = Request("Bmcslno").Replace(",", "','")
                ' The two IN lists are tested independently. A row is kept when its pd_code is
                ' anywhere in the first list and its bmc_slno is anywhere in the second; the two
                ' entries do not have to sit at the same position. ToTable copies the filtered
                ' view into a new table that replaces dTable.
                dTable = New DataView(dTable, "pd_code in ('" & cpcode & "') and bmc_slno in ('" & bbmcSlno & "')", "", DataViewRowState.CurrentRows).ToTable()
            End If
            ' The sort order controls grouping. A group heading is written whenever PG_CODE
            ' changes between consecutive rows, so orders that put PGN_ORDER and PGC_DESC first
            ' keep each group's rows together.
            If Request("ViewType") = "G" Then
                ' View G sorts by group order and description, then test group number, then
                ' procedure order.
                RowFiltered = dTable.Select("", "PGN_ORDER, PGC_DESC, TGN_NO, PDN_ORDER", DataViewRowState.CurrentRows)
            ElseIf Request("ViewType") = "P" Then
                ' View P uses the same keys as G and adds PD_CODE as a final tie-breaker, so rows
                ' with equal procedure order come out in code order.
                RowFiltered = dTable.Select("", "PGN_ORDER, PGC_DESC,TGN_NO,PDN_ORDER,PD_CODE", DataViewRowState.CurrentRows)
            ElseIf Request("ViewType") = "D" Then


                If Request("Order") = "1" Then
                    ' Order 1 sorts by group and procedure order and puts TGN_NO last, unlike G
                    ' and P, where TGN_NO comes before PDN_ORDER.
                    RowFiltered = dTable.Select("", "PGN_ORDER ASC,PGC_DESC ASC,PDN_ORDER ASC,PD_CODE ASC, TGN_NO ASC ", DataViewRowState.CurrentRows)

                Else
                    ' Any Order other than "1" lists the most recent collection first. Rows of one
                    ' group can then be split by rows of another, and each PG_CODE change writes a
                    ' new heading, so a group can appear more than once.
                    RowFiltered = dTable.Select("", "BMD_COLL Desc,PGN_ORDER,TGN_NO,PDN_ORDER ", DataViewRowState.CurrentRows)
                End If
            End If
        End If

        ' AndAlso keeps RowFiltered from being read when the table is empty. A ViewType outside G,
        ' P and D leaves RowFiltered Nothing, so nothing is rendered.
        If dTable.Rows.Count > 0 AndAlso Not RowFiltered Is Nothing Then
            For ctrcnt = 0 To RowFiltered.Length - 1
                ' A TSC_CHECKED value of "P" marks the row as provisional. strProvisional is a
                ' badge placed before the result value, and strRowAttr adds a class and tooltip to
                ' the row's tr tag.
                If RowFiltered(ctrcnt)("TSC_CHECKED") = "P" Then
                    strProvisional = "<span class='Provisional' title='Provisional Result'>P</span>"
                    strRowAttr = "class='ProvisionalColor' title='Provisional Result' "

                    ' Once any row is provisional, blnProvisional stays True for the rest of the
                    ' call.
                    blnProvisional = True
                Else
                    strProvisional = ""
                    strRowAttr = ""
                End If
                ' PG_CODE of this row; it is compared with TestGroup to detect the start of a new
                ' group and is passed to Categorize by the detail blocks.
                ProcedureCode = RowFiltered(ctrcnt)("PG_CODE")


                ' Only the report types in this list produce output and update TestGroup. Rows
                ' with any other PDC_REPTYPE are skipped completely and leave TestGroup at the
                ' earlier row's code. "U" is accepted here but has no inner case, so it writes
                ' nothing yet still updates TestGroup.
                Select Case RowFiltered(ctrcnt)("PDC_REPTYPE").ToString
                    Case "I", "N", "X", "H", "J", "K", "M", "C", "G", "D", "P", "L", "F", "R", "S", "Y", "E", "U"

                        Select Case RowFiltered(ctrcnt)("PDC_REPTYPE")
                            ' I, N and X results share one tabular layout: a group heading and
                            ' table header when a group starts, then one tr per row with six
                            ' cells.
                            Case "I", "N", "X"
                                ' On a group change, the NIXString(rowcount) output is written
                                ' before the new PGC_DESC heading.
                                If ProcedureCode <> TestGroup Then
                                    SerResult = SerResult & NIXString(rowcount)
                                    SerResult = SerResult & "<div  ><b>" & RowFiltered(ctrcnt)("PGC_DESC") & "</b></div><br>"
                                End If
                                ' The table header is also written while rowcount is still 0. This
                                ' happens, for example, when earlier rows with the same PG_CODE
                                ' were of another type, so no I/N/X table has been opened yet.
                                ' TESTGROUPDESC appears only here, so a change of test group
                                ' inside one PG_CODE gets no new heading.
                                If ProcedureCode <> TestGroup Or rowcount = 0 Then
                                    SerResult = SerResult & "<div ><b>" & RowFiltered(ctrcnt)("TESTGROUPDESC") & "</b></div>"
                                    SerResult = SerResult & "<div id='LabTable' class='InnTable'>"
                                    ' The header defines six columns (date, test name, result,
                                    ' normal value, unit and remarks), and each row below fills
                                    ' all six in that order.
                                    SerResult = SerResult & "<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>"
                                    SerResult = SerResult & "<tbody>"

                                    SerResult = SerResult & "<tr> <td class='TableHead' width='20%'>Date</td><td class='TableHead'width='30%'>Test Name</td>"
                                    SerResult = SerResult & "<td width='20%' class='TableHead'>Result</td><td width='15%' class='TableHead'>Normal Value</td><td width='10%' class='TableHead'>Unit</td><td width='10%' class='TableHead'>Remarks</td></tr>"
                                End If
                                ' The date column shows BMD_DATE as day/month/year with a 12-hour
                                ' clock. The invariant culture keeps the AM/PM designator in
                                ' English whatever the server culture is.
                                dtResult = CDate(RowFiltered(ctrcnt)("BMD_DATE"))
                                strCollDate = dtResult.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)
                                ' strRowAttr is empty for rows that are not provisional, so those
                                ' rows get a plain tr.
                                SerResult = SerResult & "<tr " & strRowAttr & "><td class='TableData' nowrap=''>" & strCollDate & "</td>"

                                ' PDC_PRINT is the test name shown in the second column.
                                SerResult = SerResult & "<td class='TableData'>" & RowFiltered(ctrcnt)("PDC_PRINT") & "</td>"
                                ' A non-blank text result in TSC_RESULT takes precedence and is
                                ' written as stored, with only the provisional badge in front. The
                                ' numeric TSN_RESULT is used only when the text result is null or
                                ' whitespace.
                                If Not IsDBNull(RowFiltered(ctrcnt)("TSC_RESULT")) And Not RowFiltered(ctrcnt)("TSC_RESULT").ToString.Trim = "" Then
                                    SerResult = SerResult & "<td  class='TableData FB'>" & strProvisional & "" & RowFiltered(ctrcnt)("TSC_RESULT") & "</td>"
                                Else
                                    If Not IsDBNull(RowFiltered(ctrcnt)("TSN_RESULT")) And Not RowFiltered(ctrcnt)("TSN_RESULT").ToString.Trim = "" Then
                                        ' The panic check comes first: the value turns red with
                                        ' the panic icon when it lies outside panic_from..panic_to
                                        ' and neither bound is 0. With panic_from 2 and panic_to
                                        ' 6, a result of 7 is flagged as panic. If either bound is
                                        ' 0, the panic check is skipped and the normal range is
                                        ' tried instead.
                                        If (RowFiltered(ctrcnt)("TSN_RESULT") < RowFiltered(ctrcnt)("panic_from") Or RowFiltered(ctrcnt)("TSN_RESULT") > RowFiltered(ctrcnt)("panic_to")) And (RowFiltered(ctrcnt)("panic_from") <> 0 And RowFiltered(ctrcnt)("panic_to") <> 0) Then
                                            If RowFiltered(ctrcnt)("panic_from") <> 0 And RowFiltered(ctrcnt)("panic_to") <> 0 Then
                                                If (RowFiltered(ctrcnt)("TSN_RESULT") < RowFiltered(ctrcnt)("panic_from") Or RowFiltered(ctrcnt)("TSN_RESULT") > RowFiltered(ctrcnt)("panic_to")) Then
                                                    ' Val turns the stored value into a number, so
                                                    ' trailing zeros disappear (5.50 prints as 5.5).
                                                    ' When tsc_resultsymbol is not null, it follows the
                                                    ' number after two spaces.
                                                    SerResult = SerResult & "<td  class='TableData FB'>" & strProvisional & "<span  style='color: red;font-weight:bold;font-size:14px;'>" & Val(RowFiltered(ctrcnt)("TSN_RESULT")) & "  " & IIf(IsDBNull(RowFiltered(ctrcnt)("tsc_resultsymbol")), "", RowFiltered(ctrcnt)("tsc_resultsymbol")) & "<img src='../Img/Panic.png' style='vertical-align:sub;height:20px;' title='Panic'></span></td>"
                                                Else
                                                    SerResult = SerResult & "<td  class='TableData FB'>" & strProvisional & "<span  style='color: black;'>" & Val(RowFiltered(ctrcnt)("TSN_RESULT")) & "  " & IIf(IsDBNull(RowFiltered(ctrcnt)("tsc_resultsymbol")), "", RowFiltered(ctrcnt)("tsc_resultsymbol")) & "</span></td>"
                                                End If
                                            Else
                                                SerResult = SerResult & "<td  class='TableData FB'>" & strProvisional & "<span  style='color: black;'>" & Val(RowFiltered(ctrcnt)("TSN_RESULT")) & "  " & IIf(IsDBNull(RowFiltered(ctrcnt)("tsc_resultsymbol")), "", RowFiltered(ctrcnt)("tsc_resultsymbol")) & "</span></td>"
                                            End If
                                        ElseIf RowFiltered(ctrcnt)("TSN_FROM_NORM") <> 0 And RowFiltered(ctrcnt)("TSN_TO_NORM") <> 0 Then
                                            If RowFiltered(ctrcnt)("TSN_RESULT") < RowFiltered(ctrcnt)("TSN_FROM_NORM") Or RowFiltered(ctrcnt)("TSN_RESULT") > RowFiltered(ctrcnt)("TSN_TO_NORM") Then
                                                SerResult = SerResult & "<td  class='TableData FB'>" & strProvisional & "<span  style='color: orange;font-weight:bold;font-size:14px;'>" & Val(RowFiltered(ctrcnt)("TSN_RESULT")) & "  " & IIf(IsDBNull(RowFiltered(ctrcnt)("tsc_resultsymbol")), "", RowFiltered(ctrcnt)("tsc_resultsymbol")) & "<img src='../Img/pending.png' style='vertical-align:sub;height:20px;' title='Abnormal'></span></td>"
                                            Else
                                                SerResult = SerResult & "<td  class='TableData FB'>" & strProvisional & "<span  style='color: black;'>" & Val(RowFiltered(ctrcnt)("TSN_RESULT")) & "  " & IIf(IsDBNull(RowFiltered(ctrcnt)("tsc_resultsymbol")), "", RowFiltered(ctrcnt)("tsc_resultsymbol")) & "</span></td>"
                                            End If
                                        Else
                                            ' When a normal bound is 0, there are no usable
                                            ' bounds, so the value is written in black without any
                                            ' flag.
                                            SerResult = SerResult & "<td  class='TableData FB'>" & strProvisional & "<span  style='color: black;'>" & Val(RowFiltered(ctrcnt)("TSN_RESULT")) & "  " & IIf(IsDBNull(RowFiltered(ctrcnt)("tsc_resultsymbol")), "", RowFiltered(ctrcnt)("tsc_resultsymbol")) & "</span></td>"
                                        End If
                                    Else
                                        ' When there is neither a text nor a numeric result, an
                                        ' empty bold cell keeps the columns aligned.
                                        SerResult = SerResult & "<td  class='TableData FB'></td>"
                                    End If
                                End If
                                If RowFiltered(ctrcnt)("PDC_REPTYPE") = "I" Then
                                    ' GetNormalValue returns entries for the whole sample; the
                                    ' Select below keeps only those that match this row's BMC_CNT
                                    ' and TSC_PDCODESUB.
                                    DtAnti = oLabResultBLL.GetNormalValue(RowFiltered(ctrcnt)("BMC_SLNO"), "")
                                    SerResult = SerResult & "<td class='TableData'>"
                                    Dim drAnti As DataRow()
                                    ' BMC_CNT goes into the filter unquoted, as a number, while
                                    ' TSC_PDCODESUB is wrapped in single quotes and compared as
                                    ' text.
                                    drAnti = DtAnti.Select("BMC_CNT=" & RowFiltered(ctrcnt)("BMC_CNT").ToString & " and TSC_PDCODESUB='" & RowFiltered(ctrcnt)("TSC_PDCODESUB").ToString & "'", "", DataViewRowState.CurrentRows)
                                    For i = 0 To drAnti.Length - 1
                                        If drAnti(i)("PDC_REPTYPE").ToString = "I" Then
                                            If Trim(drAnti(i)("IMM_NORMVAL_DESC").ToString) <> "" Then
                                                ' A line break comes before a description whenever
                                                ' lngCnt has already passed 1, meaning at least one
                                                ' qualifying entry was counted earlier in the
                                                ' report.
                                                If lngCnt >= 2 Then
                                                    SerResult = SerResult & " <br/> "
                                                End If
                                                SerResult = SerResult & IIf(IsDBNull(drAnti(i)("IMM_NORMVAL_DESC")), "", drAnti(i)("IMM_NORMVAL_DESC") & " ")
                                            End If
                                            If Trim(drAnti(i)("NrcVal").ToString) <> "" Then
                                                SerResult = SerResult & IIf(IsDBNull(drAnti(i)("NrcVal")), "", "(" & drAnti(i)("NrcVal") & ") ")
                                            End If
                                            ' Range rules: both bounds above 0 give "from - to"
                                            ' (10 and 20 give "10 - 20"); only from above 0 prints
                                            ' from alone; only to above 0 prints to alone;
                                            ' anything else writes no range.
                                            If drAnti(i)("IMM_NORMVAL_from") > 0 And drAnti(i)("IMM_NORMVAL_to") > 0 Then
                                                SerResult = SerResult & drAnti(i)("IMM_NORMVAL_from")
                                                SerResult = SerResult & " - "
                                                SerResult = SerResult & drAnti(i)("IMM_NORMVAL_to")
                                            ElseIf drAnti(i)("IMM_NORMVAL_from") > 0 And drAnti(i)("IMM_NORMVAL_to") = 0 Then
                                                SerResult = SerResult & drAnti(i)("IMM_NORMVAL_from")
                                            ElseIf drAnti(i)("IMM_NORMVAL_from") = 0 And drAnti(i)("IMM_NORMVAL_to") > 0 Then
                                                SerResult = SerResult & drAnti(i)("IMM_NORMVAL_to")
                                            End If
                                            ' lngCnt rises once for each qualifying entry, whether
                                            ' or not that entry had a description.
                                            lngCnt += 1
                                        End If
                                    Next
                                    SerResult = SerResult & "</td>"
                                ElseIf Not IsDBNull(RowFiltered(ctrcnt)("TSC_RESULT")) And Not RowFiltered(ctrcnt)("TSC_RESULT").ToString.Trim = "" Then
                                    SerResult = SerResult & "<td class='TableData'>" & IIf(IsDBNull(RowFiltered(ctrcnt)("TSC_NORMAL")), "", RowFiltered(ctrcnt)("TSC_NORMAL")) & "</td>"
                                Else
                                    If Not IsDBNull(RowFiltered(ctrcnt)("TSN_RESULT")) And Not RowFiltered(ctrcnt)("TSN_RESULT").ToString.Trim = "" Then
                                        ' Both bounds must be numeric for a numeric range to be
                                        ' shown; otherwise the cell is left empty.
                                        If IsNumeric(RowFiltered(ctrcnt)("TSN_FROM_NORM")) And IsNumeric(RowFiltered(ctrcnt)("TSN_TO_NORM")) Then
                                            ' With a non-negative upper bound, the cell reads
                                            ' from-to, and a lower bound of 0 prints as "0". The
                                            ' "###0.##" pattern keeps at most two decimals, so 3.5
                                            ' and 5.1 give "3.5-5.1", and 4.567 would show as
                                            ' 4.57.
                                            If RowFiltered(ctrcnt)("TSN_TO_NORM") >= 0 Then
                                                If RowFiltered(ctrcnt)("TSN_FROM_NORM") = 0 Then
                                                    SerResult = SerResult & "<td class='TableData'>" & "0"
                                                Else
                                                    SerResult = SerResult & "<td class='TableData'>" & Format(RowFiltered(ctrcnt)("TSN_FROM_NORM"), "###0.##")
                                                End If
                                                SerResult = SerResult & "-" & Format(RowFiltered(ctrcnt)("TSN_TO_NORM"), "###0.##") & "</td>"
                                            Else
                                                ' A negative upper bound is shown on its own,
                                                ' without a lower bound.
                                                SerResult = SerResult & "<td class='TableData'>" & Format(RowFiltered(ctrcnt)("TSN_TO_NORM"), "###0.##") & "</td>"
                                            End If
                                        Else
                                            SerResult = SerResult & "<td class='TableData'></td>"
                                        End If
                                    Else
                                        SerResult = SerResult & "<td class='TableData'></td>"
                                    End If
                                End If
                                ' Units and remarks are written as stored; the remarks cell allows
                                ' its text to wrap.
                                SerResult = SerResult & "<td class='TableData'>" & RowFiltered(ctrcnt)("TSC_UNITS") & "      </td>"
                                SerResult = SerResult & "<td class='TableData' style='white-space:normal;'>" & RowFiltered(ctrcnt)("TESTREMARKS") & "</td>"
                                SerResult = SerResult & "</tr>"
                                ' rowcount counts only rows written in this branch, so the other
                                ' report types never change it.
                                rowcount = rowcount + 1
                            ' Histopathology types H, J and K. The NIXString(rowcount) output
                            ' comes first, then one block for each row returned by
                            ' GetHistopathology.
                            Case "H", "J", "K"
                                SerResult = SerResult & NIXString(rowcount)
                                ' strHisto still holds the previous block's markup until it is
                                ' cleared here.
                                strHisto.Clear()
                                HPDATA = oLabResultBLL.GetHistopathology(RowFiltered(ctrcnt)("BMC_SLNO"), "")
                                For i = 0 To HPDATA.Rows.Count - 1
                                    ' Categorize receives this row's PG_CODE and the previous
                                    ' row's (TestGroup is updated only after the Select ends),
                                    ' plus the group description, BMD_DATE and print name. Its
                                    ' result heads each block.
                                    strHisto.Append(Categorize(ProcedureCode, TestGroup, RowFiltered(ctrcnt)("PGC_DESC"), RowFiltered(ctrcnt)("BMD_DATE"), RowFiltered(ctrcnt)("PDC_PRINT")))
                                    strHisto.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                    ' The specimen number and the received and reported dates are
                                    ' written as stored, in a one-row table above the text
                                    ' sections.
                                    strHisto.Append("<tr><td class='TableData'>Specimen#:" & HPDATA.Rows(i)("HPC_SPECIMEN") & "</td>")
                                    strHisto.Append("<td class='TableData'>Received Date:" & HPDATA.Rows(i)("HPD_RECVD") & "</td>")
                                    strHisto.Append("<td class='TableData'>Reported Date:" & HPDATA.Rows(i)("HPD_REPORTON") & "</td></tr></tbody></table>")
                                    strHisto.Append("<div class='ReportHeader'>Type of Specimen:</div><br />")
                                    ' Each free-text field is written inside an article element
                                    ' under its own heading, exactly as stored.
                                    strHisto.Append("<div><article>" & HPDATA.Rows(i)("HPC_SITETAKEN") & "</article><div>")
                                    strHisto.Append("<div class='ReportHeader'>Clinical Details:</div><br />")
                                    strHisto.Append("<div ><article>" & HPDATA.Rows(i)("HPC_CLINICAL") & "</article><div>")
                                    strHisto.Append("<div class='ReportHeader'>Provisional Clinical Diagnosis:</div><br />")
                                    strHisto.Append("<div><article>" & HPDATA.Rows(i)("HPC_DIAGNOSIS") & "</article><div>")
                                    strHisto.Append("<div class='ReportHeader'>Gross Description:</div><br />")
                                    strHisto.Append("<div><article>" & HPDATA.Rows(i)("HPC_MACROSCOPIC") & "</article></div>")
                                    strHisto.Append("<div class='ReportHeader'>Microscopic Description:</div><br />")
                                    strHisto.Append("<div ><article>" & HPDATA.Rows(i)("HPC_MICROSCOPIC") & "</article><div>")
                                    strHisto.Append("<div class='ReportHeader'>Diagnosis:</div><br />")
                                    strHisto.Append("<div><article>" & HPDATA.Rows(i)("HPC_DIAGNOSIS") & "</article><div>")
                                    strHisto.Append("<div class='ReportHeader'>Comment:</div><br />")
                                    strHisto.Append("<div ><article>" & HPDATA.Rows(i)("HDC_COMMENT") & "</article><div>")
                                Next
                                ' When GetHistopathology returns no rows, strHisto is empty and
                                ' only the NIXString output is added for this row.
                                SerResult = SerResult & strHisto.ToString()
                            ' Microbiology types M and C. Unlike P and L, this call passes
                            ' BMC_CNT, so the data is for this count of the sample.
                            Case "M", "C"
                                SerResult = SerResult & NIXString(rowcount)
                                dtMicro = oLabResultBLL.GetMicrobiology(RowFiltered(ctrcnt)("BMC_SLNO"), RowFiltered(ctrcnt)("BMC_CNT").ToString)
                                strHisto.Clear()
                                ' Row 0 carries the shared fields (investigation, specimen, smear
                                ' and organisms); every row, row 0 included, supplies one
                                ' antibiotic line further down. With no rows, only the NIXString
                                ' output is written.
                                If dtMicro.Rows.Count > 0 Then
                                    strHisto.Append(Categorize(ProcedureCode, TestGroup, RowFiltered(ctrcnt)("PGC_DESC"), RowFiltered(ctrcnt)("BMD_DATE"), RowFiltered(ctrcnt)("PDC_PRINT")))
                                    strHisto.Append("<div class='ReportHeader'>Investigation:</div>" & dtMicro.Rows(0)("MIC_DESC") & "<br />")
                                    strHisto.Append("<div class='ReportHeader'>Specimen:</div>" & dtMicro.Rows(0)("SMC_DESC") & "<br />")
                                    ' The Smear/Deposit line appears only when MRC_SMEAR is not
                                    ' null.
                                    If Not IsDBNull(dtMicro.Rows(0)("MRC_SMEAR")) Then
                                        strHisto.Append("<div class='ReportHeader'>Smear/Deposit:</div>" & dtMicro.Rows(0)("MRC_SMEAR") & "<br />")
                                    End If
                                    strHisto.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                    strHisto.Append("<tr><td class='TableHead'>Organism Isolated: </td>")
                                    strHisto.Append("<td class='TableHead'>Growth/colony/ml:</td><tr/>")
                                    ' An organism line is written when either its organism or its
                                    ' growth value is present, giving up to four numbered lines.
                                    If Not IsDBNull(dtMicro.Rows(0)("ORC_DESC1")) Or Not IsDBNull(dtMicro.Rows(0)("GRC_DESC1")) Then
                                        strHisto.Append("<tr><td class='TableData'>1." & dtMicro.Rows(0)("ORC_DESC1") & " </td><td class='TableData'>1." & dtMicro.Rows(0)("GRC_DESC1") & "</td><tr/>")
                                    End If
                                    If Not IsDBNull(dtMicro.Rows(0)("ORC_DESC2")) Or Not IsDBNull(dtMicro.Rows(0)("GRC_DESC2")) Then
                                        strHisto.Append("<tr><td class='TableData'>2." & dtMicro.Rows(0)("ORC_DESC2") & " </td><td class='TableData'>2." & dtMicro.Rows(0)("GRC_DESC2") & "</td><tr/>")
                                    End If
                                    If Not IsDBNull(dtMicro.Rows(0)("ORC_DESC3")) Or Not IsDBNull(dtMicro.Rows(0)("GRC_DESC3")) Then
                                        strHisto.Append("<tr><td class='TableData'>3." & dtMicro.Rows(0)("ORC_DESC3") & " </td><td class='TableData'>3." & dtMicro.Rows(0)("GRC_DESC3") & "</td><tr/>")
                                    End If
                                    If Not IsDBNull(dtMicro.Rows(0)("ORC_DESC4")) Or Not IsDBNull(dtMicro.Rows(0)("GRC_DESC4")) Then
                                        strHisto.Append("<tr><td class='TableData'>4." & dtMicro.Rows(0)("ORC_DESC4") & " </td><td class='TableData'>4." & dtMicro.Rows(0)("GRC_DESC4") & "</td><tr/>")
                                    End If
                                    strHisto.Append("</tbody></table>")
                                    strHisto.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>ANTIBIOTIC SENSITIVITY</b></h4>")
                                    strHisto.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                    strHisto.Append("<tr><td class='TableHead' width='40%'>Antibiotics </td><td class='TableHead' colspan='4' width='40%' align='center'>Sensitivity</td><td class='TableHead' width='20%'>Min. Zone</td></tr>")
                                End If
                                ' One sensitivity row per returned row, with four sensitivity
                                ' columns and ANC_MINIMUM as the minimum zone.
                                For i = 0 To dtMicro.Rows.Count - 1
                                    strHisto.Append("<tr><td class='TableData'>" & dtMicro.Rows(i)("ANC_DESC") & " </td><td class='TableData'>" & dtMicro.Rows(i)("MRC_SEN1") & "</td>")
                                    strHisto.Append("<td class='TableData'>" & dtMicro.Rows(i)("MRC_SEN2") & "</td><td class='TableData'>" & dtMicro.Rows(i)("MRC_SEN3") & "</td>")
                                    strHisto.Append("<td class='TableData'>" & dtMicro.Rows(i)("MRC_SEN4") & "</td><td class='TableData'>" & dtMicro.Rows(i)("ANC_MINIMUM") & "</td></tr>")
                                Next

                                ' The table is closed and the legend added only when the header
                                ' was opened above.
                                If dtMicro.Rows.Count > 0 Then
                                    strHisto.Append("</tbody></table>")
                                    strHisto.Append("<span style='color:red'>*</span><span> S - Sensitive R - Resistant I - Intermediate MS - Moderately sensitive<span><br />")
                                End If
                                SerResult = SerResult & strHisto.ToString()

                            ' Glucose tolerance test: the heading, sample date and time come from
                            ' row 0, followed by one table row per returned record.
                            Case "G"
                                SerResult = SerResult & NIXString(rowcount)
                                ' GetGlucoseToleranceTest is read by sample number only; the count
                                ' is not passed.
                                dtglucose = oLabResultBLL.GetGlucoseToleranceTest(RowFiltered(ctrcnt)("BMC_SLNO"), "")
                                strHisto.Clear()
                                If dtglucose.Rows.Count > 0 Then
                                    strHisto.Append(Categorize(ProcedureCode, TestGroup, RowFiltered(ctrcnt)("PGC_DESC"), RowFiltered(ctrcnt)("BMD_DATE"), RowFiltered(ctrcnt)("PDC_PRINT")))
                                    ' BMD_COLL of row 0 supplies both lines: GetDateString gives
                                    ' the date, and strCollDate the 12-hour time with an invariant
                                    ' AM/PM.
                                    dtResult = CDate(dtglucose.Rows(0)("BMD_COLL"))
                                    strCollDate = dtResult.ToString("hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)
                                    strHisto.Append("<div class='ReportHeader'>Sample Date:</div>" & db.GetDateString(CDate(dtglucose.Rows(0)("BMD_COLL")), "dd/MM/yyyy") & "<br />")
                                    strHisto.Append("<div class='ReportHeader'>Time:</div>" & strCollDate & "<br />")
                                    strHisto.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>GTT Report</b></h4>")
                                    strHisto.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                    strHisto.Append("<tr><td class='' width='30%'> </td>")
                                    strHisto.Append("<td class='' colspan='2' width='10%' align='center'>Blood Glouse</td>")
                                    strHisto.Append("<td class=''  width='10%' align='center'></td>")
                                    strHisto.Append("<td class='' colspan='2' width='10%' align='center'>Urine Glouse</td></tr>")
                                    strHisto.Append("<tr><td class='TableHead' > Test</td>")
                                    strHisto.Append("<td class='TableHead'  align='right'>Result</td>")
                                    strHisto.Append("<td class='TableHead'  align='left'>Unit</td>")
                                    strHisto.Append("<td class='TableHead'  align='center'>Normal</td>")
                                    strHisto.Append("<td class='TableHead' align='right'>Result</td></td>")
                                    strHisto.Append("<td class='TableHead' align='left'>Unit</td></tr>")
                                End If
                                ' Each record gives a stage description, the blood glucose result
                                ' and unit, the normal value, and the urine glucose result and
                                ' unit.
                                For i = 0 To dtglucose.Rows.Count - 1
                                    strHisto.Append("<tr><td class='TableData'>" & dtglucose.Rows(i)("gtc_desc") & " </td>")
                                    strHisto.Append("<td class='TableData' align='right'>" & dtglucose.Rows(i)("GTC_FAST") & "</td><td class='TableData' align='left'>" & dtglucose.Rows(i)("GTC_UNIT") & "</td>")
                                    strHisto.Append("<td class='TableData' align='center'>" & dtglucose.Rows(i)("GTC_NORMAL") & "</td><td class='TableData' align='right'>" & dtglucose.Rows(i)("GTC_URINE") & "</td>")
                                    strHisto.Append("<td class='TableData' align='left'>" & dtglucose.Rows(i)("gtc_urunit") & "</td></tr>")
                                Next
                                strHisto.Append("</tbody></table>")
                                SerResult = SerResult & strHisto.ToString()
                            ' Differential count: ten fixed columns, with one row for each
                            ' returned record and values written as stored.
                            Case "D"
                                SerResult = SerResult & NIXString(rowcount)
                                dtDeferent = oLabResultBLL.GetDifferentialCountResult(RowFiltered(ctrcnt)("BMC_SLNO"), "")
                                strHisto.Clear()
                                If dtDeferent.Rows.Count > 0 Then
                                    strHisto.Append(Categorize(ProcedureCode, TestGroup, RowFiltered(ctrcnt)("PGC_DESC"), RowFiltered(ctrcnt)("BMD_DATE"), RowFiltered(ctrcnt)("PDC_PRINT")))
                                    strHisto.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                    strHisto.Append("<tr><td class='TableHead' width='10%'  align='right'>Neutro</td>")
                                    strHisto.Append("<td class='TableHead'  width='10%' align='right'>Lymph</td>")
                                    strHisto.Append("<td class='TableHead'  width='10%' align='right'>Eosin</td>")
                                    strHisto.Append("<td class='TableHead'  width='10%' align='right'>Mono</td>")
                                    strHisto.Append("<td class='TableHead'  width='10%' align='right'>Baso</td>")
                                    strHisto.Append("<td class='TableHead'  width='10%' align='right'>Blast</td>")
                                    strHisto.Append("<td class='TableHead'  width='10%' align='right'>P.Myelo</td>")
                                    strHisto.Append("<td class='TableHead'  width='10%' align='right'>Myelo</td>")
                                    strHisto.Append("<td class='TableHead'  width='10%' align='right'>Mmyelo</td>")
                                    strHisto.Append("<td class='TableHead'  width='10%' align='right'>Others</td></tr>")
                                End If
                                For i = 0 To dtDeferent.Rows.Count - 1
                                    strHisto.Append("<tr><td class='TableData' align='right'>" & dtDeferent.Rows(i)("dcc_neutro") & " </td>")
                                    strHisto.Append("<td class='TableData' align='right'>" & dtDeferent.Rows(i)("dcc_lymph") & "</td>")
                                    strHisto.Append("<td class='TableData' align='right'>" & dtDeferent.Rows(i)("dcc_eosin") & "</td>")
                                    strHisto.Append("<td class='TableData' align='right'>" & dtDeferent.Rows(i)("dcc_mono") & "</td>")
                                    strHisto.Append("<td class='TableData' align='right'>" & dtDeferent.Rows(i)("dcc_baso") & "</td>")
                                    strHisto.Append("<td class='TableData' align='right'>" & dtDeferent.Rows(i)("dcc_blast") & "</td>")
                                    strHisto.Append("<td class='TableData' align='right'>" & dtDeferent.Rows(i)("dcc_pmyelo") & "</td>")
                                    strHisto.Append("<td class='TableData' align='right'>" & dtDeferent.Rows(i)("dcc_myelo") & "</td>")
                                    strHisto.Append("<td class='TableData' align='right'>" & dtDeferent.Rows(i)("dcc_mmyelo") & "</td>")
                                    strHisto.Append("<td class='TableData' align='right'>" & dtDeferent.Rows(i)("dcc_others") & "</td></tr>")
                                Next
                                strHisto.Append("</tbody></table>")
                                SerResult = SerResult & strHisto.ToString()
                            ' Type P reads the microbiology data without a count and lists the
                            ' antibiotics taken, dose and duration instead of sensitivities.
                            Case "P"
                                SerResult = SerResult & NIXString(rowcount)
                                dtMicro = oLabResultBLL.GetMicrobiology(RowFiltered(ctrcnt)("BMC_SLNO"), "")
                                strHisto.Clear()
                                If dtMicro.Rows.Count > 0 Then
                                    strHisto.Append(Categorize(ProcedureCode, TestGroup, RowFiltered(ctrcnt)("PGC_DESC"), RowFiltered(ctrcnt)("BMD_DATE"), RowFiltered(ctrcnt)("PDC_PRINT")))
                                    strHisto.Append("<div class='ReportHeader'>Investigation:</div>" & dtMicro.Rows(0)("MIC_DESC") & "<br />")
                                    strHisto.Append("<div class='ReportHeader'>Specimen:</div>" & dtMicro.Rows(0)("SMC_DESC") & "<br />")
                                    strHisto.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>ANTIBIOTIC SENSITIVITY</b></h4>")
                                    strHisto.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                    strHisto.Append("<tr><td class='TableHead' width='10%'>Antibiotics Taken </td><td class='TableHead' width='40%'>Antibiotics </td><td class='TableHead'  width='20%' align='right'>Doze</td><td class='TableHead' align='right' width='20%'>Duration</td></tr>")
                                End If
                                For i = 0 To dtMicro.Rows.Count - 1
                                    ' MRC_ANTITAKEN, ANC_DESC, DOZE and DURATION come from each
                                    ' returned row, so a sample with three rows gives three
                                    ' antibiotic lines.
                                    strHisto.Append("<tr><td class='TableData'>" & dtMicro.Rows(i)("MRC_ANTITAKEN") & " </td><td class='TableData'>" & dtMicro.Rows(i)("ANC_DESC") & "</td>")
                                    strHisto.Append("<td class='TableData' align='right'>" & dtMicro.Rows(i)("DOZE") & "</td><td class='TableData'align='right' >" & dtMicro.Rows(i)("DURATION") & "</td></tr>")
                                Next
                                If dtMicro.Rows.Count > 0 Then
                                    strHisto.Append("</tbody></table>")
                                    strHisto.Append("<span style='color:red'>*</span><span> S - Sensitive R - Resistant I - Intermediate MS - Moderately sensitive<span><br />")
                                    ' The opinion is taken from row 0 only and is written after
                                    ' the legend.
                                    strHisto.Append("<div class='ReportHeader'>Opinion:</div>" & dtMicro.Rows(0)("MRC_OPINION") & "<br>")
                                End If
                                SerResult = SerResult & strHisto.ToString()
                            ' Type L follows the M/C layout, but it always writes all four
                            ' organism lines, even empty ones, and puts MRC_OPINION in the last
                            ' sensitivity column instead of the minimum zone.
                            Case "L"
                                SerResult = SerResult & NIXString(rowcount)
                                dtMicro = oLabResultBLL.GetMicrobiology(RowFiltered(ctrcnt)("BMC_SLNO"), "")
                                strHisto.Clear()
                                If dtMicro.Rows.Count > 0 Then
                                    strHisto.Append(Categorize(ProcedureCode, TestGroup, RowFiltered(ctrcnt)("PGC_DESC"), RowFiltered(ctrcnt)("BMD_DATE"), RowFiltered(ctrcnt)("PDC_PRINT")))
                                    strHisto.Append("<div class='ReportHeader'>Investigation:</div>" & dtMicro.Rows(0)("MIC_DESC") & "<br />")
                                    strHisto.Append("<div class='ReportHeader'>Specimen:</div>" & dtMicro.Rows(0)("SMC_DESC") & "<br />")
                                    strHisto.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                    strHisto.Append("<tr><td class='TableHead'>Organism Isolated: </td>")
                                    strHisto.Append("<td class='TableHead'>Growth/colony/ml:</td><tr/>")
                                    strHisto.Append("<tr><td class='TableData'>1." & dtMicro.Rows(0)("ORC_DESC1") & " </td><td class='TableData'>1." & dtMicro.Rows(0)("GRC_DESC1") & "</td><tr/>")
                                    strHisto.Append("<tr><td class='TableData'>2." & dtMicro.Rows(0)("ORC_DESC2") & " </td><td class='TableData'>2." & dtMicro.Rows(0)("GRC_DESC2") & "</td><tr/>")
                                    strHisto.Append("<tr><td class='TableData'>3." & dtMicro.Rows(0)("ORC_DESC3") & " </td><td class='TableData'>3." & dtMicro.Rows(0)("GRC_DESC3") & "</td><tr/>")
                                    strHisto.Append("<tr><td class='TableData'>4." & dtMicro.Rows(0)("ORC_DESC4") & " </td><td class='TableData'>4." & dtMicro.Rows(0)("GRC_DESC4") & "</td><tr/>")
                                    strHisto.Append("</tbody></table>")
                                    strHisto.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>ANTIBIOTIC SENSITIVITY</b></h4>")
                                    strHisto.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                    strHisto.Append("<tr><td class='TableHead' width='40%'>Antibiotics </td><td class='TableHead' colspan='4' width='40%' align='center'>Sensitivity</td><td class='TableHead' width='20%'>Comments</td></tr>")
                                End If
                                For i = 0 To dtMicro.Rows.Count - 1
                                    strHisto.Append("<tr><td class='TableData'>" & dtMicro.Rows(i)("ANC_DESC") & " </td><td class='TableData'>" & dtMicro.Rows(i)("MRC_SEN1") & "</td>")
                                    strHisto.Append("<td class='TableData'>" & dtMicro.Rows(i)("MRC_SEN2") & "</td><td class='TableData'>" & dtMicro.Rows(i)("MRC_SEN3") & "</td>")
                                    strHisto.Append("<td class='TableData'>" & dtMicro.Rows(i)("MRC_SEN4") & "</td><td class='TableData'>" & dtMicro.Rows(i)("MRC_OPINION") & "</td></tr>")
                                Next
                                If dtMicro.Rows.Count > 0 Then
                                    strHisto.Append("</tbody></table>")
                                    strHisto.Append("<span style='color:red'>*</span><span> S - Sensitive R - Resistant I - Intermediate MS - Moderately sensitive<span><br />")
                                End If
                                SerResult = SerResult & strHisto.ToString()
                            ' Free-form result: FREEFORMRESULT from row 0 is passed through
                            ' ConvertRtfToText and then NL2BR, but only when it is not blank.
                            Case "F"
                                SerResult = SerResult & NIXString(rowcount)
                                FreeFormResult = String.Empty
                                dtFreeForm = oLabResultBLL.GetFreeFormResult(RowFiltered(ctrcnt)("BMC_SLNO"))
                                strHisto.Clear()
                                If dtFreeForm.Rows.Count > 0 Then
                                    strHisto.Append(Categorize(ProcedureCode, TestGroup, RowFiltered(ctrcnt)("PGC_DESC"), RowFiltered(ctrcnt)("BMD_DATE"), RowFiltered(ctrcnt)("PDC_PRINT")))
                                    ' A null value becomes an empty string, so the block then
                                    ' holds only the Categorize heading.
                                    FreeFormResult = IIf(IsDBNull(dtFreeForm.Rows(0)("FREEFORMRESULT")), "", dtFreeForm.Rows(0)("FREEFORMRESULT"))

                                    If FreeFormResult.Trim() <> "" Then
                                        FreeFormResult = ConvertRtfToText(FreeFormResult, True, True)
                                        FreeFormResult = NL2BR(FreeFormResult)
                                        strHisto.Append(FreeFormResult)
                                    End If

                                End If
                                SerResult = SerResult & strHisto.ToString()
                            ' Formatted result, looked up by sample, count, procedure code and
                            ' sub-code.
                            Case "R"
                                SerResult = SerResult & NIXString(rowcount)
                                FmFormated = String.Empty
                                dtformatedResult = oLabResultBLL.GetFormatedFormResult(RowFiltered(ctrcnt)("BMC_SLNO"), RowFiltered(ctrcnt)("BMC_CNT").ToString, RowFiltered(ctrcnt)("pd_code").ToString, RowFiltered(ctrcnt)("tsc_pdcodesub").ToString)
                                strHisto.Clear()

                                If dtformatedResult.Rows.Count > 0 Then
                                    strHisto.Append(Categorize(ProcedureCode, TestGroup, RowFiltered(ctrcnt)("PGC_DESC"), RowFiltered(ctrcnt)("BMD_DATE"), RowFiltered(ctrcnt)("PDC_PRINT")))
                                    ' Each pass sets FmFormated, either from a file on disk when
                                    ' tsc_resultinfile is "Y" or from the Scandata column
                                    ' otherwise. The value is replaced on every pass and appended
                                    ' once after the loop, so the block shows the content produced
                                    ' for the last row.
                                    For i = 0 To dtformatedResult.Rows.Count - 1
                                        If dtformatedResult.Rows(i)("tsc_resultinfile") = "Y" Then
                                            ' When the flag is set but there is no file name,
                                            ' FmFormated keeps the value from the previous pass,
                                            ' which is empty on the first pass.
                                            If Not IsDBNull(dtformatedResult.Rows(i)("tsc_resultfilename")) Then
                                                ' The folder and file name are joined with a
                                                ' backslash. If the file does not exist, the content
                                                ' becomes empty instead of the read being attempted.
                                                strResultFile = dtformatedResult.Rows(i)("tsc_resultfilePATH") & "\" & dtformatedResult.Rows(i)("tsc_resultfilename")
                                                If File.Exists(strResultFile) Then
                                                    FmFormated = System.IO.File.ReadAllText(strResultFile)
                                                Else
                                                    FmFormated = ""
                                                End If
                                                ' An InHtmlData value of "Y" sends the content
                                                ' through GetLabResultHtml; any other value sends it
                                                ' through ConvertRtfToText. Blank content is left
                                                ' untouched in both cases.
                                                If dtformatedResult.Rows(i)("InHtmlData") = "Y" Then
                                                    If Not FmFormated.Trim() = "" Then
                                                        FmFormated = GetLabResultHtml(FmFormated, True)
                                                    End If
                                                Else
                                                    If Not FmFormated.Trim() = "" Then
                                                        FmFormated = ConvertRtfToText(FmFormated, True, True)
                                                    End If
                                                End If
                                            End If
                                        Else
                                            ' A null Scandata becomes an empty string before it is
                                            ' converted.
                                            FmFormated = IIf(IsDBNull(dtformatedResult.Rows(i)("Scandata")), "", (dtformatedResult.Rows(i)("Scandata")))
                                            If dtformatedResult.Rows(i)("InHtmlData") = "Y" Then
                                                If Not FmFormated.Trim() = "" Then
                                                    FmFormated = GetLabResultHtml(FmFormated, True)
                                                End If
                                            Else
                                                If Not FmFormated.Trim() = "" Then
                                                    FmFormated = ConvertRtfToText(FmFormated, True, True)
                                                End If
                                            End If
                                        End If
                                    Next
                                    strHisto.Append(FmFormated)
                                End If
                                SerResult = SerResult & strHisto.ToString()

                            ' Stool test: a single seven-column table filled from row 0.
                            Case "S"
                                SerResult = SerResult & NIXString(rowcount)
                                ' strStool is declared inside the case, so it starts empty every
                                ' time this case runs.
                                Dim strStool As String = String.Empty
                                dtformatedResult = oLabResultBLL.GetStoolTestResult(RowFiltered(ctrcnt)("BMC_SLNO"), "")
                                strHisto.Clear()
                                If dtformatedResult.Rows.Count > 0 Then
                                    strHisto.Append(Categorize(ProcedureCode, TestGroup, RowFiltered(ctrcnt)("PGC_DESC"), RowFiltered(ctrcnt)("BMD_DATE"), RowFiltered(ctrcnt)("PDC_PRINT")))
                                    strStool = strStool & " <table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>"
                                    strStool = strStool & "   <tr>"
                                    strStool = strStool & "   <td width='14%' class='TableHead'>PusCells</td>"
                                    strStool = strStool & "   <td width='14%' class='TableHead'>RBC</td>"
                                    strStool = strStool & "   <td width='14%' class='TableHead'>OVA</td>"
                                    strStool = strStool & "   <td width='14%' class='TableHead'>Cyst</td>"
                                    strStool = strStool & "   <td width='14%' class='TableHead'>Truphozoite</td>"
                                    strStool = strStool & "   <td width='14%' class='TableHead'>Others</td>"
                                    strStool = strStool & "   <td class='TableHead'>OccultBlood</td>"
                                    strStool = strStool & "   </tr>"
                                    strStool = strStool & "   <tr>"
                                    strStool = strStool & "   <td width='14%' class='TableData'>" & dtformatedResult.Rows(0)("SRC_PUS") & "</td>"
                                    strStool = strStool & "   <td width='14%' class='TableData'>" & dtformatedResult.Rows(0)("SRC_RBC") & "</td>"
                                    strStool = strStool & "   <td width='14%' class='TableData'>" & dtformatedResult.Rows(0)("SRC_OVA") & "</td>"
                                    strStool = strStool & "   <td width='14%' class='TableData'>" & dtformatedResult.Rows(0)("SRC_CYST") & "</td>"
                                    strStool = strStool & "   <td width='14%' class='TableData'>" & dtformatedResult.Rows(0)("SRC_TRUPO") & "</td>"
                                    strStool = strStool & "   <td width='14%' class='TableData'>" & dtformatedResult.Rows(0)("SRC_OTHERS") & "</td>"
                                    strStool = strStool & "   <td class='TableData'>" & dtformatedResult.Rows(0)("SRC_OCCULT") & "</td>"
                                    strStool = strStool & "   </tr></tbody>"
                                    strStool = strStool & "</Table>"
                                    strHisto.Append(strStool)
                                End If
                                SerResult = SerResult & strHisto.ToString()
                            ' Type Y writes only the NIXString output; TestGroup is still updated
                            ' after the Select.
                            Case "Y"
                                SerResult = SerResult & NIXString(rowcount)

                            ' Semen analysis from row 0: the physical fields first, then the
                            ' motility, morphology and general microscopic tables.
                            Case "E"
                                SerResult = SerResult & NIXString(rowcount)
                                Dim strSemen As String = String.Empty
                                dtformatedResult = oLabResultBLL.GetSemenAnalysis(RowFiltered(ctrcnt)("BMC_SLNO"), "")
                                strHisto.Clear()

                                If dtformatedResult.Rows.Count > 0 Then
                                    strHisto.Append(Categorize(ProcedureCode, TestGroup, RowFiltered(ctrcnt)("PGC_DESC"), RowFiltered(ctrcnt)("BMD_DATE"), RowFiltered(ctrcnt)("PDC_PRINT")))
                                    strHisto.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>Physical Examination</b></h4>")
                                    strHisto.Append("<div class='ReportHeader'>Color:</div>" & dtformatedResult.Rows(0)("COLOUR") & "<br />")
                                    strHisto.Append("<div class='ReportHeader'>Volume:</div>" & dtformatedResult.Rows(0)("VOLUME") & "<br />")
                                    strHisto.Append("<div class='ReportHeader'>Reaction:</div>" & dtformatedResult.Rows(0)("REACTION") & "<br />")
                                    strHisto.Append("<div class='ReportHeader'>Odour:</div>" & dtformatedResult.Rows(0)("ODOUR") & "<br />")
                                    strHisto.Append("<div class='ReportHeader'>LiquifAction:</div>" & dtformatedResult.Rows(0)("LIQUIFICATION") & "<br />")
                                    strHisto.Append("<div class='ReportHeader'>Viscosity:</div>" & dtformatedResult.Rows(0)("VISCOSITY") & "<br />")
                                    strHisto.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>Microscopic Examination</b></h4>")
                                    ' strSemen is built up one table at a time, appended to
                                    ' strHisto, and then reset to empty before the next table.
                                    strSemen += " <table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>"
                                    strSemen += "   <tr>"
                                    strSemen += "   <td width='20%' class='TableHead' ></td>"
                                    strSemen += "   <td width='25%' class='TableHead' align='right'>First Hr.</td>"
                                    strSemen += "   <td width='25%' class='TableHead'align='right'>Secon Hr.</td>"
                                    strSemen += "   </tr>"
                                    strSemen += "   <tr>"
                                    strSemen += "   <td width='20%' class='TableData'  >Actively Motile</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("ACT_MOTLE_FIRST") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("ACT_MOTLE_SECOND") & "</td>"
                                    strSemen += "   </tr><tr>"
                                    strSemen += "   <td width='20%' class='TableData'  >Sluggish Motile</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("SLUG_MOTLE_FIRST") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("SLUG_MOTLE_SECOND") & "</td>"
                                    strSemen += "   </tr><tr>"
                                    strSemen += "   <td width='20%' class='TableData'  >Non-Motile</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("NON_MOTLE_FIRST") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("NON_MOTLE_SECOND") & "</td>"
                                    strSemen += "   </tr></tbody>"
                                    strSemen += "</table>"
                                    strHisto.Append(strSemen)
                                    strSemen = ""
                                    strHisto.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>Sperm Morphology</b></h4>")
                                    strSemen += " <table class='TableData  TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>"
                                    strSemen += "   <tr>"
                                    strSemen += "   <td width='20%' class='TableHead' >Sperm Morphology</td>"
                                    strSemen += "   <td width='50%' class='TableHead' colspan='2' align='right'>Referencial Range</td>"
                                    strSemen += "   </tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData'  >Normal Forms</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' ></td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("NORMAL_FORMS") & "</td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData'  >Oval</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' ></td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("SAC_OVAL").ToString & "</td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData'  >Round</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' ></td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("SAC_ROUND").ToString & "</td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData'  >Abnormal Forms</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' ></td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("ABNORMAL_FORMS") & "</td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData'  >Double</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' ></td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("SAC_DOUBLE").ToString & "</td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData'  >Giant Head</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("GIANT_HEAD") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData'  >Tapering</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("SAC_TAPERING").ToString & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData'  >Micro Head</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("MICRO_HEAD") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData'  >Double Head</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("DOUBLE_HEAD") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData'  >Rudimentary</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("SAC_RUDIMENTARY").ToString & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData'  >Long Neck</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("LONG_NECK") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData'  >Long & Bifid Tail</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("LONG_BIFID_TAIL") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' ></td>"
                                    strSemen += "   </tr></tbody>"
                                    strSemen += "</table>"
                                    strHisto.Append(strSemen)
                                    strHisto.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>General Microscopic Examination</b></h4>")
                                    strSemen = ""
                                    strSemen += " <table class='TableData  TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>"
                                    strSemen += "   <tr>"
                                    strSemen += "   <td width='20%' class='TableData'  >Pus Cells</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("PUS_CELLS") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("PUC_CELLS_UNIT") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("PUC_CELLS_NORMAL") & "</td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData' >RBCs</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("RBCS") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("RBCS_UNIT") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("RBCS_NORMAL") & "</td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData'  >Parasites</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("PARASITES") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("PARASITES_UNIT") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("PARASITES_NORMAL") & "</td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData'  >Epithelial Cells</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("EPITH_CELLS") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("EPITH_CELLS_UNIT") & "</td>"
                                    ' Only < and > are escaped in these normal-range columns, so
                                    ' values written with comparison signs display as text instead
                                    ' of being read as tags. Every other field is inserted as
                                    ' stored.
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("EPITH_CELLS_NORMAL").ToString.Replace("<", "&lt;").Replace(">", "&gt;") & "</td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData'  >Immature Cells</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("IMMATURE_CELLS") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' ></td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData'  >Approx. Sperm Count</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("APPROX_SPERM") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("APRX_SPERM_UNIT") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("APRX_SPERM_NORMAL").ToString.Replace("<", "&lt;").Replace(">", "&gt;") & "</td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData'  >Absolute Sperm Count</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("ABS_SPERM_COUNT") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("ABS_SPERM_UNIT") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("ABS_SPERM_NORMAL").ToString.Replace("<", "&lt;").Replace(">", "&gt;") & "</td></tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData' >Fructose Estimation</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("FRUCT_ESTIMATION") & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' ></td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("FRUCT_ESTIMATION_NORMAL") & "</td>"
                                    strSemen += "   </tr>"
                                    strSemen += "   <tr><td width='20%' class='TableData' >Sperm Agglutination</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("SAC_SPERMAUG").ToString & "</td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' ></td>"
                                    strSemen += "   <td width='25%' class='TableData' align='right' >" & dtformatedResult.Rows(0)("SAC_SPERMAUGNORMAL").ToString & "</td>"
                                    strSemen += "   </tr></tbody>"
                                    strSemen += "</table>"
                                    strHisto.Append(strSemen)
                                End If
                                SerResult = SerResult & strHisto.ToString()
                        End Select
                        ' Records this row's PG_CODE for the next row's group comparison. It runs
                        ' for every accepted report type, including Y and U.
                        TestGroup = RowFiltered(ctrcnt)("PG_CODE")
                End Select
            Next
            ' NIXString(rowcount) is called once more after the last row, with the final count of
            ' I/N/X rows.
            SerResult = SerResult & NIXString(rowcount)
        End If
        ' Assigning to the function name sets the return value. A GoTo to the label below skips
        ' this line, leaving Nothing as the result.
        LoadLabResult = SerResult
Lab_TEST_DONE:
    End Function


End Class
