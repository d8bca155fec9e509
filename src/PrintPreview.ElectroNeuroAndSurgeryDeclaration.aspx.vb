Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.IO
Imports System.Web.UI.Page
Imports System.Text
Imports System.Math
Imports System.Windows
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Reflection
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.IO.StringReader
Imports System.IO.StringWriter
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.PdfGenerator

Partial Class EMR_PrintPreview
    Inherits System.Web.UI.Page

#Region "Print  Details forms for Physicaion Consultant Page"

    ''' <summary>
    ''' Builds the electro-neurophysiology printout from the ElectroNeurophysiology.htm template.
    ''' Placeholders are filled in this order: hospital and patient data, doctor data, admission
    ''' ward and bed, then the investigation row. The result goes into PrintAreaDiv and, when the
    ''' template carries the PDFFORMAT marker, is also sent as a PDF. Any exception is logged and
    ''' swallowed, so a failure before the final assignment leaves PrintAreaDiv unset by this call.
    ''' </summary>
    Private Sub LoadElectroNeurophysiology()
        Dim InvestigationBLL As New InvestigationBLL
        Dim dtElectroNeurophysiology As New DataTable
        Dim ReadData As String = ""
        Dim ewName As String = ""
        Dim myString As New StringBuilder
        Dim nHtmlPath As String
        Dim intpage As Int32
        Dim objGenFun As GenFunction
        Dim strBookmark As String
        Dim sPath As String
        Dim dr As System.Data.SqlClient.SqlDataReader
        Dim reader As StreamReader
        Dim ReqDate As String = ""
        Dim ReqTime As String = ""
        Dim ReqDoctor As String = ""
        Dim Med As String = ""

        Dim genFun As New GenFunction
        intpage = 0
        Dim bPDFFormat As String = "N"
        Dim dtPatientDetails As New DataTable
        Try
            ' Templates are read from the html folder under the site root.
            sPath = Server.MapPath("~") + "\html\"

            Dim file As New System.IO.FileInfo(sPath + "ElectroNeurophysiology.htm")
            reader = file.OpenText()
            ' HtmlDecode turns encoded entities in the template file into literal characters
            ' before any placeholder is replaced.
            ReadData = Server.HtmlDecode(reader.ReadToEnd())
            reader.Close()

            ' Hospital and patient details are applied before the PDFFORMAT test, so that test
            ' runs on the template after those two steps.
            genFun.HospitalInformation(ReadData, "")
            PatientDetails(ReadData)
            ' The PDF switch comes from text inside the template, not from a request parameter;
            ' IndexOf gives -1 when the marker is absent.
            If ReadData.IndexOf("PDFFORMAT") > 0 Then
                bPDFFormat = "Y"
            End If

            Dim objDoctorBLL As New DoctorBLL
            Dim doctrDto As DoctorDto = Nothing
            Dim doctrSettingsDto As DoctorSettingsDto = Nothing
            Dim criteria As New Criteria
            Dim oIpConst As New IPConsultBLL
            Dim oSettings As New SettingsBLL

            Dim st As IO.StringWriter
            Dim hw As HtmlTextWriter
            Dim DrCommiDT As DataTable
            Dim DrCommissionDto As DrCommissionDto
            doctrDto = New DoctorDto
            doctrSettingsDto = New DoctorSettingsDto
            ' Both the doctor settings and the doctor record are keyed by the DoCode query value,
            ' and only the first record returned by Retrieve is used.
            doctrSettingsDto = oSettings.GetDoctorSettings(Request("DoCode"))
            criteria.Add("DoCode", "=", Request("DoCode"), "")

            doctrDto = objDoctorBLL.Retrieve(criteria)(0)
            ReadData = ReadData.Replace("[DoctorName]", doctrDto.DocName.ToString())
            ReadData = ReadData.Replace("[DocQualification]", doctrDto.DocQualification.ToString())
            ReadData = ReadData.Replace("[Speciality]", doctrDto.Speciality.ToString())
            ReadData = ReadData.Replace("[capVisitDate]", "Date")
            ' The doctor code comes straight from the query string, so it is HTML-encoded before
            ' it is echoed into the page.
            ReadData = ReadData.Replace("[ReqDocode]", Server.HtmlEncode(Request("DoCode")))
            ' Empty ConsultType and OPDNumber settings are still replaced with an empty string, so
            ' no bracketed placeholder text reaches the output.
            If doctrSettingsDto.DrConsultType <> "" Then
                ReadData = ReadData.Replace("[ConsultType]", doctrSettingsDto.DrConsultType)
            Else
                ReadData = ReadData.Replace("[ConsultType]", "")
            End If

            If doctrSettingsDto.DirectOPDNumber <> "" Then
                ReadData = ReadData.Replace("[OPDNumber]", doctrSettingsDto.DirectOPDNumber)
            Else
                ReadData = ReadData.Replace("[OPDNumber]", "")
            End If

            st = New StringWriter()
            hw = New HtmlTextWriter(st)

            dtElectroNeurophysiology.Clear()
            Dim strvisitno As String = ""
            ' When IPNo is present, the in-patient number becomes the visit key; otherwise VisitNo
            ' is used and ward and bed print blank.
            If Request("IPNo") <> "" Then
                strvisitno = Request("IPNo")


                Dim DtAdmisnHis As New DataTable
                Dim IPAdmissionBLL As New IPAdmissionBLL
                DtAdmisnHis = IPAdmissionBLL.Getdata(Request("PT_NO"), "")
                ' Single quotes in IPNo are doubled so the value stays a literal inside the
                ' DataTable.Select filter; for example, A'1 becomes IP_NO='A''1'. Ward and bed are
                ' filled only when the patient's admission history holds a row with that number.
                If DtAdmisnHis.Select("IP_NO='" & Request("IPNo").Replace("'", "''") & "'").Length > 0 Then
                    DtAdmisnHis = DtAdmisnHis.Select("IP_NO='" & Request("IPNo").Replace("'", "''") & "'").CopyToDataTable

                    ReadData = ReadData.Replace("[IPNO]", Server.HtmlEncode(Request("IPNo")))
                    ' A DBNull ward or bed prints as an empty string, and only the first matching
                    ' admission row is read.
                    ReadData = ReadData.Replace("[Ward]", IIf(IsDBNull(DtAdmisnHis.Rows(0)("nsc_desc")), "", DtAdmisnHis.Rows(0)("nsc_desc")))
                    ReadData = ReadData.Replace("[Bed]", IIf(IsDBNull(DtAdmisnHis.Rows(0)("BDC_NO")), "", DtAdmisnHis.Rows(0)("BDC_NO")))
                Else
                    ReadData = ReadData.Replace("[IPNO]", "")
                    ReadData = ReadData.Replace("[Ward]", "")
                    ReadData = ReadData.Replace("[Bed]", "")
                End If
            Else
                strvisitno = Request("VisitNo")

                ReadData = ReadData.Replace("[IPNO]", "")
                ReadData = ReadData.Replace("[Ward]", "")
                ReadData = ReadData.Replace("[Bed]", "")
            End If

            ' HttpRequest looks up keys case-insensitively, so DOCODE returns the same value as
            ' DoCode above.
            dtElectroNeurophysiology = InvestigationBLL.LoadElectroNeurophysiology(Request("PT_NO"), strvisitno, Request("DOCODE"), Request("encode"))
            ' Only the first returned row is used; when nothing comes back, the medication,
            ' diagnosis, consultant, checkbox and OPIP placeholders stay in the printed text.
            If Not dtElectroNeurophysiology Is Nothing AndAlso dtElectroNeurophysiology.Rows.Count > 0 Then
                ' Line breaks are converted in the order CRLF, CR, LF, so a Windows break becomes
                ' one tag rather than two; for example, "a" CRLF "b" gives "a<br />b".
                ReadData = ReadData.Replace("[Medication]", String.Concat(dtElectroNeurophysiology.Rows(0)("medication").ToString().Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />"), ""))
                ReadData = ReadData.Replace("[Diagnosis]", String.Concat(dtElectroNeurophysiology.Rows(0)("diagnosis").ToString().Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />"), ""))
                ReadData = ReadData.Replace("[Consultant]", dtElectroNeurophysiology.Rows(0)("doc_name") & "")
                ' Each flag column has "" appended before the comparison with "Y", so a DBNull
                ' reads as empty and prints three non-breaking spaces instead of the entity
                ' marker.
                ReadData = ReadData.Replace("[nerve1]", IIf(dtElectroNeurophysiology.Rows(0)("NERVE1") & "" = "Y", "&#10004;", "&nbsp;&nbsp;&nbsp;"))
                ReadData = ReadData.Replace("[nerve2]", IIf(dtElectroNeurophysiology.Rows(0)("NERVE2") & "" = "Y", "&#10004;", "&nbsp;&nbsp;&nbsp;"))
                ReadData = ReadData.Replace("[nerve3]", IIf(dtElectroNeurophysiology.Rows(0)("NERVE3") & "" = "Y", "&#10004;", "&nbsp;&nbsp;&nbsp;"))

                ReadData = ReadData.Replace("[nerve4]", IIf(dtElectroNeurophysiology.Rows(0)("NERVE4") & "" = "Y", "&#10004;", "&nbsp;&nbsp;&nbsp;"))
                ReadData = ReadData.Replace("[nerve5]", IIf(dtElectroNeurophysiology.Rows(0)("NERVE5") & "" = "Y", "&#10004;", "&nbsp;&nbsp;&nbsp;"))

                ReadData = ReadData.Replace("[nerve6]", IIf(dtElectroNeurophysiology.Rows(0)("NERVE6") & "" = "Y", "&#10004;", "&nbsp;&nbsp;&nbsp;"))
                ReadData = ReadData.Replace("[nerve7]", IIf(dtElectroNeurophysiology.Rows(0)("NERVE7") & "" = "Y", "&#10004;", "&nbsp;&nbsp;&nbsp;"))

                ReadData = ReadData.Replace("[poten1]", IIf(dtElectroNeurophysiology.Rows(0)("poten1") & "" = "Y", "&#10004;", "&nbsp;&nbsp;&nbsp;"))
                ReadData = ReadData.Replace("[poten2]", IIf(dtElectroNeurophysiology.Rows(0)("poten2") & "" = "Y", "&#10004;", "&nbsp;&nbsp;&nbsp;"))
                ReadData = ReadData.Replace("[poten3]", IIf(dtElectroNeurophysiology.Rows(0)("poten3") & "" = "Y", "&#10004;", "&nbsp;&nbsp;&nbsp;"))

                ReadData = ReadData.Replace("[emg]", IIf(dtElectroNeurophysiology.Rows(0)("emg") & "" = "Y", "&#10004;", "&nbsp;&nbsp;&nbsp;"))
                ReadData = ReadData.Replace("[eeg]", IIf(dtElectroNeurophysiology.Rows(0)("eeg") & "" = "Y", "&#10004;", "&nbsp;&nbsp;&nbsp;"))

                ' A PAT_TYPE of "O" prints OP; any other value, including an empty one, prints IP.
                ReadData = ReadData.Replace("[OPIP]", IIf(dtElectroNeurophysiology.Rows(0)("PAT_TYPE") & "" = "O", "OP", "IP"))
            End If
            myString.Clear()

            ' The filled HTML is shown on the page whether or not a PDF is also produced.
            PrintAreaDiv.InnerHtml = ReadData

            If bPDFFormat = "Y" Then

                Dim oPdf As PDFGenerator
                oPdf = New PDFGenerator
                oPdf.SourceHtmlString = ReadData
                Dim sFileName As String

                ' The download name joins a fixed prefix with the pt_no value; for example,
                ' patient 1234 gives ConsultationRequest_1234.pdf.
                sFileName = "ConsultationRequest_" + Request("pt_no") + ".pdf"
                oPdf.GenerateAndDownloadPdf(sFileName, False, False)
                Dim errMsg As String
                errMsg = oPdf.ErrorString
                ' The generator reports failure through ErrorString rather than by throwing. A
                ' non-blank message is logged here and then thrown, so the outer Catch logs it a
                ' second time with the method name and URL.
                If Trim(errMsg).Length > 0 Then
                    genFun.AddToLogFile("LoadReferenceRequest:" + errMsg, Nothing, "", "")

                    Throw New Exception(errMsg)
                End If
            End If

        Catch ex As Exception
            ' The exception is logged with the method name, message and raw URL, and is not
            ' rethrown.
            genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds the surgery declaration printout from SurgeryDeclarationForm.htm. It follows the same
    ''' sequence as the electro-neurophysiology form: template load, hospital and patient details,
    ''' doctor data, and admission ward and bed. It then adds the booked surgery details and the
    ''' comma-joined surgery names before rendering the page and optionally producing a PDF.
    ''' </summary>
    Private Sub SurgeryDeclarationForm()
        Dim SurgeryBLL As New SurgeryRequestBLL
        Dim OpConsultBLL As New OpConsultBLL
        Dim dtSurgeryReq As New DataTable
        Dim ReadData As String = ""
        Dim ewName As String = ""
        Dim nHtmlPath As String
        Dim intpage As Int32
        Dim objGenFun As GenFunction
        Dim strBookmark As String
        Dim sPath As String
        Dim dr As System.Data.SqlClient.SqlDataReader
        Dim reader As StreamReader
        Dim ReqDate As String = ""
        Dim ReqTime As String = ""
        Dim ReqDoctor As String = ""
        Dim Med As String = ""
        Dim divhtm As New StringBuilder
        Dim genFun As New GenFunction
        intpage = 0
        Dim bPDFFormat As String = "N"
        Dim dtPatientDetails As New DataTable
        Try

            sPath = Server.MapPath("~") + "\html\"

            Dim file As New System.IO.FileInfo(sPath + "SurgeryDeclarationForm.htm")
            reader = file.OpenText()
            ReadData = Server.HtmlDecode(reader.ReadToEnd())
            reader.Close()

            genFun.HospitalInformation(ReadData, "")
            PatientDetails(ReadData)
            If ReadData.IndexOf("PDFFORMAT") > 0 Then
                bPDFFormat = "Y"
            End If



            Dim objDoctorBLL As New DoctorBLL
            Dim doctrDto As DoctorDto = Nothing
            Dim hospitalSettingsDto As HospitalSettingsDto = Nothing
            Dim criteria As New Criteria
            Dim oIpConst As New IPConsultBLL
            Dim oSettings As New SettingsBLL

            Dim st As IO.StringWriter
            Dim hw As HtmlTextWriter
            Dim DrCommiDT As DataTable
            doctrDto = New DoctorDto
            Dim doctrSettingsDto As DoctorSettingsDto
            Dim IpNo As String
            DrCommiDT = New DataTable()
            doctrSettingsDto = New DoctorSettingsDto
            hospitalSettingsDto = New HospitalSettingsDto()
            Dim strvisitno As String = ""
            hospitalSettingsDto = oSettings.GetHospitalSettings()
            doctrSettingsDto = oSettings.GetDoctorSettings(Request("DoCode"))
            criteria.Add("DoCode", "=", Request("DoCode"), "")

            doctrDto = objDoctorBLL.Retrieve(criteria)(0)
            ReadData = ReadData.Replace("[DoctorName]", doctrDto.DocName.ToString())
            ReadData = ReadData.Replace("[DocQualification]", doctrDto.DocQualification.ToString())
            ReadData = ReadData.Replace("[Speciality]", doctrDto.Speciality.ToString())
            ReadData = ReadData.Replace("[capVisitDate]", "Date")

            If doctrSettingsDto.DrConsultType <> "" Then
                ReadData = ReadData.Replace("[ConsultType]", doctrSettingsDto.DrConsultType)
            Else
                ReadData = ReadData.Replace("[ConsultType]", "")
            End If

            If doctrSettingsDto.DirectOPDNumber <> "" Then
                ReadData = ReadData.Replace("[OPDNumber]", doctrSettingsDto.DirectOPDNumber)
            Else
                ReadData = ReadData.Replace("[OPDNumber]", "")
            End If

            If Request("IPNo") <> "" Then
                strvisitno = Request("IPNo")

                Dim DtAdmisnHis As New DataTable
                Dim IPAdmissionBLL As New IPAdmissionBLL
                DtAdmisnHis = IPAdmissionBLL.Getdata(Request("PT_NO"), "")
                If DtAdmisnHis.Select("IP_NO='" & Request("IPNo").Replace("'", "''") & "'").Length > 0 Then
                    DtAdmisnHis = DtAdmisnHis.Select("IP_NO='" & Request("IPNo").Replace("'", "''") & "'").CopyToDataTable

                    ReadData = ReadData.Replace("[IPNO]", Server.HtmlEncode(Request("IPNo")))
                    ReadData = ReadData.Replace("[Ward]", IIf(IsDBNull(DtAdmisnHis.Rows(0)("nsc_desc")), "", DtAdmisnHis.Rows(0)("nsc_desc")))
                    ReadData = ReadData.Replace("[Bed]", IIf(IsDBNull(DtAdmisnHis.Rows(0)("BDC_NO")), "", DtAdmisnHis.Rows(0)("BDC_NO")))
                Else
                    ReadData = ReadData.Replace("[IPNO]", "")
                    ReadData = ReadData.Replace("[Ward]", "")
                    ReadData = ReadData.Replace("[Bed]", "")
                End If
            Else
                ' The lower-case key reads the same query value as VisitNo, because request
                ' lookups ignore case.
                strvisitno = Request("visitno")
                ReadData = ReadData.Replace("[IPNO]", "")
                ReadData = ReadData.Replace("[Ward]", "")
                ReadData = ReadData.Replace("[Bed]", "")
            End If

            Dim _date As DateTime
            ' The date query value is parsed with the day first (dd/MM/yyyy) into _date. That date
            ' keys both surgery queries below, together with PT_NO, docode and TbSlno.
            genFun.ConvertToDate(Request("date"), _date, "dd/MM/yyyy")
            dtSurgeryReq = SurgeryBLL.GetSurgeryDeclarationDetails(Request("PT_NO"), _date, Request("docode"), Request("TbSlno"))
            ' Only the first details row is used. With no rows, the department, diagnosis, doctor,
            ' status, complications, surgery date and cost placeholders are left as they are.
            If dtSurgeryReq.Rows.Count > 0 Then
                ReadData = ReadData.Replace("[Department]", dtSurgeryReq.Rows(0)("DPC_DESC") & "")
                ' Each value has "" appended, so a DBNull column prints as empty text; unlike the
                ' medication field in the other form, line breaks are not converted.
                ReadData = ReadData.Replace("[Diagnosis]", dtSurgeryReq.Rows(0)("DIAGNOSIS") & "")
                ReadData = ReadData.Replace("[Doctor]", dtSurgeryReq.Rows(0)("DOC_NAME") & "")
                ReadData = ReadData.Replace("[Mstatus]", dtSurgeryReq.Rows(0)("MSC_DESC") & "")
                ReadData = ReadData.Replace("[Complications]", dtSurgeryReq.Rows(0)("MAJOR_COMPLICTN") & "")

                Dim SurgeryDate As String = ""
                ' BKD_DATE is formatted only when present, so a missing booking date prints blank.
                If Not IsDBNull(dtSurgeryReq.Rows(0)("BKD_DATE")) Then
                    SurgeryDate = genFun.GetDateString(dtSurgeryReq.Rows(0)("BKD_DATE"), "dd/MM/yyyy")
                End If
                ReadData = ReadData.Replace("[SurgeryDate]", SurgeryDate)

                Dim dtpatientadmissionHistory As New DataTable
                Dim strpatienttype As String = ""
                ' PAT_TYPE "O" maps to OP and anything else to IP. That label and the row's IP_NO
                ' select the admission history, whose first AHN_COST fills [Cost].
                If dtSurgeryReq.Rows(0)("PAT_TYPE") & "" = "O" Then
                    strpatienttype = "OP"
                Else
                    strpatienttype = "IP"
                End If
                dtpatientadmissionHistory = OpConsultBLL.GetAdmissionHistory(Request("Pt_No"), dtSurgeryReq.Rows(0)("IP_NO").ToString(), strpatienttype)
                If dtpatientadmissionHistory.Rows.Count > 0 Then
                    ReadData = ReadData.Replace("[Cost]", dtpatientadmissionHistory.Rows(0)("AHN_COST") & "")
                Else
                    ReadData = ReadData.Replace("[Cost]", "")
                End If

            End If

            Dim dtSurgery As New DataTable
            Dim strSurgery As String = ""
            ' Surgery names come from a separate query with the same four keys and run even when
            ' no details row was found. They are joined with commas in row order: rows X and Y
            ' give "X,Y", and no rows leave [Surgery] empty.
            dtSurgery = SurgeryBLL.GetSurgeryDescription(Request("PT_NO"), _date, Request("docode"), Request("TbSlno"))
            If dtSurgery.Rows.Count > 0 Then
                For Each row As DataRow In dtSurgery.Rows
                    If strSurgery <> "" Then
                        strSurgery += ","
                    End If
                    strSurgery &= row("SRC_DESC")
                Next
            End If

            ReadData = ReadData.Replace("[Surgery]", strSurgery)

            PrintAreaDiv.InnerHtml = ReadData

            If bPDFFormat = "Y" Then
                Dim oPdf As PDFGenerator
                oPdf = New PDFGenerator
                oPdf.SourceHtmlString = ReadData
                Dim sFileName As String

                ' No separator is placed before the patient number, so patient 1234 gives
                ' SurgeryDeclarationForm1234.pdf.
                sFileName = "SurgeryDeclarationForm" + Request("pt_no") + ".pdf"
                oPdf.GenerateAndDownloadPdf(sFileName, False, False)
                Dim errMsg As String
                errMsg = oPdf.ErrorString
                ' As in the other form, a non-blank ErrorString is logged and then thrown into the
                ' outer Catch, which logs it again.
                If Trim(errMsg).Length > 0 Then
                    genFun.AddToLogFile("SurgeryDeclarationForm:" + errMsg, Nothing, "", "")

                    Throw New Exception(errMsg)
                End If
            End If
        Catch ex As Exception
            genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Tests whether a byte array decodes as an image by loading it through System.Drawing from a
    ''' memory stream. An ArgumentException is logged and gives False; this includes the
    ''' ArgumentNullException that MemoryStream raises for Nothing. Any other exception type reaches
    ''' the caller. The decoded image is not kept.
    ''' </summary>
    Public Shared Function IsValidImage(ByVal bytes() As Byte) As Boolean
        Dim genFun As New GenFunction
        Try

            Using ms = New MemoryStream(bytes)
                System.Drawing.Image.FromStream(ms)
            End Using
        Catch ex As ArgumentException
            genFun.AddToLogFile("Method Name : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception Name: " + ex.Message + " Exception Source : " + ex.Source, Nothing, "", "")
            Return False
        End Try
        Return True
    End Function
End Class
