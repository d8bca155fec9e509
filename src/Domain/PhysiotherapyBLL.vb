Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Physiotherapy requests (PHYSIOCODE) with their diagnoses, and the notes written at each of
    ''' their sessions.
    ''' </summary>
    Public Class PhysiotherapyBLL

#Region "Request"
        ''' <summary>
        ''' The doctor who asked for a patient's physiotherapy request: doc_name, DOC_QUAL,
        ''' spc_desc and dpc_desc (all null when the request names no doctor); no row when the
        ''' request is not the patient's.
        ''' </summary>
        Public Function GetPhyDocName(ByVal strPhysioCode As String, ByVal strPtNo As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT D.DOC_NAME AS doc_name, D.DOC_QUALIFICATION AS DOC_QUAL, D.DOC_SPECIALITY AS spc_desc, D.DEPT_NAME AS dpc_desc " &
                                      "FROM PHYSIO_REQUEST R LEFT JOIN DOCTOR D ON D.DO_CODE = R.DO_CODE WHERE R.PHYSIOCODE = @p0 AND R.PT_NO = @p1", strPhysioCode, strPtNo)
        End Function

        ''' <summary>
        ''' The request's own row (TREATMENT, dates, duration, doctors...).
        ''' </summary>
        Public Function Physiotherapy(ByVal strPhysioCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT * FROM PHYSIO_REQUEST WHERE PHYSIOCODE = @p0", strPhysioCode)
        End Function

        ''' <summary>
        ''' The diagnoses of a request (DIAG_DESC, PDC_REMARKS) in the order they were entered.
        ''' </summary>
        Public Function GetPhysioTherapyDiagnosis(ByVal strPhysioCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT DIAG_DESC, PDC_REMARKS FROM PHYSIO_DIAGNOSIS WHERE PHYSIOCODE = @p0 ORDER BY PDG_SLNO", strPhysioCode)
        End Function
#End Region

#Region "Notes"
        ''' <summary>
        ''' The procedures of one note of a request, the note being its session count (PHYCNT) on
        ''' the day of dtResultDate: Procedure, Machine, Result, Advice and DoctorName (the
        ''' therapists, joined by commas). strMode is the form the print asks for ("rpt", one row
        ''' per procedure).
        ''' </summary>
        Public Function LoadPhysioresult(ByVal intPhysioCode As Integer, ByVal dtResultDate As Date, ByVal intPhyCnt As Integer, ByVal strMode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT P.PDC_DESC AS ""Procedure"", T.PTD_MACHINE AS Machine, T.SRESULT AS Result, T.ADVICE AS Advice, " &
                                      "(SELECT GROUP_CONCAT(D.DOC_NAME, ',') FROM PHYSIO_NOTE_THERAPIST X JOIN DOCTOR D ON D.DO_CODE = X.DO_CODE WHERE X.PTD_SLNO = T.PTD_SLNO) AS DoctorName " &
                                      "FROM PHYSIO_NOTE N JOIN PHYSIO_NOTE_DETAIL T ON T.PHT_SLNO = N.PHT_SLNO LEFT JOIN PHYSIO_PROCEDURE P ON P.PDC_CODE = T.PDC_CODE " &
                                      "WHERE N.PHYSIOCODE = @p0 AND date(N.PHY_RESULTDATE) = date(@p1) AND N.PHYCNT = @p2 ORDER BY T.PTD_SLNO",
                                      intPhysioCode, dtResultDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture), intPhyCnt)
        End Function

        ''' <summary>
        ''' Every procedure row of every note of a request, by date and session count:
        ''' PHY_RESULTDATE, PHYCNT, sessioncode (0 without a session), SESSIONDESC, PDC_DESC,
        ''' SRESULT and ADVICE. A note with no procedure gives one row whose procedure fields are
        ''' null.
        ''' </summary>
        Public Function PhysioTherapyResult(ByVal strPhysioCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT N.PHY_RESULTDATE, N.PHYCNT, N.PSC_CODE AS sessioncode, S.PSC_DESC AS SESSIONDESC, P.PDC_DESC, T.SRESULT, T.ADVICE " &
                                      "FROM PHYSIO_NOTE N LEFT JOIN PHYSIO_SESSION S ON S.PSC_CODE = N.PSC_CODE LEFT JOIN PHYSIO_NOTE_DETAIL T ON T.PHT_SLNO = N.PHT_SLNO " &
                                      "LEFT JOIN PHYSIO_PROCEDURE P ON P.PDC_CODE = T.PDC_CODE WHERE N.PHYSIOCODE = @p0 ORDER BY N.PHY_RESULTDATE, N.PHYCNT, T.PTD_SLNO", strPhysioCode)
        End Function

        ''' <summary>
        ''' The notes of all the patient's requests written between two days (both included), the
        ''' oldest first: PHYSIOCODE, PHYCNT, PHY_RESULTDATE and PSC_DESC of the note, with
        ''' startdate, reqdate, duration, DOC_NAME and DOC_QUAL of its request.
        ''' </summary>
        Public Function GetPreviousResults(ByVal strPtNo As String, ByVal dtFromDate As Date, ByVal dtToDate As Date) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT N.PHYSIOCODE, N.PHYCNT, N.PHY_RESULTDATE, S.PSC_DESC, R.PHY_STARTDATE AS startdate, R.PHN_REQDATE AS reqdate, R.PHN_DURATION AS duration, " &
                                      "D.DOC_NAME, D.DOC_QUALIFICATION AS DOC_QUAL FROM PHYSIO_NOTE N JOIN PHYSIO_REQUEST R ON R.PHYSIOCODE = N.PHYSIOCODE " &
                                      "LEFT JOIN PHYSIO_SESSION S ON S.PSC_CODE = N.PSC_CODE LEFT JOIN DOCTOR D ON D.DO_CODE = R.DO_CODE " &
                                      "WHERE R.PT_NO = @p0 AND date(N.PHY_RESULTDATE) BETWEEN date(@p1) AND date(@p2) ORDER BY N.PHY_RESULTDATE, N.PHYCNT",
                                      strPtNo, dtFromDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture), dtToDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture))
        End Function
#End Region

    End Class

End Namespace
