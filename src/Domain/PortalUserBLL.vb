Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PortalUserBLL

#Region "Methods"
        ''' <summary>
        ''' The settings of the mobile app and the chat-bot: the address of this site as the
        ''' patients reach it (MSC_HOSTIPADDRESS) and the chat-bot's send URL (msc_chatbotSendURL).
        ''' </summary>
        Public Function GetMobAppSettings() As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT MSC_HOSTIPADDRESS, msc_chatbotSendURL FROM MOBAPP_SETTINGS ORDER BY MSC_SLNO LIMIT 1")
        End Function

        ''' <summary>
        ''' The patient portal's settings of a hospital: the user that the portal's prints run as
        ''' (PSC_DEFPORTALUSCODE) and that user's name (USC_NAME).
        ''' </summary>
        Public Function GetPortalSettings(ByVal strHoCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT S.HO_CODE, S.PSC_DEFPORTALUSCODE, U.USC_NAME FROM PORTAL_SETTINGS S JOIN USERS U ON U.USC_CODE = S.PSC_DEFPORTALUSCODE " &
                                      "WHERE S.HO_CODE = @p0", strHoCode & "")
        End Function
#End Region

    End Class

End Namespace
