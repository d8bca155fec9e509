Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPAdmissionBLL

        ''' <summary>
        ''' The patient's admissions with their ward (nsc_desc) and bed (BDC_NO); only the given
        ''' admission when an IP number is passed.
        ''' </summary>
        Public Function Getdata(ByVal strPtNo As String, Optional ByVal strIPNo As String = "") As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT A.*, W.nsc_desc FROM IP_ADMISSION A LEFT JOIN WARD W ON W.NSC_CODE = A.NSC_CODE " &
                                      "WHERE A.PT_NO = @p0 AND (@p1 = '' OR A.IP_NO = @p1) ORDER BY A.IPD_DATE DESC", strPtNo, strIPNo)
        End Function

    End Class

End Namespace
