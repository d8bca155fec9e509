Namespace Cylaza.Sysatro.CAS.Domain

    Public Class OpConsultBLL

#Region "Admission history"
        ''' <summary>
        ''' The latest admission history written for the patient's visit (an IP number, or an
        ''' outpatient visit number), with the name of the doctor who wrote it (PreParedDoc) and,
        ''' for an admission, its bed (BDC_NO). A patient type ('IP', 'OP'), when given, keeps only
        ''' the histories of that type.
        ''' </summary>
        Public Function GetAdmissionHistory(ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strPatientType As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT H.*, D.DOC_NAME AS PreParedDoc, A.BDC_NO FROM ADMISSION_HISTORY H LEFT JOIN DOCTOR D ON D.DO_CODE = H.DO_CODE " &
                                      "LEFT JOIN IP_ADMISSION A ON A.IP_NO = H.VISIT_NO AND H.PAT_TYPE = 'IP' " &
                                      "WHERE H.PT_NO = @p0 AND H.VISIT_NO = @p1 AND (@p2 = '' OR H.PAT_TYPE = @p2) ORDER BY H.AHC_EDDATE DESC, H.AH_SLNO DESC LIMIT 1",
                                      strPtNo & "", strVisitNo & "", strPatientType & "")
        End Function
#End Region

#Region "Consultation"
        ''' <summary>
        ''' The weight and height (OPN_WEIGHT, OPN_HEIGHT) written in the patient's consultation
        ''' with the doctor in a visit.
        ''' </summary>
        Public Function GetHeightAndWeightDetails(ByVal strVisitSlNo As String, ByVal strPtNo As String, ByVal strDoCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT OPN_WEIGHT, OPN_HEIGHT FROM OP_CONSULTATION WHERE VISIT_SLNO = @p0 AND PT_NO = @p1 AND DO_CODE = @p2",
                                      strVisitSlNo, strPtNo, strDoCode)
        End Function

        ''' <summary>
        ''' The consultation with the given key; an empty OpConsultDto (OpnKey 0) when there is none.
        ''' </summary>
        Public Function GetOpConsultation(ByVal lngOpnKey As Long) As OpConsultDto
            Dim objDb As New DatabaseManager
            Return FillConsultation(objDb.GetDataTable("SELECT * FROM OP_CONSULTATION WHERE OPN_KEY = @p0", lngOpnKey))
        End Function

        ''' <summary>
        ''' The patient's consultation with the doctor in a visit, whose cancelled flag is
        ''' strCancelled ("N": the consultation that stands); an empty OpConsultDto when there is none.
        ''' </summary>
        Public Function GetOpConsultation(ByVal strVisitSlNo As String, ByVal strPtNo As String, ByVal strDoCode As String, ByVal strCancelled As String) As OpConsultDto
            Dim objDb As New DatabaseManager
            Return FillConsultation(objDb.GetDataTable("SELECT * FROM OP_CONSULTATION WHERE VISIT_SLNO = @p0 AND PT_NO = @p1 AND DO_CODE = @p2 " &
                                                       "AND IFNULL(OPN_CANCELLED, 'N') = @p3 ORDER BY OPN_KEY DESC LIMIT 1",
                                                       strVisitSlNo & "", strPtNo & "", strDoCode & "", strCancelled & ""))
        End Function

        Private Function FillConsultation(ByVal dtConsultation As DataTable) As OpConsultDto
            Dim objConsult As New OpConsultDto
            If dtConsultation.Rows.Count > 0 Then
                Dim drConsult As DataRow = dtConsultation.Rows(0)
                objConsult.OpnKey = CLng(drConsult("OPN_KEY"))
                objConsult.VisitSlNo = drConsult("VISIT_SLNO") & ""
                objConsult.PatientNo = drConsult("PT_NO") & ""
                objConsult.DoctorCode = drConsult("DO_CODE") & ""
                objConsult.VisitDate = CDate(drConsult("VISIT_DATE"))
                objConsult.InsuranceSlNo = drConsult("INS_SLNO") & ""
                objConsult.HistoryOfComplaints = drConsult("HISTORY_OF_COMPLAINTS") & ""
                objConsult.OtherDiagnosis = drConsult("OTHER_DIAGNOSIS") & ""
                objConsult.OtherInvgst = drConsult("OTHER_INVGST") & ""
                objConsult.OtherPrescriptionAdvices = drConsult("OTHER_PRESC_ADVICE") & ""
                If Not IsDBNull(drConsult("REVIEW_DATE")) Then objConsult.ReviewDate = CDate(drConsult("REVIEW_DATE"))
                objConsult.SignAuthorized = drConsult("SIGN_AUTHORIZED") & ""
            End If
            Return objConsult
        End Function
#End Region

#Region "Images"
        ''' <summary>
        ''' The images saved for a patient (PATIENT_IMAGE: Phy_DESC the folder, FILENAME, Description),
        ''' the oldest first. A visit, an admission, a doctor and an image serial (0: any), when given,
        ''' keep only the matching images.
        ''' </summary>
        Public Function GetSavedPatientImages(ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strIPNo As String, ByVal strDoCode As String, ByVal iImageSlNo As Integer) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT PIM_SLNO, PT_NO, VISIT_NO, IP_NO, DO_CODE, Phy_DESC, FILENAME, Description, PIM_DATE FROM PATIENT_IMAGE " &
                                      "WHERE PT_NO = @p0 AND (@p1 = '' OR VISIT_NO = @p1) AND (@p2 = '' OR IP_NO = @p2) AND (@p3 = '' OR DO_CODE = @p3) " &
                                      "AND (@p4 = 0 OR PIM_SLNO = @p4) ORDER BY PIM_DATE, PIM_SLNO", strPtNo & "", strVisitNo & "", strIPNo & "", strDoCode & "", iImageSlNo)
        End Function
#End Region

    End Class

End Namespace
