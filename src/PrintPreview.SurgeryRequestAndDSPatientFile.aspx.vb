Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Configuration
Imports System.Web.UI
Imports System.Globalization
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Drawing.Drawing2D
Imports Cylaza.Mediware.PdfGenerator

Partial Class EMR_PrintPreview
    Inherits System.Web.UI.Page

#Region "PrintFunction"

#Region "SaveHtml"
    ''' <summary>
    ''' Builds the surgery request printout. It reads the SurgeryRequestReport.html template and
    ''' replaces its bracketed placeholders with patient, doctor, diagnosis, allergy and
    ''' surgery-request data. The finished HTML is put into PrintAreaDiv only as the last step of
    ''' the Try block, so any exception before then leaves the print area unset and only writes a
    ''' log entry.
    ''' </summary>
    Private Sub SurgeryRequestPrint()
        Dim recPatient As New DataTable
        Dim oPatient As New PatientBLL

        Dim newFile As String = ""
        Dim recDoctor As New DataTable
        Dim strPatientName As String = ""
        Dim oDoct As New DoctorBLL
        Dim oGenFunc As New GenFunction
        Dim oSR As New SurgeryRequestBLL
        Dim recSR As DataTable
        Dim objIns As New InsuranceBLL
        Dim oHospital As New HospitalBLL
        Try
            spTitle.InnerText = "SURGERY REQUEST REPORT"
            Dim strPT_No As String = Request("pt_no")


            ' Server.MapPath("~") gives the physical root of the application, and the templates
            ' are kept in its html subfolder.
            Dim appPath As String = Server.MapPath("~") + "\html\"
            Dim fileName As FileInfo = New FileInfo(appPath + "SurgeryRequestReport.html")
            Dim file1 As StreamReader
            file1 = fileName.OpenText()
            ' HtmlDecode turns any HTML entities in the template text back into characters before
            ' the placeholders are searched for and replaced.
            newFile = Server.HtmlDecode(file1.ReadToEnd())
            file1.Close()
            ' Only the first returned row is used for the patient fields below.
            recPatient = oPatient.GetPatientById(Request("PT_NO"), "", "", "", "")
            ' DoCode must be present in the request, even if empty, because Length is read without
            ' a null check. When it is empty, recDoctor stays the new empty table, and the doctor
            ' placeholders are blanked further down.
            If Request("DoCode").Length > 0 Then


                ' Single quotes are doubled so the code stays inside the quoted literal of the
                ' filter. For example, AB'1 becomes AB''1.
                recDoctor = oDoct.GetDatatable("A.DO_CODE = '" & Request("DoCode").Replace("'", "''") & "'", "", "", "")
            End If
            ' When no patient row is found, every patient placeholder, including [UserName], stays
            ' in the output as literal text. The diagnosis, allergy and surgery sections below
            ' still run.
            If recPatient.Rows.Count > 0 Then
                oGenFunc.HospitalInformation(newFile, "")

                newFile = newFile.Replace("[PatientID]", recPatient.Rows(0)("PT_NO"))
                ' ProperCase capitalises the first letter of each word. For example, "JOHN SMITH"
                ' becomes "John Smith".
                newFile = newFile.Replace("[PatientName]", StrConv(recPatient.Rows(0)("PTC_PTNAME"), VbStrConv.ProperCase))
                ' The comma is added only when both address parts are non-null. Otherwise ToString
                ' turns the DBNull part into "", so the other part appears alone with no
                ' separator.
                If Not IsDBNull(recPatient.Rows(0)("PTC_LOADD1")) And Not IsDBNull(recPatient.Rows(0)("PTC_LOADD2")) Then
                    newFile = newFile.Replace("[Address1]", recPatient.Rows(0)("PTC_LOADD1").ToString + "," + recPatient.Rows(0)("PTC_LOADD2").ToString)
                Else
                    newFile = newFile.Replace("[Address1]", recPatient.Rows(0)("PTC_LOADD1").ToString + recPatient.Rows(0)("PTC_LOADD2").ToString)
                End If
                ' The second address line follows the same comma rule, using parts 3 and 4.
                If Not IsDBNull(recPatient.Rows(0)("PTC_LOADD3")) And Not IsDBNull(recPatient.Rows(0)("PTC_LOADD4")) Then
                    newFile = newFile.Replace("[Address2]", recPatient.Rows(0)("PTC_LOADD3").ToString + "," + recPatient.Rows(0)("PTC_LOADD4").ToString)
                Else
                    newFile = newFile.Replace("[Address2]", recPatient.Rows(0)("PTC_LOADD3").ToString + recPatient.Rows(0)("PTC_LOADD4").ToString)
                End If
                newFile = newFile.Replace("[Sex]", GetGender(recPatient.Rows(0)("PTC_SEX")))
                If Not IsDBNull(recPatient.Rows(0)("PtAge")) Then
                    newFile = newFile.Replace("[Age]", recPatient.Rows(0)("PtAge"))
                Else
                    newFile = newFile.Replace("[Age]", "")
                End If
                If IsDBNull(recPatient.Rows(0)("PTD_DOB")) Then
                    newFile = newFile.Replace("[DOB]", "")
                Else
                    ' The date is formatted with the invariant culture, so the order is always
                    ' day/month/year whatever the server locale. For example, 5 March 1980 becomes
                    ' "05/03/1980".
                    newFile = newFile.Replace("[DOB]", CDate(recPatient.Rows(0)("PTD_DOB")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))
                End If


                newFile = newFile.Replace("[Home]", recPatient.Rows(0)("PTC_LOPHONE").ToString)
                newFile = newFile.Replace("[Work]", recPatient.Rows(0)("PT_NO"))
                newFile = newFile.Replace("[Email]", recPatient.Rows(0)("PTC_EMAIL").ToString)
                newFile = newFile.Replace("[Mobile]", recPatient.Rows(0)("PTC_MOBILE").ToString)
                ' If no doctor row came back, the three doctor placeholders are replaced with
                ' empty strings so the brackets do not show on the printout.
                If recDoctor.Rows.Count > 0 Then

                    newFile = newFile.Replace("[DoctorName]", recDoctor.Rows(0)("DocName").ToString)
                    newFile = newFile.Replace("[DocQualification]", recDoctor.Rows(0)("DocQualification").ToString)
                    newFile = newFile.Replace("[Speciality]", recDoctor.Rows(0)("DocSpeciality").ToString)
                Else
                    newFile = newFile.Replace("[DoctorName]", "")
                    newFile = newFile.Replace("[DocQualification]", "")
                    newFile = newFile.Replace("[Speciality]", "")
                End If
                newFile = newFile.Replace("[SourceOfInromation]", recPatient.Rows(0)("SOURCEOFINFORMATION").ToString)
                newFile = newFile.Replace("[Nationality]", recPatient.Rows(0)("PTC_NATIONALITY").ToString)
                newFile = newFile.Replace("[Religion]", recPatient.Rows(0)("RELIGION").ToString)
                newFile = newFile.Replace("[Occupation]", recPatient.Rows(0)("OCCUPATION").ToString)
                newFile = newFile.Replace("[MStatus]", recPatient.Rows(0)("MARRITALSTATUS").ToString)
                newFile = newFile.Replace("[NextKin]", recPatient.Rows(0)("NEXTOFKIN").ToString)
                newFile = newFile.Replace("[Relation]", recPatient.Rows(0)("KINRELATION").ToString)
                ' The print date uses the server clock in 12-hour form with AM/PM. For example,
                ' 14:05:09 becomes "02:05:09 PM".
                newFile = newFile.Replace("[PrintDate]", Date.Now.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture))

                Dim strRegDate As String
                ' A null registration date prints as blank instead of failing in CDate.
                If IsDBNull(recPatient.Rows(0)("PTD_DATE")) Then
                    strRegDate = ""
                Else
                    strRegDate = CDate(recPatient.Rows(0)("PTD_DATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                End If
                newFile = newFile.Replace("[RegDate]", strRegDate)
                newFile = newFile.Replace("[UserName]", StrConv(Session("UserName"), VbStrConv.ProperCase))
            End If

            'Diagnosis
            Dim sw As New StringWriter()
            Dim htmlTW As New HtmlTextWriter(sw)
            Dim stroutAuth As String = ""
            ' [InsuranceProvider] is always blanked.
            newFile = newFile.Replace("[InsuranceProvider]", "")
            Dim stbDiagnosis As New StringBuilder

            Dim isSecondaryShown As Boolean = False
            Dim isSdxExist As Boolean = False

            ' SrSlno is optional. The IsNothing check comes before Length so that a missing
            ' parameter does not throw. When it is absent, the diagnosis lookup gets empty strings
            ' for both arguments. recPatient is reused here to hold the diagnosis rows.
            If Not IsNothing(Request("SrSlno")) AndAlso Request("SrSlno").Length > 0 Then

                recPatient = oSR.GetSurgeryDiagnosis(Request("SrSlno"), Request("srCode"))
            Else
                recPatient = oSR.GetSurgeryDiagnosis("", "")
            End If
            ' The table opener and the Diagnosis heading are written only when there are rows.
            ' Otherwise [Diagnosis] becomes an empty string.
            If recPatient.Rows.Count > 0 Then
                stbDiagnosis.AppendLine(" <table class='TableData' style='width:100%;border-top: 1px solid black;    margin-left: -3px;'>")
                stbDiagnosis.AppendLine("<tr><td  colspan='2' style='color: #0063C6 ; height: 25px; margin-bottom: 5px;font-weight: bold;'>Diagnosis</td></tr>")
            End If
            ' Select with an empty filter returns all rows, sorted ascending by SDN_PRIMARY. This
            ' puts rows with value 1 (principal) before rows with value 2 (secondary).
            For Each oRow As DataRow In recPatient.Select("", "SDN_PRIMARY")

                stbDiagnosis.AppendLine("    <tr>")
                ' isSecondaryShown makes the "Secondary Diagnosis" label appear only on the first
                ' secondary row. For example, the values 1, 2, 2 are labelled Principal, Secondary
                ' and blank. Every row with value 1 gets the Principal label, and any other value
                ' gets a blank cell.
                If oRow("SDN_PRIMARY") = 2 And isSecondaryShown = False Then
                    isSecondaryShown = True
                    stbDiagnosis.AppendLine("   <td style='width:15%;' >Secondary Diagnosis </td>")
                ElseIf oRow("SDN_PRIMARY") = 1 Then
                    stbDiagnosis.AppendLine("   <td>Principal Diagnosis </td>")
                Else
                    stbDiagnosis.AppendLine("   <td>&nbsp;</td>")
                End If
                ' Rows with SDN_REPORT equal to 1 have their code cell prefixed with "? ".
                If oRow("SDN_REPORT") = 1 Then
                    stbDiagnosis.AppendLine("<td>? ")
                Else
                    stbDiagnosis.AppendLine("<td> ")
                End If
                ' Each row ends with the code in bold, a dash, and then the description.
                stbDiagnosis.AppendLine("<b>" & oRow("IC_CODE") & "</b> - " & oRow("ICC_DESC") & "</td></tr>")

            Next
            If recPatient.Rows.Count > 0 Then
                stbDiagnosis.AppendLine("</table>")

            End If
            newFile = newFile.Replace("[Diagnosis]", stbDiagnosis.ToString)

            'Allergy
            Dim oAlgy As New AllergiesBLL
            Dim dtOtherAll As New DataTable
            ' The same StringBuilder is cleared and reused for the allergy HTML.
            stbDiagnosis.Clear()
            ' Rows fetched with "D" are listed under "Allergic to" using GenericName and
            ' MedicineItem. Rows fetched with "X" are listed under "Other Allergies" using
            ' ALGYTYPE and OtherAllergy. Each list gets its own table, written only when it has
            ' rows.
            recPatient = oAlgy.RetrieveAsDt(Request("PT_NO"), 50, "D")
            dtOtherAll = oAlgy.RetrieveAsDt(Request("PT_NO"), 50, "X")
            Dim sNo As Integer


            If recPatient.Rows.Count > 0 Then
                stbDiagnosis.AppendLine(" <table class='TableData' style='width:100%;border-top: 1px solid black;    margin-left: -3px;'>")
            End If
            ' Numbering starts at 1 and is reset again before the second list.
            sNo = 1
            If recPatient.Rows.Count > 0 Then
                stbDiagnosis.AppendLine("    <tr>")
                stbDiagnosis.AppendLine("   <td  style='color: red; height: 25px; margin-bottom: 5px;font-weight: bold;'>Allergic to</td>")
                stbDiagnosis.AppendLine("   </tr>")
            End If
            For Each oRow As DataRow In recPatient.Rows
                stbDiagnosis.AppendLine("    <tr>")

                ' The medicine item is added in parentheses only when it is not null, and the
                ' whole text is then proper-cased. For example, "PARACETAMOL" with "PANADOL"
                ' becomes "1. Paracetamol (Panadol) ".
                stbDiagnosis.AppendLine("   <td>" & sNo & ". " & StrConv(oRow("GenericName") & IIf(IsDBNull(oRow("MedicineItem")), "", " (" & oRow("MedicineItem") & ") "), VbStrConv.ProperCase) & "</td>")
                stbDiagnosis.AppendLine("   </tr>")
                sNo += 1
            Next
            If recPatient.Rows.Count > 0 Then
                stbDiagnosis.AppendLine(" </table>")
            End If
            If dtOtherAll.Rows.Count > 0 Then
                stbDiagnosis.AppendLine(" <table class='TableData' style='width:100%;'>")
            End If
            sNo = 1
            If dtOtherAll.Rows.Count > 0 Then
                stbDiagnosis.AppendLine("    <tr>")
                stbDiagnosis.AppendLine("   <td  class='PrintSubTitle'>Other Allergies</td>")
                stbDiagnosis.AppendLine("   </tr>")
            End If
            For Each oRow As DataRow In dtOtherAll.Rows
                stbDiagnosis.AppendLine("    <tr>")

                ' Each other allergy prints as its type followed by the detail in parentheses,
                ' proper-cased and numbered from 1.
                stbDiagnosis.AppendLine("   <td>" & sNo & ". " & StrConv(oRow("ALGYTYPE") & " (" & oRow("OtherAllergy") & ") ", VbStrConv.ProperCase) & "</td>")
                stbDiagnosis.AppendLine("   </tr>")
                sNo += 1
            Next
            If dtOtherAll.Rows.Count > 0 Then
                stbDiagnosis.AppendLine(" </table>")
            End If
            ' If both allergy tables are empty, [Allergies] is replaced with an empty string.
            newFile = newFile.Replace("[Allergies]", stbDiagnosis.ToString)
            'SurgInfo

            Dim recDesk As New DataTable
            ' Every section below reads only the first row of the request details. Each
            ' placeholder becomes an empty string when there are no rows.
            recDesk = oSR.GetSurgeryRequestDetails(Request("SrSlno"))
            Dim stbResult As String = ""
            stbResult = ""
            ' The header row shows the request date with seconds and AM/PM next to the requesting
            ' surgeon.
            If recDesk.Rows.Count > 0 Then
                stbResult = "<table width='100%' border='0' rules='all' cellpadding='0' cellspacing='0' style='margin-top:8px;margin-left:0px;'> "
                stbResult = stbResult & "<tr style='width:100%'>"
                stbResult = stbResult & "<td style='text-align:center;width:50%'>Date:"
                stbResult = stbResult & oGenFunc.GetDateString(CDate(recDesk.Rows(0)("ReqDate")), "dd/MM/yyyy hh:mm:ss tt")
                stbResult = stbResult & "</td>"
                stbResult = stbResult & "<td style='text-align:center;width:50%'>Surgeon:"
                stbResult = stbResult & recDesk.Rows(0)("ReqDoc")
                stbResult = stbResult & "</td>"
                stbResult = stbResult & "</tr>"
                stbResult = stbResult & "</table>"
            End If
            newFile = newFile.Replace("[SurgInfo]", stbResult)

            'Procedure
            stbResult = ""
            If recDesk.Rows.Count > 0 Then
                stbResult = "<table width='100%' border='0' rules='all' cellpadding='0' cellspacing='0' style='margin-top:8px;margin-left:0px;margin-left: -3px;    border-top: 1px solid black;'> "
                stbResult = stbResult & "<tr><td style='text-align:left;height: 70px;vertical-align: top;    padding-top: 5px;'>Procedure to be performed:(Please include site of surgery e.g. left or right arm/leg)"
                stbResult = stbResult & "<br />"
                ' Free-text fields are HTML-encoded so characters such as < and & show as text
                ' instead of being read as markup.
                stbResult = stbResult & Server.HtmlEncode(recDesk.Rows(0)("SurgDesc").ToString())
                stbResult = stbResult & "</td>"
                stbResult = stbResult & "</tr>"
                stbResult = stbResult & "</table>"
            End If
            newFile = newFile.Replace("[Procedure]", stbResult)

            'DateOfPro
            stbResult = ""

            If recDesk.Rows.Count > 0 Then
                stbResult = "<table width='100%' border='0' rules='all' cellpadding='0' cellspacing='0' style='margin-top:8px;margin-left:0px;margin-left: -3px;    border-top: 1px solid black;' > "
                stbResult = stbResult & "<tr>"
                stbResult = stbResult & "<td style='text-align:left;height: 20px;vertical-align: top;    padding-top: 5px;'>" & "<b>" & "Date of Procedure:" & "</b>"

                ' A null scheduled date prints "Non-Confirmed". The same SchDate value supplies
                ' both the date here and the time in the next section.
                stbResult = stbResult & If(IsDBNull(recDesk.Rows(0)("SchDate")), "Non-Confirmed", oGenFunc.GetDateString(CDate(recDesk.Rows(0)("SchDate")), "dd/MM/yyyy"))
                stbResult = stbResult & "</td>"
                stbResult = stbResult & "</tr>"
                stbResult = stbResult & "</table>"
            End If
            newFile = newFile.Replace("[ProDate]", stbResult)

            'TimeOfProcedure
            stbResult = ""


            If recDesk.Rows.Count > 0 Then
                stbResult = "<table width='100%' border='0' rules='all' cellpadding='0' cellspacing='0' style='margin-top:8px;margin-left:0px; margin-left: -3px;    border-top: 1px solid black;' > "
                stbResult = stbResult & "<tr>"
                stbResult = stbResult & "<td style='text-align:left;height: 20px;vertical-align: top;    padding-top: 5px;'>" & "<b>" & "Time of Procedure:" & "</b>"
                ' Only the time part of SchDate is shown here, in 12-hour form. For example, 09:30
                ' becomes "09:30:00 AM".
                stbResult = stbResult & If(IsDBNull(recDesk.Rows(0)("SchDate")), "Non-Confirmed", oGenFunc.GetDateString(CDate(recDesk.Rows(0)("SchDate")), "hh:mm:ss tt"))
                stbResult = stbResult & "</td>"
                stbResult = stbResult & "</tr>"
                stbResult = stbResult & "</table>"
            End If
            newFile = newFile.Replace("[ProTime]", stbResult)

            'Duration
            stbResult = ""

            If recDesk.Rows.Count > 0 Then
                stbResult = "<table width='100%' border='0' rules='all' cellpadding='0' cellspacing='0' style='margin-top:8px;margin-left:0px; margin-left: -3px;    border-top: 1px solid black;' > "
                stbResult = stbResult & "<tr>"
                stbResult = stbResult & "<td style='text-align:left;height: 20px;vertical-align: top;    padding-top: 5px;'>" & "<b>" & "Duration of procedure:" & "</b>"

                ' The duration is followed directly by "Hrs" with no space, so a value of 2 prints
                ' as "2Hrs".
                stbResult = stbResult & recDesk.Rows(0)("SurgDuration") & "Hrs"
                stbResult = stbResult & "</td>"
                stbResult = stbResult & "</tr>"
                stbResult = stbResult & "</table>"
            End If
            newFile = newFile.Replace("[Duration]", stbResult)


            'Anesthesia Required:
            stbResult = ""


            If recDesk.Rows.Count > 0 Then
                stbResult = "<table width='100%' border='0' rules='all' cellpadding='0' cellspacing='0' style='margin-top:8px;margin-left:0px;margin-left: -3px;    border-top: 1px solid black;' > "
                stbResult = stbResult & "<tr>"
                stbResult = stbResult & "<td style='text-align:left;height: 70px;vertical-align: top;    padding-top: 5px;'>" & "<b>" & "Anesthesia Required:" & "</b>"
                stbResult = stbResult & Server.HtmlEncode(recDesk.Rows(0)("AncDesc").ToString())
                stbResult = stbResult & "</td>"
                stbResult = stbResult & "</tr>"
                stbResult = stbResult & "</table>"
            End If
            newFile = newFile.Replace("[Anesthesia]", stbResult)

            'Special Request
            stbResult = ""


            ' AndAlso makes sure the row exists before the remarks column is read. The Special
            ' Requests table is written only when the remarks are not null.
            If recDesk.Rows.Count > 0 AndAlso Not IsDBNull(recDesk.Rows(0)("SRC_REMARKS")) Then
                stbResult = "<table width='100%' border='0' rules='all' cellpadding='0' cellspacing='0' style='margin-top:8px;margin-left:0px;margin-left: -3px;    border-top: 1px solid black;'> "
                stbResult = stbResult & "<tr>"
                stbResult = stbResult & "<td style='text-align:left;height: 70px;vertical-align: top;    padding-top: 5px;'>" & "<b>" & "Special Requests: (Instruments,implants,blood,etc.)" & "</b>"
                stbResult = stbResult & "</td>"
                stbResult = stbResult & "</tr>"
                stbResult = stbResult & "<tr>"
                stbResult = stbResult & "<td>"
                stbResult = stbResult & Server.HtmlEncode(recDesk.Rows(0)("SRC_REMARKS").ToString())
                stbResult = stbResult & "</td>"
                stbResult = stbResult & "</tr>"
                stbResult = stbResult & "</table>"
            End If
            newFile = newFile.Replace("[Special]", stbResult)

            'Payment
            stbResult = ""


            ' The Payment Type block is skipped, leaving an empty placeholder, when SPC_DESC is
            ' null.
            If recDesk.Rows.Count > 0 AndAlso Not IsDBNull(recDesk.Rows(0)("SPC_DESC")) Then
                stbResult = "<table width='100%' border='0' rules='all' cellpadding='0' cellspacing='0' style='margin-top:8px;margin-left:0px;margin-left: -3px;    border-top: 1px solid black;'> "
                stbResult = stbResult & "<tr>"
                stbResult = stbResult & "<td style='text-align:left;height: 70px;vertical-align: top;    padding-top: 5px;'>" & "<b>" & "Payment Type:" & "</b>"
                stbResult = stbResult & recDesk.Rows(0)("SPC_DESC")
                stbResult = stbResult & "</td>"
                stbResult = stbResult & "</tr>"
                stbResult = stbResult & "</table>"
            End If
            newFile = newFile.Replace("[Payment]", stbResult)
            ' The print area is filled only after every placeholder has been replaced.
            PrintAreaDiv.InnerHtml = newFile

        Catch ex As Exception
            ' The log entry records the name of the current method, found by reflection, along
            ' with the exception message and the raw request URL.
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' When textselectable is set, the class selectdashBoard is added to each bare "&lt;div&gt;"
    ''' tag. Tags that already have attributes, such as "&lt;div id='a'&gt;", do not match and are
    ''' left as they are. When textselectable is not set, the input is returned unchanged. A null
    ''' input with textselectable set throws inside Replace, which is logged, and "" is returned.
    ''' </summary>
    Public Function GetRadiologyResultHtml(ByVal input As String, Optional ByVal textselectable As Boolean = False) As String
        Dim objGen As New GenFunction
        Try
            If textselectable Then
                Return input.Replace("<div>", "<div class='selectdashBoard'>")
            Else
                Return input
            End If
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Uses the same rewrite as GetRadiologyResultHtml: when textselectable is set, bare
    ''' "&lt;div&gt;" tags get the selectdashBoard class, and otherwise the input is returned as is.
    ''' </summary>
    Public Function GetLabResultHtml(ByVal input As String, Optional ByVal textselectable As Boolean = False) As String
        Dim objGen As New GenFunction
        Try
            If textselectable Then
                Return input.Replace("<div>", "<div class='selectdashBoard'>")
            Else
                Return input
            End If
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Builds the printout of patient file images. It reads the DSPatientFile.htm template, fills
    ''' in the hospital, patient and doctor placeholders, and then replaces [Details] with one block
    ''' for each stored file whose PFILEID is in the imgCode list. Any failure along the way is
    ''' logged and PrintAreaDiv is left unset.
    ''' </summary>
    Private Sub LoadDSPatientFile()
        Dim objGen As New GenFunction
        Dim dtBinding As New DataTable

        Dim newFile As String = ""
        Dim strPatientName As String = ""
        Dim strTempName As String = ""

        Dim sb As New StringBuilder
        Try

            Me.spTitle.InnerText = "Patient Files"
            Dim appPath As String = Server.MapPath("~") + "\html\"
            Dim fileName As FileInfo = New FileInfo(appPath + "DSPatientFile.htm")
            Dim file1 As StreamReader
            file1 = fileName.OpenText()
            newFile = Server.HtmlDecode(file1.ReadToEnd())
            file1.Close()

            objGen.HospitalInformation(newFile, "")
            PatientDetails(newFile)

            Dim sw As New StringWriter
            Dim hw As New HtmlTextWriter(sw)
            Dim _oPatientFile As New PatientFileBLL
            Dim _obllDS As New DischargeSummaryBLL
            Dim strFolderPath As String
            Dim Index As Integer = 0
            Dim oPhyFile As New PhyFileBLL
            Dim objHosSett As New Cylaza.Sysatro.CAS.Core.HospitalSettingsDto
            Dim oSet As New SettingsBLL
            Dim oDoct As New DoctorDto

            Dim OCriteria As New Criteria
            Dim oDocBll As New DoctorBLL

            ' The doctor is found by DoCode. ElementAtOrDefault(0) takes the first match, or the
            ' type's default when nothing matches.
            OCriteria.Add("DoCode", "=", Request("DoCode"), "")
            oDoct = oDocBll.Retrieve(OCriteria).ElementAtOrDefault(0)
            newFile = newFile.Replace("[DoctorName]", oDoct.DocName)
            newFile = newFile.Replace("[DocQualification]", oDoct.DocQualification)
            newFile = newFile.Replace("[Speciality]", oDoct.Speciality)

            ' imgCode holds file ids separated by hyphens. For example, "12-15-20" becomes "12",
            ' "15" and "20".
            Dim aryImg() As String = Request("imgCode").Split("-"c)
            ' If the setting is missing, "DischargeSummaryFiles/" is used. If it is present but
            ' empty, files sit directly under the patient number. Otherwise a slash is added, so
            ' "PatFiles" becomes "PatFiles/".
            Dim strPatientFileFolder As String = ConfigurationManager.AppSettings("PatientFileFolder")
            If IsNothing(strPatientFileFolder) Then
                strPatientFileFolder = "DischargeSummaryFiles/"
            ElseIf String.IsNullOrEmpty(strPatientFileFolder) Then
                strPatientFileFolder = ""
            Else
                strPatientFileFolder = strPatientFileFolder + "/"
            End If
            ' For example, "PatFiles/" and patient P001 give "PatFiles/P001/".
            strFolderPath = strPatientFileFolder & Request("PT_NO") & "/"
            objHosSett = oSet.GetHospitalSettings()


            ' The patient number is trimmed before the lookup, together with the dsslno request
            ' value.
            dtBinding = _obllDS.Loadfile(Request("PT_NO").Trim(), Request("dsslno"))
            If dtBinding.Rows.Count > 0 Then
                sb.AppendLine("        <div id='DivFileList' style='width:100%;'>")

                Dim imageListWidth As String = "100%"
                ' When nRows is "2", each block takes 45% of the width, so two blocks float side
                ' by side. Any other value gives one full-width block per line.
                If Request("nRows") = "2" Then
                    imageListWidth = "45%"
                End If

                ' Each file row is checked against every requested id. Output therefore follows
                ' the order of the rows, not the order in imgCode, and an id listed twice renders
                ' its file twice. Val turns a non-numeric id into 0.
                For Each dr As DataRow In dtBinding.Select()

                    For Each value As String In aryImg
                        If dr("PFILEID") = Val(value) Then
                            sb.AppendLine(" <div id='imgFile' style='float:left;page-break-inside:avoid;margin-left:10px;width:" & imageListWidth & ";text-align:center;border: none;' >")
                            sb.AppendLine(" <input  style='margin-left:10px;' type='image' src='" & System.Web.HttpUtility.HtmlAttributeEncode(objHosSett.WebImagePath & "/" & strFolderPath & "/" & dr("FTPFILENAME")) & "' id='' />")
                            sb.AppendLine("<div style='text-align:center;white-space: normal;'><br /><b>" & Server.HtmlEncode(dr("DESCRIPTION").ToString()) & " <b />")
                            ' The document date line is added only when DOCDATE is not null.
                            If Not IsDBNull(dr("DOCDATE")) Then
                                sb.AppendLine("<br /><b>Document Date:" & objGen.GetDateString(CDate(dr("DOCDATE")), "dd/MM/yyyy") & "<b />")
                            End If
                            sb.AppendLine("</div></div>")
                        End If
                    Next
                    Index += 1
                Next
                sb.AppendLine("    </div>")
            End If
            ' When there are no file rows, [Details] becomes an empty string, but the header
            ' placeholders are still filled.
            newFile = newFile.Replace("[Details]", sb.ToString)
            PrintAreaDiv.InnerHtml = newFile
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

End Class
