Namespace Cylaza.Sysatro.CAS.Domain

    Public Class AppointmentBLL

        Private Shared ReadOnly Columns As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"ApBk_SLNO", "A.ApBk_SLNO"}, {"ApBk_LocalHospitalCode", "A.ApBk_LocalHospitalCode"}, {"ApBk_DoctorCode", "A.ApBk_DoctorCode"}, {"PT_NO", "A.PT_NO"}}

        ''' <summary>
        ''' Appointments matching the criteria, with the description of their source of information.
        ''' </summary>
        Public Function RetrieveAsDt(ByVal objCriteria As Criteria) As DataTable
            Dim lstValues As New List(Of Object)
            Dim strWhere As String = objCriteria.ToWhereClause(Columns, lstValues)
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT A.*, S.IS_DESC FROM APPOINTMENT A LEFT JOIN INFO_SOURCE S ON S.IS_CODE = A.IS_CODE" & strWhere, lstValues.ToArray())
        End Function

        ''' <summary>
        ''' One booked appointment of a hospital, with the hospital's name as LocalHosiptal. A
        ''' schedule, when given, must match too.
        ''' </summary>
        Public Function GetAppointmentInfo(ByVal lngAppSerial As Long, ByVal strLhCode As String, ByVal strSchedule As String, ByVal strStatus As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT A.*, H.MHC_DESC AS LocalHosiptal FROM APPOINTMENT A LEFT JOIN HOSPITAL H ON H.HO_CODE = A.ApBk_LocalHospitalCode " &
                                      "WHERE A.ApBk_SLNO = @p0 AND A.ApBk_LocalHospitalCode = @p1 AND (IFNULL(@p2, '') = '' OR A.ApBk_Schedule = @p2) AND (IFNULL(@p3, '') = '' OR A.ApBk_Status = @p3)",
                                      lngAppSerial, strLhCode, strSchedule, strStatus)
        End Function

        ''' <summary>
        ''' The registered patient that an appointment's visit belongs to, with the age in years.
        ''' </summary>
        Public Function GetPatientInfoFromVisit(ByVal strAppSerial As String, ByVal strLhCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT P.PT_NO, P.PTC_SEX, P.PTD_DOB, P.PTD_DATE, CAST((julianday('now') - julianday(P.PTD_DOB)) / 365.25 AS INTEGER) AS AGE " &
                                      "FROM APPOINTMENT A JOIN PATIENT P ON P.PT_NO = A.PT_NO WHERE A.ApBk_SLNO = @p0 AND A.ApBk_LocalHospitalCode = @p1", strAppSerial, strLhCode)
        End Function

    End Class

End Namespace
