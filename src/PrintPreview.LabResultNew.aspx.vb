Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core

Partial Class EMR_PrintPreview
    Inherits System.Web.UI.Page

#Region "Lab Result"

    ''' <summary>
    ''' Builds the lab result print preview as one HTML string and returns it. The rows for the
    ''' requested patient and date range are walked once, in sorted order, and each row is rendered
    ''' according to its PDC_REPTYPE code. All input comes from request values: Fdate, Tdate, PT_NO,
    ''' DoCode, pdcode, Bmcslno, ViewType, Order, Type and Module. If a supplied date fails to
    ''' parse, Exit Function leaves the result at its default of Nothing, so callers must be ready
    ''' for a missing string as well as an empty report.
    ''' </summary>
    Private Function LoadLabResultNew() As String
        Dim objHospitalBLL As New Cylaza.Sysatro.CAS.Domain.LabResultBLL
        Dim dtLabresult As New DataTable()
        Dim dtNormalValue As New DataTable()
        Dim dtHistopathology As New DataTable()
        Dim dtMicroBiology As DataTable = New DataTable()
        Dim _fromdate As DateTime
        Dim _todate As DateTime
        ' _ds holds the rows in print order. It stays Nothing unless both dates were given and
        ' ViewType is G, P or D. When it is Nothing, the main rendering loop below is skipped and
        ' only the closing steps add to the output.
        Dim _ds As DataRow()
        Dim clsDb As New ClassDbFunctions
        Dim _gfun As New GenFunction()
        ' Final accumulates the whole returned HTML. Each rendering branch appends to it, either
        ' directly or by copying stringbuilderobj into it at the end of the branch.
        Dim Final As String = ""
        Dim _pdcode As String = ""
        Dim _pgname As String = ""
        Dim header As String = ""
        ' blnViewData decides whether group headings, item headings and the I/N/X table header row
        ' are written. It is recomputed whenever a group heading becomes due. Each visible I/N/X
        ' row also sets it back to True, which lets the following rows show their headings again.
        Dim blnViewData As Boolean = False
        Dim newDate As Date
        Dim glucoseTolerance As DataTable = New DataTable()
        Dim dtDifferentialCount As DataTable = New DataTable()
        ' _prevReptype holds the previous rendered row's report type. In Type=Other mode it is
        ' used to notice the switch from an I/N/X row, which printed nothing, to a row of another
        ' type in the same group.
        Dim _prevReptype As String = ""
        Dim _reptype As String = ""
        Dim i, j As Integer
        ' _prevPdcode holds the previous rendered row's procedure code. A change in it starts a
        ' new item heading and a new I/N/X results table.
        Dim _prevPdcode As String = ""
        Dim dtFreeForm As New DataTable
        Dim dtFormatedForm As New DataTable
        ' _rownumber starts at 1 and goes up once per I-type normal-value entry written. It is
        ' never reset, so from the second such entry anywhere in the report onward, each
        ' description is preceded by a line break, even when that entry opens a new cell.
        Dim _rownumber As Integer = 1
        ' currentrownum counts the I/N/X rows processed outside Other mode. It is passed to
        ' NIXString each time that output is appended ahead of another block. It is zero until the
        ' first I/N/X row, and that zero also forces the first results table to open.
        Dim currentrownum As Integer = 0
        ' DivData collects the HTML of a procedure picker: a header, a Select All checkbox and one
        ' checkbox row per result row.
        Dim DivData As String = ""
        Dim dtLabresultdetl As New DataTable()
        Dim strCollTime As String = ""
        Dim addendumresultentry As New DataTable
        Dim dtInterPertation As DataTable
        ' ShowLegendRow becomes True at the first provisional row (TSC_CHECKED = "P") and never
        ' goes back to False. At the end it adds a legend that explains the P badge and the
        ' restricted-result icon.
        Dim ShowLegendRow As Boolean = False
        Dim _provresult As String = ""
        Dim _stylesheet As String = ""
        ' Only EnableTextSelection is read from doctorsettings. When it is set, each I/N/X results
        ' container gets the extra selectdashBoard class.
        Dim doctorsettings As New DoctorSettingsDto()
        Dim objSettingsBLL As New SettingsBLL()
        ' stringbuilderobj is shared by all non-I/N/X branches. Each branch clears it before
        ' building its block and then appends the text to Final, so nothing carries over from one
        ' row's block to the next.
        Dim stringbuilderobj As New StringBuilder()
        Dim FilePath As String
        Dim Resultfile As String = ""
        Dim ResultSummary As String
        Dim start As Integer
        Dim last As Integer
        Dim lenght As Integer
        Dim startbodytag As String
        Dim bodytag As String
        Dim startstyletag As String
        Dim styletag As String
        Dim urinemicroresult As DataTable
        Dim dtlist As DataTable

        ' Both dates must be present. If either is missing, no query is made, dtLabresult stays an
        ' empty table, and the function returns only what the closing steps add, which is
        ' NIXString(0) and no legend.
        If Request("Fdate") <> "" And Request("Tdate") <> "" Then

            ' Both dates are parsed with the dd/MM/yyyy pattern by ConvertToDate. If it reports a
            ' failure, the function stops with no HTML at all, not even the closing NIXString
            ' output.
            If Not clsDb.ConvertToDate(Request("Fdate"), _fromdate, "dd/MM/yyyy") Then

                Exit Function
            End If
            If Not clsDb.ConvertToDate(Request("Tdate"), _todate, "dd/MM/yyyy") Then

                Exit Function
            End If
            ' GetLabResults is given the patient number PT_NO, the parsed range and DoCode; the
            ' other arguments are constants. The returned table supplies every column used below,
            ' such as PD_CODE, PDC_REPTYPE, BMD_COLL and the TSC_ and TSN_ result columns.
            dtLabresult = objHospitalBLL.GetLabResults(Request("PT_NO"), _fromdate, _todate, "", "", "", "", Request("DoCode"), "N", 0, "", 0, "")

            ' This optional step narrows the rows to the ticked procedures. pdcode and Bmcslno are
            ' comma lists. Doubling single quotes and turning each comma into ',' builds a quoted
            ' IN list, so pdcode "A1,B2" becomes pd_code in ('A1','B2'). The two columns are
            ' tested independently, so a row stays when its pd_code is in one list and its
            ' bmc_slno is in the other, whatever their positions. Bmcslno must be sent whenever
            ' pdcode is, because Replace is called on it directly.
            If (Request("pdcode") <> "") Then
                Dim strpdcode As String
                Dim strSlno As String
                strpdcode = Request("pdcode").Replace("'", "''").Replace(",", "','")
                strSlno = Request("Bmcslno").Replace("'", "''").Replace(",", "','")
                dtLabresult = New DataView(dtLabresult, "pd_code in ('" & strpdcode & "') and bmc_slno in ('" & strSlno & "')", "", DataViewRowState.CurrentRows).ToTable()
            End If

            ' ViewType chooses both the sort and the grouping key used in the loop: G groups by
            ' PG_CODE, P by PD_CODE and D by collection date. The loop writes a new heading
            ' whenever the key differs from the previous row's key. Rows that share a key
            ' therefore fall under one heading only when this sort order places them next to each
            ' other.
            If Request("ViewType") = "G" Then
                _ds = dtLabresult.Select("", "PGN_ORDER, PGC_DESC, PDN_ORDER, PD_CODE, TGN_NO, PDC_DESC", DataViewRowState.CurrentRows)

            ElseIf Request("ViewType") = "P" Then
                ' The P order adds PG_CODE before the procedure columns. This keeps the rows of
                ' one procedure code together within their group.
                _ds = dtLabresult.Select("", "PGN_ORDER, PGC_DESC,PG_CODE,PDN_ORDER,PD_CODE,TGN_NO,PDC_DESC", DataViewRowState.CurrentRows)

            ElseIf Request("ViewType") = "D" Then
                ' In D view, Order=1 sorts only by group and procedure, so rows from one day need
                ' not be adjacent and a date heading can appear more than once. Any other Order
                ' value puts the newest collection first (BMD_COLL Desc), which keeps each day's
                ' rows contiguous.
                If Request("Order") = "1" Then
                    _ds = dtLabresult.Select("", "PGN_ORDER ASC,PGC_DESC ASC,PDN_ORDER ASC,PD_CODE ASC, TGN_NO ASC ", DataViewRowState.CurrentRows)
                Else
                    _ds = dtLabresult.Select("", "BMD_COLL Desc,PGN_ORDER,PGC_DESC,PDN_ORDER,PD_CODE,TGN_NO ", DataViewRowState.CurrentRows)

                End If


            End If
        End If
        ' The picker is built whenever rows exist, whatever the ViewType is, and always starts
        ' with every checkbox ticked.
        If (dtLabresult.Rows.Count > 0) Then
            DivData = ""
            DivData += "<div class='SubText' style='background-color: rgb(133, 152, 161);'>Select Procedure for Print</div><input type='checkbox' checked=checked id='chkSelectAll' style='margin-left: 100px;top: -9px;'/><label for='chkSelectAll' style='padding: 5px;' >Select All</label>"
            DivData += "<div id='PDCTable' class='InnTable' style='height: 230px;overflow: auto;box-shadow: 1px 1px 4px 0px rgb(107, 102, 102);'>"
            DivData += "<table id='tblprint' class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>"
            DivData += "<tr>"
            DivData += "<td class='TableHead'>Select</td>"
            DivData += "<td class='TableHead'>Sl#</td>"
            DivData += "<td class='TableHead'>Collected Date</td>"
            DivData += "<td class='TableHead'>Procedure</td>"
            DivData += "</tr>"

            Dim slno As Integer = 1
            ' The picker lists all rows, newest collection first, using its own sort and ignoring
            ' ViewType. slno numbers only the rows that are actually listed, so with Type=Other
            ' the numbering has no gaps for the excluded rows.
            For Each res As DataRow In dtLabresult.Select("", "BMD_COLL Desc,PGN_ORDER,PDN_ORDER,PDC_REPTYPE ", DataViewRowState.CurrentRows)

                ' With Type=Other, rows whose PDC_REPTYPE is I, N or X are left out of the picker.
                ' This matches the main loop, which prints nothing for those types in that mode.
                If (Request("Type") = "Other") Then

                    If res("PDC_REPTYPE") <> "I" And res("PDC_REPTYPE") <> "N" And res("PDC_REPTYPE") <> "X" Then
                        DivData += "<tr>"

                        ' The data-pdcode and data-Bmcslno attributes carry the row's pd_code and
                        ' bmc_slno. These are the same two values that the pdcode and Bmcslno
                        ' request parameters filter on above. The checkbox id is "chk" followed by
                        ' pdc_desc exactly as stored, so two procedures with the same description
                        ' get the same id.
                        DivData = DivData & "<td style='width:1%' data-pdcode=" & res("pd_code") & " data-Bmcslno=" & res("bmc_slno") & "><input type='checkbox' checked=checked id='chk" & res("pdc_desc") & "' /></td>"
                        DivData = DivData & "<td style='width:1%'>" & slno & "</td>"
                        ' The collection time is shown in 12-hour form through GetDateString with
                        ' this pattern; for example, 14:30 appears as 02:30 PM after the date.
                        DivData = DivData & "<td style='width:30%'>" & _gfun.GetDateString(CDate(res("bmd_COLL")), "dd/MM/yyyy hh:mm tt") & "</td>"
                        DivData = DivData & "<td>" & res("pdc_desc") & "</td>"
                        DivData += "</tr>"
                        slno += 1
                    End If

                Else
                    DivData += "<tr>"

                    ' Outside Other mode every row is listed, with the same cells as in the Other
                    ' branch.
                    DivData = DivData & "<td style='width:1%' data-pdcode=" & res("pd_code") & " data-Bmcslno=" & res("bmc_slno") & "><input type='checkbox' checked=checked id='chk" & res("pdc_desc") & "' /></td>"
                    DivData = DivData & "<td style='width:1%'>" & slno & "</td>"
                    DivData = DivData & "<td style='width:30%'>" & _gfun.GetDateString(CDate(res("bmd_COLL")), "dd/MM/yyyy hh:mm tt") & "</td>"
                    DivData = DivData & "<td>" & res("pdc_desc") & "</td>"
                    DivData += "</tr>"
                    slno += 1
                End If

            Next
            DivData += "</table></div>"

            ' This is the main pass over the sorted rows. For each row of a known report type it
            ' may write a group heading, an item heading, a clearing div and then the
            ' type-specific block. Finally it records the row's group key, procedure code and type
            ' so the next row can be compared against them.
            If Not _ds Is Nothing Then
                For i = 0 To _ds.Length - 1
                    ' A provisional row gets a P badge in front of its result value and a
                    ' ProvisionalColor class with a tooltip on its table row. Both values are
                    ' cleared for non-provisional rows so they cannot leak into the next row. Only
                    ' the I/N/X table uses these two values.
                    If (_ds(i)("TSC_CHECKED") = "P") Then
                        _provresult = "<span class='Provisional' title='Provisional Result'>P</span>"
                        _stylesheet = "class='ProvisionalColor' title='Provisional Result' "
                        ShowLegendRow = True
                    Else
                        _provresult = ""
                        _stylesheet = ""
                    End If
                    ' Only the listed report types are rendered. A row with any other PDC_REPTYPE
                    ' is skipped without updating header, _prevPdcode or _prevReptype, so the next
                    ' row is compared with the last rendered row.
                    Select Case _ds(i)("PDC_REPTYPE").ToString()
                        Case "I", "N", "X", "H", "J", "K", "M", "C", "G", "D", "P", "L", "F", "R", "S", "Y", "E", "U"
                            _pdcode = _ds(i)("PD_CODE")

                            ' _pgname is this row's group key. It is compared with header, which
                            ' holds the previous rendered row's key, to decide whether a group
                            ' heading is due.
                            If Request("ViewType") = "G" Then
                                _pgname = _ds(i)("PG_CODE")
                            ElseIf Request("ViewType") = "P" Then
                                _pgname = _ds(i)("PD_CODE")
                            ElseIf Request("ViewType") = "D" Then
                                ' In D view the key is the date alone, formatted dd/MM/yyyy. Two
                                ' collections on the same day therefore share one heading even
                                ' when their times differ.
                                _pgname = _gfun.GetDateString(CDate(_ds(i)("BMD_coll")), "dd/MM/yyyy")
                            End If
                            _reptype = _ds(i)("PDC_REPTYPE").ToString()

                            ' When the group key changes, the NIXString(currentrownum) output is
                            ' appended first, and then the code decides whether the new group is
                            ' visible.
                            If header <> _pgname Then

                                'Hide method
                                Final = Final & NIXString(currentrownum)
                                ' This restriction check applies only when Module is WE. The group
                                ' is matched by PGC_DESC. If it has an N-type row marked
                                ' TSC_RESULTHIDE='Y' and ordered by a doctor other than docode,
                                ' the heading is shown only when the same group also has such a
                                ' row marked 'N'. For example, one hidden and one unhidden N row
                                ' from another doctor gives True, while only hidden ones gives
                                ' False. VB's And evaluates the Select and the Module test every
                                ' time.
                                If dtLabresult.Select("TSC_RESULTHIDE='Y' and do_code<>'" & Replace(Request("docode"), "'", "''") & "' and PDC_REPTYPE='N' and PGC_DESC='" & _ds(i)("PGC_DESC").ToString.Replace("'", "''") & "'", "", DataViewRowState.CurrentRows).Length > 0 And Request("Module") = "WE" Then

                                    If dtLabresult.Select("TSC_RESULTHIDE='N' and do_code<>'" & Replace(Request("docode"), "'", "''") & "' and PDC_REPTYPE='N' and PGC_DESC='" & _ds(i)("PGC_DESC").ToString.Replace("'", "''") & "'", "", DataViewRowState.CurrentRows).Length > 0 Then

                                        blnViewData = True
                                    Else
                                        blnViewData = False

                                    End If
                                Else

                                    ' For any Module other than WE, and for groups without hidden
                                    ' N rows from other doctors, the group is always visible.
                                    blnViewData = True
                                End If

                                If (blnViewData) Then

                                    ' In Type=Other mode, the heading is held back when the group
                                    ' starts with an I/N/X row, because such rows produce no
                                    ' output in that mode. The same-group branch below writes the
                                    ' heading later, once a row of a different type appears.
                                    If Request("Type") = "Other" And (_reptype = "I" Or _reptype = "N" Or _reptype = "X") Then


                                    Else
                                        ' Both the G and P views print PGC_DESC as the heading
                                        ' text. Because P groups by PD_CODE, each change of
                                        ' procedure in P view starts a heading that carries its
                                        ' group's description.
                                        If (Request("ViewType") = "G") Then


                                            Final = Final & "<div id='DivGroup' class='SubText' >" & _ds(i)("PGC_DESC").ToString & "</div><br>"

                                        ElseIf (Request("ViewType") = "P") Then

                                            Final = Final & "<div  id='DivGroup' class='SubText' >" & _ds(i)("PGC_DESC").ToString & "</div><br>"

                                        ElseIf (Request("ViewType") = "D") Then

                                            ' The D view heading is the collection date only, in
                                            ' dd/MM/yyyy form.
                                            Final = Final & "<div  id='DivGroup' class='SubText'>" & _gfun.GetDateString(CDate(_ds(i)("BMD_COLL")), "dd/MM/yyyy") & "</div><br>"

                                        End If

                                    End If
                                End If

                            ElseIf (header = _pgname) Then


                                ' This branch handles a row in the same group as the previous one.
                                ' A heading can still be due here only in Type=Other mode.
                                If Request("Type") = "Other" Then

                                    ' When the previous row was I/N/X (and so printed nothing) and
                                    ' this row has a different type, the heading suppressed at the
                                    ' start of the group is written now, after the same visibility
                                    ' check. For example, a group whose rows are N, N, R gets its
                                    ' heading just before the R block. With alternating types such
                                    ' as N, R, N, R, the heading is written again before the
                                    ' second R.
                                    If (_prevReptype = "I" Or _prevReptype = "N" Or _prevReptype = "X") And _reptype <> _prevReptype Then
                                        Final = Final & NIXString(currentrownum)
                                        ' This is the same restriction check as at the start of a
                                        ' group, so a heading written late follows the same
                                        ' visibility rule.
                                        If dtLabresult.Select("TSC_RESULTHIDE='Y' and do_code<>'" & Replace(Request("docode"), "'", "''") & "' and PDC_REPTYPE='N' and PGC_DESC='" & _ds(i)("PGC_DESC").ToString.Replace("'", "''") & "'", "", DataViewRowState.CurrentRows).Length > 0 And Request("Module") = "WE" Then

                                            If dtLabresult.Select("TSC_RESULTHIDE='N' and do_code<>'" & Replace(Request("docode"), "'", "''") & "' and PDC_REPTYPE='N' and PGC_DESC='" & _ds(i)("PGC_DESC").ToString.Replace("'", "''") & "'", "", DataViewRowState.CurrentRows).Length > 0 Then

                                                blnViewData = True
                                            Else
                                                blnViewData = False

                                            End If
                                        Else

                                            blnViewData = True
                                        End If


                                        If (blnViewData) Then

                                            ' A change between two I/N/X types, such as N followed
                                            ' by I, passes the test above but still writes no
                                            ' heading here, because the current row is again
                                            ' I/N/X.
                                            If Request("Type") = "Other" And (_reptype = "I" Or _reptype = "N" Or _reptype = "X") Then


                                            Else

                                                If (Request("ViewType") = "G") Then
                                                    Final = Final & "<div id='DivGroup' class='SubText' >" & _ds(i)("PGC_DESC").ToString & "</div><br>"

                                                ElseIf (Request("ViewType") = "P") Then

                                                    Final = Final & "<div  id='DivGroup' class='SubText' >" & _ds(i)("PGC_DESC").ToString & "</div><br>"

                                                ElseIf (Request("ViewType") = "D") Then

                                                    Final = Final & "<div  id='DivGroup' class='SubText'>" & _gfun.GetDateString(CDate(_ds(i)("BMD_COLL")), "dd/MM/yyyy") & "</div><br>"

                                                End If
                                            End If
                                        End If
                                    End If

                                End If


                            End If

                            ' The item heading is written when the procedure code changes and the
                            ' row's PD_CODE differs from tsc_pdcodesub. It shows TESTGROUPDESC.
                            ' Rows whose PD_CODE equals tsc_pdcodesub get no item heading. In
                            ' Other mode, I/N/X rows are excluded here as well. The whole step is
                            ' skipped while blnViewData is False.
                            If blnViewData Then
                                If Not (Request("Type") = "Other") OrElse Not (_ds(i)("PDC_REPTYPE") = "I" Or _ds(i)("PDC_REPTYPE") = "N" Or _ds(i)("PDC_REPTYPE") = "X") Then
                                    If _prevPdcode <> _pdcode Then
                                        If (_ds(i)("PD_CODE") <> _ds(i)("tsc_pdcodesub")) Then
                                            ' The NIXString(currentrownum) output goes in ahead of
                                            ' the item heading, just as it does ahead of every
                                            ' group heading and type block.
                                            Final = Final & NIXString(currentrownum)
                                            Final = Final & "<div  id='DivItem' class='Items'>" & _ds(i)("TESTGROUPDESC").ToString & "</div>"
                                        End If
                                    End If

                                End If
                            End If
                            ' A clearing div is appended for every rendered row, including I/N/X
                            ' rows in Other mode that otherwise print nothing.
                            Final = Final & "<div class='Clear'></div>"

                            Select Case _ds(i)("PDC_REPTYPE")
                                Case "I", "N", "X"
                                    ' In Type=Other mode, I/N/X rows add nothing beyond the
                                    ' clearing div and do not advance currentrownum.
                                    If Request("Type") <> "Other" Then


                                        ' A new results table opens at the first I/N/X row of the
                                        ' report and again whenever the procedure code changes.
                                        ' Consecutive rows of one procedure become rows of the
                                        ' same table. No closing tag is written in this branch.
                                        ' The next block of any kind is preceded by the
                                        ' NIXString(currentrownum) output.
                                        If _prevPdcode <> _pdcode Or currentrownum = 0 Then
                                            If doctorsettings.EnableTextSelection Then
                                                Final = Final & "<div id='LabTable' class='InnTable selectdashBoard'>"
                                            Else
                                                Final = Final & "<div id='LabTable' class='InnTable'>"
                                            End If

                                            Final = Final & "<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>"
                                            Final = Final & "<tbody>"
                                            ' The header row columns depend on the view. G and P
                                            ' get Date and Test Name. D gets only Test Name,
                                            ' because the date is already the group heading. That
                                            ' gives seven columns in G and P tables and six in D
                                            ' tables. The header row is left out when the group
                                            ' was judged hidden.
                                            If blnViewData Then
                                                If Request("ViewType") = "G" Then
                                                    Final = Final & "<tr> <td class='TableHead' width='20%'>Date</td><td class='TableHead'width='20%'>Test Name</td>"

                                                ElseIf (Request("ViewType") = "D") Then

                                                    Final = Final & "<tr><td class='TableHead' width='30%'>Test Name</td>"

                                                ElseIf (Request("ViewType") = "P") Then
                                                    Final = Final & "<tr> <td class='TableHead' width='20%'>Date</td>"
                                                    Final = Final & "<td class='TableHead' width='20%'>Test Name</td>"


                                                End If
                                                Final = Final & "<td width='10%' class='TableHead'>Result</td><td width='10%' class='TableHead'>Normal Value</td><td width='10%' class='TableHead'>Unit</td><td width='20%' class='TableHead'>Remarks</td><td width='10%' class='TableHead'>Advice</td></tr>"

                                            End If
                                        End If


                                        ' In the WE module, a row hidden by TSC_RESULTHIDE='Y' and
                                        ' ordered by another doctor writes nothing at all. Every
                                        ' other row is written and sets blnViewData back to True,
                                        ' which also re-enables headings for the rows that follow
                                        ' until the next group check.
                                        If Request("Module") = "WE" And _ds(i)("TSC_RESULTHIDE") = "Y" And _ds(i)("DO_CODE") <> Request("docode") Then


                                        Else
                                            blnViewData = True
                                            If Request("ViewType") = "G" Then

                                                ' The G view shows the full collection timestamp
                                                ' with seconds. It is formatted with the invariant
                                                ' culture, so the AM/PM marker does not follow the
                                                ' server locale; for example, 14:05:09 appears as
                                                ' 02:05:09 PM after the date.
                                                newDate = CDate(_ds(i)("BMD_COLL"))


                                                strCollTime = newDate.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)

                                                ' The test name column uses PDC_PRINT, not the
                                                ' pdc_desc shown in the picker.
                                                Final = Final & "<tr " & _stylesheet & " ><td class='TableData' nowrap=''>" & strCollTime & "</td><td class='TableData'>" & _ds(i)("PDC_PRINT").ToString & "</td>"

                                            ElseIf (Request("ViewType") = "D") Then


                                                ' The D view has no date column. The row starts
                                                ' directly with the test name.
                                                Final = Final & "<tr " & _stylesheet & "><td class='TableData' >" & _ds(i)("PDC_PRINT").ToString & "</td>"


                                            ElseIf (Request("ViewType") = "P") Then

                                                newDate = CDate(_ds(i)("BMD_COLL"))

                                                ' The P view formats the date through GetDateString
                                                ' with seconds, and PDC_PRINT is kept on one line
                                                ' with nowrap.
                                                Final = Final & "<tr " & _stylesheet & "><td class='TableData' >" & _gfun.GetDateString(newDate, "dd/MM/yyyy hh:mm:ss tt") & "</td>"

                                                Final = Final & "<td class='TableData' nowrap=''>" & _ds(i)("PDC_PRINT") & "</td>"
                                            End If
                                            ' The result value is shown when the row is not hidden
                                            ' (TSC_RESULTHIDE = N), or in the WE module, where
                                            ' restricted rows from other doctors were already
                                            ' dropped above. Otherwise the restricted icon
                                            ' replaces the value, and the legend explains the icon
                                            ' only if a provisional row also occurs.
                                            If _ds(i)("TSC_RESULTHIDE") = "N" Or (Request("Module") = "WE") Then


                                                ' A text result in TSC_RESULT takes priority over
                                                ' the numeric TSN_RESULT. A blank or null text
                                                ' result falls through to the numeric one. When both
                                                ' are empty, an empty bold cell keeps the columns
                                                ' aligned. The result symbol, when present, follows
                                                ' the value.
                                                If Not IsDBNull(_ds(i)("TSC_RESULT")) And _ds(i)("TSC_RESULT").ToString.Trim <> "" Then
                                                    Final = Final & "<td  class='TableData FB'>" & _provresult & "" & _ds(i)("TSC_RESULT") & " " & IIf(IsDBNull(_ds(i)("tsc_resultsymbol")), "", _ds(i)("tsc_resultsymbol")) & "</td>"
                                                ElseIf Not IsDBNull(_ds(i)("TSN_RESULT")) And _ds(i)("TSN_RESULT").ToString.Trim <> "" Then

                                                    ' When both limits are numeric, a result below
                                                    ' TSN_FROM_NORM or above TSN_TO_NORM is printed in
                                                    ' red. For example, with a range of 4 to 10, the
                                                    ' results 3.5 and 12 are red, but 4 and 10 are not,
                                                    ' because the limits themselves count as normal. The
                                                    ' comparisons are late-bound on the raw column
                                                    ' values.
                                                    If (IsNumeric(_ds(i)("TSN_FROM_NORM")) And IsNumeric(_ds(i)("TSN_TO_NORM"))) Then
                                                        If _ds(i)("TSN_RESULT") < _ds(i)("TSN_FROM_NORM") Or _ds(i)("TSN_RESULT") > _ds(i)("TSN_TO_NORM") Then


                                                            ' Val turns the stored value into a Double before it
                                                            ' is printed. A stored 7.50 therefore prints as 7.5.
                                                            ' The symbol follows after two spaces.
                                                            Final = Final & "<td  class='TableData FB'>" & _provresult & "<span style='color:red'>" & Val(_ds(i)("TSN_RESULT")) & "  " & IIf(IsDBNull(_ds(i)("tsc_resultsymbol")), "", _ds(i)("tsc_resultsymbol")) & "</span></td>"
                                                        Else
                                                            Final = Final & "<td  class='TableData FB'>" & _provresult & "" & Val(_ds(i)("TSN_RESULT")) & "  " & IIf(IsDBNull(_ds(i)("tsc_resultsymbol")), "", _ds(i)("tsc_resultsymbol")) & "</td>"
                                                        End If
                                                    Else
                                                        ' Without two numeric limits there is nothing to
                                                        ' compare against, so the value is printed
                                                        ' uncoloured.
                                                        Final = Final & "<td  class='TableData FB'>" & _provresult & "" & Val(_ds(i)("TSN_RESULT")) & "  " & IIf(IsDBNull(_ds(i)("tsc_resultsymbol")), "", _ds(i)("tsc_resultsymbol")) & "</td>"
                                                    End If
                                                Else
                                                    Final = Final & "<td  class='TableData FB'></td>"
                                                End If
                                            Else
                                                ' A restricted row keeps its cell but shows only the
                                                ' hidden icon, with a Restricted Result tooltip.
                                                Final = Final & "<td  class='TableData FB' title='Restricted Result'><img src=../img/hidden.png></td>"
                                            End If


                                            ' This is the normal value column. I-type rows look up
                                            ' their ranges separately: GetNormalValue is called
                                            ' for each such row by BMC_SLNO. All other rows take
                                            ' their range from their own columns.
                                            If _ds(i)("PDC_REPTYPE") = "I" Then
                                                dtNormalValue = objHospitalBLL.GetNormalValue(CStr(_ds(i)("BMC_SLNO")), "")

                                                Final = Final & "<td class='TableData'  >"
                                                Dim drNormalValue As DataRow()
                                                ' The normal values are narrowed to this row's
                                                ' BMC_CNT (compared unquoted, as a number) and
                                                ' TSC_PDCODESUB. Several matching entries are
                                                ' written into one cell.
                                                drNormalValue = dtNormalValue.Select("BMC_CNT=" & _ds(i)("BMC_CNT").ToString & " and TSC_PDCODESUB='" & _ds(i)("TSC_PDCODESUB").ToString & "'", "", DataViewRowState.CurrentRows)
                                                For j = 0 To drNormalValue.Length - 1


                                                    ' Each I-type entry adds its description, then
                                                    ' NrcVal in parentheses, then its numeric bounds.
                                                    ' Entries of other types in the lookup are ignored
                                                    ' and do not advance _rownumber.
                                                    If (drNormalValue(j)("PDC_REPTYPE").ToString = "I") Then
                                                        If Trim(drNormalValue(j)("IMM_NORMVAL_DESC").ToString) <> "" Then
                                                            If _rownumber >= 2 Then
                                                                Final = Final & " <br/> "
                                                            End If
                                                            Final = Final & IIf(IsDBNull(drNormalValue(j)("IMM_NORMVAL_DESC")), "", drNormalValue(j)("IMM_NORMVAL_DESC") & " ")
                                                        End If

                                                        If Trim(drNormalValue(j)("NrcVal").ToString) <> "" Then
                                                            Final = Final & IIf(IsDBNull(drNormalValue(j)("NrcVal")), "", "(" & drNormalValue(j)("NrcVal") & ") ")
                                                        End If


                                                        ' Only bounds above zero are printed. With both
                                                        ' above zero you get "from - to"; with one above
                                                        ' zero you get that one alone; with neither you get
                                                        ' no number. For example, from 0 and to 5 writes
                                                        ' "5", while 2 and 8 write "2 - 8".
                                                        If drNormalValue(j)("IMM_NORMVAL_from") > 0 And drNormalValue(j)("IMM_NORMVAL_to") > 0 Then
                                                            Final = Final & drNormalValue(j)("IMM_NORMVAL_from")
                                                            Final = Final & " - "
                                                            Final = Final & drNormalValue(j)("IMM_NORMVAL_to")

                                                        ElseIf drNormalValue(j)("IMM_NORMVAL_from") > 0 And drNormalValue(j)("IMM_NORMVAL_to") = 0 Then

                                                            Final = Final & drNormalValue(j)("IMM_NORMVAL_from")

                                                        ElseIf drNormalValue(j)("IMM_NORMVAL_from") = 0 And drNormalValue(j)("IMM_NORMVAL_to") > 0 Then

                                                            Final = Final & drNormalValue(j)("IMM_NORMVAL_to")

                                                        End If
                                                        _rownumber = _rownumber + 1
                                                    End If
                                                Next
                                                Final = Final & "</td>"

                                            ElseIf Not IsDBNull(_ds(i)("TSC_RESULT")) And _ds(i)("TSC_RESULT").ToString.Trim <> "" Then


                                                ' A text result shows TSC_NORMAL as stored, or
                                                ' nothing if that is null.
                                                Final = Final & "<td class='TableData'>" & IIf(IsDBNull(_ds(i)("TSC_NORMAL")), "", _ds(i)("TSC_NORMAL")) & "</td>"

                                            ElseIf Not IsDBNull(_ds(i)("TSN_RESULT")) And _ds(i)("TSN_RESULT").ToString.Trim <> "" Then
                                                ' Numeric ranges use the "###0.##" format, which
                                                ' gives at most two decimals and drops trailing
                                                ' zeros. For example, 3.456 to 10 prints "3.46-10",
                                                ' and a zero lower bound prints "0-10". A negative
                                                ' upper bound prints that bound alone. Non-numeric
                                                ' limits leave the cell empty.
                                                If (IsNumeric(_ds(i)("TSN_FROM_NORM")) And IsNumeric(_ds(i)("TSN_TO_NORM"))) Then

                                                    If _ds(i)("TSN_TO_NORM") >= 0 Then
                                                        If _ds(i)("TSN_FROM_NORM") = 0 Then

                                                            Final = Final & "<td class='TableData'>" + "0"

                                                        Else
                                                            Final = Final & "<td class='TableData'>" + Format(_ds(i)("TSN_FROM_NORM"), "###0.##")

                                                        End If
                                                        Final = Final & "-" + Format(_ds(i)("TSN_TO_NORM"), "###0.##") & "</td>"
                                                    Else
                                                        Final = Final & "<td class='TableData'>" + Format(_ds(i)("TSN_TO_NORM"), "###0.##") & "</td>"
                                                    End If

                                                Else
                                                    Final = Final & "<td class='TableData'></td>"
                                                End If
                                            Else

                                                ' A row with neither a text nor a numeric result
                                                ' gets an empty normal value cell.
                                                Final = Final & "<td class='TableData'></td>"

                                            End If
                                            ' Units, remarks and advice close the result row
                                            ' exactly as stored.
                                            Final = Final & "<td class='TableData'>" & _ds(i)("TSC_UNITS") & "      </td>" & "<td class='TableData TValue '>" & _ds(i)("TESTREMARKS") & "</td>" & "<td class='TableData TValue '>" & _ds(i)("tsc_advice") & "</td>" & "</tr>"

                                            ' An extra row for status remarks is added when either
                                            ' DoctorViewRemarks or PatientInformRemarks is
                                            ' present. With patient remarks, the two halves take
                                            ' colspan 3 and 4, which add up to the seven columns
                                            ' of a G or P table. Without them, the doctor's part
                                            ' spans all seven columns. The "Investigation status
                                            ' remarks" label is written even when only patient
                                            ' remarks exist.
                                            If (Not IsDBNull(_ds(i)("DoctorViewRemarks")) Or Not IsDBNull(_ds(i)("PatientInformRemarks"))) Then
                                                Final = Final & "<tr>"
                                                If (Not IsDBNull(_ds(i)("PatientInformRemarks"))) Then

                                                    Final = Final & "<td colspan='3' style='white-space: normal;word-break: break-word;'>"

                                                Else

                                                    Final = Final & "<td colspan='7'>"

                                                End If
                                                Final = Final & "<div>"
                                                Final = Final & "    <span style='border-radius: 0px 10px 10px 0px;font-weight:bold;'>Investigation status remarks : </span>"
                                                If (Not IsDBNull(_ds(i)("DoctorViewRemarks"))) Then


                                                    ' The doctor's remark is trimmed and inserted
                                                    ' without escaping.
                                                    Final = Final & "    <span>" + (Trim(_ds(i)("DoctorViewRemarks"))) + "</span> "

                                                End If
                                                Final = Final & "</td></div>"
                                                If (Not IsDBNull(_ds(i)("PatientInformRemarks"))) Then

                                                    Final = Final & "   <td colspan='4' style='white-space: normal;word-break: break-word;'><div> <span style='border-radius: 0px 10px 10px 0px;font-weight:bold;'>Patient Informed remarks : </span>"
                                                    Final = Final & "    <span>" + (Trim(_ds(i)("PatientInformRemarks"))) + "</span> </td></div>"

                                                End If
                                                Final = Final & "</tr></div>"

                                                Final = Final & "<div class='Clear'></div>"
                                            End If
                                        End If
                                        ' The counter goes up for every I/N/X row processed
                                        ' outside Other mode, including rows skipped by the
                                        ' restriction check.
                                        currentrownum = currentrownum + 1
                                    End If

                                'Histopathology
                                Case "H", "J", "K"
                                    ' This is the histopathology block (H, J, K). Hospital
                                    ' settings are fetched for each such row. Here they decide
                                    ' only whether the number is labelled Lab Number (when
                                    ' DisplayBiopsyInfo is N) or Biopsy Number.
                                    Final = Final & NIXString(currentrownum)
                                    stringbuilderobj.Clear()
                                    Dim hospitalSettings As HospitalSettingsDto = New HospitalSettingsDto
                                    hospitalSettings = objSettingsBLL.GetHospitalSettings()
                                    Dim FillterList As DataRow()
                                    ' The histopathology records for the sample (BMC_SLNO,
                                    ' BMC_CNT) are narrowed to those whose TSC_MAIN_PDCODESUB
                                    ' equals this row's PD_CODE. CopyToDataTable throws when it is
                                    ' given no rows, hence the empty-table fallback. With that
                                    ' fallback the loop below writes nothing, and only the Test
                                    ' line appears.
                                    FillterList = objHospitalBLL.GetHistopathology(CStr(_ds(i)("BMC_SLNO")), CStr(_ds(i)("BMC_CNT"))).Select("TSC_MAIN_PDCODESUB='" & _ds(i)("PD_CODE") & "'")
                                    If FillterList.Count > 0 Then
                                        dtHistopathology = FillterList.CopyToDataTable()
                                    Else
                                        dtHistopathology = New DataTable()
                                    End If
                                    ' The Test line goes straight into Final. The whole record
                                    ' block is added after the loop, so this line precedes all the
                                    ' records.
                                    Final = Final & "<div  id='DivTests' class='Tests'>Test : " + _ds(i)("pdc_desc").ToString + "</div>"
                                    For k As Integer = 0 To dtHistopathology.Rows.Count - 1
                                        ' The Categorize output is written again at the top of
                                        ' every record. It receives the previous group key, the
                                        ' current key, the group description, BMD_DATE and
                                        ' PDC_PRINT.
                                        stringbuilderobj.Append(Categorize(header, _pgname, _ds(i)("PGC_DESC"), _ds(i)("BMD_DATE"), _ds(i)("PDC_PRINT")))
                                        stringbuilderobj.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                        stringbuilderobj.Append("<tr>")
                                        ' Each date cell is left empty when its column is null,
                                        ' which keeps the three-column row intact.
                                        If Not IsDBNull(dtHistopathology.Rows(k)("HPD_COLLECT")) Then
                                            stringbuilderobj.Append("<td class='TableData'>" & "Collected Date:" & _gfun.GetDateString(CDate(dtHistopathology.Rows(k)("HPD_COLLECT")), "dd/MM/yyyy") & "</td>")
                                        Else
                                            stringbuilderobj.Append("<td></td>")
                                        End If
                                        If Not IsDBNull(dtHistopathology.Rows(k)("HPD_RECVD")) Then
                                            stringbuilderobj.Append("<td class='TableData'>" & "Received Date:" & _gfun.GetDateString(CDate(dtHistopathology.Rows(k)("HPD_RECVD")), "dd/MM/yyyy") & "</td>")
                                        Else
                                            stringbuilderobj.Append("<td></td>")
                                        End If
                                        If Not IsDBNull(dtHistopathology.Rows(k)("HPD_REPORTON")) Then
                                            stringbuilderobj.Append("<td class='TableData'>" & "Reported Date:" & _gfun.GetDateString(CDate(dtHistopathology.Rows(k)("HPD_REPORTON")), "dd/MM/yyyy") & "</td>")
                                        Else
                                            stringbuilderobj.Append("<td></td>")
                                        End If
                                        stringbuilderobj.Append("</tr>")

                                        ' This test decides, for each narrative field, whether the
                                        ' stored text already contains markup. Its second
                                        ' alternative matches any opening tag together with its
                                        ' matching closing tag, such as <p>..</p> or <b>..</b>.
                                        ' The first alternative needs a literal " @<" before the
                                        ' tag. Matching ignores case. Only whether anything
                                        ' matched counts: matcheString ends up holding the last
                                        ' match, or stays empty.
                                        Dim strPattern As String = " @<(?=.*? .*?\/ ?>|br|hr|input|!--|wbr)[a-z]+.*?>|<([a-z]+).*?<\/\1>"
                                        Dim options As RegexOptions = RegexOptions.IgnoreCase
                                        Dim matcheString As String = ""
                                        Dim varINITValidations As Boolean = True
                                        ' This normalisation is for text that contains markup.
                                        ' Every & is padded to " & ", and then the common entities
                                        ' (&amp;, &lt;, &gt;, &nbsp;, &quot;, &ndash;, &mdash;,
                                        ' &#39;) are joined back together. For example, "5&lt;6 &
                                        ' more" becomes "5 &lt;6  &  more". Each <br /> is wrapped
                                        ' in a span, and because the span is a paired tag, any
                                        ' value containing <br /> counts as markup in the test
                                        ' below.
                                        Dim _specimenHtmlVal As String = dtHistopathology.Rows(k)("HPC_SPECIMEN").ToString.Replace("&", " & ").Replace("& amp;", "&amp;").Replace("& lt;", "&lt;").Replace("& gt;", "&gt;").Replace("& nbsp;", "&nbsp;").Replace("& quot;", " &quot; ").Replace("& ndash;", " &ndash; ").Replace("& mdash;", " &mdash; ").Replace("& #39;", " &#39; ").Replace("<br />", " <span><br /></span> ")

                                        For Each regMatch As Match In Regex.Matches(_specimenHtmlVal, strPattern, options)
                                            matcheString = regMatch.Value
                                        Next

                                        ' When no tag is found, the value is plain text, and the
                                        ' raw column is re-encoded instead. Each &, < and >
                                        ' becomes an entity preceded by a space. CRLF, CR and LF
                                        ' each become <br />. For example, "size < 2 cm" becomes
                                        ' "size  &lt; 2 cm". & is replaced first so the entities
                                        ' added for < and > are not encoded twice. CRLF is handled
                                        ' before CR and LF so that it yields a single break.
                                        If matcheString <> "" Then

                                        Else
                                            varINITValidations = False
                                            _specimenHtmlVal = dtHistopathology.Rows(k)("HPC_SPECIMEN").ToString.Replace("&", " &amp;").Replace("<", " &lt;").Replace(">", " &gt;").Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")

                                        End If

                                        ' The specimen text spans all three date columns of the
                                        ' header table, which closes right after it.
                                        stringbuilderobj.Append("<tr><td class='TableData' colspan='3'><b>Specimen#:</b>" & "" & _specimenHtmlVal & "</td></tr>")
                                        stringbuilderobj.Append("</tbody></table>")
                                        ' The lab or biopsy number is inserted as stored, without
                                        ' the markup test used for the narrative fields.
                                        stringbuilderobj.Append("<div class='ReportHeader'>" & IIf(hospitalSettings.DisplayBiopsyInfo = "N", "Lab Number", "Biopsy Number") & "</div><br />")
                                        stringbuilderobj.Append("<div><article>" & dtHistopathology.Rows(k)("LAB_NO").ToString & "</article></div>")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Type of Specimen:</div><br />")

                                        ' The specimen type (HPC_SITETAKEN) gets the same
                                        ' markup-or-plain-text handling as the specimen.
                                        Dim _SiteHtmlVal As String = dtHistopathology.Rows(k)("HPC_SITETAKEN").ToString.Replace("&", " & ").Replace("& amp;", "&amp;").Replace("& lt;", "&lt;").Replace("& gt;", "&gt;").Replace("& nbsp;", "&nbsp;").Replace("& quot;", " &quot; ").Replace("& ndash;", " &ndash; ").Replace("& mdash;", " &mdash; ").Replace("& #39;", " &#39; ").Replace("<br />", " <span><br /></span> ")

                                        ' matcheString is reset before each field's test. Without
                                        ' the reset, a match left over from the previous field
                                        ' would make this field count as markup.
                                        matcheString = ""

                                        For Each regMatch As Match In Regex.Matches(_SiteHtmlVal, strPattern, options)
                                            matcheString = regMatch.Value
                                        Next

                                        If matcheString <> "" Then

                                        Else
                                            varINITValidations = False
                                            _SiteHtmlVal = dtHistopathology.Rows(k)("HPC_SITETAKEN").ToString.Replace("&", " &amp;").Replace("<", " &lt;").Replace(">", " &gt;").Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")

                                        End If

                                        stringbuilderobj.Append("<div><article>" & _SiteHtmlVal & "</article></div>")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Clinical Details:</div><br />")

                                        ' The clinical details come from HPC_CLINICAL and get the
                                        ' same two-path handling.
                                        Dim _clinicalHtmlVal As String = "" + dtHistopathology.Rows(k)("HPC_CLINICAL").ToString.Replace("&", " & ").Replace("& amp;", "&amp;").Replace("& lt;", "&lt;").Replace("& gt;", "&gt;").Replace("& nbsp;", "&nbsp;").Replace("& quot;", " &quot; ").Replace("& ndash;", " &ndash; ").Replace("& mdash;", " &mdash; ").Replace("& #39;", " &#39; ").Replace("<br />", " <span><br /></span> ")

                                        matcheString = ""
                                        varINITValidations = True

                                        For Each regMatch As Match In Regex.Matches(_clinicalHtmlVal, strPattern, options)
                                            matcheString = regMatch.Value
                                        Next

                                        If matcheString <> "" Then

                                        Else
                                            varINITValidations = False
                                            _clinicalHtmlVal = dtHistopathology.Rows(k)("HPC_CLINICAL").ToString.Replace("&", " &amp;").Replace("<", " &lt;").Replace(">", " &gt;").Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")

                                        End If

                                        stringbuilderobj.Append("<div ><article>" & _clinicalHtmlVal & "</article></div>")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Provisional Clinical Diagnosis:</div><br />")

                                        ' The section labelled Provisional Clinical Diagnosis is
                                        ' filled from HPC_HISTORY, with the same handling.
                                        Dim _histosummaryHtmlVal As String = "" + dtHistopathology.Rows(k)("HPC_HISTORY").ToString.Replace("&", " & ").Replace("& amp;", "&amp;").Replace("& lt;", "&lt;").Replace("& gt;", "&gt;").Replace("& nbsp;", "&nbsp;").Replace("& quot;", " &quot; ").Replace("& ndash;", " &ndash; ").Replace("& mdash;", " &mdash; ").Replace("& #39;", " &#39; ").Replace("<br />", " <span><br /></span> ")

                                        matcheString = ""
                                        varINITValidations = True

                                        For Each regMatch As Match In Regex.Matches(_histosummaryHtmlVal, strPattern, options)
                                            matcheString = regMatch.Value
                                        Next

                                        If matcheString <> "" Then

                                        Else
                                            varINITValidations = False
                                            _histosummaryHtmlVal = dtHistopathology.Rows(k)("HPC_HISTORY").ToString.Replace("&", " &amp;").Replace("<", " &lt;").Replace(">", " &gt;").Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")

                                        End If

                                        stringbuilderobj.Append("<div><article>" & _histosummaryHtmlVal & "</article></div>")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Gross Description:</div><br />")

                                        ' The gross description comes from HPC_MACROSCOPIC, with
                                        ' the same handling.
                                        Dim _grossHtmlval As String = "" + dtHistopathology.Rows(k)("HPC_MACROSCOPIC").ToString.Replace("&", " & ").Replace("& amp;", "&amp;").Replace("& lt;", "&lt;").Replace("& gt;", "&gt;").Replace("& nbsp;", "&nbsp;").Replace("& quot;", " &quot; ").Replace("& ndash;", " &ndash; ").Replace("& mdash;", " &mdash; ").Replace("& #39;", " &#39; ").Replace("<br />", " <span><br /></span> ")

                                        matcheString = ""
                                        varINITValidations = True

                                        For Each regMatch As Match In Regex.Matches(_grossHtmlval, strPattern, options)
                                            matcheString = regMatch.Value
                                        Next

                                        If matcheString <> "" Then

                                        Else
                                            varINITValidations = False
                                            _grossHtmlval = dtHistopathology.Rows(k)("HPC_MACROSCOPIC").ToString.Replace("&", " &amp;").Replace("<", " &lt;").Replace(">", " &gt;").Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")

                                        End If

                                        stringbuilderobj.Append("<div ><article>" & _grossHtmlval & "</article></div>")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Microscopic Description:</div><br />")

                                        ' The microscopic description comes from HPC_MICROSCOPIC,
                                        ' with the same handling.
                                        Dim _microscopicHtmlVal As String = "" + dtHistopathology.Rows(k)("HPC_MICROSCOPIC").ToString.Replace("&", " & ").Replace("& amp;", "&amp;").Replace("& lt;", "&lt;").Replace("& gt;", "&gt;").Replace("& nbsp;", "&nbsp;").Replace("& quot;", " &quot; ").Replace("& ndash;", " &ndash; ").Replace("& mdash;", " &mdash; ").Replace("& #39;", " &#39; ").Replace("<br />", " <span><br /></span> ")

                                        matcheString = ""
                                        varINITValidations = True

                                        For Each regMatch As Match In Regex.Matches(_microscopicHtmlVal, strPattern, options)
                                            matcheString = regMatch.Value
                                        Next

                                        If matcheString <> "" Then

                                        Else
                                            varINITValidations = False
                                            _microscopicHtmlVal = dtHistopathology.Rows(k)("HPC_MICROSCOPIC").ToString.Replace("&", " &amp;").Replace("<", " &lt;").Replace(">", " &gt;").Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")

                                        End If

                                        stringbuilderobj.Append("<div ><article>" & _microscopicHtmlVal & "</article></div>")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Diagnosis:</div><br />")

                                        ' The diagnosis comes from HPC_DIAGNOSIS, with the same
                                        ' handling.
                                        Dim _histodiagnosis_dataHtmlVal As String = "" + dtHistopathology.Rows(k)("HPC_DIAGNOSIS").ToString.Replace("&", " & ").Replace("& amp;", "&amp;").Replace("& lt;", "&lt;").Replace("& gt;", "&gt;").Replace("& nbsp;", "&nbsp;").Replace("& quot;", " &quot; ").Replace("& ndash;", " &ndash; ").Replace("& mdash;", " &mdash; ").Replace("& #39;", " &#39; ").Replace("<br />", " <span><br /></span> ")

                                        matcheString = ""
                                        varINITValidations = True

                                        For Each regMatch As Match In Regex.Matches(_histodiagnosis_dataHtmlVal, strPattern, options)
                                            matcheString = regMatch.Value
                                        Next

                                        If matcheString <> "" Then

                                        Else
                                            varINITValidations = False
                                            _histodiagnosis_dataHtmlVal = dtHistopathology.Rows(k)("HPC_DIAGNOSIS").ToString.Replace("&", " &amp;").Replace("<", " &lt;").Replace(">", " &gt;").Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")

                                        End If

                                        stringbuilderobj.Append("<div><article>" & _histodiagnosis_dataHtmlVal & "</article></div>")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Comment:</div><br />")

                                        ' The comment comes from HDC_COMMENTDETL, with the same
                                        ' handling.
                                        Dim _histocomment_dataHtmlVal As String = "" + dtHistopathology.Rows(k)("HDC_COMMENTDETL").ToString.Replace("&", " & ").Replace("& amp;", "&amp;").Replace("& lt;", "&lt;").Replace("& gt;", "&gt;").Replace("& nbsp;", "&nbsp;").Replace("& quot;", " &quot; ").Replace("& ndash;", " &ndash; ").Replace("& mdash;", " &mdash; ").Replace("& #39;", " &#39; ").Replace("<br />", " <span><br /></span> ")

                                        matcheString = ""
                                        varINITValidations = True

                                        For Each regMatch As Match In Regex.Matches(_histocomment_dataHtmlVal, strPattern, options)
                                            matcheString = regMatch.Value
                                        Next

                                        If matcheString <> "" Then

                                        Else
                                            varINITValidations = False
                                            _histocomment_dataHtmlVal = dtHistopathology.Rows(k)("HDC_COMMENTDETL").ToString.Replace("&", " &amp;").Replace("<", " &lt;").Replace(">", " &gt;").Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")

                                        End If

                                        stringbuilderobj.Append("<div ><article>" & _histocomment_dataHtmlVal & "</article></div>")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Addendum:</div><br />")

                                        ' The addendum text stored on the record (HPC_ADDENDUM)
                                        ' gets the same handling. Separate addendum entries may
                                        ' follow below.
                                        Dim _addendum_dataHtmlVal As String = "" + dtHistopathology.Rows(k)("HPC_ADDENDUM").ToString.Replace("&", " & ").Replace("& amp;", "&amp;").Replace("& lt;", "&lt;").Replace("& gt;", "&gt;").Replace("& nbsp;", "&nbsp;").Replace("& quot;", " &quot; ").Replace("& ndash;", " &ndash; ").Replace("& mdash;", " &mdash; ").Replace("& #39;", " &#39; ").Replace("<br />", " <span><br /></span> ")

                                        matcheString = ""
                                        varINITValidations = True

                                        For Each regMatch As Match In Regex.Matches(_addendum_dataHtmlVal, strPattern, options)
                                            matcheString = regMatch.Value
                                        Next

                                        If matcheString <> "" Then

                                        Else
                                            varINITValidations = False
                                            _addendum_dataHtmlVal = dtHistopathology.Rows(k)("HPC_ADDENDUM").ToString.Replace("&", " &amp;").Replace("<", " &lt;").Replace(">", " &gt;").Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")

                                        End If

                                        stringbuilderobj.Append("<div ><article>" & _addendum_dataHtmlVal & "</article></div>")

                                        ' The footer note comes from GetInterPretation for this
                                        ' sample and procedure, with "P" as the last argument.
                                        ' Only the first returned row is used, and it is skipped
                                        ' when its interepretation is null. The note is inserted
                                        ' without the encoding used for the other fields, inside a
                                        ' pre-wrap div so its line breaks show. It is fetched once
                                        ' per histopathology record, so it repeats for each
                                        ' record.
                                        dtInterPertation = New LabResultBLL().GetInterPretation(CStr(_ds(i)("BMC_SLNO")), CStr(_ds(i)("BMC_CNT")), CStr(_ds(i)("PD_CODE")), CStr(_ds(i)("PD_CODE")), "N"c, "Y"c, "P")

                                        If Not dtInterPertation Is Nothing Then
                                            If dtInterPertation.Rows.Count > 0 Then
                                                If Not IsDBNull(dtInterPertation.Rows(0)("interepretation")) Then
                                                    stringbuilderobj.Append("<div class='ReportHeader'>Footer Note:</div><br />")
                                                    stringbuilderobj.Append("<div style='white-space: pre-wrap;'><article>" & dtInterPertation.Rows(0)("interepretation") & "</article></div>")

                                                End If
                                            End If
                                        End If



                                        ' When Tsc_Addendumentered is anything other than N, each
                                        ' entry returned by GetAddendumResultEntry for this record
                                        ' (with source "EMR") is appended as stored, one article
                                        ' per entry.
                                        If (dtHistopathology.Rows(k)("Tsc_Addendumentered") <> "N") Then
                                            stringbuilderobj.Append("<div class='ReportHeader'>Addendum:</div>")
                                            addendumresultentry = objHospitalBLL.GetAddendumResultEntry(CStr(dtHistopathology.Rows(k)("bmc_slno")), CStr(dtHistopathology.Rows(k)("bmc_cnt")), CStr(dtHistopathology.Rows(k)("pd_code")), CStr(dtHistopathology.Rows(k)("tsc_pdcodesub")), "EMR")

                                            For k1 As Integer = 0 To addendumresultentry.Rows.Count - 1

                                                stringbuilderobj.Append("<div ><article>" & addendumresultentry.Rows(k1)("Aec_Data") & "</article></div><br/>")


                                            Next

                                        End If
                                    Next

                                    ' The blocks for all records of this row reach Final only
                                    ' here.
                                    Final = Final & stringbuilderobj.ToString

                                Case "M", "C"
                                    ' This is the microbiology block for M and C. The Test title
                                    ' table goes straight into Final, so it appears even when
                                    ' GetMicrobiology returns no rows. Everything else is built in
                                    ' stringbuilderobj and needs at least one row.
                                    Final = Final & NIXString(currentrownum)
                                    dtMicroBiology = objHospitalBLL.GetMicrobiology(CStr(_ds(i)("BMC_SLNO")), _ds(i)("BMC_CNT").ToString)
                                    Final = Final & "<table class='SubText' style='height: 15px;'><tr>"
                                    Final = Final & "<td>" & "Test : <b>" + _ds(i)("PDC_PRINT").ToString + "</b></td>"
                                    Final = Final & "<td></td>"
                                    Final = Final & "</tr></table><br>"
                                    stringbuilderobj.Clear()

                                    If (dtMicroBiology.Rows.Count > 0) Then
                                        stringbuilderobj.Append(Categorize(header, _pgname, _ds(i)("PGC_DESC"), _ds(i)("BMD_DATE"), _ds(i)("PDC_PRINT")))


                                        ' The first row supplies the sample-level fields. Its
                                        ' collection date is printed as stored, without
                                        ' GetDateString.
                                        stringbuilderobj.Append("<div class='ReportHeader'>Investigation:</div>" & dtMicroBiology.Rows(0)("MIC_DESC") & "<br />")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Date:</div>" & dtMicroBiology.Rows(0)("BMD_COLL") & "<br />")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Specimen:</div>" & dtMicroBiology.Rows(0)("SMC_DESC") & "<br />")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Specimen Type:</div>" & dtMicroBiology.Rows(0)("MRC_FLUIDTYPE") & "<br />")
                                        ' The smear and culture lines appear only when those
                                        ' columns are non-null.
                                        If Not IsDBNull(dtMicroBiology.Rows(0)("MRC_SMEAR")) Then
                                            stringbuilderobj.Append("<div class='ReportHeader'>Smear/Deposit:</div>" & dtMicroBiology.Rows(0)("MRC_SMEAR") & "<br />")
                                        End If
                                        If Not IsDBNull(dtMicroBiology.Rows(0)("MRC_CULTUREREPORT")) Then
                                            stringbuilderobj.Append("<div class='ReportHeader'>Culture Report:</div>" & dtMicroBiology.Rows(0)("MRC_CULTUREREPORT") & "<br />")
                                        End If

                                        stringbuilderobj.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                        stringbuilderobj.Append("<tr><td class='TableHead'>Organism Isolated: </td><td class='TableHead'>Growth/Colony/ml:</td><tr/>")
                                        ' Each organism line from 1 to 4 appears when either the
                                        ' organism or its growth column is non-null, so a growth
                                        ' figure can show next to an empty organism name.
                                        If Not IsDBNull(dtMicroBiology.Rows(0)("ORC_DESC1")) Or Not IsDBNull(dtMicroBiology.Rows(0)("GRC_DESC1")) Then
                                            stringbuilderobj.Append("<tr><td class='TableData'>" & "1." & dtMicroBiology.Rows(0)("ORC_DESC1") & " </td><td class='TableData'>" & "1." & dtMicroBiology.Rows(0)("GRC_DESC1") & "</td><tr/>")
                                        End If
                                        If Not IsDBNull(dtMicroBiology.Rows(0)("ORC_DESC2")) Or Not IsDBNull(dtMicroBiology.Rows(0)("GRC_DESC2")) Then
                                            stringbuilderobj.Append("<tr><td class='TableData'>" & "2." & dtMicroBiology.Rows(0)("ORC_DESC2") & " </td><td class='TableData'>" & "2." & dtMicroBiology.Rows(0)("GRC_DESC2") & "</td><tr/>")
                                        End If

                                        If Not IsDBNull(dtMicroBiology.Rows(0)("ORC_DESC3")) Or Not IsDBNull(dtMicroBiology.Rows(0)("GRC_DESC3")) Then
                                            stringbuilderobj.Append("<tr><td class='TableData'>" & "3." & dtMicroBiology.Rows(0)("ORC_DESC3") & " </td><td class='TableData'>" & "3." & dtMicroBiology.Rows(0)("GRC_DESC3") & "</td><tr/>")
                                        End If

                                        If Not IsDBNull(dtMicroBiology.Rows(0)("ORC_DESC4")) Or Not IsDBNull(dtMicroBiology.Rows(0)("GRC_DESC4")) Then
                                            stringbuilderobj.Append("<tr><td class='TableData'>" & "4." & dtMicroBiology.Rows(0)("ORC_DESC4") & " </td><td class='TableData'>" & "4." & dtMicroBiology.Rows(0)("GRC_DESC4") & "</td><tr/>")
                                        End If
                                        stringbuilderobj.Append("</tbody></table>")
                                        stringbuilderobj.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>" & "ANTIBIOTIC SENSITIVITY" & "</b></h4>")
                                        stringbuilderobj.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                        stringbuilderobj.Append("<tr><td class='TableHead' width='40%'><b>Antibiotics</b></td><td class='TableHead' colspan='4' width='40%' align='left'><b>Sensitivity</b></td><td class='TableHead' width='20%'><b>Min. Zone</b></td></tr>")
                                    End If
                                    ' One sensitivity row is written per returned row, with four
                                    ' columns MRC_SEN1 to MRC_SEN4 plus ANC_MINIMUM. With no rows
                                    ' the loop runs zero times, and the header and closing tags
                                    ' are guarded by the same row count.
                                    For j = 0 To dtMicroBiology.Rows.Count - 1


                                        stringbuilderobj.Append("<tr><td class='TableData'>" & dtMicroBiology.Rows(j)("ANC_DESC") & " </td><td class='TableData'>" & dtMicroBiology.Rows(j)("MRC_SEN1") & "</td>")
                                        stringbuilderobj.Append("<td class='TableData'>" & dtMicroBiology.Rows(j)("MRC_SEN2") & "</td><td class='TableData'>" & dtMicroBiology.Rows(j)("MRC_SEN3") & "</td>")
                                        stringbuilderobj.Append("<td class='TableData'>" & dtMicroBiology.Rows(j)("MRC_SEN4") & "</td><td class='TableData'>" & dtMicroBiology.Rows(j)("ANC_MINIMUM") & "</td></tr>")



                                    Next

                                    If (dtMicroBiology.Rows.Count > 0) Then
                                        stringbuilderobj.Append("</tbody></table>")
                                        stringbuilderobj.Append("<span style='color:red'>*</span><span> S - Sensitive R - Resistant I - Intermediate MS - Moderately sensitive<span><br />")


                                    End If
                                    Final = Final & stringbuilderobj.ToString
                                ' This is the glucose tolerance block. The first row gives the
                                ' sample date through GetDateString and the time in invariant
                                ' 12-hour form; for example, 09:15:00 gives 09:15:00 AM.
                                Case "G"
                                    Final = Final & NIXString(currentrownum)
                                    glucoseTolerance = objHospitalBLL.GetGlucoseToleranceTest(CStr(_ds(i)("BMC_SLNO")), _ds(i)("BMC_CNT").ToString)
                                    stringbuilderobj.Clear()
                                    If (glucoseTolerance.Rows.Count > 0) Then
                                        stringbuilderobj.Append(Categorize(header, _pgname, _ds(i)("PGC_DESC"), _ds(i)("BMD_DATE"), _ds(i)("PDC_PRINT")))
                                        newDate = CDate(glucoseTolerance.Rows(0)("BMD_COLL"))
                                        strCollTime = newDate.ToString("hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)
                                        stringbuilderobj.Append("<div class='ReportHeader'>Sample Date:</div>" & _gfun.GetDateString(CDate(glucoseTolerance.Rows(0)("BMD_COLL")), "dd/MM/yyyy") & "<br />")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Time:</div>" & strCollTime & "<br />")

                                        stringbuilderobj.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>" & "GTT Report" & "</b></h4>")

                                        stringbuilderobj.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                        stringbuilderobj.Append("<tr><td class='' width='30%'> </td>")
                                        stringbuilderobj.Append("<td class='' colspan='2' width='10%' align='center'>Blood Glouse</td>")
                                        stringbuilderobj.Append("<td class=''  width='10%' align='center'></td>")
                                        stringbuilderobj.Append("<td class='' colspan='2' width='10%' align='center'>Urine Glouse</td></tr>")
                                        stringbuilderobj.Append("<tr><td class='TableHead' > Test</td>")
                                        stringbuilderobj.Append("<td class='TableHead'  align='right'>Result</td>")
                                        stringbuilderobj.Append("<td class='TableHead'  align='left'>Unit</td>")
                                        stringbuilderobj.Append("<td class='TableHead'  align='center'>Normal</td>")
                                        stringbuilderobj.Append("<td class='TableHead' align='right'>Result</td></td>")
                                        stringbuilderobj.Append("<td class='TableHead' align='left'>Unit</td></tr>")
                                    End If
                                    ' Each returned row is one stage, showing the blood result,
                                    ' unit and normal value, then the urine result and unit. Rows
                                    ' are written even when no header was written, but this can
                                    ' only happen when there are no rows.
                                    For j = 0 To glucoseTolerance.Rows.Count - 1
                                        stringbuilderobj.Append("<tr><td class='TableData'>" & glucoseTolerance.Rows(j)("gtc_desc") & " </td>")
                                        stringbuilderobj.Append("<td class='TableData' align='right'>" & glucoseTolerance.Rows(j)("GTC_FAST") & "</td><td class='TableData' align='left'>" & glucoseTolerance.Rows(j)("GTC_UNIT") & "</td>")
                                        stringbuilderobj.Append("<td class='TableData' align='center'>" & glucoseTolerance.Rows(j)("GTC_NORMAL") & "</td><td class='TableData' align='right'>" & glucoseTolerance.Rows(j)("GTC_URINE") & "</td>")
                                        stringbuilderobj.Append("<td class='TableData' align='left'>" & glucoseTolerance.Rows(j)("gtc_urunit") & "</td></tr>")

                                    Next

                                    Final = Final & stringbuilderobj.ToString
                                ' This is the differential count block. Each returned record gives
                                ' one row of ten cell counts in fixed column order. The header and
                                ' closing tags are written only when there are records.
                                Case "D"    'Differential count
                                    Final = Final & NIXString(currentrownum)
                                    dtDifferentialCount = objHospitalBLL.GetDifferentialCountResult(CStr(_ds(i)("BMC_SLNO")), _ds(i)("BMC_CNT").ToString)

                                    stringbuilderobj.Clear()
                                    If dtDifferentialCount.Rows.Count > 0 Then

                                        stringbuilderobj.Append(Categorize(header, _pgname, _ds(i)("PGC_DESC"), _ds(i)("BMD_DATE"), _ds(i)("PDC_PRINT")))
                                        stringbuilderobj.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                        stringbuilderobj.Append("<tr><td class='TableHead' width='10%'  align='right'>Neutro</td>")
                                        stringbuilderobj.Append("<td class='TableHead'  width='10%' align='right'>Lymph</td>")
                                        stringbuilderobj.Append("<td class='TableHead'  width='10%' align='right'>Eosin</td>")
                                        stringbuilderobj.Append("<td class='TableHead'  width='10%' align='right'>Mono</td>")
                                        stringbuilderobj.Append("<td class='TableHead'  width='10%' align='right'>Baso</td>")
                                        stringbuilderobj.Append("<td class='TableHead'  width='10%' align='right'>Blast</td>")
                                        stringbuilderobj.Append("<td class='TableHead'  width='10%' align='right'>P.Myelo</td>")
                                        stringbuilderobj.Append("<td class='TableHead'  width='10%' align='right'>Myelo</td>")
                                        stringbuilderobj.Append("<td class='TableHead'  width='10%' align='right'>Mmyelo</td>")
                                        stringbuilderobj.Append("<td class='TableHead'  width='10%' align='left'>Others</td></tr>")
                                    End If

                                    For j = 0 To dtDifferentialCount.Rows.Count - 1
                                        stringbuilderobj.Append("<tr><td class='TableData' align='right'>" & dtDifferentialCount.Rows(j)("dcc_neutro") & " </td>")
                                        stringbuilderobj.Append("<td class='TableData' align='right'>" & dtDifferentialCount.Rows(j)("dcc_lymph") & "</td>")
                                        stringbuilderobj.Append("<td class='TableData' align='right'>" & dtDifferentialCount.Rows(j)("dcc_eosin") & "</td>")
                                        stringbuilderobj.Append("<td class='TableData' align='right'>" & dtDifferentialCount.Rows(j)("dcc_mono") & "</td>")
                                        stringbuilderobj.Append("<td class='TableData' align='right'>" & dtDifferentialCount.Rows(j)("dcc_baso") & "</td>")
                                        stringbuilderobj.Append("<td class='TableData' align='right'>" & dtDifferentialCount.Rows(j)("dcc_blast") & "</td>")
                                        stringbuilderobj.Append("<td class='TableData' align='right'>" & dtDifferentialCount.Rows(j)("dcc_pmyelo") & "</td>")
                                        stringbuilderobj.Append("<td class='TableData' align='right'>" & dtDifferentialCount.Rows(j)("dcc_myelo") & "</td>")
                                        stringbuilderobj.Append("<td class='TableData' align='right'>" & dtDifferentialCount.Rows(j)("dcc_mmyelo") & "</td>")
                                        stringbuilderobj.Append("<td class='TableData' align='left'>" & dtDifferentialCount.Rows(j)("dcc_others") & "</td></tr>")
                                    Next
                                    If dtDifferentialCount.Rows.Count > 0 Then
                                        stringbuilderobj.Append("</tbody></table>")
                                    End If
                                    Final = Final & stringbuilderobj.ToString

                                ' The P block uses the same microbiology data as M and C but lists
                                ' the antibiotics taken, with dose and duration, one row per
                                ' returned row. It ends with the first row's MRC_OPINION.
                                Case "P"
                                    Final = Final & NIXString(currentrownum)
                                    dtMicroBiology = objHospitalBLL.GetMicrobiology(CStr(_ds(i)("BMC_SLNO")), _ds(i)("BMC_CNT").ToString)
                                    stringbuilderobj.Clear()
                                    If (dtMicroBiology.Rows.Count > 0) Then
                                        stringbuilderobj.Append(Categorize(header, _pgname, _ds(i)("PGC_DESC"), _ds(i)("BMD_DATE"), _ds(i)("PDC_PRINT")))
                                        stringbuilderobj.Append("<div class='ReportHeader'>Investigation:</div>" & dtMicroBiology.Rows(0)("MIC_DESC") & "<br />")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Specimen:</div>" & dtMicroBiology.Rows(0)("SMC_DESC") & "<br />")

                                        stringbuilderobj.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>" & "ANTIBIOTIC SENSITIVITY" & "</b></h4>")
                                        stringbuilderobj.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                        stringbuilderobj.Append("<tr><td class='TableHead' width='10%'>Antibiotics Taken </td><td class='TableHead' width='40%'>Antibiotics </td><td class='TableHead'  width='20%' align='right'>Doze</td><td class='TableHead' align='right' width='20%'>Duration</td></tr>")
                                    End If
                                    For j = 0 To dtMicroBiology.Rows.Count - 1
                                        stringbuilderobj.Append("<tr><td class='TableData'>" & dtMicroBiology.Rows(j)("MRC_ANTITAKEN") & " </td><td class='TableData'>" & dtMicroBiology.Rows(j)("ANC_DESC") & "</td>")
                                        stringbuilderobj.Append("<td class='TableData' align='right'>" & dtMicroBiology.Rows(j)("DOZE") & "</td><td class='TableData'align='right' >" & dtMicroBiology.Rows(j)("DURATION") & "</td></tr>")

                                    Next

                                    If (dtMicroBiology.Rows.Count > 0) Then
                                        stringbuilderobj.Append("</tbody></table>")
                                        stringbuilderobj.Append("<span style='color:red'>*</span><span> S - Sensitive R - Resistant I - Intermediate MS - Moderately sensitive<span><br />")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Opinion:</div>" & dtMicroBiology.Rows(0)("MRC_OPINION") & "<br>")
                                    End If
                                    Final = Final & stringbuilderobj.ToString
                                Case "L"
                                    Final = Final & NIXString(currentrownum)
                                    dtMicroBiology = objHospitalBLL.GetMicrobiology(CStr(_ds(i)("BMC_SLNO")), _ds(i)("BMC_CNT").ToString)
                                    stringbuilderobj.Clear()
                                    If (dtMicroBiology.Rows.Count > 0) Then
                                        stringbuilderobj.Append(Categorize(header, _pgname, _ds(i)("PGC_DESC"), _ds(i)("BMD_DATE"), _ds(i)("PDC_PRINT")))
                                        stringbuilderobj.Append("<div class='ReportHeader'>Investigation:</div>" & dtMicroBiology.Rows(0)("MIC_DESC") & "<br />")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Specimen:</div>" & dtMicroBiology.Rows(0)("SMC_DESC") & "<br />")

                                        stringbuilderobj.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                        stringbuilderobj.Append("<tr><td class='TableHead'>Organism Isolated: </td><td class='TableHead'>Growth/Colony/ml:</td><tr/>")

                                        stringbuilderobj.Append("<tr><td class='TableData'>" & "1." & dtMicroBiology.Rows(0)("ORC_DESC1") & " </td><td class='TableData'>" & "1." & dtMicroBiology.Rows(0)("GRC_DESC1") & "</td><tr/>")
                                        stringbuilderobj.Append("<tr><td class='TableData'>" & "2." & dtMicroBiology.Rows(0)("ORC_DESC2") & " </td><td class='TableData'>" & "2." & dtMicroBiology.Rows(0)("GRC_DESC2") & "</td><tr/>")

                                        stringbuilderobj.Append("<tr><td class='TableData'>" & "3." & dtMicroBiology.Rows(0)("ORC_DESC3") & " </td><td class='TableData'>" & "3." & dtMicroBiology.Rows(0)("GRC_DESC3") & "</td><tr/>")

                                        stringbuilderobj.Append("<tr><td class='TableData'>" & "4." & dtMicroBiology.Rows(0)("ORC_DESC4") & " </td><td class='TableData'>" & "4." & dtMicroBiology.Rows(0)("GRC_DESC4") & "</td><tr/>")

                                        stringbuilderobj.Append("</tbody></table>")
                                        stringbuilderobj.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>" & "ANTIBIOTIC SENSITIVITY" & "</b></h4>")
                                        stringbuilderobj.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                        stringbuilderobj.Append("<tr><td class='TableHead' width='40%'>Antibiotics </td><td class='TableHead' colspan='4' width='40%' align='center'>Sensitivity</td><td class='TableHead' width='20%'>Comments</td></tr>")
                                    End If
                                    For j = 0 To dtMicroBiology.Rows.Count - 1
                                        stringbuilderobj.Append("<tr><td class='TableData'>" & dtMicroBiology.Rows(j)("ANC_DESC") & " </td><td class='TableData'>" & dtMicroBiology.Rows(j)("MRC_SEN1") & "</td>")
                                        stringbuilderobj.Append("<td class='TableData'>" & dtMicroBiology.Rows(j)("MRC_SEN2") & "</td><td class='TableData'>" & dtMicroBiology.Rows(j)("MRC_SEN3") & "</td>")
                                        stringbuilderobj.Append("<td class='TableData'>" & dtMicroBiology.Rows(j)("MRC_SEN4") & "</td><td class='TableData'>" & dtMicroBiology.Rows(j)("MRC_OPINION") & "</td></tr>")

                                    Next

                                    If (dtMicroBiology.Rows.Count > 0) Then
                                        stringbuilderobj.Append("</tbody></table>")
                                        stringbuilderobj.Append("<span style='color:red'>*</span><span> S - Sensitive R - Resistant I - Intermediate MS - Moderately sensitive<span><br />")
                                    End If
                                    Final = Final & stringbuilderobj.ToString
                                ' This is the free-form block. The Test title goes straight into
                                ' Final, ahead of the Categorize output and the result text.
                                Case "F"
                                    Final = Final & NIXString(currentrownum)
                                    Final = Final & "<table class='SubText' style='height: 15px;'><tr>"
                                    Final = Final & "<td>" & "Test : <b>" + _ds(i)("PDC_PRINT").ToString + "</b></td>"
                                    Final = Final & "<td></td>"
                                    Final = Final & "</table></tr><br>"

                                    Dim FreeForm As String = String.Empty
                                    dtFreeForm = objHospitalBLL.GetFreeFormResult(CStr(_ds(i)("BMC_SLNO")), _ds(i)("BMC_CNT").ToString)
                                    stringbuilderobj.Clear()
                                    If (dtFreeForm.Rows.Count > 0) Then
                                        stringbuilderobj.Append(Categorize(header, _pgname, _ds(i)("PGC_DESC"), _ds(i)("BMD_DATE"), _ds(i)("PDC_PRINT")))
                                        ' Only the first returned row's FREEFORMRESULT is used. A
                                        ' null or blank value adds nothing after the Categorize
                                        ' output.
                                        FreeForm = If(IsDBNull(dtFreeForm.Rows(0)("FREEFORMRESULT")), "", dtFreeForm.Rows(0)("FREEFORMRESULT"))
                                        If (FreeForm.Trim() <> "") Then
                                            ' Each stored <br /> becomes a carriage return so
                                            ' NL2BR can turn it back into a line break. Every
                                            ' other < and > is swapped for a placeholder token
                                            ' before NL2BR runs. & is only padded with spaces.
                                            FreeForm = FreeForm.Replace("<br />", vbCr) _
                                           .Replace("<", "@@^^@@@") _
                                           .Replace(">", "##^^###") _
                                           .Replace("&", " & ")

                                            FreeForm = NL2BR(FreeForm)
                                            ' After NL2BR, the placeholder tokens become &lt; and
                                            ' &gt;. Tags stored in the result therefore show as
                                            ' literal text, while whatever NL2BR produced is left
                                            ' as it is.
                                            stringbuilderobj.Append(FreeForm.Replace("@@^^@@@", "&lt;").Replace("##^^###", "&gt;"))
                                        End If
                                    End If
                                    Final = Final & stringbuilderobj.ToString
                                ' This is the formatted-form block. Every row returned by
                                ' GetFormatedFormResult, looked up by sample, count, pd_code and
                                ' tsc_pdcodesub, adds its own content to stringbuilderobj.
                                Case "R" 'Formatted form

                                    Final = Final & NIXString(currentrownum)
                                    Resultfile = String.Empty
                                    dtFormatedForm = objHospitalBLL.GetFormatedFormResult(CStr(_ds(i)("BMC_SLNO")), _ds(i)("BMC_CNT").ToString, _ds(i)("pd_code").ToString, _ds(i)("tsc_pdcodesub").ToString)

                                    stringbuilderobj.Clear()
                                    If (dtFormatedForm.Rows.Count > 0) Then
                                        stringbuilderobj.Append(Categorize(header, _pgname, _ds(i)("PGC_DESC"), _ds(i)("BMD_DATE"), _ds(i)("PDC_PRINT")))
                                        Dim k As Integer = 0
                                        For k = 0 To dtFormatedForm.Rows.Count - 1
                                            ' When tsc_resultinfile is Y, the content is read from
                                            ' tsc_resultfilePATH joined with a backslash to
                                            ' tsc_resultfilename. A missing file gives an empty
                                            ' result. When InHtmlData is Y, the content is passed
                                            ' through GetLabResultHtml; otherwise it goes through
                                            ' ConvertRtfToText. Empty content skips both calls.
                                            If (dtFormatedForm.Rows(k)("tsc_resultinfile") = "Y") Then
                                                If Not IsDBNull(dtFormatedForm.Rows(k)("tsc_resultfilename")) Then
                                                    FilePath = dtFormatedForm.Rows(k)("tsc_resultfilePATH") & "\" & dtFormatedForm.Rows(k)("tsc_resultfilename")

                                                    If File.Exists(FilePath) Then
                                                        Resultfile = File.ReadAllText(FilePath)
                                                    Else
                                                        Resultfile = ""
                                                    End If
                                                    If (dtFormatedForm.Rows(k)("InHtmlData") = "Y") Then
                                                        If Resultfile.Trim() <> "" Then
                                                            Resultfile = GetLabResultHtml(Resultfile, True)
                                                        End If


                                                    Else
                                                        If Resultfile.Trim() <> "" Then
                                                            Resultfile = ConvertRtfToText(Resultfile, True, True)
                                                        End If


                                                    End If
                                                End If
                                            Else
                                                ' Otherwise the content comes from the Scandata
                                                ' column and is converted the same way. After that
                                                ' the impression is added and NL2BR is applied;
                                                ' file-based content never passes through NL2BR.
                                                Resultfile = IIf(IsDBNull(dtFormatedForm.Rows(k)("Scandata")), "", dtFormatedForm.Rows(k)("Scandata"))

                                                If (dtFormatedForm.Rows(k)("InHtmlData") = "Y") Then
                                                    If Resultfile.Trim() <> "" Then
                                                        Resultfile = GetLabResultHtml(Resultfile, True)
                                                    End If
                                                Else
                                                    If Resultfile.Trim() <> "" Then
                                                        Resultfile = ConvertRtfToText(Resultfile, True, True)
                                                    End If
                                                End If
                                                If Not IsDBNull(dtFormatedForm.Rows(k)("impression")) Then
                                                    If (dtFormatedForm.Rows(k)("InHtmlData") = "Y") Then
                                                        ' An impression is appended as stored when
                                                        ' InHtmlData is Y.
                                                        Resultfile = Resultfile & "<br/> Impression:" & dtFormatedForm.Rows(k)("impression").ToString()
                                                    Else
                                                        ResultSummary = ""
                                                        If IsDBNull(dtFormatedForm.Rows(k)("impression")) Then
                                                            ResultSummary = ""
                                                        Else
                                                            ' An RTF impression is converted, its comment
                                                            ' markers are stripped, and it is rebuilt from its
                                                            ' style block and its body content. For example,
                                                            ' converted text "<style
                                                            ' type='t'>p{}</style><body>Normal</body>" gives
                                                            ' styletag "<style type='t'>p{}" and bodytag "
                                                            ' Normal", which are joined as "<style
                                                            ' type='t'>p{}</style> Normal". Both
                                                            ' <body>...</body> and <style type...</style> must
                                                            ' be present, because IndexOf returns -1 otherwise
                                                            ' and Substring then throws.
                                                            ResultSummary = ConvertRtfToText(CStr(dtFormatedForm.Rows(k)("impression")), True, True)
                                                            ResultSummary = ResultSummary.Replace("<!--", "")
                                                            ResultSummary = ResultSummary.Replace("-->", "")
                                                            startbodytag = "<body>"
                                                            start = ResultSummary.IndexOf(startbodytag)
                                                            last = ResultSummary.LastIndexOf("</body>")
                                                            lenght = last - start
                                                            bodytag = ResultSummary.Substring(start, lenght)
                                                            bodytag = bodytag.Replace(startbodytag, " ")

                                                            startstyletag = "<style type"
                                                            start = ResultSummary.IndexOf(startstyletag)
                                                            last = ResultSummary.LastIndexOf("</style>")
                                                            lenght = last - start
                                                            styletag = ResultSummary.Substring(start, lenght)
                                                            ResultSummary = styletag + "</style>" + bodytag

                                                            Resultfile = Resultfile & "<br/> & Impression:" & ResultSummary
                                                        End If
                                                    End If
                                                End If
                                                Resultfile = NL2BR(Resultfile)

                                            End If
                                            ' The interpretation is fetched for every
                                            ' formatted-form row, with "N" as the last argument.
                                            ' It goes through GetLabResultHtml with False and is
                                            ' placed between line breaks.
                                            dtInterPertation = New LabResultBLL().GetInterPretation(CStr(dtFormatedForm.Rows(k)("bmc_slno")), CStr(dtFormatedForm.Rows(k)("bmc_cnt")), CStr(dtFormatedForm.Rows(k)("pd_code")), CStr(dtFormatedForm.Rows(k)("pd_code")), "N"c, "Y"c, "N")
                                            If Not dtInterPertation Is Nothing Then
                                                If dtInterPertation.Rows.Count > 0 Then
                                                    If Not IsDBNull(dtInterPertation.Rows(0)("interepretation")) Then
                                                        Resultfile = Resultfile & "<br/> " & GetLabResultHtml(dtInterPertation.Rows(0)("interepretation").ToString(), False) & "<br/> "
                                                    End If

                                                End If
                                            End If
                                            ' Addendum entries are appended as stored, with a line
                                            ' break after each, whenever Tsc_Addendumentered is
                                            ' not N.
                                            If (dtFormatedForm.Rows(k)("Tsc_Addendumentered") <> "N") Then
                                                Resultfile = Resultfile & "<br/> Addendum:"
                                                addendumresultentry = objHospitalBLL.GetAddendumResultEntry(CStr(dtFormatedForm.Rows(k)("bmc_slno")), CStr(dtFormatedForm.Rows(k)("bmc_cnt")), CStr(dtFormatedForm.Rows(k)("pd_code")), CStr(dtFormatedForm.Rows(k)("tsc_pdcodesub")), "EMR")
                                                For k1 As Integer = 0 To addendumresultentry.Rows.Count - 1

                                                    Resultfile = Resultfile & addendumresultentry.Rows(k1)("Aec_Data") & "<br />"

                                                Next

                                            End If

                                            ' Each row's content is appended in turn, so a
                                            ' multi-row formatted result prints its rows one after
                                            ' another.
                                            stringbuilderobj.Append(Resultfile)
                                        Next
                                    End If

                                    Final = Final & stringbuilderobj.ToString
                                ' This is the stool block. Only the first returned row is shown,
                                ' as one table row of seven values under fixed headings.
                                Case "S"
                                    Final = Final & NIXString(currentrownum)
                                    Dim finalTab As String = String.Empty
                                    dtLabresultdetl = objHospitalBLL.GetStoolTestResult(CStr(_ds(i)("BMC_SLNO")), _ds(i)("BMC_CNT").ToString)
                                    stringbuilderobj.Clear()
                                    If (dtLabresultdetl.Rows.Count > 0) Then
                                        stringbuilderobj.Append(Categorize(header, _pgname, _ds(i)("PGC_DESC"), _ds(i)("BMD_DATE"), _ds(i)("PDC_PRINT")))
                                        finalTab += " <table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>"
                                        finalTab += "   <tr>"
                                        finalTab += "   <td width='14%' class='TableHead'>PusCells</td>"
                                        finalTab += "   <td width='14%' class='TableHead'>RBC</td>"
                                        finalTab += "   <td width='14%' class='TableHead'>OVA</td>"
                                        finalTab += "   <td width='14%' class='TableHead'>Cyst</td>"
                                        finalTab += "   <td width='14%' class='TableHead'>Truphozoite</td>"
                                        finalTab += "   <td width='14%' class='TableHead'>Others</td>"
                                        finalTab += "   <td class='TableHead'>OccultBlood</td>"
                                        finalTab += "   </tr>"
                                        finalTab += "   <tr>"
                                        finalTab = finalTab & "   <td width='14%' class='TableData'>" & dtLabresultdetl.Rows(0)("SRC_PUS") & "</td>"
                                        finalTab = finalTab & "   <td width='14%' class='TableData'>" & dtLabresultdetl.Rows(0)("SRC_RBC") & "</td>"
                                        finalTab = finalTab & "   <td width='14%' class='TableData'>" & dtLabresultdetl.Rows(0)("SRC_OVA") & "</td>"
                                        finalTab = finalTab & "   <td width='14%' class='TableData'>" & dtLabresultdetl.Rows(0)("SRC_CYST") & "</td>"
                                        finalTab = finalTab & "   <td width='14%' class='TableData'>" & dtLabresultdetl.Rows(0)("SRC_TRUPO") & "</td>"
                                        finalTab = finalTab & "   <td width='14%' class='TableData'>" & dtLabresultdetl.Rows(0)("SRC_OTHERS") & "</td>"
                                        finalTab = finalTab & "   <td class='TableData'>" & dtLabresultdetl.Rows(0)("SRC_OCCULT") & "</td>"
                                        finalTab += "   </tr></tbody>"
                                        finalTab += "</Table>"
                                        stringbuilderobj.Append(finalTab)

                                    End If
                                    Final = Final & stringbuilderobj.ToString
                                ' The Y type adds only the NIXString output. Its headings and
                                ' clearing div were already written above.
                                Case "Y"
                                    'Based On the Other Category is exists then its will rendered Other - Physiotherapy \  other type 
                                    Final = Final & NIXString(currentrownum)
                                ' This is the semen analysis block. All values come from the first
                                ' returned row and are laid out in four sections. finalTab is
                                ' reused and emptied between the tables.
                                Case "E"
                                    'Based On the Other Category is exists then its will rendered Other - Semen Analysis \  other type

                                    Final = Final & NIXString(currentrownum)

                                    Dim finalTab As String = String.Empty
                                    dtlist = objHospitalBLL.GetSemenAnalysis(CStr(_ds(i)("BMC_SLNO")), _ds(i)("BMC_CNT").ToString)
                                    stringbuilderobj.Clear()

                                    If (dtlist.Rows.Count > 0) Then
                                        stringbuilderobj.Append(Categorize(header, _pgname, _ds(i)("PGC_DESC"), _ds(i)("BMD_DATE"), _ds(i)("PDC_PRINT")))
                                        stringbuilderobj.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>Physical Examination</b></h4>")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Colour:</div>" & dtlist.Rows(0)("COLOUR") & "<br />")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Volume:</div>" & dtlist.Rows(0)("VOLUME") & "<br />")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Reaction:</div>" & dtlist.Rows(0)("REACTION") & "<br />")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Odour:</div>" & dtlist.Rows(0)("ODOUR") & "<br />")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Liquifaction:</div>" & dtlist.Rows(0)("LIQUIFICATION") & "<br />")
                                        stringbuilderobj.Append("<div class='ReportHeader'>Viscosity:</div>" & dtlist.Rows(0)("VISCOSITY") & "<br />")
                                        stringbuilderobj.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>Microscopic Examination</b></h4>")
                                        finalTab += " <table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>"
                                        finalTab += "   <tr>"
                                        finalTab += "   <td width='20%' class='TableHead' ></td>"
                                        finalTab += "   <td width='25%' class='TableHead' align='right'>First Hr.</td>"
                                        finalTab += "   <td width='25%' class='TableHead'align='right'>Second Hr.</td>"
                                        finalTab += "   </tr>"
                                        finalTab += "   <tr>"
                                        finalTab += "   <td width='20%' class='TableData'  >Actively Motile</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("ACT_MOTLE_FIRST") & "</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("ACT_MOTLE_SECOND") & "</td>"
                                        finalTab += "   </tr><tr>"
                                        finalTab += "   <td width='20%' class='TableData'  >Sluggishly Motile</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("SLUG_MOTLE_FIRST") & "</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("SLUG_MOTLE_SECOND") & "</td>"
                                        finalTab += "   </tr><tr>"
                                        finalTab += "   <td width='20%' class='TableData'  >Non-Motile</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("NON_MOTLE_FIRST") & "</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("NON_MOTLE_SECOND") & "</td>"
                                        finalTab += "   </tr></tbody>"
                                        finalTab += "</table>"
                                        stringbuilderobj.Append(finalTab)
                                        finalTab = ""
                                        stringbuilderobj.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>Sperm Morphology</b></h4>")
                                        ' In the morphology table, the sub-form rows (Oval, Round,
                                        ' Double) put their value in the third column, while the
                                        ' head and tail rows use the second column.
                                        finalTab += " <table class='TableData  TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>"
                                        finalTab += "   <tr>"
                                        finalTab += "   <td width='20%' class='TableHead' >Sperm Morphology</td>"
                                        finalTab += "   <td width='50%' class='TableHead' colspan='2' align='right'>Referencial Range</td>"
                                        finalTab += "   </tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData'  >Normal Forms</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' ></td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("NORMAL_FORMS") & "</td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData'  >Oval</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' ></td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' >" + dtlist.Rows(0)("SAC_OVAL").ToString() + "</td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData'  >Round</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' ></td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' >" + dtlist.Rows(0)("SAC_ROUND").ToString() + "</td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData'  >Abnormal Forms</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' ></td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("ABNORMAL_FORMS") & "</td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData'  >Double</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' ></td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' >" + dtlist.Rows(0)("SAC_DOUBLE").ToString() + "</td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData'  >Giant Head</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("GIANT_HEAD") & "</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData'  >Tapering</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' >" + dtlist.Rows(0)("SAC_TAPERING").ToString() + "</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData'  >Micro Head</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("MICRO_HEAD") & "</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData'  >Double Head</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("DOUBLE_HEAD") & "</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData'  >Rudimentary</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' >" + dtlist.Rows(0)("SAC_RUDIMENTARY").ToString() + "</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData'  >Long Neck</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("LONG_NECK") & "</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData'  >Long & Bifid Tail</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("LONG_BIFID_TAIL") & "</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' ></td>"
                                        finalTab += "   </tr></tbody>"
                                        finalTab += "</table>"
                                        stringbuilderobj.Append(finalTab)
                                        stringbuilderobj.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>General Microscopic Examination</b></h4>")
                                        finalTab = ""

                                        finalTab += " <table class='TableData  TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>"
                                        finalTab += "   <tr>"
                                        finalTab += "   <td width='20%' class='TableData'  >Pus Cells</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("PUS_CELLS") & "</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("PUC_CELLS_UNIT") & "</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("PUC_CELLS_NORMAL") & "</td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData' >RBCs</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("RBCS") & "</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("RBCS_UNIT") & "</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("RBCS_NORMAL") & "</td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData'  >Parasites</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("PARASITES") & "</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("PARASITES_UNIT") & "</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("PARASITES_NORMAL") & "</td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData'  >Epithelial Cells</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("EPITH_CELLS") & "</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("EPITH_CELLS_UNIT") & "</td>"
                                        ' EPITH_CELLS_NORMAL, APRX_SPERM_NORMAL and
                                        ' ABS_SPERM_NORMAL have < and > encoded, so a range such
                                        ' as "<5" shows literally. The other values go in as
                                        ' stored.
                                        finalTab += "   <td width='25%' class='TableData' align='right' >" + dtlist.Rows(0)("EPITH_CELLS_NORMAL").ToString().Replace("<", "&lt;").Replace(">", "&gt;") + "</td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData'  >Immature Cells</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("IMMATURE_CELLS") & "</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' ></td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData'  >Approx. Sperm Count</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("APPROX_SPERM") & "</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("APRX_SPERM_UNIT") & "</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' >" + dtlist.Rows(0)("APRX_SPERM_NORMAL").ToString().Replace("<", "&lt;").Replace(">", "&gt;") + "</td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData'  >Absolute Sperm Count</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("ABS_SPERM_COUNT") & "</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("ABS_SPERM_UNIT") & "</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' >" + dtlist.Rows(0)("ABS_SPERM_NORMAL").ToString().Replace("<", "&lt;").Replace(">", "&gt;") + "</td></tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData' >Fructose Estimation</td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("FRUCT_ESTIMATION") & "</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' ></td>"
                                        finalTab = finalTab & "   <td width='25%' class='TableData' align='right' >" & dtlist.Rows(0)("FRUCT_ESTIMATION_NORMAL") & "</td>"
                                        finalTab += "   </tr>"
                                        finalTab += "   <tr><td width='20%' class='TableData' >Sperm Agglutination</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' >" + dtlist.Rows(0)("SAC_SPERMAUG").ToString() + "</td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' ></td>"
                                        finalTab += "   <td width='25%' class='TableData' align='right' >" + dtlist.Rows(0)("SAC_SPERMAUGNORMAL").ToString() + "</td>"
                                        finalTab += "   </tr></tbody>"
                                        finalTab += "</table>"
                                        stringbuilderobj.Append(finalTab)
                                    End If
                                    Final = Final & stringbuilderobj.ToString
                                ' This is the urine microscopy block. Only the first returned row
                                ' is shown, with six counts and the remarks.
                                Case "U"
                                    Final = Final & NIXString(currentrownum)

                                    Dim urinefinalTab As String = String.Empty
                                    urinemicroresult = objHospitalBLL.GetUrineMicroResult(CStr(_ds(i)("BMC_SLNO")), _ds(i)("BMC_CNT").ToString)
                                    stringbuilderobj.Clear()


                                    If (urinemicroresult.Rows.Count > 0) Then
                                        stringbuilderobj.Append(Categorize(header, _pgname, _ds(i)("PGC_DESC"), _ds(i)("BMD_DATE"), _ds(i)("PDC_PRINT")))
                                        urinefinalTab += " <table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>"
                                        urinefinalTab += "   <tr>"
                                        urinefinalTab += "   <td width='15%' class='TableHead' align='right'>Pus Cells</td>"
                                        urinefinalTab += "   <td width='15%' class='TableHead'align='right'>RBC</td>"
                                        urinefinalTab += "   <td width='15%' class='TableHead'align='right'>Epith</td>"
                                        urinefinalTab += "   <td width='15%' class='TableHead'align='right'>Crystal</td>"
                                        urinefinalTab += "   <td width='15%' class='TableHead'align='right'>Cast</td>"
                                        urinefinalTab += "   <td width='15%' class='TableHead'align='right'>Parasite</td>"
                                        urinefinalTab += "   <td  class='TableHead'>Remarks</td>"
                                        urinefinalTab += "   </tr>"
                                        urinefinalTab += "   <tr>"
                                        urinefinalTab = urinefinalTab & "   <td width='15%' class='TableData' align='right' >" & urinemicroresult.Rows(0)("URC_PUS") & "</td>"
                                        urinefinalTab = urinefinalTab & "   <td width='15%' class='TableData' align='right' >" & urinemicroresult.Rows(0)("URC_RBC") & "</td>"
                                        urinefinalTab = urinefinalTab & "   <td width='15%' class='TableData' align='right' >" & urinemicroresult.Rows(0)("URC_EPITH") & "</td>"
                                        urinefinalTab = urinefinalTab & "   <td width='15%' class='TableData' align='right' >" & urinemicroresult.Rows(0)("URC_CRYSTAL") & "</td>"
                                        urinefinalTab = urinefinalTab & "   <td width='15%' class='TableData' align='right' >" & urinemicroresult.Rows(0)("URC_CAST") & "</td>"
                                        urinefinalTab = urinefinalTab & "   <td width='15%' class='TableData' align='right' >" & urinemicroresult.Rows(0)("URC_PARASITE") & "</td>"
                                        urinefinalTab = urinefinalTab & "   <td  class='TableData'>" & urinemicroresult.Rows(0)("remarks") & "</td>"
                                        urinefinalTab += "   </tr></tbody>"
                                        urinefinalTab += "</Table>"
                                        stringbuilderobj.Append(urinefinalTab)
                                    End If
                                    Final = Final & stringbuilderobj.ToString
                            End Select
                            ' header takes this row's group key, computed the same way as _pgname,
                            ' so the next row can tell whether it starts a new group. Rows of
                            ' unlisted types never reach this point and so never change it.
                            If Request("ViewType") = "G" Then
                                header = _ds(i)("PG_CODE")
                            ElseIf Request("ViewType") = "P" Then
                                header = _ds(i)("PD_CODE")
                            ElseIf Request("ViewType") = "D" Then
                                header = _gfun.GetDateString(CDate(_ds(i)("BMD_COLL")), "dd/MM/yyyy")
                            End If
                            ' The procedure code and report type are stored for the next
                            ' iteration. They drive the new-table, item-heading and Other-mode
                            ' heading checks.
                            _prevPdcode = _pdcode
                            _prevReptype = _ds(i)("PDC_REPTYPE").ToString()

                    End Select
                Next
            End If
        End If

        ' One more NIXString(currentrownum) is appended after the last row, mirroring the one
        ' written before each block. It also runs when nothing was found, with currentrownum still
        ' 0.
        Final = Final & NIXString(currentrownum)
        ' The legend explains both the P badge and the restricted icon, but it appears only if at
        ' least one provisional row was seen. Restricted icons on their own do not trigger it.
        If ShowLegendRow = True Then
            Final &= "<div id='DivLegend' style='text-align:Left;color: black;background-color: white;padding: 5px;float: left; '>"
            Final &= "<span style='display:inline-block;width:138px;background-color:rgb(215, 235, 250);padding: 4px 4px 6px 5px;border-left: 8px solid rgb(153, 198, 231);"
            Final &= "border-bottom-left-radius: 10px;border-right: 8px solid rgb(153, 198, 231);border-top-right-radius: 10px;'><span class='Provisional' title='Provisional Result'>P</span>- Provisional Result"
            Final &= "</span>"
            Final &= "<span style='display:inline-block;width:134px;padding: 1px 4px 6px 5px;;border-left: 8px solid rgb(153, 198, 231);border-bottom-left-radius: 10px;border-bottom: 1px solid rgb(153, 198, 231);"
            Final &= "border-top: 1px solid rgb(153, 198, 231);border-right: 1px solid rgb(153, 198, 231);border-right: 8px solid rgb(153, 198, 231);border-top-right-radius: 10px;'><img src='../img/hidden.png' alt='' />- Restricted Result"
            Final &= "</span>"
            Final &= "</div><br /><br /><br />"
        End If


        ' The same string is returned whether or not any rows were rendered. Only a date parse
        ' failure returns Nothing.
        Return Final

    End Function
#End Region

End Class
