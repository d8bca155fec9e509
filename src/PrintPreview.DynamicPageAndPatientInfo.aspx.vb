#Region "Imports"
Imports System.Data
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.IO

#End Region

Partial Class EMR_PrintPreview

    Inherits System.Web.UI.Page

#Region "Dynamic Page Print Load And Actions"
    ''' <summary>
    ''' Builds the print preview of a dynamic page. It reads the request values, loads the
    ''' DynamicPageGenPrint.html template, fills its bracketed placeholders with hospital, patient,
    ''' heading, page body and admission data, sets the display toggles, and puts the finished
    ''' markup into PrintAreaDiv. Any exception is logged and a client-side error dialog is shown
    ''' instead.
    ''' </summary>
    Private Sub LoadEmrDynamicPagePrint()

        Dim oGenFun As GenFunction = New GenFunction
        Dim strhtml As String = ""
        Dim strHospitalName As String = ""
        Dim sPageFor As String = ""
        Dim sPatientNo As String = ""
        Dim sIPNo As String = ""
        Dim sPageTitle As String = ""
        Dim sOpnkey As String = ""
        Dim sIcnslno As String = ""
        Try

            Dim sPageTocall As String = ""
            Dim strDetls As String = ""

            ' sPageTocall is later passed as EdnType. VB names are case-insensitive, so
            ' sPageToCall at the DTO step is this same variable.
            sPageTocall = Request("PAGETYPE")


            ''----get the data and replace in html
            Dim strDoctorCode As String = ""


            sPatientNo = Request("PT_NO")
            sPageFor = Request("PageFor")
            sIPNo = Request("IPNO")
            sPageTitle = Request("PAGENAME")
            sOpnkey = Request("OPNKEY")
            sIcnslno = Request("ICNSLNO")
            Dim sVscslno As String = Request("VSCSLNO")
            Dim sAdmitDate As String = Request("AdmitDate")
            Dim sFromDate As String = Request("FrmDate")
            Dim sToDate As String = Request("ToDate")
            Dim strPageAction As String = Request("PageAction")

            ' Stays True unless a non-blank PriorOpnKey or PriorIcnSlno arrives. The flag is
            ' passed straight to LoadHTMLForDynamicPagePrint.
            Dim bPrintSavedDataOnly As Boolean = True
            Dim UserName As String = ""
            Dim EntDate As String = ""
            Dim priorOpnKey As String = ""
            Dim priorIcnSlno As String = ""

            ' Request returns Nothing when the key is in none of its collections, so each optional
            ' value is checked before Trim is called on it.
            If Not IsNothing(Request("PriorOpnKey")) Then
                priorOpnKey = Request("PriorOpnKey")
                If priorOpnKey.Trim.Length > 0 Then
                    bPrintSavedDataOnly = False

                End If
            End If

            If Not IsNothing(Request("DOCODE")) Then
                strDoctorCode = Request("DOCODE")
            End If
            If Not IsNothing(Request("UserName")) Then
                UserName = Request("UserName")
            End If
            If Not IsNothing(Request("EntDate")) Then
                EntDate = Request("EntDate")
            End If

            If Not IsNothing(Request("PriorIcnSlno")) Then
                priorIcnSlno = Request("PriorIcnSlno")
                If priorIcnSlno.Trim.Length > 0 Then
                    bPrintSavedDataOnly = False
                End If
            End If
            spTitle.InnerText = sPageTitle + " Print Preview"

            ''--get the template from html
            Dim strFilePath As String = Server.MapPath("~") & "\html\"
            ' The template lives in the html folder under the application root. The whole file is
            ' HtmlDecoded before any placeholder is replaced, so encoded entities in it reach the
            ' output as literal characters.
            Dim fi As New FileInfo(strFilePath + "DynamicPageGenPrint.html")
            Dim sr As StreamReader = fi.OpenText
            strhtml = Server.HtmlDecode(sr.ReadToEnd)
            sr.Close()

            ''--get  and set the hospital name

            oGenFun.HospitalInformation(strhtml, "")

            ''Replace the Patient Details In HTML String

            If sPatientNo.Trim.Length > 0 Then
                ' Patient placeholders are filled only when PT_NO is non-blank. Otherwise they
                ' stay in the template.
                PatientDetails(strhtml)

            End If
            ''--Replcaing the Heading

            strhtml = strhtml.Replace("[Heading]", Server.HtmlEncode(sPageTitle))
            ' The entry date and user name are encoded separately, while the joining " &nbsp By "
            ' is left as raw markup so the non-breaking space renders.
            strhtml = strhtml.Replace("[UserDateTime]", Server.HtmlEncode(EntDate) + " &nbsp By " + Server.HtmlEncode(UserName))
            ''--replaceing the details

            Dim objdto As New EMRIPDynamicPageGenerationDto
            ' The ICNSLNO value feeds both IcnSlno and DFC_SLNO.
            objdto.EdnType = sPageToCall
            objdto.DoctorCode = strDoctorCode
            objdto.PtNo = sPatientNo
            objdto.IcnSlno = sIcnslno
            objdto.DFC_SLNO = sIcnslno

            objdto.OpnKey = sOpnkey
            ' PageFor chooses the visit kind. "IP" carries the IP number and "OP" carries the
            ' visit serial. Any other value, including a missing one, becomes "OR" and leaves IpNo
            ' and VisitSlNo unset.
            If sPageFor = "IP" Then
                objdto.IpNo = sIPNo
                objdto.OPIP = "IP"
                objdto.VisitSlNo = ""
            ElseIf sPageFor = "OP" Then
                objdto.IpNo = ""
                objdto.OPIP = "OP"
                objdto.VisitSlNo = sVscslno
            Else
                objdto.OPIP = "OR"
            End If

            ' Len of Nothing is 0, so a missing PageAction gives the DTO "Consultation". The
            ' signature toggle further down tests the raw strPageAction, so in that case the
            ' signature block is still hidden.
            If Len(Request("PageAction")) > 0 Then
                objdto.FormAction = Request("PageAction")
            Else
                objdto.FormAction = "Consultation"
            End If

            objdto.CModule = Request("Cmodule")

            objdto.AdmitDate = sAdmitDate
            objdto.FromDate = sFromDate
            objdto.ToDate = sToDate

            objdto.PriorOpnKey = priorOpnKey
            objdto.PriorIcnSlno = priorIcnSlno

            Dim sBLL As New EMRIPDynamicPageGenerationBLL
            ' The business layer returns the page body as an HTML fragment, which replaces
            ' [Details] without further encoding.
            strDetls = sBLL.LoadHTMLForDynamicPagePrint(objdto, Nothing, bPrintSavedDataOnly, "")

            strhtml = strhtml.Replace("[Details]", strDetls)




            ''---based on above values hide displa where requested
            If sPageFor = "IP" Then
                ' For IP pages the patient's admission list holds every IP number. It is filtered
                ' to the requested one, and the admission date comes from IPD_DATE of the first
                ' match. Ward and bed come from IPAdmissionBLL.Getdata filtered the same way. The
                ' IP number is placed inside quotes in each Select filter expression.
                Dim dtPtDetl As New DataTable()
                Dim oPtIp As New PatientBLL
                Dim ipStr As String = ""
                dtPtDetl = oPtIp.GetPatientIPDetails(sPatientNo)
                If dtPtDetl.Rows.Count > 0 Then
                    '---- as the returns the all ipno's data taking only requrest ipno
                    If dtPtDetl.Select("IP_NO='" & sIPNo & "'", "").Length > 0 Then
                        dtPtDetl = dtPtDetl.Select("IP_NO='" & sIPNo & "'", "").CopyToDataTable()

                        Dim dtIpDetl As New DataTable
                        Dim oIpBllMedService As New IPAdmissionBLL()
                        dtIpDetl = oIpBllMedService.Getdata(sPatientNo, "")
                        If dtIpDetl.Select("IP_NO='" & sIPNo & "'").Length > 0 Then
                            dtIpDetl = dtIpDetl.Select("IP_NO='" & sIPNo & "'").CopyToDataTable()

                            strhtml = strhtml.Replace("[Ipno]", Server.HtmlEncode(sIPNo))
                            strhtml = strhtml.Replace("[AdmitDate]", oGenFun.GetDateString(CDate(dtPtDetl.Rows(0).Item("IPD_DATE")), "dd/MM/yyyy"))

                            ' [Ipdisplay] becomes table-row only when both lookups match. Every
                            ' other path sets it to none, which hides the row whose [Ipno],
                            ' [AdmitDate], [Ward] and [Bed] placeholders are left unreplaced.
                            strhtml = strhtml.Replace("[Ipdisplay]", "table-row")
                            If dtIpDetl.Rows.Count > 0 Then
                                ' IIf evaluates both branches, but only the DBNull test decides
                                ' the result, so a null ward or bed prints as an empty string.
                                strhtml = strhtml.Replace("[Ward]", IIf(IsDBNull(dtIpDetl.Rows(0)("nsc_desc")) = True, "", (dtIpDetl.Rows(0)("nsc_desc"))))
                                strhtml = strhtml.Replace("[Bed]", IIf(IsDBNull(dtIpDetl.Rows(0)("BDC_NO")) = True, "", (dtIpDetl.Rows(0)("BDC_NO"))))
                            Else
                                strhtml = strhtml.Replace("[Ipdisplay]", "none")
                            End If
                        Else
                            strhtml = strhtml.Replace("[Ipdisplay]", "none")
                        End If


                    Else
                        strhtml = strhtml.Replace("[Ipdisplay]", "none")
                    End If
                Else
                    strhtml = strhtml.Replace("[Ipdisplay]", "none")
                End If

                ' The patient details row is shown for IP and OP pages and hidden for any other
                ' PageFor value.
                strhtml = strhtml.Replace("[DisplayPatientDetl]", "table-row;")
            ElseIf sPageFor = "OP" Then
                strhtml = strhtml.Replace("[Ipdisplay]", "none")
                strhtml = strhtml.Replace("[DisplayPatientDetl]", "table-row;")

            Else
                strhtml = strhtml.Replace("[Ipdisplay]", "none")
                strhtml = strhtml.Replace("[DisplayPatientDetl]", "none")
            End If

            ' The signature block appears only when PageAction is exactly "Consultation", compared
            ' case-sensitively.
            If strPageAction = "Consultation" Then
                strhtml = strhtml.Replace("[SignDisplay]", "block")
            Else
                strhtml = strhtml.Replace("[SignDisplay]", "none")
            End If


            ' The print time uses a 12-hour clock with AM/PM, for example 05/03/2024 02:07:09 PM.
            strhtml = strhtml.Replace("[PrintDate]", oGenFun.GetDateString(DateTime.Now, "dd/MM/yyyy hh:mm:ss tt"))

            PrintAreaDiv.InnerHtml = strhtml

        Catch ex As Exception
            ' The log entry records the method name and the raw URL. RunScript then shows the
            ' failure to the user.
            oGenFun.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            oGenFun.RunScript(Me, "ShowError('Error','Failed To Load Data ')", True)
        End Try

    End Sub
    ''' <summary>
    ''' Produces "container|lastDescendant," pairs for rows whose control type is NEWDIV or
    ''' JUMPCHECKBOX. For example, if container 5 has children 6 and 7, and 7 has child 9, the
    ''' output is "5|9,". A container with no children maps to itself and is skipped. A Nothing
    ''' table yields "".
    ''' </summary>
    Function GetDivClosing(ByVal _dtData As DataTable) As String
       


        Dim cntrName As String = ""
        Dim rslt As String = ""

        If Not IsNothing(_dtData) Then
            Dim strClosing = ""


            For i = 0 To _dtData.Rows.Count - 1 Step 1

                If Not IsDBNull(_dtData.Rows(i)("EDC_CONTROLTYPE")) Then
                    If _dtData.Rows(i)("EDC_CONTROLTYPE") = "NEWDIV" Or _dtData.Rows(i)("EDC_CONTROLTYPE") = "JUMPCHECKBOX" Then
                        cntrName = _dtData.Rows(i)("EDN_SLNO").ToString
                        strClosing = getLastElementForCLosing(_dtData, cntrName)
                        If cntrName.Trim <> strClosing.Trim Then
                            rslt = rslt + cntrName.Trim + "|" + strClosing.Trim + ","
                        End If

                    End If
                End If


            Next

            Return rslt
        Else
            Return rslt
        End If


    End Function
    ''' <summary>
    ''' Descends from CntrId through the last row, in table order, whose EDN_PARENTSLNO equals the
    ''' current id. It stops at a row with no children and returns that id. The id is concatenated
    ''' unquoted into the filter, so it must form a valid numeric comparison. The id passed in comes
    ''' back unchanged when the table is Nothing, no child exists, or the child's EDN_SLNO is
    ''' DBNull.
    ''' </summary>
    Private Function getLastElementForCLosing(ByVal _dtData As DataTable, ByVal CntrId As String) As String

        Dim parentCntr As String = ""
        If Not IsNothing(_dtData) Then
            Dim dr = _dtData.Select("EDN_PARENTSLNO=" + CntrId, "").LastOrDefault
            If Not IsNothing(dr) Then

                If Not IsDBNull(dr("EDN_SLNO")) Then
                    CntrId = dr("EDN_SLNO")

                    If getLastElementForCLosing(_dtData, CntrId) <> "" Then
                        Return getLastElementForCLosing(_dtData, CntrId)

                    Else
                        Return CntrId
                    End If


                Else
                    Return CntrId
                End If

            Else
                Return CntrId
            End If

        Else
            Return CntrId
        End If


    End Function
    ''' <summary>
    ''' Returns ICC_DATA of the first row whose EDN_SLNO equals CntrId. A Nothing table, no matching
    ''' row, or a DBNull value all give "". The id is concatenated unquoted into the filter, as in
    ''' the lookup above.
    ''' </summary>
    Function GetSavedDataForControl(ByVal _dtData As DataTable, ByVal CntrId As String) As String

        Dim rslt As String = ""
        If Not IsNothing(_dtData) Then
            Dim dr = _dtData.Select("EDN_SLNO=" + CntrId, "").FirstOrDefault
            If Not IsNothing(dr) Then

                If IsDBNull(dr("ICC_DATA")) Then
                    rslt = ""

                Else
                    rslt = dr("ICC_DATA")
                End If

            Else
                rslt = ""
            End If

        Else
            rslt = ""
        End If

        Return rslt
    End Function
    ''' <summary>
    ''' Builds the patient information slip. It loads the PatientSlip.html template, fills patient
    ''' and hospital details, renders an insurance grid to HTML, and puts the result into [Details]
    ''' before assigning it to PrintAreaDiv.
    ''' </summary>
    Private Sub LoadPatientDetails()

        Dim oInsBLL As New InsuranceBLL()
        Dim oPatientBLL As New PatientBLL()
        Dim dtInsurance As New DataTable()

        Dim sPatientSlipTemp As String = ""
        Dim oGenFun As New GenFunction

        Try

            'set page title
            spTitle.InnerText = "Patient Information"

            'load patient slip template
            Dim strFilePath As String = Server.MapPath("~") & "\html\"
            Dim fi As New FileInfo(strFilePath + "PatientSlip.html")
            Dim sr As StreamReader = fi.OpenText
            sPatientSlipTemp = Server.HtmlDecode(sr.ReadToEnd)
            sr.Close()

            PatientDetails(sPatientSlipTemp)
            ' In VB, Nothing compares equal to "", so a missing PT_NO also skips the hospital
            ' information.
            If Request("PT_NO") <> "" Then
                oGenFun.HospitalInformation(sPatientSlipTemp, "")
            End If


            Dim strs As New StringWriter()
            Dim writer As New HtmlTextWriter(strs)
            ' The presence of ValidIns in the query string alone selects False for the second
            ' GetInsurances argument, whatever its value. The patient number comes from PT_NO,
            ' falling back to ViewState("PatientNo").
            If Not IsNothing(Request.QueryString("ValidIns")) Then
                If Not IsNothing(Request("PT_NO")) Then
                    dtInsurance = oInsBLL.GetInsurances(Request("PT_NO"), False)
                Else
                    dtInsurance = oInsBLL.GetInsurances(ViewState("PatientNo"), False)
                End If
            Else
                If Not IsNothing(Request("PT_NO")) Then
                    dtInsurance = oInsBLL.GetInsurances(Request("PT_NO"), True)
                Else
                    dtInsurance = oInsBLL.GetInsurances(ViewState("PatientNo"), True)
                End If

            End If

            ' Both added columns use the default String type. Rows are numbered in TODATE
            ' descending order, and the DataView below applies the same sort, so Sl# counts up
            ' down the grid. A row is Active when TODATE is today or later. A null TODATE is
            ' treated as yesterday and so shows Expired.
            dtInsurance.Columns.Add("Serial")
            dtInsurance.Columns.Add("Status")
            Dim rowcount As Integer = 0
            For Each dr As DataRow In dtInsurance.Select("", "TODATE DESC")
               
                rowcount = rowcount + 1
                dr("Serial") = rowcount
                dr("Status") = If(If(Not IsDBNull(dr("TODATE")), dr("TODATE"), DateTime.Today.AddDays(-1)) >= DateTime.Today, "Active", "Expired")
            Next
           
            grdList.EmptyDataText = "No Insurance details Found"
            grdList.ShowHeaderWhenEmpty = True

            ' Columns are appended to grdList on each call, and the format strings display both
            ' dates as dd/MM/yyyy.
            grdList.Columns.Add(CreateBoundField("Serial", "Sl#", "", HorizontalAlign.Left, True))
            grdList.Columns.Add(CreateBoundField("INSURANCENAME", "Insurance Name", "", HorizontalAlign.Left, True))
            grdList.Columns.Add(CreateBoundField("POLICYNAME", "Policy Name", "", HorizontalAlign.Left, True))
            grdList.Columns.Add(CreateBoundField("FROMDATE", "Start Date", "{0:dd/MM/yyyy}", HorizontalAlign.Left, True))
            grdList.Columns.Add(CreateBoundField("TODATE", "Expiry Date", "{0:dd/MM/yyyy}", HorizontalAlign.Left, True))
            grdList.Columns.Add(CreateBoundField("POLICYNUMBER", "Policy/Card No", "", HorizontalAlign.Left, True))
            grdList.Columns.Add(CreateBoundField("Status", "Status", "", HorizontalAlign.Left, True))
            Dim dvData As New DataView(dtInsurance)
            dvData.Sort = "TODATE DESC"
            grdList.DataSource = dvData
            grdList.DataBind()
            ' The grid is rendered into a StringWriter rather than the page, so its markup is
            ' inlined into the template string.
            grdList.RenderControl(writer)
            sPatientSlipTemp = sPatientSlipTemp.Replace("[Details]", strs.ToString)

            PrintAreaDiv.InnerHtml = sPatientSlipTemp

        Catch ex As Exception
            ' Unlike the dynamic page print, failures here are only logged and no error dialog is
            ' shown.
            oGenFun.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub

#End Region

End Class
