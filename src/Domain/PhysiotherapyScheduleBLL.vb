Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' The schedule of a physiotherapy request: who asked for it and who gives it, and the
    ''' procedures planned day by day.
    ''' </summary>
    Public Class PhysiotherapyScheduleBLL

#Region "Print"
        ''' <summary>
        ''' A patient's request with REQDOCTOR (the doctor who asked) and Physiotherapist (who
        ''' gives it) by name, besides REFEREDDOCTOR, PHY_STARTDATE (written dd/MM/yyyy) and
        ''' PHN_DURATION. OP/IP and the visit are matched when given; strDoCode is the doctor
        ''' printing, who sees every request alike.
        ''' </summary>
        Public Function PhysiodetailsPrint(ByVal strPtNo As String, ByVal strPhysioCode As String, ByVal strOPIP As String, ByVal strVisitNo As String, ByVal strDoCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT R.PHYSIOCODE, R.PT_NO, R.OPIP, R.VISIT_NO, R.REFEREDDOCTOR, strftime('%d/%m/%Y', R.PHY_STARTDATE) AS PHY_STARTDATE, R.PHN_DURATION, " &
                                      "RD.DOC_NAME AS REQDOCTOR, (SELECT PD.DOC_NAME FROM DOCTOR PD WHERE PD.DO_CODE = R.PHY_DOCODE) AS Physiotherapist " &
                                      "FROM PHYSIO_REQUEST R LEFT JOIN DOCTOR RD ON RD.DO_CODE = R.DO_CODE " &
                                      "WHERE R.PT_NO = @p0 AND R.PHYSIOCODE = @p1 AND (IFNULL(@p2, '') = '' OR R.OPIP = @p2) AND (IFNULL(@p3, '') = '' OR R.VISIT_NO = @p3)",
                                      strPtNo, strPhysioCode, strOPIP, strVisitNo)
        End Function

        ''' <summary>
        ''' The procedures scheduled for a patient's request, by day and session: PHY_DATE,
        ''' PSC_DESC, PDC_DESC, PHY_REMARKS, PHY_STOPDATE and PHY_STOPREASON (set once stopped).
        ''' The visit and OP/IP are matched when given; strDoCode is the doctor printing.
        ''' </summary>
        Public Function PhysioProcedurePrintOPIP(ByVal strPtNo As String, ByVal strPhysioCode As String, ByVal strVisitNo As String, ByVal strDoCode As String, ByVal strOPIP As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT S.PHY_DATE, SS.PSC_DESC, P.PDC_DESC, S.PHY_REMARKS, S.PHY_STOPDATE, S.PHY_STOPREASON FROM PHYSIO_SCHEDULE S " &
                                      "JOIN PHYSIO_REQUEST R ON R.PHYSIOCODE = S.PHYSIOCODE LEFT JOIN PHYSIO_PROCEDURE P ON P.PDC_CODE = S.PDC_CODE " &
                                      "LEFT JOIN PHYSIO_SESSION SS ON SS.PSC_CODE = S.PSC_CODE " &
                                      "WHERE R.PT_NO = @p0 AND R.PHYSIOCODE = @p1 AND (IFNULL(@p2, '') = '' OR R.VISIT_NO = @p2) AND (IFNULL(@p3, '') = '' OR R.OPIP = @p3) " &
                                      "ORDER BY S.PHY_DATE, S.PSC_CODE, S.PHS_SLNO", strPtNo, strPhysioCode, strVisitNo, strOPIP)
        End Function
#End Region

    End Class

End Namespace
