Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' The results of a patient's laboratory tests and radiology scans: the items of the bills
    ''' (BMC_SLNO, BMC_CNT) with their result lines, normal values, written reports, notes,
    ''' addenda, and the results laid out on their own (histopathology, cultures, glucose
    ''' tolerance, differential count, stool, semen, urine microscopy).
    ''' </summary>
    Public Class LabResultBLL

#Region "Results"
        ''' <summary>
        ''' The patient's laboratory results whose sample was collected between two days (both
        ''' included): one row per result line (per test of a profile), one row for an item whose
        ''' result is written on its own; items without a result yet are left out. Each row holds
        ''' the bill (BMC_SLNO, BILL_NO, DO_CODE the ordering doctor, BMD_DATE), the item (BMC_CNT,
        ''' PD_CODE, BMD_COLL, TSC_CHECKED P provisional or Y verified, TSC_RESULTHIDE,
        ''' DoctorViewRemarks, PatientInformRemarks), its group (PG_CODE, PGC_DESC, PGN_ORDER),
        ''' PDN_ORDER and TESTGROUPDESC of the ordered procedure, the test (TSC_PDCODESUB,
        ''' PDC_DESC, PDC_PRINT, PDC_REPTYPE, TGN_NO) and the result (TSC_RESULT text or TSN_RESULT
        ''' number, tsc_resultsymbol, TSN_FROM_NORM, TSN_TO_NORM, panic_from, panic_to, TSC_NORMAL,
        ''' TSC_UNITS, TESTREMARKS, tsc_advice). The admission, bill number, group, procedure,
        ''' report type, bill serial and item count, when given, keep only the matching rows;
        ''' strOwnOrdersOnly "Y" only the orders of strDoCode, strVerifiedOnly "Y" only verified
        ''' results.
        ''' </summary>
        Public Function GetLabResults(ByVal strPtNo As String, ByVal dtFromDate As Date, ByVal dtToDate As Date, ByVal strIPNo As String, ByVal strBillNo As String,
                                      ByVal strPgCode As String, ByVal strPdCode As String, ByVal strDoCode As String, ByVal strOwnOrdersOnly As String,
                                      ByVal lngBmcSlNo As Long, ByVal strRepType As String, ByVal intBmcCnt As Integer, ByVal strVerifiedOnly As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT I.BMC_SLNO, I.BMC_CNT, I.PD_CODE, B.PT_NO, B.DO_CODE, B.BILL_NO, B.IP_NO, B.BMD_DATE, I.BMD_COLL, I.TSC_CHECKED, I.TSC_RESULTHIDE, " &
                                      "I.DoctorViewRemarks, I.PatientInformRemarks, G.PG_CODE, G.PGC_DESC, G.PGN_ORDER, M.PDN_ORDER, M.PDC_DESC AS TESTGROUPDESC, " &
                                      "S.PD_CODE AS TSC_PDCODESUB, S.PDC_DESC, S.PDC_PRINT, S.PDC_REPTYPE, S.TGN_NO, R.TSC_SLNO, R.TSC_RESULT, R.TSN_RESULT, " &
                                      "R.TSC_RESULTSYMBOL AS tsc_resultsymbol, R.TSN_FROM_NORM, R.TSN_TO_NORM, IFNULL(R.PANIC_FROM, 0.0) AS panic_from, " &
                                      "IFNULL(R.PANIC_TO, 0.0) AS panic_to, R.TSC_NORMAL, R.TSC_UNITS, R.TESTREMARKS, R.TSC_ADVICE AS tsc_advice " &
                                      "FROM LAB_BILL_ITEM I JOIN LAB_BILL B ON B.BMC_SLNO = I.BMC_SLNO JOIN LAB_PROCEDURE M ON M.PD_CODE = I.PD_CODE " &
                                      "JOIN LAB_GROUP G ON G.PG_CODE = M.PG_CODE LEFT JOIN LAB_RESULT R ON R.BMC_SLNO = I.BMC_SLNO AND R.BMC_CNT = I.BMC_CNT " &
                                      "JOIN LAB_PROCEDURE S ON S.PD_CODE = IFNULL(R.TSC_PDCODESUB, I.PD_CODE) " &
                                      "WHERE B.PT_NO = @p0 AND G.PGC_TYPE = 'L' AND I.TSC_CHECKED IN ('P', 'Y') AND date(I.BMD_COLL) BETWEEN @p1 AND @p2 " &
                                      "AND (@p3 = '' OR B.IP_NO = @p3) AND (@p4 = '' OR B.BILL_NO = @p4) AND (@p5 = '' OR G.PG_CODE = @p5) AND (@p6 = '' OR I.PD_CODE = @p6) " &
                                      "AND (@p8 <> 'Y' OR B.DO_CODE = @p7) AND (@p9 = 0 OR I.BMC_SLNO = @p9) AND (@p10 = '' OR S.PDC_REPTYPE = @p10) " &
                                      "AND (@p11 = 0 OR I.BMC_CNT = @p11) AND (@p12 <> 'Y' OR I.TSC_CHECKED = 'Y') " &
                                      "ORDER BY I.BMD_COLL DESC, G.PGN_ORDER, M.PDN_ORDER, I.BMC_SLNO, I.BMC_CNT, S.TGN_NO",
                                      strPtNo & "", DateText(dtFromDate), DateText(dtToDate), strIPNo & "", strBillNo & "", strPgCode & "", strPdCode & "",
                                      strDoCode & "", strOwnOrdersOnly & "", lngBmcSlNo, strRepType & "", intBmcCnt, strVerifiedOnly & "")
        End Function

        ''' <summary>
        ''' The normal values of the tests of a bill's items (of one item when strBmcCnt is given):
        ''' BMC_CNT, TSC_PDCODESUB and PDC_REPTYPE of the test, IMM_NORMVAL_DESC, NrcVal,
        ''' IMM_NORMVAL_from and IMM_NORMVAL_to (0 where the range has no such end).
        ''' </summary>
        Public Function GetNormalValue(ByVal strBmcSlNo As String, ByVal strBmcCnt As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT R.BMC_SLNO, R.BMC_CNT, R.TSC_PDCODESUB, P.PDC_REPTYPE, N.IMM_NORMVAL_DESC, N.NrcVal, N.IMM_NORMVAL_FROM AS IMM_NORMVAL_from, " &
                                      "N.IMM_NORMVAL_TO AS IMM_NORMVAL_to FROM LAB_RESULT R JOIN LAB_PROCEDURE P ON P.PD_CODE = R.TSC_PDCODESUB " &
                                      "JOIN LAB_NORMAL_VALUE N ON N.PD_CODE = R.TSC_PDCODESUB WHERE R.BMC_SLNO = @p0 AND (@p1 = '' OR R.BMC_CNT = @p1) " &
                                      "ORDER BY R.BMC_CNT, R.TSC_SLNO, N.NRV_SLNO", strBmcSlNo & "", strBmcCnt & "")
        End Function
#End Region

#Region "Reports"
        ''' <summary>
        ''' The patient's radiology reports, the latest first: by bill number (and the item's
        ''' count, strSerial, when given), or else those of the scans done between two days (both
        ''' included). Each row: BMC_SLNO, BMC_CNT, PD_CODE, BILL_NO, DO_CODE, DoctorViewRemarks,
        ''' PatientInformRemarks, PGC_DESC, PDC_DESC, SCAN_DATE, RESULTFORMATINHTML (Y when SCANDATA
        ''' and impression are HTML, else RTF), SCANDATA and impression. A procedure, bill serial or
        ''' admission, when given, keeps only the matching scans; strOwnOrdersOnly "Y" only the
        ''' orders of strDoCode; intMaxRows, when not 0, the latest ones.
        ''' </summary>
        Public Function GetScanResult(ByVal strPtNo As String, ByVal dtFromDate As Date, ByVal dtToDate As Date, ByVal strBillNo As String, ByVal strSerial As String,
                                      ByVal strPdCode As String, ByVal strDoCode As String, ByVal strOwnOrdersOnly As String, ByVal lngBmcSlNo As Long,
                                      ByVal strIPNo As String, ByVal intMaxRows As Integer) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT I.BMC_SLNO, I.BMC_CNT, I.PD_CODE, B.BILL_NO, B.DO_CODE, I.DoctorViewRemarks, I.PatientInformRemarks, G.PGC_DESC, P.PDC_DESC, " &
                                      "T.SCAN_DATE, T.INHTMLDATA AS RESULTFORMATINHTML, T.SCANDATA, T.IMPRESSION AS impression " &
                                      "FROM RESULT_REPORT T JOIN LAB_BILL_ITEM I ON I.BMC_SLNO = T.BMC_SLNO AND I.BMC_CNT = T.BMC_CNT JOIN LAB_BILL B ON B.BMC_SLNO = I.BMC_SLNO " &
                                      "JOIN LAB_PROCEDURE P ON P.PD_CODE = I.PD_CODE JOIN LAB_GROUP G ON G.PG_CODE = P.PG_CODE " &
                                      "WHERE B.PT_NO = @p0 AND G.PGC_TYPE = 'R' AND I.TSC_CHECKED IN ('P', 'Y') " &
                                      "AND ((@p3 <> '' AND B.BILL_NO = @p3 AND (@p4 = '' OR I.BMC_CNT = @p4)) OR (@p3 = '' AND date(T.SCAN_DATE) BETWEEN @p1 AND @p2)) " &
                                      "AND (@p5 = '' OR I.PD_CODE = @p5) AND (@p7 <> 'Y' OR B.DO_CODE = @p6) AND (@p8 = 0 OR I.BMC_SLNO = @p8) AND (@p9 = '' OR B.IP_NO = @p9) " &
                                      "ORDER BY T.SCAN_DATE DESC, T.RPT_SLNO DESC LIMIT CASE WHEN @p10 > 0 THEN @p10 ELSE -1 END",
                                      strPtNo & "", DateText(dtFromDate), DateText(dtToDate), strBillNo & "", strSerial & "", strPdCode & "", strDoCode & "",
                                      strOwnOrdersOnly & "", lngBmcSlNo, strIPNo & "", intMaxRows)
        End Function

        ''' <summary>
        ''' The formatted report of a lab item's test: bmc_slno, bmc_cnt, pd_code, tsc_pdcodesub,
        ''' Scandata and impression (HTML when InHtmlData is Y, else RTF), or the file it is kept in
        ''' (tsc_resultinfile Y, tsc_resultfilePATH, tsc_resultfilename), and Tsc_Addendumentered
        ''' (Y once an addendum was written).
        ''' </summary>
        Public Function GetFormatedFormResult(ByVal strBmcSlNo As String, ByVal strBmcCnt As String, ByVal strPdCode As String, ByVal strPdCodeSub As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT T.BMC_SLNO AS bmc_slno, T.BMC_CNT AS bmc_cnt, I.PD_CODE AS pd_code, IFNULL(T.TSC_PDCODESUB, I.PD_CODE) AS tsc_pdcodesub, " &
                                      "T.INHTMLDATA AS InHtmlData, T.SCANDATA AS Scandata, T.IMPRESSION AS impression, T.TSC_RESULTINFILE AS tsc_resultinfile, " &
                                      "T.TSC_RESULTFILEPATH AS tsc_resultfilePATH, T.TSC_RESULTFILENAME AS tsc_resultfilename, " & AddendumEntered("T") &
                                      "FROM RESULT_REPORT T JOIN LAB_BILL_ITEM I ON I.BMC_SLNO = T.BMC_SLNO AND I.BMC_CNT = T.BMC_CNT " &
                                      "WHERE T.BMC_SLNO = @p0 AND T.BMC_CNT = @p1 AND I.PD_CODE = @p2 AND IFNULL(T.TSC_PDCODESUB, I.PD_CODE) = @p3 ORDER BY T.RPT_SLNO",
                                      strBmcSlNo & "", strBmcCnt & "", strPdCode & "", strPdCodeSub & "")
        End Function

        ''' <summary>
        ''' The free-form result (FREEFORMRESULT) written for a bill's items, of one item when
        ''' strBmcCnt is given.
        ''' </summary>
        Public Function GetFreeFormResult(ByVal strBmcSlNo As String, Optional ByVal strBmcCnt As String = "") As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT BMC_SLNO, BMC_CNT, SCANDATA AS FREEFORMRESULT FROM RESULT_REPORT WHERE BMC_SLNO = @p0 AND (@p1 = '' OR BMC_CNT = @p1) " &
                                      "ORDER BY BMC_CNT, RPT_SLNO", strBmcSlNo & "", strBmcCnt & "")
        End Function

        ''' <summary>
        ''' The notes (interepretation) written under a test's result, of one kind (strKind P a
        ''' histopathology footer note, N an interpretation), draft or final (chrDraft), meant for
        ''' the prints or not (chrPrintable).
        ''' </summary>
        Public Function GetInterPretation(ByVal strBmcSlNo As String, ByVal strBmcCnt As String, ByVal strPdCode As String, ByVal strPdCodeSub As String,
                                          ByVal chrDraft As Char, ByVal chrPrintable As Char, ByVal strKind As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT LIN_SLNO, interepretation FROM LAB_INTERPRETATION WHERE BMC_SLNO = @p0 AND BMC_CNT = @p1 AND PD_CODE = @p2 " &
                                      "AND TSC_PDCODESUB = @p3 AND LIN_DRAFT = @p4 AND LIN_PRINT = @p5 AND LIN_KIND = @p6 ORDER BY LIN_SLNO",
                                      strBmcSlNo & "", strBmcCnt & "", strPdCode & "", strPdCodeSub & "", chrDraft.ToString(), chrPrintable.ToString(), strKind & "")
        End Function

        ''' <summary>
        ''' The addenda (Aec_Data) written to a test's result after it was verified, the oldest
        ''' first, that the screens of strModule (EMR, LAB...) show.
        ''' </summary>
        Public Function GetAddendumResultEntry(ByVal strBmcSlNo As String, ByVal strBmcCnt As String, ByVal strPdCode As String, ByVal strPdCodeSub As String, ByVal strModule As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT AEC_SLNO, Aec_Data, AED_DATE FROM LAB_ADDENDUM WHERE BMC_SLNO = @p0 AND BMC_CNT = @p1 AND PD_CODE = @p2 " &
                                      "AND TSC_PDCODESUB = @p3 AND (AEC_MODULE IS NULL OR AEC_MODULE = @p4) ORDER BY AED_DATE, AEC_SLNO",
                                      strBmcSlNo & "", strBmcCnt & "", strPdCode & "", strPdCodeSub & "", strModule & "")
        End Function
#End Region

#Region "Results Laid Out On Their Own"
        ''' <summary>
        ''' The histopathology reports of a bill's items (of one item when strBmcCnt is given):
        ''' LAB_NO, HPD_COLLECT, HPD_RECVD, HPD_REPORTON, HPC_SPECIMEN, HPC_SITETAKEN, HPC_CLINICAL,
        ''' HPC_HISTORY, HPC_MACROSCOPIC, HPC_MICROSCOPIC, HPC_DIAGNOSIS, HDC_COMMENT,
        ''' HDC_COMMENTDETL, HPC_ADDENDUM, with bmc_slno, bmc_cnt, the item's procedure as pd_code,
        ''' TSC_MAIN_PDCODESUB and tsc_pdcodesub, and Tsc_Addendumentered.
        ''' </summary>
        Public Function GetHistopathology(ByVal strBmcSlNo As String, ByVal strBmcCnt As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT H.BMC_SLNO, H.BMC_CNT, I.PD_CODE, I.PD_CODE AS TSC_MAIN_PDCODESUB, I.PD_CODE AS tsc_pdcodesub, H.LAB_NO, H.HPD_COLLECT, " &
                                      "H.HPD_RECVD, H.HPD_REPORTON, H.HPC_SPECIMEN, H.HPC_SITETAKEN, H.HPC_CLINICAL, H.HPC_HISTORY, H.HPC_MACROSCOPIC, H.HPC_MICROSCOPIC, " &
                                      "H.HPC_DIAGNOSIS, H.HDC_COMMENT, H.HDC_COMMENTDETL, H.HPC_ADDENDUM, " & AddendumEntered("H") &
                                      "FROM HISTO_RESULT H JOIN LAB_BILL_ITEM I ON I.BMC_SLNO = H.BMC_SLNO AND I.BMC_CNT = H.BMC_CNT " &
                                      "WHERE H.BMC_SLNO = @p0 AND (@p1 = '' OR H.BMC_CNT = @p1) ORDER BY H.BMC_CNT", strBmcSlNo & "", strBmcCnt & "")
        End Function

        ''' <summary>
        ''' The cultures of a bill's items (of one item when strBmcCnt is given), one row per
        ''' antibiotic (a culture without antibiotics gives one row whose antibiotic fields are
        ''' null): BMD_COLL, MIC_DESC, SMC_DESC, MRC_FLUIDTYPE, MRC_SMEAR, MRC_CULTUREREPORT,
        ''' ORC_DESC1..4 and GRC_DESC1..4 (organisms and their growth), MRC_OPINION, ANC_DESC,
        ''' MRC_SEN1..4, ANC_MINIMUM, MRC_ANTITAKEN, DOZE and DURATION.
        ''' </summary>
        Public Function GetMicrobiology(ByVal strBmcSlNo As String, ByVal strBmcCnt As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT M.*, I.BMD_COLL, A.ANC_DESC, A.MRC_SEN1, A.MRC_SEN2, A.MRC_SEN3, A.MRC_SEN4, A.ANC_MINIMUM, A.MRC_ANTITAKEN, A.DOZE, A.DURATION " &
                                      "FROM MICRO_RESULT M JOIN LAB_BILL_ITEM I ON I.BMC_SLNO = M.BMC_SLNO AND I.BMC_CNT = M.BMC_CNT " &
                                      "LEFT JOIN MICRO_ANTIBIOTIC A ON A.BMC_SLNO = M.BMC_SLNO AND A.BMC_CNT = M.BMC_CNT " &
                                      "WHERE M.BMC_SLNO = @p0 AND (@p1 = '' OR M.BMC_CNT = @p1) ORDER BY M.BMC_CNT, A.MRA_SLNO", strBmcSlNo & "", strBmcCnt & "")
        End Function

        ''' <summary>
        ''' The glucose tolerance samples of a bill's items (of one item when strBmcCnt is given):
        ''' BMD_COLL, gtc_desc, GTC_FAST (blood), GTC_UNIT, GTC_NORMAL, GTC_URINE and gtc_urunit.
        ''' </summary>
        Public Function GetGlucoseToleranceTest(ByVal strBmcSlNo As String, ByVal strBmcCnt As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT G.BMC_SLNO, G.BMC_CNT, I.BMD_COLL, G.GTC_DESC AS gtc_desc, G.GTC_FAST, G.GTC_UNIT, G.GTC_NORMAL, G.GTC_URINE, G.GTC_URUNIT AS gtc_urunit " &
                                      "FROM GTT_RESULT G JOIN LAB_BILL_ITEM I ON I.BMC_SLNO = G.BMC_SLNO AND I.BMC_CNT = G.BMC_CNT " &
                                      "WHERE G.BMC_SLNO = @p0 AND (@p1 = '' OR G.BMC_CNT = @p1) ORDER BY G.BMC_CNT, G.GTT_SLNO", strBmcSlNo & "", strBmcCnt & "")
        End Function

        ''' <summary>
        ''' The differential counts of a bill's items (of one item when strBmcCnt is given):
        ''' dcc_neutro, dcc_lymph, dcc_eosin, dcc_mono, dcc_baso, dcc_blast, dcc_pmyelo, dcc_myelo,
        ''' dcc_mmyelo and dcc_others.
        ''' </summary>
        Public Function GetDifferentialCountResult(ByVal strBmcSlNo As String, ByVal strBmcCnt As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT * FROM DC_RESULT WHERE BMC_SLNO = @p0 AND (@p1 = '' OR BMC_CNT = @p1) ORDER BY BMC_CNT", strBmcSlNo & "", strBmcCnt & "")
        End Function

        ''' <summary>
        ''' The stool examinations of a bill's items (of one item when strBmcCnt is given):
        ''' SRC_PUS, SRC_RBC, SRC_OVA, SRC_CYST, SRC_TRUPO, SRC_OTHERS and SRC_OCCULT.
        ''' </summary>
        Public Function GetStoolTestResult(ByVal strBmcSlNo As String, ByVal strBmcCnt As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT * FROM STOOL_RESULT WHERE BMC_SLNO = @p0 AND (@p1 = '' OR BMC_CNT = @p1) ORDER BY BMC_CNT", strBmcSlNo & "", strBmcCnt & "")
        End Function

        ''' <summary>
        ''' The semen analyses of a bill's items (of one item when strBmcCnt is given): the
        ''' physical examination, motility in the first and second hour, sperm morphology and the
        ''' general microscopic examination with units and normal values.
        ''' </summary>
        Public Function GetSemenAnalysis(ByVal strBmcSlNo As String, ByVal strBmcCnt As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT * FROM SEMEN_RESULT WHERE BMC_SLNO = @p0 AND (@p1 = '' OR BMC_CNT = @p1) ORDER BY BMC_CNT", strBmcSlNo & "", strBmcCnt & "")
        End Function

        ''' <summary>
        ''' The urine microscopies of a bill's items (of one item when strBmcCnt is given):
        ''' URC_PUS, URC_RBC, URC_EPITH, URC_CRYSTAL, URC_CAST, URC_PARASITE and remarks.
        ''' </summary>
        Public Function GetUrineMicroResult(ByVal strBmcSlNo As String, ByVal strBmcCnt As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT * FROM URINE_MICRO_RESULT WHERE BMC_SLNO = @p0 AND (@p1 = '' OR BMC_CNT = @p1) ORDER BY BMC_CNT", strBmcSlNo & "", strBmcCnt & "")
        End Function
#End Region

#Region "Helpers"
        ''' <summary>
        ''' The column Tsc_Addendumentered (Y once an addendum was written to the item) of a query
        ''' whose table of results, keyed by BMC_SLNO and BMC_CNT, has the alias strAlias.
        ''' </summary>
        Private Function AddendumEntered(ByVal strAlias As String) As String
            Return "CASE WHEN EXISTS (SELECT 1 FROM LAB_ADDENDUM A WHERE A.BMC_SLNO = " & strAlias & ".BMC_SLNO AND A.BMC_CNT = " & strAlias & ".BMC_CNT) " &
                   "THEN 'Y' ELSE 'N' END AS Tsc_Addendumentered "
        End Function

        Private Function DateText(ByVal dtValue As Date) As String
            Return dtValue.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        End Function
#End Region

    End Class

End Namespace
