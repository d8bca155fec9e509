Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PatientFileBLL

#Region "Methods"
        ''' <summary>
        ''' The scanned documents of a patient kept in one of the patient's folders (all the
        ''' patient's documents when no folder is given): PFILEID, FTPFILENAME (the file's name in
        ''' the folder), DESCRIPTION and DOCDATE (the document's own date, null when unknown).
        ''' </summary>
        Public Function Loadfile(ByVal strPtNo As String, ByVal strPhySlNo As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT PFILEID, PT_NO, PHYSLNO, FTPFILENAME, DESCRIPTION, DOCDATE FROM PATIENT_FILE " &
                                      "WHERE PT_NO = @p0 AND (@p1 = '' OR PHYSLNO = @p1) ORDER BY PFILEID", strPtNo & "", strPhySlNo & "")
        End Function
#End Region

    End Class

End Namespace
