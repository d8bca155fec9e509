Namespace Cylaza.Sysatro.CAS.Domain

    Public Class HospitalBLL

        ''' <summary>
        ''' The hospital's row, for the given code or else the signed-in user's (Session("HoCode")).
        ''' </summary>
        Public Function RetrieveAsDt(Optional ByVal strHoCode As String = "") As DataTable
            If strHoCode = "" Then strHoCode = HttpContext.Current.Session("HoCode") & ""
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT HO_CODE, MHC_DESC, MHC_ADDRESS1, MHC_ADDRESS2, MHC_PHONE, MHC_EMAIL, PtImgPath FROM HOSPITAL WHERE HO_CODE = @p0", strHoCode)
        End Function

    End Class

End Namespace
