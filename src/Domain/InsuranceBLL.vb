Namespace Cylaza.Sysatro.CAS.Domain

    Public Class InsuranceBLL

        ''' <summary>
        ''' The patient's insurances; without blnIncludeExpired only those valid today or later.
        ''' </summary>
        Public Function GetInsurances(ByVal strPtNo As String, ByVal blnIncludeExpired As Boolean) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT INS_SLNO, PT_NO, INSURANCENAME, POLICYNAME, FROMDATE, TODATE, POLICYNUMBER, INS_MEMBERID FROM PATIENT_INSURANCE " &
                                      "WHERE PT_NO = @p0 AND (@p1 = 1 OR TODATE IS NULL OR date(TODATE) >= date('now', 'localtime'))", strPtNo, If(blnIncludeExpired, 1, 0))
        End Function

        Public Function GetInsurancesByInsSlNo(ByVal lngInsSlNo As Object) As InsuranceDto
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

    End Class

End Namespace
