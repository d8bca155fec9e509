Imports System.IO
Imports System.Data
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.PdfGenerator
Imports CylazaFx40.Sysatro.CAS.Domain

Partial Public Class EMR_PrintPreview
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Builds the immunization slip from ImmunizationSlip.html: fills the hospital, patient, doctor
    ''' and visit-date placeholders, replaces [Details] with a table of the patient's vaccines
    ''' grouped by age, and puts the result into PrintAreaDiv. Any exception is logged and
    ''' swallowed, so the print area keeps whatever it held before the call.
    ''' </summary>
    Private Sub LoadImmunizationDetails()
        Dim objImmBLL As New ImmunizationBLL
        Dim dtImmList As New DataTable
        Dim strHtml As String = ""
        Dim objstrBuilder As New StringBuilder
        Dim previousAge As String = ""
        Dim objGenFunction As New GenFunction
        Dim reader As StreamReader
        Try
            spTitle.InnerText = "Immunization"
            ' Templates are read from the html folder under the application root. The text is
            ' HTML-decoded before any Replace, so placeholders stored as entities in the file
            ' still match.
            Dim htmlPath As String = Server.MapPath("~") + "\html\"
            Dim templateFile As New System.IO.FileInfo(htmlPath & "ImmunizationSlip.html")
            reader = templateFile.OpenText
            strHtml = Server.HtmlDecode(reader.ReadToEnd())
            reader.Close()
            ' Hospital and patient placeholders are handed to these helpers before the doctor and
            ' date tokens below are replaced.
            objGenFunction.HospitalInformation(strHtml)
            PatientDetails(strHtml)
            Dim objDoctor As New DoctorDto
            Dim objDoctorBLL As New DoctorBLL
            Dim objCriteria As New Criteria
            ' Doctor tokens are replaced only when Docode is present; without it, [DoctorName],
            ' [DocQualification] and [Speciality] stay in the output as literal text. When no
            ' doctor matches, an empty DoctorDto is used rather than Nothing.
            If Request("Docode") <> Nothing Then
                objCriteria.Add("DoCode", "=", Request("Docode"))
                objDoctor = If(objDoctorBLL.Retrieve(objCriteria).ElementAtOrDefault(0), New DoctorDto)
                strHtml = strHtml.Replace("[DoctorName]", objDoctor.DocName.ToString)
                strHtml = strHtml.Replace("[DocQualification]", objDoctor.DocQualification.ToString)
                strHtml = strHtml.Replace("[Speciality]", objDoctor.Speciality.ToString)
            End If
            Dim visitDate As New Date
            ' VisitDate is parsed as dd/MM/yyyy and written back in the same pattern with the
            ' invariant culture, so the printed date does not depend on the server's culture. A
            ' missing or empty VisitDate clears the token.
            If Request("VisitDate") <> Nothing AndAlso Request("VisitDate") <> "" Then
                objGenFunction.ConvertToDate(Request("VisitDate"), visitDate, "dd/MM/yyyy")
                strHtml = strHtml.Replace("[DoVisit]", visitDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture))
            Else
                strHtml = strHtml.Replace("[DoVisit]", "")
            End If
            objstrBuilder.Clear()
            Dim objStringWriter As New StringWriter()
            Dim objHtmlTextWriter As New HtmlTextWriter(objStringWriter)

            dtImmList.Clear()
            ' Mode PR loads with a fixed argument set: no type, both flags False and "PR" as the
            ' mode. Every other mode passes the Type, OptionalVaccine and PrintSelected query
            ' values straight through.
            If Request("mode") = "PR" Then
                dtImmList = objImmBLL.LoadImmunization(Request("PT_NO"), "", False, False, "PR", "")
            Else
                dtImmList = objImmBLL.LoadImmunization(Request("PT_NO"), Request("Type"), Request("OptionalVaccine"), Request("PrintSelected"), "", "")
            End If
            ' With no rows, the builder stays empty, so [Details] is replaced by an empty string
            ' and the slip prints without a table.
            If dtImmList.Rows.Count > 0 Then
                objstrBuilder.AppendLine("<table class='TableData' style='width:100%;border: 1px solid gray;'>")
                objstrBuilder.AppendLine("<tr style='border-bottom: 1px solid gray;'>")
                objstrBuilder.AppendLine("<th class='TableHead' align='left' >Age</th>")
                objstrBuilder.AppendLine("<th class='TableHead' align='left' >Vaccine</th>")
                objstrBuilder.AppendLine("<th class='TableHead' align='left' >Start Due Date</th>")
                objstrBuilder.AppendLine("<th class='TableHead' align='left'>End Due Date</th>")
                objstrBuilder.AppendLine("<th class='TableHead' align='left'>Given On</th>")
                objstrBuilder.AppendLine("</tr>")
                Dim dtRow As DataRow
                Dim count As Integer
                For Each dtRow In dtImmList.Rows
                    ' count is the number of rows in the whole table with this row's AGE, and it
                    ' becomes the rowspan. The merge looks right only when rows of one age are
                    ' consecutive. For example, three rows with the same AGE give the first row a
                    ' visible cell with rowspan='3' and the next two rows hidden cells.
                    count = dtImmList.Select("AGE='" & dtRow("AGE") & "'").Length
                    objstrBuilder.AppendLine("<tr>")
                    ' Only the first row of each run of equal ages shows its Age cell. Later rows
                    ' still emit the cell, hidden with display:none, so each row has the same five
                    ' td elements.
                    If previousAge <> dtRow("AGE") Then
                        objstrBuilder.AppendLine("<td rowspan='" & count & "' class='TableData'>" + dtRow("AGE").ToString + "</td>")
                    Else
                        objstrBuilder.AppendLine("<td rowspan='" & count & "' style='display:none;' class='TableData'>" + dtRow("AGE").ToString + "</td>")
                    End If
                    ' Vaccine names are converted to upper case for display.
                    objstrBuilder.AppendLine("<td class='TableData' style='white-space:normal; font-weight:bold;'>" + StrConv(CStr(dtRow("VACCINATION")), VbStrConv.Uppercase) + "</td>")
                    objstrBuilder.AppendLine("<td class='TableData'>" + dtRow("Due_date").ToString + "</td>")
                    objstrBuilder.AppendLine("<td class='TableData'>" + dtRow("End_duedate").ToString + "</td>")
                    objstrBuilder.AppendLine("<td class='TableData'>" + dtRow("GIVEN_DATE").ToString + "</td>")
                    objstrBuilder.AppendLine("</tr>")
                    ' previousAge is stored after each row so the next row can tell whether it
                    ' starts a new age group.
                    previousAge = dtRow("AGE").ToString
                Next
                objstrBuilder.AppendLine("</table>")
            End If
            ' The builder is empty when no rows came back, so this clears [Details] in that case.
            strHtml = strHtml.Replace("[Details]", objstrBuilder.ToString)
            objstrBuilder.Clear()
            PrintAreaDiv.InnerHtml = strHtml
        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL.
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message _
            & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills NurseAssessment.html with doctor, patient, hospital and visit-date values and inserts
    ''' the assessment HTML from CareDeskBLL.EMR_NursesAssessment into [Details]. The page is shown
    ''' in PrintAreaDiv. When the template contains PDFFORMAT, the same HTML is also turned into a
    ''' PDF download.
    ''' </summary>
    Private Sub LoadAssessmentSummary()
        Dim objCare As New CareDeskBLL
        Dim dtCareDeskSettings As CareDeskSettingsDto
        Dim objCareBLL As CareDeskSettingsBLL
        Dim objCriteria As Criteria
        Dim dtAssessment As New DataTable
        Dim dtVitals As DataTable
        Dim dtPCC As DataTable
        Dim reader As StreamReader
        Dim strActualHtml As String = ""
        Dim objHospitalBLL As HospitalBLL
        Dim objPatientBLL As PatientBLL
        Dim objSettingsBLL As SettingsBLL
        Dim objHospitalSettingsDto As HospitalSettingsDto
        Dim objGenFun As GenFunction
        Dim objVitalsBLL As VitalsBLL
        Dim strBuilder As StringBuilder
        Dim visitDate As New Date
        Dim strPdfFormat As String
        Dim doApproveDocode As String
        Dim html As String
        doApproveDocode = String.Empty
        strBuilder = New StringBuilder
        objHospitalSettingsDto = New HospitalSettingsDto
        objSettingsBLL = New SettingsBLL
        objGenFun = New GenFunction
        objVitalsBLL = New VitalsBLL
        dtVitals = New DataTable
        objHospitalBLL = New HospitalBLL
        objCriteria = New Criteria
        html = ""
        objPatientBLL = New PatientBLL
        dtPCC = New DataTable
        dtCareDeskSettings = New CareDeskSettingsDto
        objCareBLL = New CareDeskSettingsBLL
        strPdfFormat = "N"
        Try
            dtPCC = objPatientBLL.GetPatientById(Request("PT_NO"), "", "", "", "")
            dtCareDeskSettings = objCareBLL.GetCareDeskSettings(Session("hocode"))

            ' AssDoCode takes precedence over docode as the doctor code for the assessment query;
            ' appending "" turns a missing AssDoCode into an empty string. If both are missing,
            ' calling ToString on Nothing throws, the exception is logged below and nothing is
            ' rendered.
            doApproveDocode = Request("AssDoCode") & ""
            If doApproveDocode = String.Empty Then
                doApproveDocode = Request("docode").ToString
            End If

            objHospitalSettingsDto = objSettingsBLL.GetHospitalSettings()
            spTitle.InnerText = "Assessment Summary"
            Dim htmlPath As String = Server.MapPath("~") + "\html\"
            Dim templateFile As New System.IO.FileInfo(htmlPath & "NurseAssessment.html")
            reader = templateFile.OpenText
            strActualHtml = Server.HtmlDecode(reader.ReadToEnd())
            ' IndexOf > 0 requires the PDFFORMAT marker after the first character of the template;
            ' a marker at position 0 leaves strPdfFormat at "N".
            If strActualHtml.IndexOf("PDFFORMAT") > 0 Then
                strPdfFormat = "Y"
            End If
            reader.Close()

            Dim objDoctor As New DoctorDto
            Dim objDoctorBLL As New DoctorBLL
            ' Doctor tokens come from AssDoCode only, not from the docode fallback. The criteria
            ' is cleared afterwards so objCriteria starts empty if it is reused.
            If Request("AssDoCode") <> Nothing Then
                objCriteria.Add("DoCode", "=", Request("AssDoCode"))
                objDoctor = If(objDoctorBLL.Retrieve(objCriteria).ElementAtOrDefault(0), New DoctorDto)
                strActualHtml = strActualHtml.Replace("[DoctorName]", objDoctor.DocName.ToString)
                strActualHtml = strActualHtml.Replace("[DocQualification]", objDoctor.DocQualification.ToString)
                strActualHtml = strActualHtml.Replace("[Speciality]", objDoctor.Speciality.ToString)
                objCriteria.Clear()
            End If

            PatientDetails(strActualHtml)

            ' Hospital details for the given Mhcode are filled only when the patient lookup
            ' returned at least one row; otherwise the hospital placeholders remain.
            If dtPCC.Rows.Count > 0 Then
                objGenFun.HospitalInformation(strActualHtml, Request("Mhcode"))
            End If

            If Request("VisitDate") <> Nothing AndAlso Request("VisitDate") <> "" Then
                objGenFun.ConvertToDate(Request("VisitDate"), visitDate, "dd/MM/yyyy")
                strActualHtml = strActualHtml.Replace("[DoVisit]", visitDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture))
            Else
                strActualHtml = strActualHtml.Replace("[DoVisit]", "")
            End If
            strBuilder.Clear()

            Dim objStringWriter As New StringWriter()
            Dim objHtmlTextWriter As New HtmlTextWriter(objStringWriter)

            dtAssessment.Clear()
            Dim strAssessmentItems As String = ""


            ' The returned string is used as ready-made HTML for [Details]. The query-string
            ' values are passed through unchanged, including the raw VisitDate string.
            strAssessmentItems = objCare.EMR_NursesAssessment(Request("pt_no"), doApproveDocode, Request("opn_key"), Request("Mhcode"), Request("CModule"), Request("VisitNo"), Request("VisitDate"), Request("EntryFrom"), Request("FromPrint"))

            strActualHtml = strActualHtml.Replace("[Details]", strAssessmentItems)
            strBuilder.Clear()
            PrintAreaDiv.InnerHtml = strActualHtml
            ' On a PDF error, the error is logged, then rethrown, then caught below and logged a
            ' second time. The HTML has already been assigned to PrintAreaDiv at that point.
            If strPdfFormat = "Y" Then
                Dim strPdfFileName As String
                Dim objPdfGen As New PDFGenerator()
                objPdfGen.SourceHtmlString = strActualHtml
                strPdfFileName = "NurseAssessmentsummary_" & Request("pt_no") & ".pdf"
                objPdfGen.GenerateAndDownloadPdf(strPdfFileName, False, False)
                Dim strError As String = objPdfGen.ErrorString

                If Not String.IsNullOrEmpty(strError) AndAlso Trim(strError).Length > 0 Then
                    objGenFun.AddToLogFile("LoadAssessmentSummary:" & strError, Nothing)
                    Throw New Exception(strError)
                End If
            End If
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message _
            & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)

        End Try
    End Sub

End Class
