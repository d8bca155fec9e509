' Builds the printable laser hair removal report for one patient visit and puts it into the page's
' print area. A template file is loaded from disk and passed to the hospital and patient header
' helpers. The report body is then built as an HTML string and swapped in for the [Details]
' placeholder. The body is built from three data calls: the session questionnaire, the medicines
' taken and the treatment sittings. The opnkey request value chooses between two near-identical
' branches: one passes an empty key to every data call, the other passes opnkey through. Any
' exception is logged and swallowed, so the print area is only filled when every step succeeds.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports System.Web.HttpContext
Imports SautinSoft
Imports System.IO
Imports System.Text
Imports System.Data.OleDb
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Web.UI.HtmlControls
Imports System.Web.Script.Serialization

Partial Public Class EMR_PrintPreview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Reads the DoCode, PT_NO, visitno and opnkey request values and the HoCode session value. It
    ''' renders three blocks in order: questionnaire text sections, a General Information box with
    ''' an optional medication table, and a treatment table in its own bordered div. The result goes
    ''' into PrintAreaDiv.InnerHtml. Some locals declared here are never read below.
    ''' </summary>
    Private Sub LoadLaserHairRemovalPrint()
        Dim clsAntenatal As New AntenatalBLL
        Dim genf As New GenFunction
        Dim dt As New DataTable
        Dim sb As New StringBuilder
        Dim DtPtadmn As New DataTable
        Dim strString As String = ""
        Dim sr As System.IO.StreamReader
        Dim HTMl As String = ""
        Dim Drnotes As String = ""
        Dim clsDoctor As New DoctorBLL
        Dim dtTemp As New DataTable
        Dim dtTreatmentTempSection As New DataTable

        Try
            ' The title is set before anything that can throw. If a later step fails, the page
            ' still shows this heading, while the print area keeps its markup default.
            spTitle.InnerText = "Laser Hair Removal"

            Dim RootDirectory As String = Server.MapPath("~") & "\" & "html\"
            Dim fi As New System.IO.FileInfo(RootDirectory & "LaserHairRemoval.html")
            sr = fi.OpenText
            ' The whole template is HTML-decoded once here. Any entity-encoded markup in the file
            ' becomes live HTML before the placeholders are replaced.
            strString = Server.HtmlDecode(sr.ReadToEnd)
            sr.Close()

            ' The template text is handed to the hospital header helper and then to PatientDetails
            ' before this method does its own [Heading] and [Details] replacements.
            genf.HospitalInformation(strString, "")
            PatientDetails(strString)

            strString = strString.Replace("[Heading]", "Laser Hair Removal")

            Dim strDetails As String = String.Empty
            Dim sb1 As New System.Text.StringBuilder
            Dim sb2 As New System.Text.StringBuilder

            ' The opnkey value must be present in the request. If it is absent, Request returns
            ' Nothing, the Length call throws, and the catch logs it. An empty value selects this
            ' branch, which passes an empty string as the last argument of each data call.
            If Request("opnkey").Length = 0 Then
                dtTemp = clsDoctor.GetLaserTreatmentDetails(Request("DoCode"), Request("PT_NO"), Request("visitno"), Session("HoCode"), "")

                ' When the lookup returns no rows, a blank row is added so every Rows(0) access
                ' below still works. All its columns are DBNull, so the free-text sections are
                ' skipped, the flags print No and diabetes prints None.
                If dtTemp.Rows.Count = 0 Then
                    dt.Clear()
                    dtTemp.Rows.Add(dtTemp.NewRow())
                Else
                    If (dtTemp.Columns.Contains("OPN_KEY") AndAlso dtTemp.Rows(0)("OPN_KEY") Is DBNull.Value) Then
                        dt.Clear()
                    End If
                End If

                ' Every questionnaire block goes inside a single outer table. Each section is a
                ' title row followed by a content row.
                sb1.AppendLine("<div id='DivMain' class='FLM10 TSDashBoard LGBorder ' style='width: 100%;padding:6px;box-sizing:border-box;'>")
                sb1.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>")

                ' IIf evaluates both arms, so HtmlEncode runs even for a DBNull value.
                ' DBNull.ToString gives an empty string, so that call does not throw. The text is
                ' encoded, so characters such as < in the notes print as text. pre-wrap keeps the
                ' line breaks that were typed.
                strDetails = IIf(dtTemp.Rows(0)("EARLIER_SESSION") Is DBNull.Value, "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & Server.HtmlEncode(dtTemp.Rows(0)("EARLIER_SESSION").ToString) & "</td></tr>")
                If strDetails <> String.Empty Then
                    ' The title row is only emitted with its content row. A DBNull column leaves
                    ' no empty heading behind.
                    sb1.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>Earlier Session Taken</td></tr>")
                    sb1.AppendLine(strDetails)
                End If

                strDetails = String.Empty
                strDetails = IIf(dtTemp.Rows(0)("LAST_SESSION") Is DBNull.Value, "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & Server.HtmlEncode(dtTemp.Rows(0)("LAST_SESSION").ToString) & "</td></tr>")
                If strDetails <> String.Empty Then
                    sb1.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>Last Session Taken</td></tr>")
                    sb1.AppendLine(strDetails)
                End If

                strDetails = String.Empty
                strDetails = IIf(dtTemp.Rows(0)("HERPES_SIMPLEX") Is DBNull.Value, "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & Server.HtmlEncode(dtTemp.Rows(0)("HERPES_SIMPLEX").ToString) & "</td></tr>")
                If strDetails <> String.Empty Then
                    sb1.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>H/O Herpes Simplex</td></tr>")
                    sb1.AppendLine(strDetails)
                End If

                strDetails = String.Empty
                strDetails = IIf(dtTemp.Rows(0)("EPILEPSY") Is DBNull.Value, "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & Server.HtmlEncode(dtTemp.Rows(0)("EPILEPSY").ToString) & "</td></tr>")
                If strDetails <> String.Empty Then
                    sb1.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>H/O Epilepsy</td></tr>")
                    sb1.AppendLine(strDetails)
                End If

                strDetails = String.Empty
                strDetails = IIf(dtTemp.Rows(0)("KELOIDAL_TENDANCY") Is DBNull.Value, "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & Server.HtmlEncode(dtTemp.Rows(0)("KELOIDAL_TENDANCY").ToString) & "</td></tr>")
                If strDetails <> String.Empty Then
                    sb1.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>H/O Keloidal Tendency</td></tr>")
                    sb1.AppendLine(strDetails)
                End If

                strDetails = String.Empty
                Dim strAnswer As String = String.Empty
                ' Only an exact "Y" shows Yes; DBNull, "N", lowercase "y" or anything else show
                ' No. strAnswer is always set here, so the test below always passes and the row
                ' is always emitted.
                If Not IsDBNull(dtTemp.Rows(0)("PREGNENT")) AndAlso dtTemp.Rows(0)("PREGNENT").ToString = "Y" Then
                    strAnswer = "Yes"
                Else
                    strAnswer = "No"
                End If
                If strAnswer <> String.Empty Then
                    ' The flag rows are collected in strDetails rather than written straight to
                    ' sb1. They are later wrapped in their own inner table inside the General
                    ' Information box.
                    strDetails = strDetails + "</tr><td>Pregnancy:</td><td><b>" + strAnswer + "</b></td></tr>"
                End If

                strAnswer = String.Empty
                If Not IsDBNull(dtTemp.Rows(0)("ABNORMAL_BLEEDING")) AndAlso dtTemp.Rows(0)("ABNORMAL_BLEEDING").ToString = "Y" Then
                    strAnswer = "Yes"
                Else
                    strAnswer = "No"
                End If
                If strAnswer <> String.Empty Then
                    strDetails = strDetails + "<tr><td>Bleeding Abnormality:</td><td><b>" + strAnswer + "</b></td></tr>"
                End If

                strAnswer = String.Empty
                If Not IsDBNull(dtTemp.Rows(0)("PSORIASIS")) AndAlso dtTemp.Rows(0)("PSORIASIS").ToString = "Y" Then
                    strAnswer = "Yes"
                Else
                    strAnswer = "No"
                End If
                If strAnswer <> String.Empty Then
                    strDetails = strDetails + "<tr><td>Psoriasis:</td><td><b>" + strAnswer + "</b></td></tr>"
                End If

                strAnswer = String.Empty
                ' Diabetes has three outcomes, unlike the yes/no flags. For example, "Y" gives
                ' Stable, "N" gives UnStable, and any other text or DBNull gives None.
                If Not dtTemp.Rows(0)("DIABETES") Is DBNull.Value Then
                    If dtTemp.Rows(0)("DIABETES").ToString = "Y" Then
                        strAnswer = "Stable"
                    ElseIf dtTemp.Rows(0)("DIABETES").ToString = "N" Then
                        strAnswer = "UnStable"
                    Else
                        strAnswer = "None"
                    End If
                Else
                    strAnswer = "None"
                End If
                If strAnswer <> String.Empty Then
                    strDetails = strDetails + "<tr><td>H/O Diabetes :</td><td><b>" + strAnswer + "</b></td></tr>"
                End If

                ' lab first holds the medication table rows. It is reset and reused for the
                ' treatment rows further down.
                Dim lab As String = String.Empty
                Dim dtMedicines As DataTable
                ' The medicine lookup takes the same doctor, patient, visit and HoCode arguments
                ' as the questionnaire lookup.
                dtMedicines = clsDoctor.GetMedicineTaken(Request("DoCode"), Request("PT_NO"), Request("visitno"), Session("HoCode"), "")
                If dtMedicines.Rows.Count > 0 Then
                    ' The header row is added as soon as any medicine row exists, before the
                    ' OPN_KEY and MED_TAKEN checks. If those checks exclude every row, a
                    ' header-only table is still printed.
                    lab += "<tr><td class='TableHead' style='width:10%;'  >Slno</td>"
                    lab += "<td class='TableHead' style='width:90%;'>Medicine</td></tr>"

                    ' Only the first row's OPN_KEY is checked. If it is DBNull, no medicine rows
                    ' are listed, whatever the other rows hold.
                    If (dtMedicines.Columns.Contains("OPN_KEY") AndAlso dtMedicines.Rows(0)("OPN_KEY") Is DBNull.Value) Then
                    Else
                        ' Only rows with MED_TAKEN exactly 'Y' are listed. The count check comes
                        ' first because CopyToDataTable throws on an empty row set. For example,
                        ' five rows with two marked 'Y' become a two-row table.
                        If dtMedicines.Select("MED_TAKEN='Y'").Count > 0 Then
                            dtMedicines = dtMedicines.Select("MED_TAKEN='Y'").CopyToDataTable
                            For i As Integer = 0 To dtMedicines.Rows.Count - 1
                                ' The serial number is the position in the filtered table, so
                                ' listed medicines are always numbered 1, 2, 3 and so on with no
                                ' gaps.
                                lab += "<tr><td>" + CType(i + 1, String) + "</td>"
                                lab += "<td>" + Server.HtmlEncode(dtMedicines.Rows(i)("MED_DESC").ToString) + "</td></tr>"
                            Next
                        End If
                    End If
                End If

                ' The pregnancy row is always appended, so strDetails is never empty here and
                ' General Information always prints. The medication table is nested inside this
                ' check, so it only prints alongside that box.
                If strDetails <> String.Empty Then
                    sb1.AppendLine("<tr><td class='PrintSubTitle' style='text-transform: capitalize !important;'><span>General Information</span></td></tr>")
                    sb1.AppendLine("<tr><td><div class='W40 FLM10 TSDashBoard LGBorder '><table >" + strDetails + "</table></div></td></tr>")
                    If lab <> String.Empty Then
                        sb1.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>Medication (in last 6 months)</td></tr>")
                        sb1.AppendLine("<tr><td><div class='W40  LGBorder '><table style='width:99%;' class='TableData FS11 TableDataHover'>" + lab + "</table></div>")
                        sb1.AppendLine("  </td></tr>")
                    End If
                End If


                ' The outer questionnaire table and div are closed before the treatment block.
                ' This makes the treatment section a sibling div rather than a row of that table.
                sb1.AppendLine("</table>")
                sb1.AppendLine("</div>")

                Dim dtTreatment As DataTable
                ' The treatment lookup uses the same argument set as the two lookups above it.
                dtTreatment = clsDoctor.GetTreatmentDetails(Request("DoCode"), Request("PT_NO"), Request("visitno"), Session("HoCode"), "")
                If dtTreatment.Rows.Count > 0 Then
                    ' As with medicines, a DBNull OPN_KEY on the first row suppresses the block.
                    ' Here the whole treatment section is left out, header included.
                    If ((dtTreatment.Columns.Contains("OPN_KEY") AndAlso dtTreatment.Rows(0)("OPN_KEY") Is DBNull.Value)) Then
                    Else

                        ' The medication markup has already been written into sb1, so lab can be
                        ' cleared and rebuilt for the treatment rows.
                        lab = String.Empty
                        lab += "<tr><td class='TableHead' style='width:5%;'  >Slno</td>"
                        lab += "<td class='TableHead' style='width:7%;'>Date</td>"
                        lab += "<td class='TableHead' style='width:10%;'>Fluence</td>"
                        lab += "<td class='TableHead' style='width:10%;'>Pulse Width</td>"
                        lab += "<td class='TableHead' style='width:20%;'>Treatment Area</td>"
                        lab += "<td class='TableHead' style='width:20%;'>Side Effects</td>"
                        lab += "<td class='TableHead' style='width:30%;'>Remarks</td></tr>"
                        For i As Integer = 0 To dtTreatment.Rows.Count - 1
                            ' Treatment rows show the Slno value from the data, unlike the
                            ' medication list, which numbers rows itself. Every cell is
                            ' HTML-encoded before insertion.
                            lab += "<tr><td style='width:3%;    vertical-align: top;'>" + Server.HtmlEncode(dtTreatment.Rows(i)("Slno").ToString) + "</td>"
                            ' TrDate is turned into text by concatenating it onto an empty string,
                            ' whereas the other columns call ToString.
                            lab = lab + "<td style='width:7%;    vertical-align: top;'>" & Server.HtmlEncode("" & dtTreatment.Rows(i)("TrDate")) & "</td>"
                            lab += "<td style='width:10%;    vertical-align: top;    vertical-align: top;'>" + Server.HtmlEncode(dtTreatment.Rows(i)("Fluence").ToString) + "</td>"
                            lab += "<td style='width:10%;    vertical-align: top;'>" + Server.HtmlEncode(dtTreatment.Rows(i)("PulseWidth").ToString) + "</td>"
                            lab += "<td style='width:20%;    vertical-align: top;white-space: normal;word-break: break-word;'>" + Server.HtmlEncode(dtTreatment.Rows(i)("Treatmentarea").ToString) + "</td>"
                            lab += "<td style='width:20%;    vertical-align: top;white-space: normal;word-break: break-word;'>" + Server.HtmlEncode(dtTreatment.Rows(i)("SideEffect").ToString) + "</td>"
                            ' Remarks sit in a div capped at 90% width with hidden overflow and an
                            ' ellipsis style. Long remarks may be visually cut off in the
                            ' printout.
                            lab += "<td style='width:30%;    vertical-align: top;white-space: normal;word-break: break-word;'><div style=' width: 90%;max-width: 90%;overflow: hidden;text-overflow: ellipsis !important;'>" + Server.HtmlEncode(dtTreatment.Rows(i)("Remark").ToString) + "<div/></td></tr>"
                        Next

                        ' The treatment block is only appended when rows passed the OPN_KEY check.
                        ' With no sittings recorded, the report ends after the questionnaire.
                        sb1.AppendLine("<div class='FLM10 TSDashBoard LGBorder ' style='width: 100%;padding:6px;box-sizing:border-box;'>")
                        sb1.AppendLine("<span class='PrintSubTitle' style='text-transform: capitalize !important;'>Treatment</span>")
                        sb1.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;' cellspacing='0' cellpadding='0'>" + lab)
                        sb1.AppendLine("</table>")
                        sb1.AppendLine("</div>")
                    End If
                End If

            Else

                ' This branch repeats the one above, but passes the opnkey request value to each
                ' of the three lookups. It also adds a 2px top margin to the two inner boxes. A
                ' change to either branch usually needs the same change in the other.
                dtTemp = clsDoctor.GetLaserTreatmentDetails(Request("DoCode"), Request("PT_NO"), Request("visitno"), Session("HoCode"), Request("opnkey"))

                ' An empty result is padded with a blank row, as in the first branch, so the
                ' Rows(0) reads below do not fail.
                If dtTemp.Rows.Count = 0 Then
                    dt.Clear()
                    dtTemp.Rows.Add(dtTemp.NewRow())
                Else
                    If (dtTemp.Columns.Contains("OPN_KEY") AndAlso dtTemp.Rows(0)("OPN_KEY") Is DBNull.Value) Then
                        dt.Clear()
                    End If
                End If

                ' Same outer container and table as the first branch. It is closed again before
                ' the treatment section.
                sb1.AppendLine("<div id='DivMain' class='FLM10 TSDashBoard LGBorder ' style='width: 100%;padding:6px;box-sizing:border-box;'>")
                sb1.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>")

                ' Same DBNull-to-empty rule as the first branch: a section prints only when its
                ' column holds a value.
                strDetails = IIf(dtTemp.Rows(0)("EARLIER_SESSION") Is DBNull.Value, "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & Server.HtmlEncode(dtTemp.Rows(0)("EARLIER_SESSION").ToString) & "</td></tr>")
                If strDetails <> String.Empty Then
                    sb1.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>Earlier Session Taken</td></tr>")
                    sb1.AppendLine(strDetails)
                End If

                strDetails = String.Empty
                strDetails = IIf(dtTemp.Rows(0)("LAST_SESSION") Is DBNull.Value, "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & Server.HtmlEncode(dtTemp.Rows(0)("LAST_SESSION").ToString) & "</td></tr>")
                If strDetails <> String.Empty Then
                    sb1.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>Last Session Taken</td></tr>")
                    sb1.AppendLine(strDetails)
                End If

                strDetails = String.Empty
                strDetails = IIf(dtTemp.Rows(0)("HERPES_SIMPLEX") Is DBNull.Value, "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & Server.HtmlEncode(dtTemp.Rows(0)("HERPES_SIMPLEX").ToString) & "</td></tr>")
                If strDetails <> String.Empty Then
                    sb1.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>H/O Herpes Simplex</td></tr>")
                    sb1.AppendLine(strDetails)
                End If

                strDetails = String.Empty
                strDetails = IIf(dtTemp.Rows(0)("EPILEPSY") Is DBNull.Value, "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & Server.HtmlEncode(dtTemp.Rows(0)("EPILEPSY").ToString) & "</td></tr>")
                If strDetails <> String.Empty Then
                    sb1.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>H/O Epilepsy</td></tr>")
                    sb1.AppendLine(strDetails)
                End If

                strDetails = String.Empty
                strDetails = IIf(dtTemp.Rows(0)("KELOIDAL_TENDANCY") Is DBNull.Value, "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & Server.HtmlEncode(dtTemp.Rows(0)("KELOIDAL_TENDANCY").ToString) & "</td></tr>")
                If strDetails <> String.Empty Then
                    sb1.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>H/O Keloidal Tendency</td></tr>")
                    sb1.AppendLine(strDetails)
                End If

                strDetails = String.Empty
                Dim strAnswer As String = String.Empty
                ' Only an exact "Y" prints Yes. DBNull or any other value prints No, so this row,
                ' and with it the General Information box, is always emitted.
                If Not IsDBNull(dtTemp.Rows(0)("PREGNENT")) AndAlso dtTemp.Rows(0)("PREGNENT").ToString = "Y" Then
                    strAnswer = "Yes"
                Else
                    strAnswer = "No"
                End If
                If strAnswer <> String.Empty Then
                    strDetails = strDetails + "</tr><td>Pregnancy:</td><td><b>" + strAnswer + "</b></td></tr>"
                End If

                strAnswer = String.Empty
                If Not IsDBNull(dtTemp.Rows(0)("ABNORMAL_BLEEDING")) AndAlso dtTemp.Rows(0)("ABNORMAL_BLEEDING").ToString = "Y" Then
                    strAnswer = "Yes"
                Else
                    strAnswer = "No"
                End If
                If strAnswer <> String.Empty Then
                    strDetails = strDetails + "<tr><td>Bleeding Abnormality:</td><td><b>" + strAnswer + "</b></td></tr>"
                End If

                strAnswer = String.Empty
                If Not IsDBNull(dtTemp.Rows(0)("PSORIASIS")) AndAlso dtTemp.Rows(0)("PSORIASIS").ToString = "Y" Then
                    strAnswer = "Yes"
                Else
                    strAnswer = "No"
                End If
                If strAnswer <> String.Empty Then
                    strDetails = strDetails + "<tr><td>Psoriasis:</td><td><b>" + strAnswer + "</b></td></tr>"
                End If

                strAnswer = String.Empty
                ' The diabetes mapping matches the first branch: "Y" gives Stable, "N" gives
                ' UnStable, and anything else gives None.
                If Not dtTemp.Rows(0)("DIABETES") Is DBNull.Value Then
                    If dtTemp.Rows(0)("DIABETES").ToString = "Y" Then
                        strAnswer = "Stable"
                    ElseIf dtTemp.Rows(0)("DIABETES").ToString = "N" Then
                        strAnswer = "UnStable"
                    Else
                        strAnswer = "None"
                    End If
                Else
                    strAnswer = "None"
                End If
                If strAnswer <> String.Empty Then
                    strDetails = strDetails + "<tr><td>H/O Diabetes :</td><td><b>" + strAnswer + "</b></td></tr>"
                End If

                Dim lab As String = String.Empty
                Dim dtMedicines As DataTable
                ' The medicine list is filtered by opnkey here. The MED_TAKEN='Y' filter and
                ' 1-based numbering below then apply as before.
                dtMedicines = clsDoctor.GetMedicineTaken(Request("DoCode"), Request("PT_NO"), Request("visitno"), Session("HoCode"), Request("opnkey"))
                If dtMedicines.Rows.Count > 0 Then
                    lab += "<tr><td class='TableHead' style='width:10%;'  >Slno</td>"
                    lab += "<td class='TableHead' style='width:90%;'>Medicine</td></tr>"

                    If (dtMedicines.Columns.Contains("OPN_KEY") AndAlso dtMedicines.Rows(0)("OPN_KEY") Is DBNull.Value) Then
                    Else
                        ' The count check guards CopyToDataTable, which cannot build a table from
                        ' zero rows.
                        If dtMedicines.Select("MED_TAKEN='Y'").Count > 0 Then
                            dtMedicines = dtMedicines.Select("MED_TAKEN='Y'").CopyToDataTable
                            For i As Integer = 0 To dtMedicines.Rows.Count - 1
                                lab += "<tr><td>" + CType(i + 1, String) + "</td>"
                                lab += "<td>" + Server.HtmlEncode(dtMedicines.Rows(i)("MED_DESC").ToString) + "</td></tr>"
                            Next
                        End If
                    End If
                End If

                ' Both inner boxes get margin-top:2px in this branch only. Otherwise the layout
                ' matches the first branch.
                If strDetails <> String.Empty Then
                    sb1.AppendLine("<tr><td class='PrintSubTitle' style='text-transform: capitalize !important;'><span>General Information</span></td></tr>")
                    sb1.AppendLine("<tr><td><div class='W40 FLM10 TSDashBoard LGBorder ' style='margin-top:2px;'><table >" + strDetails + "</table></div></td></tr>")
                    If lab <> String.Empty Then
                        sb1.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>Medication (in last 6 months)</td></tr>")
                        sb1.AppendLine("<tr><td><div class='W40  LGBorder '  style='margin-top:2px;'><table style='width:99%;' class='TableData FS11 TableDataHover'>" + lab + "</table></div>")
                        sb1.AppendLine("  </td></tr>")
                    End If
                End If


                sb1.AppendLine("</table>")
                sb1.AppendLine("</div>")

                Dim dtTreatment As DataTable
                ' The treatment sittings are looked up with the same opnkey, so all three blocks
                ' describe the same selection.
                dtTreatment = clsDoctor.GetTreatmentDetails(Request("DoCode"), Request("PT_NO"), Request("visitno"), Session("HoCode"), Request("opnkey"))
                If dtTreatment.Rows.Count > 0 Then
                    ' A DBNull OPN_KEY on the first treatment row drops the whole treatment
                    ' section.
                    If ((dtTreatment.Columns.Contains("OPN_KEY") AndAlso dtTreatment.Rows(0)("OPN_KEY") Is DBNull.Value)) Then
                    Else

                        lab = String.Empty
                        lab += "<tr><td class='TableHead' style='width:5%;'  >Slno</td>"
                        lab += "<td class='TableHead' style='width:7%;'>Date</td>"
                        lab += "<td class='TableHead' style='width:10%;'>Fluence</td>"
                        lab += "<td class='TableHead' style='width:10%;'>Pulse Width</td>"
                        lab += "<td class='TableHead' style='width:20%;'>Treatment Area</td>"
                        lab += "<td class='TableHead' style='width:20%;'>Side Effects</td>"
                        lab += "<td class='TableHead' style='width:30%;'>Remarks</td></tr>"
                        ' The columns and encoding match the first branch. Slno comes from the
                        ' data, and every cell is encoded.
                        For i As Integer = 0 To dtTreatment.Rows.Count - 1
                            lab += "<tr><td style='width:3%;    vertical-align: top;'>" + Server.HtmlEncode(dtTreatment.Rows(i)("Slno").ToString) + "</td>"
                            lab = lab + "<td style='width:7%;    vertical-align: top;'>" & Server.HtmlEncode("" & dtTreatment.Rows(i)("TrDate")) & "</td>"
                            lab += "<td style='width:10%;    vertical-align: top;    vertical-align: top;'>" + Server.HtmlEncode(dtTreatment.Rows(i)("Fluence").ToString) + "</td>"
                            lab += "<td style='width:10%;    vertical-align: top;'>" + Server.HtmlEncode(dtTreatment.Rows(i)("PulseWidth").ToString) + "</td>"
                            lab += "<td style='width:20%;    vertical-align: top;white-space: normal;word-break: break-word;'>" + Server.HtmlEncode(dtTreatment.Rows(i)("Treatmentarea").ToString) + "</td>"
                            lab += "<td style='width:20%;    vertical-align: top;white-space: normal;word-break: break-word;'>" + Server.HtmlEncode(dtTreatment.Rows(i)("SideEffect").ToString) + "</td>"
                            lab += "<td style='width:30%;    vertical-align: top;white-space: normal;word-break: break-word;'><div style=' width: 90%;max-width: 90%;overflow: hidden;text-overflow: ellipsis !important;'>" + Server.HtmlEncode(dtTreatment.Rows(i)("Remark").ToString) + "<div/></td></tr>"
                        Next

                        ' The treatment div follows the closed questionnaire div, matching the
                        ' layout of the first branch.
                        sb1.AppendLine("<div class='FLM10 TSDashBoard LGBorder ' style='width: 100%;padding:6px;box-sizing:border-box;'>")
                        sb1.AppendLine("<span class='PrintSubTitle' style='text-transform: capitalize !important;'>Treatment</span>")
                        sb1.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;' cellspacing='0' cellpadding='0'>" + lab)
                        sb1.AppendLine("</table>")
                        sb1.AppendLine("</div>")
                    End If
                End If

            End If


            ' [Details] is replaced only after both blocks are complete, so a failure partway
            ' through leaves no partial report on the page.
            strString = strString.Replace("[Details]", sb1.ToString)
            ' The fully substituted template becomes the print area's markup in a single
            ' assignment.
            PrintAreaDiv.InnerHtml = strString

        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL, with the exception object attached. Nothing is rethrown, so the page still
            ' renders, with only the title set.
            genf.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

End Class
