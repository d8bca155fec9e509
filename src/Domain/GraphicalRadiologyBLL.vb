Namespace Cylaza.Sysatro.CAS.Domain

    Public Class GraphicalRadiologyBLL

#Region "Methods"
        ''' <summary>
        ''' The radiology ordered on the body picture in a patient's visit, by the day each is for:
        ''' vsd_date, cpt_code, pdc_desc and PDN_RATE of the scan, Organs, Direction, TotalView,
        ''' ClinicalInfo and Instructions. A doctor, when given, keeps only that doctor's orders; an
        ''' order serial, when given, only that order.
        ''' </summary>
        Public Function GetSavedData(ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strDoCode As String, ByVal objOrderSlNo As Object) As DataTable
            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT O.GRO_SLNO, O.VSD_DATE AS vsd_date, P.CPT_CODE AS cpt_code, P.PDC_DESC AS pdc_desc, P.PDN_RATE, O.ORGANS AS Organs, " &
                                      "O.DIRECTION AS Direction, O.TOTALVIEW AS TotalView, O.CLINICALINFO AS ClinicalInfo, O.INSTRUCTIONS AS Instructions " &
                                      "FROM RADIOLOGY_ORDER O JOIN LAB_PROCEDURE P ON P.PD_CODE = O.PD_CODE " &
                                      "WHERE O.PT_NO = @p0 AND O.VISIT_SLNO = @p1 AND (@p2 = '' OR O.DO_CODE = @p2) AND (@p3 IS NULL OR O.GRO_SLNO = @p3) " &
                                      "ORDER BY O.VSD_DATE, O.GRO_SLNO", strPtNo & "", strVisitNo & "", strDoCode & "", objOrderSlNo)
        End Function
#End Region

    End Class

End Namespace
