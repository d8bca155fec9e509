#Region "NameSpaces"

Imports System.Data
Imports System.Data.SqlClient
Imports System.IO


Imports System.Web.HttpContext
Imports DevExpress.Web
Imports DevExpress.Web.Data

Imports Cylaza.Sysatro.PdfGenerator
Imports System.Drawing
Imports System.Drawing.Imaging
Imports DevExpress
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Services

Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Script.Services

Imports DevExpress.Web.ASPxGridView
Imports System.Web.UI.HtmlControls
Imports Newtonsoft.Json
Imports Newtonsoft.Json.JsonConvert
Imports Cylaza.Sysatro.CAS.Domain
Imports Microsoft.Office.Interop
Imports System.Text

Imports System.Xml.XPath
Imports System.Drawing.Drawing2D

Imports System.Web.Configuration
Imports System.Security.Cryptography

Imports SautinSoft


#End Region

Partial Public Class EMR_PrintPreview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' LoadAntenatalNotes fills PrintAreaDiv with a printable antenatal report for the patient in
    ''' request item PT_NO and the record in request item OPN_KEY. It reads html\Antenatal.html,
    ''' passes it to HospitalInformation and PatientDetails, and sets the heading. It then builds
    ''' one outer table holding up to three sections (previous pregnancies, antenatal courses,
    ''' antenatal notes) and puts that table in place of [Details]. Any exception is logged and
    ''' swallowed, and the print area is then left as it was.
    ''' </summary>
    Private Sub LoadAntenatalNotes()

        ' objCls supplies all three DataTables this method renders: previous pregnancies by
        ' patient number, the notes record by OPN_KEY, and course visits by the start key read
        ' from that record. Each result is checked for Nothing and for zero rows before its
        ' section is written, so an empty result simply drops that section.
        Dim objCls As New Cylaza.Sysatro.CAS.Domain.AntenatalBLL

        Dim dtData As New DataTable
        Dim dtValues As DataTable
        Dim strHTML As String = ""
        Dim sStringBuilder As StringBuilder
        Dim objGenFun As GenFunction
        Dim objSR As StreamReader
        Dim fileInfo As FileInfo
        Dim strAppPath As String
        Dim iCount As Integer
        Dim iStartOpnKey As Integer
        Dim strGender As String = ""
        Dim strScripts As String = ""
        Dim strDelAssess As String
        ' sStringBuilder collects all of the report markup. Its text only reaches the page through
        ' the [Details] replacement near the end, so anything appended after that replacement
        ' would not appear in the output.
        sStringBuilder = New StringBuilder()
        objGenFun = New GenFunction
        dtValues = New DataTable
        ' This opening text is appended before the Try block. It therefore sits at the very start
        ' of the [Details] substitution, ahead of the outer table built below, whichever sections
        ' end up being written.
        sStringBuilder.Append("<Table><tr>")

        Try

            ' spTitle receives plain text through InnerText, so the title is encoded rather than
            ' parsed as markup. It is set before any file or database work, so it still shows when
            ' a later step fails and the Catch block runs.
            spTitle.InnerText = "Antenatal Notes"
            ' Server.MapPath("~") resolves the application root on disk, and the template is
            ' expected in its html subfolder. The trailing backslash lets the file name be
            ' appended directly on the next line.
            strAppPath = Server.MapPath("~") & "\html\"

            fileInfo = New FileInfo(strAppPath & "Antenatal.html")
            ' OpenText opens the template for UTF-8 reading. A missing or unreadable file throws
            ' here, which drops straight to the Catch block, so neither the heading nor the
            ' details are rendered and PrintAreaDiv keeps its previous content.
            objSR = fileInfo.OpenText
            ' The whole template is decoded with HtmlDecode before any substitution, so
            ' entity-encoded text in the file becomes literal characters. The later Replace calls
            ' search this decoded text for the [Heading] and [Details] tokens.
            strHTML = Server.HtmlDecode(objSR.ReadToEnd)
            objSR.Close()

            ' The template string is handed to the shared helper here and to PatientDetails on the
            ' next line, before the heading and details are filled. Their return values are not
            ' used, so whatever they contribute to strHTML depends on how those methods take the
            ' string.
            objGenFun.HospitalInformation(strHTML)

            PatientDetails(strHTML)
            ' Replace swaps every occurrence of [Heading]. If the template lacks the token nothing
            ' changes and no error is raised. The printed heading reads Antenatal Summary while
            ' the page title above reads Antenatal Notes.
            strHTML = strHTML.Replace("[Heading]", "Antenatal Summary")

            ' The 0, the empty string and the two minimum dates are fixed arguments, so the
            ' patient number is the only criterion that varies. Request.Item searches the query
            ' string, form, cookies and server variables in turn. If PT_NO is in none of them it
            ' returns Nothing, ToString throws, and execution ends in the Catch block.
            dtData = objCls.LoadPrevPregnancyDetails(0, Request.Item("PT_NO").ToString, "", Date.MinValue, Date.MinValue)

            ' This outer table is the single container for every section. Each section adds a
            ' title row and then a row whose single cell holds its own nested table. The closing
            ' tag near the end is written even when every section is skipped.
            sStringBuilder.AppendLine("<table class='W100 LGShadow LGBorder' style='width:100%;'>")
            ' With no previous pregnancies, the whole section is omitted, including its title,
            ' rather than shown as an empty table.
            If dtData IsNot Nothing AndAlso dtData.Rows.Count > 0 Then

                sStringBuilder.AppendLine("<tr>")
                ' Section titles sit in their own row, offset 30% from the left. The same style is
                ' repeated for the Antenatal Courses and Antenatal Notes titles so that the three
                ' sections line up when printed.
                sStringBuilder.AppendLine("<td ><div  style='color:rgb(70, 2, 30); font-size: larger;font-weight: bold;margin-left:30%;'>Previous Pregnancies</div></td>")
                sStringBuilder.AppendLine("</tr>")
                sStringBuilder.AppendLine("<tr>")
                sStringBuilder.AppendLine("<td>")
                ' The nested table fills its outer cell at full width. The TableData class used
                ' here is also set on every data cell below, so a styling change to that class
                ' affects both the table and its cells.
                sStringBuilder.AppendLine("<table class='TableData LGBorder' style='width:100%;'>")
                sStringBuilder.AppendLine("<tr>")

                ' Header cells are ordinary td cells styled larger, not th. The ten headers must
                ' stay in the same order as the ten data cells written for each row below, or
                ' values will print under the wrong heading.
                sStringBuilder.AppendLine("<td style='color: rgb(2, 25, 7); font-size: larger;'>Sl.No</td>")
                sStringBuilder.AppendLine("<td style='color: rgb(2, 25, 7); font-size: larger;'> Year</td>")
                sStringBuilder.AppendLine("<td style='color: rgb(2, 25, 7); font-size: larger;'> Gender</td>")
                sStringBuilder.AppendLine("<td style='color: rgb(2, 25, 7); font-size: larger;'> Gest.age(weeks)</td>")
                sStringBuilder.AppendLine("<td style='color: rgb(2, 25, 7); font-size: larger;'> Birth wt.(kg)</td>")
                sStringBuilder.AppendLine("<td style='color: rgb(2, 25, 7); font-size: larger;'> Type of delivery</td>")
                sStringBuilder.AppendLine("<td style='color: rgb(2, 25, 7); font-size: larger;'> Place of birth</td>")
                sStringBuilder.AppendLine("<td style='color: rgb(2, 25, 7); font-size: larger;'> Duration</td>")
                sStringBuilder.AppendLine("<td style='color: rgb(2, 25, 7); font-size: larger;'> Current status</td>")
                sStringBuilder.AppendLine("<td style='color: rgb(2, 25, 7); font-size: larger;'> Comments</td>")


                sStringBuilder.AppendLine("</tr>")

                ' Serial numbers are generated here rather than read from the data. The first row
                ' returned prints 1 and the third prints 3, in whatever order the query returns
                ' the rows.
                iCount = 1

                For Each dr As DataRow In dtData.Rows

                    sStringBuilder.AppendLine("<tr>")

                    sStringBuilder.AppendLine("<td class='TableData'>" & iCount & "</td>")
                    ' Year and the columns after it are concatenated exactly as they come from the
                    ' row, with no null check and no formatting.
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("PP_YEAR") & "</td>")

                    ' Gender is stored as a single letter and expanded: F prints Female, M prints
                    ' Male, and a null prints an empty cell. The comparison is late-bound against
                    ' the object in the row, so it relies on the stored value comparing equal to a
                    ' one-letter string.
                    If (IsDBNull(dr("PP_GENDER")) = False) Then
                        If dr("PP_GENDER") = "F" Then
                            sStringBuilder.AppendLine("<td class='TableData'>Female</td>")
                        ElseIf dr("PP_GENDER") = "M" Then
                            sStringBuilder.AppendLine("<td class='TableData'>Male</td>")
                        End If
                    Else
                        sStringBuilder.AppendLine("<td class='TableData'></td>")
                    End If


                    ' Gestational age, birth weight and the columns that follow are written
                    ' without units. The units appear only in the column headers (weeks, kg), so
                    ' the data must already be in those units.
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("PP_GESTAGE") & "</td>")
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("PP_BIRTHWT") & "</td>")
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("PP_DELTYPE") & "</td>")
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("PP_BIRTHPLACE") & "</td>")
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("PP_DURATION") & "</td>")
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("PPC_CURRSTATUS") & "</td>")
                    ' Free-text comments pass through HtmlEncode, so characters such as < or &
                    ' display literally instead of breaking the surrounding table. The inline CSS
                    ' wraps long unbroken text inside the cell rather than widening the column.
                    sStringBuilder.AppendLine("<td class='TableData' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>" & Server.HtmlEncode(dr("PP_COMMENTS").ToString()) & "</td>")

                    sStringBuilder.AppendLine("</tr>")

                    ' Incremented after each row so that serial numbers stay consecutive across
                    ' the whole table.
                    iCount += 1

                Next
                ' Closes the nested pregnancy table, then the cell and row of the outer table that
                ' contain it. This keeps the outer table's structure intact before the next
                ' section begins.
                sStringBuilder.AppendLine("</table>")
                sStringBuilder.AppendLine("</td>")
                sStringBuilder.AppendLine("</tr>")
            End If
            ' Clear removes the rows of the pregnancy table once they have been rendered. The
            ' variable is then reassigned from the courses query.
            dtData.Clear()

            ' The notes record is fetched before the courses because its ANN_STARTOPNKEY decides
            ' which course visits to list. dtValues is also kept for the Antenatal Notes section
            ' further down. OPN_KEY is passed exactly as it comes from the request.
            dtValues = objCls.LoadAntenatalNotes(Request.Item("OPN_KEY"), "", "", Date.MinValue, Date.MinValue)
            If (dtValues IsNot Nothing AndAlso dtValues.Rows.Count > 0) Then
                ' Only the first row is read. IIf evaluates both of its branches, which does no
                ' harm here because neither branch throws. A null start key becomes 0. With no
                ' rows at all the variable also stays 0, the default for an Integer. For example,
                ' a stored key of 1520 gives iStartOpnKey = 1520.
                iStartOpnKey = CInt(IIf(IsDBNull(dtValues.Rows(0)("ANN_STARTOPNKEY")) = False, dtValues.Rows(0)("ANN_STARTOPNKEY"), 0))
            End If

            ' Course visits are looked up by the start key and the patient number. When there is
            ' no notes record, or its start key is null, the key passed is 0.
            dtData = objCls.LoadPrevCourseDetails(iStartOpnKey, Request.Item("PT_NO").ToString)
            If dtData IsNot Nothing AndAlso dtData.Rows.Count > 0 Then

                ' Same layout as the pregnancy section: a title row, then a row whose single cell
                ' holds the nested table of visits.
                sStringBuilder.AppendLine("<tr>")
                sStringBuilder.AppendLine("<td> <div  style='color:rgb(70, 2, 30); font-size: larger;font-weight: bold;margin-left:30%;margin-top:1%;'>Antenatal Courses</div></td>")
                sStringBuilder.AppendLine("</tr>")
                sStringBuilder.AppendLine("<tr>")
                sStringBuilder.AppendLine("<td>")
                sStringBuilder.AppendLine("<table class='TableData LGBorder' style='width:100%;'>")
                sStringBuilder.AppendLine("<tr>")

                ' There are seventeen header cells. Each must line up with the seventeen data
                ' cells written for every visit below, so adding or removing a column means
                ' changing both lists together.
                sStringBuilder.AppendLine("<td style='color:  rgb(2, 25, 7); font-size: larger;'>Sl.No</td>")
                sStringBuilder.AppendLine("<td style='color:  rgb(2, 25, 7); font-size: larger;'>Date</td>")
                sStringBuilder.AppendLine("<td style='color:  rgb(2, 25, 7); font-size: larger;'> Gest.age(U)</td>")
                sStringBuilder.AppendLine("<td style='color:  rgb(2, 25, 7); font-size: larger;'> Gest.age(D)</td>")
                sStringBuilder.AppendLine("<td style='color:  rgb(2, 25, 7); font-size: larger;'> Fundal Ht(cm)</td>")
                sStringBuilder.AppendLine("<td style='color:  rgb(2, 25, 7); font-size: larger;'> BP</td>")
                sStringBuilder.AppendLine("<td style='color:  rgb(2, 25, 7); font-size: larger;'> Urine Sug/Pro</td>")
                sStringBuilder.AppendLine("<td style='color:  rgb(2, 25, 7); font-size: larger;'> Hb(gm%)</td>")
                sStringBuilder.AppendLine("<td style='color:  rgb(2, 25, 7); font-size: larger;'> Presentation</td>")
                sStringBuilder.AppendLine("<td style='color:  rgb(2, 25, 7); font-size: larger;'> FHS</td>")
                sStringBuilder.AppendLine("<td style='color:  rgb(2, 25, 7); font-size: larger;'> Liquor status</td>")
                sStringBuilder.AppendLine("<td style='color:  rgb(2, 25, 7); font-size: larger;'> Odema.ft</td>")
                sStringBuilder.AppendLine("<td style='color:  rgb(2, 25, 7); font-size: larger;'> Return visit</td>")
                sStringBuilder.AppendLine("<td style='color:  rgb(2, 25, 7); font-size: larger;'> Signature</td>")
                sStringBuilder.AppendLine("<td style='color:  rgb(2, 25, 7); font-size: larger;'> High Risk</td>")
                sStringBuilder.AppendLine("<td style='color:  rgb(2, 25, 7); font-size: larger;'> Weight(Kg)</td>")
                sStringBuilder.AppendLine("<td style='color:  rgb(2, 25, 7);font-size: larger;'> Comments</td>")

                sStringBuilder.AppendLine("</tr>")

                For Each dr As DataRow In dtData.Rows

                    sStringBuilder.AppendLine("<tr>")
                    ' Unlike the pregnancy table, this serial number comes from the AC_SLNO
                    ' column. Numbering therefore follows whatever the data holds, including gaps
                    ' or repeats.
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("AC_SLNO") & "</td>")
                    ' AC_DATE is written with VB's default conversion of the stored value and no
                    ' explicit format. The History dates further down go through GetDateString
                    ' with a fixed pattern instead.
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("AC_DATE") & "</td>")
                    ' The two gestational age columns, headed U and D, come from AC_GESTAGEU and
                    ' AC_GESTAGE respectively. Both are centred, as is the signature column.
                    sStringBuilder.AppendLine("<td class='TableData' style='text-align:center;'>" & dr("AC_GESTAGEU") & "</td>")
                    sStringBuilder.AppendLine("<td class='TableData' style='text-align:center;'>" & dr("AC_GESTAGE") & "</td>")
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("AC_FUNDALHT") & "</td>")
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("AC_BP") & "</td>")
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("AC_URINESUG") & "</td>")
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("AC_HB") & "</td>")
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("AC_PRESENTN") & "</td>")
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("AC_FH") & "</td>")
                    ' Column names here mix the ACC_, AND_ and AC_ prefixes, and they must match
                    ' what LoadPrevCourseDetails returns. Indexing a DataRow by a column name that
                    ' is not present throws, which aborts the whole report through the Catch
                    ' block.
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("ACC_LIQUORSTATE") & "</td>")
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("AC_ODEMAFT") & "</td>")
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("AND_RETVISIT") & "</td>")
                    sStringBuilder.AppendLine("<td class='TableData' style='text-align:center;'>" & dr("AC_SIGN") & "</td>")
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("AC_HRISK") & "</td>")
                    sStringBuilder.AppendLine("<td class='TableData'>" & dr("AC_WEIGHT") & "</td>")
                    ' Only the comments cell in this row is passed through HtmlEncode. It uses the
                    ' same wrapping CSS as the pregnancy comments.
                    sStringBuilder.AppendLine("<td class='TableData' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>" & Server.HtmlEncode(dr("AC_COMM").ToString()) & "</td>")

                    sStringBuilder.AppendLine("</tr>")

                Next
                sStringBuilder.AppendLine("</table>")
                sStringBuilder.AppendLine("</td>")
                sStringBuilder.AppendLine("</tr>")
            End If
            ' Clears the course rows after rendering. dtValues is untouched and still holds the
            ' notes record used below.
            dtData.Clear()

            ' LMP gates the entire Antenatal Notes section. Without a notes row, or with a null
            ' LMP, none of History, Physical Exam, Pelvic Examination, Ultra Sound, the delivery
            ' assessment or Discussion Topics is printed, even if those columns hold data.
            If (dtValues IsNot Nothing AndAlso dtValues.Rows.Count > 0 AndAlso IsDBNull(dtValues.Rows(0)("LMP")) = False) Then


                sStringBuilder.AppendLine("<tr>")
                sStringBuilder.AppendLine("<td> <div  style='color:rgb(70, 2, 30); font-size: larger;font-weight: bold;margin-left:30%;margin-top:1%;'>Antenatal Notes</div></td>")
                sStringBuilder.AppendLine("</tr>")
                Dim drForValues As DataRow

                ' Only the first row of the notes result is rendered, and any further rows are
                ' ignored.
                drForValues = dtValues.Rows(0)
                sStringBuilder.AppendLine("<tr>")
                sStringBuilder.AppendLine("<td>")
                ' The notes table uses four columns, laid out as two label/value pairs per row.
                ' Rows with a single value use colspan 3 for that value so they still fill the
                ' width.
                sStringBuilder.AppendLine("<table  style='color:black;' class='W100 LGShadow LGBorder' id='tblAntenatal'>")
                sStringBuilder.AppendLine("<tr>")
                ' Sub-headings span all four columns in blue bold text. The same inline style is
                ' repeated for every later heading in this table.
                sStringBuilder.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>History</td>")
                sStringBuilder.AppendLine("</tr>")

                sStringBuilder.AppendLine("<tr>")

                sStringBuilder.AppendLine("<td style='width:18%;'>LMP</td>")
                ' LMP needs no DBNull check because the section gate above has already made sure
                ' it is present. CDate converts the stored object, and GetDateString is given the
                ' day-first pattern dd/MM/yyyy.
                sStringBuilder.AppendLine("<td  style='width:14%;'>: " & objGenFun.GetDateString(CDate(drForValues("LMP")), "dd/MM/yyyy") & "</td>")
                sStringBuilder.AppendLine("<td  style='width:16%;'>EDD by date</td>")
                ' The If operator evaluates only the branch it picks, so CDate is never applied to
                ' a DBNull, which would throw. A missing EDD prints as just the colon. IIf would
                ' not give this protection because it evaluates both arguments before choosing.
                sStringBuilder.AppendLine("<td>: " & If(IsDBNull(drForValues("EDD")) = False, objGenFun.GetDateString(CDate(drForValues("EDD")), "dd/MM/yyyy"), "") & "</td>")
                sStringBuilder.AppendLine("</tr>")
                sStringBuilder.AppendLine("<tr>")

                sStringBuilder.AppendLine("<td>US</td>")
                ' The ultrasound date and the revised EDD follow the same guarded conversion, so
                ' either may be missing without breaking the row.
                sStringBuilder.AppendLine("<td>: " & If(IsDBNull(drForValues("US")) = False, objGenFun.GetDateString(CDate(drForValues("US")), "dd/MM/yyyy"), "") & "</td>")
                sStringBuilder.AppendLine("<td>Revised EDD</td>")
                sStringBuilder.AppendLine("<td>: " & If(IsDBNull(drForValues("EDD_REVISED")) = False, objGenFun.GetDateString(CDate(drForValues("EDD_REVISED")), "dd/MM/yyyy"), "") & "</td>")
                sStringBuilder.AppendLine("</tr>")

                sStringBuilder.AppendLine("<tr>")
                sStringBuilder.AppendLine("<td>Menarche Year</td>")
                ' Menarche and marital years are written as stored, with no null check and no
                ' formatting.
                sStringBuilder.AppendLine("<td>: " & drForValues("ANN_MENARCH") & "</td>")
                sStringBuilder.AppendLine("<td>Marital Year</td>")
                sStringBuilder.AppendLine("<td>: " & drForValues("ANN_MARITAL") & "</td>")
                sStringBuilder.AppendLine("</tr>")

                ' Previous cycles gets its own full-width row, and only when LMP_CYCLE has a
                ' value.
                If IsDBNull(drForValues("LMP_CYCLE")) = False Then
                    sStringBuilder.AppendLine("<tr>")
                    sStringBuilder.AppendLine("<td>Previous cycles</td>")
                    sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("LMP_CYCLE") & "</td>")
                    sStringBuilder.AppendLine("</tr>")
                End If
                ' Gravida and Para share this row. The row tags are written regardless of the
                ' values, so if both are null an empty row appears, and if only one is null the
                ' row holds just the other pair.
                sStringBuilder.AppendLine("<tr>")


                If IsDBNull(drForValues("GRAVIDA")) = False Then
                    sStringBuilder.AppendLine("<td>Gravida</td>")
                    sStringBuilder.AppendLine("<td>: " & drForValues("GRAVIDA") & "</td>")

                End If


                ' DataRow looks up column names case-insensitively when there is a single match,
                ' so para here and bowels further down match the query's columns whatever their
                ' casing.
                If IsDBNull(drForValues("para")) = False Then

                    sStringBuilder.AppendLine("<td>Para</td>")
                    sStringBuilder.AppendLine("<td>: " & drForValues("para") & "</td>")
                End If
                sStringBuilder.AppendLine("</tr>")


                sStringBuilder.AppendLine("<tr>")
                ' Live births and abortions share a row in the same way. Only IsDBNull decides
                ' whether each is shown, so a stored 0 is still printed.
                If IsDBNull(drForValues("TOT_LIVE_BIRTH")) = False Then

                    sStringBuilder.AppendLine("<td>Total live births</td>")
                    sStringBuilder.AppendLine("<td>: " & drForValues("TOT_LIVE_BIRTH") & "</td>")
                End If

                If (IsDBNull(drForValues("TOT_ABORTION")) = False) Then

                    sStringBuilder.AppendLine("<td>Total abortions</td>")
                    sStringBuilder.AppendLine("<td>: " & drForValues("TOT_ABORTION") & " </td>")
                End If
                sStringBuilder.AppendLine("</tr>")


                sStringBuilder.AppendLine("<tr>")
                ' Ectopic and stillbirth totals also share one row under the same null-only rule.
                If (IsDBNull(drForValues("TOT_ECTOPIC")) = False) Then

                    sStringBuilder.AppendLine("<td>Total ectopic</td>")
                    sStringBuilder.AppendLine("<td>: " & drForValues("TOT_ECTOPIC") & "</td>")
                End If


                If (IsDBNull(drForValues("TOT_STILLBIRTH")) = False) Then

                    sStringBuilder.AppendLine("<td>Total stillbirths</td>")
                    sStringBuilder.AppendLine("<td>: " & drForValues("TOT_STILLBIRTH") & " </td>")
                End If

                sStringBuilder.AppendLine("</tr>")
                sStringBuilder.AppendLine("<tr>")
                ' Neonatal deaths print only when the value is non-null and non-zero. A stored 0
                ' is treated like a missing value and leaves this half of the row empty.
                If (IsDBNull(drForValues("TOT_NEONATAL_DEATH")) = False) Then

                    If drForValues("TOT_NEONATAL_DEATH") <> 0 Then
                        sStringBuilder.AppendLine("<td>Total neonatal deaths</td>")
                        sStringBuilder.AppendLine("<td>: " & drForValues("TOT_NEONATAL_DEATH") & "</td>")
                    End If
                End If

                ' Heaviest birth weight follows the same non-null, non-zero rule and has kg
                ' appended directly, so a stored 3.4 prints as ": 3.4kg".
                If (IsDBNull(drForValues("HEAVY_BIRTH_WEIGHT")) = False) Then
                    If (drForValues("HEAVY_BIRTH_WEIGHT") <> 0) Then

                        sStringBuilder.AppendLine("<td>Heaviest birth weight</td>")
                        sStringBuilder.AppendLine("<td>: " & drForValues("HEAVY_BIRTH_WEIGHT") & "kg</td>")
                    End If
                End If
                sStringBuilder.AppendLine("</tr>")

                sStringBuilder.AppendLine("<tr>")
                ' Total pregnancies and lowest birth weight use the same rule, so zero counts or
                ' weights are hidden rather than shown as 0.
                If (IsDBNull(drForValues("TOT_PREGNANCY")) = False) Then
                    If (drForValues("TOT_PREGNANCY") <> 0) Then
                        sStringBuilder.AppendLine("<td>Total pregnancies</td>")
                        sStringBuilder.AppendLine("<td>: " & drForValues("TOT_PREGNANCY") & "</td>")
                    End If

                End If


                If (IsDBNull(drForValues("LOW_BIRTH_WEIGHT")) = False) Then
                    If (drForValues("LOW_BIRTH_WEIGHT") <> 0) Then

                        sStringBuilder.AppendLine("<td>Lowest birth weight</td>")
                        sStringBuilder.AppendLine("<td>: " & drForValues("LOW_BIRTH_WEIGHT") & "kg</td>")
                    End If
                End If

                sStringBuilder.AppendLine("</tr>")
                ' Each of these history items, from anaemia through bleeding, prints in its own
                ' full-width row only when its column is non-null. The values are written as
                ' stored.
                If (IsDBNull(drForValues("ANC_AANEMIA")) = False) Then

                    sStringBuilder.AppendLine("<tr>")
                    sStringBuilder.AppendLine("<td>Aanemia</td>")
                    sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("ANC_AANEMIA") & "</td>")
                    sStringBuilder.AppendLine("</tr>")
                End If
                If (IsDBNull(drForValues("ANC_UTI")) = False) Then

                    sStringBuilder.AppendLine("<tr>")
                    sStringBuilder.AppendLine("<td>UTI</td>")
                    sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("ANC_UTI") & "</td>")
                    sStringBuilder.AppendLine("</tr>")
                End If

                If (IsDBNull(drForValues("ANC_TORCHINFEC")) = False) Then

                    sStringBuilder.AppendLine("<tr>")
                    sStringBuilder.AppendLine("<td>Torch Infections</td>")
                    sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("ANC_TORCHINFEC") & "</td>")
                    sStringBuilder.AppendLine("</tr>")
                End If
                If (IsDBNull(drForValues("ANC_OTHERS")) = False) Then

                    sStringBuilder.AppendLine("<tr>")
                    sStringBuilder.AppendLine("<td>Others</td>")
                    sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("ANC_OTHERS") & "</td>")
                    sStringBuilder.AppendLine("</tr>")
                End If

                If (IsDBNull(drForValues("MICTURITION")) = False) Then

                    sStringBuilder.AppendLine("<tr>")
                    sStringBuilder.AppendLine("<td>Micturition</td>")
                    sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("MICTURITION") & "</td>")
                    sStringBuilder.AppendLine("</tr>")
                End If

                If (IsDBNull(drForValues("bowels")) = False) Then

                    sStringBuilder.AppendLine("<tr>")
                    sStringBuilder.AppendLine("<td>bowels</td>")
                    sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("bowels") & "</td>")
                    sStringBuilder.AppendLine("</tr>")
                End If

                If (IsDBNull(drForValues("FLOW")) = False) Then

                    sStringBuilder.AppendLine("<tr>")
                    sStringBuilder.AppendLine("<td>Flow</td>")
                    sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("FLOW") & "</td>")
                    sStringBuilder.AppendLine("</tr>")
                End If
                If (IsDBNull(drForValues("DYMENO")) = False) Then

                    sStringBuilder.AppendLine("<tr>")
                    sStringBuilder.AppendLine("<td>Dymenorhoea</td>")
                    sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("DYMENO") & "</td>")
                    sStringBuilder.AppendLine("</tr>")
                End If
                ' The bleeding flags print Yes only for the exact value Y. Any other non-null
                ' value, such as N, prints No, and a null hides the row. PCB and PMB below use the
                ' same rule.
                If (IsDBNull(drForValues("IMB")) = False) Then

                    sStringBuilder.AppendLine("<tr>")
                    sStringBuilder.AppendLine("<td>Inter Menstrual Bleeding</td>")
                    If (drForValues("IMB") = "Y") Then
                        sStringBuilder.AppendLine("<td colspan='3'>: Yes</td>")
                    Else
                        sStringBuilder.AppendLine("<td colspan='3'>: No</td>")
                    End If
                    sStringBuilder.AppendLine("</tr>")
                End If
                If (IsDBNull(drForValues("PCB")) = False) Then

                    sStringBuilder.AppendLine("<tr>")
                    sStringBuilder.AppendLine("<td>Post Coital Bleeding</td>")
                    If (drForValues("PCB") = "Y") Then
                        sStringBuilder.AppendLine("<td colspan='3'>: Yes</td>")
                    Else
                        sStringBuilder.AppendLine("<td colspan='3'>: No</td>")
                    End If
                    sStringBuilder.AppendLine("</tr>")
                End If

                If (IsDBNull(drForValues("PMB")) = False) Then
                    sStringBuilder.AppendLine("<tr>")
                    sStringBuilder.AppendLine("<td>Post Menopausal Bleeding</td>")
                    If (drForValues("PMB") = "Y") Then
                        sStringBuilder.AppendLine("<td colspan='3'>: Yes</td>")
                    Else
                        sStringBuilder.AppendLine("<td colspan='3'>: No</td>")
                    End If
                    sStringBuilder.AppendLine("</tr>")

                End If


                ' bShowSection is reused as a gate for each section. It is reset to False, set
                ' True when any qualifying column is found, and then decides whether that
                ' section's heading and rows are written.
                Dim bShowSection As Boolean = False

                ' The Physical Exam heading is written unconditionally, so it appears even when
                ' every examination flag below is null or not Y.
                sStringBuilder.AppendLine("<tr>")
                sStringBuilder.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Physical Exam</td>")
                sStringBuilder.AppendLine("</tr>")
                ' The examination date is written with default conversion, unlike the History
                ' dates, which use GetDateString.
                If (IsDBNull(drForValues("AND_PHYEXAMDATE")) = False) Then
                    sStringBuilder.AppendLine("<tr>")
                    sStringBuilder.AppendLine("<td>Physical Examination Date</td>")
                    sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("AND_PHYEXAMDATE") & "</td>")
                    sStringBuilder.AppendLine("</tr>")
                End If

                ' Each examination area prints only when its flag is exactly Y, and its text comes
                ' from the matching _REM column passed through HtmlEncode. A null remark converts
                ' to an empty string through ToString, so a Y flag with no remark prints the label
                ' with a bare colon.
                If (IsDBNull(drForValues("PE_HEAD")) = False) Then
                    If (drForValues("PE_HEAD") = "Y") Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>head/Neck/Thyroid</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>:" & Server.HtmlEncode(drForValues("PE_HEAD_REM").ToString()) & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                End If

                If (IsDBNull(drForValues("PE_ENT")) = False) Then
                    If (drForValues("PE_ENT") = "Y") Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>ENT</td>")
                        sStringBuilder.AppendLine("<td colspan='3'> :" & Server.HtmlEncode(drForValues("PE_ENT_REM").ToString()) & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                End If

                If (IsDBNull(drForValues("PE_TEETH")) = False) Then
                    If (drForValues("PE_TEETH") = "Y") Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Teeth</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>:" & Server.HtmlEncode(drForValues("PE_TEETH_REM").ToString()) & "</td>")
                        sStringBuilder.AppendLine("</tr>")

                    End If
                End If

                If (IsDBNull(drForValues("PE_BREAST")) = False) Then
                    If (drForValues("PE_BREAST") = "Y") Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Breast/Nipple</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("PE_BREAST_REM").ToString()) & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                End If

                If (IsDBNull(drForValues("PE_RESP")) = False) Then
                    If (drForValues("PE_RESP") = "Y") Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Respiratory System</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>:" & Server.HtmlEncode(drForValues("PE_RESP_REM").ToString()) & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                End If

                If (IsDBNull(drForValues("PE_ABDOMEN")) = False) Then
                    If (drForValues("PE_ABDOMEN") = "Y") Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Abdomen</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("PE_ABDOMEN_REM").ToString()) & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                End If

                ' The PE_CYTOLOGY flag and remark print under the label CVS, so changing either
                ' the column name or the label means keeping that pairing.
                If (IsDBNull(drForValues("PE_CYTOLOGY")) = False) Then
                    If (drForValues("PE_CYTOLOGY") = "Y") Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>CVS</td>")
                        sStringBuilder.AppendLine("<td colspan='3'> :" & Server.HtmlEncode(drForValues("PE_CYTOLOGY_REM").ToString()) & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                End If

                If (IsDBNull(drForValues("PE_NEURO")) = False) Then
                    If (drForValues("PE_NEURO") = "Y") Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Neurology</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("PE_NEURO_REM").ToString()) & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If

                End If

                If (IsDBNull(drForValues("PE_HEART")) = False) Then
                    If (drForValues("PE_HEART") = "Y") Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Heart/Vascular</td>")
                        sStringBuilder.AppendLine("<td colspan='3'> :" & Server.HtmlEncode(drForValues("PE_HEART_REM").ToString()) & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                End If

                ' The Pelvic Examination heading row carries the class clsNewFormat. Like Physical
                ' Exam, it prints whether or not any pelvic item follows.
                sStringBuilder.AppendLine("<tr class='clsNewFormat'>")
                sStringBuilder.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Pelvic Examination</td>")
                sStringBuilder.AppendLine("</tr>")

                If (IsDBNull(drForValues("PE_PELVIS")) = False) Then
                    If (drForValues("PE_PELVIS") = "Y") Then
                        sStringBuilder.AppendLine("<tr>")
                        ' PE_PELVIS and its remark print under the label Vulva, and the remaining
                        ' pelvic items follow the same Y-flag rule.
                        sStringBuilder.AppendLine("<td>Vulva</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("PE_PELVIS_REM").ToString()) & "</td>")
                        sStringBuilder.AppendLine("</tr>")

                    End If
                End If

                If (IsDBNull(drForValues("PE_VAGINA")) = False) Then
                    If (drForValues("PE_VAGINA") = "Y") Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Vagina</td>")
                        sStringBuilder.AppendLine("<td colspan='3'> :" & Server.HtmlEncode(drForValues("PE_VAGINA_REM").ToString()) & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                End If

                If (IsDBNull(drForValues("PE_FORNICES")) = False) Then
                    If (drForValues("PE_FORNICES") = "Y") Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Fornices</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("PE_FORNICES_REM").ToString()) & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                End If

                If (IsDBNull(drForValues("PE_UTERUS")) = False) Then
                    If (drForValues("PE_UTERUS") = "Y") Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Uterus</td>")
                        sStringBuilder.AppendLine("<td colspan='3'> :" & Server.HtmlEncode(drForValues("PE_UTERUS_REM").ToString()) & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If

                End If

                If (IsDBNull(drForValues("PE_CERVIX")) = False) Then
                    If (drForValues("PE_CERVIX") = "Y") Then

                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Cervix</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>:" & Server.HtmlEncode(drForValues("PE_CERVIX_REM").ToString()) & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                End If

                If (IsDBNull(drForValues("PE_ADNEXA")) = False) Then
                    If (drForValues("PE_ADNEXA") = "Y") Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Adnexa</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>:" & Server.HtmlEncode(drForValues("PE_ADNEXA_REM").ToString()) & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                End If

                ' Ultra Sound is shown when any of the following columns is non-null. Unlike the
                ' Y-flag sections, any stored value counts, including zero or an empty string.
                bShowSection = False

                ' Ultra sound

                If (IsDBNull(drForValues("US_DATE")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_GESTAGE")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_AMNOFLUID")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_PRESENTATION")) = False) Then
                    bShowSection = True
                End If
                ' ANC_MATURITY, ANC_DOPPLER, ANC_RATIO and ANC_ECTOPIC carry a different prefix
                ' but belong to this same gate and are printed in this section.
                If (IsDBNull(drForValues("ANC_MATURITY")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_PLASANTA")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_BPD")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_FL")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_AC")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_EFW")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_CRL")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_PL")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_GS")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_YS")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_NT")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_HC")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_AFI")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_FH")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("ANC_DOPPLER")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("ANC_RATIO")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("ANC_ECTOPIC")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_COMMENTS")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("US_GENDER")) = False) Then
                    bShowSection = True
                End If

                ' Once the section is open, each ultrasound field still has its own null check, so
                ' only the filled fields get rows. The gate above and the checks here test the
                ' same set of columns, so a new field has to be added in both places.
                If (bShowSection = True) Then
                    sStringBuilder.AppendLine("<tr>")
                    sStringBuilder.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Ultra Sound</td>")
                    sStringBuilder.AppendLine("</tr>")

                    If (IsDBNull(drForValues("US_DATE")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Ultra Sound Date</td>")
                        ' The ultrasound date is written with default conversion and no fixed
                        ' pattern.
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_DATE") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If

                    If (IsDBNull(drForValues("US_GESTAGE")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Gest age</td>")
                        ' Gestational age combines three columns, with only US_GESTAGE checked,
                        ' and the text " Days" is always appended. For example, the values 20, W
                        ' and 3 produce ": 20 W 3 Days".
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_GESTAGE") & " " & drForValues("US_AGEDURATION") & " " & drForValues("US_GESTAGEDAYS") & " Days</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If

                    If (IsDBNull(drForValues("US_AMNOFLUID")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Amnotic fluid</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_AMNOFLUID") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If

                    If (IsDBNull(drForValues("US_PRESENTATION")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Presentations</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_PRESENTATION") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If

                    If (IsDBNull(drForValues("ANC_MATURITY")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Maturity</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("ANC_MATURITY") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                    ' The US_PLASANTA column prints under the label Placenta.
                    If (IsDBNull(drForValues("US_PLASANTA")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Placenta</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_PLASANTA") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                    If (IsDBNull(drForValues("US_BPD")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>BPD</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_BPD") & "</td>")
                        sStringBuilder.AppendLine("</tr>")

                    End If
                    If (IsDBNull(drForValues("US_FL")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>FL</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_FL") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                    If (IsDBNull(drForValues("US_AC")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>AC</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_AC") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                    If (IsDBNull(drForValues("US_EFW")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>EFW</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_EFW") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                    If (IsDBNull(drForValues("US_CRL")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>CRL</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_CRL") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                    If (IsDBNull(drForValues("US_PL")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>PL</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_PL") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                    If (IsDBNull(drForValues("US_GS")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>GS</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_GS") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                    If (IsDBNull(drForValues("US_YS")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>YS</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_YS") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                    If (IsDBNull(drForValues("US_NT")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>NT</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_NT") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                    If (IsDBNull(drForValues("US_HC")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>HC</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_HC") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                    If (IsDBNull(drForValues("US_AFI")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>AFI</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_AFI") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                    If (IsDBNull(drForValues("US_FH")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>FH</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_FH") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If

                    If (IsDBNull(drForValues("ANC_DOPPLER")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Doppler</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("ANC_DOPPLER") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If

                    If (IsDBNull(drForValues("ANC_RATIO")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Ratio's</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("ANC_RATIO") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If

                    If (IsDBNull(drForValues("ANC_ECTOPIC")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Ectopic</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("ANC_ECTOPIC") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If

                    If (IsDBNull(drForValues("US_COMMENTS")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Comments</td>")
                        ' The ultrasound comments are the only value in this section passed
                        ' through HtmlEncode.
                        sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("US_COMMENTS").ToString()) & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If

                    ' US_GENDER is printed as stored, unlike PP_GENDER in the pregnancy table,
                    ' which is expanded from a letter.
                    If (IsDBNull(drForValues("US_GENDER")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Gender Description</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("US_GENDER") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If

                End If

                ' Reset before the delivery assessment gate, which opens when any of these four
                ' columns is non-null.
                bShowSection = False

                If (IsDBNull(drForValues("DA_ASSESS")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("AND_PELVICASESDATE")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("DA_ANTENOTES")) = False) Then
                    bShowSection = True
                End If
                If (IsDBNull(drForValues("DA_GENETIC")) = False) Then
                    bShowSection = True
                End If

                If (bShowSection = True) Then

                    sStringBuilder.AppendLine("<tr>")
                    sStringBuilder.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>36 Weeks Delivery Assessment</td>")
                    sStringBuilder.AppendLine("</tr>")


                    If (IsDBNull(drForValues("DA_ASSESS")) = False) Then
                        ' strDelAssess is cleared each time so that text from an earlier
                        ' assignment cannot carry over.
                        strDelAssess = ""
                        sStringBuilder.AppendLine("<tr>")

                        sStringBuilder.AppendLine("<td>36-37 weeks delivery assessment</td>")

                        ' DA_ASSESS is a one-letter code: S prints Expect SVD, T prints Trial of
                        ' labour and E prints Elective-CS. Every other non-null value, such as R
                        ' or an empty string, falls through to Repeat-CS.
                        If (drForValues("DA_ASSESS") = "S") Then
                            strDelAssess = "Expect SVD"
                        ElseIf (drForValues("DA_ASSESS") = "T") Then
                            strDelAssess = "Trial of labour"
                        ElseIf (drForValues("DA_ASSESS") = "E") Then
                            strDelAssess = "Elective-CS"
                        Else
                            strDelAssess = "Repeat-CS"
                        End If

                        sStringBuilder.AppendLine("<td colspan='3'>: " & strDelAssess & "</td>")



                        sStringBuilder.AppendLine("</tr>")
                    End If

                    If (IsDBNull(drForValues("AND_PELVICASESDATE")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Pelvic assesssment date</td>")
                        ' The pelvic assessment date prints with default conversion, as the
                        ' examination and ultrasound dates do.
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("AND_PELVICASESDATE") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If

                    If (IsDBNull(drForValues("DA_ANTENOTES")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Antenatal Notes</td>")
                        ' The antenatal notes text is encoded, while the genetic counselling value
                        ' below is written as stored.
                        sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("DA_ANTENOTES").ToString()) & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                    If (IsDBNull(drForValues("DA_GENETIC")) = False) Then
                        sStringBuilder.AppendLine("<tr>")
                        sStringBuilder.AppendLine("<td>Genetic Counselling</td>")
                        sStringBuilder.AppendLine("<td colspan='3'>: " & drForValues("DA_GENETIC") & "</td>")
                        sStringBuilder.AppendLine("</tr>")
                    End If
                End If

                ' Discussion Topics opens only when at least one topic flag equals Y. Unlike the
                ' ultrasound gate, a non-null N does not count. For example, DT_SMOKE = N with
                ' DT_DIET = Y opens the section and prints only the Diet row.
                bShowSection = False

                If (IsDBNull(drForValues("DT_SMOKE")) = False) Then
                    If (drForValues("DT_SMOKE") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_ALCOHOL")) = False) Then
                    If (drForValues("DT_ALCOHOL") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_DRUG")) = False) Then
                    If (drForValues("DT_DRUG") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_WORKPLAN")) = False) Then
                    If (drForValues("DT_WORKPLAN") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_EXERCISE")) = False) Then
                    If (drForValues("DT_EXERCISE") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_COITUS")) = False) Then
                    If (drForValues("DT_COITUS") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_REST")) = False) Then
                    If (drForValues("DT_REST") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_TRAVEL")) = False) Then
                    If (drForValues("DT_TRAVEL") = "Y") Then
                        bShowSection = True
                    End If
                End If

                If (IsDBNull(drForValues("DT_PREMATURE")) = False) Then
                    If (drForValues("DT_PREMATURE") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_PREGNANCY")) = False) Then
                    If (drForValues("DT_PREGNANCY") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_PRENATAL")) = False) Then
                    If (drForValues("DT_PRENATAL") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_DENTAL")) = False) Then
                    If (drForValues("DT_DENTAL") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("ANC_RSKJVD")) = False) Then
                    If (drForValues("ANC_RSKJVD") = "Y") Then
                        bShowSection = True
                    End If
                End If

                If (IsDBNull(drForValues("DT_BREASTFEED")) = False) Then
                    If (drForValues("DT_BREASTFEED") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_NUTRITION")) = False) Then
                    If (drForValues("DT_NUTRITION") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_DIET")) = False) Then
                    If (drForValues("DT_DIET") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_BREASTCARE")) = False) Then
                    If (drForValues("DT_BREASTCARE") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_FMCOUNTS")) = False) Then
                    If (drForValues("DT_FMCOUNTS") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_PAINRELIEF")) = False) Then
                    If (drForValues("DT_PAINRELIEF") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_DELIVERYTYPE")) = False) Then
                    If (drForValues("DT_DELIVERYTYPE") = "Y") Then
                        bShowSection = True
                    End If
                End If

                If (IsDBNull(drForValues("DT_LABOURSUPP")) = False) Then
                    If (drForValues("DT_LABOURSUPP") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_EARLYDISCHARGE")) = False) Then
                    If (drForValues("DT_EARLYDISCHARGE") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_CIRCUM")) = False) Then
                    If (drForValues("DT_CIRCUM") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("DT_ROOM")) = False) Then
                    If (drForValues("DT_ROOM") = "Y") Then
                        bShowSection = True
                    End If
                End If
                If (IsDBNull(drForValues("ANC_DTOTHER")) = False) Then
                    If (drForValues("ANC_DTOTHER") = "Y") Then
                        bShowSection = True
                    End If
                End If

                ' Inside the section, each topic re-applies the same Y test used by the gate, so
                ' the heading never appears without at least one topic row under it.
                If (bShowSection = True) Then
                    sStringBuilder.AppendLine("<tr>")
                    sStringBuilder.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Discussion Topics</td>")
                    sStringBuilder.AppendLine("</tr>")

                    ' Each topic row pairs a flag column with a remark column named by adding REM.
                    ' The remark is encoded, and a null remark prints as an empty value after the
                    ' colon.
                    If (IsDBNull(drForValues("DT_SMOKE")) = False) Then
                        If (drForValues("DT_SMOKE") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Smoking</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("DT_SMOKEREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If

                    If (IsDBNull(drForValues("DT_ALCOHOL")) = False) Then
                        If (drForValues("DT_ALCOHOL") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Alcohol</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>:" & Server.HtmlEncode(drForValues("DT_ALCOHOLREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If
                    If (IsDBNull(drForValues("DT_DRUG")) = False) Then
                        If (drForValues("DT_DRUG") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Drug use</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("DT_DRUGREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If
                    If (IsDBNull(drForValues("DT_WORKPLAN")) = False) Then
                        If (drForValues("DT_WORKPLAN") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Work plan</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("DT_WORKPLANREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If
                    If (IsDBNull(drForValues("DT_EXERCISE")) = False) Then
                        If (drForValues("DT_EXERCISE") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Exercise</td>")
                            sStringBuilder.AppendLine("<td colspan='3'> :" & Server.HtmlEncode(drForValues("DT_EXERCISEREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If
                    If (IsDBNull(drForValues("DT_COITUS")) = False) Then
                        If (drForValues("DT_COITUS") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Coitus</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("DT_COITUSREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If
                    If (IsDBNull(drForValues("DT_REST")) = False) Then
                        If (drForValues("DT_REST") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Rest</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("DT_RESTREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If
                    If (IsDBNull(drForValues("DT_TRAVEL")) = False) Then
                        If (drForValues("DT_TRAVEL") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Travel</td>")
                            sStringBuilder.AppendLine("<td colspan='3'> :" & Server.HtmlEncode(drForValues("DT_TRAVELREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If
                    If (IsDBNull(drForValues("DT_PREMATURE")) = False) Then
                        If (drForValues("DT_PREMATURE") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Premature labour</td>")
                            sStringBuilder.AppendLine("<td colspan='3'> :" & Server.HtmlEncode(drForValues("DT_PREMATUREREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If
                    If (IsDBNull(drForValues("DT_PREGNANCY")) = False) Then
                        If (drForValues("DT_PREGNANCY") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Pregnancy Complications</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("DT_PREGNANCYREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If
                    If (IsDBNull(drForValues("DT_PRENATAL")) = False) Then
                        If (drForValues("DT_PRENATAL") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Prenatal classes</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("DT_PRENATALREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If
                    If (IsDBNull(drForValues("DT_DENTAL")) = False) Then
                        If (drForValues("DT_DENTAL") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Dental care</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("DT_DENTALREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If
                    ' ANC_RSKJVD and its remark ANC_RSKJVDREM print under the label Risk of IVD.
                    If (IsDBNull(drForValues("ANC_RSKJVD")) = False) Then
                        If (drForValues("ANC_RSKJVD") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Risk of IVD</td>")
                            sStringBuilder.AppendLine("<td colspan='3'> :" & Server.HtmlEncode(drForValues("ANC_RSKJVDREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If

                    If (IsDBNull(drForValues("DT_BREASTFEED")) = False) Then
                        If (drForValues("DT_BREASTFEED") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Breast feeding</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>:" & Server.HtmlEncode(drForValues("DT_BREASTFEEDREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If
                    If (IsDBNull(drForValues("DT_NUTRITION")) = False) Then
                        If (drForValues("DT_NUTRITION") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Nutrition</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("DT_NUTRITIONREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If
                    If (IsDBNull(drForValues("DT_DIET")) = False) Then
                        If (drForValues("DT_DIET") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Diet</td>")
                            sStringBuilder.AppendLine("<td colspan='3'> :" & Server.HtmlEncode(drForValues("DT_DIETREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If
                    If (IsDBNull(drForValues("DT_BREASTCARE")) = False) Then
                        If (drForValues("DT_BREASTCARE") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Breast care</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("DT_BREASTCAREREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If

                    If (IsDBNull(drForValues("DT_FMCOUNTS")) = False) Then
                        If (drForValues("DT_FMCOUNTS") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>FM Counts</td>")
                            sStringBuilder.AppendLine("<td colspan='3'> :" & Server.HtmlEncode(drForValues("DT_FMCOUNTSREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If

                    If (IsDBNull(drForValues("DT_PAINRELIEF")) = False) Then
                        If (drForValues("DT_PAINRELIEF") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Pain relief</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("DT_PAINRELIEFREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If

                    If (IsDBNull(drForValues("DT_DELIVERYTYPE")) = False) Then
                        If (drForValues("DT_DELIVERYTYPE") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Delivery type</td>")
                            sStringBuilder.AppendLine("<td colspan='3'> :" & Server.HtmlEncode(drForValues("DT_DELIVERYTYPEREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If

                    If (IsDBNull(drForValues("DT_LABOURSUPP")) = False) Then
                        If (drForValues("DT_LABOURSUPP") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Labour support</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("DT_LABOURSUPPREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If

                    If (IsDBNull(drForValues("DT_EARLYDISCHARGE")) = False) Then
                        If (drForValues("DT_EARLYDISCHARGE") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Early discharge</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("DT_EARLYDISCHARGEREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If
                    If (IsDBNull(drForValues("DT_CIRCUM")) = False) Then
                        If (drForValues("DT_CIRCUM") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Circumcision</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>:" & Server.HtmlEncode(drForValues("DT_CIRCUMREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If

                    If (IsDBNull(drForValues("DT_ROOM")) = False) Then
                        If (drForValues("DT_ROOM") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Room -in</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>: " & Server.HtmlEncode(drForValues("DT_ROOMREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If
                    ' The Others topic reads its flag from ANC_DTOTHER but its remark from
                    ' ANC_DTOTHERSREM, so the REM naming pairing described above does not hold
                    ' here by name.
                    If (IsDBNull(drForValues("ANC_DTOTHER")) = False) Then

                        If (drForValues("ANC_DTOTHER") = "Y") Then
                            sStringBuilder.AppendLine("<tr>")
                            sStringBuilder.AppendLine("<td>Others</td>")
                            sStringBuilder.AppendLine("<td colspan='3'>:" & Server.HtmlEncode(drForValues("ANC_DTOTHERSREM").ToString()) & "</td>")
                            sStringBuilder.AppendLine("</tr>")
                        End If
                    End If
                End If

                ' Closes the notes table, then the outer cell and row that contain it, matching
                ' the opening at the start of this section.
                sStringBuilder.AppendLine("</table>")
                sStringBuilder.AppendLine("</td>")
                sStringBuilder.AppendLine("</tr>")
            End If

            ' Closes the outer table opened before the pregnancy section. It is written whether or
            ' not any section was added.
            sStringBuilder.AppendLine("</table>")

            ' Every [Details] token in the template is replaced by the full builder text,
            ' including the opening appended before the Try.
            strHTML = strHTML.Replace("[Details]", sStringBuilder.ToString)

            ' InnerHtml takes the string as markup without encoding, so the built text is parsed
            ' as HTML, and only the fields passed through HtmlEncode above show literally. Because
            ' this is the last step, a failure anywhere earlier leaves the print area unset.
            PrintAreaDiv.InnerHtml = strHTML

        Catch ex As Exception
            ' The log entry records the current method name through reflection, the exception
            ' message and the raw request URL, and passes the exception object as well. The
            ' exception is not rethrown, so the page still renders with whatever title and content
            ' were set before the failure.
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message &
                                " Exception Path : " & Current.Request.RawUrl, ex)
        End Try


    End Sub

End Class
