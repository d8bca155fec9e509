Namespace Cylaza.Sysatro.CAS.Domain

    Public Class DischargeSummaryBLL

#Region "Methods"
        ''' <summary>
        ''' The admission's latest discharge summary (DS_SLNO, DS_DATE, OthAdvice...). A clinical
        ''' visit, transfer serial or doctor, when given, keeps only the matching summaries.
        ''' </summary>
        Public Function GetDischargeSummary(ByVal strIPNo As String, ByVal strCvSlno As String, ByVal strTrSlno As String, ByVal strDoCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT * FROM DISCHARGE_SUMMARY WHERE IP_NO = @p0 AND (@p1 = '' OR CV_SLNO = @p1) AND (@p2 = '' OR TR_SLNO = @p2) " &
                                      "AND (@p3 = '' OR DO_CODE = @p3) ORDER BY DS_DATE DESC, DS_SLNO DESC LIMIT 1",
                                      strIPNo & "", strCvSlno & "", strTrSlno & "", strDoCode & "")
        End Function
#End Region

#Region "Files"
        ''' <summary>
        ''' The scanned documents attached to one of the patient's discharge summaries: PFILEID,
        ''' FTPFILENAME, DESCRIPTION and DOCDATE (null when unknown).
        ''' </summary>
        Public Function Loadfile(ByVal strPtNo As String, ByVal strDsSlNo As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT PFILEID, PT_NO, DSSLNO, FTPFILENAME, DESCRIPTION, DOCDATE FROM PATIENT_FILE " &
                                      "WHERE PT_NO = @p0 AND DSSLNO = @p1 ORDER BY PFILEID", strPtNo & "", strDsSlNo & "")
        End Function
#End Region

    End Class

End Namespace
