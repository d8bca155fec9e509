Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' A doctor's particulars; each property starts as "", so an unfilled one reads as empty text,
    ''' never Nothing.
    ''' </summary>
    Public Class DoctorDto
        Public Property DoCode As String = ""
        Public Property Salutation As String = ""
        Public Property DocName As String = ""
        Public Property DocQualification As String = ""
        Public Property Speciality As String = ""
        Public Property DepartmentName As String = ""
        Public Property DocRegNo As String = ""
    End Class

End Namespace
