Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' Every property is text, including the dates and keys, and none has a default, so each reads
    ''' Nothing until set; callers must parse AdmitDate, FromDate, ToDate and OpnKey themselves.
    ''' </summary>
    Public Class EMRIPDynamicPageGenerationDto

        Public Property AdmitDate As String
        Public Property CModule As String
        Public Property DFC_SLNO As String
        Public Property DoctorCode As String
        Public Property EdnType As String
        Public Property FormAction As String
        Public Property FromDate As String
        Public Property IcnSlno As String
        Public Property IpNo As String
        Public Property OPIP As String
        Public Property OpnKey As String
        Public Property PriorIcnSlno As String
        Public Property PriorOpnKey As String
        Public Property PtNo As String
        Public Property ToDate As String
        Public Property VisitSlNo As String
    End Class

End Namespace
