Namespace Cylaza.Sysatro.CAS.Domain

    Public Class GynecologyBLL

#Region "Methods"
        ''' <summary>
        ''' The gynecology record of a patient's visit (GYNEC_RECORD), with the visit date as VSD_DATE.
        ''' A consultation key or a doctor, when given, keeps only the matching record.
        ''' </summary>
        Public Function GetGynacData(ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strOpnKey As String, ByVal strDoCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT G.*, C.PT_NO, C.VISIT_SLNO, C.DO_CODE, C.VISIT_DATE AS VSD_DATE FROM GYNEC_RECORD G JOIN OP_CONSULTATION C ON C.OPN_KEY = G.OPN_KEY " &
                                      "WHERE C.PT_NO = @p0 AND C.VISIT_SLNO = @p1 AND (@p2 = '' OR C.OPN_KEY = @p2) AND (@p3 = '' OR C.DO_CODE = @p3) " &
                                      "ORDER BY C.VISIT_DATE, C.OPN_KEY", strPtNo & "", strVisitNo & "", strOpnKey & "", strDoCode & "")
        End Function

        ''' <summary>
        ''' A patient's gynecology records of the visits between two days, the oldest first; every
        ''' visit when both days are Date.MinValue. A doctor, when given, keeps only that doctor's.
        ''' </summary>
        Public Function GetGynacDataByDate(ByVal strPtNo As String, ByVal dtFrom As Date, ByVal dtTo As Date, ByVal strDoCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Dim strFrom As String = If(dtFrom = Date.MinValue, "", dtFrom.ToString("yyyy-MM-dd"))
            Dim strTo As String = If(dtTo = Date.MinValue, "", dtTo.ToString("yyyy-MM-dd"))
            Return objDb.GetDataTable("SELECT G.*, C.PT_NO, C.VISIT_SLNO, C.DO_CODE, C.VISIT_DATE AS VSD_DATE FROM GYNEC_RECORD G JOIN OP_CONSULTATION C ON C.OPN_KEY = G.OPN_KEY " &
                                      "WHERE C.PT_NO = @p0 AND (@p1 = '' OR date(C.VISIT_DATE) >= @p1) AND (@p2 = '' OR date(C.VISIT_DATE) <= @p2) " &
                                      "AND (@p3 = '' OR C.DO_CODE = @p3) ORDER BY C.VISIT_DATE, C.OPN_KEY", strPtNo & "", strFrom, strTo, strDoCode & "")
        End Function

        ''' <summary>
        ''' The description of a marital status code; DBNull when the code is not in the list.
        ''' </summary>
        Public Function GetMarritalstatus(ByVal strMsCode As String) As Object
            Dim objDb As New DatabaseManager
            Dim dtStatus As DataTable = objDb.GetDataTable("SELECT MSC_DESC FROM MARITAL_STATUS WHERE MS_CODE = @p0", strMsCode & "")
            If dtStatus.Rows.Count = 0 Then Return DBNull.Value
            Return dtStatus.Rows(0)("MSC_DESC")
        End Function
#End Region

    End Class

End Namespace
