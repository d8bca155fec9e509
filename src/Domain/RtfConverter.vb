#Region "Imports"
Imports System.Globalization
#End Region

Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Reads the text out of an RTF document (the reports that the result screens store as RTF):
    ''' the characters of its body, with paragraphs and line breaks as new lines and tabs as tabs.
    ''' Font, colour and style tables, pictures, objects, headers, footers and the other
    ''' destinations that hold no body text are left out, as is the formatting.
    ''' </summary>
    Public Class RtfConverter

        ''' <summary>
        ''' Destinations whose group holds no text of the body.
        ''' </summary>
        Private Shared ReadOnly SkippedDestinations As New HashSet(Of String)(StringComparer.Ordinal) From {
            "fonttbl", "colortbl", "stylesheet", "info", "pict", "object", "header", "headerl", "headerr", "headerf",
            "footer", "footerl", "footerr", "footerf", "footnote", "fldinst", "themedata", "colorschememapping",
            "latentstyles", "datastore", "xmlnstbl", "listtable", "listoverridetable", "rsidtbl", "generator",
            "filetbl", "revtbl", "pgdsctbl", "listtext", "pntext", "pntxta", "pntxtb", "bkmkstart", "bkmkend",
            "nonshppict", "shpinst", "userprops", "docvar", "mmathPr", "wgrffmtfilter", "xe", "tc", "private"}

        ''' <summary>
        ''' Control words that stand for a character.
        ''' </summary>
        Private Shared ReadOnly CharacterWords As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
            {"par", vbLf}, {"line", vbLf}, {"sect", vbLf}, {"page", vbLf}, {"row", vbLf}, {"tab", vbTab}, {"cell", vbTab},
            {"emdash", ChrW(&H2014)}, {"endash", ChrW(&H2013)}, {"emspace", " "}, {"enspace", " "}, {"qmspace", " "},
            {"bullet", ChrW(&H2022)}, {"lquote", ChrW(&H2018)}, {"rquote", ChrW(&H2019)}, {"ldblquote", ChrW(&H201C)},
            {"rdblquote", ChrW(&H201D)}}

        ''' <summary>
        ''' True when the text is an RTF document (it starts with {\rtf).
        ''' </summary>
        Public Shared Function IsRtf(ByVal strText As String) As Boolean
            Return strText IsNot Nothing AndAlso strText.TrimStart().StartsWith("{\rtf", StringComparison.Ordinal)
        End Function

        ''' <summary>
        ''' The text of an RTF document, lines ended by vbLf. Without blnKeepParagraphs the
        ''' paragraphs run on, parted by a space.
        ''' </summary>
        Public Function ToText(ByVal strRtf As String, ByVal blnKeepParagraphs As Boolean) As String
            Dim sbText As New StringBuilder()
            Dim lstBytes As New List(Of Byte)
            Dim objEncoding As Encoding = GetEncoding(1252)
            Dim stkGroups As New Stack(Of GroupState)
            Dim objState As New GroupState With {.Skip = False, .UnicodeSkip = 1}
            Dim intPending As Integer = 0          ' fallback characters still to drop after a \u
            Dim blnGroupStart As Boolean = False    ' the last token opened a group
            Dim i As Integer = 0

            While i < strRtf.Length
                Dim c As Char = strRtf(i)
                If c = "{"c Then
                    FlushBytes(lstBytes, objEncoding, sbText)
                    stkGroups.Push(objState)
                    objState = New GroupState With {.Skip = objState.Skip, .UnicodeSkip = objState.UnicodeSkip}
                    blnGroupStart = True
                    intPending = 0
                    i += 1
                    Continue While
                End If
                If c = "}"c Then
                    FlushBytes(lstBytes, objEncoding, sbText)
                    If stkGroups.Count > 0 Then objState = stkGroups.Pop()
                    blnGroupStart = False
                    intPending = 0
                    i += 1
                    Continue While
                End If
                If c = "\"c AndAlso i + 1 < strRtf.Length Then
                    Dim n As Char = strRtf(i + 1)
                    If Char.IsLetter(n) Then
                        ' A control word, its optional numeric parameter, and one space that ends it.
                        Dim intStart As Integer = i + 1
                        i += 1
                        While i < strRtf.Length AndAlso Char.IsLetter(strRtf(i))
                            i += 1
                        End While
                        Dim strWord As String = strRtf.Substring(intStart, i - intStart)
                        Dim strParam As String = ""
                        If i < strRtf.Length AndAlso (strRtf(i) = "-"c OrElse Char.IsDigit(strRtf(i))) Then
                            Dim intParamStart As Integer = i
                            i += 1
                            While i < strRtf.Length AndAlso Char.IsDigit(strRtf(i))
                                i += 1
                            End While
                            strParam = strRtf.Substring(intParamStart, i - intParamStart)
                        End If
                        If i < strRtf.Length AndAlso strRtf(i) = " "c Then i += 1
                        Dim blnWasGroupStart As Boolean = blnGroupStart
                        blnGroupStart = False

                        If blnWasGroupStart AndAlso SkippedDestinations.Contains(strWord) Then
                            objState.Skip = True
                        ElseIf strWord = "ansicpg" AndAlso strParam <> "" Then
                            objEncoding = GetEncoding(CInt(strParam))
                        ElseIf strWord = "uc" AndAlso strParam <> "" Then
                            objState.UnicodeSkip = CInt(strParam)
                        ElseIf strWord = "u" AndAlso strParam <> "" Then
                            FlushBytes(lstBytes, objEncoding, sbText)
                            Dim intCode As Integer = CInt(strParam)
                            If intCode < 0 Then intCode += 65536
                            If Not objState.Skip Then sbText.Append(ChrW(intCode))
                            intPending = objState.UnicodeSkip
                        ElseIf CharacterWords.ContainsKey(strWord) Then
                            FlushBytes(lstBytes, objEncoding, sbText)
                            If Not objState.Skip AndAlso intPending = 0 Then
                                Dim strChar As String = CharacterWords(strWord)
                                If strChar = vbLf AndAlso Not blnKeepParagraphs Then strChar = " "
                                sbText.Append(strChar)
                            End If
                            If intPending > 0 Then intPending -= 1
                        End If
                        Continue While
                    End If

                    ' A control symbol.
                    i += 2
                    Dim blnWasStart As Boolean = blnGroupStart
                    blnGroupStart = False
                    Select Case n
                        Case "*"c
                            If blnWasStart Then objState.Skip = True
                        Case "'"c
                            If i + 1 < strRtf.Length Then
                                Dim bytValue As Byte
                                If Byte.TryParse(strRtf.Substring(i, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, bytValue) Then
                                    If intPending > 0 Then
                                        intPending -= 1
                                    ElseIf Not objState.Skip Then
                                        lstBytes.Add(bytValue)
                                    End If
                                End If
                                i += 2
                            End If
                        Case "\"c, "{"c, "}"c
                            AppendChar(n, objState, intPending, lstBytes, objEncoding, sbText)
                        Case "~"c
                            AppendChar(ChrW(&HA0), objState, intPending, lstBytes, objEncoding, sbText)
                        Case "_"c
                            AppendChar("-"c, objState, intPending, lstBytes, objEncoding, sbText)
                        Case vbCr(0), vbLf(0)
                            AppendChar(If(blnKeepParagraphs, vbLf(0), " "c), objState, intPending, lstBytes, objEncoding, sbText)
                    End Select
                    Continue While
                End If

                ' Plain text; the line ends of the RTF file itself are not text.
                blnGroupStart = False
                i += 1
                If c = vbCr(0) OrElse c = vbLf(0) Then Continue While
                AppendChar(c, objState, intPending, lstBytes, objEncoding, sbText)
            End While
            FlushBytes(lstBytes, objEncoding, sbText)
            Return sbText.ToString().TrimEnd()
        End Function

#Region "Helpers"
        Private Class GroupState
            Public Skip As Boolean
            Public UnicodeSkip As Integer
        End Class

        Private Sub AppendChar(ByVal c As Char, ByVal objState As GroupState, ByRef intPending As Integer, ByVal lstBytes As List(Of Byte), ByVal objEncoding As Encoding, ByVal sbText As StringBuilder)
            If intPending > 0 Then
                intPending -= 1
                Return
            End If
            If objState.Skip Then Return
            FlushBytes(lstBytes, objEncoding, sbText)
            sbText.Append(c)
        End Sub

        ''' <summary>
        ''' Writes the bytes given as \'hh so far, read in the document's code page.
        ''' </summary>
        Private Sub FlushBytes(ByVal lstBytes As List(Of Byte), ByVal objEncoding As Encoding, ByVal sbText As StringBuilder)
            If lstBytes.Count = 0 Then Return
            sbText.Append(objEncoding.GetString(lstBytes.ToArray()))
            lstBytes.Clear()
        End Sub

        ''' <summary>
        ''' The code page's encoding; Latin-1 when the code page is not known here.
        ''' </summary>
        Private Function GetEncoding(ByVal intCodePage As Integer) As Encoding
            Try
                Return Encoding.GetEncoding(intCodePage)
            Catch ex As Exception
                Return Encoding.GetEncoding(28591)
            End Try
        End Function
#End Region

    End Class

End Namespace
