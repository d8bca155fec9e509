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

        ''' <summary>
        ''' One insurance of a patient by its serial number; an empty InsuranceDto when there is none.
        ''' </summary>
        Public Function GetInsurancesByInsSlNo(ByVal strInsSlNo As String) As InsuranceDto
            Dim objDb As New DatabaseManager
            Dim dtInsurance As DataTable = objDb.GetDataTable("SELECT INSURANCENAME, POLICYNUMBER, INS_MEMBERID FROM PATIENT_INSURANCE WHERE INS_SLNO = @p0", strInsSlNo)
            Dim objInsurance As New InsuranceDto
            If dtInsurance.Rows.Count > 0 Then
                objInsurance.InsuranceName = dtInsurance.Rows(0)("INSURANCENAME") & ""
                objInsurance.PolicyNumber = dtInsurance.Rows(0)("POLICYNUMBER") & ""
                objInsurance.InsuranceMemberID = dtInsurance.Rows(0)("INS_MEMBERID") & ""
            End If
            Return objInsurance
        End Function

    End Class

End Namespace
