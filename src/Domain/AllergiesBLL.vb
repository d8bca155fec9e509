Namespace Cylaza.Sysatro.CAS.Domain

    Public Class AllergiesBLL

#Region "Methods"
        ''' <summary>
        ''' The patient's allergies of one kind, at most intMaxRows of them: "D" drug allergies
        ''' (GenericName, MedicineItem), "X" other allergies (ALGYTYPE, OtherAllergy).
        ''' </summary>
        Public Function RetrieveAsDt(ByVal strPtNo As String, ByVal intMaxRows As Integer, ByVal strKind As String) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT ALG_SLNO, PT_NO, ALG_KIND, GenericName, MedicineItem, ALGYTYPE, OtherAllergy FROM ALLERGY " &
                                      "WHERE PT_NO = @p0 AND ALG_KIND = @p1 ORDER BY ALG_SLNO LIMIT @p2", strPtNo & "", strKind, intMaxRows)
        End Function
#End Region

    End Class

End Namespace
