Namespace Cylaza.Sysatro.CAS.Domain

    Public Class OpConsultBLL

        ''' <summary>
        ''' The admission history written for a patient's visit or admission (strVisitNo), the
        ''' newest first, with the preparing doctor's name (PreParedDoc) and, for an admission, its
        ''' bed (BDC_NO). A patient type, when given, must match by its first letter (O/OP, I/IP).
        ''' </summary>
        Public Function GetAdmissionHistory(ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strPatType As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT H.*, D.DOC_NAME AS PreParedDoc, A.BDC_NO FROM ADMISSION_HISTORY H LEFT JOIN DOCTOR D ON D.DO_CODE = H.DO_CODE " &
                                      "LEFT JOIN IP_ADMISSION A ON A.IP_NO = H.AH_VISITNO AND H.AH_PATTYPE LIKE 'I%' " &
                                      "WHERE H.PT_NO = @p0 AND H.AH_VISITNO = @p1 AND (@p2 = '' OR substr(H.AH_PATTYPE, 1, 1) = substr(@p2, 1, 1)) " &
                                      "ORDER BY H.AHC_EDDATE DESC, H.AH_SLNO DESC", strPtNo & "", strVisitNo & "", strPatType & "")
        End Function

        Public Function GetHeightAndWeightDetails(ByVal value1 As Object, ByVal value2 As Object, ByVal value3 As Object) As DataTable
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

        Public Function GetOpConsultation(ByVal visitNo As String, Optional ByVal pt_no As String = Nothing, Optional ByVal doCode As String = Nothing, Optional ByVal value4 As String = Nothing) As OpConsultDto
            Throw New NotImplementedException("Outpatient slips: prescription, investigations, certificate, immunization (issue 3)")
        End Function

        Public Function GetSavedPatientImages(ByVal pt_No As String, ByVal visitNo As String, ByVal iPNo As String, ByVal doCode As String, ByVal value5 As Integer) As DataTable
            Throw New NotImplementedException("Specialty clinics (issue 7)")
        End Function

    End Class

End Namespace
