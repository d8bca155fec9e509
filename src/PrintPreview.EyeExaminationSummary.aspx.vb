Imports System.Data.OleDb
Imports System.IO
Imports Microsoft.VisualBasic
Imports Cylaza.Sysatro.PdfGenerator
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class EMR_PrintPreview
    Inherits System.Web.UI.Page

#Region "Eye Examination Summary"


    ''' <summary>
    ''' Renders the eye examination summary from EyeExamSummary.html. Patient, doctor and hospital
    ''' placeholders are filled only when the patient record exists; the treatment HTML from
    ''' EyeExamSummary is always inserted. Errors are logged and not rethrown, so PrintAreaDiv is
    ''' set only when every step succeeds.
    ''' </summary>
    Private Sub LoadEyeExaminationSummary(Optional ByVal Mode As String = "")
        Dim htmlTemplate As String = ""
        Dim SettingBLL As New SettingsBLL
        Dim DoctorBLL As New DoctorBLL
        Dim InsuranceBLL As New InsuranceBLL
        Dim PatientBLL As New PatientBLL
        Dim HospitalBuilder As New HospitalBLL
        Dim PatientInfo As New DataTable

        Dim InsuranceList As String = ""
        Dim DoctorInfo As New DataTable
        Dim objGen As New GenFunction
        Try

            spTitle.InnerText = ""

            Dim GetPath As String = Server.MapPath("~") & "\html\"

            Dim ListFile As New FileInfo(GetPath & "EyeExamSummary.html")
            Dim txt As StreamReader = ListFile.OpenText()
            htmlTemplate = Server.HtmlDecode(txt.ReadToEnd())
            txt.Close()

            ' Both client scripts go through RunScript with True; they hide divPeriod and strip br
            ' elements inside divDashboard.
            RunScript("$('#divPeriod').hide();", True)

            RunScript("$('#divDashboard').find('br').remove();", True)

            PatientInfo = PatientBLL.GetPatientById(Request("Pt_No"), "", "", "", "")

            Dim OpConsultBLL As New OpConsultBLL
            Dim OpConsultDto As New OpConsultDto

            ' Single quotes in the doctor code are doubled because the value is embedded in the
            ' filter text passed to GetDatatable.
            DoctorInfo = DoctorBLL.GetDatatable("A.DO_CODE = '" & Replace(Request("DoCode"), "'", "''") & "'", "", "", "")
            ' When no doctor matches, a blank row is added so the Rows(0) lookups below read
            ' DBNull. ToString turns those into empty text instead of failing.
            If DoctorInfo.Rows.Count = 0 Then DoctorInfo.Rows.Add(DoctorInfo.NewRow())

            ' Without a patient row, hospital, patient and doctor placeholders all stay
            ' unreplaced, and only [Treatment] is filled.
            If PatientInfo.Rows.Count > 0 Then

                objGen.HospitalInformation(htmlTemplate, "")

                ' An er value of 1 switches the title to Emergency Record; a non-numeric value
                ' makes CDbl throw, which ends in the Catch.
                If CDbl(Request("er")) = 1 Then
                    htmlTemplate = htmlTemplate.Replace("[Patient Treatment Summary]", "Emergency Record")
                Else
                    htmlTemplate = htmlTemplate.Replace("[Patient Treatment Summary]", "Patient Treatment Summary")

                End If

                htmlTemplate = htmlTemplate.Replace("[PatientID]", PatientInfo.Rows(0)("PT_NO"))
                htmlTemplate = htmlTemplate.Replace("[PatientName]", Server.HtmlEncode(StrConv(PatientInfo.Rows(0)("PTC_PTNAME"), VbStrConv.ProperCase)))

                ' The two address parts are joined with a comma only when both are non-null;
                ' otherwise they are concatenated directly. For example, A with B gives "A,B",
                ' while A with DBNull gives "A".
                If Not IsDBNull(PatientInfo.Rows(0)("PTC_LOADD1")) And Not IsDBNull(PatientInfo.Rows(0)("PTC_LOADD2")) Then
                    htmlTemplate = htmlTemplate.Replace("[Address1]", Server.HtmlEncode(PatientInfo.Rows(0)("PTC_LOADD1").ToString & "," & PatientInfo.Rows(0)("PTC_LOADD2").ToString))
                Else
                    htmlTemplate = htmlTemplate.Replace("[Address1]", Server.HtmlEncode(PatientInfo.Rows(0)("PTC_LOADD1").ToString & PatientInfo.Rows(0)("PTC_LOADD2").ToString))
                End If

                If Not IsDBNull(PatientInfo.Rows(0)("PTC_LOADD3")) And Not IsDBNull(PatientInfo.Rows(0)("PTC_LOADD4")) Then
                    htmlTemplate = htmlTemplate.Replace("[Address2]", Server.HtmlEncode(PatientInfo.Rows(0)("PTC_LOADD3").ToString & "," & PatientInfo.Rows(0)("PTC_LOADD4").ToString))
                Else
                    htmlTemplate = htmlTemplate.Replace("[Address2]", Server.HtmlEncode(PatientInfo.Rows(0)("PTC_LOADD3").ToString & PatientInfo.Rows(0)("PTC_LOADD4").ToString))

                End If

                htmlTemplate = htmlTemplate.Replace("[Sex]", GetGender(PatientInfo.Rows(0)("PTC_SEX")))
                htmlTemplate = htmlTemplate.Replace("[Age]", PatientInfo.Rows(0)("PtAge"))
                If IsDBNull(PatientInfo.Rows(0)("PTD_DOB")) Then
                    htmlTemplate = htmlTemplate.Replace("[DOB]", "")
                Else
                    ' Invariant culture keeps the dd/MM/yyyy output independent of the server's
                    ' culture settings.
                    htmlTemplate = htmlTemplate.Replace("[DOB]", CDate(PatientInfo.Rows(0)("PTD_DOB")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))

                End If

                ' VisitDate must be present in the request, because a missing key makes Trim fail
                ' and the whole printout falls into the Catch.
                If Request("VisitDate").Trim.Length > 0 Then
                    htmlTemplate = htmlTemplate.Replace("[DoVisit]", Server.HtmlEncode(Request("VisitDate")))
                Else
                    htmlTemplate = htmlTemplate.Replace("[DoVisit]", "")
                End If

                htmlTemplate = htmlTemplate.Replace("[Home]", Server.HtmlEncode(PatientInfo.Rows(0)("PTC_LOPHONE").ToString))
                htmlTemplate = htmlTemplate.Replace("[Work]", PatientInfo.Rows(0)("PT_NO"))
                htmlTemplate = htmlTemplate.Replace("[Email]", Server.HtmlEncode(PatientInfo.Rows(0)("PTC_EMAIL").ToString))
                htmlTemplate = htmlTemplate.Replace("[Mobile]", Server.HtmlEncode(PatientInfo.Rows(0)("PTC_MOBILE").ToString))

                ' The full doctor name is the salutation alias and the name joined by a space; for
                ' an unmatched doctor this prints a single space.
                htmlTemplate = htmlTemplate.Replace("[DoctorName]", DoctorInfo.Rows(0)("SalutAlias").ToString & " " & DoctorInfo.Rows(0)("DocName").ToString)
                htmlTemplate = htmlTemplate.Replace("[DSALU]", DoctorInfo.Rows(0)("SalutAlias").ToString)
                htmlTemplate = htmlTemplate.Replace("[MEDICALOFFICER]", DoctorInfo.Rows(0)("DocName").ToString)
                htmlTemplate = htmlTemplate.Replace("[DEPARTMENT]", DoctorInfo.Rows(0)("DocSpeciality").ToString)
                Dim DoctorPrefix As String
                DoctorPrefix = SettingBLL.GetDoctorSettings(DoctorInfo.Rows(0)("DoCode").ToString).DefaultDocLabel
                ' An empty DefaultDocLabel setting falls back to the label "Doctor".
                If DoctorPrefix.Length <= 0 Then
                    DoctorPrefix = "Doctor"
                End If
                htmlTemplate = htmlTemplate.Replace("[Doctor Label]", DoctorPrefix)

                htmlTemplate = htmlTemplate.Replace("[DocQualification]", DoctorInfo.Rows(0)("DocQualification").ToString)
                htmlTemplate = htmlTemplate.Replace("[Speciality]", DoctorInfo.Rows(0)("DocSpeciality").ToString)

                htmlTemplate = htmlTemplate.Replace("[SourceOfInromation]", Server.HtmlEncode(PatientInfo.Rows(0)("SOURCEOFINFORMATION").ToString))

                htmlTemplate = htmlTemplate.Replace("[Nationality]", Server.HtmlEncode(PatientInfo.Rows(0)("PTC_NATIONALITY").ToString))

                htmlTemplate = htmlTemplate.Replace("[Religion]", Server.HtmlEncode(PatientInfo.Rows(0)("RELIGION").ToString))

                htmlTemplate = htmlTemplate.Replace("[Region]", Server.HtmlEncode(PatientInfo.Rows(0)("REGION").ToString))

                htmlTemplate = htmlTemplate.Replace("[Occupation]", Server.HtmlEncode(PatientInfo.Rows(0)("OCCUPATION").ToString))

                htmlTemplate = htmlTemplate.Replace("[MStatus]", Server.HtmlEncode(PatientInfo.Rows(0)("MARRITALSTATUS").ToString))

                htmlTemplate = htmlTemplate.Replace("[NextKin]", Server.HtmlEncode(PatientInfo.Rows(0)("NEXTOFKIN").ToString))

                htmlTemplate = htmlTemplate.Replace("[Relation]", Server.HtmlEncode(PatientInfo.Rows(0)("KINRELATION").ToString))

                ' The print time uses a 12-hour clock with an AM/PM marker.
                htmlTemplate = htmlTemplate.Replace("[PrintDate]", Date.Now.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture))

                Dim RegDate As String
                If IsDBNull(PatientInfo.Rows(0)("PTD_DATE")) Then
                    RegDate = ""
                Else
                    RegDate = CDate(PatientInfo.Rows(0)("PTD_DATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                End If
                htmlTemplate = htmlTemplate.Replace("[RegDate]", RegDate)

                ' The signed-in user's name is taken from Session and shown in proper case.
                htmlTemplate = htmlTemplate.Replace("[UserName]", StrConv(Session("UserName"), VbStrConv.ProperCase))

            End If

            Dim strWriter As New StringWriter

            Dim writer As New System.Web.UI.HtmlTextWriter(strWriter)

            Dim ConsultantText As String = ""
            Dim DiagnosisText As String = ""
            Dim Treatment As String = ""

            ' EyeExamSummary receives the patient, doctor, visit and type keys, and its returned
            ' HTML is inserted unchanged into [Treatment].
            Treatment = EyeExamSummary(Request("Pt_No"), Request("DoCode"), Request("VisitNo"), Request("Type"))

            htmlTemplate = htmlTemplate.Replace("[Treatment]", Treatment)


            PrintAreaDiv.InnerHtml = htmlTemplate

        Catch ex As Exception

            Dim MyFunction As New GenFunction
            ' A new GenFunction is created for logging, and the exception is recorded with the
            ' method name and raw URL.
            MyFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")


        End Try

    End Sub


#End Region


End Class
