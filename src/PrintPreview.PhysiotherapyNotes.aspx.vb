' Builds a printable physiotherapy note slip as HTML and places it in PrintAreaDiv. The
' PhysioResultSlip.html template is read from the site's html folder, and its bracketed
' placeholders are filled or blanked. One method renders a single note chosen by the PhysioCode,
' Resultdate and phycnt request values. The other renders every note for a patient between
' FromDate and ToDate, giving each note its own heading and table. Both methods run in the same
' order: template, hospital and patient header, reference doctor, details, diagnosis, treatment.
' If any step throws, the exception is logged and PrintAreaDiv is not assigned.
Imports System.Data
Imports Cylaza.Mediware.PdfGenerator
Imports System.Web
Imports System.Web.Mail

Imports Cylaza.Mediware.CAS.Domain

Imports System.IO
Imports System.Text

Partial Class EMR_PrintPreview
    Inherits System.Web.UI.Page

#Region "Physio Therapy"

    ''' <summary>
    ''' Renders one physiotherapy note. It reads PhysioCode, PT_NO, Resultdate, phycnt and
    ''' SessionDesc from the request. The finished HTML is written to PrintAreaDiv only if every
    ''' step before the final assignment succeeds.
    ''' </summary>
    Private Sub LoadPhysioTherapyResultPreview()

        Dim objDB As New Cylaza.Sysatro.CAS.Domain.PhysiotherapyBLL
        Dim dtTmp As New DataTable
        Dim objGen As New GenFunction
        Dim dtData As New DataTable
        Dim reqString As String = ""

        Dim physioDiagnosis As DataTable
        Dim physioRemark As DataTable
        Dim stream As StreamReader
        Dim html As String
        Dim sno As Integer
        Dim tmpDataDetails As String
        Dim tmpSession As String = ""
        Dim tmpCapDate As String = ""
        Dim strRefDoctor As String = ""
        Dim tmp As String = ""
        Dim strDetails As New StringBuilder
        ' Serial number for the Sl.No column, starting at 1 and increased once per detail row.
        sno = 1

        Dim dtConsult, dtdocname As DataTable
        Dim phyresultdate As Date
        Try
            ' Clears and hides the page title so that the print area carries only the slip's own
            ' heading.
            spTitle.InnerText = ""
            divtitle.Visible = False
            ' The template is resolved under the application root. After ReadToEnd it is
            ' HTML-decoded, so entity-encoded markup in the file becomes real markup before the
            ' placeholders are replaced.
            Dim path As String = Server.MapPath("~") & "\html\"
            Dim fs As New FileInfo(path & "PhysioResultSlip.html")
            stream = fs.OpenText

            html = Server.HtmlDecode(stream.ReadToEnd())
            stream.Close()

            ' Hospital and patient header fields are handled by these helpers, which receive the
            ' template text before any placeholder here is touched.
            Call objGen.HospitalInformation(html, "")

            Call PatientDetails(html)

            'get physio doc name 

            dtdocname = objDB.GetPhyDocName(Request("PhysioCode"), Request("PT_NO"))

            ' Both the caption and the value of the reference doctor are filled only when a row
            ' exists and its doc_name is not null. Every other path blanks both tokens so that no
            ' bracket text reaches the page.
            If Not (dtdocname Is Nothing) Then

                If dtdocname.Rows.Count > 0 Then

                    If Not IsDBNull(dtdocname.Rows(0)("doc_name")) Then

                        html = html.Replace("[CAPREFDOCTOR]", "Reference Doctor")
                        ' Only the first row is used. For example, doc_name "A" with DOC_QUAL "B"
                        ' gives ": Dr.A,B"; when DOC_QUAL is null the result is ": Dr.A".
                        strRefDoctor = ": Dr." & HttpUtility.HtmlEncode(dtdocname.Rows(0)("doc_name").ToString())
                        If Not IsDBNull(dtdocname.Rows(0)("DOC_QUAL")) Then
                            strRefDoctor = strRefDoctor & "," & HttpUtility.HtmlEncode(dtdocname.Rows(0)("DOC_QUAL").ToString())
                        End If
                        html = html.Replace("[REFDOCTOR]", strRefDoctor)

                    Else
                        html = html.Replace("[CAPREFDOCTOR]", String.Empty)
                        html = html.Replace("[REFDOCTOR]", String.Empty)
                    End If
                Else
                    html = html.Replace("[CAPREFDOCTOR]", String.Empty)
                    html = html.Replace("[REFDOCTOR]", String.Empty)


                End If
            Else
                html = html.Replace("[CAPREFDOCTOR]", String.Empty)
                html = html.Replace("[REFDOCTOR]", String.Empty)
            End If


            Dim phyresultdate1 As String = ""

            phyresultdate1 = ""
            ' When Resultdate is empty, phyresultdate keeps the Date default (1 January of year
            ' 1). That value is then used for the lookup and printed as the note date.
            If Request("Resultdate") <> "" Then
                ' The date is parsed with the day-first pattern dd/MM/yyyy, so "05/03/2024" means
                ' 5 March.
                objGen.ConvertToDate(Request("Resultdate"), phyresultdate, "dd/MM/yyyy")
            End If


            ' CType throws when PhysioCode is missing or not numeric. Control then goes to the
            ' Catch block, and the print area is left unset. The "rpt" argument is passed with
            ' every lookup in this file.
            dtData = objDB.LoadPhysioresult(CType(Request("PhysioCode"), Int32), phyresultdate, Request("phycnt"), "rpt")

            If dtData IsNot Nothing Then

                If (dtData.Rows.Count > 0) Then

                    ' The bordered table is built only when rows come back. With no rows,
                    ' strDetails stays empty and [Details] is replaced with nothing.
                    strDetails.AppendLine("<div style='border-style: double;'>")
                    strDetails.AppendLine("<table class='TableData' style='width:100%;'>")
                    strDetails.AppendLine("<tr>")
                    strDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger; width:1%; padding: 5px;'> Sl.No</td>")
                    strDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger; width:10%; padding: 5px;'>Procedure</td>")

                    strDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger; width:10%; padding: 5px;'> Machine</td>")
                    strDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger; width:35%; padding: 5px;'> Note</td>")
                    strDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger; width:35%; padding: 5px;'> Advice</td>")
                    strDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger; width:10%; padding: 5px;'> Physiotherapists</td>")

                    strDetails.AppendLine("</tr>")

                    For Each dr As DataRow In dtData.Rows

                        strDetails.AppendLine("<tr>")

                        strDetails.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;vertical-align: top; padding: 5px;'>" & sno & "</td>")

                        ' A null column produces an empty cell rather than skipping the cell, so
                        ' each row keeps six cells aligned under the six headers.
                        If Not IsDBNull(dr("Procedure")) Then

                            strDetails.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: top; padding: 5px;'>" & HttpUtility.HtmlEncode(dr("Procedure").ToString()) & "</td>")

                        Else
                            strDetails.AppendLine("<td class='TableData'></td>")
                        End If
                        If Not IsDBNull(dr("Machine")) Then


                            ' The value is encoded before it is split. This is harmless because
                            ' HtmlEncode leaves commas alone. Each comma-separated piece is
                            ' followed by a line break, so "A,B" renders as A and B on separate
                            ' lines.
                            Dim machine As String = HttpUtility.HtmlEncode(dr("Machine").ToString())
                            Dim tempMachine As String() = machine.Split(",")
                            Dim sb As New StringBuilder
                            If tempMachine.Length > 0 Then

                                For i As Integer = 0 To tempMachine.Count - 1

                                    sb.AppendLine(tempMachine(i))
                                    sb.AppendLine("<br />")
                                Next

                            End If

                            strDetails.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; vertical-align: top; padding: 5px;'>" & sb.ToString() & "</td>")

                        Else
                            strDetails.AppendLine("<td class='TableData'></td>")
                        End If


                        ' The Result column is shown under the "Note" header.
                        If Not IsDBNull(dr("Result")) Then

                            strDetails.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: top; padding: 5px;'>" & HttpUtility.HtmlEncode(dr("Result").ToString()) & "</td>")

                        Else
                            strDetails.AppendLine("<td class='TableData'></td>")
                        End If

                        If Not IsDBNull(dr("Advice")) Then

                            strDetails.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: top; padding: 5px;'>" & HttpUtility.HtmlEncode(dr("Advice").ToString()) & "</td>")

                        Else
                            strDetails.AppendLine("<td class='TableData'></td>")

                        End If
                        ' Physiotherapist names are split the same way as machines, giving one
                        ' name per line.
                        If Not IsDBNull(dr("DoctorName")) Then

                            Dim doctor As String = HttpUtility.HtmlEncode(dr("DoctorName").ToString())
                            Dim tempdoc As String() = doctor.Split(",")
                            Dim sb As New StringBuilder
                            If tempdoc.Length > 0 Then

                                For i As Integer = 0 To tempdoc.Count - 1

                                    sb.AppendLine(tempdoc(i))
                                    sb.AppendLine("<br />")
                                Next

                            End If

                            strDetails.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; vertical-align: top; padding: 5px;'>" & sb.ToString() & "</td>")

                        Else
                            strDetails.AppendLine("<td class='TableData'></td>")
                        End If

                        strDetails.AppendLine("</tr>")
                        sno = sno + 1

                    Next

                    strDetails.AppendLine("</tr>")
                    strDetails.AppendLine("</table>")
                    strDetails.AppendLine("</div>")
                End If
            End If

            ' strDetails is reused as scratch space after the table is inserted, so it is cleared
            ' before and after each placeholder it fills.
            html = html.Replace("[Details]", strDetails.ToString())
            strDetails.Clear()
            html = html.Replace("[capResultDate]", "Note Date")
            ' InvariantCulture keeps "/" as the separator whatever the server culture is. The
            ' result is written as ":dd/MM/yyyy" into [ResultDate].
            strDetails.AppendLine(phyresultdate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))
            html = html.Replace("[ResultDate]", ":" & strDetails.ToString())
            strDetails.Clear()


            ' In VB, a string compared with Nothing treats Nothing as an empty string. Both a
            ' missing and an empty SessionDesc therefore take the Else branch and blank the
            ' session fields.
            If Request("SessionDesc") <> Nothing Then
                strDetails.AppendLine("Session :")
                html = html.Replace("[CapSession]", strDetails.ToString())
                html = html.Replace("[Session]", HttpUtility.HtmlEncode(Request("SessionDesc")))
            Else
                html = html.Replace("[CapSession]", String.Empty)
                html = html.Replace("[Session]", String.Empty)
            End If

            ' These placeholders belong to the date-range layout. The single-note view blanks
            ' them, together with [DiagRemark], because it puts remarks beside each diagnosis
            ' instead.
            html = html.Replace("[capStartDate]", String.Empty)
            html = html.Replace("[StartDate]", String.Empty)
            html = html.Replace("[capDuration]", String.Empty)
            html = html.Replace("[Duration]", String.Empty)
            html = html.Replace("[CAPREQDATE]", String.Empty)
            html = html.Replace("[REQDATE]", String.Empty)
            html = html.Replace("[CAPREQDOCTOR]", String.Empty)
            html = html.Replace("[REQDOCTOR]", String.Empty)
            html = html.Replace("[DiagRemark]", String.Empty)
            strDetails.Clear()

            Dim tmpDiagnosis As New StringBuilder
            ' Diagnoses are looked up by the same PhysioCode as the note.
            physioDiagnosis = objDB.GetPhysioTherapyDiagnosis(Request("PhysioCode"))

            If physioDiagnosis IsNot Nothing AndAlso physioDiagnosis.Rows.Count > 0 Then

                strDetails.AppendLine("<table style='width: 100%;'>")
                Dim diagcnt As Integer = 0
                For Each dr As DataRow In physioDiagnosis.Rows
                    strDetails.AppendLine("<tr style='height: 25px;' >")

                    ' The first diagnosis row gets the ": " prefix to line up with its caption,
                    ' and later rows are indented with non-breaking spaces. A row with null
                    ' DIAG_DESC still adds an empty table row and still advances diagcnt. If the
                    ' first description is null, no row carries the colon.
                    If (diagcnt = 0) Then
                        If Not IsDBNull(dr("DIAG_DESC")) Then
                            strDetails.AppendLine("<td valign='top' style='width: 60%;'> : " & HttpUtility.HtmlEncode(dr("DIAG_DESC").ToString()) & "</td>")
                            ' A null PDC_REMARKS gives an empty cell, because DBNull.ToString
                            ' returns an empty string.
                            strDetails.AppendLine("<td style='width: 40%;'>" & HttpUtility.HtmlEncode(dr("PDC_REMARKS").ToString()) & "</td>")
                        End If

                    Else
                        If Not IsDBNull(dr("DIAG_DESC")) Then
                            strDetails.AppendLine("<td valign='top' style='width: 60%;'>&nbsp &nbsp" & HttpUtility.HtmlEncode(dr("DIAG_DESC").ToString()) & "</td>")
                            strDetails.AppendLine("<td style='width: 40%;'>" & HttpUtility.HtmlEncode(dr("PDC_REMARKS").ToString()) & "</td>")

                        End If
                    End If

                    strDetails.AppendLine("</tr>")
                    diagcnt += 1
                Next
                strDetails.AppendLine("</table>")

                html = html.Replace("[Diagnosis]", strDetails.ToString())

            Else
                html = html.Replace("[Diagnosis]", String.Empty)
            End If

            strDetails.Clear()
            ' Only the first row's TREATMENT is shown. A null value prints as a bare ":".
            physioRemark = objDB.Physiotherapy(Request("PhysioCode"))

            If physioRemark IsNot Nothing AndAlso physioRemark.Rows.Count > 0 Then

                strDetails.AppendLine(":" & HttpUtility.HtmlEncode(physioRemark.Rows(0)("TREATMENT").ToString()))

                html = html.Replace("[Treatment]", strDetails.ToString())
            Else
                html = html.Replace("[Treatment]", String.Empty)
            End If

            ' The page is updated only here, after every placeholder has been handled.
            Me.PrintAreaDiv.InnerHtml = html
        Catch ex As Exception

            Dim objGenFunction As New GenFunction
            ' The log entry records this method's name, the exception message and the raw request
            ' URL, and the exception itself is passed along.
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Renders every note for patient PT_NO between the FromDate and ToDate request values. Each
    ''' note gets a heading with its date and optional session, followed by its own detail table.
    ''' Request-level fields such as start date, duration and requesting doctor come from the first
    ''' result row.
    ''' </summary>
    Private Sub LoadPhysioTherapyPreviousResult()

        Dim objDB As New Cylaza.Sysatro.CAS.Domain.PhysiotherapyBLL
        Dim dtTmp As New DataTable
        Dim dtPresults As New DataTable
        Dim objGen As New GenFunction
        Dim dtData As New DataTable
        Dim reqString As String = ""
        Dim physioDiagnosis As DataTable
        Dim physioRemark As DataTable
        Dim stream As StreamReader
        Dim html As String
        Dim sno As Integer
        Dim tmpDataDetails As String
        Dim tmpSession As String = ""
        Dim tmpCapDate As String = ""
        Dim strRefDoctor As String = ""
        Dim tmp As String = ""
        Dim strDetails As New StringBuilder
        sno = 1
        Dim dtConsult, dtdocname As DataTable
        Dim physioFromdate As Date
        Dim physioTodate As Date
        Dim physioReqdate As Date
        Dim physioStartdate As Date
        Dim noteDate As Date
        Dim loadResultdate As Date
        Dim PhysictherapySdate As String
        Dim strFromdate As String
        Dim strTodate As String
        Dim strnoteDate As String
        Dim refDoc As String

        Try
            spTitle.InnerText = ""
            divtitle.Visible = False
            Dim path As String = Server.MapPath("~") & "\html\"
            Dim fs As New FileInfo(path & "PhysioResultSlip.html")
            stream = fs.OpenText

            html = Server.HtmlDecode(stream.ReadToEnd())
            stream.Close()

            Call objGen.HospitalInformation(html, "")

            Call PatientDetails(html)

            ' The reference doctor is filled exactly as in the single-note view, using the
            ' request's PhysioCode and PT_NO.
            dtdocname = objDB.GetPhyDocName(Request("PhysioCode"), Request("PT_NO"))

            If Not (dtdocname Is Nothing) Then

                If dtdocname.Rows.Count > 0 Then

                    If Not IsDBNull(dtdocname.Rows(0)("doc_name")) Then

                        html = html.Replace("[CAPREFDOCTOR]", "Reference Doctor")
                        strRefDoctor = ": Dr." & HttpUtility.HtmlEncode(dtdocname.Rows(0)("doc_name").ToString())
                        If Not IsDBNull(dtdocname.Rows(0)("DOC_QUAL")) Then
                            strRefDoctor = strRefDoctor & "," & HttpUtility.HtmlEncode(dtdocname.Rows(0)("DOC_QUAL").ToString())
                        End If
                        html = html.Replace("[REFDOCTOR]", strRefDoctor)

                    Else
                        html = html.Replace("[CAPREFDOCTOR]", String.Empty)
                        html = html.Replace("[REFDOCTOR]", String.Empty)
                    End If
                Else
                    html = html.Replace("[CAPREFDOCTOR]", String.Empty)
                    html = html.Replace("[REFDOCTOR]", String.Empty)

                End If
            Else
                html = html.Replace("[CAPREFDOCTOR]", String.Empty)
                html = html.Replace("[REFDOCTOR]", String.Empty)
            End If

            strFromdate = Request("FromDate")
            strTodate = Request("ToDate")
            ' Unlike Resultdate in the single-note view, FromDate and ToDate go to the parser with
            ' no emptiness check. Both use the day-first dd/MM/yyyy pattern.
            objGen.ConvertToDate(strFromdate, physioFromdate, "dd/MM/yyyy")
            objGen.ConvertToDate(strTodate, physioTodate, "dd/MM/yyyy")
            ' Returns the patient's notes in the range. The header fields below come from the
            ' first row only.
            dtPresults = objDB.GetPreviousResults(Request("PT_NO"), physioFromdate, physioTodate)

            ' With no result rows, the whole header and details block is skipped, and the blanking
            ' further down removes the unused placeholders.
            If dtPresults IsNot Nothing Then

                If dtPresults.Rows.Count > 0 Then

                    ' startdate is formatted to dd/MM/yyyy and parsed back before display. CDate
                    ' throws on a null value, which sends control to the Catch block.
                    PhysictherapySdate = CDate(dtPresults.Rows(0)("startdate")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                    objGen.ConvertToDate(PhysictherapySdate, physioStartdate, "dd/MM/yyyy")
                    strnoteDate = CDate(dtPresults.Rows(0)("reqdate")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                    objGen.ConvertToDate(strnoteDate, physioReqdate, "dd/MM/yyyy")

                    html = html.Replace("[capStartDate]", "Start Date")
                    html = html.Replace("[StartDate]", ":  " & objGen.GetDateString(physioStartdate, "dd/MM/yyyy"))

                    ' A duration of 10 gives ":  10  Day(s)". A null duration blanks both the
                    ' caption and the value.
                    If Not IsDBNull(dtPresults.Rows(0)("duration")) Then

                        html = html.Replace("[capDuration]", "Duration")
                        html = html.Replace("[Duration]", ":  " & dtPresults.Rows(0)("duration") & "  Day(s)")

                    Else
                        html = html.Replace("[capDuration]", String.Empty)
                        html = html.Replace("[Duration]", String.Empty)

                    End If

                    ' The requested date comes from the first row's reqdate, formatted the same
                    ' way as the start date.
                    html = html.Replace("[CAPREQDATE]", "Requested Date:")
                    html = html.Replace("[REQDATE]", " : " & objGen.GetDateString(physioReqdate, "dd/MM/yyyy"))

                    html = html.Replace("[CAPREQDOCTOR]", "Requested Doctor:")
                    ' Name and qualification are joined with no separator, so "A" and "B" become
                    ' "AB". The joined text is encoded only after the join.
                    refDoc = dtPresults.Rows(0)("DOC_NAME") & IIf(IsDBNull(dtPresults.Rows(0)("DOC_QUAL")), "", dtPresults.Rows(0)("DOC_QUAL"))
                    html = html.Replace("[REQDOCTOR]", " : Dr. " & HttpUtility.HtmlEncode(refDoc))

                    ' Each result row contributes a heading with its note date and session, then
                    ' its own table. The table is loaded with that row's PHYSIOCODE, date and
                    ' PHYCNT, not with the request's PhysioCode.
                    For Each results As DataRow In dtPresults.Rows

                        ' The note date is turned into a dd/MM/yyyy string and parsed back, so
                        ' only the calendar day is printed in the heading.
                        Dim docString As String = objGen.GetDateString(CType(results("PHY_RESULTDATE"), Date), "dd/MM/yyyy")
                        objGen.ConvertToDate(docString, noteDate, "dd/MM/yyyy")

                        strDetails.AppendLine("<div'><br/><b>Physiotherapy Note Date : " & objGen.GetDateString(noteDate, "dd/MM/yyyy") & "</b>")
                        ' The session line appears only when PSC_DESC is not null, and its text is
                        ' encoded.
                        If Not IsDBNull(results("PSC_DESC")) Then
                            strDetails.AppendLine("<br/> <br/> Session :" & HttpUtility.HtmlEncode(results("PSC_DESC").ToString()) & "<br/>")
                        End If
                        strDetails.AppendLine("</div>")


                        ' The lookup date is derived again, this time through an InvariantCulture
                        ' string, before it is passed to LoadPhysioresult.
                        strnoteDate = CDate(results("PHY_RESULTDATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                        objGen.ConvertToDate(strnoteDate, loadResultdate, "dd/MM/yyyy")

                        ' CType throws if PHYSIOCODE or PHYCNT is null or not numeric. Control
                        ' then goes to the Catch block, and nothing is shown.
                        dtData = objDB.LoadPhysioresult(CType(results("PHYSIOCODE"), Int32), loadResultdate, CType(results("PHYCNT"), Int32), "rpt")

                        If dtData IsNot Nothing Then

                            ' A note with no detail rows still keeps its heading but gets no
                            ' table.
                            If (dtData.Rows.Count > 0) Then

                                strDetails.AppendLine("<div style='border-style: groove;'>")
                                strDetails.AppendLine("<table class='TableData' style='width:100%;' cellpadding='2' cellspacing='2'>")
                                strDetails.AppendLine("<tr>")
                                strDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;width:3%;'> Sl.No</td>")
                                strDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;width:20%;text-align:justify;'>Procedure</td>")
                                strDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;width:17%;text-align:justify;'> Machine</td>")
                                strDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;width:20%;text-align:justify;'> Note</td>")
                                strDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;width:20%;text-align:justify;'> Advice</td>")
                                strDetails.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;width:20%;text-align:justify;'> Physiotherapist</td>")
                                strDetails.AppendLine("</tr>")

                                ' sno is not reset between notes, so numbering runs on across the
                                ' whole range. If the first note has 3 rows, the next note starts
                                ' at 4.
                                For Each dr As DataRow In dtData.Rows

                                    strDetails.AppendLine("<tr>")

                                    strDetails.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;vertical-align: top;;width:3%;'>" & sno & "</td>")

                                    ' As in the single-note view, null columns become empty cells
                                    ' that keep a fixed width, so all six columns stay aligned.
                                    If Not IsDBNull(dr("Procedure")) Then

                                        strDetails.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify;width:20%; white-space:pre-wrap;vertical-align: top;'>" & HttpUtility.HtmlEncode(dr("Procedure").ToString()) & "</td>")
                                    Else
                                        strDetails.AppendLine("<td class='TableData' style='width:20%;'></td>")
                                    End If

                                    If Not IsDBNull(dr("Machine")) Then


                                        ' The value is encoded, then split on commas, and each
                                        ' piece is placed on its own line.
                                        Dim machine As String = HttpUtility.HtmlEncode(dr("Machine").ToString())
                                        Dim tempMachine As String() = machine.Split(",")
                                        Dim sb As New StringBuilder
                                        If tempMachine.Length > 0 Then

                                            For i As Integer = 0 To tempMachine.Count - 1

                                                sb.AppendLine(tempMachine(i))
                                                sb.AppendLine("<br />")
                                            Next

                                        End If

                                        strDetails.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; vertical-align: top;width:17%;'>" & sb.ToString() & "</td>")

                                    Else
                                        strDetails.AppendLine("<td class='TableData' style='width:17%;'></td>")

                                    End If


                                    If Not IsDBNull(dr("Result")) Then

                                        strDetails.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify;width:20%; white-space:pre-wrap;vertical-align: top;'>" & HttpUtility.HtmlEncode(dr("Result").ToString()) & "</td>")
                                    Else
                                        strDetails.AppendLine("<td class='TableData' style='width:20%;'></td>")
                                    End If

                                    If Not IsDBNull(dr("Advice")) Then

                                        strDetails.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify;width:20%; white-space:pre-wrap;vertical-align: top;'>" & HttpUtility.HtmlEncode(dr("Advice").ToString()) & "</td>")
                                    Else
                                        strDetails.AppendLine("<td class='TableData' style='width:20%;'></td>")
                                    End If

                                    If Not IsDBNull(dr("DoctorName")) Then

                                        ' Physiotherapist names are split the same way, one name
                                        ' per line.
                                        Dim doctor As String = HttpUtility.HtmlEncode(dr("DoctorName").ToString())
                                        Dim tempdoc As String() = doctor.Split(",")
                                        Dim sb As New StringBuilder
                                        If tempdoc.Length > 0 Then

                                            For i As Integer = 0 To tempdoc.Count - 1

                                                sb.AppendLine(tempdoc(i))
                                                sb.AppendLine("<br />")
                                            Next

                                        End If

                                        strDetails.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; vertical-align: top;width:20%;'>" & sb.ToString() & "</td>")

                                    Else
                                        strDetails.AppendLine("<td class='TableData' style='width:20%;'></td>")
                                    End If
                                    strDetails.AppendLine("</tr>")

                                    sno = sno + 1
                                Next
                                strDetails.AppendLine("</tr>")
                                strDetails.AppendLine("</table>")
                                strDetails.AppendLine("</div>")
                            End If
                        End If
                    Next


                    ' [Details] is filled only when result rows exist. Otherwise the blanking
                    ' below replaces it with an empty string.
                    html = html.Replace("[Details]", strDetails.ToString())
                End If

            End If

            strDetails.Clear()
            ' The previous-results view shows per-note dates and sessions inside [Details]. The
            ' single-note date and session placeholders are blanked here, and so are the details
            ' and request fields when the days hold no note.
            html = html.Replace("[capResultDate]", String.Empty)
            html = html.Replace("[ResultDate]", String.Empty)
            html = html.Replace("[CapSession]", String.Empty)
            html = html.Replace("[Session]", String.Empty)
            html = html.Replace("[REFDOCTOR]", String.Empty)
            html = html.Replace("[Details]", String.Empty)
            html = html.Replace("[capStartDate]", String.Empty)
            html = html.Replace("[StartDate]", String.Empty)
            html = html.Replace("[capDuration]", String.Empty)
            html = html.Replace("[Duration]", String.Empty)
            html = html.Replace("[CAPREQDATE]", String.Empty)
            html = html.Replace("[REQDATE]", String.Empty)
            html = html.Replace("[CAPREQDOCTOR]", String.Empty)
            html = html.Replace("[REQDOCTOR]", String.Empty)
            strDetails.Clear()

            Dim tmpRemarks As New StringBuilder

            ' Diagnoses are laid out differently from the single-note view. Descriptions become
            ' lines in [Diagnosis], and remarks are gathered separately into [DiagRemark].
            physioDiagnosis = objDB.GetPhysioTherapyDiagnosis(Request("PhysioCode"))

            If physioDiagnosis IsNot Nothing AndAlso physioDiagnosis.Rows.Count > 0 Then

                Dim diagcnt As Integer = 0

                For Each dr As DataRow In physioDiagnosis.Rows

                    ' Only the first row gets the ": " prefix. If the first DIAG_DESC is null, no
                    ' line carries it.
                    If (diagcnt = 0) Then

                        If Not IsDBNull(dr("DIAG_DESC")) Then

                            strDetails.AppendLine(": " & HttpUtility.HtmlEncode(dr("DIAG_DESC").ToString()))

                        End If
                    Else

                        If Not IsDBNull(dr("DIAG_DESC")) Then

                            strDetails.AppendLine(HttpUtility.HtmlEncode(dr("DIAG_DESC").ToString()))

                        End If

                    End If

                    ' Remarks are collected for every row whose PDC_REMARKS is not null, whether
                    ' or not its description is null.
                    If Not IsDBNull(dr("PDC_REMARKS")) Then

                        ' A line break is added only when earlier remarks exist, so the list never
                        ' starts with one. Remarks "x", null and "y" give "x<br/>y".
                        If tmpRemarks.ToString() <> String.Empty Then
                            tmpRemarks.AppendLine("<br/>")
                        End If
                        tmpRemarks.AppendLine(HttpUtility.HtmlEncode(dr("PDC_REMARKS").ToString()))

                    End If
                    diagcnt += 1
                Next

                html = html.Replace("[Diagnosis]", strDetails.ToString())
                ' An empty remark list blanks the placeholder instead of leaving the bracket
                ' token.
                If tmpRemarks.ToString() <> String.Empty Then
                    html = html.Replace("[DiagRemark]", tmpRemarks.ToString())
                Else
                    html = html.Replace("[DiagRemark]", String.Empty)

                End If

            Else
                html = html.Replace("[Diagnosis]", String.Empty)
                html = html.Replace("[DiagRemark]", String.Empty)

            End If

            strDetails.Clear()
            ' Treatment is filled exactly as in the single-note view: the first row's TREATMENT
            ' with a ":" prefix, or blank when there is no row.
            physioRemark = objDB.Physiotherapy(Request("PhysioCode"))

            If physioRemark IsNot Nothing AndAlso physioRemark.Rows.Count > 0 Then

                strDetails.AppendLine(":" & HttpUtility.HtmlEncode(physioRemark.Rows(0)("TREATMENT").ToString()))

                html = html.Replace("[Treatment]", strDetails.ToString())
            Else
                html = html.Replace("[Treatment]", String.Empty)
            End If

            ' The print area is set only after every replacement has run without an exception.
            Me.PrintAreaDiv.InnerHtml = html
        Catch ex As Exception

            Dim objGenFunction As New GenFunction
            ' The log entry has the same layout as in the single-note view, so entries from both
            ' methods differ only by method name.
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region


End Class
