Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPVitalSignsBLL

#Region "Methods"
        ''' <summary>
        ''' The vital signs charted on an admission, in the order they were taken: VTD_DATE,
        ''' Temperature, FarenHeat, Pulse, Respiration, SBP, DBP, PCO2, SPO2, ETCO2, HCO3, CVP, PH.
        ''' A day (unless Date.MinValue) or the user who charted them, when given, keeps only
        ''' those readings.
        ''' </summary>
        Public Function GetIPPatientVitals(ByVal strIPNo As String, ByVal dtVitalDate As Date, ByVal strUserCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Dim strVitalDay As String = ""
            If dtVitalDate <> Date.MinValue Then strVitalDay = dtVitalDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
            Return objDb.GetDataTable("SELECT VTD_SLNO, IP_NO, VTD_DATE, Temperature, FarenHeat, Pulse, Respiration, SBP, DBP, PCO2, SPO2, ETCO2, HCO3, CVP, PH, USC_CODE " &
                                      "FROM IP_VITAL_SIGNS WHERE IP_NO = @p0 AND (@p1 = '' OR date(VTD_DATE) = @p1) AND (@p2 = '' OR USC_CODE = @p2) ORDER BY VTD_DATE, VTD_SLNO",
                                      strIPNo & "", strVitalDay, strUserCode & "")
        End Function
#End Region

    End Class

End Namespace
