Namespace Cylaza.Sysatro.CAS.Domain

    Public Class InvestigationBLL

        Public Function GetMRIRequest(ByVal pt_no As String, ByVal doCode As String, ByVal visitNo As String) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function GetMRIStudies(ByVal mR_SLNO As Object) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function LoadConsent(ByVal pT_NO As String, ByVal visitNo As String, ByVal docode As String, ByVal consentcode As Object) As DataTable
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

        Public Function LoadConsentProcedures(ByVal consentcode As Object, ByVal type2 As String) As DataTable
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

#Region "Investigations after discharge"
        ''' <summary>
        ''' The investigations ordered on an admission for after discharge, with the same columns
        ''' as LoadInvestigations; a doctor, when given, keeps only that doctor's orders.
        ''' </summary>
        Public Function LoadDischargeInvgst(ByVal strIPNo As String, ByVal strDoCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable(InvestigationColumns & "WHERE IP_NO = @p0 AND DISCHARGE = 'Y' AND (@p1 = '' OR DO_CODE = @p1) ORDER BY INV_GROUP, INV_SLNO",
                                      strIPNo & "", strDoCode & "")
        End Function
#End Region

        Public Function LoadElectroNeurophysiology(ByVal pT_NO As String, ByVal strvisitno As String, ByVal dOCODE As String, ByVal encode As String) As DataTable
            Throw New NotImplementedException("Certificates and request forms (issue 6)")
        End Function

#Region "Ordered investigations"
        ''' <summary>
        ''' The investigations ordered in a consultation, read by the slips as Type, Group,
        ''' Description, CPT, Qty, Remarks and FutureDate (the day a later test was asked for, as
        ''' dd/MM/yyyy). A doctor, when given, keeps only that doctor's orders; an order serial (not 0)
        ''' or a type, when given, only those.
        ''' </summary>
        Public Function LoadInvestigations(ByVal lngOpnKey As Long, ByVal intInvSlNo As Integer, ByVal strDoCode As String, ByVal strType As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable(InvestigationColumns & "WHERE OPN_KEY = @p0 AND (@p1 = 0 OR INV_SLNO = @p1) AND (@p2 = '' OR DO_CODE = @p2) " &
                                      "AND (@p3 = '' OR INV_TYPE = @p3) ORDER BY INV_GROUP, INV_SLNO", lngOpnKey, intInvSlNo, strDoCode & "", strType & "")
        End Function

        Private Const InvestigationColumns As String = "SELECT INV_SLNO, OPN_KEY, IP_NO, DO_CODE, INV_TYPE AS Type, INV_GROUP AS ""Group"", Description, CPT, Qty, Remarks, " &
                                                       "strftime('%d/%m/%Y', FUTURE_DATE) AS FutureDate FROM INVESTIGATION_ORDER "
#End Region

    End Class

End Namespace
