Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.IO
Imports System.IO.Directory
Imports System.DateTime
Imports System.Security.AccessControl
Imports RtfToHtmlConverter
Imports System.Data.SqlClient
Imports System.Data
Imports Cylaza.Sysatro.PdfGenerator
Imports System.Data.Common
Imports System.Text
Imports SautinSoft


Partial Public Class EMR_PrintPreview
    Inherits System.Web.UI.Page

#Region "IPD CONSULT"

    ''' <summary>
    ''' Fills the AdmissionHistory.htm template with hospital, patient and doctor data, the doctor's
    ''' settings and the first admission-history row, then shows it in PrintAreaDiv. When the
    ''' template carries the PDFFORMAT marker, the same HTML is also sent as a PDF download. Any
    ''' exception is logged and swallowed, so the page still renders.
    ''' </summary>
    Private Sub LoadAdmissionHistory()
        Dim clsOpConsultBL As New OpConsultBLL
        Dim AdmissionHistory As New DataTable
        Dim HistoryTable As New DataTable
        Dim strTemplate As String = ""
        Dim strHtml As New StringBuilder
        Dim genFunction As New GenFunction
        Dim count As Integer
        Dim strPdfFormat = ""

        Dim MyFileStream As FileStream
        Dim MyReader As StreamReader
        Dim sInput As String
        Dim sComplaints As String = ""
        Dim sCourseInhospital As String = ""
        Dim sRecomendations As String = ""
        Dim sReview As String = ""

        Dim sAdmittingDoc As String = ""

        count = 0
        strPdfFormat = "N"


        Try
            Dim FilePath As String
            Dim MyFile As FileInfo

            FilePath = Server.MapPath("~") & "\html\"

            'Read the template file
            MyFile = New FileInfo(FilePath + "AdmissionHistory.htm")
            MyReader = MyFile.OpenText
            ' The whole template is HTML-decoded once, before any placeholder is replaced. The
            ' values put in afterwards are encoded separately, so the decoding never reaches them.
            strTemplate = Server.HtmlDecode(MyReader.ReadToEnd)
            MyReader.Close()

            'Hospital Information and Patient Deatils
            genFunction.HospitalInformation(strTemplate, "")
            PatientDetails(strTemplate)

            ' The marker switches on the PDF when found anywhere after the first character.
            ' Nothing below removes it, so it stays in the printed HTML.
            If strTemplate.IndexOf("PDFFORMAT") > 0 Then
                strPdfFormat = "Y"
            End If

            'Doctor Details
            Dim objdoctor As New DoctorDto
            Dim clsdoctorBLL As New DoctorBLL
            Dim clsIpconsultBLL As New IPConsultBLL
            Dim oCriteria As New Criteria
            Dim clsSettingBLL As New SettingsBLL
            Dim DrSettingsDto As New DoctorSettingsDto
            ' The doctor comes from the DoCode query value. When that doctor has no settings row,
            ' the DTO keeps its initial values.
            DrSettingsDto = clsSettingBLL.GetDoctorSettings(Request("DoCode"))

            oCriteria.Add("DoCode", "=", Request("DoCode"), "")
            ' This takes the first doctor matched, or a new empty DoctorDto when none is found, so
            ' the replacements below still run.
            objdoctor = If(clsdoctorBLL.Retrieve(oCriteria).ElementAtOrDefault(0), New DoctorDto)
            ' Values are HTML-encoded before insertion because the template is HTML; a name
            ' holding "<" or "&" prints as text, not markup.
            strTemplate = strTemplate.Replace("[DoctorName]", Server.HtmlEncode(objdoctor.DocName.ToString()))
            strTemplate = strTemplate.Replace("[DocQualification]", Server.HtmlEncode(objdoctor.DocQualification.ToString()))
            strTemplate = strTemplate.Replace("[Speciality]", Server.HtmlEncode(objdoctor.Speciality.ToString()))
            strTemplate = strTemplate.Replace("[capVisitDate]", "Date")


            ' In VB a Nothing string compares equal to "", so both an empty and a missing consult
            ' type clear the placeholder.
            If DrSettingsDto.DrConsultType <> "" Then
                strTemplate = strTemplate.Replace("[ConsultType]", Server.HtmlEncode(DrSettingsDto.DrConsultType))
            Else
                strTemplate = strTemplate.Replace("[ConsultType]", "")
            End If

            If DrSettingsDto.DirectOPDNumber <> "" Then
                strTemplate = strTemplate.Replace("[OPDNumber]", Server.HtmlEncode(DrSettingsDto.DirectOPDNumber))
            Else
                strTemplate = strTemplate.Replace("[OPDNumber]", "")
            End If

            'To render panel to html
            Dim sw As New StringWriter()
            Dim hw As New HtmlTextWriter(sw)

            AdmissionHistory.Clear()
            ' The rows are fetched by patient, visit number and OPIP, all taken from the query
            ' string. Only the first row fills the template.
            AdmissionHistory = clsOpConsultBL.GetAdmissionHistory(Request("pt_no"), Request("VisitNo"), Request("OPIP"))

            ' With no table or no rows, none of the admission placeholders below is replaced. Text
            ' such as [Complaints] then stays literally in the print.
            If AdmissionHistory IsNot Nothing Then
                If AdmissionHistory.Rows.Count > 0 Then
                    Dim row1 As DataRow = AdmissionHistory.Rows(0)

                    If Not IsDBNull(row1("AHC_COMPLAINTS")) Then
                        ' Free-text fields are encoded first and only then get their line ends
                        ' turned into <br />. Encoding after would escape the tags. CRLF is
                        ' replaced before CR and LF, so "a\r\nb" becomes "a<br />b" with one
                        ' break, not two.
                        strTemplate = strTemplate.Replace("[Complaints]", Server.HtmlEncode(row1("AHC_COMPLAINTS").ToString).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />"))
                    Else
                        strTemplate = strTemplate.Replace("[Complaints]", "")
                    End If


                    If Not IsDBNull(row1("AHC_HISTORY")) Then
                        strTemplate = strTemplate.Replace("[History]", Server.HtmlEncode(row1("AHC_HISTORY").ToString).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />"))
                    Else
                        strTemplate = strTemplate.Replace("[History]", "")
                    End If

                    If Not IsDBNull(row1("AHN_RESPIRATION")) Then
                        ' Short values such as vitals are only encoded. Any line break in them
                        ' shows as a space in HTML.
                        strTemplate = strTemplate.Replace("[Resp]", Server.HtmlEncode(row1("AHN_RESPIRATION").ToString))
                    Else
                        strTemplate = strTemplate.Replace("[Resp]", "")
                    End If

                    If Not IsDBNull(row1("AHN_PULSE")) Then
                        strTemplate = strTemplate.Replace("[Pulse]", Server.HtmlEncode(row1("AHN_PULSE").ToString))
                    Else
                        strTemplate = strTemplate.Replace("[Pulse]", "")
                    End If


                    If Not IsDBNull(row1("AHN_SBP")) Then
                        strTemplate = strTemplate.Replace("[SBP]", Server.HtmlEncode(row1("AHN_SBP").ToString))
                    Else
                        strTemplate = strTemplate.Replace("[SBP]", "")
                    End If

                    If Not IsDBNull(row1("AHN_DBP")) Then
                        strTemplate = strTemplate.Replace("[DBP]", Server.HtmlEncode(row1("AHN_DBP").ToString))
                    Else
                        strTemplate = strTemplate.Replace("[DBP]", "")
                    End If

                    If Not IsDBNull(row1("AHN_TEMPRATURE")) Then
                        strTemplate = strTemplate.Replace("[Temp]", Server.HtmlEncode(row1("AHN_TEMPRATURE").ToString))
                    Else
                        strTemplate = strTemplate.Replace("[Temp]", "")
                    End If

                    If Not IsDBNull(row1("AHN_WEIGHT")) Then
                        strTemplate = strTemplate.Replace("[Weight]", Server.HtmlEncode(row1("AHN_WEIGHT").ToString))
                    Else
                        strTemplate = strTemplate.Replace("[Weight]", "")
                    End If

                    If Not IsDBNull(row1("AHC_EDDATE")) Then
                        ' CDate throws when the column does not hold a date. The Catch below then
                        ' runs before PrintAreaDiv is set, so the filled template is never shown.
                        strTemplate = strTemplate.Replace("[Date]", genFunction.GetDateString(CDate(row1("AHC_EDDATE")), "dd/MM/yyyy hh:mm:ss tt"))
                    Else
                        strTemplate = strTemplate.Replace("[Date]", "")
                    End If

                    If Not IsDBNull(row1("AHD_VSDDATE")) Then
                        ' The visit date is printed without a time, unlike the entry date above.
                        strTemplate = strTemplate.Replace("[DoVisit]", genFunction.GetDateString(CDate(row1("AHD_VSDDATE")), "dd/MM/yyyy"))
                    Else
                        strTemplate = strTemplate.Replace("[DoVisit]", "")
                    End If

                    If Not IsDBNull(row1("AHC_EXAM")) Then
                        strTemplate = strTemplate.Replace("[Exam]", Server.HtmlEncode(row1("AHC_EXAM").ToString).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />"))
                    Else
                        strTemplate = strTemplate.Replace("[Exam]", "")
                    End If

                    If Not IsDBNull(row1("AHC_DIAGNOSIS")) Then
                        strTemplate = strTemplate.Replace("[Diagnosis]", Server.HtmlEncode(row1("AHC_DIAGNOSIS").ToString).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />"))
                    Else
                        strTemplate = strTemplate.Replace("[Diagnosis]", "")
                    End If

                    If Not IsDBNull(row1("AHC_PLAN")) Then
                        strTemplate = strTemplate.Replace("[Plan]", Server.HtmlEncode(row1("AHC_PLAN").ToString).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />"))
                    Else
                        strTemplate = strTemplate.Replace("[Plan]", "")
                    End If

                    If Not IsDBNull(row1("AHC_ISOLATION")) Then
                        strTemplate = strTemplate.Replace("[Isolation]", Server.HtmlEncode(row1("AHC_ISOLATION").ToString))
                    Else
                        strTemplate = strTemplate.Replace("[Isolation]", "")
                    End If

                    If Not IsDBNull(row1("AHC_VITALSIGN")) Then
                        strTemplate = strTemplate.Replace("[Vital]", Server.HtmlEncode(row1("AHC_VITALSIGN").ToString))
                    Else
                        strTemplate = strTemplate.Replace("[Vital]", "")
                    End If

                    If Not IsDBNull(row1("AHC_DIET")) Then
                        strTemplate = strTemplate.Replace("[Diet]", Server.HtmlEncode(row1("AHC_DIET").ToString))
                    Else
                        strTemplate = strTemplate.Replace("[Diet]", "")
                    End If

                    If Not IsDBNull(row1("AHC_ACTIVITY")) Then
                        strTemplate = strTemplate.Replace("[Activity]", Server.HtmlEncode(row1("AHC_ACTIVITY").ToString))
                    Else
                        strTemplate = strTemplate.Replace("[Activity]", "")
                    End If

                    If Not IsDBNull(row1("AHN_COST")) Then
                        strTemplate = strTemplate.Replace("[Cost]", Server.HtmlEncode(row1("AHN_COST").ToString))
                    Else
                        strTemplate = strTemplate.Replace("[Cost]", "")
                    End If

                    ' PreParedDoc fills [Prepared]; NULL leaves it blank like the other fields.
                    If Not IsDBNull(row1("PreParedDoc")) Then
                        strTemplate = strTemplate.Replace("[Prepared]", Server.HtmlEncode(row1("PreParedDoc").ToString))
                    Else
                        strTemplate = strTemplate.Replace("[Prepared]", "")
                    End If

                    If Not IsDBNull(row1("BDC_NO")) Then
                        strTemplate = strTemplate.Replace("[Bed]", Server.HtmlEncode(row1("BDC_NO").ToString))
                    Else
                        strTemplate = strTemplate.Replace("[Bed]", "")
                    End If

                End If
            End If


            strHtml.Clear()

            ' The preview gets the filled template whether or not a PDF is produced. This happens
            ' before the PDF step, so a PDF failure still leaves the preview filled.
            PrintAreaDiv.InnerHtml = strTemplate
            If strPdfFormat = "Y" Then
                'Create and Download PDF
                Dim objPDF As PDFGenerator = New PDFGenerator()

                objPDF.SourceHtmlString = strTemplate
                ' The file name joins a fixed prefix with the raw pt_no query value, e.g.
                ' "MRIRequest_1234.pdf" for pt_no 1234.
                Dim sStcPdfFileName As String = "MRIRequest" & "_" & Request("pt_no") & ".pdf"
                ' Portrait, as an attachment. When rendering succeeds, the response is cleared,
                ' the PDF written and the request completed, so no page markup follows it. When it
                ' fails, nothing is sent and ErrorString holds the reason.
                objPDF.GenerateAndDownloadPdf(sStcPdfFileName, False, False)
                Dim strError As String = objPDF.ErrorString
                ' A PDF error is logged here and then thrown. The Catch of this method logs it a
                ' second time and swallows it, so the page still renders the HTML preview.
                If Trim(strError).Length > 0 Then
                    genFunction.AddToLogFile("LoadMRIRequestForm:" & strError, Nothing, "", "")
                    Throw New Exception(strError)
                End If
            End If


        Catch ex As Exception
            ' The log entry gets the method name, the message and the raw request URL. The
            ' exception is not rethrown.
            genFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

#End Region

End Class
