Namespace Cylaza.Sysatro.CAS.Domain

    Public Class MicroBiologyBLL

#Region "Methods"
        ''' <summary>
        ''' A patient's microbiology requests with one row per specimen, by specimen type: the
        ''' request's PMC_REQTYPE, PMC_CLINICALNOTES, PMC_ANTIBIOTIC, PMD_REQDATE and PMD_VSTDATE,
        ''' and the specimen's PMS_SLNO and PMC_REMARKS with Description and SpecimenType for a regular specimen,
        ''' SpecialDesc and SpecialType for a special one. The procedure, admission, request serial
        ''' and visit, when given, keep only the matching requests.
        ''' </summary>
        Public Function GetSpecimens(ByVal strPdCode As String, ByVal strPtNo As String, ByVal strIPNo As String, ByVal strPrSlNo As String, ByVal strVisitNo As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT R.PRSLNO, R.PD_CODE, R.PMC_REQTYPE, R.PMC_CLINICALNOTES, R.PMC_ANTIBIOTIC, R.PMD_REQDATE, R.PMD_VSTDATE, " &
                                      "CASE WHEN S.PMS_KIND = 'R' THEN S.SPECIMEN_DESC END AS Description, CASE WHEN S.PMS_KIND = 'R' THEN S.SPECIMEN_TYPE END AS SpecimenType, " &
                                      "CASE WHEN S.PMS_KIND = 'S' THEN S.SPECIMEN_DESC END AS SpecialDesc, CASE WHEN S.PMS_KIND = 'S' THEN S.SPECIMEN_TYPE END AS SpecialType, " &
                                      "S.PMS_SLNO, S.PMC_REMARKS FROM MICRO_REQUEST R LEFT JOIN MICRO_REQUEST_SPECIMEN S ON S.PRSLNO = R.PRSLNO " &
                                      "WHERE R.PT_NO = @p1 AND (@p0 = '' OR R.PD_CODE = @p0) AND (@p2 = '' OR R.IP_NO = @p2) AND (@p3 = '' OR R.PRSLNO = @p3) " &
                                      "AND (@p4 = '' OR R.VISIT_SLNO = @p4) ORDER BY R.PRSLNO, S.SPECIMEN_TYPE, S.PMS_SLNO",
                                      strPdCode & "", strPtNo & "", strIPNo & "", strPrSlNo & "", strVisitNo & "")
        End Function
#End Region

    End Class

End Namespace
