Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' One outpatient consultation (a doctor's part of a visit). An empty one (OpnKey 0) stands for
    ''' a consultation that was not found.
    ''' </summary>
    Public Class OpConsultDto

        Public Property DoctorCode As String = ""
        Public Property HistoryOfComplaints As String = ""
        Public Property InsuranceSlNo As String = ""
        Public Property OpnKey As Long
        Public Property OtherDiagnosis As String = ""
        Public Property OtherInvgst As String = ""
        Public Property OtherPrescriptionAdvices As String = ""
        Public Property PatientNo As String = ""
        Public Property ReviewDate As Date
        Public Property SignAuthorized As String = ""
        Public Property VisitDate As Date
        Public Property VisitSlNo As String = ""
    End Class

End Namespace
