Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Partial Public Class EMR_PrintPreview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns a script block that renders a chart into the element with id sDivId. Any chart
    ''' already registered as ChartId_flash is disposed first, so repeated calls on one page keep
    ''' only the newest chart under that id. sXml is inserted between double quotes in the script,
    ''' so it must not contain an unescaped double quote or the generated JavaScript will not parse.
    ''' </summary>
    Private Function GetChart(ByVal sChartType As String, ByVal sWidth As String, ByVal sHeight As String, ByVal sDivId As String, ByVal sXml As String) As String
        Dim strDoc As String = ""
        strDoc = "<script type='text/javascript'>  "
        strDoc &= "FusionCharts.setCurrentRenderer('javascript');"
        strDoc &= "if (FusionCharts('ChartId_flash')) FusionCharts('ChartId_flash').dispose();"
        strDoc &= ("var chart = new FusionCharts('" + sChartType + "', 'ChartId_flash', '") + sWidth + "', '" + sHeight + "', '0', '1');"
        strDoc &= ("chart.setXMLData( """ + sXml + """ );")
        strDoc &= ("chart.render('" & sDivId) + "');"
        strDoc &= "</script>"
        GetChart = strDoc
    End Function

    ''' <summary>
    ''' Fills InformedConsent.htm with hospital, patient, doctor, ward and bed, consent and
    ''' procedure values, and hides one language section. It shows the result in PrintAreaDiv and,
    ''' when the template contains PDFFORMAT, also downloads it as
    ''' InformedConsent_&lt;pt_no&gt;.pdf. Exceptions are logged and swallowed.
    ''' </summary>
    Private Sub LoadInformedConsent()
        Dim objInv As New InvestigationBLL
        Dim dtConsent As New DataTable
        Dim strEMR As String = ""
        Dim strFile As String
        Dim sbDoc As New System.Text.StringBuilder
        Dim genFun As New GenFunction

        Dim strDate, strDateEng As String
        Dim strEMRFilter As String = ""
        Dim strPrev As String = ""
        Dim strEMRDiff As String = ""
        Dim strEMRComma As String = ""
        Dim strModule As String = ""
        Dim Prevpage As Integer = 0
        Dim strEMRCodeFilter As String = ""
        Dim strIncludedCode As String = ""
        Dim PrevEMRName As String = ""
        Dim strPdfSplit As String = "N"

        Dim dtEMRSettings As New DataTable
        Dim dtItems As New DataTable

        Dim dtHospital As New HospitalSettingsDto

        Dim bIsVisitExists As Boolean
        Dim IpNo As String = ""
        Dim VisitNo As String = ""

        Try
            Dim filepath As String = Server.MapPath("~") & "\html\"

            Dim oFile As System.IO.FileInfo
            oFile = New System.IO.FileInfo(filepath & "InformedConsent.htm")
            Dim oRead As System.IO.StreamReader = oFile.OpenText()
            strEMR = Server.HtmlDecode(oRead.ReadToEnd())
            oRead.Close()
            ' An empty string is passed as the second argument, unlike the assessment summary,
            ' which passes Mhcode.
            Call genFun.HospitalInformation(strEMR, "")
            PatientDetails(strEMR)

            Dim doctorForm As String = ""
            Dim doccode As String
            Dim Condition As String = ""
            ' As in the assessment summary, the marker counts only when it is found after the
            ' first character of the template.
            If strEMR.IndexOf("PDFFORMAT") > 0 Then
                strPdfSplit = "Y"
            End If


            Dim dbDoctor As DatabaseManager
            Dim oDoctor As New DoctorDto
            Dim objDoctor As New DoctorBLL
            Dim objVisit As New IPConsultBLL
            Dim criteria As New Criteria
            Dim objSettings As New SettingsBLL
            Dim DocSettings As New DoctorSettingsDto
            dtHospital = objSettings.GetHospitalSettings


            ' Doctor settings and doctor details are both keyed on the DoCode query value.
            ' Retrieve(criteria)(0) has no fallback, so an unknown code throws, the exception is
            ' logged and the print area is not filled.
            DocSettings = objSettings.GetDoctorSettings(Request("DoCode"))

            criteria.Add("DoCode", "=", Request("DoCode"), "")
            oDoctor = objDoctor.Retrieve(criteria)(0)

            strEMR = strEMR.Replace("[DoctorName]", oDoctor.DocName.ToString)
            strEMR = strEMR.Replace("[DocQualification]", oDoctor.DocQualification.ToString)
            strEMR = strEMR.Replace("[Speciality]", oDoctor.Speciality.ToString)
            ' The visit-date caption is always the literal word "Date" here.
            strEMR = strEMR.Replace("[capVisitDate]", "Date")
            ' In Visual Basic, comparing a string with "" treats Nothing as empty, so a setting
            ' that is Nothing also clears the token instead of leaving the placeholder.
            If DocSettings.DrConsultType <> "" Then
                strEMR = strEMR.Replace("[ConsultType]", DocSettings.DrConsultType)
            Else
                strEMR = strEMR.Replace("[ConsultType]", "")
            End If

            If DocSettings.DirectOPDNumber <> "" Then
                strEMR = strEMR.Replace("[OPDNumber]", DocSettings.DirectOPDNumber)
            Else
                strEMR = strEMR.Replace("[OPDNumber]", "")
            End If

            Dim dtIPDetails As New DataTable
            ' A missing IPNo compares equal to "", so that path uses visitno. When IPNo is
            ' present, it becomes the visit number, and ward and bed come from the admission row
            ' whose IP_NO matches.
            If Request("IPNo") <> "" Then
                VisitNo = Request("IPNo")

                Dim dtWard As New DataTable
                Dim objIPAdmission As New IPAdmissionBLL
                dtWard = objIPAdmission.Getdata(Request("PT_NO"), "")

                If dtWard.Select("IP_NO='" & Request("IPNo") & "'").Length > 0 Then
                    ' The matching rows are copied into a new table so that Rows(0) is the
                    ' admission for this IPNo. A DBNull ward or bed prints as an empty string.
                    dtWard = dtWard.Select("IP_NO='" & Request("IPNo") & "'").CopyToDataTable
                    strEMR = strEMR.Replace("[IPNO]", Server.HtmlEncode(Request("IPNo")))
                    strEMR = strEMR.Replace("[Ward]", IIf(IsDBNull(dtWard.Rows(0).Item("nsc_desc")), "", dtWard.Rows(0).Item("nsc_desc")))
                    strEMR = strEMR.Replace("[Bed]", IIf(IsDBNull(dtWard.Rows(0).Item("BDC_NO")), "", dtWard.Rows(0).Item("BDC_NO")))
                Else
                    ' An IPNo with no matching admission clears the IP, ward and bed tokens, but
                    ' VisitNo still holds that IPNo for the consent query.
                    strEMR = strEMR.Replace("[IPNO]", "")
                    strEMR = strEMR.Replace("[Ward]", "")
                    strEMR = strEMR.Replace("[Bed]", "")
                End If
            Else
                VisitNo = Request("visitno")
                strEMR = strEMR.Replace("[IPNO]", "")
                strEMR = strEMR.Replace("[Ward]", "")
                strEMR = strEMR.Replace("[Bed]", "")
            End If

            ' Val reads the leading number from consentcode: "15" gives 15, "15a" gives 15, and a
            ' missing or non-numeric value gives 0.
            dtConsent = objInv.LoadConsent(Request("PT_NO"), VisitNo, Request("docode"), Val(Request("consentcode")))
            ' Only the first consent row is used. Concatenating with "" turns DBNull columns into
            ' empty strings. With no rows, these tokens stay as literal placeholders.
            If dtConsent.Rows.Count > 0 Then
                strEMR = strEMR.Replace("[Treatment]", dtConsent.Rows(0).Item("TREATMENT") & "")
                strEMR = strEMR.Replace("[Surgeon]", dtConsent.Rows(0).Item("doc_name") & "")
                strEMR = strEMR.Replace("[SurgeonCode]", dtConsent.Rows(0).Item("SURGEON_CODE") & "")
                Dim strDateVal As String = ""
                ' The surgery date is printed with a 12-hour clock and AM/PM; a null date leaves
                ' [SurgeryDate] empty.
                If IsDBNull(dtConsent.Rows(0).Item("SURGERY_DATE")) = False Then
                    strDateVal = genFun.GetDateString(dtConsent.Rows(0).Item("SURGERY_DATE"), "dd/MM/yyyy hh:mm:ss tt")
                End If
                strEMR = strEMR.Replace("[SurgeryDate]", strDateVal)
            End If

            Dim dtProcedure As New DataTable
            Dim strProcedure As String = ""

            dtProcedure = objInv.LoadConsentProcedures(Val(Request("consentcode")), Request("Type"))
            If dtProcedure.Rows.Count > 0 Then
                ' Procedure descriptions are joined with a bare comma; for example, the rows "A"
                ' and "B" produce "A,B".
                For Each drdata As DataRow In dtProcedure.Rows
                    If strProcedure <> "" Then strProcedure = strProcedure & ","
                    strProcedure = strProcedure & drdata.Item("description")
                Next
            End If
            ' Language M hides the section marked [LanguageEng]; any other value, including none,
            ' hides the section marked [LanguageMal]. The token of the shown section is not
            ' replaced.
            If Request("Language") = "M" Then
                strEMR = strEMR.Replace("[LanguageEng]", "display:none;")

            Else
                strEMR = strEMR.Replace("[LanguageMal]", "display:none;")

            End If
            strEMR = strEMR.Replace("[Surgery]", strProcedure)

            PrintAreaDiv.InnerHtml = strEMR

            ' A non-empty PDF error is logged, then rethrown into the catch below, so it is logged
            ' twice. PrintAreaDiv already holds the HTML by then.
            If strPdfSplit = "Y" Then
                Dim strFileName As String
                Dim generator As New Cylaza.Sysatro.PdfGenerator.PDFGenerator()
                generator.SourceHtmlString = strEMR
                strFileName = "InformedConsent_" & Request("pt_no") & ".pdf"
                generator.GenerateAndDownloadPdf(strFileName, False, False)
                Dim strError As String = generator.ErrorString
                If Trim(strError).Length > 0 Then
                    genFun.AddToLogFile("LoadInformedConsent:" & strError, Nothing, "", "")
                    Throw New Exception(strError)
                End If
            End If

        Catch ex As Exception
            genFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Fills ReferenceRequest.htm with the requesting doctor, the target doctor and department, the
    ''' request type, remarks, dates and reply notes for one reference request. It shows the result
    ''' in PrintAreaDiv and, when the template contains PDFFORMAT, downloads it as
    ''' ConsultationRequest_&lt;pt_no&gt;.pdf. Exceptions are logged and swallowed.
    ''' </summary>
    Private Sub LoadReferenceRequest()
        Dim objCont As New ReferenceBLL
        Dim dtReq As New DataTable
        Dim strEMR As String = ""
        Dim strFile As String
        Dim sbDoc As New System.Text.StringBuilder
        Dim genFun As New GenFunction

        Dim strDate, strDateEng As String
        Dim strEMRFilter As String = ""
        Dim strPrev As String = ""
        Dim strEMRDiff As String = ""
        Dim strEMRComma As String = ""
        Dim strModule As String = ""
        Dim Prevpage As Integer = 0
        Dim strEMRCodeFilter As String = ""
        Dim strIncludedCode As String = ""
        Dim PrevEMRName As String = ""
        Dim strPdfSplit As String = "N"

        Dim dtEMRSettings As New DataTable
        Dim dtItems As New DataTable

        Try
            Dim filepath As String = Server.MapPath("~") & "\html\"

            Dim oFile As System.IO.FileInfo
            oFile = New System.IO.FileInfo(filepath & "ReferenceRequest.htm")
            Dim oRead As System.IO.StreamReader = oFile.OpenText()
            strEMR = Server.HtmlDecode(oRead.ReadToEnd())
            oRead.Close()
            Call genFun.HospitalInformation(strEMR, "")
            PatientDetails(strEMR)

            Dim doctorForm As String
            Dim doccode As String
            Dim Condition As String = ""
            If strEMR.IndexOf("PDFFORMAT") > 0 Then
                strPdfSplit = "Y"
            End If


            Dim dbDoctor As DatabaseManager
            Dim oDoctor As New DoctorDto
            Dim objDoctor As New DoctorBLL
            Dim objVisit As New IPConsultBLL
            Dim criteria As New Criteria
            Dim objSettings As New SettingsBLL
            Dim DocSettings As New DoctorSettingsDto
            DocSettings = objSettings.GetDoctorSettings(Request("DoCode"))

            criteria.Add("DoCode", "=", Request("DoCode"), "")
            ' The doctor from DoCode is also the requester: the doctor's name and department fill
            ' [ReqBy] and [ReqByDept] below. An unknown code throws at the (0) index and nothing
            ' is rendered.
            oDoctor = objDoctor.Retrieve(criteria)(0)

            strEMR = strEMR.Replace("[DoctorName]", oDoctor.DocName.ToString)
            strEMR = strEMR.Replace("[DocQualification]", oDoctor.DocQualification.ToString)
            strEMR = strEMR.Replace("[Speciality]", oDoctor.Speciality.ToString)
            strEMR = strEMR.Replace("[capVisitDate]", "Date")
            ' The requesting doctor code is HTML-encoded before insertion, as is IPNo below.
            strEMR = strEMR.Replace("[ReqDocode]", Server.HtmlEncode(Request("DoCode")))
            If DocSettings.DrConsultType <> "" Then
                strEMR = strEMR.Replace("[ConsultType]", DocSettings.DrConsultType)
            Else
                strEMR = strEMR.Replace("[ConsultType]", "")
            End If

            If DocSettings.DirectOPDNumber <> "" Then
                strEMR = strEMR.Replace("[OPDNumber]", DocSettings.DirectOPDNumber)
            Else
                strEMR = strEMR.Replace("[OPDNumber]", "")
            End If

            Dim sw As New System.IO.StringWriter
            Dim hw As New System.Web.UI.HtmlTextWriter(sw)

            dtReq.Clear()
            ' The ward and bed rules match the informed consent form, but no visit number is
            ' derived here.
            If Request("IPNo") <> "" Then
                Dim dtWard As New DataTable
                Dim objIPAdmission As New IPAdmissionBLL
                dtWard = objIPAdmission.Getdata(Request("PT_NO"), "")

                If dtWard.Select("IP_NO='" & Request("IPNo") & "'").Length > 0 Then
                    dtWard = dtWard.Select("IP_NO='" & Request("IPNo") & "'").CopyToDataTable
                    strEMR = strEMR.Replace("[IPNO]", Server.HtmlEncode(Request("IPNo")))
                    strEMR = strEMR.Replace("[Ward]", IIf(IsDBNull(dtWard.Rows(0).Item("nsc_desc")), "", dtWard.Rows(0).Item("nsc_desc")))
                    strEMR = strEMR.Replace("[Bed]", IIf(IsDBNull(dtWard.Rows(0).Item("BDC_NO")), "", dtWard.Rows(0).Item("BDC_NO")))
                Else
                    strEMR = strEMR.Replace("[IPNO]", "")
                    strEMR = strEMR.Replace("[Ward]", "")
                    strEMR = strEMR.Replace("[Bed]", "")
                End If
            Else
                strEMR = strEMR.Replace("[IPNO]", "")
                strEMR = strEMR.Replace("[Ward]", "")
                strEMR = strEMR.Replace("[Bed]", "")
            End If

            ' The reference lookup is keyed on patient, doctor, module and VrqSlno, with
            ' Date.MinValue and empty strings for the other filters. Only the first returned row
            ' is used. When the result is Nothing or has no rows, every request and reply token
            ' stays literal.
            dtReq = objCont.GetReferenceItems(Request("PT_NO"), Request("DOCODE"), Date.MinValue, "", Request("Cmodule"), Request("VrqSlno"), "")
            If Not dtReq Is Nothing Then
                If dtReq.Rows.Count > 0 Then
                    strEMR = strEMR.Replace("[ReqBy]", oDoctor.DocName.ToString)
                    strEMR = strEMR.Replace("[ReqByDept]", oDoctor.DepartmentName.ToString)
                    strEMR = strEMR.Replace("[RefTo]", dtReq.Rows(0).Item("DOCTORTONAME"))
                    strEMR = strEMR.Replace("[RefToDept]", dtReq.Rows(0).Item("DocDeptDesc"))
                    ' At most one of the three tokens gets a check mark, chosen by VRC_REQTYPE: R
                    ' for routine, U for urgent, E for emergency. Any other value, or DBNull
                    ' (which becomes "" after the concatenation), leaves all three empty.
                    strEMR = strEMR.Replace("[ROUTINE]", IIf(dtReq.Rows(0).Item("VRC_REQTYPE") & "" = "R", "<b style='margin-right: 3px;'>&#10004;</b>", ""))
                    strEMR = strEMR.Replace("[URGENT]", IIf(dtReq.Rows(0).Item("VRC_REQTYPE") & "" = "U", "<b style='margin-right: 3px;'>&#10004;</b>", ""))
                    strEMR = strEMR.Replace("[EMERGENCY]", IIf(dtReq.Rows(0).Item("VRC_REQTYPE") & "" = "E", "<b style='margin-right: 3px;'>&#10004;</b>", ""))
                    ' CRLF is replaced before the lone CR and LF, so a Windows line break becomes
                    ' one <br /> rather than two.
                    strEMR = strEMR.Replace("[REMARKS]", dtReq.Rows(0).Item("VISITREMARKS").ToString.Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />"))
                    strEMR = strEMR.Replace("[ReqDate]", genFun.GetDateString(dtReq.Rows(0).Item("VRD_VISITDATE"), "dd/MM/yyyy"))
                    strEMR = strEMR.Replace("[ReqTime]", dtReq.Rows(0).Item("VREQTODATE"))
                    strEMR = strEMR.Replace("[ReqDr]", dtReq.Rows(0).Item("DOCTORTONAME"))

                    strEMR = strEMR.Replace("[NOTES]", dtReq.Rows(0).Item("ReplyRemark").ToString.Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />"))

                    '----------To--------------
                    sbDoc.Clear()

                    ' The "to" block reuses the same visit date, VREQTODATE value and target
                    ' doctor name as the request block above.
                    strEMR = strEMR.Replace("[ReqToDate]", genFun.GetDateString(dtReq.Rows(0).Item("VRD_VISITDATE"), "dd/MM/yyyy"))
                    strEMR = strEMR.Replace("[ReqToTime]", dtReq.Rows(0).Item("VREQTODATE"))
                    strEMR = strEMR.Replace("[ReqToDr]", dtReq.Rows(0).Item("DOCTORTONAME"))
                    ' The target doctor code is printed only once ReplyRemark is non-empty, so an
                    ' unanswered request shows no reply doctor code.
                    If dtReq.Rows(0).Item("ReplyRemark").ToString <> "" Then
                        strEMR = strEMR.Replace("[ReqToDocode]", dtReq.Rows(0).Item("VREQTODOCODE"))
                    Else
                        strEMR = strEMR.Replace("[ReqToDocode]", "")
                    End If


                End If
            End If


            sbDoc.Clear()

            PrintAreaDiv.InnerHtml = strEMR

            ' The PDF error handling matches the informed consent form: the error is logged,
            ' rethrown and logged again by the catch below.
            If strPdfSplit = "Y" Then
                Dim strFileName As String
                Dim generator As New Cylaza.Sysatro.PdfGenerator.PDFGenerator()
                generator.SourceHtmlString = strEMR
                strFileName = "ConsultationRequest_" & Request("pt_no") & ".pdf"
                generator.GenerateAndDownloadPdf(strFileName, False, False)
                Dim strError As String = generator.ErrorString
                If Trim(strError).Length > 0 Then
                    genFun.AddToLogFile("LoadReferenceRequest:" & strError, Nothing, "", "")
                    Throw New Exception(strError)
                End If
            End If

        Catch ex As Exception
            genFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


End Class
