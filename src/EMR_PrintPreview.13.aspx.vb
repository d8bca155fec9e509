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
    ''' The state of an inpatient medicine order, compared with the Status column of the prescriptions.
    ''' </summary>
    Private Enum enumStatus
        [Continue] = 1
        [Stop] = 2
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
    Private Function NIXString(ByVal rowNumber As Integer) As String
        Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
    End Function

    Private Function Categorize(ByVal header As String, ByVal groupName As String, ByVal groupDesc As Object, ByVal resultDate As Object, ByVal printFlag As Object) As String
        Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
    End Function

    Private Function NL2BR(ByVal text As String) As String
        Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
    End Function

    Private Function ConvertRtfToText(ByVal rtf As Object, ByVal keepParagraphs As Boolean, ByVal htmlEncode As Boolean) As String
        Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
    End Function
#End Region

#Region "Doctor's Orders"
    Private Sub LoadIPInvestigations()
        Throw New NotImplementedException("Inpatient prints (issue 5)")
    End Sub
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
