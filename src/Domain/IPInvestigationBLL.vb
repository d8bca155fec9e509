Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' The investigations ordered for inpatients on the ward (the doctor's orders), read by the
    ''' prints as InvDate (when ordered), Group, Description, CPT, Qty and Remarks.
    ''' </summary>
    Public Class IPInvestigationBLL

        Private Const InvestigationColumns As String = "SELECT I.INV_SLNO, I.IP_OPNKEY, I.IP_NO, I.DO_CODE, I.ORDER_DATE AS InvDate, I.INV_GROUP AS ""Group"", " &
                                                       "I.Description, I.CPT, I.Qty, I.Remarks FROM INVESTIGATION_ORDER I JOIN IP_ADMISSION A ON A.IP_NO = I.IP_NO "

#Region "Methods"
        ''' <summary>
        ''' The investigations ordered in an inpatient consultation of the admission, in the order
        ''' they were ordered.
        ''' </summary>
        Public Function LoadInvestigations(ByVal lngOpnKey As Long, ByVal strIPNo As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable(InvestigationColumns & "WHERE I.IP_OPNKEY = @p0 AND I.IP_NO = @p1 AND I.DISCHARGE = 'N' ORDER BY I.ORDER_DATE, I.INV_SLNO",
                                      lngOpnKey, strIPNo & "")
        End Function

        ''' <summary>
        ''' The investigations ordered on the admission between two days (dd/MM/yyyy, both
        ''' included), in the order they were ordered; none when a day is not such a date.
        ''' </summary>
        Public Function LoadLastInvestigations(ByVal strPtNo As String, ByVal strIPNo As String, ByVal strFromDate As String, ByVal strToDate As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable(InvestigationColumns & "WHERE I.IP_NO = @p1 AND A.PT_NO = @p0 AND I.DISCHARGE = 'N' AND date(I.ORDER_DATE) BETWEEN NULLIF(@p2, '') AND @p3 " &
                                      "ORDER BY I.ORDER_DATE, I.INV_SLNO", strPtNo & "", strIPNo & "", DatabaseManager.ToSqlDate(strFromDate), DatabaseManager.ToSqlDate(strToDate))
        End Function
#End Region

    End Class

End Namespace
