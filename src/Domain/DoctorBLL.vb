Namespace Cylaza.Sysatro.CAS.Domain

    Public Class DoctorBLL

        Private Shared ReadOnly Columns As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {{"DoCode", "DO_CODE"}}

        ''' <summary>
        ''' The doctors (table alias A) matching a condition written by the caller, e.g.
        ''' "A.DO_CODE = 'D01'", as DoCode, SalutAlias, DocName, DocQualification, DocSpeciality,
        ''' DEPT_NAME and DocRegNo, sorted by an order when one is given. No caller passes the
        ''' last two values.
        ''' </summary>
        Public Function GetDatatable(ByVal strCondition As String, Optional ByVal strOrderBy As String = "", Optional ByVal strValue3 As String = "", Optional ByVal strValue4 As String = "") As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT A.DO_CODE AS DoCode, A.DOC_SALUTATION AS SalutAlias, A.DOC_NAME AS DocName, A.DOC_QUALIFICATION AS DocQualification, " &
                                      "A.DOC_SPECIALITY AS DocSpeciality, A.DEPT_NAME, A.DOC_REGNO AS DocRegNo FROM DOCTOR A" &
                                      If(strCondition <> "", " WHERE " & strCondition, "") & If(strOrderBy <> "", " ORDER BY " & strOrderBy, ""))
        End Function

        ''' <summary>
        ''' The doctor's scanned signature: an image in the SIG column, NULL when none was scanned.
        ''' </summary>
        Public Function GetDoctorSignature(ByVal strDoCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT DO_CODE, SIG FROM DOCTOR WHERE DO_CODE = @p0", strDoCode)
        End Function

        ''' <summary>
        ''' The laser hair removal history taken at a hospital (LASER_HAIR_REMOVAL) in the patient's
        ''' consultations of a visit, those with a history first, the newest first: one row a
        ''' consultation, whose OPN_KEY and history are null when none was taken in it. A doctor or a
        ''' consultation key, when given, keeps only the matching consultation.
        ''' </summary>
        Public Function GetLaserTreatmentDetails(ByVal strDoCode As String, ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strHoCode As String, ByVal strOpnKey As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT L.*, C.VISIT_DATE FROM OP_CONSULTATION C LEFT JOIN LASER_HAIR_REMOVAL L ON L.OPN_KEY = C.OPN_KEY AND L.HO_CODE = @p3 " &
                                      "WHERE (@p0 = '' OR C.DO_CODE = @p0) AND C.PT_NO = @p1 AND C.VISIT_SLNO = @p2 AND (@p4 = '' OR C.OPN_KEY = @p4) " &
                                      "ORDER BY L.OPN_KEY IS NULL, C.VISIT_DATE DESC, C.OPN_KEY DESC", strDoCode & "", strPtNo & "", strVisitNo & "", strHoCode & "", strOpnKey & "")
        End Function

        ''' <summary>
        ''' The medicines of the laser hair removal list (LASER_MEDICINE: MED_CODE, MED_DESC), each with
        ''' the OPN_KEY of the history GetLaserTreatmentDetails gives first (the newest taken at the
        ''' hospital in the patient's visit; null when none) and its answer (MED_TAKEN Y/N; null for a
        ''' medicine not asked about). A doctor or a consultation key, when given, keeps only the
        ''' matching consultation's history.
        ''' </summary>
        Public Function GetMedicineTaken(ByVal strDoCode As String, ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strHoCode As String, ByVal strOpnKey As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT R.OPN_KEY, M.MED_CODE, M.MED_DESC, T.MED_TAKEN FROM LASER_MEDICINE M LEFT JOIN " &
                                      "(SELECT L.LHR_SLNO, L.OPN_KEY FROM LASER_HAIR_REMOVAL L " &
                                      "JOIN OP_CONSULTATION C ON C.OPN_KEY = L.OPN_KEY WHERE L.HO_CODE = @p3 AND (@p0 = '' OR C.DO_CODE = @p0) AND C.PT_NO = @p1 " &
                                      "AND C.VISIT_SLNO = @p2 AND (@p4 = '' OR C.OPN_KEY = @p4) ORDER BY C.VISIT_DATE DESC, C.OPN_KEY DESC LIMIT 1) R ON 1 = 1 " &
                                      "LEFT JOIN LASER_MEDICINE_TAKEN T ON T.LHR_SLNO = R.LHR_SLNO AND T.MED_CODE = M.MED_CODE ORDER BY M.MED_CODE",
                                      strDoCode & "", strPtNo & "", strVisitNo & "", strHoCode & "", strOpnKey & "")
        End Function

        ''' <summary>
        ''' The key (OPN_KEY) of the patient's consultation that stands in a visit, the latest when
        ''' there are several; a doctor, when given, keeps only that doctor's. A visit number names
        ''' one visit across the hospitals, so the hospital code does not narrow the search.
        ''' </summary>
        Public Function GetOpnKey(ByVal strDoCode As String, ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strHoCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT OPN_KEY FROM OP_CONSULTATION WHERE PT_NO = @p1 AND VISIT_SLNO = @p2 AND (@p0 = '' OR DO_CODE = @p0) " &
                                      "AND IFNULL(OPN_CANCELLED, 'N') = 'N' ORDER BY OPN_KEY DESC LIMIT 1", strDoCode & "", strPtNo & "", strVisitNo & "")
        End Function

        ''' <summary>
        ''' The laser hair removal sessions given at a hospital in the patient's visit (LASER_TREATMENT)
        ''' in their order, with their history's OPN_KEY and the date (TrDate) written dd/MM/yyyy. A
        ''' doctor or a consultation key, when given, keeps only the matching consultation's.
        ''' </summary>
        Public Function GetTreatmentDetails(ByVal strDoCode As String, ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strHoCode As String, ByVal strOpnKey As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT L.OPN_KEY, S.Slno, strftime('%d/%m/%Y', S.TR_DATE) AS TrDate, S.Fluence, S.PulseWidth, S.Treatmentarea, S.SideEffect, S.Remark " &
                                      "FROM LASER_TREATMENT S JOIN LASER_HAIR_REMOVAL L ON L.LHR_SLNO = S.LHR_SLNO JOIN OP_CONSULTATION C ON C.OPN_KEY = L.OPN_KEY " &
                                      "WHERE L.HO_CODE = @p3 AND (@p0 = '' OR C.DO_CODE = @p0) AND C.PT_NO = @p1 AND C.VISIT_SLNO = @p2 AND (@p4 = '' OR C.OPN_KEY = @p4) " &
                                      "ORDER BY S.Slno, S.LTR_SLNO", strDoCode & "", strPtNo & "", strVisitNo & "", strHoCode & "", strOpnKey & "")
        End Function

        ''' <summary>
        ''' The doctors matching the criteria (field "DoCode"), each as a DoctorDto.
        ''' </summary>
        Public Function Retrieve(ByVal objCriteria As Criteria) As List(Of DoctorDto)
            Dim lstValues As New List(Of Object)
            Dim strWhere As String = objCriteria.ToWhereClause(Columns, lstValues)
            Dim objDb As New DatabaseManager
            Dim lstDoctors As New List(Of DoctorDto)
            For Each drDoctor As DataRow In objDb.GetDataTable("SELECT * FROM DOCTOR" & strWhere, lstValues.ToArray()).Rows
                lstDoctors.Add(New DoctorDto With {
                    .DoCode = drDoctor("DO_CODE") & "",
                    .Salutation = drDoctor("DOC_SALUTATION") & "",
                    .DocName = drDoctor("DOC_NAME") & "",
                    .DocQualification = drDoctor("DOC_QUALIFICATION") & "",
                    .Speciality = drDoctor("DOC_SPECIALITY") & "",
                    .DepartmentName = drDoctor("DEPT_NAME") & "",
                    .DocRegNo = drDoctor("DOC_REGNO") & ""})
            Next
            Return lstDoctors
        End Function

    End Class

End Namespace
