Namespace Cylaza.Sysatro.CAS.Domain

    Public Class VitalsBLL

#Region "Methods"
        ''' <summary>
        ''' The vital signs taken at the patient's visit of a type (1 outpatient, 2 inpatient), in
        ''' the order they were taken: ENT_DATE, Temperature, UNIT_TEMP, Pulse, Respiration, SBP,
        ''' DBP, HR, SPO2, CRT. A day (unless Date.MinValue) keeps only that day's readings;
        ''' strCancelled "N" only the readings that stand.
        ''' </summary>
        Public Function RetrieveByVisitDate(ByVal strPtNo As String, ByVal intVisitType As Integer, ByVal dtVisitDate As Date, ByVal strVisitNo As String, ByVal strCancelled As String) As DataTable
            Dim objDb As New DatabaseManager
            Dim strVisitDay As String = ""
            If dtVisitDate <> Date.MinValue Then strVisitDay = dtVisitDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
            Return objDb.GetDataTable("SELECT VT_SLNO, PT_NO, VISIT_NO, ENT_DATE, Temperature, UNIT_TEMP, Pulse, Respiration, SBP, DBP, HR, SPO2, CRT FROM VITAL_SIGNS " &
                                      "WHERE PT_NO = @p0 AND VISIT_TYPE = @p1 AND VISIT_NO = @p3 AND (@p2 = '' OR date(ENT_DATE) = @p2) " &
                                      "AND (@p4 = '' OR VT_CANCELLED = @p4) ORDER BY ENT_DATE, VT_SLNO",
                                      strPtNo & "", intVisitType, strVisitDay, strVisitNo & "", strCancelled & "")
        End Function
#End Region

    End Class

End Namespace
