Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PhysiotherapyBLL

        Public Function GetPhyDocName(ByVal physioCode As String, ByVal pT_NO As String) As DataTable
            Throw New NotImplementedException("Physiotherapy and dynamic forms (issue 8)")
        End Function

        Public Function GetPhysioTherapyDiagnosis(ByVal physioCode As String) As DataTable
            Throw New NotImplementedException("Physiotherapy and dynamic forms (issue 8)")
        End Function

        Public Function GetPreviousResults(ByVal pT_NO As String, ByVal physioFromdate As Date, ByVal physioTodate As Date) As DataTable
            Throw New NotImplementedException("Physiotherapy and dynamic forms (issue 8)")
        End Function

        Public Function LoadPhysioresult(ByVal physioCode As Object, ByVal phyresultdate As Date, ByVal phycnt As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException("Physiotherapy and dynamic forms (issue 8)")
        End Function

        Public Function Physiotherapy(ByVal physioCode As String) As DataTable
            Throw New NotImplementedException("Physiotherapy and dynamic forms (issue 8)")
        End Function

        Public Function PhysioTherapyResult(ByVal physioCode As String) As DataTable
            Throw New NotImplementedException("Physiotherapy and dynamic forms (issue 8)")
        End Function

    End Class

End Namespace
