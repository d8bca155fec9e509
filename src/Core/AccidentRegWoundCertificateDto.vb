Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' The accident register cum wound certificate of one entry, as LoadAccidentRegWoundCert fills
    ''' it from the register row, the patient, the doctor and the admission. No property has a
    ''' default, so text stays Nothing and dates Date.MinValue until set.
    ''' </summary>
    Public Class AccidentRegWoundCertificateDto

        Public Property AccePlace As String
        ''' <summary>
        ''' The admission and discharge dates come from the linked inpatient admission; each is
        ''' Date.MinValue when there is none.
        ''' </summary>
        Public Property AdmDate As Date
        Public Property Cause As String
        Public Property ClinicalInj As String
        Public Property diagnosis As String
        Public Property DisCondition As String
        Public Property DisDate As Date
        Public Property DOI As Date
        Public Property DTExam As Date
        ''' <summary>
        ''' True only when the register's DYING column is exactly "Y".
        ''' </summary>
        Public Property Dying As Boolean
        Public Property HowPoliceInformed As String
        Public Property Idf1 As String
        Public Property Idf2 As String
        Public Property InfoDate As Date
        Public Property InjuryOpinion As String
        Public Property Invgst As String
        Public Property IpPtno As String
        Public Property IssuedTo As String
        Public Property MedOfficer As String
        Public Property OpPtno As String
        Public Property PatientPhoto As String
        Public Property PayNo As String
        Public Property PayType As String
        Public Property PMInformPlace As String
        Public Property policerptno As String
        Public Property policestation As String
        ''' <summary>
        ''' The address lines are joined with ", ", and NULL lines are skipped.
        ''' </summary>
        Public Property PtAddr As String
        ''' <summary>
        ''' Whole years since birth, as text.
        ''' </summary>
        Public Property PtAge As String
        Public Property PtFname As String
        Public Property PtName As String
        Public Property PtNo As String
        Public Property PtOccupation As String
        Public Property PtRelegion As String
        Public Property PtSex As String
        Public Property Remarks As String
        Public Property ReqNo As String
        Public Property Sheets As String
        Public Property station As String
        Public Property WhomBRT As String
        Public Property WponorPoisn As String
    End Class

End Namespace
