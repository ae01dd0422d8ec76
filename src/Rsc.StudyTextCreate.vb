' Builds the study-text layout in StudyTextLines. It gathers the verses to show, splits each into
' words and turns inline marker characters into formatting state. It then measures each word with
' printer-based fonts and wraps the words into lines with indents, headings and before/after
' messages. Flags such as Marked, Emphasis, Poetry, Blockquote, OutBlock, ListFormat and Box carry
' over from word to word and verse to verse, so formatting switched on by a begin marker stays on
' until a matching end marker. Line breaks come from a running width, MeasureTo, compared with
' StudyTextTextWidth. A closing pass marks the last line of each paragraph as FillEnd and sets
' IMax to the last line index.
Option Explicit On
Option Infer Off
Imports NorvoVex.ModSt.StructTextData
Imports System.Drawing.Printing
Imports NorvoVex.ModSt
Imports NorvoVex.ModCommon

Partial Module Rsc
#Region "StudyText"
    ''' <summary>
    ''' Reads module-level settings such as InResourceParams, HoldRefxs, StudyTextConfig,
    ''' CurrentConfig and the StudyText font and width values. It rebuilds StudyTextLines from index
    ''' 0 using only ReDim Preserve, so any earlier rows past the new line count are dropped.
    ''' </summary>
    Private Sub StudyText_Init_Create()
        ' Running flags that outlive a single word. Each is switched on by a begin marker and
        ' cleared only after the word carrying the matching end marker has been formatted, so that
        ' end word is still styled. A chapter change resets the block flags but not Marked or
        ' Emphasis.
        Dim Marked As Boolean
        Dim Emphasis As Boolean
        Dim Poetry As Boolean
        Dim Blockquote As Boolean
        Dim OutBlock As Boolean
        Dim ListFormat As Boolean
        Dim Box As Boolean
        ' Alignx is set to 1 by a poetry marker and raised by one each time a line opens. Only the
        ' line opened at the marker sees 1 and takes the first-line poetry indent; later wrapped
        ' lines take the overflow indent.
        Dim Alignx As Integer
        ' BookKeyPrior and ChapterKeyPrior hold the last keys seen, so a book or chapter number is
        ' emitted only on its first line. ChapterLine counts lines within the current chapter,
        ' starting at 1. ListLine counts words since the last list item start.
        Dim BookKeyPrior As Integer
        Dim ChapterKeyPrior As Integer
        Dim ChapterLine As Integer
        Dim ListLine As Integer
        ' MeasureTo is the width already used on the current line, in MeasureWidth units; it
        ' restarts at the line's indent whenever a new line opens.
        Dim MeasureTo As Single
        Dim ChapterStart As Integer
        ' FootnoteRef numbers footnotes within a chapter and resets when ChapterStart changes.
        ' UnderlineBlackNextx is the index of the next StudyTextBlackUnderlineEntrys item to
        ' match, so that array is consumed strictly in order.
        Dim FootnoteRef As Integer
        Dim UnderlineBlackNextx As Integer
        ' Both flags are cleared before every word and set only by that word's paragraph markers;
        ' either one forces a line break.
        Dim ParagraphIndented As Boolean
        Dim ParagraphNotIndented As Boolean
        ' When True, a first word with no memory type gets the Proportional type unless it opens
        ' an indented verse-number line; at False the rule is off.
        Const ConsecStartDefaultToHyphen As Boolean = False

#Region "RefxWposIndention"
        ' Poetry indents chosen by the last poetry marker seen: the first is for the line opened
        ' at the marker, the Overflow one for the lines that wrap after it.
        Dim StructStudyTextIndent As EnumStudyTextIndentx = EnumStudyTextIndentx.None
        Dim StructStudyTextIndentOverflow As EnumStudyTextIndentx = EnumStudyTextIndentx.None
#End Region

        ' All five fonts share the face of SettingsFonts(0, 0) and differ only in style and size;
        ' they are disposed at the end of the sub.
        Dim FontText As Font = New Font(SettingsFonts(0, 0).Font.Name, StudyTextFontsizeText)
        Dim FontBold As Font = New Font(SettingsFonts(0, 0).Font.Name, StudyTextFontsizeText, FontStyle.Bold)
        Dim FontItalic As Font = New Font(SettingsFonts(0, 0).Font.Name, StudyTextFontsizeText, FontStyle.Italic)
        Dim FontBoldItalic As Font = New Font(SettingsFonts(0, 0).Font.Name, StudyTextFontsizeText, FontStyle.Bold Or FontStyle.Italic)
        Dim FontFootnote As Font = New Font(SettingsFonts(0, 0).Font.Name, StudyTextFontsizeFootnote)
        ' Width of one space in the text font, added after every word when MeasureTo advances.
        Dim WidthSpace As Single = MeasureWidth(" ", FontText)
        Dim Divisionx_Title As String = String.Empty
        ' The division number picks a per-division message file. With Division 2 the paths end in
        ' "TextMessagesBefore 2.txt" and "TextMessagesAfter 2.txt"; with Division 0 they end in
        ' "TextMessagesBefore.txt" and "TextMessagesAfter.txt".
        If InResourceParams.Division <> 0 Then Divisionx_Title = " " & InResourceParams.Division.ToString
        Dim MessagesBefore() As StructStudyTextMessage = StudyText_GetMessages(PathProgFilesInput & "\TextMessagesBefore" & Divisionx_Title & ".txt")
        Dim MessagesAfter() As StructStudyTextMessage = StudyText_GetMessages(PathProgFilesInput & "\TextMessagesAfter" & Divisionx_Title & ".txt")

        ' A measurement Graphics from the print document's printer settings, so headings and
        ' messages are wrapped against printer metrics.
        Dim MeasureDoc As New PrintDocument
        Dim RTGraphic As Graphics = MeasureDoc.PrinterSettings.CreateMeasurementGraphics()
        Dim VerseList As New List(Of StructVerse)
        Dim Message As StructStudyTextMessage
        Dim Breakdown As StructBreakdown

#Region "Initialize"
        ' UPCJR and UPCSR take their verses from ForceBreakdownModeAllVerses and add two closing
        ' messages. Every other code takes the verses listed in HoldRefxs, and so do those two
        ' when breakdown mode is forced under a style other than FBM.
        Select Case ModCommon.ModInfo.Orgcodex
            Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                ' Not binds tighter than And, which binds tighter than Or, so this reads (Not
                ' ForceBreakdownMode) Or (ForceBreakdownMode And CurrentConfig = FBM). It is true
                ' unless breakdown mode is forced while the style is not FBM.
                If Not ModSt.ForceBreakdownMode Or ModSt.ForceBreakdownMode And CurrentConfig = EnumStyle.FBM Then
                    VerseList.AddRange(ModSt.ForceBreakdownModeAllVerses)
                    Message = New StructStudyTextMessage
                    ' The first closing message attaches to the verse of the last subset division
                    ' reference, the second to the last reference of the last breakdown. Both are
                    ' appended to MessagesAfter so the per-verse lookup further down finds them.
                    Message.Refx = ModSt.RefRefx(SubsetDivisionRefs(SubsetDivisionRefs.Count - 1))
                    Select Case ModCommon.ModInfo.Orgcodex
                        Case EnumOrgcodex.UPCJR
                            Message.Text = "Junior Verses End Here"
                        Case EnumOrgcodex.UPCSR
                            Message.Text = "Intermediate Verses End Here"
                    End Select
                    ' The array is resized to the bound ArrayMax returns and the message is
                    ' written into the last slot; the same two steps repeat for the second
                    ' message.
                    ReDim Preserve MessagesAfter(ModCommon.ArrayMax(MessagesAfter))
                    MessagesAfter(MessagesAfter.GetUpperBound(0)) = Message
                    Message = New StructStudyTextMessage
                    Breakdown = ModSt.TextData.Breakdowns(ModSt.TextData.Breakdowns.Length - 1)
                    Message.Refx = Breakdown.Refxs(Breakdown.Refxs.Count - 1)
                    Select Case ModCommon.ModInfo.Orgcodex
                        Case EnumOrgcodex.UPCJR
                            Message.Text = "End of Junior Study"
                        Case EnumOrgcodex.UPCSR
                            Message.Text = "End of Experienced Study"
                    End Select
                    ReDim Preserve MessagesAfter(ModCommon.ArrayMax(MessagesAfter))
                    MessagesAfter(MessagesAfter.GetUpperBound(0)) = Message
                Else
                    For Each HoldRefx As Integer In HoldRefxs
                        VerseList.Add(ModSt.TextData.Verses(HoldRefx))
                    Next
                End If
            Case Else
                For Each HoldRefx As Integer In HoldRefxs
                    VerseList.Add(ModSt.TextData.Verses(HoldRefx))
                Next
        End Select

        ' LineLast is the index of the line being filled and stays -1 until the first line opens.
        ' SectionIdLast remembers the last section id, so forced-breakdown headings are emitted
        ' once per id.
        Dim LineLast As Integer = -1
        Dim SectionIdLast As String = String.Empty

        For Each StructVerse As StructVerse In VerseList
            ' Verses whose key is 0 or less are skipped entirely; progress reports the verse key
            ' against the count of HoldRefxs.
            If StructVerse.Key > 0 Then
                UpdateProgress(True, StructVerse.Key, HoldRefxs.Length, "Initializing...")
                ' A new chapter restarts footnote lettering, so the first footnote of each chapter
                ' is "a" again.
                If Not StructVerse.ChapterKey = ChapterStart Then
                    ChapterStart = StructVerse.ChapterKey
                    FootnoteRef = 0
                End If
                Dim Bookx As Integer = 0
                ' Bookx and Chapterx stay 0 except on the first verse of a new book or chapter.
                ' Being nonzero forces a new line, after which they are cleared, so each number is
                ' stored on one line only.
                If Not BookKeyPrior = ModSt.TextData.Chapters(StructVerse.ChapterKey).BookKey Then
                    Bookx = ModSt.TextData.Chapters(StructVerse.ChapterKey).BookKey
                    BookKeyPrior = Bookx
                End If
                Dim Chapterx As Integer = 0
                ' A chapter change also ends any open poetry, blockquote, out-block, box or list,
                ' and resets the chapter line, list and paragraph counters.
                If Not ChapterKeyPrior = StructVerse.ChapterKey Then
                    Chapterx = StructVerse.ChapterKey
                    ChapterKeyPrior = Chapterx
                    ChapterLine = 1
                    ListLine = 0
                    ParagraphIndented = False
                    Poetry = False
                    Blockquote = False
                    OutBlock = False
                    Box = False
                    ListFormat = False
                End If

                ' TypeVXV is recomputed per verse and cleared once the verse's first line opens,
                ' so it forces an indented new line at the start of each verse. The verse text
                ' also passes through BibleFormattingPurge before parsing.
                Dim TypeVXV As Boolean = StudyTextTypeVXV(StudyTextConfig)
                Dim Text As String = StructVerse.Formatted
                If TypeVXV Then Text = ModSt.BibleFormattingPurge(Text)
                Dim TextLine As String = String.Empty
                Select Case ModCommon.ModInfo.Orgcodex
                    Case EnumOrgcodex.UPCSR
                        ' For UPCSR, closing parentheses are trimmed from both ends and the last
                        ' remaining character is checked. A verse not ending in ".", "!" or "?"
                        ' gets ProxyForDownArrow after the end token; for example, "He said (to
                        ' them)" trims to "He said (to them", which ends in "m", so the proxy is
                        ' added.
                        Dim TextTrimmed As String = Text.Trim(")"c)
                        Dim CharLast As String = TextTrimmed.Substring(TextTrimmed.Length - 1)
                        Select Case CharLast
                            Case ".", "!", "?"
                            Case Else
                                TextLine = ProxyForDownArrow
                        End Select
                End Select
                Select Case ModCommon.ModInfo.Orgcodex
                    Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                        ' For both UPC codes the "<++>" token and any arrow proxy are appended
                        ' after a non-breaking space (ChrW 160).
                        Text &= ChrW(160) & "<++>" & TextLine
                End Select
                ' Each "╔*" footnote marker gets the next letter from Chr(96 + FootnoteRef): the
                ' first in a chapter is "a" (96 + 1 = 97), the second "b". The loop runs until no
                ' "╔*" remains, and past the 26th the codes continue into the characters after
                ' "z".
                Do
                    Dim IndexBracket As Integer = Text.IndexOf("╔*")
                    If IndexBracket < 0 Then Exit Do
                    FootnoteRef += 1
                    Dim ValueKeycode As String = CStr(Chr(96 + FootnoteRef))
                    Text = ModCommon.MidEquals(Text, IndexBracket + 1, 1, ValueKeycode)
                Loop
                ' Breaks is read from index 1, so word positions (Wpos) are 1-based and element 0
                ' is not treated as a word. Each element holds a word with its prefix (Bef) and
                ' suffix (Aft).
                Dim Breaks() As ModCommon.StructParse = ModSt.ParseText(Text, True, 0, True, "")
                For Wpos As Integer = 1 To Breaks.GetUpperBound(0)
                    ' Per-word flags record which markers this word carries. The End ones take
                    ' effect only after the word has been stored, so the closing word keeps the
                    ' formatting.
                    Dim BlankLine As Boolean = False
                    Dim MarkedBegin As Boolean = False
                    Dim MarkedEnd As Boolean = False
                    Dim EmphasisBegin As Boolean = False
                    Dim EmphasisEnd As Boolean = False
                    Dim PoetryEnd As Boolean = False
                    Dim BlockquoteEnd As Boolean = False
                    Dim ListEnd As Boolean = False
                    Dim BoxEnd As Boolean = False
                    Dim PoetryLine As Boolean = False
                    Dim Centered As Boolean = False
                    ParagraphIndented = False
                    ParagraphNotIndented = False
                    ' Only the next underline entry is checked, and it fires when its first
                    ' location ends at this verse and word. For NAZ, SA and WBB its DisplayAlt is
                    ' then added after the trimmed suffix and the cursor advances. The entries
                    ' must therefore be sorted by verse and word position.
                    If StudyTextBlackUnderlineEntrys IsNot Nothing Then
                        If UnderlineBlackNextx <= StudyTextBlackUnderlineEntrys.Length - 1 Then
                            If StudyTextBlackUnderlineEntrys(UnderlineBlackNextx).Locations(0).RefxTo = StructVerse.Key And StudyTextBlackUnderlineEntrys(UnderlineBlackNextx).Locations(0).WposTo = Wpos Then
                                Select Case ModCommon.ModInfo.Orgcodex
                                    Case EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB
                                        Breaks(Wpos).Aft = Breaks(Wpos).Aft.Trim & StudyTextBlackUnderlineEntrys(UnderlineBlackNextx).DisplayAlt & " "
                                        UnderlineBlackNextx += 1
                                End Select
                            End If
                        End If
                    End If
                    ' JumpBeg is the last word of a marked opening span: word 1 turns Marked on
                    ' and word JumpBeg ends it, so with JumpBeg 3 the first three words are
                    ' marked. UPC and AACS put "/ " after the span and MACSA and OVBQ a plain
                    ' space. NAZ, SA and WBB only trim the suffix, and only for Memory or
                    ' ConsecStart verses.
                    If StructVerse.JumpBeg > 0 Then
                        Select Case ModCommon.ModInfo.Orgcodex
                            Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                                If Wpos = StructVerse.JumpBeg Then
                                    Breaks(Wpos).Aft = Breaks(Wpos).Aft.Trim & "/ "
                                End If
                                If Wpos = 1 Then
                                    Marked = True
                                    MarkedBegin = True
                                End If
                                If Wpos = StructVerse.JumpBeg Then
                                    MarkedEnd = True
                                End If
                            Case EnumOrgcodex.AACS
                                If Wpos = StructVerse.JumpBeg Then Breaks(Wpos).Aft = Breaks(Wpos).Aft.Trim & "/ "
                                If Wpos = 1 Then
                                    Marked = True
                                    MarkedBegin = True
                                End If
                                If Wpos = StructVerse.JumpBeg Then
                                    MarkedEnd = True
                                End If
                            Case EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ
                                If Wpos = StructVerse.JumpBeg Then Breaks(Wpos).Aft = Breaks(Wpos).Aft.Trim & " "
                                If Wpos = 1 Then
                                    Marked = True
                                    MarkedBegin = True
                                End If
                                If Wpos = StructVerse.JumpBeg Then
                                    MarkedEnd = True
                                End If
                            Case EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB
                                Select Case StructVerse._Memory
                                    Case EnumRangeFilter.Memory, EnumRangeFilter.ConsecStart
                                        If Wpos = StructVerse.JumpBeg Then Breaks(Wpos).Aft = Breaks(Wpos).Aft.Trim
                                        If Wpos = 1 Then
                                            Marked = True
                                            MarkedBegin = True
                                        End If
                                        If Wpos = StructVerse.JumpBeg Then
                                            MarkedEnd = True
                                        End If
                                End Select
                        End Select
                    End If
                    ' For UPCSR, JumpEnd marks the verse's tail: the word at JumpEnd gets a "\"
                    ' prefix and turns Marked on, and the last word of the verse ends it.
                    If StructVerse.JumpEnd > 0 Then
                        Select Case ModCommon.ModInfo.Orgcodex
                            Case EnumOrgcodex.UPCSR
                                If Wpos = StructVerse.JumpEnd Then Breaks(Wpos).Bef = "\" & Breaks(Wpos).Bef.Trim : Marked = True : MarkedBegin = True
                                If Wpos = Breaks.GetUpperBound(0) Then
                                    MarkedEnd = True
                                End If
                        End Select
                    End If
                    ' Each inline marker is removed from the prefix or suffix it sits in. Prefix
                    ' markers turn their state on; suffix markers flag its end. The out-block,
                    ' poetry, blockquote, list and box prefix markers also request a blank half
                    ' line before the new line.
                    If Breaks(Wpos).Bef.Contains("●") Then
                        Breaks(Wpos).Bef = Breaks(Wpos).Bef.Replace("●", "") : Marked = True : MarkedBegin = True
                    End If
                    If Breaks(Wpos).Aft.Contains("◌") Then
                        Breaks(Wpos).Aft = Breaks(Wpos).Aft.Replace("◌", "") : MarkedEnd = True
                    End If
                    If Breaks(Wpos).Bef.Contains("Ḭ") Then
                        Breaks(Wpos).Bef = Breaks(Wpos).Bef.Replace("Ḭ", "") : Emphasis = True : EmphasisBegin = True
                    End If
                    If Breaks(Wpos).Aft.Contains("⁞") Then
                        Breaks(Wpos).Aft = Breaks(Wpos).Aft.Replace("⁞", "") : EmphasisEnd = True
                    End If
                    If Breaks(Wpos).Bef.Contains("╠") Then
                        Breaks(Wpos).Bef = Breaks(Wpos).Bef.Replace("╠", "") : ParagraphIndented = True
                        ' An indented paragraph inside a blockquote, out-block or list breaks the
                        ' line but adds no blank half line.
                        If Not Blockquote And Not OutBlock And Not ListFormat Then BlankLine = True
                    End If
                    If Breaks(Wpos).Bef.Contains("║") Then
                        Breaks(Wpos).Bef = Breaks(Wpos).Bef.Replace("║", "") : ParagraphNotIndented = True
                    End If
                    ' OutBlock has no end marker of its own; it ends with a blockquote end marker
                    ' or a chapter change.
                    If Breaks(Wpos).Bef.Contains("▌") Then
                        Breaks(Wpos).Bef = Breaks(Wpos).Bef.Replace("▌", "") : OutBlock = True : BlankLine = True
                    End If
                    If Breaks(Wpos).Bef.Contains("♫") Then
                        Breaks(Wpos).Bef = Breaks(Wpos).Bef.Replace("♫", "") : Poetry = True : BlankLine = True
                    End If
                    If Breaks(Wpos).Aft.Contains("♪") Then
                        Breaks(Wpos).Aft = Breaks(Wpos).Aft.Replace("♪", "") : PoetryEnd = True
                    End If
                    If Breaks(Wpos).Bef.Contains("█") Then
                        Breaks(Wpos).Bef = Breaks(Wpos).Bef.Replace("█", "") : Blockquote = True : BlankLine = True
                    End If
                    If Breaks(Wpos).Aft.Contains("░") Then
                        Breaks(Wpos).Aft = Breaks(Wpos).Aft.Replace("░", "") : BlockquoteEnd = True
                    End If
                    If Breaks(Wpos).Bef.Contains("≡") Then
                        Breaks(Wpos).Bef = Breaks(Wpos).Bef.Replace("≡", "") : ListFormat = True : BlankLine = True
                    End If
                    ' Inside a list, an item-start marker resets ListLine to 0 and the increment
                    ' brings it to 1, so ListLine = 1 means this word starts an item. A line
                    ' opened at that word takes the List indent; lines opened later take
                    ' ListOverflow.
                    If ListFormat Then
                        If Breaks(Wpos).Bef.Contains("▬") Then
                            Breaks(Wpos).Bef = Breaks(Wpos).Bef.Replace("▬", "") : ListLine = 0 : ParagraphIndented = True
                        End If
                        ListLine += 1
                    End If
                    If Breaks(Wpos).Aft.Contains("≠") Then
                        Breaks(Wpos).Aft = Breaks(Wpos).Aft.Replace("≠", "") : ListEnd = True
                    End If
                    ' Because TypeVXV is cleared once the verse's first line opens, only word 1 of
                    ' each verse is treated as an indented paragraph here.
                    If TypeVXV Then ParagraphIndented = True
                    ' Only the first poetry-level marker found is used, checked in the order ☼, ›,
                    ' ». It sets Alignx to 1 and selects the first-line and overflow indents for
                    ' level 1, 2 or 3.
                    Dim CharSources() As String = {"☼", "›", "»"}
                    For Each CharacterSource As String In CharSources
                        If Breaks(Wpos).Bef.Contains(CharacterSource) Then
                            Breaks(Wpos).Bef = Breaks(Wpos).Bef.Replace(CharacterSource, "") : PoetryLine = True : Alignx = 1
                            Select Case CharacterSource
                                Case "☼"
                                    StructStudyTextIndent = EnumStudyTextIndentx.Poetry1
                                    StructStudyTextIndentOverflow = EnumStudyTextIndentx.Poetry1Overflow
                                Case "›"
                                    StructStudyTextIndent = EnumStudyTextIndentx.Poetry2
                                    StructStudyTextIndentOverflow = EnumStudyTextIndentx.Poetry2Overflow
                                Case "»"
                                    StructStudyTextIndent = EnumStudyTextIndentx.Poetry3
                                    StructStudyTextIndentOverflow = EnumStudyTextIndentx.Poetry3Overflow
                            End Select
                            Exit For
                        End If
                    Next
                    If Breaks(Wpos).Bef.Contains("■") Then
                        Breaks(Wpos).Bef = Breaks(Wpos).Bef.Replace("■", "") : Box = True : BlankLine = True
                    End If
                    If Breaks(Wpos).Aft.Contains("□") Then
                        Breaks(Wpos).Aft = Breaks(Wpos).Aft.Replace("□", "") : BoxEnd = True
                    End If
                    ' Bold and italic depend on the organization code. The first group uses the
                    ' Marked, Box and Emphasis state; AG, FM and CMA look the word up in their own
                    ' data instead; any other code gets plain text.
                    Dim FormatBold As Boolean = False
                    Dim FormatItalic As Boolean = False
                    Select Case ModCommon.ModInfo.Orgcodex
                        Case EnumOrgcodex.BBT, EnumOrgcodex.BBB, EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR, EnumOrgcodex.AACS, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB
                            FormatBold = (Marked Or Box)
                            FormatItalic = Emphasis
                        Case EnumOrgcodex.AG
                            Dim WposPrior As Integer = Wpos
                            ' For AG, FindIndex finds the first list entry for this verse, and the
                            ' loop walks forward while entries still belong to the same verse, so
                            ' Manlists must keep each verse's entries together. A word inside a
                            ' ProperPeople range is bold and inside a ProperPlaces range italic;
                            ' the first hit ends the search.
                            Dim ListentryIndex As Integer = Array.FindIndex(ModSt.TextData.Manlists, Function(Entry As StructEntry) Entry.Locations(0).Refx = StructVerse.Key)
                            Do Until ListentryIndex < 0
                                If Wpos >= ModSt.TextData.Manlists(ListentryIndex).Locations(0).Wpos And Wpos <= ModSt.TextData.Manlists(ListentryIndex).Locations(0).WposTo Then
                                    Select Case ModSt.TextData.Manlists(ListentryIndex).Listid
                                        Case EnumListid.ProperPeople : FormatBold = True : Exit Do
                                        Case EnumListid.ProperPlaces : FormatItalic = True : Exit Do
                                    End Select
                                End If
                                ListentryIndex += 1
                                If Not ListentryIndex <= ModSt.TextData.Manlists.GetUpperBound(0) Then Exit Do
                                If Not ModSt.TextData.Manlists(ListentryIndex).Locations(0).Refx = StructVerse.Key Then Exit Do
                            Loop
                        Case EnumOrgcodex.FM
                            ' For FM, a word covered by a unique entry is bold and by a pair entry
                            ' bold italic. An entry covers words Wpos through Wpos + Wlen - 1, so
                            ' Wpos 4 with Wlen 2 covers words 4 and 5. Random is set to -1 on each
                            ' entry that matched.
                            If StudyTextUniques IsNot Nothing Then
                                For Structentryx As Integer = 0 To StudyTextUniques.Length - 1
                                    If StructVerse.Key = StudyTextUniques(Structentryx).Locations(0).Refx And Wpos >= StudyTextUniques(Structentryx).Locations(0).Wpos And Wpos <= StudyTextUniques(Structentryx).Locations(0).Wpos + StudyTextUniques(Structentryx).Locations(0).Wlen - 1 Then
                                        FormatBold = True
                                        StudyTextUniques(Structentryx).Random = -1
                                        Exit For
                                    End If
                                Next
                            End If
                            If StudyTextPairs IsNot Nothing Then
                                For Structentryx As Integer = 0 To StudyTextPairs.Length - 1
                                    If StructVerse.Key = StudyTextPairs(Structentryx).Locations(0).Refx And Wpos >= StudyTextPairs(Structentryx).Locations(0).Wpos And Wpos <= StudyTextPairs(Structentryx).Locations(0).Wpos + StudyTextPairs(Structentryx).Locations(0).Wlen - 1 Then
                                        FormatBold = True
                                        FormatItalic = True
                                        StudyTextPairs(Structentryx).Random = -1
                                        Exit For
                                    End If
                                Next
                            End If
                        Case EnumOrgcodex.CMA
                            ' For CMA, a word is bold when its Wordxs entry has Keyword = 1.
                            If ModSt.TextData.Wordxs(Breaks(Wpos).WordxKey).Keyword = 1 Then FormatBold = True
                    End Select

                    Dim FontWord As Font
                    ' Select Case True takes the first true branch, so a word that is both bold
                    ' and italic gets the bold-italic font.
                    Select Case True
                        Case FormatBold And FormatItalic : FontWord = FontBoldItalic
                        Case FormatBold : FontWord = FontBold
                        Case FormatItalic : FontWord = FontItalic
                        Case Else : FontWord = FontText
                    End Select

                    ' BracketsDelete returns the suffix without the "╔…╗" part and passes that
                    ' part back in Footnote. The footnote is measured in the footnote font, with
                    ' square brackets in place of the box brackets, and its width is added to the
                    ' word's.
                    Dim Footnote As String = String.Empty
                    Dim TextAft As String = ModCommon.BracketsDelete("╔╗", Breaks(Wpos).Aft, Footnote, 0, -1, False)
                    Dim TextOrg As String = Breaks(Wpos).Bef & Breaks(Wpos).Word & TextAft.Trim
                    Dim WordWidth As Single = ModCommon.MeasureWidth(TextOrg, FontWord)
                    If Not Footnote = String.Empty Then
                        Footnote = Footnote.Replace("╔", "[").Replace("╗", "]")
                        Dim WidthFootnote As Single = ModCommon.MeasureWidth(Footnote, FontFootnote)
                        WordWidth += WidthFootnote
                    End If
                    ' Only word 1 carries the verse number, so only it adds StudyTextVerseNbrWidth
                    ' to the measured width.
                    Dim VerseNbr As Single = 0
                    Dim VerseNbrStart As Integer = 0
                    If Wpos = 1 Then
                        VerseNbrStart = StructVerse.Key
                        VerseNbr = StudyTextVerseNbrWidth
                    End If
                    Dim LinesSectionHeading As New List(Of String)
                    Dim SectionxStart As Integer = 0
                    Dim SectionsHeadingUnformatted As String = String.Empty
                    ' In forced breakdown mode under the FBM style, a heading block is built
                    ' whenever the section id changes, joining all headings for that id with line
                    ' breaks. Otherwise the heading comes from the section that starts at this
                    ' word.
                    If ModSt.ForceBreakdownMode And CurrentConfig = EnumStyle.FBM Then
                        If Not StructVerse._SectionId = SectionIdLast Then
                            SectionIdLast = StructVerse._SectionId
                            Dim SectionsHeadings As List(Of String) = ModSt.ForceBreakdownModeSectionHeadingsFromId(StructVerse._SectionId, True, False)
                            SectionsHeadingUnformatted = Join(SectionsHeadings.ToArray, vbNewLine)
                        End If
                    Else
                        If ModSt.RefxStartsSection(StructVerse.Key, Wpos, False) Then
                            SectionxStart = StructVerse._Sectionx
                        End If
                        If SectionxStart > 0 Then
                            SectionsHeadingUnformatted = ModSt.TextData.Sections(SectionxStart).Heading
                            Select Case ModCommon.ModInfo.Orgcodex
                                Case EnumOrgcodex.AG
                                    ' AG appends the part of the reference range after its first
                                    ' space, in parentheses: a RefRange of "Mark 2:1-12" adds "
                                    ' (2:1-12)".
                                    SectionsHeadingUnformatted &= " (" & ModSt.TextData.Sections(SectionxStart).RefRange.Substring(ModSt.TextData.Sections(SectionxStart).RefRange.IndexOf(" ") + 1) & ")"
                            End Select
                        End If
                    End If

                    Select Case SectionsHeadingUnformatted
                        Case String.Empty
                        Case Else
                            ' PrintFont is shared with the message wrapping below, which switches
                            ' it to the message font, so it must be reset to the section font
                            ' before each heading is wrapped to StudyTextTextWidth.
                            ModRtz.PrintFont = StudyTextFontSection
                            Dim SectionHeadingLine As String() = ModRtz.RtzParse(RTGraphic, True, SectionsHeadingUnformatted, StudyTextTextWidth, 0, 0, False, False)
                            LinesSectionHeading.AddRange(SectionHeadingLine)
                    End Select

                    ' A new line opens at the start of a verse in verse-by-verse style, at a new
                    ' book, chapter or section, before a heading, at paragraph, poetry-level or
                    ' blank-line markers, or when the word would overflow. For example, with
                    ' MeasureTo 410, WordWidth 50 and a text width of 450, 460 > 450 breaks the
                    ' line.
                    If TypeVXV Or Bookx > 0 Or Chapterx > 0 Or SectionxStart > 0 Or LinesSectionHeading.Count > 0 Or ParagraphIndented Or ParagraphNotIndented Or PoetryLine Or Centered Or BlankLine Or MeasureTo + WordWidth > StudyTextTextWidth Then
                        MeasureTo = 0
                        ' The verse number starts the line only on word 1 and never inside a
                        ' blockquote.
                        Dim VerseNbrStartsLine As Boolean = Wpos = 1 And Not Blockquote
                        Dim Indentx As EnumStudyTextIndentx = EnumStudyTextIndentx.None
                        Dim IndentxVerseNbrStart As EnumStudyTextIndentx = EnumStudyTextIndentx.None
                        Dim IndentxTextStart As EnumStudyTextIndentx = EnumStudyTextIndentx.None

                        ' Select Case True takes the first matching case, so the order sets
                        ' priority: section offset, forced breakdown, the first two chapter lines,
                        ' then poetry, blockquote, out-block, list, box and indented paragraph. A
                        ' section whose Offset is above 0 only requests a blank half line and gets
                        ' no indent, unless breakdown mode and SEC_COLOR are both on.
                        Select Case True
                            Case (Not ModSt.ForceBreakdownMode Or Not (StudyTextConfig = EnumStudyTextConfig.SEC_COLOR)) AndAlso SectionxStart > 0 AndAlso ModSt.TextData.Sections(SectionxStart).Offset > 0
                                BlankLine = True

                            Case ModSt.ForceBreakdownMode
                                If Wpos = 1 Then
                                    IndentxVerseNbrStart = EnumStudyTextIndentx.Chapter
                                    Indentx = EnumStudyTextIndentx.Chapter
                                End If

                            ' ChapterLine is 1 on the first line of a chapter and rises with each
                            ' line, so the first two lines of each chapter take the chapter
                            ' indent. It applies to the verse number when the line starts at word
                            ' 1 and to the text otherwise.
                            Case ChapterLine = 1, ChapterLine = 2
                                If StructVerse.Key > ModSt.TextData.Chapters(StructVerse.ChapterKey).RefxLow + 1 Then
                                    If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
                                    If Wpos = 1 Then
                                        IndentxVerseNbrStart = EnumStudyTextIndentx.Chapter
                                    Else
                                        IndentxTextStart = EnumStudyTextIndentx.Chapter
                                    End If
                                    Indentx = EnumStudyTextIndentx.Chapter
                                Else
                                    If Wpos = 1 Then
                                        IndentxVerseNbrStart = EnumStudyTextIndentx.Chapter
                                    Else
                                        IndentxTextStart = EnumStudyTextIndentx.Chapter
                                    End If
                                    Indentx = EnumStudyTextIndentx.Chapter
                                End If

                            ' Poetry, blockquote, out-block and list put the verse number at the
                            ' paragraph indent and zero VerseNbr, so the verse number's width is
                            ' not added to this word's measure.
                            Case Poetry
                                IndentxVerseNbrStart = EnumStudyTextIndentx.VerseNbrParagraph
                                If Alignx = 1 Then
                                    IndentxTextStart = StructStudyTextIndent
                                Else
                                    IndentxTextStart = StructStudyTextIndentOverflow
                                End If
                                Indentx = IndentxTextStart
                                VerseNbr = 0

                            Case Blockquote
                                IndentxVerseNbrStart = EnumStudyTextIndentx.VerseNbrParagraph
                                IndentxTextStart = EnumStudyTextIndentx.Block
                                Indentx = IndentxTextStart
                                VerseNbr = 0

                            Case OutBlock
                                IndentxVerseNbrStart = EnumStudyTextIndentx.VerseNbrParagraph
                                IndentxTextStart = EnumStudyTextIndentx.ListNoOverflow
                                Indentx = IndentxTextStart
                                VerseNbr = 0

                            Case ListFormat
                                IndentxVerseNbrStart = EnumStudyTextIndentx.VerseNbrParagraph
                                If ListLine = 1 Then
                                    IndentxTextStart = EnumStudyTextIndentx.List
                                Else
                                    IndentxTextStart = EnumStudyTextIndentx.ListOverflow
                                End If
                                Indentx = IndentxTextStart
                                VerseNbr = 0

                            Case Box
                                IndentxVerseNbrStart = EnumStudyTextIndentx.VerseNbrParagraph

                            Case ParagraphIndented
                                If Wpos = 1 Then
                                    IndentxVerseNbrStart = EnumStudyTextIndentx.VerseNbrParagraph
                                Else
                                    IndentxTextStart = EnumStudyTextIndentx.VerseNbrParagraph
                                End If
                                Indentx = EnumStudyTextIndentx.VerseNbrParagraph
                        End Select
                        ' The new line's width starts at the indent of the chosen style, taken
                        ' from StudyTextIndent.
                        MeasureTo += StudyTextIndent(Indentx)
                        ' A requested blank line is stored as SkipHalfLine on the previous line;
                        ' on the first line of the output there is no previous line and the
                        ' request is dropped.
                        If LineLast >= 0 AndAlso BlankLine Then
                            StudyTextLines(LineLast).SkipHalfLine = True
                            BlankLine = False
                        End If
                        ' LineLast starts at -1, so the first line is index 0 and the array grows
                        ' by one per line.
                        LineLast += 1
                        ReDim Preserve StudyTextLines(LineLast)
                        With StudyTextLines(LineLast)
                            .RefxLow = StructVerse.Key
                            .Bookx = Bookx
                            .Chapterx = Chapterx
                            .Sectionx = SectionxStart
                            .SectionId = StructVerse._SectionId
                            .SectionHeadingLines = LinesSectionHeading
                            .VerseNbrStartsLine = VerseNbrStartsLine
                            .ParagraphIndented = ParagraphIndented
                            .ParagraphNotIndented = ParagraphNotIndented
                            ' FormatType follows the same priority as the indent choice. Plain
                            ' lines are Fill, except under BQF and SIM, where they are FillEnd;
                            ' the closing pass can still turn any line into FillEnd.
                            Select Case True
                                Case Poetry : .FormatType = EnumStudyTextFormatType.Poetry
                                Case Blockquote : .FormatType = EnumStudyTextFormatType.Block
                                Case OutBlock : .FormatType = EnumStudyTextFormatType.OutBlock
                                Case ListFormat : .FormatType = EnumStudyTextFormatType.List
                                Case Box : .FormatType = EnumStudyTextFormatType.Box
                                Case Else
                                    Select Case ModCommon.ModInfo.Orgcodex
                                        Case EnumOrgcodex.BQF, EnumOrgcodex.SIM
                                            .FormatType = EnumStudyTextFormatType.FillEnd
                                        Case Else
                                            .FormatType = EnumStudyTextFormatType.Fill
                                    End Select
                            End Select
                            .SkipHalfLine = False
                            .IndentxVerseNbrStart = IndentxVerseNbrStart
                            .IndentxTextStart = IndentxTextStart
                            .Words = New List(Of StructStudyTextWord)
                            .MessageBeforeLines = New List(Of String)
                            .MessageAfterLines = New List(Of String)
                        End With
                        ' These values belong only to the line just opened and are cleared so they
                        ' do not repeat on later lines; Alignx rising past 1 switches poetry to
                        ' its overflow indent.
                        ChapterLine += 1
                        SectionxStart = 0
                        Chapterx = 0
                        Bookx = 0
                        TypeVXV = False
                        Alignx += 1
                    End If

                    ' Each word advances the line by the verse number width (word 1 only), its own
                    ' width and a space. With an indent of 20, a verse number of 12, a word of 35
                    ' and a space of 4, MeasureTo becomes 71.
                    MeasureTo += VerseNbr + WordWidth + WidthSpace
                    With StudyTextLines(LineLast)
                        .RefxHigh = StructVerse.Key

                        ModCommon.StringAddDelim(.Text, " ")
                        ' Text holds a plain rendering of the line, with "[n]" before the verse's
                        ' first word, such as "[5]In".
                        If VerseNbrStart > 0 Then .Text &= "[" & VerseNbrStart & "]"
                        .Text &= Breaks(Wpos).Bef & Breaks(Wpos).Word & Breaks(Wpos).Aft.Trim

                        Dim WordStructStudyText As New StructStudyTextWord
                        With WordStructStudyText
                            .Refx = StructVerse.Key
                            .Wpos = Wpos
                            .Bold = FormatBold
                            .Italic = FormatItalic
                            .Prefix = Breaks(Wpos).Bef.Trim
                            .Text = Breaks(Wpos).Word.Trim
                            .Suffix = Breaks(Wpos).Aft.Trim
                        End With

                        ' An end word keeps its untrimmed word and suffix. Its bold or italic was
                        ' chosen before the running flag is cleared here, so the end word itself
                        ' is still formatted.
                        If MarkedEnd Then
                            WordStructStudyText.Text = Breaks(Wpos).Word
                            WordStructStudyText.Suffix = Breaks(Wpos).Aft
                            Marked = False
                        End If
                        If EmphasisEnd Then
                            WordStructStudyText.Text = Breaks(Wpos).Word
                            WordStructStudyText.Suffix = Breaks(Wpos).Aft
                            Emphasis = False
                        End If
                        ' Only word 1 carries a memory type, copied from its verse for the listed
                        ' codes.
                        If WordStructStudyText.Wpos = 1 Then
                            Select Case ModCommon.ModInfo.Orgcodex
                                Case EnumOrgcodex.BBT, EnumOrgcodex.BBB, EnumOrgcodex.AG, EnumOrgcodex.PH, EnumOrgcodex.AACS, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ, EnumOrgcodex.CMA, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB
                                    WordStructStudyText.MemoryType = ModSt.TextData.Verses(WordStructStudyText.Refx)._Memory
                            End Select
                            If ConsecStartDefaultToHyphen And WordStructStudyText.MemoryType = EnumRangeFilter.None Then
                                If Wpos = 1 And .VerseNbrStartsLine And (.ParagraphIndented Or .IndentxTextStart <> 0) Then
                                Else
                                    WordStructStudyText.MemoryType = EnumRangeFilter.Proportional
                                End If
                            End If
                        End If
                        .Words.Add(WordStructStudyText)
                        ' An end marker for poetry, blockquote, list or box leaves a blank half
                        ' line after the current line. Inside a box, every word resets the line's
                        ' text indent to Box.
                        If PoetryEnd Or BlockquoteEnd Or ListEnd Or BoxEnd Then .SkipHalfLine = True
                        If Box Then .IndentxTextStart = EnumStudyTextIndentx.Box

                        ' The first word takes the before-message and the last word the
                        ' after-message. In a one-word verse, both attach to that word.
                        Select Case Wpos
                            Case 1
                                If MessagesBefore IsNot Nothing Then
                                    ' Only the first message whose Refx equals the verse key is
                                    ' used; it is wrapped in the message font to the text width
                                    ' and stored on the line holding word 1.
                                    Dim MessageIndex As Integer = Array.FindIndex(MessagesBefore, Function(MessageBefore As StructStudyTextMessage) MessageBefore.Refx = StructVerse.Key)
                                    If MessageIndex >= 0 Then
                                        ModRtz.PrintFont = StudyTextFontMessage
                                        Dim MessageBeforeLines As String() = ModRtz.RtzParse(RTGraphic, True, MessagesBefore(MessageIndex).Text, StudyTextTextWidth, 0, 0, False, False)
                                        .MessageBeforeLines.AddRange(MessageBeforeLines)
                                    End If
                                End If
                        End Select
                        Select Case Wpos
                            ' The last word is at the upper bound of Breaks, so the after-message
                            ' goes on the line that ends the verse.
                            Case Breaks.GetUpperBound(0)
                                If MessagesAfter IsNot Nothing Then
                                    Dim MessageIndex As Integer = Array.FindIndex(MessagesAfter, Function(MessageAfter As StructStudyTextMessage) MessageAfter.Refx = StructVerse.Key)
                                    If MessageIndex >= 0 Then
                                        ModRtz.PrintFont = StudyTextFontMessage
                                        Dim MessageAfterLines As String() = ModRtz.RtzParse(RTGraphic, True, MessagesAfter(MessageIndex).Text, StudyTextTextWidth, 0, 0, False, False)
                                        .MessageAfterLines.AddRange(MessageAfterLines)
                                    End If
                                End If
                        End Select
                    End With

                    ' Block state is cleared only here, after the end word has been stored; a
                    ' blockquote end also ends an out-block.
                    If PoetryEnd Then Poetry = False
                    If BlockquoteEnd Then
                        Blockquote = False
                        OutBlock = False
                    End If
                    If ListEnd Then ListFormat = False
                    If BoxEnd Then Box = False
                Next
            End If
        Next
        ' A line ends its paragraph (FillEnd) when it is the last line, or the next line starts a
        ' new chapter, carries a heading, opens a paragraph, or is poetry, block, out-block, box
        ' or the first line of a list. Comparing each test with rb, which is True, is the same as
        ' testing it directly. For example, a Fill line followed by a List line becomes FillEnd,
        ' but a List line followed by another List line does not unless that next line opens a
        ' paragraph.
        For Linex As Integer = 0 To StudyTextLines.Length - 1
            Dim ParagraphDefaultFinal As Boolean
            ParagraphDefaultFinal = Linex = StudyTextLines.Length - 1
            If Linex < StudyTextLines.Length - 1 Then
                Dim rb As Boolean = True
                If rb = (ModSt.TextData.Verses(StudyTextLines(Linex).RefxLow).ChapterKey <> ModSt.TextData.Verses(StudyTextLines(Linex + 1).RefxLow).ChapterKey) _
                    OrElse rb = (StudyTextLines(Linex + 1).SectionHeadingLines.Count > 0) _
                    OrElse rb = StudyTextLines(Linex + 1).ParagraphIndented OrElse rb = StudyTextLines(Linex + 1).ParagraphNotIndented _
                    OrElse rb = (StudyTextLines(Linex + 1).FormatType = EnumStudyTextFormatType.Poetry) _
                    OrElse rb = (StudyTextLines(Linex + 1).FormatType = EnumStudyTextFormatType.Block) OrElse rb = (StudyTextLines(Linex + 1).FormatType = EnumStudyTextFormatType.OutBlock) _
                    OrElse rb = (StudyTextLines(Linex + 1).FormatType = EnumStudyTextFormatType.List And Not (StudyTextLines(Linex).FormatType = EnumStudyTextFormatType.List)) _
                    OrElse rb = (StudyTextLines(Linex + 1).FormatType = EnumStudyTextFormatType.Box) Then ParagraphDefaultFinal = True
            End If
            If ParagraphDefaultFinal Then StudyTextLines(Linex).FormatType = EnumStudyTextFormatType.FillEnd
        Next
        ' Clears the progress display and sets IMax to the index of the last line.
        UpdateProgress(True, 0, 0, "")
        IMax = StudyTextLines.GetUpperBound(0)
        ' Releases the fonts, measurement graphics and print document created at the top; the
        ' section and message fonts assigned to PrintFont are not created here and are left alone.
        FontText.Dispose()
        FontBold.Dispose()
        FontItalic.Dispose()
        FontBoldItalic.Dispose()
        FontFootnote.Dispose()
        RTGraphic.Dispose()
        MeasureDoc.Dispose()
#End Region
    End Sub

#End Region
End Module
