Namespace Cylaza.Sysatro.CAS.Domain

    Public Class CareDeskSettingsBLL

        Public Function GetCareDeskSettings(ByVal hocode As String) As CareDeskSettingsDto
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

    End Class

End Namespace
