Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PatientBLL

        ''' <summary>
        ''' The patient's registration row, with the age in years worked out from the date of birth.
        ''' The other filters are matched only when given.
        ''' </summary>
        Public Function GetPatientById(ByVal strPtNo As String, Optional ByVal strPtName As String = "", Optional ByVal strMobile As String = "", Optional ByVal strEmail As String = "", Optional ByVal strDoCode As String = "") As DataTable
            Dim objDb As New DatabaseManager
            Dim dtPatient As DataTable = objDb.GetDataTable("SELECT P.*, CAST((julianday('now') - julianday(P.PTD_DOB)) / 365.25 AS INTEGER) AS PtAge FROM PATIENT P " &
                                      "WHERE P.PT_NO = @p0 AND (@p1 = '' OR P.PTC_PTNAME = @p1) AND (@p2 = '' OR P.PTC_MOBILE = @p2) " &
                                      "AND (@p3 = '' OR P.PTC_EMAIL = @p3) AND (@p4 = '' OR P.DO_CODE = @p4)", strPtNo, strPtName, strMobile, strEmail, strDoCode)
            If dtPatient.Rows.Count = 0 Then
                Dim objGen As New GenFunction
                objGen.AddToLogFile("Method : GetPatientById, no patient with PT_NO " & strPtNo)
            End If
            Return dtPatient
        End Function

        ''' <summary>
        ''' The patient's inpatient admissions (IP_NO, IPD_DATE, ...), the newest first.
        ''' </summary>
        Public Function GetPatientIPDetails(ByVal strPtNo As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT * FROM IP_ADMISSION WHERE PT_NO = @p0 ORDER BY IPD_DATE DESC", strPtNo)
        End Function

    End Class

End Namespace
