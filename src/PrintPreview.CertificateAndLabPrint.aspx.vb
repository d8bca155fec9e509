Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.IO
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports Cylaza.Sysatro.PdfGenerator
Imports System.Text.RegularExpressions

Partial Public Class EMR_PrintPreview
    Inherits System.Web.UI.Page

    Private Function LoadComplaints(ByVal sOpnKey As String) As String

        Dim dbFunctions As New ClassDbFunctions()
        Dim objEmrItemBLL As New EMRItemBLL()
        Dim dtComplaints As New DataTable()
        Dim sb As New StringBuilder()
        Dim objOpcDto As New OpConsultDto()
        Dim objOpcBLL As New OpConsultBLL()
        ' The consultation record is loaded first but is used only as the free-text fallback for
        ' history of complaints further down.
        objOpcDto = objOpcBLL.GetOpConsultation(Val(sOpnKey))


        ' Category "1" selects the chief complaint rows. Val turns a non-numeric visit key into 0,
        ' so such a key is queried as visit 0.
        dtComplaints = objEmrItemBLL.LoadCompExam(Val(sOpnKey), "1", "", "", "", "", 0)

        ' The table tags are always written, so a visit with no complaints and no history still
        ' returns an empty table rather than an empty string.
        sb.AppendLine(" <table class='TableData' style='width:100%;'>")

        ' The Complaints heading and column headers appear only when at least one chief complaint
        ' row exists.
        If dtComplaints.Rows.Count > 0 Then
            sb.AppendLine("   <tr>")
            sb.AppendLine("   <td colspan='2' class='PrintSubTitle'>Complaints</td>")
            sb.AppendLine("   </tr>")
            sb.AppendLine("    <tr>")
            sb.AppendLine("   <th class='TableHead' style='width:25%;' align='left' >Cheif Complaints</th>")
            sb.AppendLine("   <th class='TableHead' style='width:75%;' align='left'>Remarks</td></th>")
            sb.AppendLine("   </tr>")


        End If

        For Each row As DataRow In dtComplaints.Rows
            ' The period suffix is added only when Val(Period) is above 0. For example, Headache
            ' with Period 3 and PERIODTYPE Days prints as "Headache (3 Days)", and a Period of 0
            ' or blank prints only "Headache ". An unmapped period type yields "(3 )".
            sb.AppendLine("<tr><td>" & HttpUtility.HtmlEncode(row("DESCRIPTION").ToString()) & " " & IIf(Val(row("Period")) > 0, "(" & row("Period") & " " & GetPeriodType(row("PERIODTYPE")) & ")", "") & "</td>")
            sb.AppendLine("<td>" & HttpUtility.HtmlEncode(row("REMARKS").ToString()) & "</td></tr>")
        Next

        ' Category "2" returns the history rows. They reuse dtComplaints, which drops the chief
        ' complaint result that has already been written.
        dtComplaints = objEmrItemBLL.LoadCompExam(Val(sOpnKey), "2", "", "", "", "", 0)

        If dtComplaints.Rows.Count > 0 Then
            sb.AppendLine("<tr><td  class='PrintSubTitle'>History of Complaints</td><td>&nbsp;</td></tr>")
        End If

        ' Structured history rows take priority. The consultation's HistoryOfComplaints text is
        ' shown only when there are no category "2" rows and that text is not empty.
        If dtComplaints.Rows.Count > 0 Then

            For Each row As DataRow In dtComplaints.Rows
                sb.AppendLine("<tr><td  align='left'>" & HttpUtility.HtmlEncode(row("DESCRIPTION").ToString()) & "</td>")
                sb.AppendLine("<td align='left' >" & HttpUtility.HtmlEncode(row("REMARKS").ToString()) & "</td></tr>")
            Next

        ElseIf objOpcDto.HistoryOfComplaints.Length > 0 Then

            sb.AppendLine("<tr><td colspan='2' align='left' >" & HttpUtility.HtmlEncode(objOpcDto.HistoryOfComplaints) & "</td></tr>")

        End If

        sb.AppendLine("</table>")
        LoadComplaints = sb.ToString()

    End Function

    ''' <summary>
    ''' Builds the visit's diagnosis table, or returns an empty string when there are none. The
    ''' patient number comes from the PT_NO query value and the visit key from the argument.
    ''' </summary>
    Private Function LoadDiagnosis(ByVal sOpnKey As String) As String


        Dim DiagnosisBLL As New DiagnosisBLL()

        Dim lstDiagnosis As New System.Data.DataTable

        Dim sb As New StringBuilder()

        Dim bSecondaryShown As Boolean = False

        Dim bDiseaseShown As Boolean = False

        lstDiagnosis = DiagnosisBLL.LoadDiagnosis(Request("PT_NO"), sOpnKey, "", "")

        ' The table and its Diagnosis heading are opened only when rows exist. The closing tag
        ' further down uses the same test, so the markup stays balanced.
        If lstDiagnosis.Rows.Count > 0 Then
            sb.AppendLine(" <table class='TableData' style='width:100%;'>")
            sb.AppendLine("<tr ><td  class='PrintSubTitle'>Diagnosis</td><td>&nbsp;</td></tr>")
        End If

        ' Sorting ascending on ICD_LEVEL puts principal rows (1) first. Every level 1 row is
        ' labelled Principal, only the first level 2 row gets the Secondary label, and all other
        ' rows get a blank label cell. Levels 1, 2, 2 print as Principal, Secondary, blank.
        For Each row As DataRow In lstDiagnosis.Select("", "ICD_LEVEL")

            sb.AppendLine("    <tr>")

            If row("ICD_LEVEL") = 2 And bSecondaryShown = False Then
                bSecondaryShown = True
                sb.AppendLine("   <td style='width:15%;' >Secondary Diagnosis </td>")
            ElseIf row("ICD_LEVEL") = 1 Then
                sb.AppendLine("   <td>Principal Diagnosis </td>")
            Else
                sb.AppendLine("   <td>&nbsp;</td>")
            End If

            sb.AppendLine("<td><b>" & HttpUtility.HtmlEncode(row("ICD_CODE").ToString()) & "</b> - " & HttpUtility.HtmlEncode(row("ICD_DESC").ToString()) & "</td></tr>")

        Next


        If lstDiagnosis.Rows.Count > 0 Then
            sb.AppendLine("</table>")

        End If


        Return sb.ToString()


    End Function

    ''' <summary>
    ''' Renders the certificate given by CertID from an HTML template. It then does one of three
    ''' things: emails it as a PDF and writes a status code, streams it as a PDF download, or shows
    ''' it in PrintAreaDiv.
    ''' </summary>
    Private Sub LoadCertificate()


        Dim CertBll As New CertificateBLL()
        Dim oCrit As New Criteria()
        Dim oDodto As New DoctorDto()
        Dim oDobll As New DoctorBLL()
        Dim dtCert As New DataTable()
        Dim sHTML As String = ""
        Dim gen As New GenFunction()
        Dim sPDFFORMAT As String = "N"
        Try
            spTitle.InnerText = "Certificate"

            Dim sr As StreamReader

            Try

                Dim fiTemplate As FileInfo

                ' Templates are read from the html folder under the application root.
                Dim ReportPath As String = Server.MapPath("~") & "\html\"

                ' With Email=Y the mail template is tried first. If it cannot be opened, the
                ' normal print template is used instead.
                If Request("Email") = "Y" Then
                    Try
                        fiTemplate = New FileInfo(ReportPath & "CertificateMail.html")
                        sr = fiTemplate.OpenText()
                    Catch ex As Exception
                        fiTemplate = New FileInfo(ReportPath & "Certificate.html")
                        sr = fiTemplate.OpenText()
                    End Try


                Else
                    fiTemplate = New FileInfo(ReportPath & "Certificate.html")
                    sr = fiTemplate.OpenText()
                End If

                ' The template is HTML-decoded before any replacement, so placeholders are matched
                ' in the decoded text.
                sHTML = Server.HtmlDecode(sr.ReadToEnd())

                sr.Close()

                ' Hospital details are filled only when a patient number is present. Patient
                ' details are always filled.
                PatientDetails(sHTML)
                If Request("PT_NO") <> "" Then
                    gen.HospitalInformation(sHTML, "")
                End If


            Catch ex As Exception
                ' Any failure while reading or filling the template leaves just the [Details]
                ' placeholder. The certificate body then becomes the whole page, with no
                ' surrounding layout.
                sHTML = "[Details]"
            End Try

            ' PDF output is chosen when the template contains PDFFORMAT past its first character,
            ' since IndexOf must be above 0, or when PrintPDF=Y is passed.
            If sHTML.IndexOf("PDFFORMAT") > 0 Or Request("PrintPDF") = "Y" Then
                sPDFFORMAT = "Y"
            End If

            Dim writer As New StringWriter()
            Dim hw As New HtmlTextWriter(writer)
            ' The doctor is looked up only when DoCode is given. Otherwise oDodto stays a newly
            ' constructed DoctorDto.
            If Request("DoCode") <> "" Then
                oCrit.Add("DoCode", "=", Request("DoCode"), "")
                oDodto = oDobll.Retrieve(oCrit)(0)
            End If

            ' Only the first certificate row is used. With no row nothing is rendered, no mail is
            ' sent, and the title stays "Certificate".
            dtCert = CertBll.LoadCertificate(Request("CertID"))

            If dtCert.Rows.Count > 0 Then
                sHTML = sHTML.Replace("[Details]", dtCert.Rows(0).Item("Certificate").ToString().Trim())
                sHTML = sHTML.Replace("[CHEAD]", dtCert.Rows(0).Item("TemplateName").ToString().Trim())
                If oDodto.DocRegNo <> "" Then
                    sHTML = sHTML.Replace("[REGISTRATION]", "Reg No: " & oDodto.DocRegNo)
                Else
                    sHTML = sHTML.Replace("[REGISTRATION]", "")
                End If

                ' When ShowSignature is Y, the signing doctor's code and stored signature image
                ' are placed in the template. Otherwise [Signature] is removed.
                If dtCert.Rows(0).Item("ShowSignature").ToString() = "Y" Then

                    sHTML = sHTML.Replace("[SignDoCode]", dtCert.Rows(0).Item("DoctorCode").ToString())

                    Dim dobll As New DoctorBLL()
                    Dim sSignature() As Byte
                    Dim dtDoctor As New DataTable()
                    Dim sbSig As New StringBuilder()
                    dtDoctor = dobll.GetDoctorSignature(dtCert.Rows(0).Item("DoctorCode").ToString())

                    ' The image is added only when SIG is non-null, holds at least one byte and
                    ' passes IsValidImage. In every other case [Signature] is replaced with an
                    ' empty string.
                    If dtDoctor.Rows.Count > 0 AndAlso Not IsDBNull(dtDoctor.Rows(0)("SIG")) Then
                        If CType(dtDoctor.Rows(0)("SIG"), Byte()).Length > 0 Then
                            sSignature = dtDoctor.Rows(0)("SIG")

                            If IsValidImage(sSignature) Then
                                Dim ms As New MemoryStream(sSignature)
                                Dim htmlImg As New HtmlImage
                                ' The bytes are embedded as a base64 data URI labelled PNG. The
                                ' signature then travels inside the HTML string itself, which is
                                ' also the PDF source.
                                Dim str As String = "data:image/png;base64," & Convert.ToBase64String(ms.ToArray(), 0, ms.ToArray().Length)
                                htmlImg.Src = str
                                sbSig.AppendLine("<img src='" & str & "'  alt='' />")
                            End If
                        End If
                    End If

                    sHTML = sHTML.Replace("[Signature]", sbSig.ToString())

                Else
                    sHTML = sHTML.Replace("[Signature]", "")
                End If

                ' The email branch always ends the request with a status code written to the
                ' response. The page content and PDF download below are never reached on this
                ' path.
                If Request("Email") = "Y" Then

                    ' The address pattern is checked only when PatMailID is non-empty. With an
                    ' empty address the PDF is still generated, but no mail is sent and an empty
                    ' string is written.
                    If Request("PatMailID") <> "" AndAlso Not Regex.IsMatch(Request("PatMailID"), "^([0-9a-zA-Z]([-\.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$") Then
                        Response.Write("CERTINVAILDEMAILID")
                        Exit Sub
                    End If
                    ' The powered-by text is filled only in emailed certificates. The on-screen
                    ' path clears it further down.
                    sHTML = sHTML.Replace("[PoweredBy]", "Powered By Brarenor")

                    ''------ PDF File Generation-------------------
                    Dim objPDFGenerator As New PDFGenerator()
                    objPDFGenerator.SourceHtmlString = sHTML

                    Dim sPdfFileName As String = "Certificate_" & Request("pt_no") & ".pdf"


                    ' The PDF is built in memory for the attachment. Any non-blank ErrorString is
                    ' logged and ends the request with CERTEMAILERROR before any mail is
                    ' attempted.
                    Dim byteArr As Byte() = objPDFGenerator.GeneratePdfDocumentAsByte(False)
                    Dim sErrString As String = objPDFGenerator.ErrorString
                    If Trim(sErrString).Length > 0 Then
                        ' log error
                        gen.AddToLogFile("Certificate PDF : " & sErrString, Nothing, "", "")
                        Response.Write("CERTEMAILERROR")
                        Exit Sub
                    End If

                    Dim ms As New MemoryStream(byteArr)
                    Dim sSendMailMsg As String = ""
                    If Request("PatMailID") <> "" Then
                        ' The filled HTML is sent as the mail body with the PDF attached. The
                        ' Boolean result picks CERTEMAILSENT or CERTEMAILERROR.
                        If gen.SendAttachedMail(Request("PatMailID"), "Certificate_Patient ID  : " & Request("pt_no"), sHTML, "", "", True, ms, sPdfFileName) Then
                            sSendMailMsg = "CERTEMAILSENT"
                        Else
                            sSendMailMsg = "CERTEMAILERROR"
                        End If
                    End If
                    Response.Write(sSendMailMsg)
                    Exit Sub
                End If

                sHTML = sHTML.Replace("[PoweredBy]", "")
                PrintAreaDiv.InnerHtml = sHTML.Trim()

                ' The PDF download runs after the div has been filled. A generator error is only
                ' logged, so processing continues to the title update.
                If sPDFFORMAT = "Y" Then
                    ''------ PDF File Generation-------------------
                    Dim objPDFGenerator As New PDFGenerator()
                    objPDFGenerator.SourceHtmlString = sHTML

                    Dim sPdfFileName As String = "Certificate_" & Request("pt_no") & ".pdf"

                    objPDFGenerator.GenerateAndDownloadPdf(sPdfFileName, False, False)

                    Dim sErrString As String = objPDFGenerator.ErrorString
                    If Trim(sErrString).Length > 0 Then
                        ' log error
                        gen.AddToLogFile("Certificate PDF : " & sErrString, Nothing, "", "")

                    End If
                End If


                ' The page title becomes the certificate's template name, the same text used for
                ' [CHEAD].
                spTitle.InnerText = dtCert.Rows(0).Item("TemplateName").ToString().Trim()
            End If

        Catch ex As Exception

            ' Any exception is logged with the method name, message and raw URL and then
            ' swallowed. The page renders with whatever was set before the failure.
            gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try


    End Sub

    ''' <summary>
    ''' Maps a period type code to its display word. Any code outside the five listed cases gives an
    ''' empty string, so callers print no unit.
    ''' </summary>
    Private Function GetPeriodType(ByVal nCode As EMRItemDto.PeriodTypes) As String

        Dim strPeriodType As String = ""

        Select Case nCode

            Case EMRItemDto.PeriodTypes.Days
                strPeriodType = "Days"
            Case EMRItemDto.PeriodTypes.Weeks
                strPeriodType = "Weeks"

            Case EMRItemDto.PeriodTypes.Hours
                strPeriodType = "Hours"

            Case EMRItemDto.PeriodTypes.Months
                strPeriodType = "Months"

            Case EMRItemDto.PeriodTypes.Years
                strPeriodType = "Years"

            Case Else
                strPeriodType = ""

        End Select

        GetPeriodType = strPeriodType

    End Function

    ''' <summary>
    ''' Fills the TreatmentSlip template with patient, doctor, insurance and hospital details, then
    ''' inserts either radiology or lab results, depending on the Page query value, into
    ''' PrintAreaDiv.
    ''' </summary>
    Private Sub LoadLabResultPrint()

        Dim PatientBLL As New PatientBLL()
        Dim HospitalBLL As New HospitalBLL()

        Dim dtblPatient As New DataTable

        Dim sHospitalDetails As String = ""

        Dim OpcBll As New OpConsultBLL()
        Dim dtDoctor As New DataTable
        Dim DoBll As New DoctorBLL
        Dim Email As String = ""
        Dim HomeNo As String = ""
        Dim WorkNo As String = ""
        Dim MobileNo As String = ""
        Dim dtResult As New DataTable()
        Dim LabResultBLL As New LabResultBLL()
        Dim gen As New GenFunction()
        Try
            Dim RepType As String = Request("RepType")


            ' The doctor signature block is hidden on the client, since this slip carries no
            ' signature.
            RunScript("$('#DocSign').css('display','none');", True)
            spTitle.InnerText = ""
            Dim StrHtmlString As String = ""
            Dim sr As StreamReader
            Dim fiTemplate As FileInfo
            Dim ReportPath As String = Server.MapPath("~") & "\html\"
            fiTemplate = New FileInfo(ReportPath & "TreatmentSlip.html")
            sr = fiTemplate.OpenText()
            ' The template is decoded before replacement, as in LoadCertificate, so its
            ' placeholders match literally.
            StrHtmlString = Server.HtmlDecode(sr.ReadToEnd())
            sr.Close()


            dtblPatient = PatientBLL.GetPatientById(Request("PT_NO"), "", "", "", "")
            ' Single quotes in DoCode are doubled before being placed inside the quoted filter
            ' string.
            dtDoctor = DoBll.GetDatatable("A.DO_CODE = '" & Replace(Request("DoCode"), "'", "''") & "'", "", "", "")

            ' When the patient is not found, none of the patient, doctor, hospital or emergency
            ' placeholders are replaced. Only [Details], [Treatment], [MemberId], [Patient
            ' Treatment Summary] and [Lab] are still filled below.
            If dtblPatient.Rows.Count > 0 Then

                gen.HospitalInformation(StrHtmlString, "")

                StrHtmlString = StrHtmlString.Replace("[PatientID]", dtblPatient.Rows(0)("PT_NO"))
                ' ProperCase capitalises each word, so JOHN SMITH prints as John Smith.
                StrHtmlString = StrHtmlString.Replace("[PatientName]", StrConv(dtblPatient.Rows(0)("PTC_PTNAME"), VbStrConv.ProperCase))

                If Not (IsDBNull(dtblPatient.Rows(0)("PTC_LOADD1"))) And Not (IsDBNull(dtblPatient.Rows(0)("PTC_LOADD2"))) Then
                    StrHtmlString = StrHtmlString.Replace("[Address1]", dtblPatient.Rows(0)("PTC_LOADD1").ToString() & "," & dtblPatient.Rows(0)("PTC_LOADD2").ToString())

                Else
                    StrHtmlString = StrHtmlString.Replace("[Address1]", dtblPatient.Rows(0)("PTC_LOADD1").ToString() & dtblPatient.Rows(0)("PTC_LOADD2").ToString())


                End If

                If Not (IsDBNull(dtblPatient.Rows(0)("PTC_LOADD3"))) And Not (IsDBNull(dtblPatient.Rows(0)("PTC_LOADD4"))) Then

                    StrHtmlString = StrHtmlString.Replace("[Address2]", dtblPatient.Rows(0)("PTC_LOADD3").ToString() & "," & dtblPatient.Rows(0)("PTC_LOADD4").ToString())

                Else
                    StrHtmlString = StrHtmlString.Replace("[Address2]", dtblPatient.Rows(0)("PTC_LOADD3").ToString() & dtblPatient.Rows(0)("PTC_LOADD4").ToString())

                End If


                StrHtmlString = StrHtmlString.Replace("[Sex]", GetGender(dtblPatient.Rows(0)("PTC_SEX")))

                StrHtmlString = StrHtmlString.Replace("[Age]", dtblPatient.Rows(0)("PtAge").ToString())


                If IsDBNull(dtblPatient.Rows(0)("PTD_DOB")) Then

                    StrHtmlString = StrHtmlString.Replace("[DOB]", "")
                Else
                    ' Dates use the invariant dd/MM/yyyy form, so 5 March 1980 prints as
                    ' 05/03/1980 whatever the server culture is.
                    StrHtmlString = StrHtmlString.Replace("[DOB]", CType(dtblPatient.Rows(0)("PTD_DOB"), Date).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))


                End If

                ' The visit date comes straight from the request, so it is HTML-encoded before
                ' insertion.
                If Request("VisitDate").Trim().Length > 0 Then
                    StrHtmlString = StrHtmlString.Replace("[DoVisit]", Server.HtmlEncode(Request("VisitDate")))
                Else
                    StrHtmlString = StrHtmlString.Replace("[DoVisit]", "")
                End If

                StrHtmlString = StrHtmlString.Replace("[Home]", dtblPatient.Rows(0)("PTC_LOPHONE").ToString())
                StrHtmlString = StrHtmlString.Replace("[Work]", dtblPatient.Rows(0)("PT_NO"))
                StrHtmlString = StrHtmlString.Replace("[Email]", dtblPatient.Rows(0)("PTC_EMAIL").ToString())
                StrHtmlString = StrHtmlString.Replace("[Mobile]", dtblPatient.Rows(0)("PTC_MOBILE").ToString())

                ' Doctor placeholders are replaced only when a doctor row exists. Otherwise they
                ' stay in the output as written.
                If Not dtDoctor Is Nothing Then
                    If dtDoctor.Rows.Count > 0 Then

                        StrHtmlString = StrHtmlString.Replace("[DoctorName]", dtDoctor.Rows(0)("DocName").ToString())
                        StrHtmlString = StrHtmlString.Replace("[DocQualification]", dtDoctor.Rows(0)("DocQualification").ToString())
                        StrHtmlString = StrHtmlString.Replace("[Speciality]", dtDoctor.Rows(0)("DocSpeciality").ToString())
                        StrHtmlString = StrHtmlString.Replace("[RegNo]", dtDoctor(0)("DocRegNo").ToString())
                    End If
                End If
                StrHtmlString = StrHtmlString.Replace("[SourceOfInromation]", dtblPatient.Rows(0)("SOURCEOFINFORMATION").ToString())
                StrHtmlString = StrHtmlString.Replace("[Nationality]", dtblPatient.Rows(0)("PTC_NATIONALITY").ToString())
                StrHtmlString = StrHtmlString.Replace("[Religion]", dtblPatient.Rows(0)("RELIGION").ToString())
                StrHtmlString = StrHtmlString.Replace("[Occupation]", dtblPatient.Rows(0)("OCCUPATION").ToString())
                StrHtmlString = StrHtmlString.Replace("[MStatus]", dtblPatient.Rows(0)("MARRITALSTATUS").ToString())

                StrHtmlString = StrHtmlString.Replace("[NextKin]", dtblPatient.Rows(0)("NEXTOFKIN").ToString())
                StrHtmlString = StrHtmlString.Replace("[Relation]", dtblPatient.Rows(0)("KINRELATION").ToString())
                StrHtmlString = StrHtmlString.Replace("[Region]", dtblPatient.Rows(0)("REGION").ToString())

                StrHtmlString = StrHtmlString.Replace("[MLC]", "")
                StrHtmlString = StrHtmlString.Replace("[Dynamic]", "")
                ' The print time uses 12-hour format with AM/PM, so 14:05:09 prints as 02:05:09
                ' PM.
                StrHtmlString = StrHtmlString.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))

                Dim sRegDate As String

                If IsDBNull(dtblPatient.Rows(0)("PTD_DATE")) Then
                    sRegDate = ""

                Else

                    sRegDate = CType(dtblPatient.Rows(0)("PTD_DATE"), Date).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)

                End If

                StrHtmlString = StrHtmlString.Replace("[RegDate]", sRegDate)
                ' The operator name comes from the session and is shown in proper case.
                StrHtmlString = StrHtmlString.Replace("[UserName]", StrConv(Session("UserName"), VbStrConv.ProperCase))
                Dim objHospitalSettings As New HospitalSettingsDto
                Dim objSettingsBLL As New SettingsBLL()

                objHospitalSettings = objSettingsBLL.GetHospitalSettings()

                If objHospitalSettings.EmergencyPhoneNumber <> "" Then

                    StrHtmlString = StrHtmlString.Replace("[EmergencyNo]", objHospitalSettings.EmergencyPhoneNumber)

                Else
                    StrHtmlString = StrHtmlString.Replace("[EmergencyNo]", "")


                End If

            End If

            Dim writer As New StringWriter()
            Dim hw As New HtmlTextWriter(writer)

            Dim ocBll As New OpConsultBLL()
            Dim oOpc As New OpConsultDto()
            Dim sLabResults As String = ""
            Dim Patienttype As String = ""

            StrHtmlString = StrHtmlString.Replace("[Details]", "")
            StrHtmlString = StrHtmlString.Replace("[Treatment]", "")


            oOpc = ocBll.GetOpConsultation(Request("VisitNo"), Request("pt_no"), Request("DoCode"), "N")


            If oOpc.InsuranceSlNo.Length > 0 Then
                Dim inbll As New InsuranceBLL
                Dim odto As New InsuranceDto
                odto = inbll.GetInsurancesByInsSlNo(oOpc.InsuranceSlNo)

                ' A blank member ID falls back to the policy number. [MemberId] is emptied only
                ' when both are blank or there is no insurance serial number.
                If odto.InsuranceMemberID.Trim().Length = 0 Then odto.InsuranceMemberID = odto.PolicyNumber

                If odto.InsuranceMemberID.Length > 0 Then
                    StrHtmlString = StrHtmlString.Replace("[MemberId]", odto.InsuranceMemberID.Trim())
                Else
                    StrHtmlString = StrHtmlString.Replace("[MemberId]", "")

                End If


            Else
                StrHtmlString = StrHtmlString.Replace("[MemberId]", "")

            End If

            ' Page=RADIOLOGY selects radiology results and heading. Any other value, including
            ' none, selects lab results.
            If (Request("Page") = "RADIOLOGY") Then

                sLabResults = LoadRadiology()
                StrHtmlString = StrHtmlString.Replace("[Patient Treatment Summary]", "Radiology Results")
            Else

                sLabResults = LoadLabResultNew()

                StrHtmlString = StrHtmlString.Replace("[Patient Treatment Summary]", "Lab Results")
            End If

            ' The section heading is prefixed only to non-empty results. With no results [Lab] is
            ' simply removed.
            If sLabResults <> "" Then
                If (Request("Page") = "RADIOLOGY") Then
                    sLabResults = "<h3 class='PrintSubTitle' >Radiology Results</h3> <br/>" & sLabResults
                Else
                    sLabResults = "<h3 class='PrintSubTitle' >Lab Result</h3> <br/>" & sLabResults
                End If

            End If

            StrHtmlString = StrHtmlString.Replace("[Lab]", sLabResults)

            ' The div is set only after every replacement succeeds. An exception earlier leaves it
            ' unchanged.
            PrintAreaDiv.InnerHtml = StrHtmlString

        Catch e As Exception

            ' Exceptions are logged with method name and raw URL and then swallowed, so the
            ' request still completes.
            gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & e.Message & " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, e, "", "")

        End Try

    End Sub
End Class
