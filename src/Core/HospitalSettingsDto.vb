Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' Hospital settings; the text settings start as "" and the two Boolean ones as False, so an
    ''' unset setting never reads as Nothing.
    ''' </summary>
    Public Class HospitalSettingsDto
        Public Property AutoDrugSChedule As String = ""
        Public Property CheckMedGen As Boolean
        Public Property chkGenericnameonly As Boolean
        Public Property DefaultUnitOfTemp As String = ""
        Public Property DisplayBiopsyInfo As String = ""
        Public Property EmergencyPhoneNumber As String = ""
        Public Property WebImagePath As String = ""
    End Class

End Namespace
