Namespace Cylaza.Sysatro.CAS.Domain

    Public Class EMRItemBLL

#Region "Methods"
        ''' <summary>
        ''' The items of one kind written in a consultation (ITEM_TYPE "1" chief complaints, "2"
        ''' history of complaints, "8" plans and recommendations), in their order: DESCRIPTION,
        ''' REMARKS, Period and PERIODTYPE (EMRItemDto.PeriodTypes), 0 when not given. An item code, patient, doctor or
        ''' visit, when given, keeps only the matching items; intMaxRows, when not 0, the first ones.
        ''' </summary>
        Public Function LoadCompExam(ByVal lngOpnKey As Long, ByVal strItemType As String, ByVal strItemCode As String, ByVal strPtNo As String, ByVal strDoCode As String, ByVal strVisitSlNo As String, ByVal intMaxRows As Integer) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT I.EMI_SLNO, I.OPN_KEY, I.ITEM_TYPE, I.ITEM_CODE, I.DESCRIPTION, I.REMARKS, IFNULL(I.Period, 0) AS Period, IFNULL(I.PERIODTYPE, 0) AS PERIODTYPE FROM EMR_ITEM I " &
                                      "JOIN OP_CONSULTATION C ON C.OPN_KEY = I.OPN_KEY WHERE I.OPN_KEY = @p0 AND I.ITEM_TYPE = @p1 AND (@p2 = '' OR I.ITEM_CODE = @p2) " &
                                      "AND (@p3 = '' OR C.PT_NO = @p3) AND (@p4 = '' OR C.DO_CODE = @p4) AND (@p5 = '' OR C.VISIT_SLNO = @p5) " &
                                      "ORDER BY I.EMI_SLNO LIMIT CASE WHEN @p6 > 0 THEN @p6 ELSE -1 END",
                                      lngOpnKey, strItemType & "", strItemCode & "", strPtNo & "", strDoCode & "", strVisitSlNo & "", intMaxRows)
        End Function
#End Region

    End Class

End Namespace
