Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Reads a hospital's nursing desk settings from CAREDESK_SETTINGS into a new
    ''' CareDeskSettingsDto, one query per call.
    ''' </summary>
    Public Class CareDeskSettingsBLL

#Region "Methods"
        ''' <summary>
        ''' The nursing desk settings of a hospital; empty settings when it has none.
        ''' </summary>
        Public Function GetCareDeskSettings(ByVal strHoCode As String) As CareDeskSettingsDto
            Dim objDb As New DatabaseManager
            Dim dtSettings As DataTable = objDb.GetDataTable("SELECT HO_CODE, CDS_ASSESSMENTAPPROVAL FROM CAREDESK_SETTINGS WHERE HO_CODE = @p0", strHoCode & "")
            Dim objSettings As New CareDeskSettingsDto
            ' With no row the DTO keeps its defaults; with several, only the first is read.
            If dtSettings.Rows.Count > 0 Then
                objSettings.HoCode = dtSettings.Rows(0)("HO_CODE") & ""
                ' Only an exact "Y" turns approval on; "y", "N" or a null column give False.
                objSettings.AssessmentApproval = (dtSettings.Rows(0)("CDS_ASSESSMENTAPPROVAL") & "" = "Y")
            End If
            Return objSettings
        End Function
#End Region

    End Class

End Namespace
