Namespace Cylaza.Sysatro.CAS.Domain

    Public Class LabResultBLL

        Public Function GetAddendumResultEntry(ByVal bmc_slno As String, ByVal bmc_cnt As String, ByVal pd_code As String, ByVal tsc_pdcodesub As String, ByVal value5 As String) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function GetDifferentialCountResult(ByVal bMC_SLNO As String, ByVal bMC_CNT As String) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function GetFormatedFormResult(ByVal bMC_SLNO As String, ByVal bMC_CNT As String, ByVal pd_code As String, ByVal tsc_pdcodesub As String) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function GetFreeFormResult(ByVal bMC_SLNO As String, Optional ByVal bMC_CNT As String = Nothing) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function GetGlucoseToleranceTest(ByVal bMC_SLNO As String, ByVal bMC_CNT As String) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function GetHistopathology(ByVal bMC_SLNO As String, ByVal bMC_CNT As String) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function GetInterPretation(ByVal bmc_slno As String, ByVal bmc_cnt As String, ByVal pd_code As String, ByVal pd_code4 As String, ByVal value5 As Object, ByVal value6 As Object, ByVal value7 As String) As Object
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function GetLabResults(ByVal pT_NO As String, ByVal fromdate As Date, ByVal todate As Date, ByVal value4 As String, ByVal value5 As String, ByVal value6 As String, ByVal value7 As String, ByVal doCode As String, ByVal value9 As String, ByVal value10 As Integer, ByVal value11 As String, ByVal value12 As Integer, ByVal value13 As String) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function GetMicrobiology(ByVal bMC_SLNO As String, ByVal bMC_CNT As String) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function GetNormalValue(ByVal bMC_SLNO As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function GetScanResult(ByVal pT_NO As String, ByVal value2 As Date, ByVal value3 As Date, ByVal billNo As String, ByVal serial As String, ByVal value6 As String, ByVal value7 As String, ByVal value8 As String, ByVal value9 As Integer, ByVal value10 As String, ByVal value11 As Integer) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function GetSemenAnalysis(ByVal bMC_SLNO As String, ByVal bMC_CNT As String) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function GetStoolTestResult(ByVal bMC_SLNO As String, ByVal bMC_CNT As String) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

        Public Function GetUrineMicroResult(ByVal bMC_SLNO As String, ByVal bMC_CNT As String) As DataTable
            Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
        End Function

    End Class

End Namespace
