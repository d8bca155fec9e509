Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' The accident register cum wound certificate, its print log, and the police intimation.
    ''' </summary>
    Public Class AccidentRegWoundCertificateBLL

#Region "Look-ups"
        ''' <summary>
        ''' One field of the first row of a table matching a condition (e.g. "MHC_DESC",
        ''' "MULTIHOSPITAL", "MH_CODE='H01'"), as text: "" when there is no such row or value, or "0"
        ''' for a numeric field (strNumeric "Y").
        ''' </summary>
        Public Function GetSpField(ByVal strField As String, ByVal strTable As String, ByVal strCondition As String, ByVal strNumeric As String) As String
            ' Field, table and condition go into the SQL text unchanged, so the condition must
            ' already be a full SQL expression with its own quoting, e.g. MH_CODE='H01'. An empty
            ' condition drops the WHERE, and LIMIT 1 then reads whichever row the database returns
            ' first.
            Dim objDb As New DatabaseManager
            Dim dtResult As DataTable = objDb.GetDataTable("SELECT " & strField & " FROM " & strTable & If(strCondition <> "", " WHERE " & strCondition, "") & " LIMIT 1")
            ' A NULL value is treated exactly like a missing row. Only the first column of the
            ' result is read, so strField should name one column.
            If dtResult.Rows.Count > 0 AndAlso Not IsDBNull(dtResult.Rows(0)(0)) Then
                Return dtResult.Rows(0)(0).ToString()
            End If
            ' strNumeric must be exactly "Y" for the "0" default: "y", "N" or "" all give "".
            Return If(strNumeric = "Y", "0", "")
        End Function
#End Region

#Region "Accident register"
        ''' <summary>
        ''' The patient's newest accident register entry of a visit, with the patient's particulars,
        ''' the medical officer's name and the admission dates; Nothing when there is none. A doctor
        ''' and a patient type (O/I), when given, must match.
        ''' </summary>
        Public Function LoadAccidentRegWoundCert(ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strDoCode As String, ByVal strPatType As String) As AccidentRegWoundCertificateDto
            Dim objDb As New DatabaseManager
            ' Age is the days since PTD_DOB divided by 365.25, cut to a whole number by CAST; e.g.
            ' 3652 days gives 9.998 and so 9. In the address, ', ' || NULL is NULL and IFNULL
            ' turns it into '', so a NULL line leaves no stray comma; an empty-text line still
            ' adds ', '. The patient join is inner, so an entry with no PATIENT row is not found,
            ' while the doctor and admission joins are outer. A parameter of '' (Nothing becomes
            ' '' through & "") switches its filter off, and AR_SLNO DESC picks the newest entry.
            Dim dtCert As DataTable = objDb.GetDataTable("SELECT R.*, P.PTC_PTNAME, P.PTC_SEX, P.Religion, P.Occupation, " &
                                      "CAST((julianday('now') - julianday(P.PTD_DOB)) / 365.25 AS INTEGER) AS PtAge, " &
                                      "P.PTC_LOADD1 || IFNULL(', ' || P.PTC_LOADD2, '') || IFNULL(', ' || P.PTC_LOADD3, '') || IFNULL(', ' || P.PTC_LOADD4, '') AS PtAddr, " &
                                      "D.DOC_NAME, A.IPD_DATE, A.IPD_DISCHARGEDATE FROM ACCIDENT_REGISTER R " &
                                      "JOIN PATIENT P ON P.PT_NO = R.PT_NO LEFT JOIN DOCTOR D ON D.DO_CODE = R.DO_CODE " &
                                      "LEFT JOIN IP_ADMISSION A ON A.IP_NO = R.IP_NO " &
                                      "WHERE R.PT_NO = @p0 AND R.VISIT_NO = @p1 AND (@p2 = '' OR R.DO_CODE = @p2) AND (@p3 = '' OR R.PAT_TYPE = @p3) " &
                                      "ORDER BY R.AR_SLNO DESC LIMIT 1", strPtNo & "", strVisitNo & "", strDoCode & "", strPatType & "")
            ' After the miss is logged, callers get Nothing rather than an empty object and must
            ' test for it before reading fields.
            If dtCert.Rows.Count = 0 Then
                Dim objGen As New GenFunction
                objGen.AddToLogFile("Method : LoadAccidentRegWoundCert, no accident register entry for PT_NO " & strPtNo & ", visit " & strVisitNo)
                Return Nothing
            End If
            Dim drCert As DataRow = dtCert.Rows(0)
            Dim objCert As New AccidentRegWoundCertificateDto
            With objCert
                ' Text columns go through & "", so NULL arrives as "". A column name that the
                ' query does not return makes the DataRow indexer throw.
                .PtNo = drCert("PT_NO") & ""
                .OpPtno = drCert("OP_NO") & ""
                .IpPtno = drCert("IP_NO") & ""
                .DTExam = GetDate(drCert("EXAM_DATE"))
                .PtName = drCert("PTC_PTNAME") & ""
                ' PtAge holds the whole years computed in the query, as text; it is empty when
                ' PTD_DOB is NULL.
                .PtAge = drCert("PtAge") & ""
                .PtSex = drCert("PTC_SEX") & ""
                .PtRelegion = drCert("Religion") & ""
                .PtOccupation = drCert("Occupation") & ""
                .PtFname = drCert("FATHER_NAME") & ""
                .PtAddr = drCert("PtAddr") & ""
                .Idf1 = drCert("IDENT_MARK1") & ""
                .Idf2 = drCert("IDENT_MARK2") & ""
                .WhomBRT = drCert("BROUGHT_BY") & ""
                .Cause = drCert("CAUSE") & ""
                .ClinicalInj = drCert("CLINICAL_INJURIES") & ""
                .Sheets = drCert("SHEETS") & ""
                ' Dying is True only for the exact text "Y"; NULL, "N" or "y" give False.
                .Dying = (drCert("DYING") & "" = "Y")
                .HowPoliceInformed = drCert("HOW_POLICE_INFORMED") & ""
                .PMInformPlace = drCert("PM_INFORM_PLACE") & ""
                .policestation = drCert("POLICE_STATION") & ""
                .station = drCert("STATION") & ""
                .policerptno = drCert("POLICE_REPORT_NO") & ""
                .AccePlace = drCert("ACCIDENT_PLACE") & ""
                .InfoDate = GetDate(drCert("INFORM_DATE"))
                .Invgst = drCert("INVESTIGATIONS") & ""
                .diagnosis = drCert("DIAGNOSIS") & ""
                .WponorPoisn = drCert("WEAPON_OR_POISON") & ""
                ' Both admission dates come from the outer-joined IP_ADMISSION row. An entry with
                ' no matching IP_NO, or a patient not yet discharged, therefore gets
                ' Date.MinValue.
                .AdmDate = GetDate(drCert("IPD_DATE"))
                .DisDate = GetDate(drCert("IPD_DISCHARGEDATE"))
                .DisCondition = drCert("DISCHARGE_CONDITION") & ""
                .InjuryOpinion = drCert("INJURY_OPINION") & ""
                .Remarks = drCert("REMARKS") & ""
                .PayType = drCert("PAY_TYPE") & ""
                .PayNo = drCert("PAY_NO") & ""
                ' MedOfficer is "" when DO_CODE matches no doctor.
                .MedOfficer = drCert("DOC_NAME") & ""
                .DOI = GetDate(drCert("ISSUE_DATE"))
                .IssuedTo = drCert("ISSUED_TO") & ""
                .ReqNo = drCert("REQ_NO") & ""
                .PatientPhoto = drCert("PATIENT_PHOTO") & ""
            End With
            Return objCert
        End Function

        ''' <summary>
        ''' How many times an accident register entry has been printed.
        ''' </summary>
        Public Function LoadPrintCount(ByVal strArSlNo As String) As Integer
            Dim objDb As New DatabaseManager
            ' COUNT(*) returns one row even when nothing matches, so Rows(0) always exists and an
            ' entry never printed gives 0.
            Dim dtCount As DataTable = objDb.GetDataTable("SELECT COUNT(*) AS PrintCount FROM AR_PRINT_LOG WHERE AR_SLNO = @p0", strArSlNo)
            Return CInt(dtCount.Rows(0)("PrintCount"))
        End Function

        ''' <summary>
        ''' Records one print of an accident register entry, with the patient, the visit and the
        ''' printing user's right (O/D). False when there is no such entry.
        ''' </summary>
        Public Function SavePrintLog(ByVal strArSlNo As String, ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strRights As String) As Boolean
            Dim objDb As New DatabaseManager
            ' The log row's AR_SLNO is copied from the register row itself, so the SELECT yields
            ' nothing to insert for an unknown number. PRINT_DATE is the database's local clock,
            ' not the caller's.
            Return objDb.ExecuteNonQuery("INSERT INTO AR_PRINT_LOG (AR_SLNO, PT_NO, VISIT_NO, PRINT_RIGHTS, PRINT_DATE) " &
                                         "SELECT AR_SLNO, @p1, @p2, @p3, datetime('now', 'localtime') FROM ACCIDENT_REGISTER WHERE AR_SLNO = @p0",
                                         strArSlNo, strPtNo, strVisitNo, strRights) > 0
        End Function
#End Region

#Region "Police intimation"
        ''' <summary>
        ''' The patient's newest police intimation of a visit, with the patient's particulars and the
        ''' casualty medical officer's name; Nothing when there is none. A doctor, when given, must match.
        ''' </summary>
        Public Function LoadPoliceIntimation(ByVal strPtNo As String, ByVal strVisitNo As String, ByVal strDoCode As String) As PoliceIntimationDto
            Dim objDb As New DatabaseManager
            ' The age is the same whole-year figure as in the accident register query, while the
            ' three address lines and the mobile number are kept apart rather than joined. Only
            ' the doctor filter is optional here, and PI_SLNO DESC picks the newest intimation.
            Dim dtForm As DataTable = objDb.GetDataTable("SELECT I.*, P.PTC_PTNAME, P.PTC_LOADD1, P.PTC_LOADD2, P.PTC_LOADD3, P.PTC_MOBILE, " &
                                      "CAST((julianday('now') - julianday(P.PTD_DOB)) / 365.25 AS INTEGER) AS PtAge, D.DOC_NAME FROM POLICE_INTIMATION I " &
                                      "JOIN PATIENT P ON P.PT_NO = I.PT_NO LEFT JOIN DOCTOR D ON D.DO_CODE = I.DO_CODE " &
                                      "WHERE I.PT_NO = @p0 AND I.VISIT_NO = @p1 AND (@p2 = '' OR I.DO_CODE = @p2) ORDER BY I.PI_SLNO DESC LIMIT 1",
                                      strPtNo & "", strVisitNo & "", strDoCode & "")
            ' As with the accident register, a miss is logged and Nothing is returned.
            If dtForm.Rows.Count = 0 Then
                Dim objGen As New GenFunction
                objGen.AddToLogFile("Method : LoadPoliceIntimation, no police intimation for PT_NO " & strPtNo & ", visit " & strVisitNo)
                Return Nothing
            End If
            Dim drForm As DataRow = dtForm.Rows(0)
            Dim objForm As New PoliceIntimationDto
            With objForm
                .PIrefno = drForm("PI_REFNO") & ""
                .PIto = drForm("PI_TO") & ""
                ' PIdate is Date.MinValue when PI_DATE is NULL.
                .PIdate = GetDate(drForm("PI_DATE"))
                .PIPtName = drForm("PTC_PTNAME") & ""
                .PIPtAge = drForm("PtAge") & ""
                .PIPtAddr1 = drForm("PTC_LOADD1") & ""
                .PIPtAddr2 = drForm("PTC_LOADD2") & ""
                .PIPtAddr3 = drForm("PTC_LOADD3") & ""
                .PIPtPhno = drForm("PTC_MOBILE") & ""
                .PIPtInjCause = drForm("PI_INJURY_CAUSE") & ""
                ' PIPtCmo is "" when the intimation's DO_CODE matches no doctor.
                .PIPtCmo = drForm("DOC_NAME") & ""
                .PIoption = drForm("PI_OPTION") & ""
                .PIdata1 = drForm("PI_DATA1") & ""
                .PIdata2 = drForm("PI_DATA2") & ""
            End With
            Return objForm
        End Function
#End Region

#Region "Helpers"
        ''' <summary>A DATETIME value, or Date.MinValue for NULL.</summary>
        Private Function GetDate(ByVal objValue As Object) As Date
            ' Date.MinValue stands for NULL, so callers must treat that value as missing rather
            ' than as a real date.
            If IsDBNull(objValue) Then Return Date.MinValue
            ' CDate converts whatever the database returned. A value that is neither a date nor
            ' text that parses as one throws InvalidCastException, which this class does not
            ' catch.
            Return CDate(objValue)
        End Function
#End Region

    End Class

End Namespace
