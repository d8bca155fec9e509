Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.IO
Imports System.Web.UI.HtmlControls
Imports System.Web.HttpContext
Imports System.Web

Partial Public Class EMR_PrintPreview
    Inherits System.Web.UI.Page

    '************************
    'Loads Patient Files
    '************************
#Region "Load patient Files"
    ''' <summary>
    ''' Builds the printable patient-file page. It reads the PatientFile.html template and passes it
    ''' to gen.HospitalInformation and to PatientDetails, which fills the patient and doctor tokens
    ''' in place. It then adds an image block for each requested file and fills the complaint,
    ''' diagnosis, treatment-plan and recommendation tokens. Only the last step writes the result
    ''' into PrintAreaDiv. Any exception inside the Try is logged and stops the work before that
    ''' assignment.
    ''' </summary>
    Private Sub LoadPatientFile()
        Dim strHtmlPath As String
        Dim strROOTFILENAME As String

        Dim objconsult As New OpConsultBLL
        Dim objOPDTO As New OpConsultDto
        Dim gen As New GenFunction
        ' This call runs before the Try block, so an exception raised while loading the
        ' consultation goes to the caller and is not logged below. The returned OpnKey drives the
        ' complaints, diagnosis and examination lookups further down.
        objOPDTO = objconsult.GetOpConsultation(Request("VisitNo"), Request("PT_NO"), Request("DOCODE"), "N")
        Dim dtData As New DataTable
        Dim st As String = ""
        Dim FData As StreamReader
        Dim Details As New StringBuilder
        Try
            spTitle.InnerText = "Patient Files"

            ' Server.MapPath("~") gives the physical application root, so the template must sit at
            ' <root>\html\PatientFile.html on disk.
            strHtmlPath = Server.MapPath("~") & "\html\"
            '-----------------Reading html file-------------------------
            strROOTFILENAME = strHtmlPath & "PatientFile.html"
            Dim FInfo As New FileInfo(strROOTFILENAME)
            FData = FInfo.OpenText
            ' The whole template is HTML-decoded before any token is replaced. Entity-encoded
            ' markup in the file becomes literal markup, and the bracketed tokens such as
            ' [PatientName] survive unchanged for the Replace calls.
            st = Server.HtmlDecode(FData.ReadToEnd)
            FData.Close()

            gen.HospitalInformation(st, "")
            ' PatientDetails takes st ByRef and replaces tokens in this same string, so its
            ' changes are visible to every Replace that follows.
            PatientDetails(st)

            '-------------Load  Patient Details If Exist------------------------
            '-------------------------------------------------------------------
            Dim stwroot As New System.IO.StringWriter
            Dim htmlTextWriter As New HtmlTextWriter(stwroot)

            Dim objPatFileBLL As New PatientFileBLL()
            Dim fileCount = 0
            Dim objPhyFile As New PhyFileBLL
            Dim HospitalSettingsDto As New HospitalSettingsDto()
            Dim settingBLL As SettingsBLL = New SettingsBLL
            Dim DoctorInfo As DoctorDto = New DoctorDto
            Dim objDoctorBLL As DoctorBLL = New DoctorBLL
            Dim criteria As New Cylaza.Sysatro.CAS.Core.Criteria
            Dim objEmr As New EMRItemBLL

            If Request("DoCode") <> "" Then
                criteria.Add("DoCode", "=", Request("DoCode"), "")
                ' ElementAtOrDefault(0) yields Nothing when no doctor matches the code. The If
                ' operator then substitutes a new DoctorDto, so the property reads below act on an
                ' object rather than on Nothing.
                DoctorInfo = If(objDoctorBLL.Retrieve(criteria).ElementAtOrDefault(0), New DoctorDto)
                st = st.Replace("[DoctorName]", DoctorInfo.DocName.ToString())
                st = st.Replace("[DocQualification]", DoctorInfo.DocQualification.ToString())
                st = st.Replace("[Speciality]", DoctorInfo.Speciality.ToString())
            End If


            ' imgCode is a hyphen-separated list of file IDs, so "12-15-20" becomes
            ' {"12","15","20"}. When imgCode is absent, Request returns Nothing and Split throws,
            ' which lands in the Catch below.
            Dim PrintArr As String() = Request("imgCode").Split("-"c)

            Dim FileFolder As String

            'Get the file folder from appsettings
            FileFolder = ConfigurationManager.AppSettings("PatientFileFolder")
            ' The setting can fall into three cases. When it is missing, "PatientDocs/" is used.
            ' When it is an empty string, no prefix is used. Any other value gets a trailing
            ' slash, so "Uploads" becomes "Uploads/".
            If IsNothing(FileFolder) Then
                FileFolder = "PatientDocs/"
            ElseIf String.IsNullOrEmpty(FileFolder) Then
                FileFolder = ""
            Else
                FileFolder = FileFolder & "/"
            End If

            ' The folder path joins the prefix, the patient number and the physical folder name
            ' looked up from physlno. With prefix "PatientDocs/", PT_NO "P100" and a returned name
            ' "Scans", the path is "PatientDocs/P100/Scans". CInt throws for a missing or
            ' non-numeric physlno.
            Dim PatLogicalFolderName As String = FileFolder & Request("PT_NO") & "/" & objPhyFile.GetPhyFolderName(CInt(Request("physlno")), "Y")


            HospitalSettingsDto = settingBLL.GetHospitalSettings()

            dtData = objPatFileBLL.Loadfile(Request("PT_NO").Trim, Request("physlno"))
            ' With no file rows, Details stays empty and the [Details] token is later replaced
            ' with an empty string.
            If dtData.Rows.Count > 0 Then
                Details.AppendLine("        <div id='DivFileList' style='width:100%;'>")
                Dim imgWidth As String = "100%"

                ' With nRows=2, each block is 45% wide and floats left, so two images sit side by
                ' side. Any other value keeps blocks at 100%, which gives one per line.
                If Request("nRows") = "2" Then
                    imgWidth = "45%"
                End If

                ' Each file row is tested against every requested ID, and Val turns the ID text
                ' into a number, so non-numeric text becomes 0. Output therefore follows the row
                ' order of the table, not the order in imgCode. An ID listed twice in imgCode
                ' produces the same block twice.
                For Each row As DataRow In dtData.Select()
                    For Each PFILEID As String In PrintArr
                        If row.Item("PFILEID") = Val(PFILEID) Then
                            Details.AppendLine(" <div id='imgFile' style='float:left;page-break-inside:avoid;margin-left:10px;width:" & imgWidth & ";text-align:center;border: none;' >")
                            ' The image URL is WebImagePath + "/" + the logical folder + "/" +
                            ' FTPFILENAME, for example
                            ' <WebImagePath>/PatientDocs/P100/Scans/a.jpg. Its displayed size is
                            ' capped at 595x542 pixels.
                            Details.AppendLine(" <input  style='margin-left:10px;max-width:595px;max-height:542px;' type='image' src='" & HospitalSettingsDto.WebImagePath & "/" & PatLogicalFolderName & "/" & row.Item("FTPFILENAME") & "' id='' />")
                            Details.AppendLine("<div style='text-align:center;white-space: normal;'><br /><b>" & HttpUtility.HtmlEncode(row.Item("DESCRIPTION").ToString()) & " <b />")

                            ' The document date line appears only when DOCDATE holds a value,
                            ' formatted as dd/MM/yyyy through gen.GetDateString.
                            If Not IsDBNull(row.Item("DOCDATE")) Then
                                Details.AppendLine("<br /><b>Document Date:" & gen.GetDateString(row.Item("DOCDATE"), "dd/MM/yyyy") & "<b />")
                            End If

                            Details.AppendLine("</div></div>")
                        End If
                    Next
                    fileCount = fileCount + 1
                Next
                Details.AppendLine("    </div>")
            End If
            '-------------------------------------------------------------------------------
            st = st.Replace("[Details]", Details.ToString())
            ' Both helpers are keyed by the consultation's OpnKey, and their returned strings are
            ' inserted as they stand.
            st = st.Replace("[Complaints]", LoadComplaints(objOPDTO.OpnKey))
            st = st.Replace("[Diagnosis]", LoadDiagnosis(objOPDTO.OpnKey))

            ' OpnKey goes through Val and then CLng, so a non-numeric key becomes 0 instead of
            ' throwing. The returned rows are scanned for two descriptions, and each one's REMARKS
            ' is HTML-encoded into a section. When several rows share a description, the last one
            ' wins because each match overwrites the variable. When none matches, the token
            ' becomes an empty string.
            dtData = objEmr.LoadCompExam(CLng(Val(objOPDTO.OpnKey)), "8", "", "", "", "", 0)
            Dim TreatmentPlan As String = ""
            Dim DoctorRecom As String = ""
            For Each drRow As DataRow In dtData.Rows
                If Not IsDBNull(drRow("DESCRIPTION")) Then
                    ' Both sides are upper-cased and trimmed, so the match ignores case and
                    ' surrounding spaces. For example, " treatment plan " matches.
                    If drRow("DESCRIPTION").ToString().ToUpper().Trim = "Treatment Plan".ToUpper().Trim Then
                        TreatmentPlan = "<div style='padding-left:10px;'><div class='PrintSubTitle'>Treatment Plan </div><br /><div style='color:#090808'>" & HttpUtility.HtmlEncode(drRow("REMARKS").ToString()) & "</div></div>"
                    End If
                    If drRow("DESCRIPTION").ToString().ToUpper().Trim = "Doctor Recommendation".ToUpper().Trim Then
                        DoctorRecom = "<div style='padding-left:10px;'><div class='PrintSubTitle'>Doctor Recommendation </div>" & HttpUtility.HtmlEncode(drRow("REMARKS").ToString()) & "</div>"
                    End If
                End If
            Next
            st = st.Replace("[TreatmentPlan]", TreatmentPlan)
            st = st.Replace("[DoctorRecommendation]", DoctorRecom)
            ' This is the only place the print area gets content. A failure at any earlier step
            ' leaves it with whatever markup the page already had.
            PrintAreaDiv.InnerHtml = st
        Catch ex As Exception
            Dim genLog As New GenFunction
            ' The log entry records the method name, the message and the raw request URL. The
            ' exception is not rethrown, so the page still renders.
            genLog.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region
    '************************
    'Comments : Function Used to Load Patient Information
    '************************
#Region "Load Patient Details"
    ''' <summary>
    ''' Fills patient, user and doctor tokens in _FileData in place and always returns True. With a
    ''' PT_NO it reads the patient master record. Without one it reads the appointment booking given
    ''' by AppSerial and AppLhCode, plus any visit-linked patient. Doctor tokens come from the
    ''' DoCode request value first, then from the doctor code on the record, and are blanked when
    ''' neither exists.
    ''' </summary>
    Private Function PatientDetails(ByRef _FileData As String) As Boolean
        Dim PatientBLL As New PatientBLL
        Dim objPatientListDt As New DataTable()
        Dim objVisitDetails As New DataTable()
        Dim criteria As New Cylaza.Sysatro.CAS.Core.Criteria
        Dim DoctorInfo As New DoctorDto
        Dim objDoctorBLL As New DoctorBLL
        Dim objApmb As New AppointmentBLL
        Dim DocCode As String = ""
        Dim DOB As String

        ' Len of Nothing is 0, so a missing PT_NO falls through to the appointment branch.
        If Len(Request("PT_NO")) > 0 Then
            objPatientListDt = PatientBLL.GetPatientById(Request("PT_NO"), "", "", "", "")
            ' When no patient row comes back, none of the patient tokens are replaced and DocCode
            ' stays empty. In that case only a DoCode request value can fill the doctor tokens.
            If objPatientListDt.Rows.Count > 0 Then
                _FileData = _FileData.Replace("[PatientID]", objPatientListDt.Rows(0).Item("PT_NO"))
                _FileData = _FileData.Replace("[PatientName]", StrConv(objPatientListDt.Rows(0).Item("PTC_PTNAME"), VbStrConv.ProperCase))
                ' When both address parts hold values, they are joined with a comma, so "12 Main
                ' St" and "Town" become "12 Main St,Town". Otherwise the two parts are
                ' concatenated with no separator, and a DBNull part adds an empty string.
                If (Not IsDBNull(objPatientListDt.Rows(0).Item("PTC_LOADD1"))) And (Not IsDBNull(objPatientListDt.Rows(0).Item("PTC_LOADD2"))) Then
                    _FileData = _FileData.Replace("[Address1]", objPatientListDt.Rows(0).Item("PTC_LOADD1").ToString() & "," & objPatientListDt.Rows(0).Item("PTC_LOADD2").ToString())
                Else
                    _FileData = _FileData.Replace("[Address1]", objPatientListDt.Rows(0).Item("PTC_LOADD1").ToString() & objPatientListDt.Rows(0).Item("PTC_LOADD2").ToString())
                End If


                If (Not IsDBNull(objPatientListDt.Rows(0).Item("PTC_LOADD3"))) And (Not IsDBNull(objPatientListDt.Rows(0).Item("PTC_LOADD4"))) Then
                    _FileData = _FileData.Replace("[Address2]", objPatientListDt.Rows(0).Item("PTC_LOADD3").ToString() & "," & objPatientListDt.Rows(0).Item("PTC_LOADD4").ToString())
                Else
                    _FileData = _FileData.Replace("[Address2]", objPatientListDt.Rows(0).Item("PTC_LOADD3").ToString() & objPatientListDt.Rows(0).Item("PTC_LOADD4").ToString())
                End If

                'Get the sex code
                _FileData = _FileData.Replace("[Sex]", GetGender(objPatientListDt.Rows(0).Item("PTC_SEX")))

                _FileData = _FileData.Replace("[Age]", objPatientListDt.Rows(0).Item("PtAge").ToString())
                If IsDBNull(objPatientListDt.Rows(0).Item("PTD_DOB")) Then
                    DOB = ""
                Else
                    DOB = CType(objPatientListDt.Rows(0).Item("PTD_DOB"), Date).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
                End If
                _FileData = _FileData.Replace("[DOB]", DOB)

                _FileData = _FileData.Replace("[Home]", objPatientListDt.Rows(0).Item("PTC_LOPHONE").ToString())
                _FileData = _FileData.Replace("[Work]", objPatientListDt.Rows(0).Item("PT_NO"))
                _FileData = _FileData.Replace("[Email]", objPatientListDt.Rows(0).Item("PTC_EMAIL").ToString())

                ' The hidden field carries the patient's email to the client side. It is set only
                ' in this branch.
                hdnPatEmail.Value = objPatientListDt.Rows(0).Item("PTC_EMAIL").ToString()

                _FileData = _FileData.Replace("[Mobile]", objPatientListDt.Rows(0).Item("PTC_MOBILE").ToString())
                _FileData = _FileData.Replace("[Occupation]", objPatientListDt.Rows(0).Item("Occupation").ToString())
                _FileData = _FileData.Replace("[MStatus]", objPatientListDt.Rows(0).Item("MarritalStatus").ToString())
                _FileData = _FileData.Replace("[Religion]", objPatientListDt.Rows(0).Item("Religion").ToString())
                _FileData = _FileData.Replace("[Nationality]", objPatientListDt.Rows(0).Item("PTC_Nationality").ToString())
                _FileData = _FileData.Replace("[NextKin]", objPatientListDt.Rows(0).Item("NextOfKin").ToString())
                ' The ", " prefix is added only when both kin name and relation have text, so the
                ' template reads like "A, Father". With either part empty, the bare relation text
                ' is used.
                If (Not (objPatientListDt.Rows(0).Item("NextOfKin").ToString() = "")) And Not (objPatientListDt.Rows(0).Item("KinRelation").ToString() = "") Then
                    _FileData = _FileData.Replace("[Relation]", ", " & objPatientListDt.Rows(0).Item("KinRelation").ToString())
                Else
                    _FileData = _FileData.Replace("[Relation]", objPatientListDt.Rows(0).Item("KinRelation").ToString())
                End If
                ' The token text must match the template token exactly as spelled here for the
                ' replacement to happen.
                _FileData = _FileData.Replace("[SourceOfInromation]", objPatientListDt.Rows(0).Item("SourceOfInformation").ToString())
                _FileData = _FileData.Replace("[RegDate]", If(IsDBNull(objPatientListDt.Rows(0).Item("PTD_DATE")), "", CType(objPatientListDt.Rows(0).Item("PTD_DATE"), Date).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)))
                _FileData = _FileData.Replace("[Age]", "")
                If IsDBNull(objPatientListDt.Rows(0).Item("PTD_DOB")) Then
                    DOB = ""
                Else
                    DOB = CType(objPatientListDt.Rows(0).Item("PTD_DOB"), Date).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
                End If
                ' The print stamp uses the server's current local time in a 12-hour invariant
                ' format, dd/MM/yyyy hh:mm:ss tt.
                _FileData = _FileData.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", Globalization.CultureInfo.InvariantCulture))
                _FileData = _FileData.Replace("[UserName]", StrConv(Session("UserName"), VbStrConv.ProperCase))

                _FileData = _FileData.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", Globalization.CultureInfo.InvariantCulture))
                _FileData = _FileData.Replace("[UserName]", StrConv(Session("UserName"), VbStrConv.ProperCase))
                ' DocCode is kept for the doctor lookup at the end of the method, which uses it
                ' only when the request carries no DoCode.
                DocCode = IIf(IsDBNull(objPatientListDt.Rows(0).Item("DO_CODE")), "", objPatientListDt.Rows(0).Item("DO_CODE"))
                _FileData = _FileData.Replace("[refdoctor]", If(IsDBNull(objPatientListDt.Rows(0).Item("RefDoctor")), " ", objPatientListDt.Rows(0).Item("RefDoctor")))
                _FileData = _FileData.Replace("[refhospital]", If(IsDBNull(objPatientListDt.Rows(0).Item("RefFrom")), " ", objPatientListDt.Rows(0).Item("RefFrom")))
            End If
        Else

            ' The booking is looked up by serial number and local hospital code, and its first row
            ' supplies IS_DESC for the source-of-information token. CLng on AppSerial below throws
            ' for a missing or non-numeric serial. That exception surfaces in LoadPatientFile's
            ' Catch because this method has no handler.
            criteria.Clear()
            criteria.Add("ApBk_SLNO", "=", Request("AppSerial"), "And")
            criteria.Add("ApBk_LocalHospitalCode", "=", Request("AppLhCode"), "")
            Dim sourceofinformationTable As DataTable = objApmb.RetrieveAsDt(criteria)
            ' Clearing here keeps the booking conditions from being combined with the DoCode
            ' condition added at the end of the method.
            criteria.Clear()
            Dim TodayAppDt As DataTable = objApmb.GetAppointmentInfo(CLng(Request("AppSerial")), Request("AppLhCode"), Request("Schedule"), "S")
            Dim PatientInfoDt As New DataTable()
            PatientInfoDt = objApmb.GetPatientInfoFromVisit(Request("AppSerial"), Request("AppLhCode"))

            ' Without a booking row, none of the patient tokens are replaced in this branch.
            If TodayAppDt.Rows.Count > 0 Then
                _FileData = _FileData.Replace("[PatientID]", " ")
                _FileData = _FileData.Replace("[PatientName]", StrConv(TodayAppDt.Rows(0).Item("ApBk_PtName"), VbStrConv.ProperCase))
                If Not IsDBNull(TodayAppDt.Rows(0).Item("ApBk_PtAddress")) Then
                    _FileData = _FileData.Replace("[Address1]", TodayAppDt.Rows(0).Item("ApBk_PtAddress").ToString())
                    _FileData = _FileData.Replace("[Address2]", "")
                Else
                    _FileData = _FileData.Replace("[Address1]", "")
                    _FileData = _FileData.Replace("[Address2]", "")
                End If

                ' When the booking links to a registered patient, that patient's number is kept in
                ' ViewState under "PatientNo", and sex, age, DOB and registration date come from
                ' that patient. Otherwise sex and DOB come from the booking, and age and
                ' registration date are blanked.
                If Not IsNothing(PatientInfoDt) Then
                    If (PatientInfoDt.Rows.Count > 0) Then

                        Me.ViewState(key:="PatientNo") = PatientInfoDt.Rows(0).Item("PT_NO")
                        'Get the sex code
                        _FileData = _FileData.Replace("[Sex]", GetGender(PatientInfoDt.Rows(0).Item("PTC_SEX")))

                        _FileData = _FileData.Replace("[Age]", If(Not IsDBNull(PatientInfoDt.Rows(0).Item("AGE")), PatientInfoDt.Rows(0).Item("AGE"), " "))
                        If IsDBNull(PatientInfoDt.Rows(0).Item("PTD_DOB")) Then
                            DOB = ""
                        Else
                            DOB = CType(PatientInfoDt.Rows(0).Item("PTD_DOB"), Date).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
                        End If
                        _FileData = _FileData.Replace("[DOB]", DOB)
                        'Print Date Format
                        Dim pd As New GenFunction
                        _FileData = _FileData.Replace("[RegDate]", pd.GetDateString(PatientInfoDt.Rows(0).Item("PTD_DATE"), "dd/MM/yyyy"))
                    Else
                        _FileData = _FileData.Replace("[Sex]", GetGender(TodayAppDt.Rows(0).Item("Sex")))
                        _FileData = _FileData.Replace("[Age]", "")
                        If IsDBNull(TodayAppDt.Rows(0).Item("Dob")) Then
                            DOB = ""
                        Else
                            DOB = CType(TodayAppDt.Rows(0).Item("Dob"), Date).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
                        End If
                        _FileData = _FileData.Replace("[DOB]", DOB)
                        _FileData = _FileData.Replace("[RegDate]", " ")
                    End If
                End If


                _FileData = _FileData.Replace("[Home]", TodayAppDt.Rows(0).Item("ApBk_PtPhone").ToString())
                _FileData = _FileData.Replace("[Work]", "")
                _FileData = _FileData.Replace("[Email]", If(IsDBNull(TodayAppDt.Rows(0).Item("ApBk_PtEmail")), "", TodayAppDt.Rows(0).Item("ApBk_PtEmail").ToString()))


                _FileData = _FileData.Replace("[Mobile]", If(IsDBNull(TodayAppDt.Rows(0).Item("ApBk_PtMobile")), "", TodayAppDt.Rows(0).Item("ApBk_PtMobile")))
                _FileData = _FileData.Replace("[Occupation]", "")
                _FileData = _FileData.Replace("[MStatus]", "")
                _FileData = _FileData.Replace("[Religion]", "")
                _FileData = _FileData.Replace("[Nationality]", "")
                _FileData = _FileData.Replace("[NextKin]", "")
                _FileData = _FileData.Replace("[Relation]", " ")
                ' The source-of-information token falls back to a single space in three cases: the
                ' table is Nothing, it has no rows, or IS_DESC is DBNull.
                If Not IsNothing(sourceofinformationTable) Then
                    If (sourceofinformationTable.Rows.Count > 0) Then
                        If Not IsDBNull(sourceofinformationTable.Rows(0).Item("IS_DESC")) Then
                            _FileData = _FileData.Replace("[SourceOfInromation]", CType(sourceofinformationTable.Rows(0).Item("IS_DESC"), String))
                        Else
                            _FileData = _FileData.Replace("[SourceOfInromation]", " ")
                        End If
                    Else
                        _FileData = _FileData.Replace("[SourceOfInromation]", " ")
                    End If
                Else
                    _FileData = _FileData.Replace("[SourceOfInromation]", " ")
                End If

                _FileData = _FileData.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", Globalization.CultureInfo.InvariantCulture))
                _FileData = _FileData.Replace("[UserName]", StrConv(Session("UserName"), VbStrConv.ProperCase))

                DocCode = IIf(IsDBNull(TodayAppDt.Rows(0).Item("ApBk_DoctorCode")), "", TodayAppDt.Rows(0).Item("ApBk_DoctorCode"))
                ' String.Replace only acts on tokens still present, so these hospital values land
                ' only where the template still holds the tokens at this point.
                _FileData = _FileData.Replace("[Hospital Name]", CType(TodayAppDt.Rows(0).Item("LocalHosiptal"), String))
                _FileData = _FileData.Replace("[HospitalAddress]", "")
                _FileData = _FileData.Replace("[HospitalPhone]", "").Replace("[HospitalEmail]", "")
                _FileData = _FileData.Replace("[refdoctor]", "")
                _FileData = _FileData.Replace("[refhospital]", "")

            End If
        End If

        ' Doctor tokens are resolved in a fixed order: the DoCode request value first, then the
        ' code found on the patient or booking record, otherwise blank. Dots are stripped from the
        ' salutation before one "." is appended, so both "Dr" and "Dr." render as "Dr.Name".
        If Len(Request("DoCode")) > 0 Then
            criteria.Add("DoCode", "=", Request("DoCode"), "")
            DoctorInfo = If(objDoctorBLL.Retrieve(criteria).ElementAtOrDefault(0), New DoctorDto)
            _FileData = _FileData.Replace("[DoctorName]", DoctorInfo.Salutation.Replace(".", "") & "." & DoctorInfo.DocName.ToString())
            _FileData = _FileData.Replace("[DocQualification]", DoctorInfo.DocQualification.ToString())
            _FileData = _FileData.Replace("[Speciality]", DoctorInfo.Speciality.ToString())
            _FileData = _FileData.Replace("[Department]", "Department of " & StrConv(DoctorInfo.DepartmentName.ToString(), VbStrConv.ProperCase))
            ' [DoCode] is filled only in this branch, using the HTML-encoded request value.
            _FileData = _FileData.Replace("[DoCode]", Server.HtmlEncode(Request("DoCode")))
        ElseIf Len(DocCode) > 0 Then
            criteria.Add("DoCode", "=", DocCode, "")
            DoctorInfo = If(objDoctorBLL.Retrieve(criteria).ElementAtOrDefault(0), New DoctorDto)
            _FileData = _FileData.Replace("[DoctorName]", DoctorInfo.Salutation.Replace(".", "") & "." & DoctorInfo.DocName.ToString())
            _FileData = _FileData.Replace("[DocQualification]", DoctorInfo.DocQualification.ToString())
            _FileData = _FileData.Replace("[Speciality]", DoctorInfo.Speciality.ToString())
            _FileData = _FileData.Replace("[Department]", "Department of " & StrConv(DoctorInfo.DepartmentName.ToString(), VbStrConv.ProperCase))
        Else
            Dim genFunction As New GenFunction()
            ' With no doctor code anywhere, a client script hides the element with id
            ' hideAbleDRLbl, and every doctor token is blanked.
            genFunction.RunScript(Me, "$('#hideAbleDRLbl').hide()", True)
            _FileData = _FileData.Replace("[DoctorName]", "")
            _FileData = _FileData.Replace("[DocQualification]", "")
            _FileData = _FileData.Replace("[Speciality]", "")
            _FileData = _FileData.Replace("[Department]", "")
        End If
        Return True
    End Function

#End Region

#Region "Overrides"
    ''' <summary>
    ''' The empty override removes the base Page check. That check throws when a server control is
    ''' rendered outside a server-side form, for example when a control is rendered into a string
    ''' writer.
    ''' </summary>
    Public Overrides Sub VerifyRenderingInServerForm(ByVal control As Control)
        ' Verifies that the control is rendered 
    End Sub
#End Region

    ''' <summary>
    ''' Builds a BoundField column bound to strData, with the given header, format string and
    ''' visibility. The single Align value is applied to both the item cells and the header, so a
    ''' column created with HorizontalAlign.Right is right-aligned throughout.
    ''' </summary>
    Private Function CreateBoundField(ByVal strData As String, ByVal strHeader As String, ByVal strFormat As String, ByVal Align As System.Web.UI.WebControls.HorizontalAlign, ByVal boolVisible As Boolean) As System.Web.UI.WebControls.BoundField
        Dim objBoundLabelField As New BoundField
        'Assigning the Data Field
        objBoundLabelField.DataField = strData
        'Assigning the Header text
        objBoundLabelField.HeaderText = strHeader
        'Assigning the format string for the data need to be displayed
        objBoundLabelField.DataFormatString = strFormat
        'Assigning the Alignment for the fields
        objBoundLabelField.ItemStyle.HorizontalAlign = Align
        objBoundLabelField.HeaderStyle.HorizontalAlign = Align
        'Assigning the Visibility to the column
        objBoundLabelField.Visible = boolVisible
        Return objBoundLabelField
    End Function
End Class
