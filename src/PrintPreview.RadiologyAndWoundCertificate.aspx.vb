Imports System.Data
Imports System.Data.OleDb
Imports System.IO
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports System.Web
Imports System.Web.UI

Partial Class EMR_PrintPreview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the radiology print view. It reads the RadiologyPrint.html template, fills bracketed
    ''' placeholders such as [PatientName] with patient and doctor data looked up from the PT_NO and
    ''' DoCode request values, inserts radiology results when Page is RADIOLOGY, and writes the
    ''' finished markup into PrintAreaDiv. Any exception is logged through GenFunction, and the
    ''' print area is left as it was.
    ''' </summary>
    Private Sub LoadRadiologyPrint()
        Dim objPT As New Cylaza.Sysatro.CAS.Domain.PatientBLL
        Dim objHsp As New Cylaza.Sysatro.CAS.Domain.HospitalBLL
        Dim dt As New DataTable
        Dim strText As String = ""
        Dim strRegDate As String
        Dim DrDoc As DataTable = New DataTable
        Dim objDoc As New Cylaza.Sysatro.CAS.Domain.DoctorBLL
        Dim genFunc As New GenFunction
        Try

            spTitle.InnerText = ""
            ' Server.MapPath("~") gives the application's physical root, and every template in
            ' this class is read from its html subfolder.
            Dim strPath As String = Server.MapPath("~") & "\html\"
            Dim objFile1 As New FileInfo(strPath & "RadiologyPrint.html")
            Dim srr As StreamReader = objFile1.OpenText()
            ' The whole template is HtmlDecoded before replacement, so placeholders or markup
            ' stored as entities in the file become literal text that the Replace calls below can
            ' match.
            strText = Server.HtmlDecode(srr.ReadToEnd())
            srr.Close()
            Dim strPtAddress As String = ""
            ' Patient fields are only filled when this lookup returns at least one row; otherwise
            ' the patient placeholders stay in the output as literal bracketed text.
            dt = objPT.GetPatientById(Request("PT_NO"), "", "", "", "")


            ' Single quotes in the doctor code are doubled so the value stays one quoted literal
            ' inside the filter expression passed to GetDatatable.
            DrDoc = objDoc.GetDatatable("A.DO_CODE = '" & Replace(Request("DoCode"), "'", "''") & "'", "", "", "")
            ' Only the first row of the patient table and the first row of the doctor table are
            ' read from here on.
            If dt.Rows.Count > 0 Then
                genFunc.HospitalInformation(strText, "")
                'Patient Information
                strText = strText.Replace("[PatientID]", dt.Rows(0).Item("PT_NO"))
                ' StrConv with ProperCase capitalises the first letter of each word, so a name
                ' stored in capitals prints in title case.
                strText = strText.Replace("[PatientName]", StrConv(dt.Rows(0).Item("PTC_PTNAME"), VbStrConv.ProperCase))
                strText = strText.Replace("[Sex]", GetGender(dt.Rows(0).Item("PTC_SEX")))
                strText = strText.Replace("[Age]", dt.Rows(0).Item("PtAge").ToString())
                ' A null date of birth prints as blank instead of reaching CDate.
                If IsDBNull(dt.Rows(0).Item("PTD_DOB")) Then
                    strText = strText.Replace("[DOB]", "")
                Else
                    ' InvariantCulture keeps the slashes in dd/MM/yyyy whatever the server's
                    ' regional settings are, because "/" in a custom format is otherwise replaced
                    ' by the culture's date separator.
                    strText = strText.Replace("[DOB]", CDate(dt.Rows(0).Item("PTD_DOB")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))
                End If
                ' The visit date is taken from the query string as given and HtmlEncoded, since it
                ' goes straight into the markup.
                If Request("VisitDate").Trim.Length > 0 Then
                    strText = strText.Replace("[DoVisit]", Server.HtmlEncode(Request("VisitDate")))
                Else
                    strText = strText.Replace("[DoVisit]", "")
                End If

                ' ToString turns a null column into an empty string, so missing mobile,
                ' nationality or doctor details print as blanks.
                strText = strText.Replace("[Mobile]", dt.Rows(0).Item("PTC_MOBILE").ToString())
                ' Doctor name, qualification and speciality all come from the first DrDoc row.
                strText = strText.Replace("[DoctorName]", DrDoc.Rows(0).Item("DocName").ToString())
                strText = strText.Replace("[DocQualification]", DrDoc.Rows(0).Item("DocQualification").ToString())
                strText = strText.Replace("[Speciality]", DrDoc.Rows(0).Item("DocSpeciality").ToString())
                strText = strText.Replace("[Nationality]", dt.Rows(0).Item("PTC_NATIONALITY").ToString())
                ' The print timestamp is the server's current time in 12-hour form, with tt adding
                ' the AM/PM designator.
                strText = strText.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))
                ' The registration date follows the same null rule as the date of birth: DBNull
                ' prints as an empty string.
                If IsDBNull(dt.Rows(0).Item("PTD_DATE")) Then
                    strRegDate = ""
                Else
                    strRegDate = CDate(dt.Rows(0).Item("PTD_DATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                End If
                strText = strText.Replace("[RegDate]", strRegDate)
                ' The logged-in user's name comes from the session and is proper-cased like the
                ' patient name.
                strText = strText.Replace("[UserName]", StrConv(Session("UserName"), VbStrConv.ProperCase))
            End If
            Dim strWrite As StringWriter = New StringWriter()
            Dim htmlWrite As HtmlTextWriter = New HtmlTextWriter(strWrite)
            Dim objOpCon As New Cylaza.Sysatro.CAS.Domain.OpConsultBLL
            Dim objOpConDto As New Cylaza.Sysatro.CAS.Core.OpConsultDto
            Dim PTdiag As String = ""
            Dim strLab As String = ""
            ' [Details] and [Treatment] are always cleared for this print, so those template
            ' sections render empty.
            strText = strText.Replace("[Details]", "")
            strText = strText.Replace("[Treatment]", "")
            objOpConDto = objOpCon.GetOpConsultation(Request("VisitNo"), Request("pt_no"), Request("DoCode"), "N")
            ' Results are only loaded for the RADIOLOGY page. For any other Page value strLab
            ' stays empty, and [Lab] below is replaced with nothing.
            If Request("Page") = "RADIOLOGY" Then
                strLab = LoadRadiology()
                strText = strText.Replace("[Patient Treatment Summary]", "Radiology Results")
            End If
            ' The subtitle heading is only prefixed when there is result markup, so an empty
            ' result set yields no heading without content.
            If strLab <> "" Then
                If Request("Page") = "RADIOLOGY" Then
                    strLab = "<h3 class='PrintSubTitle' >Radiology Results</h3> <br/>" & strLab
                End If
            End If

            strText = strText.Replace("[Lab]", strLab)
            ' InnerHtml is assigned last, so a failure at any earlier step leaves the print area
            ' without partial output.
            PrintAreaDiv.InnerHtml = strText
        Catch ex As Exception
            ' The log entry carries the method name and the raw request URL; nothing is shown to
            ' the user and the exception is not rethrown.
            Dim objG As New GenFunction
            objG.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Renders the accident register cum wound certificate from an HTML template, or the
    ''' medico-legal report variant when the query type is form2. The heading depends on how many
    ''' times the certificate has been printed and on the user's print rights. The record is loaded
    ''' from the four arguments, and when no record is found the method returns without touching
    ''' PrintAreaDiv.
    ''' </summary>
    Private Sub AccidentCumWoundCertificatePrint(ByVal _ptno As String, ByVal _vscslno As String, ByVal _docode As String, ByVal _pttype As String)
        Dim dtHsp As DataTable = New DataTable
        Dim objHsp As New Cylaza.Sysatro.CAS.Domain.HospitalBLL
        Dim DrDoc As DataTable = New DataTable
        Dim strText As String = ""
        Dim _institution As String = ""

        Dim objAccCumWound As New Cylaza.Sysatro.CAS.Core.AccidentRegWoundCertificateDto
        Dim objDtl As New Cylaza.Sysatro.CAS.Domain.AccidentRegWoundCertificateBLL
        Dim objSettings As New Cylaza.Sysatro.CAS.Domain.SettingsBLL
        Dim _sbHtmlStr As New Text.StringBuilder
        Dim _strPath, _htmlpage As String
        Dim _printCount As Integer = 0
        Dim _storeCode As String = ""
        Dim _strPtAddress As String = ""
        Dim _pageType As String = ""
        Dim coplbl As String = ""
        Dim copyCount As String = ""
        Dim genFunc As New GenFunction
        Try
            ' The period filter panel is hidden on the client, because this print does not use a
            ' date range.
            RunScript("$('#divPeriod').hide();", True)
            spTitle.InnerText = ""
            'Read report html page

            _strPath = Server.MapPath("~") & "\html\"
            ' _pageType comes from the type query value, and only the exact string form2 selects
            ' the medico-legal variant.
            _pageType = Request.QueryString("type")

            ' form2 shows the certificate print button directly and uses its own template. Every
            ' other type value, including a missing one, uses the standard certificate template.
            If _pageType = "form2" Then
                RunScript("$('#imgPrintCertificate').show();", True)
                _htmlpage = "AccidentRegWoundCertificateform2.htm"
            Else
                _htmlpage = "AccidentRegWoundCertificate.htm"
            End If

            ' Print count and rights are only loaded for the standard certificate. For form2,
            ' _printCount stays 0 and _storeCode stays empty, and the heading logic below relies
            ' on that.
            If _pageType = "form2" Then
            Else
                ' The number of earlier prints is looked up by the ArSlno request value.
                _printCount = objDtl.LoadPrintCount(Request("ArSlno"))
                ' LoadSpecificRights sets _storeCode by reference: "O" when the user holds the
                ' original-print right, "D" when only the duplicate right is held, and empty
                ' otherwise.
                LoadSpecificRights(_storeCode)
            End If
            Dim objFile1 As New FileInfo(_strPath + _htmlpage)
            Dim srr As StreamReader = objFile1.OpenText()

            strText = Server.HtmlDecode(srr.ReadToEnd())
            srr.Close()

            'Get hospital information
            dtHsp = objHsp.RetrieveAsDt()

            ' The template text is handed to HospitalInformation before the certificate
            ' placeholders are replaced.
            genFunc.HospitalInformation(strText, "")

            If _pageType = "form2" Then
                strText = strText.Replace("[Heading]", "Medico-Legal Report")
            Else
                ' The first print (count 0) gets the plain heading.
                If _printCount = 0 Then
                    strText = strText.Replace("[Heading]", "ACCIDENT REGISTER CUM WOUND CERTIFICATE")
                Else
                    ' Users with the original right also get the plain heading on reprints; all
                    ' other users get a copy label.
                    If (_storeCode = "O") Then
                        strText = strText.Replace("[Heading]", "ACCIDENT REGISTER CUM WOUND CERTIFICATE")
                    Else

                        ' The label names the copy being produced, one more than the prints
                        ' already logged. Count 1 gives SECOND and 2 gives THIRD. Otherwise the
                        ' label is the number plus "th": a count of 3 evaluates 3 + 1 before the
                        ' concatenation, yielding "4th" and the heading "ACCIDENT REGISTER CUM
                        ' WOUND CERTIFICATE(4th  COPY)".
                        Select Case _printCount
                            Case 1
                                coplbl = "SECOND"
                            Case 2
                                coplbl = "THIRD"
                            Case Else
                                coplbl = _printCount + 1 & "th"
                        End Select
                        strText = strText.Replace("[Heading]", "ACCIDENT REGISTER CUM WOUND CERTIFICATE(" & coplbl & "  COPY)")

                    End If
                End If

            End If
            ' The subtitle is fixed text for both variants.
            strText = strText.Replace("[Subtitle]", "(As Per  Hospital Records)")

            ' The record is loaded from the method arguments, not from request values.
            objAccCumWound = objDtl.LoadAccidentRegWoundCert(_ptno, _vscslno, _docode, _pttype)

            ' A missing record ends the method here, before PrintAreaDiv is assigned, so none of
            ' this template reaches the page.
            If IsNothing(objAccCumWound) Then
                Exit Sub
            Else
                With objAccCumWound

                    ' Text fields from the record are HtmlEncoded before insertion, so characters
                    ' such as < or & print as text instead of being read as markup.
                    strText = strText.Replace("[HWPLINFORMED]", Server.HtmlEncode(.HowPoliceInformed))
                    strText = strText.Replace("[PTNO]", Server.HtmlEncode(.PtNo))
                    strText = strText.Replace("[OPPTNO]", Server.HtmlEncode(.OpPtno))
                    strText = strText.Replace("[IPPTNO]", Server.HtmlEncode(.IpPtno))
                    ' The examination date has no MinValue check, so it is always formatted as a
                    ' full date and 12-hour time.
                    strText = strText.Replace("[DTEXAM]", (.DTExam).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))
                    strText = strText.Replace("[PTNAME]", Server.HtmlEncode(.PtName))
                    strText = strText.Replace("[AGE]", Server.HtmlEncode(.PtAge))
                    strText = strText.Replace("[RELIGION]", Server.HtmlEncode(.PtRelegion))
                    strText = strText.Replace("[OCCUPATION]", Server.HtmlEncode(.PtOccupation))
                    ' The father's name placeholder always gets a "Mr." prefix, even when the
                    ' stored value is empty.
                    strText = strText.Replace("[PTFNAME]", "Mr." & Server.HtmlEncode(.PtFname))
                    strText = strText.Replace("[SEX]", GetGender(.PtSex))
                    strText = strText.Replace("[ADDRESS]", Server.HtmlEncode(.PtAddr))
                    strText = strText.Replace("[MARK1]", Server.HtmlEncode(.Idf1))
                    strText = strText.Replace("[MARK2]", Server.HtmlEncode(.Idf2))
                    strText = strText.Replace("[WHOMBR]", Server.HtmlEncode(.WhomBRT))
                    strText = strText.Replace("[CAUSE]", Server.HtmlEncode(.Cause))
                    strText = strText.Replace("[INJURIES]", Server.HtmlEncode(.ClinicalInj))
                    strText = strText.Replace("[SHEETS]", Server.HtmlEncode(.Sheets))


                    ' The boolean dying flag prints as Yes or No.
                    If .Dying = True Then
                        strText = strText.Replace("[DYING]", "Yes")
                    Else
                        strText = strText.Replace("[DYING]", "No")
                    End If
                    strText = strText.Replace("[INFORMED]", Server.HtmlEncode(.PMInformPlace))

                    strText = strText.Replace("[POLICESTATION]", Server.HtmlEncode(.policestation))

                    strText = strText.Replace("[INVGST]", Server.HtmlEncode(.Invgst))
                    ' Date.MinValue marks an unset date in the record, and such dates print as
                    ' blank instead of the year-one date.
                    strText = strText.Replace("[ADMDATE]", IIf(.AdmDate = Date.MinValue, "", ((.AdmDate).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))))
                    strText = strText.Replace("[DISDATE]", IIf(.DisDate = Date.MinValue, "", ((.DisDate).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))))
                    strText = strText.Replace("[CONDIS]", Server.HtmlEncode(.DisCondition))
                    strText = strText.Replace("[OPNINJ]", Server.HtmlEncode(.InjuryOpinion))

                    ' The institution name is looked up from MULTIHOSPITAL by the session's
                    ' hoCode. Single quotes are doubled so the code stays one literal in the
                    ' filter.
                    _institution = objDtl.GetSpField("MHC_DESC", "MULTIHOSPITAL", "MH_CODE='" & Replace(Convert.ToString(Session("hoCode")), "'", "''") & "'", "N")

                    strText = strText.Replace("[INSTITUTION]", Server.HtmlEncode(_institution))
                    strText = strText.Replace("[STATION]", Server.HtmlEncode(.station))

                    ' The photo tag is only written when the hospital row has an image path and
                    ' the record has a photo file name. The src is that path plus \PatientPhoto\
                    ' plus the file name, HtmlEncoded before it goes inside the quoted attribute.
                    If IsDBNull(dtHsp.Rows(0).Item("PtImgPath")) = False And .PatientPhoto.Length > 0 Then
                        strText = strText.Replace("[IMGPHOTO]", "<img src='" & Server.HtmlEncode(dtHsp.Rows(0).Item("PtImgPath") & "\PatientPhoto\" & .PatientPhoto) & "' id='imgPhoto'  class='LGShadow LGBorder' style='padding: 4px; border-color: rgb(168, 168, 168); height: 100px;' />")
                    Else
                        strText = strText.Replace("[IMGPHOTO]", "")
                    End If

                    strText = strText.Replace("[PRNO]", Server.HtmlEncode(.policerptno))
                    strText = strText.Replace("[PLACEOFACCIDENT]", Server.HtmlEncode(.AccePlace))
                    ' The information date is split across two placeholders, a date and a 12-hour
                    ' time, and both are blank when the date is unset.
                    strText = strText.Replace("[DATEINFORM]", IIf(.InfoDate = Date.MinValue, "", ((.InfoDate).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))))
                    strText = strText.Replace("[TIMEINFORM]", IIf(.InfoDate = Date.MinValue, "", ((.InfoDate).ToString("hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))))

                    strText = strText.Replace("[DIAGNOSIS]", Server.HtmlEncode(.diagnosis))
                    strText = strText.Replace("[WEAPON]", Server.HtmlEncode(.WponorPoisn))
                    strText = strText.Replace("[REMARKS]", Server.HtmlEncode(.Remarks))

                    strText = strText.Replace("[PTYPE]", Server.HtmlEncode(.PayType))

                    ' A non-empty payment type shows the "DD No" label and prefixes the number
                    ' with ": ". With no type the label is blank and the number, if any, prints
                    ' without a separator.
                    If (.PayType <> "") Then
                        strText = strText.Replace("[PAYMENTLABEL]", "DD No")
                        strText = strText.Replace("[PAYMENTNO]", ": " & Server.HtmlEncode(.PayNo))
                    Else
                        strText = strText.Replace("[PAYMENTLABEL]", "")
                        strText = strText.Replace("[PAYMENTNO]", Server.HtmlEncode(.PayNo))
                    End If

                    ' The medical officer's name gets a "Dr." prefix, and the issue date uses the
                    ' invariant dd/MM/yyyy form with no MinValue check.
                    strText = strText.Replace("[MEDICALOFFICER]", "Dr." & Server.HtmlEncode(.MedOfficer))
                    strText = strText.Replace("[DATE]", .DOI.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))
                    strText = strText.Replace("[ISSUED]", Server.HtmlEncode(.IssuedTo))
                    strText = strText.Replace("[REQNO]", Server.HtmlEncode(.ReqNo))

                    ' Print date and user name are filled after all record fields, and the user
                    ' name is HtmlEncoded before insertion.
                    strText = strText.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))
                    strText = strText.Replace("[UserName]", Server.HtmlEncode(StrConv(Session("UserName"), VbStrConv.ProperCase)))

                End With
            End If
            PrintAreaDiv.InnerHtml = strText
        Catch ex As Exception
            ' The failure is logged like in the other print builders, and the print area keeps
            ' whatever it held before.
            genFunc.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Renders the police intimation form from PoliceIntimation.htm for a patient, visit and
    ''' doctor. It fills the record's details, then marks one of eight status statements as checked
    ''' according to the record's option number from 1 to 8. The page's print area is only assigned
    ''' when a record is found.
    ''' </summary>
    Private Sub PoliceIntimationForm(ByVal _ptno As String, ByVal _vscslno As String, ByVal _docode As String)
        Dim objHsp As New Cylaza.Sysatro.CAS.Domain.HospitalBLL
        Dim DrDoc As DataTable = New DataTable
        Dim strText As String = ""
        Dim objDtl As New Cylaza.Sysatro.CAS.Domain.AccidentRegWoundCertificateBLL
        Dim objPI As New Cylaza.Sysatro.CAS.Core.PoliceIntimationDto
        Dim objSettings As New Cylaza.Sysatro.CAS.Domain.SettingsBLL
        Dim _sbHtmlStr As New Text.StringBuilder
        Dim _strPath, _htmlpage As String
        Dim _storeCode As String = ""
        Dim genFunc As New GenFunction
        Try
            RunScript("$('#divPeriod').hide();", True)
            spTitle.InnerText = ""
            'Read report html page
            _strPath = Server.MapPath("~") & "\html\"
            _htmlpage = "PoliceIntimation.htm"

            Dim objFile1 As New FileInfo(_strPath + _htmlpage)
            Dim srr As StreamReader = objFile1.OpenText()

            strText = Server.HtmlDecode(srr.ReadToEnd())
            srr.Close()

            genFunc.HospitalInformation(strText, "")

            ' The heading is fixed text for this form.
            strText = strText.Replace("[Heading]", "POLICE INTIMATION FORM")

            ' The record is fetched by the three method arguments.
            objPI = objDtl.LoadPoliceIntimation(_ptno, _vscslno, _docode)

            ' No record means an early return, and PrintAreaDiv is only assigned inside the With
            ' block below.
            If IsNothing(objPI) Then
                Exit Sub
            Else
                With objPI
                    strText = strText.Replace("[REFNO]", Server.HtmlEncode(.PIrefno))
                    strText = strText.Replace("[PITO]", Server.HtmlEncode(.PIto))
                    ' Date and time both come from PIdate through VB Format, which formats with
                    ' the current culture's separators and AM/PM designators rather than the
                    ' invariant ones used elsewhere in this class.
                    strText = strText.Replace("[DATE]", Format((.PIdate), "dd/MM/yyyy"))
                    strText = strText.Replace("[TIME]", Format((.PIdate), "hh:mm tt"))
                    strText = strText.Replace("[PTNAME]", Server.HtmlEncode(.PIPtName))
                    strText = strText.Replace("[PTAGE]", Server.HtmlEncode(.PIPtAge))
                    strText = strText.Replace("[ADDR1]", Server.HtmlEncode(.PIPtAddr1))
                    strText = strText.Replace("[ADDR2]", Server.HtmlEncode(.PIPtAddr2))
                    strText = strText.Replace("[ADDR3]", Server.HtmlEncode(.PIPtAddr3))
                    strText = strText.Replace("[PHNO]", Server.HtmlEncode(.PIPtPhno))
                    strText = strText.Replace("[INJUARYCAUSE]", Server.HtmlEncode(.PIPtInjCause))
                    strText = strText.Replace("[CMO]", Server.HtmlEncode(.PIPtCmo))

                    ' Val reads the leading number of PIoption, so "3" selects option 3 and a
                    ' non-numeric value gives 0. Each branch fills all eight placeholders. The
                    ' chosen statement becomes a checked, disabled box with PIdata1, and PIdata2
                    ' where it has two blanks, underlined in place of the dotted gaps. The other
                    ' seven become unchecked boxes with dotted blanks. A value outside 1 to 8
                    ' matches no branch and leaves every [OPTIONn] placeholder as literal text.
                    If Val(.PIoption) = 1 Then
                        ' Option 1 uses PIdata1 as the "by" detail for a patient sent home.
                        strText = strText.Replace("[OPTION1]", "<input type='checkbox' checked disabled /> Does not require admission and is being permitted to go home immediately / by <u>    " & Server.HtmlEncode(.PIdata1) & "    </u>")
                        strText = strText.Replace("[OPTION2]", "<input type='checkbox' disabled/> Is being admitted to the hospital in ........... Ward ........... Floor.")
                        strText = strText.Replace("[OPTION3]", "<input type='checkbox' disabled/> Is in a serious condition. Please come and record the statement immediately.")
                        strText = strText.Replace("[OPTION4]", "<input type='checkbox' disabled/> Has been brought dead.")
                        strText = strText.Replace("[OPTION5]", "<input type='checkbox' disabled/> Has expired on ........... at ........... ")
                        strText = strText.Replace("[OPTION6]", "<input type='checkbox' disabled/> Has absconded from the hospital on ........... at ........... ")
                        strText = strText.Replace("[OPTION7]", "<input type='checkbox' disabled/> Is being discharged from the hospital on ........... at ........... ")
                        strText = strText.Replace("[OPTION8]", "<input type='checkbox' disabled/> Left against Medical Advice.")
                    ElseIf Val(.PIoption) = 2 Then
                        ' Option 2 places PIdata1 before "ward" and PIdata2 before "floor".
                        strText = strText.Replace("[OPTION2]", "<input type='checkbox' checked disabled/> Is being admitted to the hospital in <u>    " & Server.HtmlEncode(.PIdata1) & "    </u>ward<u>    " & Server.HtmlEncode(.PIdata2) & "    </u>floor.")
                        strText = strText.Replace("[OPTION1]", "<input type='checkbox' disabled/> Does not require admission and is being permitted to go home immediately/ by ........... ")
                        strText = strText.Replace("[OPTION3]", "<input type='checkbox' disabled/> Is in a serious condition. Please come and record the statement immediately.")
                        strText = strText.Replace("[OPTION4]", "<input type='checkbox' disabled/> Has been brought dead.")
                        strText = strText.Replace("[OPTION5]", "<input type='checkbox' disabled/> Has expired on ........... at ........... ")
                        strText = strText.Replace("[OPTION6]", "<input type='checkbox' disabled/> Has absconded from the hospital on ........... at ........... ")
                        strText = strText.Replace("[OPTION7]", "<input type='checkbox' disabled/> Is being discharged from the hospital on ........... at ........... ")
                        strText = strText.Replace("[OPTION8]", "<input type='checkbox' disabled/> Left against Medical Advice.")
                    ElseIf Val(.PIoption) = 3 Then
                        strText = strText.Replace("[OPTION3]", "<input type='checkbox' checked disabled/> Is in a serious condition. Please come and record the statement immediately.")
                        strText = strText.Replace("[OPTION1]", "<input type='checkbox' disabled/> Does not require admission and is being permitted to go home immediately/ by ........... ")
                        strText = strText.Replace("[OPTION2]", "<input type='checkbox' disabled/> Is being admitted to the hospital in ........... Ward ........... Floor.")
                        strText = strText.Replace("[OPTION4]", "<input type='checkbox' disabled/> Has been brought dead.")
                        strText = strText.Replace("[OPTION5]", "<input type='checkbox' disabled/> Has expired on ........... at ........... ")
                        strText = strText.Replace("[OPTION6]", "<input type='checkbox' disabled/>  Has absconded from the hospital on ........... at ........... ")
                        strText = strText.Replace("[OPTION7]", "<input type='checkbox' disabled/> Is being discharged from the hospital on ........... at ........... ")
                        strText = strText.Replace("[OPTION8]", "<input type='checkbox' disabled/> Left against Medical Advice.")
                    ElseIf Val(.PIoption) = 4 Then
                        ' Options 4 and 8 have no blanks, so neither data field is used.
                        strText = strText.Replace("[OPTION4]", "<input type='checkbox' checked disabled/> Has been brought dead.")
                        strText = strText.Replace("[OPTION1]", "<input type='checkbox'disabled/>  Does not require admission and is being permitted to go home immediately/ by ........... ")
                        strText = strText.Replace("[OPTION2]", "<input type='checkbox'disabled/> Is being admitted to the hospital in ........... Ward ........... Floor.")
                        strText = strText.Replace("[OPTION3]", "<input type='checkbox'disabled/> Is in a serious condition. Please come and record the statement immediately.")
                        strText = strText.Replace("[OPTION5]", "<input type='checkbox'disabled/> Has expired on ........... at ........... ")
                        strText = strText.Replace("[OPTION6]", "<input type='checkbox'disabled/> Has absconded from the hospital on ........... at ........... ")
                        strText = strText.Replace("[OPTION7]", "<input type='checkbox'disabled/> Is being discharged from the hospital on ........... at ........... ")
                        strText = strText.Replace("[OPTION8]", "<input type='checkbox'disabled/> Left against Medical Advice.")
                    ElseIf Val(.PIoption) = 5 Then
                        ' Options 5, 6 and 7 put PIdata1 in the "on" blank and PIdata2 in the "at"
                        ' blank.
                        strText = strText.Replace("[OPTION5]", "<input type='checkbox' checked disabled/> Has expired on<u>    " & Server.HtmlEncode(.PIdata1) & "    </u>at<u>    " & Server.HtmlEncode(.PIdata2) & "    </u>")
                        strText = strText.Replace("[OPTION1]", "<input type='checkbox'disabled/> Does not require admission and is being permitted to go home immediately/ by ........... ")
                        strText = strText.Replace("[OPTION2]", "<input type='checkbox'disabled/> Is being admitted to the hospital in ........... Ward ........... Floor.")
                        strText = strText.Replace("[OPTION3]", "<input type='checkbox'disabled/> Is in a serious condition. Please come and record the statement immediately.")
                        strText = strText.Replace("[OPTION4]", "<input type='checkbox'disabled/> Has been brought dead.")
                        strText = strText.Replace("[OPTION6]", "<input type='checkbox'disabled/> Has absconded from the hospital on ........... at ........... ")
                        strText = strText.Replace("[OPTION7]", "<input type='checkbox'disabled/> Is being discharged from the hospital on ........... at ........... ")
                        strText = strText.Replace("[OPTION8]", "<input type='checkbox'disabled/> Left against Medical Advice.")
                    ElseIf Val(.PIoption) = 6 Then
                        strText = strText.Replace("[OPTION6]", "<input type='checkbox' checked disabled/> Has absconded from the hospital on<u>    " & Server.HtmlEncode(.PIdata1) & "    </u>at<u>    " & Server.HtmlEncode(.PIdata2) & "    </u>")
                        strText = strText.Replace("[OPTION1]", "<input type='checkbox'disabled/> Does not require admission and is being permitted to go home immediately/ by ........... ")
                        strText = strText.Replace("[OPTION2]", "<input type='checkbox'disabled/> Is being admitted to the hospital in ........... Ward ........... Floor.")
                        strText = strText.Replace("[OPTION3]", "<input type='checkbox'disabled/> Is in a serious condition. Please come and record the statement immediately.")
                        strText = strText.Replace("[OPTION4]", "<input type='checkbox'disabled/> Has been brought dead.")
                        strText = strText.Replace("[OPTION5]", "<input type='checkbox'disabled/> Has expired on ........... at ........... ")
                        strText = strText.Replace("[OPTION7]", "<input type='checkbox'disabled/> Is being discharged from the hospital on ........... at ........... ")
                        strText = strText.Replace("[OPTION8]", "<input type='checkbox'disabled/> Left against Medical Advice.")
                    ElseIf Val(.PIoption) = 7 Then
                        strText = strText.Replace("[OPTION7]", "<input type='checkbox' checked disabled/> Is being discharged from the hospital on<u>    " & Server.HtmlEncode(.PIdata1) & "    </u>at<u>    " & Server.HtmlEncode(.PIdata2) & "    </u>")
                        strText = strText.Replace("[OPTION1]", "<input type='checkbox'disabled/> Does not require admission and is being permitted to go home immediately/ by ........... ")
                        strText = strText.Replace("[OPTION2]", "<input type='checkbox'disabled/> Is being admitted to the hospital in ........... Ward ........... Floor.")
                        strText = strText.Replace("[OPTION3]", "<input type='checkbox'disabled/> Is in a serious condition. Please come and record the statement immediately.")
                        strText = strText.Replace("[OPTION4]", "<input type='checkbox'disabled/> Has been brought dead.")
                        strText = strText.Replace("[OPTION5]", "<input type='checkbox'disabled/> Has expired on ........... at ........... ")
                        strText = strText.Replace("[OPTION6]", "<input type='checkbox'disabled/> Has absconded from the hospital on ........... at ........... ")
                        strText = strText.Replace("[OPTION8]", "<input type='checkbox'disabled/> Left against Medical Advice.")
                    ElseIf Val(.PIoption) = 8 Then
                        strText = strText.Replace("[OPTION8]", "<input type='checkbox' checked disabled/> Left against Medical Advice.")
                        strText = strText.Replace("[OPTION1]", "<input type='checkbox'disabled/> Does not require admission and is being permitted to go home immediately/ by ........... ")
                        strText = strText.Replace("[OPTION2]", "<input type='checkbox'disabled/> Is being admitted to the hospital in ........... Ward ........... Floor.")
                        strText = strText.Replace("[OPTION3]", "<input type='checkbox'disabled/> Is in a serious condition. Please come and record the statement immediately.")
                        strText = strText.Replace("[OPTION4]", "<input type='checkbox'disabled/> Has been brought dead.")
                        strText = strText.Replace("[OPTION5]", "<input type='checkbox'disabled/> Has expired on ........... at ........... ")
                        strText = strText.Replace("[OPTION6]", "<input type='checkbox'disabled/> Has absconded from the hospital on ........... at ........... ")
                        strText = strText.Replace("[OPTION7]", "<input type='checkbox'disabled/> Is being discharged from the hospital on ........... at ........... ")
                    End If

                    ' The print timestamp uses the invariant 12-hour format, unlike the Format
                    ' calls above.
                    strText = strText.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))
                    strText = strText.Replace("[UserName]", Server.HtmlEncode(StrConv(Session("UserName"), VbStrConv.ProperCase)))
                    ' The print area is assigned inside the With block, so it is only set when a
                    ' record was loaded.
                    PrintAreaDiv.InnerHtml = strText
                End With
            End If
        Catch ex As Exception
            genFunc.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


End Class
