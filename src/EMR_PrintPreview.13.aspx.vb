#Region "Imports"
Imports System.Data
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
#End Region

''' <summary>
''' Members of the page that its other parts call and no part holds.
''' </summary>
Partial Class EMR_PrintPreview

    Inherits System.Web.UI.Page

#Region "Enums"
    ''' <summary>
    ''' The state of an inpatient medicine order, compared with the Status column of the prescriptions.
    ''' </summary>
    Private Enum enumStatus
        [Continue] = 1
        [Stop] = 2
        StopAfterCourse = 3
        StatAndContinue = 4
        Stat = 5
    End Enum

    ''' <summary>
    ''' The kind of visit that vitals are read for.
    ''' </summary>
    Private Enum eVisittype
        Outpatient = 1
        Inpatient = 2
    End Enum
#End Region

#Region "Lab Helpers"
    Private Function NIXString(ByVal rowNumber As Integer) As String
        Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
    End Function

    Private Function Categorize(ByVal header As String, ByVal groupName As String, ByVal groupDesc As Object, ByVal resultDate As Object, ByVal printFlag As Object) As String
        Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
    End Function

    Private Function NL2BR(ByVal text As String) As String
        Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
    End Function

    Private Function ConvertRtfToText(ByVal rtf As Object, ByVal keepParagraphs As Boolean, ByVal htmlEncode As Boolean) As String
        Throw New NotImplementedException("Patient files, lab and radiology (issue 4)")
    End Function
#End Region

#Region "Doctor's Orders"
    Private Sub LoadIPInvestigations()
        Throw New NotImplementedException("Inpatient prints (issue 5)")
    End Sub
#End Region

#Region "Specialty Clinics"
    Private Sub Infertilityprint(ByVal PtNo As String, ByVal VisitNo As String, ByVal DoCode As String, ByVal From As String, ByVal OpnKey As String)
        Throw New NotImplementedException("Specialty clinics (issue 7)")
    End Sub

    Private Function EyeExamSummary(ByVal PtNo As String, ByVal DoCode As String, ByVal VisitNo As String, ByVal Type As String) As String
        Throw New NotImplementedException("Specialty clinics (issue 7)")
    End Function

    Private Function EyeExaminSummary(ByVal PtNo As String, ByVal DoCode As String, ByVal VisitNo As String) As String
        Throw New NotImplementedException("Specialty clinics (issue 7)")
    End Function
#End Region

End Class
