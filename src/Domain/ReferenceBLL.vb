Namespace Cylaza.Sysatro.CAS.Domain

    Public Class ReferenceBLL

#Region "Methods"
        ''' <summary>
        ''' The patient's reference (consultation) requests, the newest first, with the name and
        ''' department of the doctor asked (DOCTORTONAME, DocDeptDesc). The requesting doctor, a
        ''' visit day (not Date.MinValue), a request type (R/U/E), a module, a request number and
        ''' the doctor asked, when given, keep only those.
        ''' </summary>
        Public Function GetReferenceItems(ByVal strPtNo As String, ByVal strDoCode As String, ByVal dtVisitDate As Date, ByVal strReqType As String, ByVal strModule As String, ByVal strVrqSlNo As String, ByVal strReqToDoCode As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT R.*, IFNULL(D.DOC_NAME, '') AS DOCTORTONAME, IFNULL(D.DEPT_NAME, '') AS DocDeptDesc FROM REFERENCE_REQUEST R " &
                                      "LEFT JOIN DOCTOR D ON D.DO_CODE = R.VREQTODOCODE WHERE R.PT_NO = @p0 AND (@p1 = '' OR R.DO_CODE = @p1) " &
                                      "AND (@p2 = '' OR date(R.VRD_VISITDATE) = @p2) AND (@p3 = '' OR R.VRC_REQTYPE = @p3) AND (@p4 = '' OR R.CMODULE = @p4) " &
                                      "AND (@p5 = '' OR R.VRQ_SLNO = @p5) AND (@p6 = '' OR R.VREQTODOCODE = @p6) ORDER BY R.VRD_VISITDATE DESC, R.VRQ_SLNO DESC",
                                      strPtNo & "", strDoCode & "", If(dtVisitDate = Date.MinValue, "", dtVisitDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)),
                                      strReqType & "", strModule & "", strVrqSlNo & "", strReqToDoCode & "")
        End Function
#End Region

    End Class

End Namespace
