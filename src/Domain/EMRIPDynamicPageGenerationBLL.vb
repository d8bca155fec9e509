Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' The dynamic forms of the EMR: forms of a type (EDN_TYPE) built from elements (sections,
    ''' check boxes that open further elements, labels and fields) whose values are saved per
    ''' consultation.
    ''' </summary>
    Public Class EMRIPDynamicPageGenerationBLL

#Region "Print"
        ''' <summary>
        ''' The print of a form (objDto.EdnType) holding the values saved for the patient
        ''' (objDto.PtNo) at a consultation: OpnKey (outpatient) or IcnSlno (inpatient), or
        ''' PriorOpnKey / PriorIcnSlno when given, an earlier consultation whose values the form
        ''' was opened with. FromDate and ToDate (dd/MM/yyyy), when given, keep only values entered
        ''' on those days or between them. With bPrintSavedDataOnly only the elements holding a
        ''' value are printed (with the sections and check boxes around them); otherwise the whole
        ''' form, empty fields too. dtData is the form's elements with their values as read before
        ''' (Nothing reads them) and strParentSlno the element whose children are printed ("" for
        ''' the whole form). An unknown form gives "".
        ''' </summary>
        Public Function LoadHTMLForDynamicPagePrint(ByVal objDto As EMRIPDynamicPageGenerationDto, ByVal dtData As DataTable, ByVal bPrintSavedDataOnly As Boolean, ByVal strParentSlno As String) As String
            If dtData Is Nothing Then
                dtData = GetFormData(objDto)
            End If
            If strParentSlno = "" Then strParentSlno = "0"

            ' Each element prints through the markup stored for its kind (DYNAMIC_CONTROL_TYPE), with
            ' its label, its saved value and the elements inside it put in.
            Dim sbHtml As New StringBuilder
            For Each drElement As DataRow In dtData.Select("EDN_PARENTSLNO = " & CLng(strParentSlno), "EDN_ORDER, EDN_SLNO")
                Dim strSlno As String = drElement("EDN_SLNO").ToString()
                If bPrintSavedDataOnly AndAlso Not HasSavedValue(dtData, strSlno) Then Continue For

                Dim strMarkup As String = (drElement("EDC_PRINTHTML") & "").Replace("[Label]", HttpUtility.HtmlEncode(drElement("EDC_LABEL") & "")).Replace("[Value]", HttpUtility.HtmlEncode(drElement("ICC_DATA") & ""))
                If strMarkup.Contains("[Children]") Then
                    strMarkup = strMarkup.Replace("[Children]", LoadHTMLForDynamicPagePrint(objDto, dtData, bPrintSavedDataOnly, strSlno))
                End If
                sbHtml.AppendLine(strMarkup)
            Next
            Return sbHtml.ToString()
        End Function
#End Region

#Region "Private"
        ''' <summary>
        ''' The form's elements (EDN_SLNO, EDN_PARENTSLNO, EDN_ORDER, EDC_CONTROLTYPE, EDC_LABEL), each
        ''' with the print markup of its kind (EDC_PRINTHTML) and the value last saved for it at the
        ''' consultation (ICC_DATA, null if none).
        ''' </summary>
        Private Function GetFormData(ByVal objDto As EMRIPDynamicPageGenerationDto) As DataTable
            Dim strOpnKey As String = If(objDto.PriorOpnKey & "" <> "", objDto.PriorOpnKey, objDto.OpnKey & "")
            Dim strIcnSlno As String = If(objDto.PriorIcnSlno & "" <> "", objDto.PriorIcnSlno, objDto.IcnSlno & "")
            Dim strFromDate As String = DatabaseManager.ToSqlDate(objDto.FromDate & "")
            Dim strToDate As String = DatabaseManager.ToSqlDate(objDto.ToDate & "")

            Dim objDb As New DatabaseManager
            Return objDb.GetDataTable("SELECT E.EDN_SLNO, E.EDN_PARENTSLNO, E.EDN_ORDER, E.EDC_CONTROLTYPE, E.EDC_LABEL, T.EDC_PRINTHTML, " &
                                      "(SELECT D.ICC_DATA FROM DYNAMIC_FORM_DATA D WHERE D.EDN_SLNO = E.EDN_SLNO AND D.PT_NO = @p1 " &
                                      "AND ((@p2 <> '' AND D.OPNKEY = @p2) OR (@p3 <> '' AND D.ICNSLNO = @p3)) " &
                                      "AND (@p4 = '' OR date(D.ICD_ENTDATE) >= @p4) AND (@p5 = '' OR date(D.ICD_ENTDATE) <= @p5) " &
                                      "ORDER BY D.ICD_ENTDATE DESC, D.ICC_SLNO DESC LIMIT 1) AS ICC_DATA " &
                                      "FROM DYNAMIC_FORM_ELEMENT E LEFT JOIN DYNAMIC_CONTROL_TYPE T ON T.EDC_CONTROLTYPE = E.EDC_CONTROLTYPE " &
                                      "WHERE E.EDN_TYPE = @p0 ORDER BY E.EDN_ORDER, E.EDN_SLNO",
                                      objDto.EdnType, objDto.PtNo, strOpnKey, strIcnSlno, strFromDate, strToDate)
        End Function

        ''' <summary>
        ''' True when the element, or any element inside it, holds a saved value.
        ''' </summary>
        Private Function HasSavedValue(ByVal dtData As DataTable, ByVal strSlno As String) As Boolean
            For Each drElement As DataRow In dtData.Select("EDN_SLNO = " & CLng(strSlno))
                If drElement("ICC_DATA") & "" <> "" Then Return True
            Next
            For Each drChild As DataRow In dtData.Select("EDN_PARENTSLNO = " & CLng(strSlno))
                If HasSavedValue(dtData, drChild("EDN_SLNO").ToString()) Then Return True
            Next
            Return False
        End Function
#End Region

    End Class

End Namespace
