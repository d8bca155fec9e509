Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PhysiotherapyScheduleBLL

        Public Function PhysiodetailsPrint(ByVal pT_NO As String, ByVal physioCode As String, ByVal oPIP As String, ByVal visitNo As String, ByVal doCode As String) As DataTable
            Throw New NotImplementedException("Physiotherapy and dynamic forms (issue 8)")
        End Function

        Public Function PhysioProcedurePrintOPIP(ByVal pT_NO As String, ByVal physioCode As String, ByVal visitNo As String, ByVal doCode As String, ByVal oPIP As String) As DataTable
            Throw New NotImplementedException("Physiotherapy and dynamic forms (issue 8)")
        End Function

    End Class

End Namespace
