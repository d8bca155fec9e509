Namespace Cylaza.Sysatro.CAS.Domain

    Public Class DoctorBLL

        Private Shared ReadOnly Columns As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {{"DoCode", "DO_CODE"}}

        ''' <summary>
        ''' The doctors (table alias A) meeting strCondition, a condition the page writes itself
        ''' (such as A.DO_CODE = '...'), in the order of strOrderBy when given: DoCode, DocName,
        ''' SalutAlias, DocQualification, DocSpeciality, DeptName and DocRegNo. A department or a
        ''' speciality, when given, keeps only its doctors.
        ''' </summary>
        Public Function GetDatatable(ByVal strCondition As String, ByVal strOrderBy As String, ByVal strDeptName As String, ByVal strSpeciality As String) As DataTable
            Dim objDb As New DatabaseManager
            Dim strSql As String = "SELECT A.DO_CODE AS DoCode, A.DOC_NAME AS DocName, A.DOC_SALUTATION AS SalutAlias, A.DOC_QUALIFICATION AS DocQualification, " &
                                   "A.DOC_SPECIALITY AS DocSpeciality, A.DEPT_NAME AS DeptName, A.DOC_REGNO AS DocRegNo FROM DOCTOR A " &
                                   "WHERE (@p0 = '' OR A.DEPT_NAME = @p0) AND (@p1 = '' OR A.DOC_SPECIALITY = @p1)"
            If strCondition & "" <> "" Then strSql &= " AND (" & strCondition & ")"
            If strOrderBy & "" <> "" Then strSql &= " ORDER BY " & strOrderBy
            Return objDb.GetDataTable(strSql, strDeptName & "", strSpeciality & "")
        End Function

        ''' <summary>
        ''' The doctor's scanned signature: an image in the SIG column, NULL when none was scanned.
        ''' </summary>
        Public Function GetDoctorSignature(ByVal strDoCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT DO_CODE, SIG FROM DOCTOR WHERE DO_CODE = @p0", strDoCode)
        End Function

        Public Function GetLaserTreatmentDetails(ByVal doCode As String, ByVal pT_NO As String, ByVal visitno As String, ByVal hoCode As String, ByVal opnkey As String) As DataTable
            Throw New NotImplementedException("Specialty clinics (issue 7)")
        End Function

        Public Function GetMedicineTaken(ByVal doCode As String, ByVal pT_NO As String, ByVal visitno As String, ByVal hoCode As String, ByVal value5 As String) As DataTable
            Throw New NotImplementedException("Specialty clinics (issue 7)")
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

        Public Function GetTreatmentDetails(ByVal doCode As String, ByVal pT_NO As String, ByVal visitno As String, ByVal hoCode As String, ByVal value5 As String) As DataTable
            Throw New NotImplementedException("Specialty clinics (issue 7)")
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
