Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPConsultBLL

#Region "Methods"
        ''' <summary>
        ''' The admission's row (IPD_DATE, the admission date, and the rest), with its ward (nsc_desc).
        ''' </summary>
        Public Function Get_IPAdmissDetails(ByVal strIPNo As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT A.*, W.nsc_desc FROM IP_ADMISSION A LEFT JOIN WARD W ON W.NSC_CODE = A.NSC_CODE WHERE A.IP_NO = @p0", strIPNo & "")
        End Function

        ''' <summary>
        ''' The patient's consultation on the admission on the day of dtConsultDate (the latest of
        ''' that day), under which the day's doctor's orders are kept; an empty IPConsultDto (OpnKey 0)
        ''' when there is none. A doctor, clinical visit or transfer serial, when given, keeps only
        ''' the matching consultations; dtConsultTime, unless Date.MinValue, only the one of that time.
        ''' </summary>
        Public Function GetIPConsultation(ByVal strIPNo As String, ByVal strPtNo As String, ByVal strDoCode As String, ByVal dtConsultDate As Date, ByVal strCvSlno As String, ByVal strTrSlno As String, ByVal dtConsultTime As Date) As IPConsultDto
            Dim objDb As New DatabaseManager
            Dim strConsultTime As String = ""
            If dtConsultTime <> Date.MinValue Then strConsultTime = dtConsultTime.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            Dim dtConsult As DataTable = objDb.GetDataTable("SELECT OPN_KEY, IPOthrAdvice FROM IP_CONSULTATION WHERE IP_NO = @p0 AND PT_NO = @p1 AND (@p2 = '' OR DO_CODE = @p2) " &
                                                            "AND date(ICN_DATE) = date(@p3) AND (@p4 = '' OR CV_SLNO = @p4) AND (@p5 = '' OR TR_SLNO = @p5) " &
                                                            "AND (@p6 = '' OR ICN_DATE = @p6) ORDER BY ICN_DATE DESC, OPN_KEY DESC LIMIT 1",
                                                            strIPNo & "", strPtNo & "", strDoCode & "", dtConsultDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture),
                                                            strCvSlno & "", strTrSlno & "", strConsultTime)
            Dim objConsult As New IPConsultDto
            If dtConsult.Rows.Count > 0 Then
                objConsult.OpnKey = CLng(dtConsult.Rows(0)("OPN_KEY"))
                objConsult.IPOthrAdvice = dtConsult.Rows(0)("IPOthrAdvice") & ""
            End If
            Return objConsult
        End Function
#End Region

    End Class

End Namespace
