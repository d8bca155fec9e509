Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' The filter that a business object's Retrieve turns into a parameterized WHERE clause: each
    ''' condition is a field, an operator, a value and the word (And/Or) that joins it to the next.
    ''' </summary>
    Public Class Criteria

        Private Shared ReadOnly AllowedOperators As String() = {"=", "<>", "<", ">", "<=", ">=", "LIKE"}

        Private ReadOnly _conditions As New List(Of String())
        Private ReadOnly _values As New List(Of Object)

#Region "Methods"
        Public Sub Add(ByVal strField As String, ByVal strOperator As String, ByVal objValue As Object, Optional ByVal strJoin As String = "")
            _conditions.Add(New String() {strField, strOperator.Trim().ToUpper(), strJoin.Trim().ToUpper()})
            _values.Add(objValue)
        End Sub

        Public Sub Clear()
            _conditions.Clear()
            _values.Clear()
        End Sub

        ''' <summary>
        ''' Builds " WHERE col op @pN ..." from the conditions, naming each field's column through
        ''' columnMap, and appends the values to parameterValues in the same order. A field that
        ''' the map does not hold, or an unknown operator, is refused.
        ''' </summary>
        Public Function ToWhereClause(ByVal columnMap As IDictionary(Of String, String), ByVal parameterValues As List(Of Object)) As String
            If _conditions.Count = 0 Then Return ""
            Dim sbWhere As New StringBuilder(" WHERE ")
            For i As Integer = 0 To _conditions.Count - 1
                Dim strColumn As String = Nothing
                If Not columnMap.TryGetValue(_conditions(i)(0), strColumn) Then
                    Throw New ArgumentException("Unknown criteria field: " & _conditions(i)(0))
                End If
                If Array.IndexOf(AllowedOperators, _conditions(i)(1)) < 0 Then
                    Throw New ArgumentException("Unknown criteria operator: " & _conditions(i)(1))
                End If
                If i > 0 Then
                    sbWhere.Append(If(_conditions(i - 1)(2) = "OR", " OR ", " AND "))
                End If
                sbWhere.Append(strColumn & " " & _conditions(i)(1) & " @p" & parameterValues.Count)
                parameterValues.Add(_values(i))
            Next
            Return sbWhere.ToString()
        End Function
#End Region

    End Class

End Namespace
