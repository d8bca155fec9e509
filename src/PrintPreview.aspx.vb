Imports System.Data
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core

Partial Class EMR_PrintPreview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Renders one printable EMR document on the first request, choosing it by the case-insensitive
    ''' Page parameter. The first Select authenticates the caller and the second picks the loader
    ''' and adjusts the shared header controls (divPeriod, imgPrint, period labels). The three API
    ''' page names accept a keyed hash in place of a login session, and every other name goes
    ''' through CheckSession. For prescription, investigation and certificate pages, a Whatsapp
    ''' parameter also sends a signed link back to this page through the chatbot.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' Postbacks skip all loading, so the content comes only from the initial GET and its query
        ' string.
        If Not IsPostBack Then
            Dim objGen As New GenFunction
            ' Request("Page") must be present, because a missing value yields Nothing and ToUpper
            ' then throws. Uppercasing lets "apiPrescriptionDet" and "APIPRESCRIPTIONDET" take the
            ' same branch in both Select blocks.
            Select Case Request("Page").ToUpper
                Case "APIPRESCRIPTIONDET"
                    Dim strAPISession As String
                    ' The token is HMAC-SHA256 over PT_NO followed directly by OpnKey, keyed by
                    ' the HMACKey app setting. For example, PT_NO "P7" and OpnKey "12" hash the
                    ' string "P712". The Whatsapp branch below builds its Session value the same
                    ' way, so the two match.
                    strAPISession = objGen.GetHMACSHA256(Request("PT_NO").ToString() + Request("OpnKey").ToString(), ConfigurationManager.AppSettings("HMACKey"), True)
                    ' This is plain string equality, so the supplied Session value must match
                    ' GetHMACSHA256's output exactly, including letter case.
                    If (strAPISession = Request("Session").ToString()) Then
                        Dim oPortalUser As New PortalUserBLL
                        ' Portal settings are looked up by the HoCode taken from the request
                        ' itself, and only the first row is used.
                        Dim dt As DataTable = oPortalUser.GetPortalSettings(Request("HoCode"))
                        If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                            ' Session.Abandon takes effect only at the end of the request. These
                            ' values stay readable for the loaders and the Whatsapp branch in the
                            ' second Select, and the portal user acts as the session user.
                            Session("HoCode") = Request("HoCode")
                            ' Appending "" turns a DBNull column into an empty string so the
                            ' assignment cannot fail.
                            Session("UserName") = dt.Rows(0).Item("USC_NAME") & ""
                            Session("UserCode") = dt.Rows(0).Item("PSC_DEFPORTALUSCODE") & ""
                            ' The portal user serves this print alone: the session ends with this request.
                            Session.Abandon()
                        Else
                            ' With no settings row the request ends without writing anything. The
                            ' caller gets an empty page, and only the log shows the cause.
                            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + ", APIPRESCRIPTIONDET: " + "Portal User is not configured in portal settings", Nothing, "", "")
                            Return
                        End If
                    Else
                        ' A hash mismatch writes this text and returns before the second Select,
                        ' so no patient data is loaded.
                        Response.Write("Authentication failed")
                        objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + ", APIPRESCRIPTIONDET: " + "Authentication failed. Invalid Session ", Nothing, "", "")
                        Return
                    End If
                ' This uses the same handshake as APIPRESCRIPTIONDET, again hashing PT_NO and
                ' OpnKey. Only the log label differs.
                Case "INVESTIGATIONDETAPI"
                    Dim strAPISession As String
                    strAPISession = objGen.GetHMACSHA256(Request("PT_NO").ToString() + Request("OpnKey").ToString(), ConfigurationManager.AppSettings("HMACKey"), True)
                    If (strAPISession = Request("Session").ToString()) Then
                        Dim oPortalUser As New PortalUserBLL
                        Dim dt As DataTable = oPortalUser.GetPortalSettings(Request("HoCode"))
                        If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                            Session("HoCode") = Request("HoCode")
                            Session("UserName") = dt.Rows(0).Item("USC_NAME") & ""
                            Session("UserCode") = dt.Rows(0).Item("PSC_DEFPORTALUSCODE") & ""
                            ' The portal user serves this print alone: the session ends with this request.
                            Session.Abandon()
                        Else
                            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + ", INVESTIGATIONDETAPI: " + "Portal User is not configured in portal settings", Nothing, "", "")
                            Return
                        End If
                    Else
                        Response.Write("Authentication failed")
                        objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + ", INVESTIGATIONDETAPI: " + "Authentication failed. Invalid Session ", Nothing, "", "")
                        Return
                    End If
                Case "CERTIFICATEPRINTAPI"
                    Dim strAPISession As String
                    ' Certificates are signed over PT_NO followed by CertID instead of OpnKey.
                    ' This matches the Session value built in the certificate Whatsapp branch.
                    strAPISession = objGen.GetHMACSHA256(Request("PT_NO").ToString + Request("CertID").ToString, ConfigurationManager.AppSettings("HMACKey"), True)
                    If (strAPISession = Request("Session").ToString()) Then
                        Dim oPortalUser As New PortalUserBLL
                        Dim dt As DataTable = oPortalUser.GetPortalSettings(Request("HoCode"))
                        If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                            Session("HoCode") = Request("HoCode")
                            Session("UserName") = dt.Rows(0).Item("USC_NAME") & ""
                            Session("UserCode") = dt.Rows(0).Item("PSC_DEFPORTALUSCODE") & ""
                            ' The portal user serves this print alone: the session ends with this request.
                            Session.Abandon()
                        Else
                            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + ", CERTIFICATEPRINTAPI: " + "Portal User is not configured in portal settings", Nothing, "", "")
                            Return
                        End If
                    Else
                        Response.Write("Authentication failed")
                        objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + ", CERTIFICATEPRINTAPI: " + "Authentication failed. Invalid Session ", Nothing, "", "")
                        Return
                    End If
                Case Else
                    ' Every non-API name, including PRESCRIPTIONDET and unrecognised names,
                    ' depends on GenFunction.CheckSession for the login check.
                    objGen.CheckSession()
            End Select


            ' This point is reached only after authentication. A name with no Case here loads
            ' nothing and leaves the header controls at their markup defaults.
            Select Case Request("Page").ToUpper
                Case "PATIENTINFO"
                    divPeriod.Visible = False
                    LoadPatientDetails()
                Case "PATIENTINFOFROM"
                    divPeriod.Visible = False
                    LoadPatientDetails()
                ' The logged-in and API variants share one loader. The API variant arrives with
                ' session values set from portal settings.
                Case "PRESCRIPTIONDET", "APIPRESCRIPTIONDET"
                    divPeriod.Visible = False
                    ' PrescRegLang passes straight through, so a missing parameter reaches the
                    ' loader as Nothing.
                    LoadPrescriptionDetails(Request("PrescRegLang"))

                    ' Len of Nothing is 0, so a send happens only for a non-empty Whatsapp number,
                    ' and only after the prescription has loaded.
                    If (Len(Request("Whatsapp")) > 0) Then
                        Dim url As String = ""
                        Dim strResponse As String = ""
                        Dim strScreenURL As String = ""
                        Dim strHostIP As String = ""
                        Dim strChatBotURL As String = ""
                        Dim dtMasterSettings As DataTable
                        Dim oPortalUser As New PortalUserBLL
                        ' The first row supplies the host prefix for the link and the chatbot send
                        ' endpoint.
                        dtMasterSettings = oPortalUser.GetMobAppSettings()
                        If dtMasterSettings.Rows.Count > 0 Then
                            strHostIP = dtMasterSettings.Rows(0).Item("MSC_HOSTIPADDRESS").ToString()
                            strChatBotURL = dtMasterSettings.Rows(0).Item("msc_chatbotSendURL").ToString()
                        Else
                            ' Without mobile app settings the send is skipped. The prescription
                            ' already loaded still renders.
                            Exit Sub
                        End If
                        ' This builds the link the recipient opens: the API page name, this
                        ' request's parameters, Popup=Y, From=WE and the session HoCode. No
                        ' Whatsapp parameter is carried, so opening the link does not trigger
                        ' another send.
                        strScreenURL = strHostIP & "/EMR/PrintPreview.aspx?Page=APIPRESCRIPTIONDET&PT_NO=" + Request("PT_NO") + "&OpnKey=" + Request("OpnKey") + "&DoCode=" + Request("DoCode") + "&Type=" + Request("Type") + "&IncludeDiag=" + Request("IncludeDiag") + "&Popup=Y&IncludePresc=" + Request("IncludePresc") + "&From=WE" + "&HoCode=" + Session("HoCode")
                        ' The token is computed exactly as the APIPRESCRIPTIONDET check computes
                        ' it, so the opened link passes the first Select.
                        strScreenURL = strScreenURL + "&Session=" + objGen.GetHMACSHA256(Request("PT_NO").ToString() + Request("OpnKey").ToString(), ConfigurationManager.AppSettings("HMACKey"), True)
                        ' Only the mobile number is URL-encoded here. PT_NO serves as both
                        ' receivername and ptno.
                        url = strChatBotURL + "?AuthId=<CHATBOT_AUTH_ID>" + "&Mobileno=" + HttpUtility.UrlEncode(Request("Whatsapp")) + "&receivername=" + Request("PT_NO") + "&HoCode=" + Session("HoCode")
                        ' The whole link is encrypted by GetEncriptData in mode "A" and then
                        ' URL-encoded, so it travels as a single sUrlpath value.
                        url = url + "&ptno=" + Request("PT_NO") + "&sUrlpath=" + HttpUtility.UrlEncode(objGen.GetEncriptData(strScreenURL, "A"))
                        ' Module names the document type for the chatbot: OPPRESC here, OPINVGST
                        ' for investigations and CERT for certificates.
                        url = url + "&API=Y" + "&Module=OPPRESC"
                        ' SendRequest issues a GET with an empty body and puts the reply in
                        ' strResponse. Neither outcome alters what this page renders.
                        If (objGen.SendRequest(url, "", "GET", strResponse, Nothing)) Then
                            If strResponse = "Message Sent Successfully" Then
                            End If
                        End If
                    End If
                ' Unlike most branches, this one runs the loader before hiding divPeriod.
                Case "PATIENTFILE"
                    LoadPatientFile()
                    divPeriod.Visible = False
                Case "INVESTIGATIONDET", "INVESTIGATIONDETAPI"
                    divPeriod.Visible = False
                    LoadInvestigationDetails()
                    ' The send flow matches the prescription branch, differing only in the
                    ' INVESTIGATIONDETAPI page name and the OPINVGST module code.
                    If (Len(Request("Whatsapp")) > 0) Then
                        Dim url As String = ""
                        Dim strResponse As String = ""
                        Dim strScreenURL As String = ""
                        Dim strHostIP As String = ""
                        Dim strChatBotURL As String = ""
                        Dim dtMasterSettings As DataTable
                        Dim oPortalUser As New PortalUserBLL
                        dtMasterSettings = oPortalUser.GetMobAppSettings()
                        If dtMasterSettings.Rows.Count > 0 Then
                            strHostIP = dtMasterSettings.Rows(0).Item("MSC_HOSTIPADDRESS").ToString()
                            strChatBotURL = dtMasterSettings.Rows(0).Item("msc_chatbotSendURL").ToString()
                        Else
                            Exit Sub
                        End If
                        strScreenURL = strHostIP & "/EMR/PrintPreview.aspx?Page=INVESTIGATIONDETAPI&PT_NO=" + Request("PT_NO") + "&OpnKey=" + Request("OpnKey") + "&DoCode=" + Request("DoCode") + "&Type=" + Request("Type") + "&IncludeDiag=" + Request("IncludeDiag") + "&Popup=Y&IncludePresc=" + Request("IncludePresc") + "&From=WE" + "&HoCode=" + Session("HoCode")

                        strScreenURL = strScreenURL + "&Session=" + objGen.GetHMACSHA256(Request("PT_NO").ToString() + Request("OpnKey").ToString(), ConfigurationManager.AppSettings("HMACKey"), True)

                        url = strChatBotURL + "?AuthId=<CHATBOT_AUTH_ID>" + "&Mobileno=" + HttpUtility.UrlEncode(Request("Whatsapp")) + "&receivername=" + Request("PT_NO") + "&HoCode=" + Session("HoCode")
                        url = url + "&ptno=" + Request("PT_NO") + "&sUrlpath=" + HttpUtility.UrlEncode(objGen.GetEncriptData(strScreenURL, "A"))
                        url = url + "&API=Y" + "&Module=OPINVGST"
                        If (objGen.SendRequest(url, "", "GET", strResponse, Nothing)) Then
                            If strResponse = "Message Sent Successfully" Then
                            End If
                        End If
                    End If
                ' The certificate link carries CertID instead of OpnKey, IncludeDiag and
                ' IncludePresc. Its token covers PT_NO plus CertID.
                Case "CERTIFICATEPRINT", "CERTIFICATEPRINTAPI"
                    divPeriod.Visible = False
                    LoadCertificate()

                    If (Len(Request("Whatsapp")) > 0) Then
                        Dim url As String = ""
                        Dim strResponse As String = ""
                        Dim strScreenURL As String = ""
                        Dim strHostIP As String = ""
                        Dim strChatBotURL As String = ""
                        Dim dtMasterSettings As DataTable
                        Dim oPortalUser As New PortalUserBLL
                        dtMasterSettings = oPortalUser.GetMobAppSettings()
                        If dtMasterSettings.Rows.Count > 0 Then
                            strHostIP = dtMasterSettings.Rows(0).Item("MSC_HOSTIPADDRESS").ToString()
                            strChatBotURL = dtMasterSettings.Rows(0).Item("msc_chatbotSendURL").ToString()
                        Else
                            Exit Sub
                        End If
                        strScreenURL = strHostIP & "/EMR/PrintPreview.aspx?Page=CERTIFICATEPRINTAPI&CertID=" + Request("CertID") + "&PT_NO=" + Request("PT_NO") + "&DoCode=" + Request("DoCode") + "&Type=" + Request("Type") + "&Popup=Y&From=WE" + "&HoCode=" + Session("HoCode")
                        strScreenURL = strScreenURL + "&Session=" + objGen.GetHMACSHA256(Request("PT_NO").ToString() + Request("CertID").ToString(), ConfigurationManager.AppSettings("HMACKey"), True)
                        url = strChatBotURL + "?AuthId=<CHATBOT_AUTH_ID>" + "&Mobileno=" + HttpUtility.UrlEncode(Request("Whatsapp")) + "&receivername=" + Request("PT_NO") + "&HoCode=" + Session("HoCode")
                        url = url + "&ptno=" + Request("PT_NO") + "&sUrlpath=" + HttpUtility.UrlEncode(objGen.GetEncriptData(strScreenURL, "A"))
                        url = url + "&API=Y" + "&Module=CERT"
                        If (objGen.SendRequest(url, "", "GET", strResponse, Nothing)) Then
                            If strResponse = "Message Sent Successfully" Then
                            End If
                        End If
                    End If
                Case "IMMUNIZATIONDET"
                    divPeriod.Visible = False
                    LoadImmunizationDetails()
                Case "LAB"
                    divPeriod.Visible = False
                    LoadLabResultPrint()
                ' In-patient views show the period header as a single day: the "to" label is
                ' hidden and the from label shows today's date.
                Case "IPINVESTIGATIONDETAILS"
                    divPeriod.Visible = True
                    lblInvestOn.InnerText = "on"
                    lblInvgstTo.Visible = False
                    ' The invariant culture keeps the day/month/four-digit-year slash format
                    ' regardless of the server's locale.
                    lblFrom.InnerHtml = Date.Today.Date.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                    LoadIPInvestigations()
                ' This case uses the same header setup and the same LoadIPInvestigations loader as
                ' IPINVESTIGATIONDETAILS.
                Case "IPPRESCRIPTIONS"
                    divPeriod.Visible = True
                    lblInvestOn.InnerText = "on"
                    lblInvgstTo.Visible = False
                    lblFrom.InnerHtml = Date.Today.Date.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                    LoadIPInvestigations()
                ' The pre-discharge summary also hides the print image.
                Case "PREDISCHARGESUMMARY"
                    divPeriod.Visible = False
                    imgPrint.Visible = False
                    LoadPreDischargeSummary()
                Case "RADIOLOGY"
                    divPeriod.Visible = False
                    ' The comparison is case-sensitive, so only the exact value "FormatI" picks
                    ' the alternate layout. Any other or missing value falls back to the standard
                    ' radiology print.
                    If Request("RadFormat") = "FormatI" Then
                        LoadRadiologyPrintFormatI()
                    Else
                        LoadRadiologyPrint()
                    End If
                Case "DISCHARGEPRESCRIPTION"
                    divPeriod.Visible = True
                    lblInvestOn.InnerText = "on"
                    lblInvgstTo.Visible = False
                    lblFrom.InnerHtml = Date.Today.Date.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                    LoadDischargePrescription()
                Case "WOUNDCERTIFICATE"
                    imgPrint.Visible = False
                    ' Parameters are read with lowercase keys such as "pt_no". Request lookups
                    ' ignore key case, so a PT_NO parameter matches. divPeriod is left as the
                    ' markup sets it.
                    AccidentCumWoundCertificatePrint(Request("pt_no"), Request("VisitNo"), Request("DoCode"), Request("OPIP"))
                Case "POLICEINTIMATION"
                    PoliceIntimationForm(Request("pt_no"), Request("VisitNo"), Request("DoCode"))
                Case "INFERTILITY"
                    divPeriod.Visible = False
                    ' From and opnkey pass through unchanged alongside the patient, visit and
                    ' doctor codes.
                    Infertilityprint(Request("pt_no"), Request("VisitNo"), Request("DoCode"), Request("From"), Request("opnkey"))
                Case "GYNECOLOGYPREVIEW"
                    divPeriod.Visible = False
                    GynecologyPrint(Request("pt_no"), Request("VisitNo"), Request("DoCode"), Request("From"), Request("opnkey"))
                Case "SURGERYREQUESTDETAILS"
                    divPeriod.Visible = False
                    SurgeryRequestPrint()
                ' The spectacle, police intimation and radiology order branches leave divPeriod
                ' and imgPrint untouched.
                Case "SPECTACLEPRESCRIPTION"
                    Spectacleprescription(Request("pt_no"), Request("VisitNo"), Request("DoCode"), Request("OPIP"))
                Case "SPECTACLEPRESCRIPTIONOLD"
                    SpectacleprescriptionOld(Request("pt_no"), Request("VisitNo"), Request("DoCode"), Request("OPIP"))
                Case "DSPATIENTFILE"
                    LoadDSPatientFile()
                    divPeriod.Visible = False
                Case "RADIOLOGYORDER"
                    GraphicalRadOrder()
                Case "PHYSIOTHERAPYPREVIEW"
                    divPeriod.Visible = False
                    LoadPhysioTherapyResultPreview()
                Case "PHYSIOTHERAPYPREVRESULTS"
                    divPeriod.Visible = False
                    LoadPhysioTherapyPreviousResult()
                ' Both eye summary loaders receive an empty string argument.
                Case "EYEEXAMSUMMARY"
                    LoadEyeExaminationSummary("")
                Case "EYEEXAMINSUMMARY"
                    LoadEyeExaminSummary("")
                Case "PHYSIOTHERAPYREQPREVIEW"
                    divPeriod.Visible = False
                    LoadPhysioTherapyRequest()
                Case "NURSEASSESSMENTSUMMARY"
                    divPeriod.Visible = False
                    LoadAssessmentSummary()
                Case "ANTENATALSUMMARY"
                    divPeriod.Visible = False
                    LoadAntinatalSummaryPrint()
                Case "PHYSIORESULTPRINT"
                    divPeriod.Visible = False
                    LoadPhysiotherapyResult()
                Case "LASERHAIRREMOVAL"
                    divPeriod.Visible = False
                    LoadLaserHairRemovalPrint()
                Case "EMR_ERDISCHARGESUMMARY"
                    divPeriod.Visible = False
                    LoadERDischargeSummaryPrint()
                Case "EMR_DYNAMICPAGEPRINT"
                    divPeriod.Visible = False
                    LoadEmrDynamicPagePrint()
                ' CPOE out-patient medicines reuse the prescription loader with PrescRegLang, but
                ' without the Whatsapp send.
                Case "CPOEMEDICINESOP"
                    divPeriod.Visible = False
                    LoadPrescriptionDetails(Request("PrescRegLang"))
                ' CPOE in-patient medicines reuse LoadIPInvestigations without the single-day
                ' header that the other in-patient cases set.
                Case "CPOEMEDICINESIP"
                    divPeriod.Visible = False
                    LoadIPInvestigations()
                Case "EMRMICROBIOLOGY"
                    divPeriod.Visible = False
                    LoadMicroBiologyRequest()
                Case "MRIREQUESTFORM"
                    divPeriod.Visible = False
                    LoadMRIRequestForm()
                Case "ADMISSIONHISTORY"
                    divPeriod.Visible = False
                    LoadAdmissionHistory()
                Case "ANASTHESIARECORD"
                    divPeriod.Visible = False
                    LoadAnasthesiaRecord()
                Case "INFORMEDCONSENT"
                    divPeriod.Visible = False
                    LoadInformedConsent()
                Case "REFERENCEREQUEST"
                    divPeriod.Visible = False
                    LoadReferenceRequest()
                Case "ELECTRONEURO"
                    divPeriod.Visible = False
                    LoadElectroNeurophysiology()
                Case "SURGERYDECLARATIONFORM"
                    divPeriod.Visible = False
                    SurgeryDeclarationForm()
                Case "GRAPHICALASESS"
                    divPeriod.Visible = False
                    GraphicalAssessment()
                Case "POSTOPORDERS"
                    divPeriod.Visible = False
                    LoadPostOPOrderSchedule()
            End Select
        End If

    End Sub

End Class
