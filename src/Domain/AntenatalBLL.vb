Namespace Cylaza.Sysatro.CAS.Domain

    Public Class AntenatalBLL

        Public Function LoadAntenatalCourse(ByVal value1 As Integer, ByVal pT_NO As String, ByVal value3 As String) As DataTable
            Throw New NotImplementedException("Specialty clinics (issue 7)")
        End Function

        Public Function LoadAntenatalNotes(ByVal oPN_KEY As Integer, ByVal value2 As String, ByVal value3 As String, ByVal value4 As Date, ByVal value5 As Date, Optional ByVal value6 As String = Nothing) As DataTable
            Throw New NotImplementedException("Specialty clinics (issue 7)")
        End Function

        Public Function LoadObstetricsRemarks(ByVal value1 As Integer, ByVal pT_NO As String) As DataTable
            Throw New NotImplementedException("Specialty clinics (issue 7)")
        End Function

        Public Function LoadPrevCourseDetails(ByVal uTTStartOPNKEY As Integer, ByVal pT_NO As String) As DataTable
            Throw New NotImplementedException("Specialty clinics (issue 7)")
        End Function

        Public Function LoadPrevPregnancyDetails(ByVal value1 As Integer, ByVal pT_NO As String, ByVal value3 As String, ByVal value4 As Object, ByVal value5 As Object) As DataTable
            Throw New NotImplementedException("Specialty clinics (issue 7)")
        End Function

    End Class

End Namespace
