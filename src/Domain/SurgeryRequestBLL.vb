Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Surgery requests with their diagnoses, and the theatre bookings that the surgery
    ''' declaration form prints.
    ''' </summary>
    Public Class SurgeryRequestBLL

#Region "Surgery request"
        ''' <summary>
        ''' The diagnoses of a surgery request (IC_CODE, ICC_DESC, SDN_PRIMARY, SDN_REPORT); a surgery
        ''' code, when given, keeps only that surgery's.
        ''' </summary>
        Public Function GetSurgeryDiagnosis(ByVal strSrSlNo As String, ByVal strSrcCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT SDN_SLNO, SR_SLNO, SRC_CODE, IC_CODE, ICC_DESC, SDN_PRIMARY, SDN_REPORT FROM SURGERY_REQUEST_DIAGNOSIS " &
                                      "WHERE SR_SLNO = @p0 AND (@p1 = '' OR SRC_CODE = @p1) ORDER BY SDN_PRIMARY, SDN_SLNO", strSrSlNo, strSrcCode & "")
        End Function

        ''' <summary>
        ''' A surgery request with its surgeon's name (ReqDoc).
        ''' </summary>
        Public Function GetSurgeryRequestDetails(ByVal strSrSlNo As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT S.*, D.DOC_NAME AS ReqDoc FROM SURGERY_REQUEST S LEFT JOIN DOCTOR D ON D.DO_CODE = S.DO_CODE WHERE S.SR_SLNO = @p0", strSrSlNo)
        End Function
#End Region

#Region "Theatre booking"
        ''' <summary>
        ''' The patient's theatre bookings, the newest first, with the surgeon's name and department
        ''' (DOC_NAME, DPC_DESC) and the patient's marital status (MSC_DESC). A booking day (not
        ''' Date.MinValue), a surgeon and a booking number, when given, keep only those.
        ''' </summary>
        Public Function GetSurgeryDeclarationDetails(ByVal strPtNo As String, ByVal dtBookingDate As Date, ByVal strDoCode As String, ByVal strTbSlNo As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT B.*, D.DOC_NAME, D.DEPT_NAME AS DPC_DESC, P.MarritalStatus AS MSC_DESC FROM THEATRE_BOOKING B " &
                                      "JOIN PATIENT P ON P.PT_NO = B.PT_NO LEFT JOIN DOCTOR D ON D.DO_CODE = B.DO_CODE WHERE " & BookingFilter & " ORDER BY B.BKD_DATE DESC",
                                      BookingFilterValues(strPtNo, dtBookingDate, strDoCode, strTbSlNo))
        End Function

        ''' <summary>
        ''' The surgeries (SRC_DESC) booked in the bookings that GetSurgeryDeclarationDetails finds.
        ''' </summary>
        Public Function GetSurgeryDescription(ByVal strPtNo As String, ByVal dtBookingDate As Date, ByVal strDoCode As String, ByVal strTbSlNo As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT S.TBS_SLNO, S.TB_SLNO, S.SRC_CODE, S.SRC_DESC FROM THEATRE_BOOKING_SURGERY S JOIN THEATRE_BOOKING B ON B.TB_SLNO = S.TB_SLNO " &
                                      "WHERE " & BookingFilter & " ORDER BY S.TB_SLNO, S.TBS_SLNO", BookingFilterValues(strPtNo, dtBookingDate, strDoCode, strTbSlNo))
        End Function

        Private Const BookingFilter As String = "B.PT_NO = @p0 AND (@p1 = '' OR date(B.BKD_DATE) = @p1) AND (@p2 = '' OR B.DO_CODE = @p2) AND (@p3 = '' OR B.TB_SLNO = @p3)"

        Private Function BookingFilterValues(ByVal strPtNo As String, ByVal dtBookingDate As Date, ByVal strDoCode As String, ByVal strTbSlNo As String) As Object()
            Return New Object() {strPtNo & "", If(dtBookingDate = Date.MinValue, "", dtBookingDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)), strDoCode & "", strTbSlNo & ""}
        End Function
#End Region

    End Class

End Namespace
