Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PhyFileBLL

#Region "Methods"
        ''' <summary>
        ''' The name of a patient's document folder: with strLogical "Y" the logical name it is
        ''' shown and served under, else its folder name on disk; "" when there is no such folder.
        ''' </summary>
        Public Function GetPhyFolderName(ByVal intPhySlNo As Integer, ByVal strLogical As String) As String
            Dim objDb As New DatabaseManager
            Dim dtFolder As DataTable = objDb.GetDataTable("SELECT CASE WHEN @p1 = 'Y' THEN PHC_LOGICALNAME ELSE PHC_FOLDERNAME END AS FOLDERNAME " &
                                                           "FROM PHY_FILE WHERE PHYSLNO = @p0", intPhySlNo, strLogical & "")
            If dtFolder.Rows.Count = 0 Then Return ""
            Return dtFolder.Rows(0)("FOLDERNAME") & ""
        End Function
#End Region

    End Class

End Namespace
