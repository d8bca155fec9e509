' Builds a printable gynecology summary by loading an HTML template from the site's html folder
' and replacing its bracketed placeholders with text. Patient identity, doctor details and visit
' dates come from query-string values and business-layer lookups. Each gynecology record returned
' for the requested mode becomes its own HTML table inside the [Details] placeholder. The finished
' string goes into PrintAreaDiv in a single assignment at the end, so a failure part-way leaves
' the preview area untouched. Most free-text values pass through HtmlText, which turns nulls into
' empty strings and HTML-encodes the rest before it is joined into markup.
Imports System.IO
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Globalization
Imports System.Text
Partial Public Class EMR_PrintPreview
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Fills the template in a fixed order: hospital information, title, patient header, print
    ''' stamp, doctor block, PatientDetails, visit date, then the per-record tables. ptno, visitno,
    ''' opnkey and docode select the gynecology records, but the patient header and doctor block
    ''' read PT_NO and DoCode straight from the request. Any exception is logged and leaves
    ''' PrintAreaDiv unchanged.
    ''' </summary>
    Private Sub GynecologyPrint(ByVal ptno As String, ByVal visitno As String, ByVal docode As String, ByVal page As String, ByVal opnkey As String)
        Dim gynacBLL As New GynecologyBLL
        Dim dsGynac As New DataTable
        Dim objPatientBll As New PatientBLL
        Dim drCode As String
        Dim objGen As New GenFunction
        Dim objDoctor As DoctorDto
        Dim doctorCriteria As Criteria
        Dim objBLLDoctor As DoctorBLL
        Dim appointmentInstance As AppointmentBLL
        doctorCriteria = New Criteria()
        objDoctor = New Cylaza.Sysatro.CAS.Core.DoctorDto()
        objBLLDoctor = New DoctorBLL()

        appointmentInstance = New AppointmentBLL()

        Dim content As String = ""

        Dim strMaritalStatus As String = ""
        Dim strMenstrualHistory As String
        Dim strGender As String
        strGender = ""
        strMenstrualHistory = ""
        Dim sbVisitDetails As New StringBuilder
        Dim dsGynacGrid As Integer = 1
        Dim LastAttndDate As New Date
        Dim VisitDate As New Date
        ' FromDat and ToDate are filled only on the DSEARCH path, and VisitDate only when a
        ' VisitDate parameter is present.
        Dim FromDat As New Date
        Dim ToDate As New Date
        Try
            ' The page-level title is emptied and hidden, and the heading comes from the [TITLE]
            ' placeholder instead.
            spTitle.InnerText = ""
            divtitle.Visible = False
            ' The template is read from html\Gynecology.html under the application root. A missing
            ' file raises an exception, which the Catch block logs.
            Dim path As String = Server.MapPath("~") & "\html\"
            Dim FileOpen As New FileInfo(path & "Gynecology.html")
            Dim myreader As StreamReader
            myreader = FileOpen.OpenText()
            ' HtmlDecode runs on the whole template, so entity-encoded markup in the file becomes
            ' literal characters before any placeholder is replaced.
            content = Server.HtmlDecode(myreader.ReadToEnd())
            myreader.Close()
            objGen.HospitalInformation(content, "")

            ' String.Replace is case-sensitive and replaces every occurrence. Each placeholder
            ' must be spelled in the template exactly as in these calls, or it prints in its
            ' bracket form.
            content = content.Replace("[TITLE]", "Gynecology Summary")

            ' The header patient comes from the PT_NO query value, while the records below use the
            ' ptno argument, so callers must pass the same patient in both.
            dsGynac = objPatientBll.GetPatientById(Request("PT_NO"), "", "", "", "")

            ' When no patient row matches, the patient placeholders are not replaced and print as
            ' bracket text.
            If dsGynac.Rows.Count > 0 Then
                content = content.Replace("[PatientID]", CStr(dsGynac.Rows(0).Item("PT_NO")))
                ' The name is proper-cased before it is encoded, so stored text such as "AB CD"
                ' prints as "Ab Cd".
                content = content.Replace("[PatientName]", HttpUtility.HtmlEncode(StrConv(CStr(dsGynac.Rows(0).Item("PTC_PTNAME")), VbStrConv.ProperCase)))

                ' A comma is added only when both address lines are present. DBNull.ToString gives
                ' "", so when only PTC_LOADD1 has a value the Else branch prints it alone with no
                ' stray comma, and when both are null [Address1] becomes empty.
                If Not IsDBNull(dsGynac.Rows(0)("PTC_LOADD1")) And Not IsDBNull(dsGynac.Rows(0)("PTC_LOADD2")) Then
                    content = content.Replace("[Address1]", HtmlText(dsGynac.Rows(0).Item("PTC_LOADD1").ToString & "," & dsGynac.Rows(0).Item("PTC_LOADD2").ToString))
                Else
                    content = content.Replace("[Address1]", HtmlText(dsGynac.Rows(0).Item("PTC_LOADD1").ToString & dsGynac.Rows(0).Item("PTC_LOADD2").ToString))
                End If
                If Not IsDBNull(dsGynac.Rows(0)("PTC_LOADD3")) And Not IsDBNull(dsGynac.Rows(0)("PTC_LOADD4")) Then
                    content = content.Replace("[Address2]", HtmlText(dsGynac.Rows(0).Item("PTC_LOADD3").ToString & "," & dsGynac.Rows(0).Item("PTC_LOADD4").ToString))
                Else
                    content = content.Replace("[Address2]", HtmlText(dsGynac.Rows(0).Item("PTC_LOADD3").ToString & dsGynac.Rows(0).Item("PTC_LOADD4").ToString))
                End If
                content = content.Replace("[Sex]", GetGender(CStr(dsGynac.Rows(0).Item("PTC_SEX"))))
                Dim ptage As String
                ' Each unit letter in PtAge is swapped for its word with no space added, so "32Y
                ' 4M" becomes "32Years 4Months". The replacements don't collide in this order
                ' because none of the inserted words contains an upper-case Y, M or D.
                ptage = dsGynac.Rows(0).Item("PtAge").ToString()
                ptage = ptage.Replace("Y", "Years")
                ptage = ptage.Replace("M", "Months")
                ptage = ptage.Replace("D", "Days")
                content = content.Replace("[Age]", ptage)
            End If

            ' Invariant culture keeps slash separators and AM/PM designators whatever the server
            ' culture is. hh is a 12-hour field, so tt is needed to tell morning from evening.
            content = content.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture))

            content = content.Replace("[UserName]", StrConv(CStr(Session("UserName")), VbStrConv.ProperCase))
            content = content.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture))

            content = content.Replace("[UserName]", StrConv(CStr(Session("UserName")), VbStrConv.ProperCase))

            ' Len of a missing request value is 0, so an absent or empty DoCode moves on to the
            ' next branch.
            If Len(Request("DoCode")) > 0 Then
                doctorCriteria.Add("DoCode", "=", Request("DoCode"), "")
                ' ElementAtOrDefault yields Nothing when no doctor matches the code. The empty
                ' DoctorDto made above then stands in, so the doctor placeholders print blank.
                objDoctor = If(objBLLDoctor.Retrieve(doctorCriteria).ElementAtOrDefault(0), objDoctor)
                content = content.Replace("[DoctorName]", HtmlText(objDoctor.DocName.ToString()))
                content = content.Replace("[DocQualification]", HtmlText(objDoctor.DocQualification.ToString()))
                content = content.Replace("[Speciality]", HtmlText(objDoctor.Speciality.ToString()))
                ' The department name is proper-cased and then encoded, so "GENERAL MEDICINE"
                ' prints as "Department of General Medicine".
                content = content.Replace("[Department]", "Department of " & HtmlText(StrConv(objDoctor.DepartmentName.ToString(), VbStrConv.ProperCase)))
            ElseIf Len(drCode) > 0 Then
                doctorCriteria.Add("DoCode", "=", drCode, "")
                objDoctor = objBLLDoctor.Retrieve(doctorCriteria).ElementAtOrDefault(0)
                ' Unlike the DoCode branch, this one puts "Dr." before the name.
                content = content.Replace("[DoctorName]", "Dr." & HtmlText(objDoctor.DocName.ToString()))
                content = content.Replace("[DocQualification]", HtmlText(objDoctor.DocQualification.ToString()))
                content = content.Replace("[Speciality]", HtmlText(objDoctor.Speciality.ToString()))
                content = content.Replace("[Department]", "Department of " & HtmlText(StrConv(objDoctor.DepartmentName.ToString(), VbStrConv.ProperCase)))
            Else
                Dim ObjScripts As New GenFunction
                ' With no doctor code, a client script hides the element with id hideAbleDRLbl.
                ' The four doctor placeholders are blanked so no bracket text remains.
                ObjScripts.RunScript(Me, "$('#hideAbleDRLbl').hide()", True)
                content = content.Replace("[DoctorName]", "")
                content = content.Replace("[DocQualification]", "")

                content = content.Replace("[Speciality]", "")
                content = content.Replace("[Department]", "")
            End If


            PatientDetails(content)
            ' A missing or empty VisitDate leaves [DoVisit] blank. Otherwise the value is read as
            ' day/month/year and written back in the same pattern with invariant culture.
            If Request("VisitDate") <> Nothing AndAlso Request("VisitDate") <> "" Then
                objGen.ConvertToDate(Request("VisitDate"), VisitDate, "dd/MM/yyyy")
                content = content.Replace("[DoVisit]", VisitDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))
            Else
                content = content.Replace("[DoVisit]", "")
            End If

            ' EntryFrom picks the record set. DSEARCH reads FromD and ToD as day-first dates for a
            ' range, VIEWALL passes Date.MinValue for both bounds, and any other value, including
            ' none, loads one visit by visitno and opnkey.
            If Request("EntryFrom") = "DSEARCH" Then
                objGen.ConvertToDate(Request("FromD"), FromDat, "dd/MM/yyyy")
                objGen.ConvertToDate(Request("ToD"), ToDate, "dd/MM/yyyy")
                dsGynac = gynacBLL.GetGynacDataByDate(ptno, FromDat, ToDate, docode)
            ElseIf Request("EntryFrom") = "VIEWALL" Then
                dsGynac = gynacBLL.GetGynacDataByDate(ptno, Date.MinValue, Date.MinValue, docode)
            Else
                dsGynac = gynacBLL.GetGynacData(ptno, visitno, opnkey, docode)
            End If

            If dsGynac.Rows.Count > 0 Then
                ' One table is appended per record, in the order the rows come back from the
                ' business layer.
                For k As Integer = 0 To dsGynac.Rows.Count - 1
                    ' Only in the two multi-record modes does each table get its visit date above
                    ' it, so several visits in one print can be told apart. A null VSD_DATE gives
                    ' an empty heading.
                    If Request("EntryFrom") = "DSEARCH" Or Request("EntryFrom") = "VIEWALL" Then
                        sbVisitDetails.AppendLine("<br/><br/>" & "<div class='SubText'>" & If(IsDBNull(dsGynac.Rows(k).Item("VSD_DATE")), "", CDate(dsGynac.Rows(k).Item("VSD_DATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & "</div>" & "<br />")
                    End If

                    sbVisitDetails.AppendLine("<table style='width:80%;margin-top:10px;'>")
                    ' Each row below is written only when its column is not null. The labels come
                    ' from this code, not from the column names: OPC_OUTSIDEINV prints as History
                    ' of Present Complaints and CURRMEDI as Past Medical History.
                    If Not IsDBNull(dsGynac.Rows(k).Item("OPC_COMPLAINT")) Then
                        sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Complaint </td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("OPC_COMPLAINT")) & "</td></tr>")
                    End If

                    If Not IsDBNull(dsGynac.Rows(k).Item("OPC_OUTSIDEINV")) Then
                        sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>History of Present Complaints </td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("OPC_OUTSIDEINV")) & "</td></tr>")
                    End If
                    If Not IsDBNull(dsGynac.Rows(k).Item("CURRMEDI")) Then
                        sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Past Medical History </td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("CURRMEDI")) & "</td></tr>")
                    End If
                    If Not IsDBNull(dsGynac.Rows(k).Item("GYC_FINDINGS")) Then
                        sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Findings </td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("GYC_FINDINGS")) & "</td></tr>")
                    End If
                    If Not IsDBNull(dsGynac.Rows(k).Item("GYC_MEDICINES")) Then
                        sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Medicines </td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("GYC_MEDICINES")) & "</td></tr>")
                    End If

                    ' The Obst History heading appears only when at least one of its five columns
                    ' has a value, so an all-null group leaves no bare heading.
                    If Not IsDBNull(dsGynac.Rows(k).Item("G_VALUE")) Or Not IsDBNull(dsGynac.Rows(k).Item("A_VALUE")) Or Not IsDBNull(dsGynac.Rows(k).Item("P_VALUE")) Or Not IsDBNull(dsGynac.Rows(k).Item("ALIVE")) Or Not IsDBNull(dsGynac.Rows(k).Item("OBST_OTHERS")) Then
                        sbVisitDetails.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>Obst History</div></td></tr>")
                        If Not IsDBNull(dsGynac.Rows(k).Item("G_VALUE")) Then
                            sbVisitDetails.AppendLine("<tr><td style='width:25%;'>G</td><td>:</td><td>" & HtmlText(dsGynac.Rows(k).Item("G_VALUE")) & "</td></tr>")
                        End If
                        If Not IsDBNull(dsGynac.Rows(k).Item("A_VALUE")) Then
                            sbVisitDetails.AppendLine("<tr><td style='width:25%;'>A</td><td>:</td><td>" & HtmlText(dsGynac.Rows(k).Item("A_VALUE")) & "</td></tr>")
                        End If
                        If Not IsDBNull(dsGynac.Rows(k).Item("P_VALUE")) Then
                            sbVisitDetails.AppendLine("<tr><td style='width:25%;'>P</td><td>:</td><td>" & HtmlText(dsGynac.Rows(k).Item("P_VALUE")) & "</td></tr>")
                        End If
                        If Not IsDBNull(dsGynac.Rows(k).Item("ALIVE")) Then
                            sbVisitDetails.AppendLine("<tr><td style='width:25%;'>Alive</td><td>:</td><td>" & HtmlText(dsGynac.Rows(k).Item("ALIVE")) & "</td></tr>")
                        End If
                        If Not IsDBNull(dsGynac.Rows(k).Item("OBST_OTHERS")) Then
                            sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Others</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("OBST_OTHERS")) & "</td></tr>")
                        End If
                    End If

                    ' Unlike the other groups, the Gynecology History heading is written for every
                    ' record, even when all of its fields are null.
                    sbVisitDetails.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>Gynecology History</div></td></tr>")
                    If Not IsDBNull(dsGynac.Rows(k).Item("MS_CODE")) Then
                        strMaritalStatus = ""
                        ' IIf evaluates both of its branches, so GetMarritalstatus runs twice for
                        ' the same code. A DBNull result prints as an empty value.
                        strMaritalStatus = CStr(IIf(IsDBNull(gynacBLL.GetMarritalstatus(CStr(dsGynac.Rows(k).Item("MS_CODE")))), "", gynacBLL.GetMarritalstatus(CStr(dsGynac.Rows(k).Item("MS_CODE")))))
                        sbVisitDetails.AppendLine("<tr><td style='width:25%;'>Marital Status</td><td>:</td><td>" & HtmlText(strMaritalStatus) & "</td></tr>")
                    End If
                    If Not IsDBNull(dsGynac.Rows(k).Item("MENSUS")) Then
                        sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Mensus</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("MENSUS")) & "</td></tr>")
                    End If
                    If Not IsDBNull(dsGynac.Rows(k).Item("LMP")) Then
                        ' LMP is printed as a formatted date and does not pass through HtmlText.
                        ' The outer IsDBNull test is what keeps CDate from seeing a null, because
                        ' IIf evaluates its false branch even when the condition is true.
                        sbVisitDetails.AppendLine("<tr><td>L M P </td><td>:</td><td>" & IIf(IsDBNull(dsGynac.Rows(k).Item("LMP")), "", CDate(dsGynac.Rows(k).Item("LMP")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & "</td></tr>")
                    End If

                    If Not IsDBNull(dsGynac.Rows(k).Item("CONTACEPTION")) Then
                        sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Contraception</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("CONTACEPTION")) & "</td></tr>")
                    End If
                    If Not IsDBNull(dsGynac.Rows(k).Item("PGH_OTHERS")) Then
                        sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Others</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("PGH_OTHERS")) & "</td></tr>")
                    End If

                    ' Remarks get their own heading only when SPECIAL_COMMENTS has a value.
                    If Not IsDBNull(dsGynac.Rows(k).Item("SPECIAL_COMMENTS")) Then
                        sbVisitDetails.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>Remarks</div></td></tr>")
                        sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Remarks</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("SPECIAL_COMMENTS")) & "</td></tr>")
                    End If
                    If Not IsDBNull(dsGynac.Rows(k).Item("LOCALEXAM")) Or Not IsDBNull(dsGynac.Rows(k).Item("PLAN_TREATMENT")) Or Not IsDBNull(dsGynac.Rows(k).Item("OTHER_REPORTS")) Or Not IsDBNull(dsGynac.Rows(k).Item("US_FINDINGS")) Then
                        sbVisitDetails.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>History & Findings</div></td></tr>")
                        If Not IsDBNull(dsGynac.Rows(k).Item("LOCALEXAM")) Then
                            sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Local Exam</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("LOCALEXAM")) & "</td></tr>")
                        End If

                        If Not IsDBNull(dsGynac.Rows(k).Item("PLAN_TREATMENT")) Then
                            ' PLAN_TREATMENT prints under the label Past Surgical History.
                            sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Past Surgical History</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("PLAN_TREATMENT")) & "</td></tr>")
                        End If
                        If Not IsDBNull(dsGynac.Rows(k).Item("OTHER_REPORTS")) Then
                            sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Previous Investigation Reports</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("OTHER_REPORTS")) & "</td></tr>")
                        End If
                        If Not IsDBNull(dsGynac.Rows(k).Item("US_FINDINGS")) Then
                            sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Ultrasound Findings</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("US_FINDINGS")) & "</td></tr>")
                        End If
                    End If

                    ' Family History and Social History below follow the same rule as Obst
                    ' History: the heading is written only when a column in the group is non-null.
                    If Not IsDBNull(dsGynac.Rows(k).Item("DM")) Or Not IsDBNull(dsGynac.Rows(k).Item("HT")) Or Not IsDBNull(dsGynac.Rows(k).Item("MALIGNANCY")) Or Not IsDBNull(dsGynac.Rows(k).Item("FH_OTHERS")) Then
                        sbVisitDetails.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>Family History</div></td></tr>")
                        If Not IsDBNull(dsGynac.Rows(k).Item("DM")) Then
                            sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Diabetes Mellitus</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("DM")) & "</td></tr>")
                        End If
                        If Not IsDBNull(dsGynac.Rows(k).Item("HT")) Then
                            sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Hypertension</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("HT")) & "</td></tr>")
                        End If
                        If Not IsDBNull(dsGynac.Rows(k).Item("MALIGNANCY")) Then
                            sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Malignancy</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("MALIGNANCY")) & "</td></tr>")
                        End If
                        If Not IsDBNull(dsGynac.Rows(k).Item("FH_OTHERS")) Then
                            sbVisitDetails.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Others</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("FH_OTHERS")) & "</td></tr>")
                        End If
                    End If

                    If Not IsDBNull(dsGynac.Rows(k).Item("BLOOD_DISORDER")) Or Not IsDBNull(dsGynac.Rows(k).Item("BLOOD_GROUP")) Or Not IsDBNull(dsGynac.Rows(k).Item("RH")) Or Not IsDBNull(dsGynac.Rows(k).Item("SMOKING")) Or Not IsDBNull(dsGynac.Rows(k).Item("SH_OTHERS")) Then
                        sbVisitDetails.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>Social History</div></td></tr>")
                        If Not IsDBNull(dsGynac.Rows(k).Item("BLOOD_DISORDER")) Then
                            sbVisitDetails.AppendLine("<tr><td style='vertical-align:top;'>Blood Disorder</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("BLOOD_DISORDER")) & "</td></tr>")
                        End If
                        If Not IsDBNull(dsGynac.Rows(k).Item("BLOOD_GROUP")) Then
                            sbVisitDetails.AppendLine("<tr><td style='width:25%;'>Blood Group</td><td style='vertical-align:top;'>:</td><td>" & HtmlText(dsGynac.Rows(k).Item("BLOOD_GROUP")) & "</td></tr>")
                        End If
                        If Not IsDBNull(dsGynac.Rows(k).Item("RH")) Then
                            sbVisitDetails.AppendLine("<tr><td style='width:25%;'>Rh</td><td style='vertical-align:top;'>:</td><td>" & HtmlText(dsGynac.Rows(k).Item("RH")) & "</td></tr>")
                        End If
                        If Not IsDBNull(dsGynac.Rows(k).Item("SMOKING")) Then
                            sbVisitDetails.AppendLine("<tr><td style='vertical-align:top;'>Smoking</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("SMOKING")) & "</td></tr>")
                        End If
                        If Not IsDBNull(dsGynac.Rows(k).Item("SH_OTHERS")) Then
                            sbVisitDetails.AppendLine("<tr><td style='vertical-align:top;'>Others</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(dsGynac.Rows(k).Item("SH_OTHERS")) & "</td></tr>")
                        End If
                    End If
                    ' Closes the table opened for this record, so each record stays a
                    ' self-contained table.
                    sbVisitDetails.AppendLine("</table>")
                Next
            End If

            ' When there are no records the builder is empty, and [Details] is replaced by an
            ' empty string.
            content = content.Replace("[Details]", sbVisitDetails.ToString)
            sbVisitDetails.Clear()
            sbVisitDetails.Clear()
            ' The whole filled template replaces the div's contents in one assignment. Values
            ' appended above were already encoded where HtmlText was used, so the string goes in
            ' as markup.
            PrintAreaDiv.InnerHtml = content

        Catch ex As Exception
            Dim objGenFunc As New GenFunction
            ' The log line records the current method name through reflection, the exception
            ' message and the raw request URL, and it also passes the exception itself. Nothing is
            ' rethrown, so the page still renders without the preview.
            objGenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try


    End Sub

    ''' <summary>
    ''' Turns any cell value into encoded display text. Nothing and DBNull give "", and anything
    ''' else goes through Convert.ToString and HTML encoding, so "a&lt;b" becomes "a&amp;lt;b".
    ''' </summary>
    Private Function HtmlText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then
            Return ""
        End If
        Return HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function

End Class
