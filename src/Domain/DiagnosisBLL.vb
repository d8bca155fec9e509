Namespace Cylaza.Sysatro.CAS.Domain

    Public Class DiagnosisBLL

#Region "Methods"
        ''' <summary>
        ''' The ICD diagnoses written for the patient in a consultation (ICD_CODE, ICD_DESC,
        ''' ICD_LEVEL 1 principal / 2 secondary, ICD_TYPE). A level or type, when given, keeps only
        ''' the matching ones.
        ''' </summary>
        Public Function LoadDiagnosis(ByVal strPtNo As String, ByVal strOpnKey As String, ByVal strIcdLevel As String, ByVal strIcdType As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT DG_SLNO, OPN_KEY, PT_NO, ICD_CODE, ICD_DESC, ICD_LEVEL, ICD_TYPE FROM OP_DIAGNOSIS " &
                                      "WHERE PT_NO = @p0 AND OPN_KEY = @p1 AND (@p2 = '' OR ICD_LEVEL = @p2) AND (@p3 = '' OR ICD_TYPE = @p3) ORDER BY ICD_LEVEL, DG_SLNO",
                                      strPtNo & "", strOpnKey & "", strIcdLevel & "", strIcdType & "")
        End Function
#End Region

    End Class

End Namespace
