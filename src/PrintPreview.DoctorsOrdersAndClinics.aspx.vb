#Region "Imports"
Imports System.Data
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
#End Region

''' <summary>
''' Members of the page that its other parts call and no part holds.
''' </summary>
Partial Class EMR_PrintPreview

    Inherits System.Web.UI.Page

#Region "Enums"
    ''' <summary>
    ''' The state of an inpatient medicine order, compared with the Status column of the
    ''' prescriptions (the codes that the doctor's orders and post-op prints spell out).
    ''' </summary>
    Private Enum enumStatus
        [Stop] = 1
        [Continue] = 2
        StopAfterCourse = 3
        StatAndContinue = 4
        Stat = 5
    End Enum

    ''' <summary>
    ''' The kind of visit that vitals are read for.
    ''' </summary>
    Private Enum eVisittype
        Outpatient = 1
        Inpatient = 2
    End Enum
#End Region

#Region "Lab Helpers"
    ''' <summary>
    ''' The row count at which NIXString last closed the table of result lines.
    ''' </summary>
    Private _intNixClosedAt As Integer = 0

    ''' <summary>
    ''' Closes the table of result lines (report types N, I and X) that the lab prints open for a
    ''' group of tests, when rows were written to it since it was last closed (intRowNumber, the
    ''' count of rows written so far, has grown); "" when there is no such table open.
    ''' </summary>
    Private Function NIXString(ByVal intRowNumber As Integer) As String
        If intRowNumber <= _intNixClosedAt Then Return ""
        _intNixClosedAt = intRowNumber
        Return "</tbody></table></div><div class='Clear'></div>"
    End Function

    ''' <summary>
    ''' The heading of a result laid out on its own (histopathology, culture, glucose tolerance,
    ''' differential count, free-form or formatted report...): the test's print name and the
    ''' day of its bill, preceded by its group's name when the result opens a group (the group
    ''' printed last, strHeader, is not strGroup).
    ''' </summary>
    Private Function Categorize(ByVal strHeader As String, ByVal strGroup As String, ByVal objGroupDesc As Object, ByVal objBillDate As Object, ByVal objTestName As Object) As String
        Dim objGen As New GenFunction
        Dim sbHeading As New StringBuilder
        sbHeading.Append("<div class='Categorize' style='padding:4px 0px;'>")
        If strHeader & "" <> strGroup & "" AndAlso Convert.ToString(objGroupDesc) <> "" Then
            sbHeading.Append("<span class='SubText'>" & Server.HtmlEncode(Convert.ToString(objGroupDesc)) & "</span> : ")
        End If
        sbHeading.Append("<b>" & Server.HtmlEncode(Convert.ToString(objTestName)) & "</b>")
        Dim strDate As String = objGen.GetDateString(objBillDate, "dd/MM/yyyy")
        If strDate <> "" Then sbHeading.Append(" <span class='DateClass'>(Bill Date : " & strDate & ")</span>")
        sbHeading.Append("</div>")
        Return sbHeading.ToString()
    End Function

    ''' <summary>
    ''' The text with each line end (CR LF, CR or LF) written as an HTML line break.
    ''' </summary>
    Private Function NL2BR(ByVal strText As String) As String
        If strText Is Nothing Then Return ""
        Return strText.Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")
    End Function

    ''' <summary>
    ''' A result stored as RTF, as its text (RtfConverter); a value that is not RTF is taken as
    ''' plain text already, and null as "". With blnHtml the text is HTML-encoded with its line
    ''' breaks as &lt;br /&gt;, and with blnDocument too it comes as a whole HTML document (a style
    ''' block in its head, the text in its body), as a converted report is kept.
    ''' </summary>
    Private Function ConvertRtfToText(ByVal objRtf As Object, ByVal blnHtml As Boolean, ByVal blnDocument As Boolean) As String
        If objRtf Is Nothing OrElse IsDBNull(objRtf) Then Return ""
        Dim strText As String = objRtf.ToString()
        If RtfConverter.IsRtf(strText) Then
            Dim objConverter As New RtfConverter
            strText = objConverter.ToText(strText, True)
        End If
        If Not blnHtml Then Return strText
        strText = NL2BR(Server.HtmlEncode(strText).Replace(vbTab, "&emsp;"))
        If Not blnDocument Then Return strText
        Return "<html><head><style type=""text/css"">.RtfText { white-space: normal; }</style></head><body><div class=""RtfText"">" & strText & "</div></body></html>"
    End Function
#End Region

#Region "Doctor's Orders"
    ''' <summary>
    ''' The Doctor's Orders print of an inpatient (IPNo, PT_NO, DoCode): the investigations
    ''' (Page IPINVESTIGATIONDETAILS) or the medicines (IPPRESCRIPTIONS, CPOEMEDICINESIP) ordered in
    ''' the day's consultation, or, once the period bar has posted back through btSort with both
    ''' hidFdte and hidTdte filled, those ordered from the one day to the other.
    ''' </summary>
    Private Sub LoadIPInvestigations()
        Dim objGen As New GenFunction
        Dim dtFrom, dtTo As Date
        Dim blnPeriod As Boolean = (hidFdte.Value <> "" AndAlso hidTdte.Value <> "")
        Try
            spTitle.InnerText = "Doctor's Orders"
            If blnPeriod Then
                objGen.ConvertToDate(hidFdte.Value, dtFrom, "dd/MM/yyyy")
                objGen.ConvertToDate(hidTdte.Value, dtTo, "dd/MM/yyyy")
                lblInvestOn.InnerHtml = "from"
                lblInvgstTo.Visible = True
                lblInvgstTo.InnerHtml = "to"
                lblFrom.InnerHtml = HtmlText(hidFdte.Value)
                lblTo.InnerHtml = HtmlText(hidTdte.Value)
            Else
                dtFrom = Date.Today
                dtTo = Date.Today
            End If
            txtFrom.Value = dtFrom.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
            txtTo.Value = dtTo.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)

            Dim objReader As IO.StreamReader = New IO.FileInfo(Server.MapPath("~") & "\html\" & "IpInvestigationSlip.html").OpenText()
            Dim strTemplate As String = Server.HtmlDecode(objReader.ReadToEnd())
            objReader.Close()
            objGen.HospitalInformation(strTemplate, "")
            PatientDetails(strTemplate)

            Dim objConsultBLL As New IPConsultBLL
            Dim objConsult As IPConsultDto = objConsultBLL.GetIPConsultation(Request("IPNo"), Request("PT_NO"), Request("DoCode"), Date.Today, Request("CvSlno"), Request("TrSlno"), Date.MinValue)
            ' Without a round of the doctor today there are no orders of the day: -1 matches no
            ' consultation, where 0 would mean the whole admission to the prescriptions' query.
            hidOpnKey.Value = If(objConsult.OpnKey = 0, -1, objConsult.OpnKey)

            Dim dtAdmission As DataTable = objConsultBLL.Get_IPAdmissDetails(Request("IPNo"))
            If dtAdmission.Rows.Count > 0 Then
                strTemplate = strTemplate.Replace("[IPNo]", HtmlText(dtAdmission.Rows(0)("IP_NO")))
                strTemplate = strTemplate.Replace("[AdmitDate]", objGen.GetDateString(dtAdmission.Rows(0)("IPD_DATE"), "dd/MM/yyyy hh:mm:ss tt"))
                strTemplate = strTemplate.Replace("[Ward]", HtmlText(dtAdmission.Rows(0)("nsc_desc")))
                strTemplate = strTemplate.Replace("[Bed]", HtmlText(dtAdmission.Rows(0)("BDC_NO")))
            Else
                strTemplate = strTemplate.Replace("[IPNo]", "").Replace("[AdmitDate]", "").Replace("[Ward]", "").Replace("[Bed]", "")
            End If

            If Request("Page").ToUpper = "IPINVESTIGATIONDETAILS" Then
                strTemplate = strTemplate.Replace("[PrescHeading]", "Investigation Details")
                strTemplate = strTemplate.Replace("[PrescDetails]", LoadIPInvestigationOrders(blnPeriod))
            Else
                strTemplate = strTemplate.Replace("[PrescHeading]", "Prescription Details")
                strTemplate = strTemplate.Replace("[PrescDetails]", LoadIPPrescriptions(hidFdte.Value, hidTdte.Value))
            End If
            PrintAreaDiv.InnerHtml = strTemplate
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' The investigations table of the Doctor's Orders: those of the day's consultation
    ''' (hidOpnKey), or, with blnPeriod, those of the days in hidFdte and hidTdte.
    ''' </summary>
    Private Function LoadIPInvestigationOrders(ByVal blnPeriod As Boolean) As String
        Dim objInvBLL As New IPInvestigationBLL
        Dim objGen As New GenFunction
        Dim dtOrders As DataTable
        Dim sbOrders As New System.Text.StringBuilder
        If blnPeriod Then
            dtOrders = objInvBLL.LoadLastInvestigations(Request("PT_NO"), Request("IPNo"), hidFdte.Value, hidTdte.Value)
        Else
            dtOrders = objInvBLL.LoadInvestigations(hidOpnKey.Value, Request("IPNo"))
        End If
        sbOrders.AppendLine("<table class='TableData' style='width:100%;'>")
        If dtOrders.Rows.Count > 0 Then
            sbOrders.AppendLine("<tr>")
            sbOrders.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'>Date</td>")
            sbOrders.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Sl.No</td>")
            sbOrders.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Investigation</td>")
            sbOrders.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Group</td>")
            sbOrders.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;text-align:right;'> Qty</td>")
            sbOrders.AppendLine("<td style='color: rgb(36, 36, 240); font-size: larger;'> Remarks</td>")
            sbOrders.AppendLine("</tr>")
            Dim intSlNo As Integer = 1
            For Each drOrder As DataRow In dtOrders.Rows
                sbOrders.AppendLine("<tr>")
                sbOrders.AppendLine("<td class='TableData'>" & objGen.GetDateString(drOrder("InvDate"), "dd/MM/yyyy hh:mm tt") & "</td>")
                sbOrders.AppendLine("<td>" & intSlNo & "</td>")
                sbOrders.AppendLine("<td class='TableData'>" & HtmlText(drOrder("Description")) & "</td>")
                sbOrders.AppendLine("<td class='TableData'>" & HtmlText(drOrder("Group")) & "</td>")
                sbOrders.AppendLine("<td style='text-align:right;'>" & HtmlText(drOrder("Qty")) & "</td>")
                sbOrders.AppendLine("<td class='TableData'>" & HtmlText(drOrder("Remarks")) & "</td>")
                sbOrders.AppendLine("</tr>")
                intSlNo += 1
            Next
        Else
            sbOrders.AppendLine("<tr>")
            sbOrders.AppendLine("<td>Investigations not found</td>")
            sbOrders.AppendLine("</tr>")
        End If
        sbOrders.AppendLine("</table>")
        Return sbOrders.ToString()
    End Function
#End Region

#Region "Specialty Clinics"
    ''' <summary>
    ''' The infertility summary (html\Infertility.html): the hospital, the patient and the doctor
    ''' (PatientDetails), and the infertility records of the visit (and consultation, when OpnKey is
    ''' given), of the days FromD to ToD (EntryFrom=DSEARCH) or of every visit (EntryFrom=VIEWALL),
    ''' each record as its own table, in the sections of the antenatal summary's infertility part. A
    ''' field row is written only when its value is present, a section only when one of its rows is.
    ''' Any exception is logged and leaves the print area empty.
    ''' </summary>
    Private Sub Infertilityprint(ByVal PtNo As String, ByVal VisitNo As String, ByVal DoCode As String, ByVal From As String, ByVal OpnKey As String)
        Dim objInfertility As New InfertilityBLL
        Dim objGen As New GenFunction
        Dim dtInfertility As New DataTable
        Dim sbDetails As New StringBuilder
        Dim strContent As String = ""
        Dim dtVisit As New Date
        Dim dtFrom As New Date
        Dim dtTo As New Date
        Try
            spTitle.InnerText = ""
            divtitle.Visible = False
            Dim fiTemplate As New FileInfo(Server.MapPath("~") & "\html\" & "Infertility.html")
            Dim srTemplate As StreamReader = fiTemplate.OpenText()
            strContent = Server.HtmlDecode(srTemplate.ReadToEnd())
            srTemplate.Close()
            objGen.HospitalInformation(strContent, "")
            strContent = strContent.Replace("[TITLE]", "Infertility Summary")
            PatientDetails(strContent)

            If Request("VisitDate") <> Nothing AndAlso Request("VisitDate") <> "" Then
                objGen.ConvertToDate(Request("VisitDate"), dtVisit, "dd/MM/yyyy")
                strContent = strContent.Replace("[DoVisit]", dtVisit.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))
            Else
                strContent = strContent.Replace("[DoVisit]", "")
            End If

            If Request("EntryFrom") = "DSEARCH" Then
                objGen.ConvertToDate(Request("FromD"), dtFrom, "dd/MM/yyyy")
                objGen.ConvertToDate(Request("ToD"), dtTo, "dd/MM/yyyy")
                dtInfertility = objInfertility.GetInfertilityDatabyDate(PtNo, dtFrom, dtTo, DoCode)
            ElseIf Request("EntryFrom") = "VIEWALL" Then
                dtInfertility = objInfertility.GetInfertilityDatabyDate(PtNo, Date.MinValue, Date.MinValue, DoCode)
            Else
                dtInfertility = objInfertility.GetInfertilityData(PtNo, VisitNo, OpnKey, DoCode)
            End If

            For Each drRecord As DataRow In dtInfertility.Rows
                If Request("EntryFrom") = "DSEARCH" Or Request("EntryFrom") = "VIEWALL" Then
                    sbDetails.AppendLine("<br/><br/><div class='SubText'>" & objGen.GetDateString(drRecord("VSD_DATE"), "dd/MM/yyyy") & "</div><br />")
                End If

                Dim dblBMI As Double = 0
                If Val(drRecord("IFN_WEIGHT").ToString()) > 0 And Val(drRecord("IFN_HEIGHT").ToString()) > 0 Then
                    dblBMI = Val(drRecord("IFN_WEIGHT").ToString()) / ((Val(drRecord("IFN_HEIGHT").ToString()) / 100) * (Val(drRecord("IFN_HEIGHT").ToString()) / 100))
                End If
                Dim lstNutrition As New List(Of String)
                If drRecord("IFC_WELLBUILT").ToString() = "Y" Then lstNutrition.Add("Well Built")
                If drRecord("IFC_UNDERWEIGHT").ToString() = "Y" Then lstNutrition.Add("Under Weight")
                If drRecord("IFC_OVERWEIGHT").ToString() = "Y" Then lstNutrition.Add("Over Weight")
                If drRecord("IFC_OBESE").ToString() = "Y" Then lstNutrition.Add("Obese")
                If drRecord("IFC_MORBIDOBESE").ToString() = "Y" Then lstNutrition.Add("Morbid Obese")
                Dim lstDiet As New List(Of String)
                If drRecord("IFC_DIABETICDIET").ToString() = "Y" Then lstDiet.Add("Diabetic Diet")
                If drRecord("IFC_PCODIET").ToString() = "Y" Then lstDiet.Add("PCOS Diet")
                If drRecord("IFC_IRONRICH").ToString() = "Y" Then lstDiet.Add("Iron Rich Diet")
                If drRecord("IFC_LOWSODIUM").ToString() = "Y" Then lstDiet.Add("Low Sodium Diet")
                If drRecord("IFC_LOWCHOLESTROL").ToString() = "Y" Then lstDiet.Add("Low Cholestrol")
                If drRecord("IFC_HIGHPROTEIN").ToString() = "Y" Then lstDiet.Add("High Protein Diet")

                sbDetails.AppendLine("<table style='width:80%;margin-top:10px;'>")
                sbDetails.Append(InfertilitySection("", InfertilityRow("Chief Complaints", drRecord("IFC_CHIEFCOMPLAINT")) &
                                                        InfertilityRow("Married Life", drRecord("IFC_MARRIEDLIFR")) &
                                                        InfertilityRow("Medical History", drRecord("IFC_MEDICALHISTORY")) &
                                                        InfertilityRow("Surgical History", drRecord("IFC_SURGICALHISTORY")) &
                                                        InfertilityRow("Previous Infertility Treatment", drRecord("IFC_PREVTREATMENT"))))
                sbDetails.Append(InfertilitySection("Menstrual History", InfertilityRow("LMP", objGen.GetDateString(drRecord("IFD_LMP"), "dd/MM/yyyy")) &
                                                                         InfertilityRow("PMP", objGen.GetDateString(drRecord("IFD_PMP"), "dd/MM/yyyy")) &
                                                                         InfertilityRow("Cycles", InfertilityCode(drRecord("IFC_CYCLE"), "R,I", "Regular,Irregular")) &
                                                                         InfertilityRow("Remarks", drRecord("IFC_CYCLEREMARKS"))))
                sbDetails.Append(InfertilitySection("Obstetrics History", InfertilityRow("P", drRecord("IFN_P")) &
                                                                          InfertilityRow("L", drRecord("IFN_L")) &
                                                                          InfertilityRow("A", drRecord("IFN_A")) &
                                                                          InfertilityRow("E", drRecord("IFN_E")) &
                                                                          InfertilityRow("LCB", drRecord("IFC_LCB")) &
                                                                          InfertilityRow("Family History", drRecord("IFC_FAMILYHISTORY")) &
                                                                          InfertilityRow("Drug History", drRecord("IFC_DRUGHISTORY"))))
                sbDetails.Append(InfertilitySection("Details of Husband", InfertilityRow("Age", drRecord("IN_HUSAGE")) &
                                                                          InfertilityRow("Smoking", InfertilityCode(drRecord("IFC_SMOKING"), "Y,N", "Yes,No")) &
                                                                          InfertilityRow("Remarks", drRecord("IFC_INFERTREMARKS")) &
                                                                          InfertilityRow("Alcoholic", InfertilityCode(drRecord("IFC_ALCOHOLIC"), "A,N,O", "Alcoholic,Non-Alcoholic,Occasional")) &
                                                                          InfertilityRow("Past Medical History", drRecord("IFC_PASTMEDHISTORY")) &
                                                                          InfertilityRow("Past Surgical History", drRecord("IFC_PASTSURGHISTORY"))))
                sbDetails.Append(InfertilitySection("Sexual Function", InfertilityRow("Dyspareunia", InfertilityCode(drRecord("IFC_DYSPAREUNIA"), "A,P", "Absent,Present")) &
                                                                       InfertilityRow("Coital dysfunction", InfertilityCode(drRecord("IFC_COITALDYSINFUNCTION"), "A,P", "Absent,Present")) &
                                                                       InfertilityRow("Knowledge of fertile period", InfertilityCode(drRecord("IFC_KNOWLEDGE"), "A,P", "Absent,Present"))))
                sbDetails.Append(InfertilitySection("Clinical Evaluation", InfertilityRow("Weight", If(IsDBNull(drRecord("IFN_WEIGHT")), "", drRecord("IFN_WEIGHT") & " kg")) &
                                                                           InfertilityRow("Height", If(IsDBNull(drRecord("IFN_HEIGHT")), "", drRecord("IFN_HEIGHT") & " cm")) &
                                                                           InfertilityRow("BMI", If(dblBMI > 0, FormatNumber(dblBMI, 2) & " kg/m2", "")) &
                                                                           InfertilityRow("General Examination", drRecord("IFC_GENERALEXAM")) &
                                                                           InfertilityRow("Breast Examination", drRecord("IFC_BREASTEXAM")) &
                                                                           InfertilityRow("Abdominal Examination", drRecord("IFC_ABDOMINALEXAM"))))
                sbDetails.Append(InfertilitySection("Local Examination", InfertilityRow("SUI", InfertilityCode(drRecord("IFC_SUI"), "A,P", "Absent,Present")) &
                                                                         InfertilityRow("Remarks", drRecord("IFC_LOCALREMARKS")) &
                                                                         InfertilityRow("Vulva", drRecord("IFC_VULVA")) &
                                                                         InfertilityRow("Vagina", drRecord("IFC_VAGINA")) &
                                                                         InfertilityRow("Per Speculum", drRecord("IFC_PERSPECULUM")) &
                                                                         InfertilityRow("Per Vaginal Examination", drRecord("IFC_PERVIGINALEXAM"))))
                sbDetails.Append(InfertilitySection("Investigations", InfertilityRow("Blood", drRecord("IFC_BLOOD")) &
                                                                      InfertilityRow("Urine", drRecord("IFC_URINE")) &
                                                                      InfertilityRow("USG", drRecord("IFC_USG")) &
                                                                      InfertilityRow("Semen Analysis", drRecord("IFC_SEMEN")) &
                                                                      InfertilityRow("HSG", drRecord("IFC_HSG"))))
                sbDetails.Append(InfertilitySection("Diagnosis and Advice", InfertilityRow("Diagnosis", drRecord("IFC_DISGNOSIS")) &
                                                                          InfertilityRow("Nutritional Status", String.Join(", ", lstNutrition)) &
                                                                          InfertilityRow("Therapeutic Diet", String.Join(", ", lstDiet)) &
                                                                          InfertilityRow("Advice", drRecord("IFC_ADVICE")) &
                                                                          InfertilityRow("Follow up", drRecord("IFC_FOLLOWUP"))))
                sbDetails.AppendLine("</table>")
            Next

            strContent = strContent.Replace("[Details]", sbDetails.ToString())
            PrintAreaDiv.InnerHtml = strContent

        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' A field row of the infertility summary, the value HTML-encoded; "" when the value is
    ''' Nothing, DBNull or empty.
    ''' </summary>
    Private Function InfertilityRow(ByVal strLabel As String, ByVal objValue As Object) As String
        If HtmlText(objValue) = "" Then Return ""
        Return "<tr><td style='width:25%;vertical-align:top;'>" & strLabel & "</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HtmlText(objValue) & "</td></tr>" & vbCrLf
    End Function

    ''' <summary>
    ''' A section of the infertility summary: its heading (none when "") over its rows; "" when it
    ''' has no row.
    ''' </summary>
    Private Function InfertilitySection(ByVal strHeading As String, ByVal strRows As String) As String
        If strRows = "" Then Return ""
        If strHeading = "" Then Return strRows
        Return "<tr><td colspan='3'><div class='PrintSubTitle'>" & strHeading & "</div></td></tr>" & vbCrLf & strRows
    End Function

    ''' <summary>
    ''' The text of a coded answer: strTexts holds, comma-separated, the text of each code of
    ''' strCodes in turn. An unlisted code or no answer gives "".
    ''' </summary>
    Private Function InfertilityCode(ByVal objCode As Object, ByVal strCodes As String, ByVal strTexts As String) As String
        Dim intIndex As Integer = Array.IndexOf(strCodes.Split(","c), objCode.ToString())
        If intIndex < 0 Then Return ""
        Return strTexts.Split(","c)(intIndex)
    End Function

    ''' <summary>
    ''' The [Treatment] part of the eye examination summary: the eye examinations of the patient's
    ''' visit by the doctor (of the patient type Type, OP or IP, when given), each as a table of the
    ''' right and left eye's findings and spectacle prescription; a row is written only when one
    ''' of the eyes has a value. "" when the visit has no examination.
    ''' </summary>
    Private Function EyeExamSummary(ByVal PtNo As String, ByVal DoCode As String, ByVal VisitNo As String, ByVal Type As String) As String
        Dim objEye As New EyeExaminationBLL
        Dim objGen As New GenFunction
        Dim sbTreatment As New StringBuilder
        Dim dtExam As DataTable = objEye.GetEyeExaminations(PtNo, VisitNo, DoCode, Type)
        For Each drExam As DataRow In dtExam.Rows
            sbTreatment.AppendLine("<div class='PrintSubTitle'>Eye Examination - " & objGen.GetDateString(drExam("EXAM_DATE"), "dd/MM/yyyy") & "</div>")
            sbTreatment.AppendLine("<table class='CommonTable' style='width:100%;'>")
            If HtmlText(drExam("EEC_COMPLAINTS")) <> "" Then
                sbTreatment.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Complaints</td><td colspan='2' style='white-space:pre-wrap;'>" & HtmlText(drExam("EEC_COMPLAINTS")) & "</td></tr>")
            End If
            sbTreatment.AppendLine("<tr><td style='width:25%;'></td><td style='width:37%;'><b>Right Eye</b></td><td><b>Left Eye</b></td></tr>")
            sbTreatment.Append(EyeRow("Vision (Distance)", drExam("eec_dvrVision"), drExam("eec_dvlVision")))
            sbTreatment.Append(EyeRow("Vision (Near)", drExam("eec_nvrVision"), drExam("eec_nvlVision")))
            sbTreatment.Append(EyeRow("IOP (mmHg)", drExam("EEN_IOP_RIGHT"), drExam("EEN_IOP_LEFT")))
            sbTreatment.Append(EyeRow("Anterior Segment", drExam("ANT_RIGHT_REMARK"), drExam("ANT_LEFT_REMARK")))
            sbTreatment.Append(EyeRow("Fundus", drExam("EEC_FUNDUS_RIGHT"), drExam("EEC_FUNDUS_LEFT")))
            sbTreatment.Append(EyeRow("Refraction (Distance)", EyeRefraction(drExam("eec_dvrsph"), drExam("eec_dvrcyl"), drExam("een_dvrAxis")), EyeRefraction(drExam("eec_dvlsph"), drExam("eec_dvlcyl"), drExam("een_dvlAxis"))))
            sbTreatment.Append(EyeRow("Refraction (Near)", EyeRefraction(drExam("eec_nvrsph"), drExam("eec_nvrcyl"), drExam("een_nvrAxis")), EyeRefraction(drExam("eec_nvlsph"), drExam("eec_nvlcyl"), drExam("een_nvlAxis"))))
            If HtmlText(drExam("EEC_DIAGNOSIS")) <> "" Then
                sbTreatment.AppendLine("<tr><td style='vertical-align:top;'>Diagnosis</td><td colspan='2' style='white-space:pre-wrap;'>" & HtmlText(drExam("EEC_DIAGNOSIS")) & "</td></tr>")
            End If
            If HtmlText(drExam("eec_Advice")) <> "" Then
                sbTreatment.AppendLine("<tr><td style='vertical-align:top;'>Advice</td><td colspan='2' style='white-space:pre-wrap;'>" & HtmlText(drExam("eec_Advice")) & "</td></tr>")
            End If
            sbTreatment.AppendLine("</table><br />")
        Next
        Return sbTreatment.ToString()
    End Function

    ''' <summary>
    ''' The eye examination summary of the patient's visit by the doctor, of either patient type.
    ''' </summary>
    Private Function EyeExaminSummary(ByVal PtNo As String, ByVal DoCode As String, ByVal VisitNo As String) As String
        Return EyeExamSummary(PtNo, DoCode, VisitNo, "")
    End Function

    ''' <summary>
    ''' A row of the eye examination summary, the right and left eye's values HTML-encoded; "" when
    ''' neither eye has a value.
    ''' </summary>
    Private Function EyeRow(ByVal strLabel As String, ByVal objRight As Object, ByVal objLeft As Object) As String
        If HtmlText(objRight) = "" AndAlso HtmlText(objLeft) = "" Then Return ""
        Return "<tr><td>" & strLabel & "</td><td>" & HtmlText(objRight) & "</td><td>" & HtmlText(objLeft) & "</td></tr>" & vbCrLf
    End Function

    ''' <summary>
    ''' A refraction written as the spectacle prescription writes it, signed to two decimals:
    ''' "+1.25 / -0.50 x 90°" (sphere / cylinder x axis); the parts that are missing are left out.
    ''' </summary>
    Private Function EyeRefraction(ByVal objSphere As Object, ByVal objCylinder As Object, ByVal objAxis As Object) As String
        Dim lstParts As New List(Of String)
        If Not IsDBNull(objSphere) Then lstParts.Add(Convert.ToDecimal(objSphere).ToString("+0.00;-0.00;0.00", CultureInfo.InvariantCulture))
        If Not IsDBNull(objCylinder) Then lstParts.Add(Convert.ToDecimal(objCylinder).ToString("+0.00;-0.00;0.00", CultureInfo.InvariantCulture))
        Dim strRefraction As String = String.Join(" / ", lstParts)
        If Not IsDBNull(objAxis) Then strRefraction = strRefraction & " x " & objAxis.ToString() & "°"
        Return strRefraction
    End Function
#End Region

End Class
