Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Date helpers of the lab prints, the same rules as GenFunction's.
    ''' </summary>
    Public Class ClassDbFunctions

#Region "Dates"
        ''' <summary>
        ''' Reads a date written in strFormat (dd/MM/yyyy...) into dtResult. False, with dtResult
        ''' left as it was, when the text is empty or not such a date.
        ''' </summary>
        Public Function ConvertToDate(ByVal strDate As String, ByRef dtResult As Date, ByVal strFormat As String) As Boolean
            Dim objGen As New GenFunction
            Return objGen.ConvertToDate(strDate, dtResult, strFormat)
        End Function

        ''' <summary>
        ''' Writes a date in strFormat.
        ''' </summary>
        Public Function GetDateString(ByVal dtValue As Date, ByVal strFormat As String) As String
            Dim objGen As New GenFunction
            Return objGen.GetDateString(dtValue, strFormat)
        End Function
#End Region

    End Class

End Namespace
