Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' A doctor's settings; the text ones default to "" and EnableTextSelection to False when
    ''' unset.
    ''' </summary>
    Public Class DoctorSettingsDto
        Public Property DirectOPDNumber As String = ""
        Public Property DrConsultType As String = ""
        Public Property EnableTextSelection As Boolean
        Public Property HidePrescHospitalHead As String = ""
        Public Property DefaultDocLabel As String = ""
    End Class

End Namespace
