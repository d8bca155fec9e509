#Region "Imports"
Imports System.Data
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
#End Region

''' <summary>
''' Members of the page that its other parts call and no part holds.
''' </summary>
Partial Class EMR_PrintPreview

    Inherits System.Web.UI.Page

#Region "Enums"
    ''' <summary>
    ''' The state of an inpatient medicine order, compared with the Status column of the
    ''' prescriptions (the codes that the doctor's orders and post-op prints spell out).
    ''' </summary>
    Private Enum enumStatus
        [Stop] = 1
        [Continue] = 2
        StopAfterCourse = 3
        StatAndContinue = 4
        Stat = 5
    End Enum

    ''' <summary>
    ''' The kind of visit that vitals are read for.
    ''' </summary>
    Private Enum eVisittype
        Outpatient = 1
        Inpatient = 2
    End Enum
#End Region

#Region "Lab Helpers"
    ''' <summary>
    ''' The row count at which NIXString last closed the table of result lines.
    ''' </summary>
    Private _intNixClosedAt As Integer = 0

    ''' <summary>
    ''' Closes the table of result lines (report types N, I and X) that the lab prints open for a
    ''' group of tests, when rows were written to it since it was last closed (intRowNumber, the
    ''' count of rows written so far, has grown); "" when there is no such table open.
    ''' </summary>
    Private Function NIXString(ByVal intRowNumber As Integer) As String
        If intRowNumber <= _intNixClosedAt Then Return ""
        _intNixClosedAt = intRowNumber
        Return "</tbody></table></div><div class='Clear'></div>"
    End Function

    ''' <summary>
    ''' The heading of a result laid out on its own (histopathology, culture, glucose tolerance,
    ''' differential count, free-form or formatted report...): the test's print name and the
    ''' day of its bill, preceded by its group's name when the result opens a group (the group
    ''' printed last, strHeader, is not strGroup).
    ''' </summary>
    Private Function Categorize(ByVal strHeader As String, ByVal strGroup As String, ByVal objGroupDesc As Object, ByVal objBillDate As Object, ByVal objTestName As Object) As String
        Dim objGen As New GenFunction
        Dim sbHeading As New StringBuilder
        sbHeading.Append("<div class='Categorize' style='padding:4px 0px;'>")
        If strHeader & "" <> strGroup & "" AndAlso Convert.ToString(objGroupDesc) <> "" Then
            sbHeading.Append("<span class='SubText'>" & Server.HtmlEncode(Convert.ToString(objGroupDesc)) & "</span> : ")
        End If
        sbHeading.Append("<b>" & Server.HtmlEncode(Convert.ToString(objTestName)) & "</b>")
        Dim strDate As String = objGen.GetDateString(objBillDate, "dd/MM/yyyy")
        If strDate <> "" Then sbHeading.Append(" <span class='DateClass'>(Bill Date : " & strDate & ")</span>")
        sbHeading.Append("</div>")
        Return sbHeading.ToString()
    End Function

    ''' <summary>
    ''' The text with each line end (CR LF, CR or LF) written as an HTML line break.
    ''' </summary>
    Private Function NL2BR(ByVal strText As String) As String
        If strText Is Nothing Then Return ""
        Return strText.Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")
    End Function

    ''' <summary>
    ''' A result stored as RTF, as its text (RtfConverter); a value that is not RTF is taken as
    ''' plain text already, and null as "". With blnHtml the text is HTML-encoded with its line
    ''' breaks as &lt;br /&gt;, and with blnDocument too it comes as a whole HTML document (a style
    ''' block in its head, the text in its body), as a converted report is kept.
    ''' </summary>
    Private Function ConvertRtfToText(ByVal objRtf As Object, ByVal blnHtml As Boolean, ByVal blnDocument As Boolean) As String
        If objRtf Is Nothing OrElse IsDBNull(objRtf) Then Return ""
        Dim strText As String = objRtf.ToString()
        If RtfConverter.IsRtf(strText) Then
            Dim objConverter As New RtfConverter
            strText = objConverter.ToText(strText, True)
        End If
        If Not blnHtml Then Return strText
        strText = NL2BR(Server.HtmlEncode(strText).Replace(vbTab, "&emsp;"))
        If Not blnDocument Then Return strText
        Return "<html><head><style type=""text/css"">.RtfText { white-space: normal; }</style></head><body><div class=""RtfText"">" & strText & "</div></body></html>"
    End Function
#End Region

#Region "Doctor's Orders"
    ''' <summary>
    ''' The Doctor's Orders print of an inpatient (IPNo, PT_NO, DoCode): the investigations
    ''' (Page IPINVESTIGATIONDETAILS) or the medicines (IPPRESCRIPTIONS, CPOEMEDICINESIP) ordered in
    ''' the day's consultation, or, once the period bar has posted back through btSort with both
    ''' hidFdte and hidTdte filled, those ordered from the one day to the other.
    ''' </summary>
    Private Sub LoadIPInvestigations()
        Dim objGen As New GenFunction
        Dim dtFrom, dtTo As Date
        Dim blnPeriod As Boolean = (hidFdte.Value <> "" AndAlso hidTdte.Value <> "")
        Try
            spTitle.InnerText = "Doctor's Orders"
            If blnPeriod Then
                objGen.ConvertToDate(hidFdte.Value, dtFrom, "dd/MM/yyyy")
                objGen.ConvertToDate(hidTdte.Value, dtTo, "dd/MM/yyyy")
                lblInvestOn.InnerHtml = "from"
                lblInvgstTo.Visible = True
                lblInvgstTo.InnerHtml = "to"
                lblFrom.InnerHtml = HtmlText(hidFdte.Value)
                lblTo.InnerHtml = HtmlText(hidTdte.Value)
            Else
                dtFrom = Date.Today
                dtTo = Date.Today
            End If
            txtFrom.Value = dtFrom.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
            txtTo.Value = dtTo.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)

            Dim objReader As IO.StreamReader = New IO.FileInfo(Server.MapPath("~") & "\html\" & "IpInvestigationSlip.html").OpenText()
            Dim strTemplate As String = Server.HtmlDecode(objReader.ReadToEnd())
            objReader.Close()
            objGen.HospitalInformation(strTemplate, "")
            PatientDetails(strTemplate)

            Dim objConsultBLL As New IPConsultBLL
            Dim objConsult As IPConsultDto = objConsultBLL.GetIPConsultation(Request("IPNo"), Request("PT_NO"), Request("DoCode"), Date.Today, Request("CvSlno"), Request("TrSlno"), Date.MinValue)
            hidOpnKey.Value = objConsult.OpnKey

            Dim dtAdmission As DataTable = objConsultBLL.Get_IPAdmissDetails(Request("IPNo"))
            If dtAdmission.Rows.Count > 0 Then
                strTemplate = strTemplate.Replace("[IPNo]", HtmlText(dtAdmission.Rows(0)("IP_NO")))
                strTemplate = strTemplate.Replace("[AdmitDate]", objGen.GetDateString(dtAdmission.Rows(0)("IPD_DATE"), "dd/MM/yyyy hh:mm:ss tt"))
                strTemplate = strTemplate.Replace("[Ward]", HtmlText(dtAdmission.Rows(0)("nsc_desc")))
                strTemplate = strTemplate.Replace("[Bed]", HtmlText(dtAdmission.Rows(0)("BDC_NO")))
            Else
                strTemplate = strTemplate.Replace("[IPNo]", "").Replace("[AdmitDate]", "").Replace("[Ward]", "").Replace("[Bed]", "")
            End If

            If Request("Page").ToUpper = "IPINVESTIGATIONDETAILS" Then
                strTemplate = strTemplate.Replace("[PrescHeading]", "Investigation Details")
                strTemplate = strTemplate.Replace("[PrescDetails]", LoadIPInvestigationOrders(blnPeriod))
            Else
                strTemplate = strTemplate.Replace("[PrescHeading]", "Prescription Details")
                strTemplate = strTemplate.Replace("[PrescDetails]", LoadIPPrescriptions(hidFdte.Value, hidTdte.Value))
            End If
            PrintAreaDiv.InnerHtml = strTemplate
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' The investigations table of the Doctor's Orders: those of the day's consultation
    ''' (hidOpnKey), or, with blnPeriod, those of the days in hidFdte and hidTdte.
    ''' </summary>
    Private Function LoadIPInvestigationOrders(ByVal blnPeriod As Boolean) As String
        Dim objInvBLL As New IPInvestigationBLL
        Dim objGen As New GenFunction
        Dim dtOrders As DataTable
        Dim sbOrders As New System.Text.StringBuilder
        If blnPeriod Then
            dtOrders = objInvBLL.LoadLastInvestigations(Request("PT_NO"), Request("IPNo"), hidFdte.Value, hidTdte.Value)
        Else
            dtOrders = objInvBLL.LoadInvestigations(hidOpnKey.Value, Request("IPNo"))
        End If
        sbOrders.AppendLine("<table class='TableData' style='width:100%;'>")
        If dtOrders.Rows.Count > 0 Then
            sbOrders.AppendLine("<tr>")
            sbOrders.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'>Date</td>")
            sbOrders.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Sl.No</td>")
            sbOrders.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Investigation</td>")
            sbOrders.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Group</td>")
            sbOrders.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;text-align:right;'> Qty</td>")
            sbOrders.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Remarks</td>")
            sbOrders.AppendLine("</tr>")
            Dim intSlNo As Integer = 1
            For Each drOrder As DataRow In dtOrders.Rows
                sbOrders.AppendLine("<tr>")
                sbOrders.AppendLine("<td class='TableData'>" & objGen.GetDateString(drOrder("InvDate"), "dd/MM/yyyy hh:mm tt") & "</td>")
                sbOrders.AppendLine("<td>" & intSlNo & "</td>")
                sbOrders.AppendLine("<td class='TableData'>" & HtmlText(drOrder("Description")) & "</td>")
                sbOrders.AppendLine("<td class='TableData'>" & HtmlText(drOrder("Group")) & "</td>")
                sbOrders.AppendLine("<td style='text-align:right;'>" & HtmlText(drOrder("Qty")) & "</td>")
                sbOrders.AppendLine("<td class='TableData'>" & HtmlText(drOrder("Remarks")) & "</td>")
                sbOrders.AppendLine("</tr>")
                intSlNo += 1
            Next
        Else
            sbOrders.AppendLine("<tr>")
            sbOrders.AppendLine("<td>Investigations not found</td>")
            sbOrders.AppendLine("</tr>")
        End If
        sbOrders.AppendLine("</table>")
        Return sbOrders.ToString()
    End Function
#End Region

#Region "Specialty Clinics"
    Private Sub Infertilityprint(ByVal PtNo As String, ByVal VisitNo As String, ByVal DoCode As String, ByVal From As String, ByVal OpnKey As String)
        Throw New NotImplementedException("Specialty clinics (issue 7)")
    End Sub

    Private Function EyeExamSummary(ByVal PtNo As String, ByVal DoCode As String, ByVal VisitNo As String, ByVal Type As String) As String
        Throw New NotImplementedException("Specialty clinics (issue 7)")
    End Function

    Private Function EyeExaminSummary(ByVal PtNo As String, ByVal DoCode As String, ByVal VisitNo As String) As String
        Throw New NotImplementedException("Specialty clinics (issue 7)")
    End Function
#End Region

End Class
