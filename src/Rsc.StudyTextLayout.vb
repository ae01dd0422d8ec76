' Saves the study text line array to a layout file, rebuilds it from that file, and loads
' per-reference messages from a separate text file. StudyText_Init_Save turns each entry of
' StudyTextLines into one CRLF-terminated record of tilde-separated key=value fields, with the
' words packed into one field using '@' and '|' separators. StudyText_Init_FromLayout reads that
' format back field by field into a newly sized array and then sets IMax. Both use
' StudyTextLayoutFi and the StudyTextLayoutTag constants, so the tags and separators written must
' match those the reader splits on. StudyText_GetMessages works on its own and returns Nothing
' when it finds no message lines.
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Partial Module Rsc

#Region "Study Text Layout / Messages"

    ''' <summary>
    ''' Writes the whole layout file in one call from StudyTextLines; an unset or empty array exits
    ''' before writing, so any existing file is left as it is.
    ''' </summary>
    Private Sub StudyText_Init_Save()

        If StudyTextLines Is Nothing OrElse StudyTextLines.Length = 0 Then Exit Sub

        Dim LayoutLines As New System.Collections.Generic.List(Of String)

        For Each LineX In StudyTextLines

            ' Only flags that are set are written, joined by '|'; the reader checks each flag name
            ' with Contains, so their order does not matter.
            Dim Flags As New List(Of String)
            If LineX.VerseNbrStartsLine Then Flags.Add(StudyTextLayoutTagFlagVerseNbrStartsLine)
            If LineX.ParagraphIndented Then Flags.Add(StudyTextLayoutTagFlagParagraphIndented)
            If LineX.ParagraphNotIndented Then Flags.Add(StudyTextLayoutTagFlagParagraphNotIndented)
            If LineX.SkipHalfLine Then Flags.Add(StudyTextLayoutTagFlagSkipHalfline)

            Dim StudyTextWords As String = String.Empty
            If LineX.Words.Count > 0 Then
                Dim WordFields As New List(Of String)
                For Each WordX In LineX.Words
                    Dim BoldItalicSymbols As String = String.Empty
                    ' Bold and italic are stored as marker characters in front of the word text
                    ' rather than as separate fields; the reader strips them from wherever they
                    ' occur in the text.
                    If WordX.Bold Then BoldItalicSymbols &= "●"
                    If WordX.Italic Then BoldItalicSymbols &= "Ḭ"
                    ' Each word becomes Refx|Wpos|MemoryType|Prefix|markers+Text|Suffix| with a
                    ' trailing '|'; for example, Refx 12 and Wpos 3 start as '0012|3|'. MemoryType
                    ' is written by enum name, and the reader uses only the first six pieces.
                    WordFields.Add(WordX.Refx.ToString("0000") + "|" + WordX.Wpos.ToString + "|" + WordX.MemoryType.ToString + "|" + WordX.Prefix + "|" + BoldItalicSymbols + WordX.Text + "|" + WordX.Suffix + "|")
                Next
                ' Words are joined with '@'; a line with no words writes an empty Words value,
                ' which the reader skips.
                StudyTextWords = Join(WordFields.ToArray, "@")
            End If

            ' LayoutLines.Count is taken before the Add, so Linex is the 0-based line number. The
            ' reader has no case for Linex and takes the position from line order instead.
            LayoutLines.Add("Linex=" + LayoutLines.Count.ToString("0000") +
                   "~Page=" + LineX.Page.ToString("000") +
                   "~FormatType=" + LineX.FormatType.ToString +
                   "~RefxLow=" + LineX.RefxLow.ToString("0000") +
                   "~RefxHigh=" + LineX.RefxHigh.ToString("0000") +
                   "~Bookx=" + LineX.Bookx.ToString("0") +
                   "~Chapterx=" + LineX.Chapterx.ToString("00") +
                   "~Sectionx=" + LineX.Sectionx.ToString("00") +
                   "~SectionId=" + LineX.SectionId +
                   "~SectionHeading=" + Join(LineX.SectionHeadingLines.ToArray, "|") +
                   "~Flags=" + Join(Flags.ToArray, "|") +
                   "~IndentxVerseNbr=" + CStr(LineX.IndentxVerseNbrStart) +
                   "~IndentxText=" + CStr(LineX.IndentxTextStart) +
                   "~Text=" + LineX.Text +
                   "~Words=" + StudyTextWords +
                   "~MessageBefore=" + Join(LineX.MessageBeforeLines.ToArray, "|") +
                   "~MessageAfter=" + Join(LineX.MessageAfterLines.ToArray, "|"))
        Next

        ' Records are joined with CRLF and end with a final CRLF; the reader splits on CRLF and
        ' drops empty entries, so that final terminator adds no extra record.
        Call ModCommon.FileWriteAllText(StudyTextLayoutFi.FullName, Join(LayoutLines.ToArray, vbCrLf) + vbCrLf, True)

    End Sub

    ''' <summary>
    ''' Rebuilds StudyTextLines from the layout file, with one array entry for each non-empty
    ''' record, in file order.
    ''' </summary>
    Private Sub StudyText_Init_FromLayout()

        Dim File As String() = My.Computer.FileSystem.ReadAllText(StudyTextLayoutFi.FullName).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        ' Sizing the array to the upper bound gives one entry per record; an empty file gives an
        ' upper bound of -1, a zero-length array and an IMax of -1.
        ReDim StudyTextLines(File.GetUpperBound(0))
        For ix = 0 To File.Length - 1

            ' The lists are created before parsing because the heading, message and word cases add
            ' to them; a record without those fields still gets empty lists instead of Nothing.
            With StudyTextLines(ix)
                .SectionHeadingLines = New List(Of String)
                .MessageBeforeLines = New List(Of String)
                .MessageAfterLines = New List(Of String)
                .Words = New List(Of Rsc.StructStudyTextWord)
            End With

            For Each ItemX In File(ix).Split("~"c)
                ' The key is the text before the first '=' and the value is only Parts(1), so each
                ' item is expected to contain an '=' and no second '=' inside its value.
                Dim Parts = ItemX.Split("="c)
                Dim Value = Parts(1)
                ' Val reads the leading number and ignores zero padding, so '0012' becomes 12 and
                ' text with no leading digits becomes 0; the result is held as a string and
                ' converted again when assigned to each numeric member.
                Dim ValueNumeric As String = Val(Parts(1))
                Select Case Parts(0)
                    Case StudyTextLayoutTagPage
                        StudyTextLines(ix).Page = ValueNumeric
                    Case StudyTextLayoutTagFormatType
                        ' FormatType is matched by the enum name the save wrote with ToString; a
                        ' name that matches no member leaves the field unchanged.
                        For Each EnumValueX As Rsc.EnumStudyTextFormatType In [Enum].GetValues(GetType(Rsc.EnumStudyTextFormatType))
                            If EnumValueX.ToString = Value Then
                                StudyTextLines(ix).FormatType = EnumValueX
                                Exit For
                            End If
                        Next
                    Case StudyTextLayoutTagRefxLow
                        StudyTextLines(ix).RefxLow = ValueNumeric
                    Case StudyTextLayoutTagRefxHigh
                        StudyTextLines(ix).RefxHigh = ValueNumeric
                    Case StudyTextLayoutTagBookx
                        StudyTextLines(ix).Bookx = ValueNumeric
                    Case StudyTextLayoutTagChapterx
                        StudyTextLines(ix).Chapterx = ValueNumeric
                    Case StudyTextLayoutTagSectionx
                        StudyTextLines(ix).Sectionx = ValueNumeric
                    Case StudyTextLayoutTagSectionId
                        StudyTextLines(ix).SectionId = Value
                    Case StudyTextLayoutTagSectionHeading
                        If Value <> "" Then
                            StudyTextLines(ix).SectionHeadingLines.AddRange(Value.Split("|"c))
                        End If
                    Case StudyTextLayoutTagFlags
                        ' A flag is only turned on when its name appears in the value; flags that
                        ' are absent are not set here.
                        If Value.Contains(StudyTextLayoutTagFlagVerseNbrStartsLine) Then StudyTextLines(ix).VerseNbrStartsLine = True
                        If Value.Contains(StudyTextLayoutTagFlagParagraphIndented) Then StudyTextLines(ix).ParagraphIndented = True
                        If Value.Contains(StudyTextLayoutTagFlagParagraphNotIndented) Then StudyTextLines(ix).ParagraphNotIndented = True
                        If Value.Contains(StudyTextLayoutTagFlagSkipHalfline) Then StudyTextLines(ix).SkipHalfLine = True
                    Case StudyTextLayoutTagIndentxVerseNbr
                        StudyTextLines(ix).IndentxVerseNbrStart = ValueNumeric
                    Case StudyTextLayoutTagIndentxText
                        StudyTextLines(ix).IndentxTextStart = ValueNumeric
                    Case StudyTextLayoutTagText
                        StudyTextLines(ix).Text = Value
                    Case StudyTextLayoutTagMessageBefore
                        If Value <> "" Then
                            StudyTextLines(ix).MessageBeforeLines.AddRange(Value.Split("|"c))
                        End If
                    Case StudyTextLayoutTagMessageAfter
                        If Value <> "" Then
                            StudyTextLines(ix).MessageAfterLines.AddRange(Value.Split("|"c))
                        End If
                    Case StudyTextLayoutTagWords
                        If Value <> "" Then
                            ' Each '@' entry is split on '|' back into the pieces written by the
                            ' save, with index 0 as Refx through index 5 as Suffix.
                            Dim WordEntries As String() = Value.Split("@"c)
                            For Each WordX In WordEntries
                                Dim WordP As String() = WordX.Split("|"c)
                                Dim SaveWord As New Rsc.StructStudyTextWord
                                With SaveWord
                                    .Refx = Val(WordP(0))
                                    .Wpos = Val(WordP(1))
                                    ' MemoryType is matched by name against ModSt.EnumRangeFilter;
                                    ' an unknown name leaves it at its default.
                                    For Each EnumX As ModSt.EnumRangeFilter In [Enum].GetValues(GetType(ModSt.EnumRangeFilter))
                                        If EnumX.ToString = WordP(2) Then
                                            .MemoryType = EnumX
                                            Exit For
                                        End If
                                    Next
                                    .Prefix = WordP(3)
                                    .Text = WordP(4)
                                    ' The markers are removed and turned into flags; for example,
                                    ' '●ḬLord' becomes the text 'Lord' with Bold and Italic both
                                    ' True.
                                    If .Text.Contains("●") Then
                                        .Text = .Text.Replace("●", "")
                                        .Bold = True
                                    End If
                                    If .Text.Contains("Ḭ") Then
                                        .Text = .Text.Replace("Ḭ", "")
                                        .Italic = True
                                    End If
                                    .Suffix = WordP(5)

                                    ' For the FM org code on any paper size other than Letter or
                                    ' A5Landscape, a word marked both bold and italic is stored as
                                    ' neither; words with only one of the two styles keep it.
                                    Select Case ModCommon.ModInfo.Orgcodex
                                        Case ModCommon.EnumOrgcodex.FM
                                            Select Case InResourceParams.PaperSize
                                                Case ModPrint.EnumPaperSize.Letter, ModPrint.EnumPaperSize.A5Landscape
                                                Case Else
                                                    If .Bold And .Italic Then
                                                        .Bold = False
                                                        .Italic = False
                                                    End If
                                            End Select
                                    End Select

                                End With
                                StudyTextLines(ix).Words.Add(SaveWord)
                            Next
                        End If
                End Select
            Next
        Next
        ' IMax holds the last valid index of the rebuilt array.
        IMax = StudyTextLines.GetUpperBound(0)
    End Sub

    ''' <summary>
    ''' Reads a message file in which each non-empty CRLF line is 'reference~text'; a missing file
    ''' produces no messages.
    ''' </summary>
    Private Function StudyText_GetMessages(ByVal File As String) As StructStudyTextMessage()
        Dim Msgs As New System.Collections.Generic.List(Of StructStudyTextMessage)
        Dim MsgsFi As New FileInfo(File)
        If MsgsFi.Exists Then
            Dim Lines As String() = My.Computer.FileSystem.ReadAllText(MsgsFi.FullName).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            If Lines IsNot Nothing Then
                For Each LineX As String In Lines
                    Dim LineP As String() = LineX.Split("~"c)
                    Dim Msg As New StructStudyTextMessage
                    With Msg
                        ' The reference part is passed to ModSt.RefRefx to set Refx; a line
                        ' without '~' leaves Text at its default.
                        .Refx = ModSt.RefRefx(LineP(0))
                        If LineP.Length > 1 Then
                            .Text = LineP(1)
                        End If
                    End With
                    Msgs.Add(Msg)
                Next
            End If
        End If
        ' Returns Nothing rather than an empty array when the file is missing or has no lines, so
        ' callers need to test for Nothing before using the result.
        Dim Str As StructStudyTextMessage() = Nothing
        If Msgs.Count > 0 Then
            Str = Msgs.ToArray
        End If
        Return Str
    End Function

#End Region


End Module
