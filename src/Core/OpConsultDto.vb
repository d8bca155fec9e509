Namespace Cylaza.Sysatro.CAS.Core

    Public Class OpConsultDto

        Public Property DoctorCode As String
        Public Property HistoryOfComplaints As String
        Public Property InsuranceSlNo As String
        Public Property OpnKey As String
        Public Property OtherDiagnosis As String
        Public Property OtherInvgst As String
        Public Property OtherPrescriptionAdvices As String
        Public Property PatientNo As String
        Public Property ReviewDate As String
        Public Property SignAuthorized As String
        Public Property VisitDate As Date
        Public Property VisitSlNo As String
    End Class

End Namespace
