Namespace Cylaza.Sysatro.CAS.Domain

    Public Class InvestigationBLL

#Region "MRI requests"
        ''' <summary>
        ''' The patient's MRI requests in a visit, the latest first: MR_SLNO, MR_REQDATE, MR_APPDATE
        ''' (the appointment), Diagnosis, MR_HISTORY, METTALICIMPLANT (Y/N), OTHERS, and VSD_DATE,
        ''' the day of the requesting doctor's consultation in the visit. A doctor, when given,
        ''' keeps only that doctor's requests.
        ''' </summary>
        Public Function GetMRIRequest(ByVal strPtNo As String, ByVal strDoCode As String, ByVal strVisitNo As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT M.*, C.VISIT_DATE AS VSD_DATE FROM MRI_REQUEST M LEFT JOIN OP_CONSULTATION C ON C.VISIT_SLNO = M.VISIT_SLNO " &
                                      "AND C.PT_NO = M.PT_NO AND C.DO_CODE = M.DO_CODE AND IFNULL(C.OPN_CANCELLED, 'N') = 'N' " &
                                      "WHERE M.PT_NO = @p0 AND (@p1 = '' OR M.DO_CODE = @p1) AND M.VISIT_SLNO = @p2 ORDER BY M.MR_SLNO DESC",
                                      strPtNo & "", strDoCode & "", strVisitNo & "")
        End Function

        ''' <summary>
        ''' The studies asked for in an MRI request: MRI_TYPE (R routine, S special, O other) and
        ''' MRI_DESC.
        ''' </summary>
        Public Function GetMRIStudies(ByVal objMrSlNo As Object) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT MRS_SLNO, MR_SLNO, MRI_TYPE, MRI_DESC FROM MRI_REQUEST_STUDY WHERE MR_SLNO = @p0 ORDER BY MRS_SLNO", objMrSlNo)
        End Function
#End Region

        ''' <summary>
        ''' An informed consent of the patient with the surgeon's name (doc_name). A visit or
        ''' admission and a doctor, when given, must match.
        ''' </summary>
        Public Function LoadConsent(ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strDoCode As String, ByVal dblConsentCode As Double) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT C.*, D.DOC_NAME AS doc_name FROM INFORMED_CONSENT C LEFT JOIN DOCTOR D ON D.DO_CODE = C.SURGEON_CODE " &
                                      "WHERE C.PT_NO = @p0 AND (@p1 = '' OR C.VISIT_NO = @p1) AND (@p2 = '' OR C.DO_CODE = @p2) AND C.CONSENT_CODE = @p3",
                                      strPtNo & "", strVisitNo & "", strDoCode & "", dblConsentCode)
        End Function

        ''' <summary>
        ''' The procedures (description) of an informed consent; a procedure type, when given, keeps
        ''' only those.
        ''' </summary>
        Public Function LoadConsentProcedures(ByVal dblConsentCode As Double, ByVal strType As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT CP_SLNO, CONSENT_CODE, CP_TYPE, description FROM CONSENT_PROCEDURE " &
                                      "WHERE CONSENT_CODE = @p0 AND (@p1 = '' OR CP_TYPE = @p1) ORDER BY CP_SLNO", dblConsentCode, strType & "")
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

        ''' <summary>
        ''' The patient's electro-neurophysiology requests of a visit or admission, the newest first,
        ''' with the consultant's name (doc_name). A requesting doctor and a request code, when
        ''' given, keep only those.
        ''' </summary>
        Public Function LoadElectroNeurophysiology(ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strDoCode As String, ByVal strEnCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT E.*, D.DOC_NAME AS doc_name FROM ELECTRO_NEURO_REQUEST E LEFT JOIN DOCTOR D ON D.DO_CODE = E.CONSULTANT_CODE " &
                                      "WHERE E.PT_NO = @p0 AND E.VISIT_NO = @p1 AND (@p2 = '' OR E.DO_CODE = @p2) AND (@p3 = '' OR E.EN_CODE = @p3) ORDER BY E.EN_SLNO DESC",
                                      strPtNo & "", strVisitNo & "", strDoCode & "", strEnCode & "")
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
