Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Each lookup reads the settings of one hospital or doctor into a DTO. Only the first matching
    ''' row is used. When no row matches, the DTO is returned as it was when newly created.
    ''' </summary>
    Public Class SettingsBLL

        ''' <summary>
        ''' The settings of the signed-in user's hospital (Session("HoCode")).
        ''' </summary>
        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim objDb As New DatabaseManager
            ' This needs a live request with session state, because HttpContext.Current and its
            ' Session are read directly. A missing HoCode becomes "" through & "".
            Dim dtSettings As DataTable = objDb.GetDataTable("SELECT * FROM HOSPITAL_SETTINGS WHERE HO_CODE = @p0", HttpContext.Current.Session("HoCode") & "")
            Dim objSettings As New HospitalSettingsDto
            ' Only the first row is copied. With no row, every property keeps the value the new
            ' DTO already had.
            If dtSettings.Rows.Count > 0 Then
                Dim drSettings As DataRow = dtSettings.Rows(0)
                objSettings.AutoDrugSChedule = drSettings("HSC_AUTODRUGSCHEDULE") & ""
                ' VB's & turns DBNull into "", so a NULL column gives "" here. Each flag is True
                ' only for exactly "Y"; "y", "N" and NULL all give False.
                objSettings.CheckMedGen = (drSettings("HSC_CHECKMEDGEN") & "" = "Y")
                objSettings.chkGenericnameonly = (drSettings("HSC_GENERICNAMEONLY") & "" = "Y")
                objSettings.DefaultUnitOfTemp = drSettings("HSC_DEFAULTUNITOFTEMP") & ""
                objSettings.DisplayBiopsyInfo = drSettings("HSC_DISPLAYBIOPSYINFO") & ""
                objSettings.EmergencyPhoneNumber = drSettings("HSC_EMERGENCYPHONE") & ""
                objSettings.WebImagePath = drSettings("HSC_WEBIMAGEPATH") & ""
            End If
            Return objSettings
        End Function

        ''' <summary>
        ''' The print settings of a doctor.
        ''' </summary>
        Public Function GetDoctorSettings(ByVal strDoCode As String) As DoctorSettingsDto
            Dim objDb As New DatabaseManager
            Dim dtSettings As DataTable = objDb.GetDataTable("SELECT * FROM DOCTOR_SETTINGS WHERE DO_CODE = @p0", strDoCode)
            Dim objSettings As New DoctorSettingsDto
            If dtSettings.Rows.Count > 0 Then
                Dim drSettings As DataRow = dtSettings.Rows(0)
                objSettings.DirectOPDNumber = drSettings("DSC_DIRECTOPDNUMBER") & ""
                objSettings.DrConsultType = drSettings("DSC_CONSULTTYPE") & ""
                ' This flag follows the same rule: True only for exactly "Y", so NULL or any other
                ' text gives False.
                objSettings.EnableTextSelection = (drSettings("DSC_ENABLETEXTSELECTION") & "" = "Y")
                objSettings.HidePrescHospitalHead = drSettings("DSC_HIDEPRESCHOSPITALHEAD") & ""
                objSettings.DefaultDocLabel = drSettings("DSC_DEFAULTDOCLABEL") & ""
            End If
            Return objSettings
        End Function

    End Class

End Namespace
