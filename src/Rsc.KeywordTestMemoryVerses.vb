' Prints three memory-verse resources from print-page handlers: a keyword test whose verse list is
' followed by an answer-key copy of itself, two-column memory verse sheets with one block per
' page, and a single three-column memory verse chart. The two Init routines fill module-level
' arrays (HoldRefxs or HoldMemorys) and set IMax, so they must run before their PrintPage handler.
' Each PrintPage handler works on items from IStart up to IMax, then moves IStart forward and sets
' e.HasMorePages so printing calls it again for the rest. Page state is shared through module
' fields such as IStart, IMax, PageCount, ICommitted, KeywordTestAnswerkeyStart, FillerPageFlag
' and the LayoutOffsetX/LayoutOffsetY pair. The sheets and the chart fit text by measuring it,
' then shrinking the font size in steps of 0.5 until it fits.
Imports System.Drawing.Printing

Partial Module Rsc

#Region "KeywordTest"

    ''' <summary>
    ''' Builds HoldRefxs as the test verses followed by a second copy of the same verses, which
    ''' serves as the answer key; KeywordTestAnswerkeyStart records the index where the copy begins.
    ''' </summary>
    Private Sub KeywordTest_Init(ByVal TempConfig As EnumKeywordTestConfig)
        Dim RefxNext As Integer
        Dim j As Integer
        Dim HoldRefxs2() As Integer
        Dim HoldFlags() As Boolean
        Dim temp As Integer

        KeywordTestConfig = TempConfig

        ' In breakdown mode the whole range list comes from RangeRefxs; each position is drawn
        ' through RandomGetUsed with HoldFlags, once per element, and a verse is kept only if it
        ' passes the range's FilterSelect.
        If ForceBreakdownMode Then
            HoldRefxs2 = RangeRefxs(InResourceParams.Range, True)
            ' HoldFlags gets one entry per HoldRefxs2 element, which matches the 0 to Length-1
            ' bounds passed to RandomGetUsed.
            ReDim HoldFlags(HoldRefxs2.GetUpperBound(0))
            For j = 1 To HoldRefxs2.Length
                temp = RandomGetUsed(0, HoldRefxs2.Length - 1, HoldFlags, -1)
                If RangeFilterSelectValid(InResourceParams.Range.FilterSelect, HoldRefxs2(temp), False) Then
                    ' RefxNext is both the count so far and the next free index, so each ReDim
                    ' Preserve grows the array by one; for example, after three kept verses
                    ' RefxNext is 3 and the indexes are 0 to 2.
                    ReDim Preserve HoldRefxs(RefxNext)
                    HoldRefxs(RefxNext) = HoldRefxs2(temp)
                    RefxNext += 1
                End If
            Next

        Else
            ' In chapter mode each chapter is drawn separately between its RefxLow and RefxHigh,
            ' so verses stay grouped by chapter. Each draw must also pass RangeRefxIn, because the
            ' range may cover only part of a chapter.
            For Each tempx As Integer In RangeChapterxs(InResourceParams.Range)
                ' The flags run from 0 to RefxHigh, which covers the absolute refx bounds passed
                ' to RandomGetUsed, not just the chapter's own verse count.
                Dim ChapterFlags(TextData.Chapters(tempx).RefxHigh) As Boolean
                For j = 1 To TextData.Chapters(tempx).VerseCount
                    temp = RandomGetUsed(TextData.Chapters(tempx).RefxLow, TextData.Chapters(tempx).RefxHigh, ChapterFlags, -1)
                    If RangeRefxIn(InResourceParams.Range, temp, False, False) Then
                        If RangeFilterSelectValid(InResourceParams.Range.FilterSelect, temp, False) Then
                            ReDim Preserve HoldRefxs(RefxNext)
                            HoldRefxs(RefxNext) = temp
                            RefxNext += 1
                        End If
                    End If
                Next
            Next
        End If

        ' Appends the answer key. For example, kept verses A B C D give KeywordTestAnswerkeyStart
        ' = 4, HoldRefxs = A B C D A B C D and IMax = 7. The loop bound is fixed before RefxNext
        ' starts to grow.
        If HoldRefxs IsNot Nothing Then
            KeywordTestAnswerkeyStart = RefxNext
            For j = 0 To KeywordTestAnswerkeyStart - 1
                ReDim Preserve HoldRefxs(RefxNext)
                HoldRefxs(RefxNext) = HoldRefxs(j)
                RefxNext += 1
            Next
            IMax = HoldRefxs.GetUpperBound(0)
        End If

    End Sub

    ''' <summary>
    ''' Prints verses from IStart until the page is full or the test half ends. Verses on answer-key
    ''' pages get keyword highlighting; test pages print plain verse text.
    ''' </summary>
    Private Sub KeywordTest_PrintPage(ByVal e As PrintPageEventArgs)
        Dim TestFlag As Boolean
        Dim InstructionLine As String = ""
        Dim WidthVerseNbr As Integer
        Dim WidthRefx As Integer
        Dim FontSize As Single
        Dim FontVerseSize As Single
        Dim CurrentChapterx As Integer
        Dim Lines() As String
        Dim LineX() As String
        Dim j As Integer
        Dim k As Integer
        Dim LineHeight As Integer
        Dim ParseHeight As Integer
        Dim HiliteMode As ModSt.StructHiliteMode

        ' A page starting at or after KeywordTestAnswerkeyStart is an answer-key page; PageCount
        ' goes back to 1 on the first such page, so the key has its own page numbering.
        If IStart >= KeywordTestAnswerkeyStart Then
            If IStart = KeywordTestAnswerkeyStart Then PageCount = 1
            TestFlag = True
        End If

        ' The instruction wording depends on ModInfo.Orgcodex.
        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.BBT, EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                InstructionLine = "Underline the once used words; double underline the twice used words."
            Case EnumOrgcodex.BBB
                InstructionLine = "Underline the once used words."
            Case EnumOrgcodex.CMA
                InstructionLine = "Underline the unique words."
            Case EnumOrgcodex.NAZ
                InstructionLine = "Underline the unique and double words."
            Case Else
                InstructionLine = "Underline the unique words; double underline the word pairs."
        End Select

        ' The header's second text is the breakdown description, the full name of the first
        ' verse's chapter, or the filter description. Only the filter branch passes IStart > IMax
        ' as the last argument.
        If ForceBreakdownMode Then
            PrintHeader(e, ResourceDescrip(EnumResource.KeywordTest), TextData.Breakdowns(InResourceParams.Range.Breakdownx).Description, InstructionLine, PageCount, e.MarginBounds.Width, 0, True, TestFlag, False)

        Else
            If InResourceParams.Range.FilterSelect = EnumRangeFilterSelect.AllVerses Then
                PrintHeader(e, ResourceDescrip(EnumResource.KeywordTest), TextData.Chapters(TextData.Verses(HoldRefxs(IStart)).ChapterKey).Full, InstructionLine, PageCount, e.MarginBounds.Width, 0, True, TestFlag, False)

            Else
                PrintHeader(e, ResourceDescrip(EnumResource.KeywordTest), RangeFilterSelectDescrip(ModInfo.Orgcodex, InResourceParams.Range.FilterSelect), "", PageCount, e.MarginBounds.Width, 0, True, TestFlag, IStart > IMax)
            End If
        End If

        ' Verse text uses 75% of the SettingsFonts(0, 5) size; for example, 12 pt gives 9 pt.
        FontSize = CSng(ModSettings.SettingsFonts(0, 5).Font.Size * 0.75)

        FontVerseSize = ModSettings.SettingsFonts(0, 5).Font.Size

        ' Both column widths scale with that font size: at 10 pt they are 20 and 70, and at 12 pt
        ' they are 24 and 84.
        WidthVerseNbr = CInt(20 * (FontVerseSize / 10))
        WidthRefx = CInt(70 * (FontVerseSize / 10))

        ' With no memory verses found, the number width is removed and also taken out of
        ' WidthRefx; at 10 pt this gives 0 and 50.
        If Not MemoryVersesFound Then
            WidthRefx -= WidthVerseNbr
            WidthVerseNbr = 0
        End If

        ' In chapter mode with AllVerses, the loop ends wherever ControlBreak returns True for the
        ' verse's chapter.
        For Index As Integer = IStart To IMax
            UpdateProgress(True, Index, IMax, "")
            If ForceBreakdownMode = False Then
                If InResourceParams.Range.FilterSelect = EnumRangeFilterSelect.AllVerses Then
                    If ControlBreak(TextData.Verses(HoldRefxs(Index)).ChapterKey, Index, IStart, CurrentChapterx, e) Then Exit For
                End If
            End If

            InstructionLine = ""

            ' Only the first verse on a page gets the ├Halfline┤ token at its start.
            If Index = IStart Then
                InstructionLine = "├Halfline┤"
            End If

            ' UPCSR and UPCJR get no filter image before the reference.
            If OrgcodexNotIn({EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR}) Then
                InstructionLine &= RangeFilterImageRtzFromRefx(ModInfo.Orgcodex, HoldRefxs(Index), False, CInt(FontVerseSize), False)
            End If

            InstructionLine &= RtzFontx(EnumSettingsFonts.Text, FontSize, 0, 0, 0) &
                    "├X" & WidthVerseNbr.ToString & "┤" &
                    RefxFormat(HoldRefxs(Index), 0, EnumRefStyle.Mini) &
                    "├ZTab" & WidthRefx.ToString & "┤" &
                    RtzFontx(EnumSettingsFonts.Text, FontSize, 0, 0, 0)

            ' The test uses IStart rather than Index. Because a page always stops after the last
            ' test verse, IStart decides the mode for every verse on the page.
            If IStart >= KeywordTestAnswerkeyStart Then
                HiliteMode = New ModSt.StructHiliteMode With {
                    .Mode = EnumHiliteMode.Keywords,
                    .Style = EnumHiliteStyle.KeywordsBar,
                    .Refxs = RefxsInit(HoldRefxs(Index), 0)}
                InstructionLine &= HiliteFormat(TextData.Verses(HoldRefxs(Index)).Text, HiliteMode, Nothing, False, Nothing, 0, 1, FontSize, "")
            Else
                InstructionLine &= TextData.Verses(HoldRefxs(Index)).Text
            End If


            ' RtzParse wraps the verse at the margin width, and each wrapped line is followed by a
            ' vbCrLf entry; for example, 3 lines become a LineX of 6 entries.
            Lines = RtzParse(e.Graphics, True, InstructionLine, e.MarginBounds.Width, 0, 0, False, False)
            ReDim LineX(2 * Lines.Length - 1)

            k = 0
            For j = 0 To Lines.GetUpperBound(0)
                LineX(k) = Lines(j)
                k += 1
                LineX(k) = vbCrLf
                k += 1
            Next

            LineHeight = CInt(PrintFont.GetHeight(e.Graphics))
            ' The height estimate uses LineX.Length, so the vbCrLf entries count too. With 6
            ' entries, PrintVertGap 1 and LineHeight 16, it gives (6 - 1) * 16 = 80.
            ParseHeight = (LineX.Length * PrintVertGap - 1) * LineHeight

            ' When the verse would run into the footer area, the page ends before printing it and
            ' the next page starts at this verse. With OnePage, IStart then skips forward past the
            ' remaining verses of the current chapter, or up to the answer-key start, so those
            ' verses are not printed. AllVerses skips nothing.
            If ParseHeight + PrintY > e.MarginBounds.Height - PrintFooterHeight - PrintFooterGap Then
                IStart = Index
                Select Case KeywordTestConfig
                    Case EnumKeywordTestConfig.OnePage
                        Do Until IStart > IMax
                            If TextData.Verses(HoldRefxs(IStart)).ChapterKey <> CurrentChapterx Or IStart = KeywordTestAnswerkeyStart Then Exit Do
                            IStart += 1
                        Loop
                    Case EnumKeywordTestConfig.AllVerses
                End Select
                e.HasMorePages = IStart <= IMax
                Exit For
            End If

            PrintLines(e.Graphics, LineX, 0)

            ' After the last test verse is printed, the page ends so the answer key starts on a
            ' fresh page.
            If Index + 1 = KeywordTestAnswerkeyStart Then
                IStart = Index + 1
                e.HasMorePages = IStart <= IMax
                Exit For
            End If

        Next

        PrintFooter(e, ModListViewExReport.EnumReportsFooter.Permitted, "", EnumSettingsFonts.Standard, e.MarginBounds.Width, e.MarginBounds.Height, True, False)
    End Sub

#End Region

#Region "MemoryVerse Sheets"

    ''' <summary>
    ''' Reads every memory record with no range filter. IMax is the last index, or -1 when there are
    ''' none, so IStart &gt; IMax from the start.
    ''' </summary>
    Private Sub MemoryVerseSheets_Init(ByVal TempConfig As EnumMemoryVerseMasterSheets)

        MemoryVerseSheetsConfig = TempConfig

        HoldMemorys = MemoryDbRead(Nothing, EnumRangeFilter.None)

        IMax = HoldMemorys.Length - 1

    End Sub

    ''' <summary>
    ''' Prints one block of memories per page in two columns split by a divider line. If the block
    ''' does not fit, the whole layout is rebuilt with both font sizes 0.5 smaller. Each layout cell
    ''' of the sheet gets the same content.
    ''' </summary>
    Private Sub MemoryVerseSheets_PrintPage(ByVal e As PrintPageEventArgs)
        Dim PageNbr As Integer
        Dim VersesPerColumnMax As Integer
        Dim FontSizePromptStart As Single
        Dim FontSizeVerseStart As Single
        Dim IMaxBlock As Integer
        Dim PageSize As New Size(LayoutMarginBounds.Width, CInt(LayoutMarginBounds.Height + TopOfPageY))
        Dim Blockx As Integer
        Dim Breakdownx As Integer
        Dim BreakdownDescrip As String = ""
        Dim Heading As String
        Dim Facet As Object
        Dim HeaderHeight As Integer
        Dim HiliteModeQa As ModSt.StructHiliteMode
        Dim Factor As Single
        Dim IStartStart As Integer

        ModRtz.PrintGutterLeft = CalcGutter(PageCount)

        ' For the Georg program, a call made after the items have run out prints a header-only
        ' filler page.
        If IStart > IMax And ProgInfo.Id = EnumProgId.Georg Then FillerPageFlag = True

        ' The block, breakdown and facet text come from the first memory on the page; the
        ' breakdown description is passed through BracketsDelete with "()" and then trimmed.
        If IStart <= IMax Then
            Blockx = BlockxFromRefx(HoldMemorys(IStart).RefxLow)
            Breakdownx = BreakdownxFromBlockx(Blockx)

            BreakdownDescrip = BracketsDelete("()", TextData.Breakdowns(Breakdownx).Description, "", 0, -1, False).Trim
        End If
        Heading = ResourceDescrip(EnumResource.MemoryVerseSheets)
        Facet = BreakdownDescrip

        ' Half-letter sizes put the block number in an upper-case heading and leave PageNbr at 0;
        ' the page number is drawn separately further down.
        Select Case InResourceParams.PaperSize
            Case ModPrint.EnumPaperSize.HalfLetter, ModPrint.EnumPaperSize.HalfLetterBooklet
                Heading = Heading.ToUpper & " – Block " & Blockx.ToString
            Case Else
                PageNbr = PrintedPageCount
        End Select

        HeaderHeight = CInt(PrintHeaderAlternatingHeight() - 10)

        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.BBB
                VersesPerColumnMax = 6
        End Select

        HiliteModeQa = New ModSt.StructHiliteMode With {.Mode = EnumHiliteMode.None}

        Factor = CalcFactor()

        ' Starting sizes scale by CalcFactor. For example, Factor 1.2 gives 12 pt on Letter, and
        ' 10.2 pt on half sizes for orgcodexes other than BBB.
        Select Case InResourceParams.PaperSize
            Case ModPrint.EnumPaperSize.Letter
                FontSizePromptStart = 10 * Factor
                FontSizeVerseStart = 10 * Factor
            Case ModPrint.EnumPaperSize.HalfLetter To ModPrint.EnumPaperSize.Card3x5
                Select Case ModInfo.Orgcodex
                    Case EnumOrgcodex.BBB
                        FontSizePromptStart = CSng(9.5 * Factor)
                        FontSizeVerseStart = CSng(9.5 * Factor)
                    Case Else
                        FontSizePromptStart = CSng(8.5 * Factor)
                        FontSizeVerseStart = CSng(8.5 * Factor)
                End Select
        End Select

        ' IMaxBlock becomes the last index of the consecutive run, from IStart, whose block equals
        ' ResourcePageCount. For example, items 10 to 14 in that block and item 15 in the next
        ' give IMaxBlock = 14.
        For MemoryNbr As Integer = IStart To IMax
            If BlockxFromRefx(HoldMemorys(MemoryNbr).RefxLow) = ResourcePageCount Then
                IMaxBlock = MemoryNbr
            Else
                Exit For
            End If
        Next

        ' Each layout cell, from LayoutRowMax rows by LayoutColMax columns of the page bounds,
        ' prints the same items, so IStart is reset to IStartStart for each cell.
        IStartStart = IStart

        For Row As Integer = 0 To LayoutRowMax - 1
            LayoutOffsetY = CInt(Row * PdocLocal.DefaultPageSettings.Bounds.Height / LayoutRowMax)
            LayoutOffsetX = 0
            For Col As Integer = 0 To LayoutColMax - 1
                IStart = IStartStart
                LayoutOffsetX = CInt(Col * PdocLocal.DefaultPageSettings.Bounds.Width / LayoutColMax)

                If FillerPageFlag Then
                    PrintHeaderAlternating(e.Graphics, ResourceDescrip(EnumResource.MemoryVerseSheets), "", PrintedPageCount, PageSize.Width, 0, True, TopOfPageY, FillerPageFlag, True, False)
                Else
                    Dim FontSizePrompt As Single = FontSizePromptStart
                    Dim FontSizeVerse As Single = FontSizeVerseStart
                    Dim Overflow As Boolean = False

                    ' Each pass lays out the block again at the current font sizes. For example, a
                    ' width of 500 gives ColumnWidth 250, ColumnLineX at offset + 257, a second
                    ' column at offset + 264 and WidthPrompt 240; at 10 pt, BulletWidth is 10,
                    ' IndentText 15 and WidthVerse 225.
                    Do
                        Overflow = False
                        Dim IndentPrompt As Integer = 0
                        Dim IndentVerse As Integer = 0
                        Dim ColumnGap As Integer = 10
                        Dim ColumnWidth As Integer = CInt(PageSize.Width / 2)
                        Dim ColumnLineGap As Integer = 7
                        Dim ColumnLineX As Integer = LayoutOffsetX + ColumnWidth + ColumnLineGap
                        Dim ColumnX As Integer = LayoutOffsetX
                        Dim WidthPrompt As Integer = ColumnWidth - IndentPrompt - ColumnGap
                        Dim BulletWidth As Integer = CInt(10 * (FontSizeVerse / 10))
                        Dim IndentText As Integer = IndentVerse + BulletWidth + 5
                        Dim WidthVerse As Integer = ColumnWidth - IndentText - ColumnGap
                        Dim HeightPromptLine As Single
                        Dim HeightVerseLine As Single
                        Dim HeightAvailable As Integer
                        Dim ColumnNbr As Integer
                        Dim ColumnY As Single
                        Dim PrintFlag As Boolean
                        Dim ColumnLines(1) As List(Of String)
                        Dim ColumnMemorys(1) As List(Of Integer)

                        ' Line heights are measured with temporary fonts at the current sizes,
                        ' using the SettingsFonts(0, 0) font name; Using disposes them after
                        ' measuring.
                        Using PromptMeasureFont As New Font(ModSettings.SettingsFonts(0, 0).Font.Name, FontSizePrompt), VerseMeasureFont As New Font(ModSettings.SettingsFonts(0, 0).Font.Name, FontSizeVerse)
                            HeightPromptLine = MeasureTextHeight(e.Graphics, "X", PromptMeasureFont)
                            HeightVerseLine = MeasureTextHeight(e.Graphics, "X", VerseMeasureFont)
                        End Using
                        HeightAvailable = PageSize.Height - HeaderHeight
                        ColumnNbr = 0
                        ColumnY = 0
                        PrintFlag = True

                        For k As Integer = 0 To 1
                            ColumnMemorys(k) = New List(Of Integer)
                            ColumnLines(k) = New List(Of String)
                        Next

                        For MemoryNbr As Integer = IStart To Math.Min(IMaxBlock, IMax)
                            UpdateProgress(True, MemoryNbr, IMax, "")
                            Dim PromptText As String = RtzFontx(EnumSettingsFonts.Standard, FontSizePrompt, -1, 0, 0) & MemoryVersePromptFormat(HoldMemorys(MemoryNbr))
                            PromptText = PromptText.Trim
                            Dim PromptLines() As String = RtzParse(e.Graphics, True, PromptText, WidthPrompt, 0, 0, False, False)
                            Dim PromptHeight As Single = PromptLines.Length * HeightPromptLine
                            Dim VerseText As String = ""
                            Dim VerseLines() As String
                            Dim VerseHeight As Single
                            Dim ItemHeight As Single
                            Dim GapHeight As Single

                            ' Segs text is used when present. Otherwise the text of each refx,
                            ' preceded by its verse number in brackets, is joined through
                            ' StringAddDelim.
                            If HoldMemorys(MemoryNbr).Segs <> "" Then
                                VerseText = MemorySegsFormatForParsing(HoldMemorys(MemoryNbr).Segs, "=")
                            Else
                                For Each Refx As Integer In HoldMemorys(MemoryNbr).Refxs
                                    StringAddDelim(VerseText, " [" & TextData.Verses(Refx).Nbr.ToString & "] ")
                                    VerseText &= TextData.Verses(Refx).Text
                                Next
                            End If

                            RtzFontx(EnumSettingsFonts.Standard, FontSizeVerse)
                            VerseLines = RtzParse(e.Graphics, True, VerseText, WidthVerse, 0, 0, False, False)
                            VerseHeight = VerseLines.Length * HeightVerseLine
                            ItemHeight = PromptHeight + VerseHeight

                            ' Moves to the second column when the item would pass HeightAvailable,
                            ' or, for BBB with a cap of 6, when the first column already holds 6
                            ' items; VB's And binds tighter than Or, so the cap is tested as one
                            ' group. Needing a third column sets Overflow, which triggers a retry
                            ' at smaller fonts.
                            If ItemHeight + ColumnY > HeightAvailable Or VersesPerColumnMax > 0 And ColumnNbr = 0 And ColumnMemorys(ColumnNbr).Count = VersesPerColumnMax Then
                                ColumnNbr += 1
                                If ColumnNbr = 2 Then
                                    Overflow = True
                                    Exit For
                                End If
                                ColumnY = 0
                                ColumnX = ColumnLineX + ColumnLineGap
                            End If

                            ' ICommitted follows the last item placed; after a pass that
                            ' completes, it is the last index laid out.
                            ColumnMemorys(ColumnNbr).Add(MemoryNbr)
                            RtzLinesX(PromptLines, ColumnX + IndentPrompt)
                            ColumnLines(ColumnNbr).AddRange(PromptLines)

                            For Each VerseLine As String In VerseLines
                                VerseLine = SqFormat(VerseLine, HiliteModeQa, EnumSqBullet.Arrow, ColumnX, ColumnX + IndentVerse, ColumnX + IndentText, 0, 1, FontSizeVerse, False, False, False, False)
                                ColumnLines(ColumnNbr).Add(VerseLine)
                            Next

                            ColumnLines(ColumnNbr).Add("├Halfline┤")
                            ' ColumnY adds half a verse line after each item, along with the
                            ' ├Halfline┤ token added to the column lines.
                            GapHeight = HeightVerseLine / 2
                            ColumnY += ItemHeight + GapHeight
                            ICommitted = MemoryNbr
                        Next

                        ' Header, columns and divider are drawn only after a pass with no
                        ' overflow, so a failed attempt leaves nothing on the page.
                        If PrintFlag And Not Overflow Then
                            PrintHeaderAlternating(e.Graphics, Heading, CStr(Facet), PageNbr, PageSize.Width, 0, True, TopOfPageY, False, True, False)
                            Dim TopOfPrint As Integer = CInt(PrintY + HeaderHeight)
                            Dim ColumnLinePrintX As Integer
                            Dim ColumnLine As String

                            ' Both columns start at the same TopOfPrint through a ├Y┤ token; their
                            ' lines already carry X positions from RtzLinesX and SqFormat.
                            For k As Integer = 0 To 1
                                PrintLines(e.Graphics, {"├Y" & TopOfPrint.ToString & "┤"}, 0)
                                PrintLines(e.Graphics, ColumnLines(k).ToArray, 0)
                            Next

                            ' The divider goes 10 left of the second column's start; for a width
                            ' of 500 that is offset + 254.
                            ColumnLinePrintX = ColumnLineX + ColumnLineGap - 10
                            ColumnLine = "├ZColumnline" & 0 & "~" & ColumnLinePrintX.ToString & "~" & TopOfPrint.ToString & "~" & (PageSize.Height - HeaderHeight - PrintFooterHeight).ToString & "┤"
                            PrintLines(e.Graphics, {ColumnLine}, 0)

                            Select Case InResourceParams.PaperSize
                                Case ModPrint.EnumPaperSize.HalfLetter, ModPrint.EnumPaperSize.HalfLetterBooklet
                                    LeaderGuide_PrintPage_DrawPageNbr(e.Graphics, PageSize, PrintedPageCount)
                            End Select
                            Exit Do
                        End If

                        ' Each retry takes 0.5 off both sizes, for example 10, then 9.5, then 9.
                        FontSizePrompt = CSng(FontSizePrompt - 0.5)
                        FontSizeVerse = CSng(FontSizeVerse - 0.5)
                    Loop While Overflow
                End If
            Next
        Next

        ' After all cells, printing continues while placed items remain, starting from the one
        ' after ICommitted.
        e.HasMorePages = ICommitted < IMax
        IStart = ICommitted + 1

        ' For Georg with MakePageCountEvenFlag, an odd page count after the last item asks for one
        ' more page, which becomes a filler page. Outside a package this happens at once; in a
        ' package it happens only on the last resource.
        If ProgInfo.Id = EnumProgId.Georg And IStart > IMax And InResourceParams.MakePageCountEvenFlag And IsOdd(PageCount) And (Not PackageFlag Or PackageCount = PackageResources.Count - 1) Then
            e.HasMorePages = True
        End If

    End Sub

#End Region

#Region "MemoryVerse Chart"

    ''' <summary>
    ''' Prints one chart page with three columns, where column n holds every memory whose block is
    ''' n. Each column's fonts shrink on their own until its items fit, then every layout cell
    ''' prints the same columns.
    ''' </summary>
    Private Sub MemoryVerseChart_PrintPage(ByVal e As PrintPageEventArgs)
        Dim PageSize As New Size(LayoutMarginBounds.Width, CInt(LayoutMarginBounds.Height + TopOfPageY))
        Dim TextBuffer As String
        Dim TopOfText As Integer
        Dim VersesPerColumnMax As Integer
        Dim HiliteModeQa As ModSt.StructHiliteMode
        Dim ColumnMax As Integer
        Dim Factor As Single
        Dim FontSizePromptStart As Single
        Dim FontSizeVerseStart As Single
        Dim IndentPrompt As Integer
        Dim IndentVerse As Integer
        Dim ColumnGap As Integer
        Dim ColumnWidth As Integer
        Dim WidthPrompt As Integer
        Dim IStartStart As Integer
        Dim BlockMemorys As Object
        Dim ColumnLineGap As Integer
        Dim ColumnLineX As Integer
        Dim Blockx As Integer
        Dim BulletWidth As Integer
        Dim IndentText As Integer
        Dim WidthVerse As Integer
        Dim HeightPromptLine As Single
        Dim HeightVerseLine As Single
        Dim HeightAvailable As Integer
        Dim ColumnY As Single
        Dim MemoryLines As StructMemoryVerseLines
        Dim PromptText As String
        Dim PromptLines() As String
        Dim PromptHeight As Single
        Dim SegsText As String
        Dim VerseText As String
        Dim AnswerLines() As String
        Dim AnswerHeight As Single
        Dim GapHeight As Single
        Dim TopOfPrint As Integer
        Dim ColumnX As Integer
        Dim PrintList As List(Of String)
        Dim QuestionLines() As String
        Dim BulletWidthPrint As Integer
        Dim IndentTextPrint As Integer
        Dim AnswerText As String

        ModRtz.PrintGutterLeft = CalcGutter(PageCount)

        ' The margins and page size are enlarged before layout: left by 25, top by 35, width by 75
        ' and height by 70.
        PrintMarginLeft -= 25
        PageSize.Width += 75
        PrintMarginTop -= 35
        PageSize.Height += 70

        ' The 12 pt title is centered across the widened width.
        TextBuffer = RtzFontx(EnumSettingsFonts.Standard, 12, -1, 0, 0) & RtzJustify(e.Graphics, HorizontalAlignment.Center, "MEMORY VERSES", 0, PageSize.Width, "")

        PrintLines(e.Graphics, {"├Y" & PrintMarginTop.ToString & "┤"}, 0)
        PrintLines(e.Graphics, {TextBuffer}, 0)

        ' Column text starts 30 below the adjusted top margin.
        TopOfText = PrintMarginTop + 30

        If IStart > IMax And ProgInfo.Id = EnumProgId.Georg Then FillerPageFlag = True

        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.BBB
                VersesPerColumnMax = 6
        End Select

        HiliteModeQa = New ModSt.StructHiliteMode With {.Mode = EnumHiliteMode.None}

        ' Width is split evenly in three; for example, 675 gives ColumnWidth 225 and WidthPrompt
        ' 215.
        ColumnMax = 3
        Factor = CalcFactor()
        FontSizePromptStart = 10 * Factor
        FontSizeVerseStart = 10 * Factor
        IndentPrompt = 0
        IndentVerse = 0
        ColumnGap = 10
        ColumnWidth = CInt(PageSize.Width / ColumnMax)
        WidthPrompt = ColumnWidth - IndentPrompt - ColumnGap

        ' These arrays are sized ColumnMax + 1 so that columns are indexed 1 to 3.
        Dim ColumnItems(ColumnMax) As List(Of StructMemoryVerseLines)
        Dim FontSizesPrompt(ColumnMax) As Single
        Dim FontSizesVerse(ColumnMax) As Single

        ' HoldMemorys is scanned once per column for memories whose block equals the column
        ' number; memories in any other block are not charted.
        For Column As Integer = 1 To ColumnMax
            BlockMemorys = New List(Of ModSt.StructTextData.StructMemory)
            For Each Memory As ModSt.StructTextData.StructMemory In HoldMemorys
                Blockx = BlockxFromRefx(Memory.RefxLow)
                If Blockx = Column Then
                    BlockMemorys.Add(Memory)
                End If
            Next

            ColumnLineGap = 7
            ColumnLineX = LayoutOffsetX + ColumnWidth + ColumnLineGap
            FontSizesPrompt(Column) = FontSizePromptStart
            FontSizesVerse(Column) = FontSizeVerseStart

            ' Builds this column's lines at the current sizes and adds up their heights, with a
            ' half-line gap after each item including the last. It stops once the total fits below
            ' TopOfText, and otherwise shrinks both sizes by 0.5 and tries again.
            Do
                ColumnItems(Column) = New List(Of StructMemoryVerseLines)
                BulletWidth = CInt(10 * (FontSizesVerse(Column) / 10))
                IndentText = IndentVerse + BulletWidth + 5
                WidthVerse = ColumnWidth - IndentText - ColumnGap
                HeightPromptLine = MeasureTextHeight(e.Graphics, "X", New Font(ModSettings.SettingsFonts(0, 0).Font.Name, FontSizesPrompt(Column)))
                HeightVerseLine = MeasureTextHeight(e.Graphics, "X", New Font(ModSettings.SettingsFonts(0, 0).Font.Name, FontSizesVerse(Column)))
                HeightAvailable = PageSize.Height - TopOfText
                ColumnY = 0

                For Each MemoryItem As ModSt.StructTextData.StructMemory In BlockMemorys
                    MemoryLines = New StructMemoryVerseLines
                    MemoryLines.QuestionLines = New List(Of String)
                    MemoryLines.AnswerLines = New List(Of String)
                    PromptText = RtzFontx(EnumSettingsFonts.Standard, FontSizesPrompt(Column), -1, 0, 0) & MemoryItem.Prompt
                    PromptText = PromptText.Trim
                    PromptLines = RtzParse(e.Graphics, True, PromptText, WidthPrompt, 0, 0, False, False)
                    PromptHeight = PromptLines.Length * HeightPromptLine
                    SegsText = MemorySegsFormatForParsing(MemoryItem.Segs, "=")
                    VerseText = SegsText
                    ' PrintFont is replaced with a bold font at the column's verse size before the
                    ' answer text is parsed.
                    PrintFont = New Font(ModSettings.SettingsFonts(0, 0).Font.Name, FontSizesVerse(Column), FontStyle.Bold)
                    AnswerLines = RtzParse(e.Graphics, True, VerseText, WidthVerse, 0, 0, False, False)
                    AnswerHeight = AnswerLines.Length * HeightVerseLine
                    MemoryLines.QuestionLines.AddRange(PromptLines)
                    MemoryLines.AnswerLines.AddRange(AnswerLines)
                    ColumnItems(Column).Add(MemoryLines)
                    GapHeight = HeightVerseLine / 2
                    ColumnY += PromptHeight + AnswerHeight + GapHeight
                Next

                If ColumnY <= HeightAvailable Then Exit Do

                FontSizesPrompt(Column) = CSng(FontSizesPrompt(Column) - 0.5)
                FontSizesVerse(Column) = CSng(FontSizesVerse(Column) - 0.5)
            Loop
        Next

        IStartStart = IStart

        For Row As Integer = 0 To LayoutRowMax - 1
            LayoutOffsetY = CInt(Row * PdocLocal.DefaultPageSettings.Bounds.Height / LayoutRowMax)
            LayoutOffsetX = 0
            For Col As Integer = 0 To LayoutColMax - 1
                IStart = IStartStart
                LayoutOffsetX = CInt(Col * PdocLocal.DefaultPageSettings.Bounds.Width / LayoutColMax)
                ' Every column prints from TopOfText. A ├Halfline┤ token goes between items but
                ' not before the first one, and the bullet indent is worked out again from that
                ' column's verse size.
                For ColumnNbr As Integer = 1 To ColumnMax
                    TopOfPrint = TopOfText
                    PrintLines(e.Graphics, {"├Y" & TopOfPrint.ToString & "┤"}, 0)
                    ColumnX = LayoutOffsetX + ColumnWidth * (ColumnNbr - 1)
                    PrintList = New List(Of String)
                    For Each Item As StructMemoryVerseLines In ColumnItems(ColumnNbr)
                        If PrintList.Count > 0 Then PrintList.Add("├Halfline┤")
                        QuestionLines = Item.QuestionLines.ToArray
                        RtzLinesX(QuestionLines, ColumnX)
                        PrintList.AddRange(QuestionLines)
                        BulletWidthPrint = CInt(10 * (FontSizesVerse(ColumnNbr) / 10))
                        IndentTextPrint = IndentVerse + BulletWidthPrint + 5
                        For Each AnswerLine As String In Item.AnswerLines
                            AnswerText = SqFormat(AnswerLine, HiliteModeQa, EnumSqBullet.Arrow, LayoutOffsetX, ColumnX + IndentVerse, ColumnX + IndentTextPrint, 0, 1, FontSizesVerse(ColumnNbr), False, False, False, False)
                            PrintList.Add(AnswerText)
                        Next
                    Next
                    PrintLines(e.Graphics, PrintList.ToArray, 0)
                Next
            Next
        Next

        ' The chart is always a single page.
        e.HasMorePages = False

    End Sub

#End Region

End Module
