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
    ''' The state of an inpatient medicine order, compared with the Status column of the prescriptions.
    ''' </summary>
    Private Enum enumStatus
        [Continue] = 1
        [Stop] = 2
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
    Private Sub LoadIPInvestigations()
        Throw New NotImplementedException("Inpatient prints (issue 5)")
    End Sub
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
