Namespace Cylaza.Sysatro.CAS.Domain

    Public Class UserProfileBLL

#Region "Methods"
        ''' <summary>
        ''' The user profiles (A.US_CODE, A.UserShortName, with the user's full name USC_NAME) that
        ''' meet the caller's condition on them, written against the alias A.
        ''' </summary>
        Public Function GetDatatable(ByVal strCondition As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT A.US_CODE, A.UserShortName, U.USC_NAME FROM USER_PROFILE A JOIN USERS U ON U.USC_CODE = A.US_CODE WHERE " & strCondition)
        End Function
#End Region

    End Class

End Namespace
