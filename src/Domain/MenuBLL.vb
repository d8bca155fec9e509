Namespace Cylaza.Sysatro.CAS.Domain

    Public Class MenuBLL

#Region "Methods"
        ''' <summary>
        ''' The menu items and special rights (CMENU_UNIQUEID...) granted to a user in a hospital.
        ''' A module (WE), a menu type (M menu, S special right) and a unique id, when given, keep
        ''' only those. The user is found by its code; strUserName is not needed for the look-up.
        ''' </summary>
        Public Function GetUserMenuData(ByVal strHoCode As String, ByVal strUserCode As String, ByVal strUserName As String, ByVal strModule As String, ByVal strMenuType As String, ByVal strUniqueId As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT M.CMENU_CODE, M.CMENU_UNIQUEID, M.CMENU_DESC, M.CMENU_MODULE, M.CMENU_TYPE FROM USER_MENU_RIGHTS R " &
                                      "JOIN MENU M ON M.CMENU_CODE = R.CMENU_CODE WHERE R.HO_CODE = @p0 AND R.USC_CODE = @p1 " &
                                      "AND (@p2 = '' OR M.CMENU_MODULE = @p2) AND (@p3 = '' OR M.CMENU_TYPE = @p3) AND (@p4 = '' OR M.CMENU_UNIQUEID = @p4) " &
                                      "ORDER BY M.CMENU_CODE", strHoCode & "", strUserCode & "", strModule & "", strMenuType & "", strUniqueId & "")
        End Function
#End Region

    End Class

End Namespace
