' Builds the print preview page's control tree in code and renders it. The head holds a title,
' stylesheets, a favicon, script tags and a custom style element; the form holds a title bar,
' print and close tools, a period bar with labels and text inputs, a grid inside a print area, and
' several hidden fields. FrameworkInitialize points the page at a shared string resource and then
' calls __BuildControlTree, which calls one builder per control; each builder also stores its
' control in the matching page field. The head renders through a delegate that mixes its child
' controls with literal markup, resource slices and request values encoded as JavaScript strings,
' so script in the browser can show or hide tools. The shared fields are filled by the first
' constructor and reused by later instances.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    ''' <summary>
    ''' Page type served for ~/EMR/PrintPreview.aspx. It inherits the behaviour of EMR_PrintPreview
    ''' and adds only construction of the control tree and rendering of the head.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class emr_printpreview_aspx
        Inherits Global.EMR_PrintPreview

        ''' <summary>
        ''' Set to True by the first constructor that finds it False, so the resource read and the
        ''' dependency wrapping below run once for the type rather than once per request.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Resource block that FrameworkInitialize hands to SetStringResourcePointer.
        ''' WriteUTF8ResourceString and CreateResourceBasedLiteralControl later read slices of it by
        ''' offset and length.
        ''' </summary>
        Private Shared __stringResource As Object
        ''' <summary>
        ''' Wrapped form of the two source paths. FrameworkInitialize adds it to each instance.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            ' Gives the page base its own app-relative path before any other initialization uses
            ' it for path resolution.
            Me.AppRelativeVirtualPath = "~/EMR/PrintPreview.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' VB declares the upper bound, so dependencies(1) has two elements, indexes 0 and
                ' 1.
                Dim dependencies(1) As String
                dependencies(0) = "~/EMR/PrintPreview.aspx"
                dependencies(1) = "~/EMR/PrintPreview.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ScriptTimeout is measured in seconds. This line sits outside the first-instance
            ' guard, so it runs on every construction.
            Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False stops ASP.NET from wiring page event handlers by method name. Handlers
        ''' in the base class must be attached explicitly, for example with Handles.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As HtmlTitle
            Dim __ctrl As HtmlTitle = New HtmlTitle()
            Return __ctrl
        End Function

        ''' <summary>
        ''' Each stylesheet builder sets Href and adds rel and type as raw attributes through
        ''' IAttributeAccessor, because HtmlLink has no typed properties for them.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As HtmlLink
            Dim __ctrl As HtmlLink = New HtmlLink()
            __ctrl.Href = "../CSS/bluestyle.css"
            CType(__ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As HtmlLink
            Dim __ctrl As HtmlLink = New HtmlLink()
            __ctrl.Href = "../CSS/StyleReport.css"
            CType(__ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As HtmlLink
            Dim __ctrl As HtmlLink = New HtmlLink()
            __ctrl.Href = "../CSS/EMRStyle.css"
            CType(__ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As HtmlLink
            Dim __ctrl As HtmlLink = New HtmlLink()
            __ctrl.Href = "../css/EMRPatientRecord.css"
            CType(__ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As HtmlLink
            Dim __ctrl As HtmlLink = New HtmlLink()
            __ctrl.Href = "../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css"
            CType(__ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control9() As HtmlLink
            Dim __ctrl As HtmlLink = New HtmlLink()
            CType(__ctrl, IAttributeAccessor).SetAttribute("rel", "shortcut icon")
            __ctrl.Href = "../img/favicon.ico"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlstlCustom() As HtmlGenericControl
            Dim __ctrl As HtmlGenericControl = New HtmlGenericControl("style")
            stlCustom = __ctrl
            __ctrl.ID = "stlCustom"
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As HtmlHead
            Dim __ctrl As HtmlHead = New HtmlHead("head")
            Dim title As HtmlTitle = __BuildControl__control3()
            Dim link1, link2, link3, link4, link5, link6 As HtmlLink
            Dim styleControl As HtmlGenericControl
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(title)
            link1 = __BuildControl__control4()
            parser.AddParsedSubObject(link1)
            link2 = __BuildControl__control5()
            parser.AddParsedSubObject(link2)
            link3 = __BuildControl__control6()
            parser.AddParsedSubObject(link3)
            link4 = __BuildControl__control7()
            parser.AddParsedSubObject(link4)
            link5 = __BuildControl__control8()
            parser.AddParsedSubObject(link5)
            link6 = __BuildControl__control9()
            parser.AddParsedSubObject(link6)
            styleControl = __BuildControlstlCustom()
            parser.AddParsedSubObject(styleControl)
            ' A render delegate replaces default child rendering, so the head outputs exactly what
            ' __Render__control2 writes and nothing else.
            __ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf __Render__control2))
            Return __ctrl
        End Function

        ''' <summary>
        ''' Writes the head contents. Child controls are rendered by index and interleaved with
        ''' literal script tags, resource slices and request values. Each request value is passed
        ''' through HttpUtility.JavaScriptStringEncode before it lands inside a single-quoted
        ''' JavaScript literal.
        ''' </summary>
        Private Sub __Render__control2(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            parameterContainer.Controls(0).RenderControl(__w)
            parameterContainer.Controls(1).RenderControl(__w)
            parameterContainer.Controls(2).RenderControl(__w)
            ' jQuery is emitted before date.js, commonScript.js and the inline ready handler,
            ' which all run after it and can use $.
            __w.Write(vbCrLf & "    <script type=""text/javascript"" src=""../jqueryui/js/jquery-1.9.0.js""></script>" & vbCrLf & "    ")
            parameterContainer.Controls(3).RenderControl(__w)
            __w.Write(vbCrLf & "    <script src=""../jqueryui/js/date.js"" type=""text/javascript""></script>" & vbCrLf & "    <script src=""../jqueryui/js/commonScript.js"" type=""text/javascript""></script>" & vbCrLf & "    " & vbCrLf & "    ")
            parameterContainer.Controls(4).RenderControl(__w)
            ' Resource slices are read back to back: each offset equals the previous offset plus
            ' its length. For example, 0 + 451 gives 451 for the next slice, and 451 + 417 gives
            ' 868.
            Me.WriteUTF8ResourceString(__w, 0, 451, True)
            parameterContainer.Controls(5).RenderControl(__w)
            __w.Write(vbCrLf & "    <!-- Fav and touch icons -->" & vbCrLf & "    ")
            parameterContainer.Controls(6).RenderControl(__w)
            __w.Write(vbCrLf & "    <script type=""text/javascript"">" & vbCrLf & "        $(document).ready(function () {" & vbCrLf & vbCrLf & "            $('.LGShadow').removeClass('LGShadow');" & vbCrLf & vbCrLf & "            if ('")
            ' Request("Page") searches QueryString, Form, Cookies and ServerVariables in that
            ' order. A missing key yields Nothing, which JavaScriptStringEncode turns into an
            ' empty string, so the test compares '' and fails. With Page=EMR_DYNAMICPAGEPRINT the
            ' browser runs if ('EMR_DYNAMICPAGEPRINT' == "EMR_DYNAMICPAGEPRINT") and shows
            ' #DivRightCloseButton. JavaScript equality is case-sensitive, so a lowercase value
            ' does not match.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            __w.Write("' == ""EMR_DYNAMICPAGEPRINT"") {" & vbCrLf & "                $('#DivRightCloseButton').show();" & vbCrLf & "            }" & vbCrLf & "            if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            Me.WriteUTF8ResourceString(__w, 451, 417, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            ' The same Page value drives several separate if blocks, so one request value can hide
            ' and show several elements at once.
            __w.Write("' == 'EMR_DYNAMICPAGEPRINT') {" & vbCrLf & "                $('#imgbtnclose').hide();" & vbCrLf & "            }" & vbCrLf & vbCrLf & "            if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            __w.Write("' == ""CPOEMEDICINESOP"" || '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            __w.Write("' == ""CPOEMEDICINESIP"" || '")
            ' The three tests are joined with ||. DISCPOE=Y alone hides the title bar and the
            ' close image, whatever Page is.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DISCPOE")))
            __w.Write("' == ""Y"") {" & vbCrLf & "                $('.TitleDisplay,#imgbtnclose').hide();" & vbCrLf & "            }" & vbCrLf & vbCrLf & "            if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            __w.Write("' == 'PATIENTINFOFROM') {" & vbCrLf & "                if ('")
            ' Hidval is checked only inside the PATIENTINFOFROM block. Hidval=1 with any other
            ' Page value has no effect here.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Hidval")))
            __w.Write("' == ""1"") {" & vbCrLf & "                    $('.TitleDisplay').hide();" & vbCrLf & "                    $('#imgbtnclose').hide();" & vbCrLf & "                }" & vbCrLf & "            }" & vbCrLf & "            if ('")
            ' mode=PR, PageFrom=VO and Page=PHYSIOTHERAPYREQPREVIEW each hide #imgbtnclose
            ' independently.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("mode")))
            __w.Write("' == 'PR') {" & vbCrLf & "                $('#imgbtnclose').hide();" & vbCrLf & "            }" & vbCrLf & vbCrLf & "            if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("PageFrom")))
            __w.Write("' == 'VO') {" & vbCrLf & "                $('#imgbtnclose').hide();" & vbCrLf & "            }" & vbCrLf & "            if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            __w.Write("' == 'PHYSIOTHERAPYREQPREVIEW') {" & vbCrLf & "                $('#imgbtnclose').hide();" & vbCrLf & "            }" & vbCrLf & vbCrLf & "            if ('")
            ' Popup and EntryFrom open a condition that the following resource slice continues, so
            ' the rest of that expression is in the resource text rather than in this method.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Popup")))
            __w.Write("' == 'Y' || '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("EntryFrom")))
            ' Offsets keep chaining: 868 + 303 = 1171, 1171 + 278 = 1449, 1449 + 274 = 1723, 1723
            ' + 279 = 2002. Changing a length without shifting every later offset would emit
            ' misaligned text.
            Me.WriteUTF8ResourceString(__w, 868, 303, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            Me.WriteUTF8ResourceString(__w, 1171, 278, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            Me.WriteUTF8ResourceString(__w, 1449, 274, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            Me.WriteUTF8ResourceString(__w, 1723, 279, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            Me.WriteUTF8ResourceString(__w, 2002, 277, True)
            ' This is the only place the from key is read. It is a different key from PageFrom,
            ' which is written earlier.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("from")))
            Me.WriteUTF8ResourceString(__w, 2279, 298, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            ' window.parent is the hosting frame's window; when the page is top-level it is the
            ' page itself. Page=PATIENTINFOFROM clicks #btnDialogClose there.
            __w.Write("' == ""PATIENTINFOFROM"") {" & vbCrLf & "                    window.parent.$(""#btnDialogClose"").click();" & vbCrLf & "                    if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Hidval")))
            __w.Write("' === 1) {" & vbCrLf & vbCrLf & "                    }" & vbCrLf & vbCrLf & "                }" & vbCrLf & "                else if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            __w.Write("' == ""PHYSIOTHERAPYPREVIEW"" || '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            ' The two physiotherapy Page values click #btnDiagClose instead, which is a different
            ' id from the PATIENTINFOFROM branch. The parent window must provide the id that each
            ' branch uses.
            __w.Write("' == ""PHYSIOTHERAPYPREVRESULTS"") {" & vbCrLf & "                    window.parent.$(""#btnDiagClose"").click();" & vbCrLf & vbCrLf & vbCrLf & "                }" & vbCrLf & vbCrLf & "                else if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            Me.WriteUTF8ResourceString(__w, 2577, 285, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            Me.WriteUTF8ResourceString(__w, 2862, 287, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            Me.WriteUTF8ResourceString(__w, 3149, 286, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            Me.WriteUTF8ResourceString(__w, 3435, 313, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            __w.Write("' == ""CPOEMEDICINESOP"" || '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Page")))
            Me.WriteUTF8ResourceString(__w, 3748, 2005, True)
            ' The type key is written between two resource slices, 3748 + 2005 = 5753 and 5753 +
            ' 1090 = 6843.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("type")))
            Me.WriteUTF8ResourceString(__w, 5753, 1090, True)
            ' ArSlno, pt_no and VisitNo are written as string literals into paramData.PtNo,
            ' paramData.visitNo and the property that the previous slice names. Missing keys
            ' become empty strings.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("ArSlno")))
            __w.Write("';" & vbCrLf & "            paramData.PtNo = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            __w.Write("';" & vbCrLf & "            paramData.visitNo = '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("VisitNo")))
            ' This slice ends at 6843 + 6518 = 13361, which is exactly where the title div's
            ' resource literal starts. The head and body share one sequence of offsets.
            Me.WriteUTF8ResourceString(__w, 6843, 6518, True)
            ' stlCustom comes after every stylesheet and script, so CSS set on it at run time
            ' follows the linked sheets and wins ties of equal specificity.
            parameterContainer.Controls(7).RenderControl(__w)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlspTitle() As HtmlGenericControl
            ' The span's fixed text is a literal child. Code can still change or replace it
            ' through spTitle.
            Dim __ctrl As HtmlGenericControl = New HtmlGenericControl("span")
            spTitle = __ctrl
            __ctrl.ID = "spTitle"
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl("Print Preview"))
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControldivtitle() As HtmlGenericControl
            ' The class TitleDisplay is the hook that the ready script uses to hide this bar for
            ' the CPOE pages, DISCPOE=Y and PATIENTINFOFROM with Hidval=1.
            Dim __ctrl As HtmlGenericControl = New HtmlGenericControl("div")
            divtitle = __ctrl
            CType(__ctrl, IAttributeAccessor).SetAttribute("class", "TitleDisplay")
            __ctrl.ID = "divtitle"
            Dim titleSpan As HtmlGenericControl = __BuildControlspTitle()
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(titleSpan)
            ' Literal taken from the resource at offset 13361, length 383. The next body literal
            ' starts at 13361 + 383 = 13744.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(13361, 383, True))
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlimgPrint() As HtmlImage
            ' The image has no click handler of its own. Clicks reach the anchor around it, which
            ' the form builder writes with href javascript:window.print().
            Dim __ctrl As HtmlImage = New HtmlImage()
            imgPrint = __ctrl
            __ctrl.Src = "../Img/Icon_Print.jpg"
            __ctrl.Alt = "Print"
            CType(__ctrl, IAttributeAccessor).SetAttribute("title", "Print Report [Alt+P]")
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "border: none;cursor:pointer;")
            __ctrl.ID = "imgPrint"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlimgPrintCertificate() As HtmlImage
            ' Starts hidden through display: none in its inline style. It becomes visible only if
            ' script or server code changes that style.
            Dim __ctrl As HtmlImage = New HtmlImage()
            imgPrintCertificate = __ctrl
            __ctrl.Src = "../Img/Icon_Print.jpg"
            __ctrl.Alt = "Print"
            CType(__ctrl, IAttributeAccessor).SetAttribute("title", "Print Report")
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "border: none;cursor:pointer;" & vbCrLf & "                display: none;")
            __ctrl.ID = "imgPrintCertificate"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblInvestOn() As HtmlGenericControl
            ' Holds only whitespace at build time. Any visible text must come from code that uses
            ' lblInvestOn.
            Dim __ctrl As HtmlGenericControl = New HtmlGenericControl("label")
            lblInvestOn = __ctrl
            __ctrl.ID = "lblInvestOn"
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                "))
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblFrom() As HtmlGenericControl
            ' lblFrom and lblTo share the bold blue style and start empty.
            Dim __ctrl As HtmlGenericControl = New HtmlGenericControl("label")
            lblFrom = __ctrl
            __ctrl.ID = "lblFrom"
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "font-weight: bold; color: rgb(23, 133, 230);")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblInvgstTo() As HtmlGenericControl
            Dim __ctrl As HtmlGenericControl = New HtmlGenericControl("label")
            lblInvgstTo = __ctrl
            __ctrl.ID = "lblInvgstTo"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControllblTo() As HtmlGenericControl
            Dim __ctrl As HtmlGenericControl = New HtmlGenericControl("label")
            lblTo = __ctrl
            __ctrl.ID = "lblTo"
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "font-weight: bold; color: rgb(23, 133, 230);")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltxtFrom() As HtmlInputText
            ' txtFrom and txtTo follow the literal text written before each of them and are
            ' reachable from code through their fields.
            Dim __ctrl As HtmlInputText = New HtmlInputText()
            txtFrom = __ctrl
            __ctrl.ID = "txtFrom"
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "text")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltxtTo() As HtmlInputText
            Dim __ctrl As HtmlInputText = New HtmlInputText()
            txtTo = __ctrl
            __ctrl.ID = "txtTo"
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "text")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControldivPeriod() As HtmlGenericControl
            ' Child order defines the visible row: a literal opens a label containing the fixed
            ' text Doctor's Orders, then lblInvestOn, lblFrom, lblInvgstTo and lblTo with &nbsp;
            ' spacers, then resource slices around the two inputs.
            Dim __ctrl As HtmlGenericControl = New HtmlGenericControl("div")
            divPeriod = __ctrl
            __ctrl.ID = "divPeriod"
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "margin-top: 17px; height: 20px; background-color: rgb(236, 236, 236);" & vbCrLf & "            padding: 7px; font-size: 16px;")
            Dim investOnLabel, fromLabel, investToLabel, toLabel As HtmlGenericControl
            Dim fromText, toText As HtmlInputText
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <label style=""vertical-align: super;"">" & vbCrLf & "                Doctor's Orders" & vbCrLf & "                "))
            investOnLabel = __BuildControllblInvestOn()
            parser.AddParsedSubObject(investOnLabel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                &nbsp;"))
            fromLabel = __BuildControllblFrom()
            parser.AddParsedSubObject(fromLabel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                &nbsp;"))
            investToLabel = __BuildControllblInvgstTo()
            parser.AddParsedSubObject(investToLabel)
            parser.AddParsedSubObject(New LiteralControl("&nbsp;"))
            toLabel = __BuildControllblTo()
            parser.AddParsedSubObject(toLabel)
            ' Three consecutive resource literals: 13744 + 430 = 14174 and 14174 + 259 = 14433.
            ' The last one runs to 14433 + 428 = 14861.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(13744, 430, True))
            fromText = __BuildControltxtFrom()
            parser.AddParsedSubObject(fromText)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(14174, 259, True))
            toText = __BuildControltxtTo()
            parser.AddParsedSubObject(toText)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(14433, 428, True))
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlgrdList() As GridView
            ' ApplyStyleSheetSkin runs before the explicit settings, so CssClass, GridLines, Width
            ' and the empty-row alignment below override any stylesheet theme skin.
            Dim __ctrl As GridView = New GridView()
            grdList = __ctrl
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "grdList"
            __ctrl.CssClass = "CommonTable"
            ' AutoGenerateColumns is False and no columns are declared here, so the grid shows
            ' fields only for columns that code adds through grdList.
            __ctrl.AutoGenerateColumns = False
            __ctrl.GridLines = GridLines.None
            __ctrl.Width = New Unit(100.0R, UnitType.Percentage)
            __ctrl.EmptyDataRowStyle.HorizontalAlign = HorizontalAlign.Center
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlPrintAreaDiv() As HtmlGenericControl
            ' The grid's only wrapper. Its id, PrintAreaDiv, lets code or script target the
            ' printable block.
            Dim __ctrl As HtmlGenericControl = New HtmlGenericControl("div")
            PrintAreaDiv = __ctrl
            __ctrl.ID = "PrintAreaDiv"
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "display: block")
            Dim grid As GridView
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            grid = __BuildControlgrdList()
            parser.AddParsedSubObject(grid)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlbtSort() As HtmlInputButton
            ' Hidden button with no server handler attached here. It can only be triggered from
            ' script or given a handler by code that uses btSort.
            Dim __ctrl As HtmlInputButton = New HtmlInputButton()
            btSort = __ctrl
            __ctrl.ID = "btSort"
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "button")
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "display: none")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidFdte() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            hidFdte = __ctrl
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hidFdte"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidTdte() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            hidTdte = __ctrl
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hidTdte"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidOpnKey() As HtmlInputHidden
            ' hidOpnKey starts at "0", whereas hiduserRights and hdnPatEmail start empty.
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            hidOpnKey = __ctrl
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hidOpnKey"
            __ctrl.Value = "0"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhiduserRights() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            hiduserRights = __ctrl
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hiduserRights"
            __ctrl.Value = ""
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhdnPatEmail() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            hdnPatEmail = __ctrl
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hdnPatEmail"
            __ctrl.Value = ""
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlfrmPrintPreview() As HtmlForm
            Dim __ctrl As HtmlForm = New HtmlForm()
            frmPrintPreview = __ctrl
            __ctrl.ID = "frmPrintPreview"
            Dim titleDiv As HtmlGenericControl
            Dim userRightsHidden, patEmailHidden As HtmlInputHidden
            Dim printImage, printCertificateImage As HtmlImage
            Dim periodDiv, printArea As HtmlGenericControl
            Dim sortButton As HtmlInputButton
            Dim fromDateHidden, toDateHidden, opnKeyHidden As HtmlInputHidden
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            titleDiv = __BuildControldivtitle()
            parser.AddParsedSubObject(titleDiv)
            ' Opens #PGBorder and the fixed-position tool bar. The final literal of this method
            ' closes PGBorder after the last hidden field.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div id=""PGBorder"" style="""">" & vbCrLf & "        <div id=""divTools"" class=""tblReportTools"" style=""vertical-align: middle;right: 5px; top: 40px; position: fixed;    z-index: 1000;"">" & vbCrLf & "            <a href=""javascript:window.print();"">" & vbCrLf & "                "))
            printImage = __BuildControlimgPrint()
            parser.AddParsedSubObject(printImage)
            parser.AddParsedSubObject(New LiteralControl("</a>" & vbCrLf & "            " & vbCrLf & "            "))
            printCertificateImage = __BuildControlimgPrintCertificate()
            parser.AddParsedSubObject(printCertificateImage)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <img id=""imgbtnclose"" alt=""Close"" title=""Close [Alt+O]"" src=""../img/Icon_Close.jpg"" style=""border: none;cursor:pointer;""" & vbCrLf & "                onclick="""" />" & vbCrLf & "        </div>" & vbCrLf & "        "))
            periodDiv = __BuildControldivPeriod()
            parser.AddParsedSubObject(periodDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            printArea = __BuildControlPrintAreaDiv()
            parser.AddParsedSubObject(printArea)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            sortButton = __BuildControlbtSort()
            parser.AddParsedSubObject(sortButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            fromDateHidden = __BuildControlhidFdte()
            parser.AddParsedSubObject(fromDateHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            toDateHidden = __BuildControlhidTdte()
            parser.AddParsedSubObject(toDateHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            opnKeyHidden = __BuildControlhidOpnKey()
            parser.AddParsedSubObject(opnKeyHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            userRightsHidden = __BuildControlhiduserRights()
            parser.AddParsedSubObject(userRightsHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            patEmailHidden = __BuildControlhdnPatEmail()
            parser.AddParsedSubObject(patEmailHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "    "))
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As emr_printpreview_aspx)
            InitializeCulture()
            Dim head As HtmlHead
            Dim form As HtmlForm
            Dim parser As IParserAccessor = __ctrl
            ' The doctype and opening html tag are literal text, and the head and form builders
            ' supply everything between them and the closing tags.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            head = __BuildControl__control2()
            parser.AddParsedSubObject(head)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
            form = __BuildControlfrmPrintPreview()
            parser.AddParsedSubObject(form)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            ' ValidateInput enables request validation on this request. Reading a Request value
            ' that holds markup-like input then throws HttpRequestValidationException, including
            ' the reads in the head render method.
            Me.Request.ValidateInput()
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -336885168
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
