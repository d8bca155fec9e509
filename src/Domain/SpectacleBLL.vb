Namespace Cylaza.Sysatro.CAS.Domain

    Public Class SpectacleBLL

#Region "Methods"
        ''' <summary>
        ''' The spectacle prescription of an eye examination (EYE_EXAMINATION), with the patient
        ''' (ptname, ptn_yearage: age in years, PatSacAlias, ptc_mobile, ptc_loadd1, ptc_loadd3...),
        ''' the doctor (doc_name, DocSacAlias, department) and the users who wrote it first (Usc_Name)
        ''' and last (UserName). The examination lngEyeCode of the patient; when it is 0, the
        ''' patient's examinations in the visit strVscSlNo by the doctor, the newest first.
        ''' </summary>
        Public Function GetSpectaclePrescriptionforprint(ByVal strPtNo As String, ByVal strVscSlNo As String, ByVal strDoCode As String, ByVal lngEyeCode As Long) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT E.*, P.PTC_PTNAME AS ptname, CAST((julianday('now') - julianday(P.PTD_DOB)) / 365.25 AS INTEGER) AS ptn_yearage, P.PTC_SEX, " &
                                      "P.PTC_SALUTATION AS PatSacAlias, P.PTC_MOBILE, P.PTC_LOADD1, P.PTC_LOADD3, D.DOC_NAME, D.DOC_SALUTATION AS DocSacAlias, D.DEPT_NAME AS department, " &
                                      "F.USC_NAME AS Usc_Name, M.USC_NAME AS UserName FROM EYE_EXAMINATION E JOIN PATIENT P ON P.PT_NO = E.PT_NO " &
                                      "JOIN DOCTOR D ON D.DO_CODE = E.DO_CODE LEFT JOIN USERS F ON F.USC_CODE = E.ENTRY_USER LEFT JOIN USERS M ON M.USC_CODE = E.MODIFIED_USER " &
                                      "WHERE E.PT_NO = @p0 AND (@p3 <> 0 AND E.EYE_CODE = @p3 OR @p3 = 0 AND E.VSC_SLNO = @p1 AND E.DO_CODE = @p2) " &
                                      "ORDER BY E.EXAM_DATE DESC, E.EYE_CODE DESC", strPtNo & "", strVscSlNo & "", strDoCode & "", lngEyeCode)
        End Function
#End Region

    End Class

End Namespace
