' Prepares every shared StudyText setting in the Rsc module before a study-text run, working from
' the configuration, paper size, Orgcodex, division and Bible text. StudyText_Init resets per-run
' state, then picks notes mode, text width, font sizes and indents, all scaled by CalcScale and
' CalcFactor. It then fills the underline tables, chooses whether a layout file is written or
' read, and loads uniques and pairs for FM. Only after that does it call StudyText_Init_FromLayout
' or StudyText_Init_Create. Endnotes and insert references are built last, and any early exit
' through ResourceInvalidMessage skips every step after it.
Partial Module Rsc

#Region "Studytext"

#End Region

#Region "PublicareConvert"

#End Region

#Region "Studytext"

#End Region

#Region "StudyText"

    ''' <summary>
    ''' Leaves the StudyText module fields ready for the create or layout pass. When the layout
    ''' checks fail it sets ResourceInvalidMessage and returns, so uniques, pairs, endnotes and
    ''' inserts stay at their reset or previous values.
    ''' </summary>
    Private Sub StudyText_Init(TempConfig As EnumStudyTextConfig)
        Dim fontsizeMessage, fontsizeSection, fontsizeVerseNbr As Single
        ' These locals start at 0, so the first OldTestament entry or footnote with a nonzero
        ' chapter key or refx starts a new group.
        Dim letterIndex, chapterKey, lastRefx, endnoteIndex As Integer

        ' Every per-run counter and list is reset here, so a repeated call starts clean. Lines,
        ' Uniques and Pairs become Nothing, and only the FM branch below fills Uniques and Pairs
        ' again.
        StudyTextConfig = TempConfig
        StudyTextNotesPrinted = 0
        StudyTextNotesWordsPrinted = 0
        StudyTextNotesMerged = 0
        StudyTextNotesKeysPopped = New List(Of Integer)
        StudyTextLines = Nothing
        StudyTextUniques = Nothing
        StudyTextPairs = Nothing
        StudyTextInserts = New List(Of Integer)
        StudyTextInsertsIndex = 0
        StudyTextInserting = False
        StudyTextInsertEndedOnOdd = False

        ' Notes mode applies only to configs 0–8 with paper sizes 0, 3 or 4. Within those it turns
        ' on when Orgcodex is 1 or 2 or LayoutNotesFlag is set. For example, config 2 at paper
        ' size 3 with the flag gives True, while paper size 5 stays False whatever the flag.
        StudyTextNotesMode = False
        Select Case StudyTextConfig
            Case 0 To 8
                Select Case InResourceParams.PaperSize
                    Case 0, 3 To 4
                        Select Case ModCommon.ModInfo.Orgcodex
                            Case 1 To 2
                                StudyTextNotesMode = True
                        End Select
                        If InResourceParams.LayoutNotesFlag Then StudyTextNotesMode = True
                End Select
        End Select

        ' Only FM at paper sizes 5 through 7 is basic-independent. That flag takes priority in the
        ' width choice and skips the whole layout-file section.
        StudyTextBasicIndependent = False
        Select Case ModCommon.ModInfo.Orgcodex
            Case ModCommon.EnumOrgcodex.FM
                Select Case InResourceParams.PaperSize
                    Case 5 To 7
                        StudyTextBasicIndependent = True
                End Select
        End Select

        Dim factor As Single = CalcFactor()
        Dim scale As Single = CalcScale(InResourceParams.PaperSize)

        ' Verses are scanned from index 1, so element 0 is never checked. A verse with unequal
        ' counts of '[' and ']' halts at Stop, which breaks into the debugger when one is
        ' attached.
        For verseIndex As Integer = 1 To ModSt.TextData.Verses.Length - 1
            Dim openCount As Integer = ModCommon.IndexOfCount(ModSt.TextData.Verses(verseIndex).Text, "[")
            Dim closeCount As Integer = ModCommon.IndexOfCount(ModSt.TextData.Verses(verseIndex).Text, "]")
            If Not (openCount = closeCount) Then Stop
        Next

        ' Width is chosen in order: basic-independent first, then notes mode (275), then the
        ' per-Orgcodex table, and the result is multiplied by scale. For example, AG on Letter
        ' outside XP5 gets 475, which becomes 380 at a scale of 0.8.
        StudyTextTextWidth = 0
        If StudyTextBasicIndependent Then
            Select Case ModCommon.ModInfo.Orgcodex
                Case ModCommon.EnumOrgcodex.AG
                    StudyTextTextWidth = 275
                Case Else
                    StudyTextTextWidth = 375
            End Select
        ElseIf StudyTextNotesMode Then
            StudyTextTextWidth = 275
        Else
            Select Case ModCommon.ModInfo.Orgcodex
                Case ModCommon.EnumOrgcodex.BBT, ModCommon.EnumOrgcodex.BBB
                    StudyTextTextWidth = 275
                Case ModCommon.EnumOrgcodex.AG
                    If InResourceParams.Division = ModCommon.EnumDivision.AG_XP5 Then
                        StudyTextTextWidth = 295
                    ElseIf InResourceParams.PaperSize = ModPrint.EnumPaperSize.Letter Then
                        StudyTextTextWidth = 475
                    Else
                        StudyTextTextWidth = 395
                    End If
                Case ModCommon.EnumOrgcodex.AACS, ModCommon.EnumOrgcodex.MACSA, ModCommon.EnumOrgcodex.OVBQ, ModCommon.EnumOrgcodex.CMA, ModCommon.EnumOrgcodex.NAZ, ModCommon.EnumOrgcodex.SA
                    StudyTextTextWidth = 395
                Case ModCommon.EnumOrgcodex.BQF, ModCommon.EnumOrgcodex.SIM
                    StudyTextTextWidth = 475
                Case Else
                    StudyTextTextWidth = 450
            End Select
        End If
        StudyTextTextWidth *= scale

        ' indentVerse is 22 except for BQF and SIM (20). userScale stays 1, so it leaves every
        ' product below unchanged.
        Dim indentVerse As Single = 22
        Dim userScale As Single = 1
        Select Case ModCommon.ModInfo.Orgcodex
            Case ModCommon.EnumOrgcodex.BBT, ModCommon.EnumOrgcodex.BBB, ModCommon.EnumOrgcodex.AG, ModCommon.EnumOrgcodex.UPCJR, ModCommon.EnumOrgcodex.UPCSR, ModCommon.EnumOrgcodex.FM, ModCommon.EnumOrgcodex.SA, ModCommon.EnumOrgcodex.WBB
                StudyTextIndentChapter = 36
                StudyTextFontsizeBook = 25
                StudyTextFontsizeChapter = 18
                fontsizeSection = 10
                fontsizeVerseNbr = 6
                StudyTextFontsizeText = 9
                fontsizeMessage = 8.5
                StudyTextVerseNbrWidth = 18
                StudyTextDotSize = 16
                StudyTextVerseNbrAftGap = 0
            Case ModCommon.EnumOrgcodex.AACS, ModCommon.EnumOrgcodex.MACSA, ModCommon.EnumOrgcodex.OVBQ, ModCommon.EnumOrgcodex.CMA
                StudyTextIndentChapter = 36
                StudyTextFontsizeBook = 30
                StudyTextFontsizeChapter = 21
                fontsizeSection = 12
                fontsizeVerseNbr = 7
                StudyTextFontsizeText = 10.5
                fontsizeMessage = 10
                StudyTextVerseNbrWidth = 21
                StudyTextDotSize = 17
                StudyTextVerseNbrAftGap = 0
            Case ModCommon.EnumOrgcodex.PH
                StudyTextIndentChapter = 36
                StudyTextFontsizeBook = 30
                StudyTextFontsizeChapter = 21
                fontsizeSection = 12
                fontsizeVerseNbr = 7
                StudyTextFontsizeText = 10.5
                fontsizeMessage = 10
                StudyTextVerseNbrWidth = 21
                StudyTextDotSize = 17
                StudyTextVerseNbrAftGap = 0
            Case ModCommon.EnumOrgcodex.BQF, ModCommon.EnumOrgcodex.SIM
                StudyTextIndentChapter = 36
                StudyTextFontsizeBook = 30
                StudyTextFontsizeChapter = 21
                fontsizeSection = 12
                fontsizeVerseNbr = 9
                StudyTextFontsizeText = 10.5
                fontsizeMessage = 10
                StudyTextVerseNbrWidth = 26
                StudyTextDotSize = 21
                StudyTextVerseNbrAftGap = 0
                indentVerse = 20
            Case ModCommon.EnumOrgcodex.NAZ
                If InResourceParams.LayoutNotesFlag Then
                    StudyTextIndentChapter = 36
                    StudyTextFontsizeBook = 25
                    StudyTextFontsizeChapter = 18
                    fontsizeSection = 10
                    fontsizeVerseNbr = 6
                    StudyTextFontsizeText = 9
                    fontsizeMessage = 9
                    StudyTextVerseNbrWidth = 18
                    StudyTextDotSize = 15
                    StudyTextVerseNbrAftGap = 0
                Else
                    StudyTextIndentChapter = 36
                    StudyTextFontsizeBook = 30
                    StudyTextFontsizeChapter = 21
                    fontsizeSection = 12
                    fontsizeVerseNbr = 7
                    StudyTextFontsizeText = 10.5
                    fontsizeMessage = 10
                    StudyTextVerseNbrWidth = 21
                    StudyTextDotSize = 17
                    StudyTextVerseNbrAftGap = 0
                End If
            ' Any Orgcodex not listed halts here; the module size fields keep their previous
            ' values and the local sizes stay 0.
            Case Else
                Stop
        End Select
        ' The footnote size comes from the unscaled text size and is then scaled like the rest, so
        ' it stays 60% of the final text size (10.5 gives 6.3 before scaling).
        StudyTextFontsizeFootnote = CSng(StudyTextFontsizeText * 0.6)

        ' All sizes share one multiplier, scale*factor*userScale, so the proportions between book,
        ' chapter, section, verse-number and text sizes hold at every paper size.
        StudyTextIndentChapter *= scale * factor * userScale
        StudyTextFontsizeBook *= scale * factor * userScale
        StudyTextFontsizeChapter *= scale * factor * userScale
        fontsizeSection *= scale * factor * userScale
        fontsizeVerseNbr *= scale * factor * userScale
        StudyTextFontsizeText *= scale * factor * userScale
        StudyTextFontsizeFootnote *= scale * factor * userScale
        fontsizeMessage *= scale * factor * userScale

        ' These three fonts take the family of SettingsFonts(0, 0). Their sizes live only in
        ' locals, so these Font objects are where those sizes survive.
        StudyTextFontMessage = New Font(ModSettings.SettingsFonts(0, 0).Font.Name, fontsizeMessage, FontStyle.Italic)
        StudyTextFontSection = New Font(ModSettings.SettingsFonts(0, 0).Font.Name, fontsizeSection, FontStyle.Bold Or FontStyle.Italic)
        StudyTextFontVerseNbr = New Font(ModSettings.SettingsFonts(0, 0).Font.Name, fontsizeVerseNbr, FontStyle.Bold)

        StudyTextVerseNbrWidth *= scale * factor * userScale
        StudyTextDotSize *= scale * factor * userScale
        StudyTextVerseNbrAftGap *= scale * factor * userScale

        Dim chapterNbrWidth As Single
        ' The chapter indent is the width of "99" in the bold chapter font, which leaves room for
        ' a two-digit chapter number. The measuring font is disposed by Using, and
        ' ForceBreakdownMode replaces the width with a fixed 50.
        Using measureFont As New Font(ModSettings.SettingsFonts(0, 0).Font.Name, StudyTextFontsizeChapter, FontStyle.Bold)
            chapterNbrWidth = ModCommon.MeasureWidth("99", measureFont)
        End Using
        If ModSt.ForceBreakdownMode Then chapterNbrWidth = 50

        ' Indents 3, 5 and 7 add an unscaled 25 to scaled steps of 25, 50 and 75, so scale*factor
        ' 0.8 gives 45, 65 and 85. For CSB the even indents sit 12.5 scaled points past the odd
        ' ones; for NIV they equal them. Any other Biblex leaves 4, 6, 8 and 11 as they were
        ' before this call.
        StudyTextIndent(1) = chapterNbrWidth
        StudyTextIndent(2) = indentVerse * scale * factor
        StudyTextIndent(3) = 25 + 25 * scale * factor
        StudyTextIndent(5) = 25 + 50 * scale * factor
        StudyTextIndent(7) = 25 + 75 * scale * factor
        StudyTextIndent(9) = 20 * scale * factor
        StudyTextIndent(10) = 65 * scale * factor
        Select Case ModSt.TextData.Bible.Biblex
            Case ModSt.EnumBiblex.CSB
                StudyTextIndent(4) = StudyTextIndent(3) + 12.5F * scale * factor
                StudyTextIndent(6) = StudyTextIndent(5) + 12.5F * scale * factor
                StudyTextIndent(8) = StudyTextIndent(7) + 12.5F * scale * factor
                StudyTextIndent(11) = 90 * scale * factor
            Case ModSt.EnumBiblex.NIV
                StudyTextIndent(4) = StudyTextIndent(3)
                StudyTextIndent(6) = StudyTextIndent(5)
                StudyTextIndent(8) = StudyTextIndent(7)
                StudyTextIndent(11) = StudyTextIndent(10)
        End Select
        StudyTextIndent(12) = 65 * scale * factor

        ' Both layout modes start off, and the layout-file section below turns on at most one of
        ' them.
        StudyTextLayoutModeOut = False
        StudyTextLayoutModeIn = False

        ' The loops take their bounds from the Codes arrays, so the Entryx and LocationStop arrays
        ' must be at least that large in both dimensions.
        For row As Integer = 0 To StudyTextBlackUnderlineCodes.GetUpperBound(0)
            For col As Integer = 0 To StudyTextBlackUnderlineCodes.GetUpperBound(1)
                StudyTextBlackUnderlineCodes(row, col) = ""
                StudyTextBlackUnderlineEntryx(row, col) = 0
                StudyTextBlackUnderlineLocationStop(row, col) = Nothing
            Next
        Next
        For row As Integer = 0 To StudyTextRedUnderlineCodes.GetUpperBound(0)
            For col As Integer = 0 To StudyTextRedUnderlineCodes.GetUpperBound(1)
                StudyTextRedUnderlineCodes(row, col) = ""
                StudyTextRedUnderlineEntryx(row, col) = 0
                StudyTextRedUnderlineLocationStop(row, col) = Nothing
            Next
        Next

        ' For AG (and Orgcodex 51–52), OldTestaments are read in chronological order. In the XP5
        ' division the range is limited to the breakdown whose description starts with "XP5-ALL";
        ' if none matches, Breakdownx stays 0 with Type Breakdown.
        Select Case ModCommon.ModInfo.Orgcodex
            Case ModCommon.EnumOrgcodex.AG, 51 To 52
                Dim range As ModSt.StructRange = Nothing
                Select Case InResourceParams.Division
                    Case ModCommon.EnumDivision.AG_XP5
                        range.Type = ModSt.EnumRangeType.Breakdown
                        For breakdownx As Integer = 0 To ModSt.TextData.Breakdowns.Length - 1
                            If ModSt.TextData.Breakdowns(breakdownx).Description.ToUpper().StartsWith("XP5-ALL") Then
                                range.Breakdownx = breakdownx
                                Exit For
                            End If
                        Next
                End Select
                Dim oldTestaments() As ModSt.StructEntry = ModSt.ManlistDbread(range, New ModSt.EnumListid() {ModSt.EnumListid.OldTestaments}, ModCommon.EnumSortOrder.Chrono, 0, 0, 0, "", False, True, False, True, True)
                If oldTestaments Is Nothing OrElse oldTestaments.Length = 0 Then
                    MessageBox.Show("No OldTestaments found.")
                Else
                    ' Each entry gets a DisplayAlt label "╔a╗", "╔b╗", and so on, lettered within
                    ' its chapter. The letter restarts when the verse of the entry's first
                    ' location lies in a different chapter than the previous entry's. Three
                    ' entries in one chapter followed by one in the next give a, b, c, a. More
                    ' than 26 in one chapter run past 'z' into the following character codes.
                    For entryIndex As Integer = 0 To oldTestaments.Length - 1
                        If Not (ModSt.TextData.Verses(oldTestaments(entryIndex).Locations(0).Refx).ChapterKey = chapterKey) Then
                            chapterKey = ModSt.TextData.Verses(oldTestaments(entryIndex).Locations(0).Refx).ChapterKey
                            letterIndex = 0
                        End If
                        oldTestaments(entryIndex).DisplayAlt = "╔" & Chr(97 + letterIndex) & "╗"
                        letterIndex += 1
                    Next
                    ' The labelled entries go to the red underline list for AG and Orgcodex 52–53,
                    ' and to the black list for CMA. Any other value assigns them to neither list.
                    Select Case ModCommon.ModInfo.Orgcodex
                        Case ModCommon.EnumOrgcodex.AG, 52 To 53
                            StudyTextRedUnderlineEntrys = oldTestaments
                        Case ModCommon.EnumOrgcodex.CMA
                            StudyTextBlackUnderlineEntrys = oldTestaments
                    End Select
                End If
        End Select

        ' Layout files apply only to non-independent runs with the listed Orgcodex values. Any
        ' other value leaves both layout modes off and StudyTextLayoutFi unchanged.
        If Not StudyTextBasicIndependent Then
            Select Case ModCommon.ModInfo.Orgcodex
                Case ModCommon.EnumOrgcodex.BBT, ModCommon.EnumOrgcodex.BBB, ModCommon.EnumOrgcodex.AG, ModCommon.EnumOrgcodex.PH, ModCommon.EnumOrgcodex.UPCJR, ModCommon.EnumOrgcodex.UPCSR, ModCommon.EnumOrgcodex.AACS, ModCommon.EnumOrgcodex.MACSA, ModCommon.EnumOrgcodex.OVBQ, ModCommon.EnumOrgcodex.BQF, ModCommon.EnumOrgcodex.FM, ModCommon.EnumOrgcodex.CMA, ModCommon.EnumOrgcodex.NAZ, ModCommon.EnumOrgcodex.SA, ModCommon.EnumOrgcodex.WBB, ModCommon.EnumOrgcodex.SIM
                    StudyTextLayoutRequired = True
                    ' The shrunk and check files are named by paper size and config and deleted at
                    ' the start of each run. FileInfo.Delete does nothing when the file is absent.
                    StudyTextLayoutShrunkFi = New IO.FileInfo(ModCommon.PathProgFiles & "\StudyTextLayoutShrunk" & InResourceParams.PaperSize.ToString() & StudyTextConfig.ToString() & ".txt")
                    StudyTextLayoutShrunkFi.Delete()
                    StudyTextLayoutCheckFi = New IO.FileInfo(ModCommon.PathProgFiles & "\StudyTextLayoutCheck" & InResourceParams.PaperSize.ToString() & StudyTextConfig.ToString() & ".txt")
                    StudyTextLayoutCheckFi.Delete()

                    ' The layout name joins a width part (THIN_ with layout notes, else FULL_), a
                    ' type part (SEC for SEC_COLOR, VXV when StudyTextTypeVXV holds, else PAR) and
                    ' the division after a space when it is nonzero. An example is
                    ' StudyTextLayout_THIN_VXV.txt.
                    Dim layoutWidth As String = "FULL_"
                    If InResourceParams.LayoutNotesFlag Then layoutWidth = "THIN_"
                    Dim layoutType As String = String.Empty
                    If StudyTextConfig = EnumStudyTextConfig.SEC_COLOR Then
                        layoutType = "SEC"
                    ElseIf StudyTextTypeVXV(StudyTextConfig) Then
                        layoutType = "VXV"
                    Else
                        layoutType = "PAR"
                    End If
                    Dim divisionSuffix As String = String.Empty
                    If InResourceParams.Division <> 0 Then divisionSuffix = " " & InResourceParams.Division.ToString()
                    StudyTextLayoutFi = New IO.FileInfo(PathProgFilesOutput & "\StudyTextLayout_" & layoutWidth & layoutType & divisionSuffix & ".txt")

                    ' Select Case True takes the first case that is true. Creating a layout is
                    ' allowed only at DELUXE_VIRTUAL size and deletes the old file so a fresh one
                    ' is written. Otherwise the layout file must already exist and is read. Either
                    ' failure sets ResourceInvalidMessage and returns before uniques, endnotes and
                    ' inserts are built.
                    Select Case True
                        Case Not StudyTextLayoutRequired
                        Case InResourceParams.LayoutCreateFlag
                            If Not (InResourceParams.PaperSize = ModPrint.EnumPaperSize.DELUXE_VIRTUAL) Then
                                ResourceInvalidMessage = "Invalid size for layout creation."
                                Exit Sub
                            End If
                            StudyTextLayoutModeOut = True
                            StudyTextLayoutFi.Delete()
                        Case Else
                            If Not StudyTextLayoutFi.Exists Then
                                ResourceInvalidMessage = "No layout file found."
                                Exit Sub
                            End If
                            StudyTextLayoutModeIn = True
                    End Select
            End Select
        End If

        ' For configs 0–8, FM reads the uniques and pairs lists. When either list comes back
        ' Nothing it shows a warning and falls back to the 1x or 2x keyword lists, and
        ' StudyTextNotesListid records which list the pairs came from. Layout-in mode then reads
        ' the prepared layout; otherwise the text is built from scratch. Configs outside 0–8 skip
        ' both.
        Select Case StudyTextConfig
            Case 0 To 8
                If ModCommon.ModInfo.Orgcodex = ModCommon.EnumOrgcodex.FM Then
                    StudyTextUniques = ModSt.ManlistDbread(New ModSt.StructRange, New ModSt.EnumListid() {ModSt.EnumListid.Uniques}, ModCommon.EnumSortOrder.Chrono, 0, 0, 0, "", False, False, False, False, False)
                    If StudyTextUniques Is Nothing Then
                        MessageBox.Show("WARNING: NOT USING UNIQUES, USING 1X WORDS INSTEAD")
                        StudyTextUniques = ModSt.KeywordDbread(New ModSt.StructRange, ModSt.EnumListid.Keywords1, 0, 0, False, ModCommon.EnumSortOrder.Chrono)
                    End If
                    StudyTextNotesListid = ModSt.EnumListid.Pairs
                    StudyTextPairs = ModSt.ManlistDbread(New ModSt.StructRange, New ModSt.EnumListid() {ModSt.EnumListid.Pairs}, ModCommon.EnumSortOrder.Chrono, 0, 0, 0, "", False, False, False, False, False)
                    If StudyTextPairs Is Nothing Then
                        MessageBox.Show("WARNING: NOT USING PAIRS, USING 2X WORDS INSTEAD")
                        StudyTextPairs = ModSt.KeywordDbread(New ModSt.StructRange, ModSt.EnumListid.Keywords2, 0, 0, True, ModCommon.EnumSortOrder.Chrono)
                        StudyTextNotesListid = ModSt.EnumListid.Keywords2
                    End If
                End If
                If StudyTextLayoutModeIn Then
                    StudyText_Init_FromLayout()
                Else
                    StudyText_Init_Create()
                End If
        End Select

        ' The endnote list is replaced on every call. For UPCSR it stays empty, and the red
        ' underline entries become questions and exclamations, sorted LocatorHigh only with
        ' ForceBreakdownMode and SEC_COLOR. For AG (and Orgcodex 52–54) the list is filled from
        ' local footnote lines.
        StudyTextEndnotes = New List(Of StructStudyTextEndNote)
        Select Case ModCommon.ModInfo.Orgcodex
            Case ModCommon.EnumOrgcodex.UPCSR
                Dim sortOrder As ModCommon.EnumSortOrder = ModCommon.EnumSortOrder.Chrono
                If ModSt.ForceBreakdownMode And StudyTextConfig = EnumStudyTextConfig.SEC_COLOR Then sortOrder = ModCommon.EnumSortOrder.LocatorHigh
                StudyTextRedUnderlineEntrys = ModSt.ManlistDbread(New ModSt.StructRange, New ModSt.EnumListid() {ModSt.EnumListid.Questions, ModSt.EnumListid.Exclamations}, sortOrder, 0, 0, 0, "", False, True, False, False, False)
            Case ModCommon.EnumOrgcodex.AG, 52 To 54
                Dim footnotes As List(Of String) = TextSyncGetFromLocal_Footnotes(InResourceParams.TextInputs(0), False)
                For Each footnote As String In footnotes
                    ' Each footnote line splits on '~' into reference, letter and text, so all
                    ' three fields must be present. Index counts 1, 2, and so on within a
                    ' reference and restarts when the reference changes, so a verse's footnotes
                    ' must be adjacent: refs 100, 100, 101 give 1, 2, 1.
                    Dim fields() As String = footnote.Split("~"c)
                    Dim refx As Integer = ModSt.RefRefx(fields(0))
                    If Not (refx = lastRefx) Then
                        lastRefx = refx
                        endnoteIndex = 0
                    End If
                    endnoteIndex += 1
                    Dim endnote As StructStudyTextEndNote = Nothing
                    endnote.Refx = refx
                    endnote.Index = endnoteIndex
                    endnote.Letter = fields(1)
                    endnote.Text = fields(2)
                    StudyTextEndnotes.Add(endnote)
                Next
                ' An empty footnote source halts here.
                If StudyTextEndnotes.Count = 0 Then Stop
        End Select

        ' Insert verbiages for StudyText are filtered by division, paper size and color flag. A
        ' non-empty Option is read first as a verse reference; if RefRefx gives 0, it is read as a
        ' chapter and that chapter's lowest refx is used. Options that resolve to neither are
        ' dropped, so StudyTextInserts holds only positive refx values in verbiage order.
        Dim verbiages As List(Of StructVerbiage) = VerbiageGetFromCsv(InResourceParams.Division, "", EnumResource.StudyText.ToString(), EnumSubTag.Insert.ToString(), 0, InResourceParams.PaperSize, 0, InResourceParams.ColorFlag)
        If verbiages.Count > 0 Then
            For Each verbiage As StructVerbiage In verbiages
                If verbiage.Option <> "" Then
                    Dim insertRefx As Integer = ModSt.RefRefx(verbiage.Option)
                    If insertRefx = 0 Then
                        Dim chapterx As Integer = ModSt.ChapterChapterx(verbiage.Option)
                        If chapterx > 0 Then insertRefx = ModSt.TextData.Chapters(chapterx).RefxLow
                    End If
                    If insertRefx > 0 Then StudyTextInserts.Add(insertRefx)
                End If
            Next
        End If
    End Sub

#End Region

End Module
