Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.PdfGenerator
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Text
Imports Cylaza.Sysatro.CAS.Domain.spine
Imports Cylaza.Sysatro.CAS.Core
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Globalization


Partial Public Class EMR_PrintPreview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Fills the spectacle prescription template from the first row of
    ''' GetSpectaclePrescriptionforprint and writes the result into PrintAreaDiv. OP visits pass 0
    ''' as the eye code, and other patient types pass the EyeCode request value. Any exception goes
    ''' to the catch at the end, so PrintAreaDiv is only assigned when every step succeeds.
    ''' </summary>
    Private Sub Spectacleprescription(ByVal _ptno As String, ByVal _vscslno As String, ByVal _docode As String, ByVal _pttype As String)
        Dim oDtbl As New DataTable
        Dim objH As New HospitalBLL
        Dim objP As New PatientBLL
        Dim adoRs As New DataTable
        Dim PageSource As String = ""
        Dim strTotPage As String = ""
        Dim strTotPageNo As String = ""

        Dim _spec As SpectacleDto = New SpectacleDto()
        Dim objTest As SpectacleBLL = New SpectacleBLL()
        Dim objSettings As SettingsBLL = New SettingsBLL()
        Dim objadoRs As DataTable = New DataTable()
        Dim objrowsectionheading As DataRow()
        Dim objrowsectionrowheading As DataRow()
        Dim stbrowsheading As StringBuilder = New StringBuilder()
        Dim ptype As String
        Dim strContent As String = ""
        Dim Sstrtime As String = ""
        Dim SubHeading As String = ""
        Dim GF As New GenFunction
        Try
            ' With addScriptTag set, RunScript wraps the hide call in a document-ready handler, so
            ' the period selector is hidden only after the page's DOM exists.
            RunScript("$('#divPeriod').hide();", True)
            spTitle.InnerText = ""
            ' The template must sit in the html folder under the application root. If the file is
            ' missing, OpenText throws, the catch logs it and nothing is rendered.
            Dim Path As String = System.Web.HttpContext.Current.Server.MapPath("~") + "\html\"
            ptype = Request.QueryString("type")

            Dim SelectedFileName As String = "SpectaclePescription.htm"
            Dim Readhtml As System.IO.FileInfo
            Readhtml = New System.IO.FileInfo(Path + SelectedFileName)
            Dim objReader As System.IO.StreamReader
            objReader = Readhtml.OpenText()
            ' The template is HTML-decoded once, before any placeholder is filled. Values inserted
            ' later are not decoded, so entities added below (such as the degree sign) reach the
            ' browser as entities.
            PageSource = Server.HtmlDecode(objReader.ReadToEnd())
            objReader.Close()
            GF.HospitalInformation(PageSource, "")
            ' String.Replace swaps every occurrence, so a placeholder used several times in the
            ' template is filled everywhere at once.
            PageSource = PageSource.Replace("[Heading]", "SPECTACLE PRESCRIPTION")
            PageSource = PageSource.Replace("[Subtitle]", "(As Per  Hospital Records)")
            Dim MyTableRowStatus As String = ""
            Dim q As String = ""
            Dim gender As String = ""
            ' For non-OP types, Val turns a missing or non-numeric EyeCode into 0, which gives the
            ' same call as the OP branch.
            If _pttype = "OP" Then
                q = "pt_no='" & _ptno & "'" & "and do_code='" & _docode & "' and vsc_slno='" & _vscslno & "'"
                adoRs = objTest.GetSpectaclePrescriptionforprint(_ptno,
                                                                 _vscslno, _docode, 0)
            Else
                '' IPD
                Dim eyeCode As Long = Val(Request("EyeCode"))
                adoRs = objTest.GetSpectaclePrescriptionforprint(_ptno,
                                                                  _vscslno, _docode, eyeCode)

            End If
            ' Only the first returned row is used. With no rows, every bracketed placeholder below
            ' stays in the page as literal text, but the template is still shown.
            If adoRs.Rows.Count > 0 Then
                ' The patient number is inserted without a null check. A DBNull here fails the
                ' string conversion, and the whole method ends in the catch with nothing rendered.
                PageSource = PageSource.Replace("[PTNO]", adoRs.Rows(0).Item("pt_no"))
                PageSource = PageSource.Replace("[PTNAME]", Server.HtmlEncode(adoRs.Rows(0).Item("ptname").ToString))


                ' Age gets a Y suffix, so 42 becomes "42Y". A null age leaves the field blank.
                If Not IsDBNull(adoRs.Rows(0).Item("ptn_yearage")) Then
                    PageSource = PageSource.Replace("[AGE]", adoRs.Rows(0).Item("ptn_yearage") & "Y")
                Else
                    PageSource = PageSource.Replace("[AGE]", "")
                End If
                gender = GetGender(adoRs.Rows(0).Item("PTC_SEX"))

                PageSource = PageSource.Replace("[SEX]", gender)
                ' The salutation, doctor name and department columns are not null-checked, so they
                ' must be present for the page to render.
                PageSource = PageSource.Replace("[PATSAL]", adoRs.Rows(0).Item("PatSacAlias"))
                PageSource = PageSource.Replace("[DSALU]", adoRs.Rows(0).Item("DocSacAlias"))

                PageSource = PageSource.Replace("[MEDICALOFFICER]", adoRs.Rows(0).Item("doc_name"))
                PageSource = PageSource.Replace("[DEPARTMENT]", adoRs.Rows(0).Item("department"))
                If Not IsDBNull(adoRs.Rows(0).Item("ptc_mobile")) Then
                    PageSource = PageSource.Replace("[MOBILE]", Server.HtmlEncode(adoRs.Rows(0).Item("ptc_mobile").ToString))
                Else
                    PageSource = PageSource.Replace("[MOBILE]", "")
                End If

                Dim strAddress As String = ""
                If Not IsDBNull(adoRs.Rows(0).Item("ptc_loadd1")) Then
                    strAddress = adoRs.Rows(0).Item("ptc_loadd1")
                End If
                If Not IsDBNull(adoRs.Rows(0).Item("ptc_loadd3")) Then
                    strAddress = (strAddress + ",") & adoRs.Rows(0).Item("ptc_loadd3")
                End If
                PageSource = PageSource.Replace("[ADDRESS]", Server.HtmlEncode(strAddress))
                ' Positive powers get an explicit plus sign and two decimals: 1.5 gives "+1.50",
                ' -0.75 gives "-0.75" and 0 gives "0.00" with no sign. This field is parsed from
                ' its string form, so the parse follows the current culture. The other power
                ' fields convert the value directly.
                If Not IsDBNull(adoRs.Rows(0).Item("eec_dvrsph")) Then
                    If Convert.ToDecimal(adoRs.Rows(0).Item("eec_dvrsph").ToString()) > 0 Then
                        PageSource = PageSource.Replace("[SPHDVR]", "+" + Convert.ToDecimal(adoRs.Rows(0).Item("eec_dvrsph")).ToString("0.00"))
                    Else
                        PageSource = PageSource.Replace("[SPHDVR]", Convert.ToDecimal(adoRs.Rows(0).Item("eec_dvrsph")).ToString("0.00"))
                    End If

                Else
                    PageSource = PageSource.Replace("[SPHDVR]", "")
                End If

                ' Same sign and two-decimal rule as the sphere, applied to the right distance
                ' cylinder.
                If Not IsDBNull(adoRs.Rows(0).Item("eec_dvrcyl")) Then
                    If Convert.ToDecimal(adoRs.Rows(0).Item("eec_dvrcyl")) > 0 Then
                        PageSource = PageSource.Replace("[CYLDVR]", "+" + Convert.ToDecimal(adoRs.Rows(0).Item("eec_dvrcyl")).ToString("0.00"))
                    Else
                        PageSource = PageSource.Replace("[CYLDVR]", Convert.ToDecimal(adoRs.Rows(0).Item("eec_dvrcyl")).ToString("0.00"))
                    End If

                Else
                    PageSource = PageSource.Replace("[CYLDVR]", "")
                End If

                ' The axis is written as stored, with the degree entity appended. A value of 90
                ' shows as 90°.
                If Not IsDBNull(adoRs.Rows(0).Item("een_dvrAxis")) Then
                    PageSource = PageSource.Replace("[AXISDVR]", (adoRs.Rows(0).Item("een_dvrAxis") & "&#176;"))
                Else
                    PageSource = PageSource.Replace("[AXISDVR]", "")
                End If

                ' A positive near sphere is treated as a reading addition. For example, 2.25 fills
                ' "+2.25" and puts "(Add)" in the companion placeholder. Zero, negative or null
                ' leaves "(Add)" empty.
                If Not IsDBNull(adoRs.Rows(0).Item("eec_nvrsph")) Then
                    If Convert.ToDecimal(adoRs.Rows(0).Item("eec_nvrsph")) > 0 Then
                        PageSource = PageSource.Replace("[SPHNVR]", "+" + Convert.ToDecimal(adoRs.Rows(0).Item("eec_nvrsph")).ToString("0.00"))
                        PageSource = PageSource.Replace("[SPHNVRADD]", "(Add)")
                    Else
                        PageSource = PageSource.Replace("[SPHNVR]", Convert.ToDecimal(adoRs.Rows(0).Item("eec_nvrsph")).ToString("0.00"))
                        PageSource = PageSource.Replace("[SPHNVRADD]", "")
                    End If

                Else
                    PageSource = PageSource.Replace("[SPHNVR]", "")
                    PageSource = PageSource.Replace("[SPHNVRADD]", "")
                End If

                ' Right near cylinder follows the same plus-sign rule, with no "(Add)" marker.
                If Not IsDBNull(adoRs.Rows(0).Item("eec_nvrcyl")) Then
                    If Convert.ToDecimal(adoRs.Rows(0).Item("eec_nvrcyl")) > 0 Then
                        PageSource = PageSource.Replace("[CYLNVR]", "+" + Convert.ToDecimal(adoRs.Rows(0).Item("eec_nvrcyl")).ToString("0.00"))
                    Else
                        PageSource = PageSource.Replace("[CYLNVR]", Convert.ToDecimal(adoRs.Rows(0).Item("eec_nvrcyl")).ToString("0.00"))
                    End If

                Else
                    PageSource = PageSource.Replace("[CYLNVR]", "")
                End If

                If Not IsDBNull(adoRs.Rows(0).Item("een_nvrAxis")) Then
                    PageSource = PageSource.Replace("[AXISNVR]", adoRs.Rows(0).Item("een_nvrAxis") & "&#176;")
                Else
                    PageSource = PageSource.Replace("[AXISNVR]", "")
                End If

                ' The left-eye fields repeat the right-eye rules: plus sign for positives, two
                ' decimals, degree entity for axis, and "(Add)" only for a positive near sphere.
                If Not IsDBNull(adoRs.Rows(0).Item("eec_dvlsph")) Then
                    If Convert.ToDecimal(adoRs.Rows(0).Item("eec_dvlsph")) > 0 Then
                        PageSource = PageSource.Replace("[SPHDVL]", "+" + Convert.ToDecimal(adoRs.Rows(0).Item("eec_dvlsph")).ToString("0.00"))
                    Else
                        PageSource = PageSource.Replace("[SPHDVL]", Convert.ToDecimal(adoRs.Rows(0).Item("eec_dvlsph")).ToString("0.00"))
                    End If

                Else
                    PageSource = PageSource.Replace("[SPHDVL]", "")
                End If

                If Not IsDBNull(adoRs.Rows(0).Item("eec_dvlcyl")) Then
                    If Convert.ToDecimal(adoRs.Rows(0).Item("eec_dvlcyl")) > 0 Then
                        PageSource = PageSource.Replace("[CYLDVL]", "+" + Convert.ToDecimal(adoRs.Rows(0).Item("eec_dvlcyl")).ToString("0.00"))
                    Else
                        PageSource = PageSource.Replace("[CYLDVL]", Convert.ToDecimal(adoRs.Rows(0).Item("eec_dvlcyl")).ToString("0.00"))
                    End If

                Else
                    PageSource = PageSource.Replace("[CYLDVL]", "")
                End If

                If Not IsDBNull(adoRs.Rows(0).Item("een_dvlAxis")) Then
                    PageSource = PageSource.Replace("[AXISDVL]", adoRs.Rows(0).Item("een_dvlAxis") & "&#176;")
                Else
                    PageSource = PageSource.Replace("[AXISDVL]", "")
                End If

                ' Both SPHNVL and SPHNVLADD must be replaced in every branch. Otherwise the
                ' bracketed marker would print literally.
                If Not IsDBNull(adoRs.Rows(0).Item("eec_nvlsph")) Then
                    If Convert.ToDecimal(adoRs.Rows(0).Item("eec_nvlsph")) > 0 Then
                        PageSource = PageSource.Replace("[SPHNVL]", "+" + Convert.ToDecimal(adoRs.Rows(0).Item("eec_nvlsph")).ToString("0.00"))
                        PageSource = PageSource.Replace("[SPHNVLADD]", "(Add)")
                    Else
                        PageSource = PageSource.Replace("[SPHNVL]", Convert.ToDecimal(adoRs.Rows(0).Item("eec_nvlsph")).ToString("0.00"))
                        PageSource = PageSource.Replace("[SPHNVLADD]", "")
                    End If

                Else
                    PageSource = PageSource.Replace("[SPHNVL]", "")
                    PageSource = PageSource.Replace("[SPHNVLADD]", "")
                End If

                If Not IsDBNull(adoRs.Rows(0).Item("eec_nvlcyl")) Then
                    If Convert.ToDecimal(adoRs.Rows(0).Item("eec_nvlcyl")) > 0 Then
                        PageSource = PageSource.Replace("[CYLNVL]", "+" + Convert.ToDecimal(adoRs.Rows(0).Item("eec_nvlcyl")).ToString("0.00"))
                    Else
                        PageSource = PageSource.Replace("[CYLNVL]", Convert.ToDecimal(adoRs.Rows(0).Item("eec_nvlcyl")).ToString("0.00"))
                    End If
                Else
                    PageSource = PageSource.Replace("[CYLNVL]", "")
                End If
                If Not IsDBNull(adoRs.Rows(0).Item("een_nvlAxis")) Then
                    PageSource = PageSource.Replace("[AXISNVL]", adoRs.Rows(0).Item("een_nvlAxis") & "&#176;")
                Else
                    PageSource = PageSource.Replace("[AXISNVL]", "")
                End If
                ' Vision values are free text, so they are HTML-encoded before insertion, unlike
                ' the numeric powers.
                If Not IsDBNull(adoRs.Rows(0).Item("eec_nvlVision")) Then
                    PageSource = PageSource.Replace("[VISIONNVL]", Server.HtmlEncode(adoRs.Rows(0).Item("eec_nvlVision").ToString))
                Else
                    PageSource = PageSource.Replace("[VISIONNVL]", "")
                End If

                If Not IsDBNull(adoRs.Rows(0).Item("eec_dvlVision")) Then
                    PageSource = PageSource.Replace("[VISIONDVL]", Server.HtmlEncode(adoRs.Rows(0).Item("eec_dvlVision").ToString))
                Else
                    PageSource = PageSource.Replace("[VISIONDVL]", "")
                End If
                If Not IsDBNull(adoRs.Rows(0).Item("eec_dvrVision")) Then
                    PageSource = PageSource.Replace("[VISIONDVR]", Server.HtmlEncode(adoRs.Rows(0).Item("eec_dvrVision").ToString))
                Else
                    PageSource = PageSource.Replace("[VISIONDVR]", "")
                End If
                If Not IsDBNull(adoRs.Rows(0).Item("eec_nvrVision")) Then
                    PageSource = PageSource.Replace("[VISIONNVR]", Server.HtmlEncode(adoRs.Rows(0).Item("eec_nvrVision").ToString))
                Else
                    PageSource = PageSource.Replace("[VISIONNVR]", "")
                End If
                ' The print time uses the invariant culture with day/month/year and a 12-hour
                ' clock plus AM/PM designator, so the output does not change with server locale.
                PageSource = PageSource.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture))
                If Not IsDBNull(adoRs.Rows(0).Item("UserName")) Then
                    ' The user name comes from the result row and is converted to proper case, so
                    ' "ADMIN USER" prints as "Admin User".
                    PageSource = PageSource.Replace("[UserName]", StrConv(adoRs.Rows(0).Item("UserName"), VbStrConv.ProperCase))
                Else
                    PageSource = PageSource.Replace("[UserName]", "")
                End If
                ' The increase factor, bifocals, tint and advice fields are encoded text, and each
                ' falls back to blank when null.
                If Not IsDBNull(adoRs.Rows(0).Item("eec_IncreaseFact")) Then
                    PageSource = PageSource.Replace("[INCFACT]", Server.HtmlEncode(adoRs.Rows(0).Item("eec_IncreaseFact").ToString))
                Else
                    PageSource = PageSource.Replace("[INCFACT]", "")
                End If

                If Not IsDBNull(adoRs.Rows(0).Item("eec_Bifocals")) Then
                    PageSource = PageSource.Replace("[BIFOCALS]", Server.HtmlEncode(adoRs.Rows(0).Item("eec_Bifocals").ToString))
                Else
                    PageSource = PageSource.Replace("[BIFOCALS]", "")
                End If

                If Not IsDBNull(adoRs.Rows(0).Item("eec_ipd")) Then
                    ' Inter-pupillary distance gets a millimetre suffix, so 62 prints as "62mm".
                    PageSource = PageSource.Replace("[IPD]", adoRs.Rows(0).Item("eec_ipd") & "mm")
                Else
                    PageSource = PageSource.Replace("[IPD]", "")
                End If

                If Not IsDBNull(adoRs.Rows(0).Item("eec_Tint")) Then
                    PageSource = PageSource.Replace("[TINT]", Server.HtmlEncode(adoRs.Rows(0).Item("eec_Tint").ToString))
                Else
                    PageSource = PageSource.Replace("[TINT]", "")
                End If

                If Not IsDBNull(adoRs.Rows(0).Item("eec_Advice")) Then
                    PageSource = PageSource.Replace("[ADVICE]", Server.HtmlEncode(adoRs.Rows(0).Item("eec_Advice").ToString))
                Else
                    PageSource = PageSource.Replace("[ADVICE]", "")
                End If

                If Not IsDBNull(adoRs.Rows(0).Item("Usc_Name")) Then
                    ' The first-entry user name is inserted as stored, without encoding or case
                    ' change.
                    PageSource = PageSource.Replace("[FirstEntryUserName]", adoRs.Rows(0).Item("Usc_Name"))
                Else
                    PageSource = PageSource.Replace("[FirstEntryUserName]", "")
                End If





            End If

            ' This line is reached only if every replacement succeeded. On an exception,
            ' PrintAreaDiv keeps whatever it held before.
            PrintAreaDiv.InnerHtml = PageSource

        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL. The exception is not rethrown, so the page still renders.
            GF.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " &
                           "Exception: " & ex.Message & " " & "Exception Path : " &
                           System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the eye examination summary page from EyeExaminSummary.html. Patient details come
    ''' from GetPatientById, doctor details come from the DoCode filter, and the treatment section
    ''' is generated by EyeExaminSummary for the requested visit.
    ''' </summary>
    Private Sub LoadEyeExaminSummary(Optional ByVal Mode As String = "")
        ' Init
        Dim objIns As New InsuranceBLL
        Dim objP As New PatientBLL
        Dim objH As New HospitalBLL
        Dim adoRs As New DataTable
        Dim PageSource As String = ""
        Dim sttime1 As String = ""
        Dim dtDoctor As New DataTable
        Dim objDR As New DoctorBLL
        Dim objSettings As SettingsBLL = New SettingsBLL()
        Dim GF As New GenFunction

        Try
            spTitle.InnerText = ""

            Dim Path As String = System.Web.HttpContext.Current.Server.MapPath("~") + "\html\"
            Dim Readhtml As System.IO.FileInfo
            Dim SelectedFileName As String = "EyeExaminSummary.html"
            Readhtml = New System.IO.FileInfo(Path + SelectedFileName)
            Dim objReader As System.IO.StreamReader
            objReader = Readhtml.OpenText()
            PageSource = Server.HtmlDecode(objReader.ReadToEnd())
            objReader.Close()
            ' Each RunScript call registers under its own time-and-random key, so both
            ' document-ready scripts are emitted.
            RunScript("$('#divPeriod').hide();", True)
            RunScript("$('#divDashboard').find('br').remove();", True)
            ' The patient is looked up by the Pt_No request value. The same value is passed again
            ' to EyeExaminSummary below.
            adoRs = objP.GetPatientById(Request("Pt_No"), "", "", "", "")
            Dim objOpConsultBLL As OpConsultBLL = New OpConsultBLL()
            Dim objOpConsultDto As OpConsultDto = New OpConsultDto()
            ' Single quotes in DoCode are doubled before it is placed in the filter string. For
            ' example, O'B becomes O''B, which keeps the quoted literal intact.
            dtDoctor = objDR.GetDatatable("A.DO_CODE = '" & Replace(Request("DoCode"), "'", "''") & "'", "", "", "")
            ' When no doctor matches, a blank row is added so the Rows(0) reads below still work.
            ' Each doctor column's ToString on DBNull then gives an empty string.
            If dtDoctor.Rows.Count = 0 Then dtDoctor.Rows.Add(dtDoctor.NewRow())

            ' With no patient row, the demographic placeholders stay unfilled, but the treatment
            ' section further down is still generated and inserted.
            If adoRs.Rows.Count > 0 Then
                GF.HospitalInformation(PageSource, "")
                ' An er value of 1 swaps the title to Emergency Record. Any other numeric value
                ' keeps the standard summary title.
                If Request("er") = 1 Then
                    PageSource = PageSource.Replace("[Patient Treatment Summary]", "Emergency Record")
                Else
                    PageSource = PageSource.Replace("[Patient Treatment Summary]", "Patient Treatment Summary")
                End If
                PageSource = PageSource.Replace("[PatientID]", adoRs.Rows(0).Item("PT_NO"))
                PageSource = PageSource.Replace("[PatientName]", Server.HtmlEncode(StrConv(adoRs.Rows(0).Item("PTC_PTNAME"), VbStrConv.ProperCase)))


                ' The comma is added only when both address parts are non-null. With one part
                ' null, DBNull.ToString yields an empty string, so "A" and null give "A", and "A"
                ' and "B" give "A,B".
                If Not IsDBNull(adoRs.Rows(0).Item("PTC_LOADD1")) And Not IsDBNull(adoRs.Rows(0).Item("PTC_LOADD2")) Then
                    PageSource = PageSource.Replace("[Address1]", Server.HtmlEncode(adoRs.Rows(0).Item("PTC_LOADD1").ToString + "," + adoRs.Rows(0).Item("PTC_LOADD2").ToString))
                Else
                    PageSource = PageSource.Replace("[Address1]", Server.HtmlEncode(adoRs.Rows(0).Item("PTC_LOADD1").ToString + adoRs.Rows(0).Item("PTC_LOADD2").ToString))
                End If
                If Not IsDBNull(adoRs.Rows(0).Item("PTC_LOADD3")) And Not IsDBNull(adoRs.Rows(0).Item("PTC_LOADD4")) Then
                    PageSource = PageSource.Replace("[Address2]", Server.HtmlEncode(adoRs.Rows(0).Item("PTC_LOADD3").ToString + "," + adoRs.Rows(0).Item("PTC_LOADD4").ToString))
                Else
                    PageSource = PageSource.Replace("[Address2]", Server.HtmlEncode(adoRs.Rows(0).Item("PTC_LOADD3").ToString + adoRs.Rows(0).Item("PTC_LOADD4").ToString))
                End If
                PageSource = PageSource.Replace("[Sex]", GetGender(adoRs.Rows(0).Item("PTC_SEX")))
                ' PtAge is inserted without a null check. A DBNull would fail the string
                ' conversion and end in the catch.
                PageSource = PageSource.Replace("[Age]", adoRs.Rows(0).Item("PtAge"))
                ' The date of birth is formatted as day/month/year in the invariant culture. A
                ' null date leaves it blank.
                If IsDBNull(adoRs.Rows(0).Item("PTD_DOB")) Then
                    PageSource = PageSource.Replace("[DOB]", "")
                Else
                    PageSource = PageSource.Replace("[DOB]", CType(adoRs.Rows(0).Item("PTD_DOB"), DateTime).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))
                End If
                ' VisitDate must be present in the request. Trim on a missing value raises an
                ' exception, and the whole page falls to the catch.
                If Request("VisitDate").Trim.Length > 0 Then
                    PageSource = PageSource.Replace("[DoVisit]", Server.HtmlEncode(Request("VisitDate")))
                Else
                    PageSource = PageSource.Replace("[DoVisit]", "")
                End If

                PageSource = PageSource.Replace("[Home]", Server.HtmlEncode(adoRs.Rows(0).Item("PTC_LOPHONE").ToString()))
                PageSource = PageSource.Replace("[Work]", adoRs.Rows(0).Item("PT_NO"))
                PageSource = PageSource.Replace("[Email]", Server.HtmlEncode(adoRs.Rows(0).Item("PTC_EMAIL").ToString()))
                PageSource = PageSource.Replace("[Mobile]", Server.HtmlEncode(adoRs.Rows(0).Item("PTC_MOBILE").ToString()))

                ' The doctor line is the salutation, a space and the name. With the blank fallback
                ' row, this yields a single space.
                PageSource = PageSource.Replace("[DoctorName]", dtDoctor.Rows(0).Item("SalutAlias").ToString() & " " & dtDoctor.Rows(0).Item("DocName").ToString())
                PageSource = PageSource.Replace("[DSALU]", dtDoctor.Rows(0).Item("SalutAlias").ToString())
                PageSource = PageSource.Replace("[MEDICALOFFICER]", dtDoctor.Rows(0).Item("DocName").ToString())
                PageSource = PageSource.Replace("[DEPARTMENT]", dtDoctor.Rows(0).Item("DocSpeciality").ToString())
                ' The label comes from the doctor's settings. An empty DefaultDocLabel falls back
                ' to "Doctor".
                Dim pdLabelSetting As String = objSettings.GetDoctorSettings(dtDoctor.Rows(0).Item("DoCode").ToString).DefaultDocLabel
                If (pdLabelSetting.Length <= 0) Then
                    pdLabelSetting = "Doctor"
                End If
                PageSource = PageSource.Replace("[Doctor Label]", pdLabelSetting)
                PageSource = PageSource.Replace("[DocQualification]", dtDoctor.Rows(0).Item("DocQualification").ToString())
                PageSource = PageSource.Replace("[Speciality]", dtDoctor.Rows(0).Item("DocSpeciality").ToString())
                ' All demographic text fields are HTML-encoded, and null columns become blank
                ' through ToString.
                PageSource = PageSource.Replace("[SourceOfInromation]", Server.HtmlEncode(adoRs.Rows(0).Item("SOURCEOFINFORMATION").ToString()))
                PageSource = PageSource.Replace("[Nationality]", Server.HtmlEncode(adoRs.Rows(0).Item("PTC_NATIONALITY").ToString()))
                PageSource = PageSource.Replace("[Religion]", Server.HtmlEncode(adoRs.Rows(0).Item("RELIGION").ToString()))
                PageSource = PageSource.Replace("[Region]", Server.HtmlEncode(adoRs.Rows(0).Item("REGION").ToString()))
                PageSource = PageSource.Replace("[Occupation]", Server.HtmlEncode(adoRs.Rows(0).Item("OCCUPATION").ToString()))
                PageSource = PageSource.Replace("[MStatus]", Server.HtmlEncode(adoRs.Rows(0).Item("MARRITALSTATUS").ToString()))
                PageSource = PageSource.Replace("[NextKin]", Server.HtmlEncode(adoRs.Rows(0).Item("NEXTOFKIN").ToString()))
                PageSource = PageSource.Replace("[Relation]", Server.HtmlEncode(adoRs.Rows(0).Item("KINRELATION").ToString()))
                PageSource = PageSource.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture))
                Dim strpdate As String
                ' The registration date uses the same day/month/year invariant format as the date
                ' of birth, and is blank when null.
                If IsDBNull(adoRs.Rows(0).Item("PTD_DATE")) Then
                    strpdate = ""
                Else
                    strpdate = CType(adoRs.Rows(0).Item("PTD_DATE"), DateTime).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                End If
                PageSource = PageSource.Replace("[RegDate]", strpdate)
                ' Here the user name comes from the session, not from a data row as in the
                ' prescription printout.
                PageSource = PageSource.Replace("[UserName]", StrConv(CType(Session("UserName"), String), VbStrConv.ProperCase))

            End If
            Dim stringWriter As New StringWriter
            Dim htmlwriter As New HtmlTextWriter(stringWriter)
            Dim p As String
            Dim ot As String = ""
            Dim str As String = ""
            ' The treatment HTML is built from Pt_No, DoCode and VisitNo. It is inserted
            ' unencoded, so it must already be markup. This runs whether or not a patient row was
            ' found.
            str = EyeExaminSummary(Request("Pt_No"), Request("DoCode"), Request("VisitNo"))

            PageSource = PageSource.Replace("[Treatment]", str)
            ' The page is assigned only after the treatment is inserted. A failure in
            ' EyeExaminSummary leaves PrintAreaDiv unchanged.
            PrintAreaDiv.InnerHtml = PageSource

        Catch ex As Exception
            Dim GF1 As New GenFunction
            ' Failures are logged with the method name, message and raw URL, and are not rethrown.
            GF1.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " &
                             "Exception: " & ex.Message & " " & "Exception Path : " &
                             System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
