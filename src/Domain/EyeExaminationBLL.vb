Namespace Cylaza.Sysatro.CAS.Domain

    Public Class EyeExaminationBLL

#Region "Methods"
        ''' <summary>
        ''' The eye examinations (EYE_EXAMINATION) of a patient's visit by a doctor, the oldest first.
        ''' A patient type (OP or IP), when given, keeps only the examinations of that type.
        ''' </summary>
        Public Function GetEyeExaminations(ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strDoCode As String, ByVal strOpIp As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT * FROM EYE_EXAMINATION WHERE PT_NO = @p0 AND VSC_SLNO = @p1 AND DO_CODE = @p2 AND (@p3 = '' OR OPIP = @p3) " &
                                      "ORDER BY EXAM_DATE, EYE_CODE", strPtNo & "", strVisitNo & "", strDoCode & "", strOpIp & "")
        End Function
#End Region

    End Class

End Namespace
