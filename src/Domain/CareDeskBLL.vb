Namespace Cylaza.Sysatro.CAS.Domain

    Public Class CareDeskBLL

        Public Function EMR_NursesAssessment(ByVal pt_no As String, ByVal doApproveDocode As String, ByVal opn_key As String, ByVal mhcode As String, ByVal cModule As String, ByVal visitNo As String, ByVal visitDate As String, ByVal entryFrom As String, ByVal fromPrint As String) As String
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function GetEmergencyPhno(ByVal hoCode As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function GetLastNurseNotes(ByVal pT_NO As String, ByVal visitno As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function GetNurseNotes(ByVal pt_no As String, ByVal visitNo As String, ByVal value3 As String) As DataTable
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

        Public Function loadERDischargeSummary(ByVal doCode As String, ByVal pT_NO As String, ByVal visitno As String, ByVal hoCode As String) As Object
            Throw New NotImplementedException("Inpatient prints (issue 5)")
        End Function

    End Class

End Namespace
