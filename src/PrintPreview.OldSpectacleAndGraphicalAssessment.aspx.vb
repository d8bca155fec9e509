Imports System.Data
Imports System.Text
Imports System.IO
Imports System.Web.HttpContext
Imports System.Globalization
Imports System.Reflection
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.PdfGenerator

Partial Public Class EMR_PrintPreview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Renders the spectacle prescription for one patient, visit and doctor from a single data row
    ''' into the template and shows it in PrintAreaDiv. Outpatient calls (_pttype OP) pass eye code
    ''' 0. Other calls take EyeCode from the query string. Unlike the other print methods, patient
    ''' fields are filled from the prescription row, not by PatientDetails. Errors are logged and
    ''' swallowed.
    ''' </summary>
    Private Sub SpectacleprescriptionOld(_ptno As String, _vscslno As String, _docode As String, _pttype As String)
        Dim dtPrescriptionAdvice As New DataTable
        Dim obj As New HospitalBLL
        Dim objpt As New PatientBLL
        Dim dtData As New DataTable
        Dim strhtml As String = ""
        Dim strFile As String = ""
        Dim strcontent As String = ""
        Dim userId As String = ""
        Dim type As String = ""
        Dim _SpectacleDto As New SpectacleDto
        Dim objSpectacleBLL As New SpectacleBLL
        Dim objSettings As New SettingsBLL
        Dim dtMainData As New DataTable
        Dim stringbuilder As New StringBuilder
        Dim objGen As New GenFunction
        Try
            ' Hides the period selector on the client, since this printout has no period filter.
            RunScript("$('#divPeriod').hide();", True)
            spTitle.InnerText = ""
            Dim pth As String = Server.MapPath("~") + "\html\"
            type = Request.QueryString("type")
            strFile = "SpectaclePescriptionOld.htm"
            Dim htmlfile As New FileInfo(pth + strFile)
            Dim sr As StreamReader = htmlfile.OpenText
            strhtml = Server.HtmlDecode(sr.ReadToEnd())
            sr.Close()

            objGen.HospitalInformation(strhtml, "")

            strhtml = strhtml.Replace("[Heading]", "SPECTACLE PRESCRIPTION")
            strhtml = strhtml.Replace("[Subtitle]", "(As Per  Hospital Records)")

            Dim strPTNO As String = ""
            Dim gender As String = ""
            Dim whr As String = ""
            If _pttype = "OP" Then
                whr = "pt_no='" & _ptno & "'and do_code='" & _docode & "' and vsc_slno='" & _vscslno & "'"

                dtData = objSpectacleBLL.GetSpectaclePrescriptionforprint(_ptno, _vscslno, _docode, 0)
            Else
                ' Val gives 0 for a missing or non-numeric EyeCode, so the same lookup as the OP
                ' path is made in that case.
                Dim _EyeCode As Long = Val(Request("EyeCode"))
                dtData = objSpectacleBLL.GetSpectaclePrescriptionforprint(_ptno, _vscslno, _docode, _EyeCode)
            End If
            ' With no prescription row, every patient and lens placeholder stays as its bracketed
            ' tag in the output.
            If dtData.Rows.Count > 0 Then
                strhtml = strhtml.Replace("[PTNO]", dtData.Rows(0).Item("pt_no"))
                strhtml = strhtml.Replace("[PTNAME]", Server.HtmlEncode(dtData.Rows(0).Item("ptname").ToString))
                If Not IsDBNull(dtData.Rows(0).Item("ptn_yearage")) Then
                    strhtml = strhtml.Replace("[AGE]", dtData.Rows(0).Item("ptn_yearage") & "Y")
                Else
                    strhtml = strhtml.Replace("[AGE]", "")
                End If
                ' The code goes through GetGender, so unknown codes print as Other.
                gender = GetGender(dtData.Rows(0).Item("PTC_SEX"))
                strhtml = strhtml.Replace("[SEX]", gender)
                strhtml = strhtml.Replace("[PATSAL]", dtData.Rows(0).Item("PatSacAlias"))

                strhtml = strhtml.Replace("[DSALU]", dtData.Rows(0).Item("DocSacAlias"))

                strhtml = strhtml.Replace("[MEDICALOFFICER]", dtData.Rows(0).Item("doc_name"))
                strhtml = strhtml.Replace("[DEPARTMENT]", dtData.Rows(0).Item("department"))
                If Not IsDBNull(dtData.Rows(0).Item("ptc_mobile")) Then
                    strhtml = strhtml.Replace("[MOBILE]", Server.HtmlEncode(dtData.Rows(0).Item("ptc_mobile").ToString))
                Else
                    strhtml = strhtml.Replace("[MOBILE]", "")
                End If
                Dim address As String = ""
                If Not IsDBNull(dtData.Rows(0).Item("ptc_loadd1")) Then
                    address = dtData.Rows(0).Item("ptc_loadd1")
                End If
                If Not IsDBNull(dtData.Rows(0).Item("ptc_loadd3")) Then
                    address = address & "," & dtData.Rows(0).Item("ptc_loadd3")
                End If
                strhtml = strhtml.Replace("[ADDRESS]", Server.HtmlEncode(address))
                ' Sphere is the sign column followed by the value to two decimals: sign "+" and
                ' value 1.5 give "+1.50", and a null sign gives "1.50". A sign with a null value
                ' fails Convert.ToDecimal and ends in the Catch.
                If Not IsDBNull(dtData.Rows(0).Item("SPHRIGHT_PLUS")) Or Not IsDBNull(dtData.Rows(0).Item("SP_RIGHT_VAL")) Then
                    If Not IsDBNull(dtData.Rows(0).Item("SPHRIGHT_PLUS")) Then
                        strhtml = strhtml.Replace("[SPHDVR]", dtData.Rows(0).Item("SPHRIGHT_PLUS").ToString & Convert.ToDecimal((dtData.Rows(0).Item("SP_RIGHT_VAL"))).ToString("0.00"))
                    Else
                        strhtml = strhtml.Replace("[SPHDVR]", Convert.ToDecimal((dtData.Rows(0).Item("SP_RIGHT_VAL"))).ToString("0.00"))
                    End If
                Else
                    strhtml = strhtml.Replace("[SPHDVR]", "")
                End If


                If Not IsDBNull(dtData.Rows(0).Item("CYLRIGHT_PLUS")) Or Not IsDBNull(dtData.Rows(0).Item("CYL_RIGHT_VAL")) Then
                    If Not IsDBNull(dtData.Rows(0).Item("CYLRIGHT_PLUS")) Then
                        strhtml = strhtml.Replace("[CYLDVR]", dtData.Rows(0).Item("CYLRIGHT_PLUS").ToString & Convert.ToDecimal((dtData.Rows(0).Item("CYL_RIGHT_VAL"))).ToString("0.00"))
                    Else
                        strhtml = strhtml.Replace("[CYLDVR]", Convert.ToDecimal((dtData.Rows(0).Item("CYL_RIGHT_VAL"))).ToString("0.00"))
                    End If
                Else
                    strhtml = strhtml.Replace("[CYLDVR]", "")
                End If

                ' The axis prints only when Val reads it as above zero: 90 gives "90&#176;", which
                ' shows as 90°. A zero or null axis is blank.
                If Not IsDBNull(dtData.Rows(0).Item("CYL_RIGHT_AXIS")) AndAlso Val(dtData.Rows(0).Item("CYL_RIGHT_AXIS")) > 0 Then
                    strhtml = strhtml.Replace("[AXISDVR]", dtData.Rows(0).Item("CYL_RIGHT_AXIS") & "&#176;")
                Else
                    strhtml = strhtml.Replace("[AXISDVR]", "")
                End If

                ' Right near vision branches on the value column. The sign is prefixed as an empty
                ' string when null, and "(Add)" is written whenever the value exists.
                If Not IsDBNull(dtData.Rows(0).Item("NEAR_RIGHT_PLUS")) Or Not IsDBNull(dtData.Rows(0).Item("RIGHT_NEAR")) Then
                    If Not IsDBNull(dtData.Rows(0).Item("RIGHT_NEAR")) Then
                        strhtml = strhtml.Replace("[SPHNVR]", dtData.Rows(0).Item("NEAR_RIGHT_PLUS").ToString & Convert.ToDecimal((dtData.Rows(0).Item("RIGHT_NEAR"))).ToString("0.00"))
                        strhtml = strhtml.Replace("[SPHNVRADD]", "(Add)")
                    Else
                        strhtml = strhtml.Replace("[SPHNVR]", "")
                        strhtml = strhtml.Replace("[SPHNVRADD]", "")
                    End If
                Else
                    strhtml = strhtml.Replace("[SPHNVR]", "")
                    strhtml = strhtml.Replace("[SPHNVRADD]", "")
                End If


                ' The near-vision cylinder and axis reuse the distance cylinder columns, so
                ' [CYLNVR] and [AXISNVR] always match [CYLDVR] and [AXISDVR].
                If Not IsDBNull(dtData.Rows(0).Item("CYLRIGHT_PLUS")) Or Not IsDBNull(dtData.Rows(0).Item("CYL_RIGHT_VAL")) Then
                    If Not IsDBNull(dtData.Rows(0).Item("CYLRIGHT_PLUS")) Then
                        strhtml = strhtml.Replace("[CYLNVR]", dtData.Rows(0).Item("CYLRIGHT_PLUS").ToString & Convert.ToDecimal((dtData.Rows(0).Item("CYL_RIGHT_VAL"))).ToString("0.00"))
                    Else
                        strhtml = strhtml.Replace("[CYLNVR]", Convert.ToDecimal((dtData.Rows(0).Item("CYL_RIGHT_VAL"))).ToString("0.00"))
                    End If
                Else
                    strhtml = strhtml.Replace("[CYLNVR]", "")
                End If
                If Not IsDBNull(dtData.Rows(0).Item("CYL_RIGHT_AXIS")) AndAlso Val(dtData.Rows(0).Item("CYL_RIGHT_AXIS")) > 0 Then
                    strhtml = strhtml.Replace("[AXISNVR]", dtData.Rows(0).Item("CYL_RIGHT_AXIS") & "&#176;")
                Else
                    strhtml = strhtml.Replace("[AXISNVR]", "")
                End If
                If Not IsDBNull(dtData.Rows(0).Item("SPHLEFT_PLUS")) Or Not IsDBNull(dtData.Rows(0).Item("SP_LEFT_VAL")) Then
                    If Not IsDBNull(dtData.Rows(0).Item("SPHLEFT_PLUS")) Then
                        strhtml = strhtml.Replace("[SPHDVL]", dtData.Rows(0).Item("SPHLEFT_PLUS").ToString & Convert.ToDecimal((dtData.Rows(0).Item("SP_LEFT_VAL"))).ToString("0.00"))
                    Else
                        strhtml = strhtml.Replace("[SPHDVL]", Convert.ToDecimal((dtData.Rows(0).Item("SP_LEFT_VAL"))).ToString("0.00"))
                    End If
                Else
                    strhtml = strhtml.Replace("[SPHDVL]", "")
                End If
                If Not IsDBNull(dtData.Rows(0).Item("CYLLEFT_PLUS")) Or Not IsDBNull(dtData.Rows(0).Item("CYL_LEFT_VAL")) Then
                    If Not IsDBNull(dtData.Rows(0).Item("CYLLEFT_PLUS")) Then
                        strhtml = strhtml.Replace("[CYLDVL]", dtData.Rows(0).Item("CYLLEFT_PLUS").ToString & Convert.ToDecimal((dtData.Rows(0).Item("CYL_LEFT_VAL"))).ToString("0.00"))
                    Else
                        strhtml = strhtml.Replace("[CYLDVL]", Convert.ToDecimal((dtData.Rows(0).Item("CYL_LEFT_VAL"))).ToString("0.00"))
                    End If
                Else
                    strhtml = strhtml.Replace("[CYLDVL]", "")
                End If
                If Not IsDBNull(dtData.Rows(0).Item("CYL_LEFT_AXIS")) AndAlso Val(dtData.Rows(0).Item("CYL_LEFT_AXIS")) > 0 Then
                    strhtml = strhtml.Replace("[AXISDVL]", dtData.Rows(0).Item("CYL_LEFT_AXIS") & "&#176;")
                Else
                    strhtml = strhtml.Replace("[AXISDVL]", "")
                End If
                ' Left near vision branches on the sign column instead. With a sign the value gets
                ' "(Add)". Without one the bare value prints and no "(Add)" is shown.
                If Not IsDBNull(dtData.Rows(0).Item("NEAR_LEFT_PLUS")) Or Not IsDBNull(dtData.Rows(0).Item("LEFT_NEAR")) Then
                    If Not IsDBNull(dtData.Rows(0).Item("NEAR_LEFT_PLUS")) Then
                        strhtml = strhtml.Replace("[SPHNVL]", dtData.Rows(0).Item("NEAR_LEFT_PLUS") & Convert.ToDecimal((dtData.Rows(0).Item("LEFT_NEAR"))).ToString("0.00"))
                        strhtml = strhtml.Replace("[SPHNVLADD]", "(Add)")
                    Else
                        strhtml = strhtml.Replace("[SPHNVL]", Convert.ToDecimal((dtData.Rows(0).Item("LEFT_NEAR"))).ToString("0.00"))
                        strhtml = strhtml.Replace("[SPHNVLADD]", "")
                    End If
                Else
                    strhtml = strhtml.Replace("[SPHNVL]", "")
                    strhtml = strhtml.Replace("[SPHNVLADD]", "")
                End If


                ' As on the right side, the left near cylinder and axis repeat the distance
                ' values.
                If Not IsDBNull(dtData.Rows(0).Item("CYLLEFT_PLUS")) Or Not IsDBNull(dtData.Rows(0).Item("CYL_LEFT_VAL")) Then
                    If Not IsDBNull(dtData.Rows(0).Item("CYLLEFT_PLUS")) Then
                        strhtml = strhtml.Replace("[CYLNVL]", dtData.Rows(0).Item("CYLLEFT_PLUS").ToString & Convert.ToDecimal((dtData.Rows(0).Item("CYL_LEFT_VAL"))).ToString("0.00"))
                    Else
                        strhtml = strhtml.Replace("[CYLNVL]", Convert.ToDecimal((dtData.Rows(0).Item("CYL_LEFT_VAL"))).ToString("0.00"))
                    End If
                Else
                    strhtml = strhtml.Replace("[CYLNVL]", "")
                End If
                If Not IsDBNull(dtData.Rows(0).Item("CYL_LEFT_AXIS")) AndAlso Val(dtData.Rows(0).Item("CYL_LEFT_AXIS")) > 0 Then
                    strhtml = strhtml.Replace("[AXISNVL]", dtData.Rows(0).Item("CYL_LEFT_AXIS") & "&#176;")
                Else
                    strhtml = strhtml.Replace("[AXISNVL]", "")
                End If
                ' Free-text fields are HTML-encoded so stored text cannot alter the printed
                ' markup.
                If Not IsDBNull(dtData.Rows(0).Item("ANT_LEFT_REMARK")) Then
                    strhtml = strhtml.Replace("[LEFTEYEREMARKS]", Server.HtmlEncode(dtData.Rows(0).Item("ANT_LEFT_REMARK").ToString))
                Else
                    strhtml = strhtml.Replace("[LEFTEYEREMARKS]", "")
                End If

                If Not IsDBNull(dtData.Rows(0).Item("ANT_RIGHT_REMARK")) Then
                    strhtml = strhtml.Replace("[RIGHTEYEREMARKS]", Server.HtmlEncode(dtData.Rows(0).Item("ANT_RIGHT_REMARK").ToString))
                Else
                    strhtml = strhtml.Replace("[RIGHTEYEREMARKS]", "")
                End If

                If Not IsDBNull(dtData.Rows(0).Item("eec_IncreaseFact")) Then
                    strhtml = strhtml.Replace("[INCFACT]", Server.HtmlEncode(dtData.Rows(0).Item("eec_IncreaseFact").ToString))
                Else
                    strhtml = strhtml.Replace("[INCFACT]", "")
                End If
                If Not IsDBNull(dtData.Rows(0).Item("eec_Bifocals")) Then
                    strhtml = strhtml.Replace("[BIFOCALS]", Server.HtmlEncode(dtData.Rows(0).Item("eec_Bifocals").ToString))
                Else
                    strhtml = strhtml.Replace("[BIFOCALS]", "")
                End If
                If Not IsDBNull(dtData.Rows(0).Item("eec_ipd")) Then
                    ' The interpupillary distance gets an mm suffix, so 62 prints as "62mm".
                    strhtml = strhtml.Replace("[IPD]", dtData.Rows(0).Item("eec_ipd") & "mm")
                Else
                    strhtml = strhtml.Replace("[IPD]", "")
                End If
                If Not IsDBNull(dtData.Rows(0).Item("eec_Tint")) Then
                    strhtml = strhtml.Replace("[TINT]", Server.HtmlEncode(dtData.Rows(0).Item("eec_Tint").ToString))
                Else
                    strhtml = strhtml.Replace("[TINT]", "")
                End If
                If Not IsDBNull(dtData.Rows(0).Item("eec_Advice")) Then
                    strhtml = strhtml.Replace("[ADVICE]", Server.HtmlEncode(dtData.Rows(0).Item("eec_Advice").ToString))
                Else
                    strhtml = strhtml.Replace("[ADVICE]", "")
                End If
                If Not IsDBNull(dtData.Rows(0).Item("eec_nvlVision")) Then
                    strhtml = strhtml.Replace("[VISIONNVL]", Server.HtmlEncode(dtData.Rows(0).Item("eec_nvlVision").ToString))
                Else
                    strhtml = strhtml.Replace("[VISIONNVL]", "")
                End If
                If Not IsDBNull(dtData.Rows(0).Item("eec_dvlVision")) Then
                    strhtml = strhtml.Replace("[VISIONDVL]", Server.HtmlEncode(dtData.Rows(0).Item("eec_dvlVision").ToString))
                Else
                    strhtml = strhtml.Replace("[VISIONDVL]", "")
                End If
                If Not IsDBNull(dtData.Rows(0).Item("eec_dvrVision")) Then
                    strhtml = strhtml.Replace("[VISIONDVR]", Server.HtmlEncode(dtData.Rows(0).Item("eec_dvrVision").ToString))
                Else
                    strhtml = strhtml.Replace("[VISIONDVR]", "")
                End If
                If Not IsDBNull(dtData.Rows(0).Item("eec_nvrVision")) Then
                    strhtml = strhtml.Replace("[VISIONNVR]", Server.HtmlEncode(dtData.Rows(0).Item("eec_nvrVision").ToString))
                Else
                    strhtml = strhtml.Replace("[VISIONNVR]", "")
                End If
                ' The print time uses the invariant culture so the AM/PM marker does not depend on
                ' the server's regional settings.
                strhtml = strhtml.Replace("[PrintDate]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture))
                If Not IsDBNull(dtData.Rows(0).Item("UserName")) Then
                    strhtml = strhtml.Replace("[UserName]", StrConv(dtData.Rows(0).Item("UserName"), VbStrConv.ProperCase))
                Else
                    strhtml = strhtml.Replace("[UserName]", "")
                End If
                If Not IsDBNull(dtData.Rows(0).Item("Usc_Name")) Then
                    ' Usc_Name fills the first-entry user, while UserName above is shown in proper
                    ' case.
                    strhtml = strhtml.Replace("[FirstEntryUserName]", dtData.Rows(0).Item("Usc_Name"))
                Else
                    strhtml = strhtml.Replace("[FirstEntryUserName]", "")
                End If


            End If
            ' This runs even when no row was found, showing the template with its tags unreplaced.
            PrintAreaDiv.InnerHtml = strhtml

        Catch ex As Exception
            objGen.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a page of saved patient images with their descriptions, inside the template filled
    ''' with hospital and patient details. It shows the page in PrintAreaDiv and, on request,
    ''' downloads it as a PDF. Errors are logged by the Catch and not rethrown.
    ''' </summary>
    Public Sub GraphicalAssessment()
        Dim objGen As New GenFunction
        Try
            Dim dtData As New DataTable
            Dim obj As New OpConsultBLL
            Dim objhos As New HospitalSettingsDto
            Dim objSettings As New SettingsBLL
            Dim dataString As String = ""
            Dim strhtml As String = ""
            spTitle.InnerText = "Graphical "
            Dim pth As String = Server.MapPath("~") + "\html\"
            Dim htmlfile As New FileInfo(pth + "GraphicalAssessment.html")
            Dim sr As StreamReader = htmlfile.OpenText
            strhtml = Server.HtmlDecode(sr.ReadToEnd())
            sr.Close()
            objGen.HospitalInformation(strhtml, "")
            PatientDetails(strhtml)
            ' The hospital settings supply WebImagePath, the base of every image URL built below.
            objhos = objSettings.GetHospitalSettings()
            dtData = obj.GetSavedPatientImages(Request("Pt_No"), Request("VisitNo"), Request("IPNo"), Request("DoCode"), 0)
            If dtData.Rows.Count > 0 Then
                For Each dr As DataRow In dtData.Rows
                    ' Each image URL is the base path, the patient number, Phy_DESC and the file
                    ' name, joined by slashes. Each segment is HTML-encoded for the attribute.
                    dataString = dataString & "<img src='" & objhos.WebImagePath & "/" & Server.HtmlEncode(Request("Pt_no")) & "/" & Server.HtmlEncode(dr("Phy_DESC").ToString()) & "/" & Server.HtmlEncode(dr("FILENAME").ToString()) & "' /><br />"
                    ' Each image is followed by its encoded description and spacing breaks. With
                    ' no rows [Details] becomes empty.
                    dataString = dataString & "<div>" & Server.HtmlEncode(dr("Description").ToString()) & "</div><br /><br />"
                Next
            End If
            Dim IsPdf As String = "N"

            ' A PDF is produced when the template carries PDFFORMAT past its first character or
            ' the query string has PrintPDF=Y.
            If strhtml.IndexOf("PDFFORMAT") > 0 Or Request("PrintPDF") = "Y" Then
                IsPdf = "Y"
            End If
            strhtml = strhtml.Replace("[Details]", dataString)
            ' The preview is set before the PDF step, so it remains even if PDF generation reports
            ' an error.
            PrintAreaDiv.InnerHtml = strhtml
            Dim fileName As String
            If IsPdf = "Y" Then
                Dim objPdfGen = New PDFGenerator()
                objPdfGen.SourceHtmlString = strhtml
                fileName = "Prescription_" + Request("pt_no") + ".pdf"
                objPdfGen.GenerateAndDownloadPdf(fileName, False, False)
                Dim pdfmessage = objPdfGen.ErrorString
                ' A PDF error is logged, then thrown to the Catch, which logs it again with the
                ' method name and URL.
                If Trim(pdfmessage).Length > 0 Then
                    objGen.AddToLogFile("GraphicalAssessment:" & pdfmessage, Nothing, "", "")
                    Throw New Exception(pdfmessage)
                End If

            End If

        Catch ex As Exception
            objGen.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
