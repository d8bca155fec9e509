#Region "Imports"
Imports Mono.Data.Sqlite
Imports System.Web.Hosting
#End Region

Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Opens the EMR database (connection string "EMR" in web.config) and runs parameterized
    ''' statements. Values are bound in order to the parameters @p0, @p1, ... of the statement.
    ''' </summary>
    Public Class DatabaseManager

#Region "Connection"
        Private Function OpenConnection() As SqliteConnection
            Dim strConnection As String = ConfigurationManager.ConnectionStrings("EMR").ConnectionString
            If strConnection.Contains("|DataDirectory|") Then
                Dim strDataDir As String = HostingEnvironment.MapPath("~/App_Data/")
                If strDataDir Is Nothing Then strDataDir = AppDomain.CurrentDomain.GetData("DataDirectory") & ""
                strConnection = strConnection.Replace("|DataDirectory|", strDataDir)
            End If
            Dim objConnection As New SqliteConnection(strConnection)
            objConnection.Open()
            Return objConnection
        End Function

        Private Function CreateCommand(ByVal objConnection As SqliteConnection, ByVal strSql As String, ByVal values() As Object) As SqliteCommand
            Dim objCommand As SqliteCommand = objConnection.CreateCommand()
            objCommand.CommandText = strSql
            For i As Integer = 0 To values.Length - 1
                objCommand.Parameters.AddWithValue("@p" & i, If(values(i) Is Nothing, DBNull.Value, values(i)))
            Next
            Return objCommand
        End Function
#End Region

#Region "Methods"
        ''' <summary>
        ''' A date written dd/MM/yyyy as the database compares days (yyyy-MM-dd); "" when the text
        ''' is empty or not such a date.
        ''' </summary>
        Public Shared Function ToSqlDate(ByVal strDate As String) As String
            Dim objGen As New GenFunction
            Dim dtDay As Date
            If Not objGen.ConvertToDate(strDate, dtDay, "dd/MM/yyyy") Then Return ""
            Return dtDay.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Runs a SELECT and returns its rows. DATETIME columns come back as Date.
        ''' </summary>
        Public Function GetDataTable(ByVal strSql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dtResult As New DataTable()
            Using objConnection As SqliteConnection = OpenConnection()
                Using objCommand As SqliteCommand = CreateCommand(objConnection, strSql, values)
                    ' An adapter, not DataTable.Load, so that the table's NOT NULL and key constraints
                    ' do not come along: an outer join may bring back nulls from such columns.
                    Using objAdapter As New SqliteDataAdapter(objCommand)
                        objAdapter.Fill(dtResult)
                    End Using
                End Using
            End Using
            Return dtResult
        End Function

        ''' <summary>
        ''' Runs an INSERT, UPDATE or DELETE and returns the number of rows it touched.
        ''' </summary>
        Public Function ExecuteNonQuery(ByVal strSql As String, ByVal ParamArray values() As Object) As Integer
            Using objConnection As SqliteConnection = OpenConnection()
                Using objCommand As SqliteCommand = CreateCommand(objConnection, strSql, values)
                    Return objCommand.ExecuteNonQuery()
                End Using
            End Using
        End Function
#End Region

    End Class

End Namespace
