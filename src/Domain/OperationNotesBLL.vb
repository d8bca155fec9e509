Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' The anaesthesia records of operations: the record, the people and items in it, and the
    ''' monitoring during the anaesthesia.
    ''' </summary>
    Public Class OperationNotesBLL

#Region "Anaesthesia"
        ''' <summary>
        ''' The patient's anaesthesia record with its theatre (THC_DESC). A doctor, admission or
        ''' visit, when given, keeps it only when it matches.
        ''' </summary>
        Public Function GetAnaesthesiaRecord(ByVal strPtNo As String, ByVal lngAnCode As Long, ByVal strDoCode As String, ByVal strIPNo As String, ByVal strVisitNo As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT R.*, T.THC_DESC FROM ANAESTHESIA_RECORD R LEFT JOIN THEATRE T ON T.THC_CODE = R.THC_CODE " &
                                      "WHERE R.AN_CODE = @p1 AND R.PT_NO = @p0 AND (@p2 = '' OR R.DO_CODE = @p2) AND (@p3 = '' OR R.IP_NO = @p3) " &
                                      "AND (@p4 = '' OR R.VISIT_NO = @p4)", strPtNo & "", lngAnCode, strDoCode & "", strIPNo & "", strVisitNo & "")
        End Function

        ''' <summary>
        ''' The people or items of one kind in an anaesthesia record, in their order: 'SU' surgeons
        ''' and 'AS' anaesthesiologists (DOC_NAME), 'AN' anaesthesia (AS_DESC), 'IM' airway (Ai_DESC,
        ''' Ai_SIZE), 'PR' procedures (SRC_DESC), 'IV' IV access and fluids (IV_DESC), 'RE' regional
        ''' techniques (RE_DESCTECH, RE_DESCMED).
        ''' </summary>
        Public Function GetAnaesthesiaRecordDetails(ByVal strType As String, ByVal lngAnCode As Long) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT A.AND_SLNO, A.AND_TYPE, A.DO_CODE, D.DOC_NAME, A.AND_DESC AS AS_DESC, A.AND_DESC AS Ai_DESC, A.AND_DETAIL AS Ai_SIZE, " &
                                      "A.AND_DESC AS SRC_DESC, A.AND_DESC AS IV_DESC, A.AND_DESC AS RE_DESCTECH, A.AND_DETAIL AS RE_DESCMED " &
                                      "FROM ANAESTHESIA_DETAIL A LEFT JOIN DOCTOR D ON D.DO_CODE = A.DO_CODE WHERE A.AN_CODE = @p1 AND A.AND_TYPE = @p0 ORDER BY A.AND_SLNO",
                                      strType & "", lngAnCode)
        End Function

        ''' <summary>
        ''' The monitoring slots of an anaesthesia (AMD_TIMEFROM, AMD_TIMETO, the AMC_* columns,
        ''' AMN_URINE and the position PO_DESC), in time order; a slot number, unless 0, keeps only
        ''' that slot.
        ''' </summary>
        Public Function GetAnasthesiaMonitoring(ByVal lngAnCode As Long, ByVal lngSlNo As Long) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT M.*, P.PO_DESC FROM ANAESTHESIA_MONITORING M LEFT JOIN PATIENT_POSITION P ON P.PO_CODE = M.PO_CODE " &
                                      "WHERE M.AN_CODE = @p0 AND (@p1 = 0 OR M.AMD_SLNO = @p1) ORDER BY M.AMD_TIMEFROM, M.AMD_SLNO", lngAnCode, lngSlNo)
        End Function
#End Region

    End Class

End Namespace
