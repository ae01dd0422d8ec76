Imports System.Drawing.Printing

Partial Module Rsc

    Private Sub StudyText_PrintPage(e As PrintPageEventArgs)
        ' Both underline flags are locals, so they start False on every call. An underline still
        ' open from the previous sheet is picked up again from the StudyTextBlackUnderlineCodes /
        ' StudyTextRedUnderlineCodes entry for the cell, not from these flags.
        Dim BlackLineFlag As Boolean
        Dim RedLineFlag As Boolean
        Dim NotesWidth As Single
        Dim NotesLeftOffset As Single
        Dim InsertEndedFlag As Boolean
        Dim TextLineHeight As Integer
        Dim ScaleX As Single
        Dim TextLeftOffset As Single
        Dim spaceheight As Single
        Dim SectionGap As Single
        Dim barheight As Single
        Dim GapLinesBookStart As Single
        Dim GapLinesChapterStart As Single
        Dim HeaderHeight As Single
        Dim HeaderYEnd As Single
        Dim PrintYTop As Single
        Dim ResourceLogLine As String
        Dim SectionLineHeight As Integer
        Dim FontFillLine As Font
        Dim hilitemode As ModSt.StructHiliteMode
        Dim SaveLineTops() As List(Of Integer)
        Dim RowTopY As Single
        Dim Kx As Integer
        Dim StudyWord As Rsc.StructStudyTextWord
        Dim StringA As String
        Dim Lines() As String
        Dim SuffixCut As String
        Dim WordRtz As String
        Dim NoteOpenAt As Integer
        Dim NoteCloseAt As Integer
        Dim WordnoteLetter As String
        Dim WordNote As StructWordNote
        Dim WordnoteText As String
        Dim HilitedText As String
        Dim DownArrowRtz As String

        Dim PrintBounds As Size
        ' The usable height is the margin height plus PrintHeightAdjust minus the footer height.
        ' The fit test further down subtracts PrintFooterHeight once more.
        PrintBounds = New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height + ModRtz.PrintHeightAdjust - ModRtz.PrintFooterHeight)
        ModRtz.PrintMarginLeft = 55
        ' These three config tests decide verse-by-verse numbering, colour output and
        ' fill-in-the-blank output for the whole sheet.
        Dim VxvFlag = StudyTextTypeVXV(StudyTextConfig)
        Dim CalcTextRed = StudyTextTypeColor(StudyTextConfig)
        Dim CalcTextFitb = StudyTextTypeFitb(StudyTextConfig)
        Dim FontStandard = New Font(ModSettings.SettingsFonts(0, 0).Font.Name, StudyTextFontsizeFootnote)
        ModRtz.PrintGutterLeft = CalcGutter(PageCount)
        If StudyTextNotesMode Then
            Select Case ModCommon.ModInfo.Orgcodex
                Case EnumOrgcodex.BQF, EnumOrgcodex.SIM
                    ' BQF/SIM centre the text and give the notes half of the leftover width minus
                    ' 10. For example, a width of 700 with text 500 gives TextLeftOffset 100 and
                    ' NotesWidth 90. NotesLeftOffset stays 0 here.
                    TextLeftOffset = LayoutMarginBounds.Width / 2 - StudyTextTextWidth / 2
                    If TextLeftOffset < 0 Then TextLeftOffset = 0
                    NotesWidth = (LayoutMarginBounds.Width - StudyTextTextWidth) / 2 - 10
                Case Else
                    ' Other codes put the notes on the outer side. With width 700 and text 500, an
                    ' odd page gets text at 200 and notes at 0, while an even page gets text at 0
                    ' and notes at 510. Both cases use a notes width of 190.
                    If IsOdd(ResourcePageCount) Then
                        TextLeftOffset = LayoutMarginBounds.Width - StudyTextTextWidth
                        NotesLeftOffset = 0
                    Else
                        TextLeftOffset = 0
                        NotesLeftOffset = StudyTextTextWidth + 10
                    End If
                    NotesWidth = LayoutMarginBounds.Width - StudyTextTextWidth - 10
            End Select
        Else
            ' Without notes the text column is centred and clamped at 0 when it is wider than the
            ' margin.
            TextLeftOffset = LayoutMarginBounds.Width / 2 - StudyTextTextWidth / 2
            If TextLeftOffset < 0 Then TextLeftOffset = 0
        End If
        ' Vertical spacings scale with the paper size. At ScaleX 1 the line gap is 3, the section
        ' gap 10 and the heading bar 5.
        ScaleX = CalcScale(InResourceParams.PaperSize)
        spaceheight = 3 * ScaleX
        SectionGap = 10 * ScaleX
        barheight = 5 * ScaleX

        GapLinesBookStart = 1
        GapLinesChapterStart = 2
        Select Case ModCommon.ModInfo.Orgcodex
            Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                GapLinesChapterStart = 1
        End Select

        ' HeaderHeight is where the body begins below the alternating header. HeaderYEnd is the
        ' small extra drop applied to the book title line.
        HeaderHeight = TopOfPageY + PrintHeaderAlternatingHeight()
        HeaderYEnd = 5 * ScaleX

        PrintYTop = TopOfPageY
        ' Depending on the paper size, shorten the lines so at least the keywords do not make two lines

        Select Case InResourceParams.PaperSize
            ' The scaled line gap is then stretched or squeezed by paper size. At ScaleX 1, Legal
            ' gives 3.75 and A5/Statement/HalfLetter give 2.55.
            Case ModPrint.EnumPaperSize.Legal
                spaceheight *= 1.25
            Case ModPrint.EnumPaperSize.A5, ModPrint.EnumPaperSize.Statement, ModPrint.EnumPaperSize.HalfLetter
                spaceheight *= 0.85
        End Select

        ResourceLogLine = String.Empty

        ' SectionLineHeight and TextLineHeight hold the pixel height of one section line and one text line,
        ' not counts.
        Using FontSectionMeasure As New Font(ModSettings.SettingsFonts(0, 0).Font.Name, StudyTextFontSection.Size), FontTextMeasure As New Font(ModSettings.SettingsFonts(0, 0).Font.Name, StudyTextFontsizeText)
            SectionLineHeight = MeasureTextHeight(e.Graphics, "X", FontSectionMeasure)  ' This gives us how many px a section line takes
            TextLineHeight = MeasureTextHeight(e.Graphics, "X", FontTextMeasure)  ' This gives us how many px a regular line of text takes
        End Using
        ' Define a local font for filled lines 
        FontFillLine = New Font(ModSettings.SettingsFonts(0, 0).Font.Name, StudyTextFontsizeText)

        ' For Georg, once the cursor has run past IMax, the sheet becomes a filler page: no cell
        ' body is drawn, and the header and footer receive FillerPageFlag.
        If ModCommon.ProgInfo.Id = EnumProgId.Georg Then
            If IStart > IMax Then
                FillerPageFlag = True
            End If
        End If

        hilitemode = New ModSt.StructHiliteMode
        hilitemode.PeoplePlacesFlag = False
        hilitemode.KeywordOccursHiliteLimit = ModSt.KeywordOccursLimitForStudyTextHiliting
        If CalcTextRed Then
            hilitemode.Mode = ModRtz.EnumHiliteMode.Keywords
            hilitemode.Style = ModRtz.EnumHiliteStyle.KeywordsRoundInverse
        Else
            Select Case ModCommon.ModInfo.Orgcodex
                Case EnumOrgcodex.BBB, EnumOrgcodex.BBT
                    hilitemode.Mode = ModRtz.EnumHiliteMode.Keywords
                    hilitemode.KeywordOccursHiliteLimit = ModSt.KeywordOccursLimitForStudyTextHiliting
                    hilitemode.Style = ModRtz.EnumHiliteStyle.KeywordsBar
                Case EnumOrgcodex.AG
                    hilitemode.Mode = ModRtz.EnumHiliteMode.Keywords
                    hilitemode.Style = ModRtz.EnumHiliteStyle.KeywordsBar
                    ' For AG the occurrence limit depends on the division: 1 for AG_XP5 and 2 for
                    ' every other division.
                    Select Case InResourceParams.Division
                        Case EnumDivision.AG_XP5
                            hilitemode.KeywordOccursHiliteLimit = 1
                        Case Else
                            hilitemode.KeywordOccursHiliteLimit = 2
                    End Select
                Case EnumOrgcodex.FM, EnumOrgcodex.CMA 'Uses special filter
                Case EnumOrgcodex.PH, EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR, EnumOrgcodex.AACS, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ
                    hilitemode.Mode = ModRtz.EnumHiliteMode.Keywords
                    hilitemode.Style = ModRtz.EnumHiliteStyle.KeywordsBar
                Case EnumOrgcodex.NAZ, EnumOrgcodex.SA
                    hilitemode.Mode = ModRtz.EnumHiliteMode.Keywords
                    hilitemode.KeywordOccursHiliteLimit = 2
                    hilitemode.Style = ModRtz.EnumHiliteStyle.KeywordsBar
                Case EnumOrgcodex.WBB
                    hilitemode.Mode = ModRtz.EnumHiliteMode.Keywords
                    hilitemode.KeywordOccursHiliteLimit = 1
                    hilitemode.Style = ModRtz.EnumHiliteStyle.KeywordsBar
            End Select
        End If

        ' By default the page may run through the last line. NextIStart of IMax + 1 means
        ' everything was printed unless a break lowers it.
        Dim LastLineIndex = IMax
        Dim NextIStart = IMax + 1

        If StudyTextLayoutModeIn Then
            IStart = -1
            For Kx = 0 To StudyTextLines.Length - 1
                If StudyTextLines(Kx).Page = ResourcePageCount Then
                    If IStart = -1 Then IStart = Kx
                    ' This finds the highest index for the page
                    LastLineIndex = Kx
                End If
            Next
            NextIStart = LastLineIndex  ' in StudyTextLayoutModeIn mode, we keep going until the next page is entered
        End If

        ' An insert starts either when a layout-in page has no recorded lines or when this page's
        ' first line is the verse of the pending insert. This is tested on every call, so it stays
        ' true while the same line waits behind the insert.
        If StudyTextInserts.Count > 0 Then
            If IStart = -1 OrElse (StudyTextInserts.Count > 0 AndAlso StudyTextInsertsIndex < StudyTextInserts.Count AndAlso StudyTextLines(IStart).RefxLow = StudyTextInserts(StudyTextInsertsIndex)) Then
                ' The insert begins this page
                If StudyTextInserting = False Then
                    ' StudyTextInsertEndedOnOdd is set only on the call that starts the insert. It
                    ' makes the following even page a blank lead-in, so that the insert itself
                    ' lands on an odd page.
                    If IsOdd(ResourcePageCount - 1) Then    'This odd condition is to check the previous page b/c the previous page is finished before the insert starts
                        StudyTextInsertEndedOnOdd = True
                    End If
                End If
                StudyTextInserting = True
            End If
        End If

        ' A book must not start on an even page. The sheet is ended here with nothing drawn, and
        ' IStart is unchanged, so the same first line is tried again on the next page.
        ' A layout-in page with no recorded lines and no insert was left blank by the earlier
        ' pass, so it is ended here with nothing drawn as well.
        If StudyTextLayoutModeIn AndAlso IStart = -1 AndAlso StudyTextInserting = False Then
            e.HasMorePages = True
            Exit Sub
        End If
        ' With book dividers on, an even page whose first line is the first verse of a book is
        ' ended blank. `And` here evaluates both sides, but the AndAlso guard on IStart >= 0 stops
        ' the lookup of StudyTextLines(-1).
        If InResourceParams.LayoutBookDividers And IsEven(ResourcePageCount) AndAlso IStart >= 0 Then
            Dim ChptX As Integer = ModSt.TextData.Verses(StudyTextLines(IStart).RefxLow).ChapterKey
            Dim BookX As Integer = ModSt.TextData.Chapters(ChptX).BookKey
            If StudyTextLines(IStart).RefxLow = ModSt.TextData.Books(BookX).RefxLow Then
                e.HasMorePages = True
                Exit Sub
            End If
        End If

        ' **************************************************************************************************
        ReDim SaveLineTops(1)
        For TopX As Integer = 0 To SaveLineTops.GetUpperBound(0)
            SaveLineTops(TopX) = New List(Of Integer)
        Next
        ' Every grid cell restarts from this saved cursor, so all cells on the sheet carry the
        ' same run of lines.
        Dim HSaveIStart As Integer = IStart

        ' Cells are positioned as fractions of the full page bounds. With LayoutRowMax 2 and a
        ' page height of 1100, row 1 starts 550 lower. Columns use LayoutOffsetX the same way.
        For RowX = 0 To LayoutRowMax - 1

            Dim RowOffsetY As Integer = CInt(RowX * PdocLocal.DefaultPageSettings.Bounds.Height / LayoutRowMax)
            RowTopY = PrintYTop + RowOffsetY

            For ColX = 0 To LayoutColMax - 1

                IStart = HSaveIStart
                LayoutOffsetX = CInt(ColX * PdocLocal.DefaultPageSettings.Bounds.Width / LayoutColMax)

                ' Trace of the insert pages. When the insert begins after an odd page, the even
                ' page is blank and clears the flag in its last cell, the next odd page draws the
                ' insert box, and the even page after that sets InsertEndedFlag. When the insert
                ' begins after an even page, it goes odd insert, then ending even page.
                If FillerPageFlag = False Then
                    If StudyTextInserting Then
                        If IsEven(ResourcePageCount) Then
                            If StudyTextInsertEndedOnOdd Then   ' This applies when the odd page ended with an insert
                                If RowX = LayoutRowMax - 1 And ColX = LayoutColMax - 1 Then StudyTextInsertEndedOnOdd = False ' Reset it after the end of the even page
                            Else
                                InsertEndedFlag = True
                            End If
                        Else
                            ' Print the shaded box for the inserts
                            StudyText_PrintPage_Insert(e, PrintBounds, ScaleX)

                            ' The decrement happens only in the last cell, so an odd insert sheet
                            ' removes exactly one page from PrintedPageCount however many cells it
                            ' has.
                            If RowX = LayoutRowMax - 1 And ColX = LayoutColMax - 1 Then PrintedPageCount -= 1
                        End If
                        ' Insert sheets do not consume text lines. The cursor stays on the line
                        ' that triggered the insert, so the text resumes there once the insert
                        ' ends.
                        NextIStart = IStart
                        e.HasMorePages = True
                    Else

                        ' PrintY is the running vertical position for this cell. It starts below
                        ' the header and is offset by the cell's row.
                        PrintY = HeaderHeight + RowOffsetY
                        ' On the start of each page, update the top/bottom margin text marks
                        Dim NotesGrid() As StructNotesGrid = Nothing
                        Dim NoteXFilled As Integer = 0

                        Dim AccumlatingTopPageMarginInfo As List(Of String) = New List(Of String)

                        If ForceBreakdownMode Then
                            If CurrentConfig = EnumStudyTextConfig.SEC_COLOR Then
                                ResourceLogLine = StudyTextLines(IStart).SectionId   ' This puts the starting section into the resource log
                            End If
                        Else
                            ResourceLogLine = ChapterxFormat(ModSt.TextData.Verses(StudyTextLines(IStart).RefxLow).ChapterKey, 0, ModSt.EnumRefStyle.Full)
                        End If

                        Dim PageFullFlag As Boolean = False
                        Dim LinesFitted As Integer = 0

                        ' Outside layout-in mode, LastLineIndex is IMax, and the loop ends early
                        ' through the insert, book, or fit breaks, each of which sets NextIStart
                        ' to the line that did not print.
                        For IX = IStart To LastLineIndex

                            ModCommon.UpdateProgress(True, IX, IMax, "")

                            If StudyTextInserts.Count > 0 And StudyTextInsertsIndex < StudyTextInserts.Count Then
                                If StudyTextLines(IX).RefxLow = StudyTextInserts(StudyTextInsertsIndex) Then
                                    ' The insert begins this page
                                    NextIStart = IX
                                    e.HasMorePages = True
                                    Exit For
                                End If
                            End If

                            ' GapLines defaults to the chapter gap and switches to the book gap
                            ' when this line opens a book.
                            Dim GapLines As Single = GapLinesChapterStart
                            If (ForceBreakdownMode = False Or StudyTextConfig <> EnumStudyTextConfig.SEC_COLOR) AndAlso StudyTextLines(IX).Bookx > 0 Then
                                GapLines = GapLinesBookStart ' differentiates between chapter gaps/book gaps and verse nbr gaps
                                ' `And` binds tighter than `Or`. A book forces a new page in
                                ' normal mode when it is not the cell's first line, and in
                                ' breakdown mode once PrintY is past 650.
                                If ForceBreakdownMode = False And IX <> IStart Or ForceBreakdownMode And PrintY > 650 Then
                                    NextIStart = IX
                                    e.HasMorePages = True
                                    Exit For
                                End If

                                ' A new book always starts on a new page
                                Dim BookPrint As String
                                BookPrint = ModSt.TextData.Books(StudyTextLines(IX).Bookx).Full.ToUpper
                                Dim FontsizePrint = StudyTextFontsizeBook
                                ' Long book names are shrunk to three quarters of the size. With a
                                ' book font size of 24, an 11-letter name prints at 18.
                                If BookPrint.Length > 10 Then FontsizePrint *= 0.75
                                ' The title is centred across the text column width, and its Y
                                ' sits HeaderYEnd below the current position.
                                Dim AddBookLine = "├Y" & (PrintY + HeaderYEnd).ToString & "┤" & "├RtzXOffset" & (LayoutOffsetX + TextLeftOffset).ToString & "┤" & RtzFontx(EnumSettingsFonts.Standard, FontsizePrint, -1, 0, 0) & RtzJustify(e.Graphics, HorizontalAlignment.Center, BookPrint, 0, StudyTextTextWidth, "")
                                PrintLines(e.Graphics, {AddBookLine}, 0)
                            End If

                            Dim YspaceNeeded As Integer = 0
                            Dim ChaptX As Integer = 0  ' This will keep track of how many headings are on this line
                            Dim Yhead As Integer = 0
                            ' Yhead reserves each message block's lines plus one spare line. For
                            ' example, two before-lines at a line height of 20 reserve 60.
                            If StudyTextLines(IX).MessageBeforeLines.Count > 0 Then
                                ' Since we are adding in the message before line, we determine here how much it will take
                                Yhead = Yhead + (TextLineHeight * (StudyTextLines(IX).MessageBeforeLines.Count + 1))
                            End If
                            If StudyTextLines(IX).MessageAfterLines.Count > 0 Then
                                ' Since we are adding in the message after line, we determine here how much it will take
                                Yhead = Yhead + (TextLineHeight * (StudyTextLines(IX).MessageAfterLines.Count + 1))
                            End If

                            Dim RowHeaderTL As Integer = 0
                            ' A section heading needs its lines times SectionLineHeight plus the
                            ' bar, with the section gap added only when the heading is not at the
                            ' top of the cell. For example, 2 lines of 18 plus a bar of 5 gives
                            ' 41, or 51 when it is not first.
                            If StudyTextLines(IX).SectionHeadingLines.Count > 0 Then
                                ' Depending on how many lines it contains, it might take multiple lines
                                RowHeaderTL = SectionLineHeight * StudyTextLines(IX).SectionHeadingLines.Count + barheight
                                If IX <> IStart Then   ' prevent starting a page with an extra section gap
                                    RowHeaderTL += SectionGap
                                End If
                                ChaptX += 1
                            ElseIf StudyTextLines(IX).Bookx > 0 And ModSt.TextData.Sections IsNot Nothing Then
                                ' If sections is null, then there is no Heading supposed to be printed so this gap is not needed 
                                RowHeaderTL = SectionGap + barheight
                            End If

                            Dim Ychapter As Integer = 0
                            ' This below reserves space for the chapter number
                            If (ForceBreakdownMode = False Or StudyTextConfig <> EnumStudyTextConfig.SEC_COLOR) AndAlso StudyTextLines(IX).Chapterx > 0 Then
                                Ychapter += (TextLineHeight * 1 + spaceheight)
                                If IX <> IStart Then RowHeaderTL += SectionGap
                                ChaptX += 2
                            Else
                                Ychapter += TextLineHeight
                            End If

                            Dim LinesAuto As Integer = 0
                            Dim VerseNbrStartsLine As Boolean = False
                            ' Only BQF/SIM in verse-by-verse mode keep the rest of a verse with
                            ' its first line.
                            If VxvFlag AndAlso StudyTextLines(IX).VerseNbrStartsLine Then
                                Select Case ModCommon.ModInfo.Orgcodex
                                    Case EnumOrgcodex.BQF, EnumOrgcodex.SIM
                                        VerseNbrStartsLine = True
                                End Select
                            End If

                            ' This counts the following lines that share this verse. If lines IX+1
                            ' and IX+2 have the same RefxLow and IX+3 does not, the loop exits at
                            ' 3, and the decrement leaves 2.
                            If VerseNbrStartsLine Then
                                While True
                                    LinesAuto += 1
                                    If IX + LinesAuto > StudyTextLines.GetUpperBound(0) Then Exit While
                                    If StudyTextLines(IX + LinesAuto).RefxLow <> StudyTextLines(IX).RefxLow Then Exit While
                                End While
                                LinesAuto -= 1
                            End If


                            ' ******************************************************************************************************************************
                            ' This is logic to allow us to know if this is the last line before a page stop
                            If ChaptX > 2 Then ChaptX = 2
                            ' MaxLines is the larger of the heading count and the verse tail. It
                            ' reserves room for that many extra lines so that a heading or a verse
                            ' start is not left alone at the bottom. With no heading and no tail
                            ' it is 0, and only Ychapter applies.
                            Dim MaxLines As Integer = ChaptX
                            If LinesAuto > ChaptX Then MaxLines = LinesAuto
                            YspaceNeeded = (TextLineHeight + spaceheight) * MaxLines

                            'This checks to see if the next line is going to exceed the maximum Print Area length
                            If StudyTextLayoutModeOut Or StudyTextBasicIndependent Then
                                ' For BasicIndependent - each book is one drawing so we can't have it printed out on two pages
                                If PrintY + Yhead + RowHeaderTL + Ychapter + YspaceNeeded > PrintBounds.Height + RowOffsetY - ModRtz.PrintFooterHeight Then
                                    ' Only layout-out and BasicIndependent output test the height
                                    ' here, against PrintBounds.Height + RowOffsetY -
                                    ' PrintFooterHeight. For example, a position of 900 plus 20
                                    ' needed passes a limit of 950, but 940 plus 20 does not, and
                                    ' that line starts the next page.
                                    PageFullFlag = True
                                    NextIStart = IX
                                    e.HasMorePages = True
                                    Exit For
                                End If
                            End If
                            ' Layout-in pages skip the height test, because their line set was
                            ' fixed when the layout-out pass recorded Page.
                            LinesFitted += 1


                            'Print before message lines
                            Dim ChapterNbrPrinted As Boolean = False
                            If StudyTextLines(IX).MessageBeforeLines.Count > 0 Then

                                ' With a message before a chapter start, the chapter number is
                                ' printed ahead of the message. ChapterNbrPrinted stops it from
                                ' being printed a second time below.
                                If StudyTextLines(IX).Chapterx > 0 Then
                                    ' Print the chapter nbr
                                    StudyText_PrintPage_ChapterNbr(e, IX, LayoutOffsetX + TextLeftOffset, ResourceLogLine)
                                    ' After the chapter number, the message starts two and a half
                                    ' lines lower. Without a chapter number only half a line is
                                    ' added.
                                    PrintY += TextLineHeight * 2.5
                                    ChapterNbrPrinted = True
                                Else
                                    PrintY += TextLineHeight * 0.5
                                End If

                                Dim MessageLine As String
                                ' Message lines start at the text column edge with the message
                                ' font, and each entry is sent to PrintLines as its own line.
                                MessageLine = "├X" & (LayoutOffsetX + TextLeftOffset).ToString & "┤" & RtzColorx(EnumSettingsColors.Black, CalcTextRed) & RtzFontx(EnumSettingsFonts.Standard, StudyTextFontMessage.Size, StudyTextFontMessage.Bold, StudyTextFontMessage.Italic, StudyTextFontMessage.Underline)
                                For Each str As String In StudyTextLines(IX).MessageBeforeLines
                                    StringA = MessageLine & str
                                    PrintLines(e.Graphics, {StringA}, 0)
                                Next
                            End If

                            ' Print the section headline
                            If StudyTextLines(IX).SectionHeadingLines.Count > 0 Then
                                If PrintY <> HeaderHeight + RowOffsetY Then
                                    PrintY += SectionGap
                                End If

                                StringA = RtzColorx(EnumSettingsColors.TextHeadings, CalcTextRed)
                                PrintLines(e.Graphics, {StringA}, 0)

                                ' Every heading line gets the section font prefix, and RtzLinesX
                                ' receives the text column edge for the whole set.
                                Dim SectLines(StudyTextLines(IX).SectionHeadingLines.Count - 1) As String
                                For WordX = 0 To StudyTextLines(IX).SectionHeadingLines.Count - 1
                                    SectLines(WordX) = RtzFontx(EnumSettingsFonts.Standard, StudyTextFontSection.Size, StudyTextFontSection.Bold, StudyTextFontSection.Italic, StudyTextFontSection.Underline) & StudyTextLines(IX).SectionHeadingLines(WordX)
                                Next
                                RtzLinesX(SectLines, LayoutOffsetX + TextLeftOffset)
                                PrintLines(e.Graphics, SectLines, 0)

                                ' Leaves the bar height below the heading, the same amount
                                ' RowHeaderTL reserved for it.
                                PrintY += barheight
                                StringA = RtzColorx(EnumSettingsColors.Black, CalcTextRed)
                                PrintLines(e.Graphics, {StringA}, 0)

                            ElseIf StudyTextLines(IX).Bookx > 0 And ModSt.TextData.Sections IsNot Nothing Then
                                ' A book start without a heading still advances by the reserved
                                ' gap plus bar, so it lines up with a heading. This applies only
                                ' when the text has sections at all.
                                PrintY += RowHeaderTL
                            End If


                            ' Print the chapter number at the start of the chapter
                            If ForceBreakdownMode Then
                                ' In SEC_COLOR breakdown, chapter numbers are not printed and each
                                ' new section id is appended to the header log. The test is a
                                ' substring match on the log built so far.
                                If CurrentConfig = EnumStudyTextConfig.SEC_COLOR Then
                                    If ResourceLogLine.Contains(StudyTextLines(IX).SectionId) = False Then
                                        StringAddDelim(ResourceLogLine, ", ") : ResourceLogLine += StudyTextLines(IX).SectionId
                                    End If
                                End If
                            Else
                                If ChapterNbrPrinted = False And StudyTextLines(IX).Chapterx > 0 Then
                                    ' Print the chapter nbr
                                    If VxvFlag And ModSt.TextData.Sections Is Nothing Then
                                        ' Since the chapter nbr is printed here, you have to add in another blank space before it to account for the chapter/book gap
                                        If LinesFitted > 1 Or StudyTextLines(IX).Bookx > 0 Then PrintY += TextLineHeight * GapLines
                                    End If
                                    ' In verse-by-verse mode without sections, the book or chapter
                                    ' gap is added first, except on the first fitted line of a
                                    ' non-book line.
                                    StudyText_PrintPage_ChapterNbr(e, IX, LayoutOffsetX + TextLeftOffset, ResourceLogLine)
                                End If
                            End If


                            ' ***********************************************************************************************************************
                            ' Find the offset from the verse nbr to the text for the words that start a verse
                            Dim I As Integer
                            If ForceBreakdownMode = False Then
                                For I = 0 To StudyTextLines(IX).Words.Count - 1
                                    StudyWord = StudyTextLines(IX).Words(I)
                                    ' UPCJR/UPCSR always measure the real number width. MemoryType
                                    ' values not listed leave OffsetToText as it was.
                                    If StudyWord.Wpos = 1 Then
                                        Select Case ModCommon.ModInfo.Orgcodex
                                            Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                                                StudyWord.MemoryType = EnumRangeFilter.Proportional
                                        End Select
                                        Select Case StudyWord.MemoryType
                                            ' With proportional numbers, verse 12 measured at 14
                                            ' plus an after-gap of 4 gives an offset of 18. The
                                            ' other filters use the fixed StudyTextVerseNbrWidth
                                            ' instead.
                                            Case EnumRangeFilter.Proportional
                                                Dim VerseNbrWidth = MeasureWidth(ModSt.TextData.Verses(StudyWord.Refx).Nbr.ToString, StudyTextFontVerseNbr)
                                                StudyWord.OffsetToText = VerseNbrWidth + StudyTextVerseNbrAftGap
                                            Case EnumRangeFilter.None, EnumRangeFilter.Memory, EnumRangeFilter.Club300, EnumRangeFilter.ConsecStart, EnumRangeFilter.ConsecContinue, EnumRangeFilter.ConsecEnd
                                                StudyWord.OffsetToText = StudyTextVerseNbrWidth + StudyTextVerseNbrAftGap
                                        End Select
                                        ' The changed word is stored back into Words so that the
                                        ' fill measure and the word loop below read the new
                                        ' offset.
                                        StudyTextLines(IX).Words(I) = StudyWord
                                    End If
                                Next
                            End If

                            ' ******************************************************************************************************************************
                            ' Process the fill line ahead of time by the difference
                            Dim FillWordOffset As Single = 0
                            ' On a fill line, the spare width is spread evenly between the words
                            ' so that the line reaches the column width.
                            If StudyTextLines(IX).FormatType = EnumStudyTextFormatType.Fill Then
                                Dim WordsWidth As Single = 0
                                For WordX2 = 0 To StudyTextLines(IX).Words.Count - 1
                                    Dim Struct2 = StudyTextLines(IX).Words(WordX2)
                                    Dim ItalicBoldEither As Boolean = True
                                    Dim FontI As Font
                                    ' The measuring font follows the word's style: bold italic
                                    ' when both are set, otherwise bold, otherwise italic,
                                    ' otherwise the shared FontFillLine.
                                    Select Case ItalicBoldEither = (Struct2.Bold And Struct2.Italic)
                                        Case True
                                            FontI = New Font(ModSettings.SettingsFonts(0, 0).Font.Name, StudyTextFontsizeText, FontStyle.Bold Or FontStyle.Italic)
                                        Case Else
                                            Select Case ItalicBoldEither = Struct2.Bold
                                                Case True
                                                    FontI = New Font(ModSettings.SettingsFonts(0, 0).Font.Name, StudyTextFontsizeText, FontStyle.Bold)
                                                Case Else
                                                    Select Case ItalicBoldEither = Struct2.Italic
                                                        Case True
                                                            FontI = New Font(ModSettings.SettingsFonts(0, 0).Font.Name, StudyTextFontsizeText, FontStyle.Italic)
                                                        Case Else
                                                            FontI = FontFillLine
                                                    End Select
                                            End Select
                                    End Select
                                    Dim NoteLetters As String = String.Empty
                                    Dim Substitute As String = "╔╗"
                                    Dim Suffix As String = Struct2.Suffix
                                    Dim CutStart As Integer = 0
                                    Dim CutLenX As Integer = -1
                                    ' The suffix is measured with its bracketed note letters
                                    ' removed. The letters that come back in NoteLetters are
                                    ' measured separately below.
                                    Dim SuffixNoNotes As String = BracketsDelete(Substitute, Suffix, NoteLetters, CutStart, CutLenX, False)
                                    Dim NewText As String = Struct2.Prefix & Struct2.Text & SuffixNoNotes.Trim
                                    Dim WordWidth = ModCommon.MeasureTextWidth(e.Graphics, NewText, FontI)
                                    ' Only fonts created for this word are disposed. FontFillLine
                                    ' is shared by the whole sheet.
                                    If FontI IsNot FontFillLine Then FontI.Dispose()
                                    If NoteLetters <> "" Then
                                        NoteLetters = NoteLetters.Replace("╔", "[").Replace("╗", "]")
                                        Dim WordWidth2 = MeasureTextWidth(e.Graphics, NoteLetters, FontStandard)
                                        WordWidth += WordWidth2
                                    End If
                                    WordsWidth += WordWidth
                                    ' A verse-start word also takes up its OffsetToText, so that
                                    ' offset counts as used width.
                                    WordsWidth += Struct2.OffsetToText
                                Next

                                ' For example, a column of 500 minus indents of 60 and 40 leaves
                                ' 400. If the words measure 340 across 7 words, there are 6 gaps,
                                ' giving 10 per gap.
                                Dim TextLengthAvailable As Single = StudyTextTextWidth - StudyTextIndent(StudyTextLines(IX).IndentxVerseNbrStart) - StudyTextIndent(StudyTextLines(IX).IndentxTextStart)
                                Dim FillEncapDifference As Single = TextLengthAvailable - WordsWidth ' This is the most you can fill in
                                Dim NbrWordSpaces As Integer = StudyTextLines(IX).Words.Count - 1
                                FillWordOffset = FillEncapDifference / NbrWordSpaces
                                If FillWordOffset < 0 Then
                                    MessageBox.Show("Fill too small: " & StudyTextLines(IX).Text)
                                End If
                            End If

                            ' By default the line starts at its text indent. The first word below
                            ' may replace that with a box centring or a verse-number indent.
                            Dim TextStartIndentx As Single = StudyTextIndent(StudyTextLines(IX).IndentxTextStart)

                            Dim LineRtz As String = String.Empty
                            Dim JmpBackKeylineFlag As Boolean = False
                            Dim JmpGoKeylineFlag As Boolean = False
                            ' Print out one line from the nbr of words per line
                            For J = 0 To StudyTextLines(IX).Words.Count - 1
                                StudyWord = StudyTextLines(IX).Words(J)
                                ' If x loops on the first word, establish the indentation and start the line
                                If J = 0 Then
                                    ' Box lines are centred by their bold width. With a column of
                                    ' 500 and a box of 100, the indent is 150.
                                    If StudyTextLines(IX).IndentxTextStart = EnumStudyTextIndentx.Box Then
                                        'Print in box
                                        Dim FontB = New Font(ModSettings.SettingsFonts(0, 0).Font.Name, StudyTextFontsizeText, FontStyle.Bold)
                                        Dim BoxWidth = MeasureWidth(StudyTextLines(IX).Text, FontB)
                                        FontB.Dispose()
                                        TextStartIndentx = (StudyTextTextWidth) / 2 - (BoxWidth) / 2  ' We need to center it
                                    Else
                                        If StudyWord.Wpos = 1 Then
                                            If (ForceBreakdownMode = False Or StudyTextConfig <> EnumStudyTextConfig.SEC_COLOR) AndAlso StudyTextLines(IX).VerseNbrStartsLine Then TextStartIndentx = StudyTextIndent(StudyTextLines(IX).IndentxVerseNbrStart)
                                        Else
                                            If StudyTextLines(IX).IndentxTextStart <> EnumStudyTextIndentx.None Then
                                                TextStartIndentx = StudyTextIndent(StudyTextLines(IX).IndentxTextStart)
                                            End If
                                        End If
                                    End If
                                End If

                                ' ***************************************************************************************************************************
                                ' Print Memory marker
                                Dim VerseNbrCalc As String = String.Empty
                                ' The verse number is emitted before the first word of each verse.
                                ' Breakdown mode shows the full reference, and normal mode shows a
                                ' ZMemoryDot token.
                                If StudyWord.Wpos = 1 Then
                                    Dim Dot = "0"
                                    ' The dot field is "0", and 10 for colour output.
                                    If CalcTextRed Then Dot = 10
                                    Dim VersePadding As String = String.Empty
                                    If ForceBreakdownMode Then
                                        ' The reference is raised by 3 and lowered back. The
                                        ' padding then jumps to the verse-number indent of the
                                        ' text column.
                                        VerseNbrCalc = RtzFontx(EnumSettingsFonts.Standard, StudyTextFontVerseNbr.Size, StudyTextFontVerseNbr.Bold, StudyTextFontVerseNbr.Italic, StudyTextFontVerseNbr.Underline) & "├X" & (LayoutOffsetX + TextLeftOffset).ToString & "┤" & "├RtzYOffset" & CStr(3) & "┤" & ModSt.TextData.Verses(StudyWord.Refx).Ref & "├RtzYOffset" & CStr(-3) & "┤"      'Display the Ref
                                        VersePadding = "├X" & (LayoutOffsetX + TextLeftOffset + StudyTextIndent(StudyTextLines(IX).IndentxVerseNbrStart)).ToString & "┤"
                                    Else
                                        ' The token packs the memory filter, the dot size, the dot
                                        ' value and the verse number, separated by "~", after the
                                        ' verse-number font.
                                        VerseNbrCalc = RtzFontx(EnumSettingsFonts.Standard, StudyTextFontVerseNbr.Size, StudyTextFontVerseNbr.Bold, StudyTextFontVerseNbr.Italic, StudyTextFontVerseNbr.Underline) & "├ZMemoryDot§" & CInt(StudyWord.MemoryType) & "~" & StudyTextDotSize.ToString & "~" & Dot & "~" & ModSt.TextData.Verses(StudyWord.Refx).Nbr.ToString & "~┤"      'Display the formated verse nbr depending on the filter
                                        ' A first word that starts its line with a text indent
                                        ' jumps to that indent. Any other verse start moves right
                                        ' by the OffsetToText worked out earlier.
                                        If J = 0 And StudyTextLines(IX).VerseNbrStartsLine And StudyTextLines(IX).IndentxTextStart <> EnumStudyTextIndentx.None Then
                                            VersePadding = "├X" & (LayoutOffsetX + TextLeftOffset + StudyTextIndent(StudyTextLines(IX).IndentxTextStart)).ToString & "┤"
                                        Else
                                            VersePadding = "├RtzXOffset" & StudyWord.OffsetToText.ToString & "┤"
                                        End If
                                    End If
                                    ' After the number and its padding, the font returns to plain
                                    ' text size.
                                    VerseNbrCalc += VersePadding & RtzFontx(EnumSettingsFonts.Standard, StudyTextFontsizeText, 0, 0, 0)
                                End If

                                ' ***************************************************************************************************************************
                                ' Print Black Underline
                                Dim UnderlineBlackOnString As String = String.Empty
                                ' A stored code for this cell means an underline was cut off at
                                ' the end of the previous line or sheet, and it is reopened on
                                ' this word.
                                If BlackLineFlag = False Then
                                    If StudyTextBlackUnderlineCodes(RowX, ColX) <> "" Then
                                        UnderlineBlackOnString = StudyTextBlackUnderlineCodes(RowX, ColX)
                                        BlackLineFlag = True
                                    End If
                                    ' The code-specific rules can also turn the black underline on
                                    ' for this word, and they store the on-code for the cell so it
                                    ' can be reopened later.
                                    Select Case ModCommon.ModInfo.Orgcodex
                                        Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                                            ' UPCJR/UPCSR underline every word up to the jump
                                            ' start, and UPCSR also underlines from the jump end
                                            ' onward.
                                            If StudyWord.Wpos <= ModSt.TextData.Verses(StudyWord.Refx).JumpBeg Then
                                                BlackLineFlag = True
                                                UnderlineBlackOnString = ModRtz.RtzBarHighONx(EnumBarStyle.Thick, EnumSettingsColors.Black, False)
                                                StudyTextBlackUnderlineCodes(RowX, ColX) = UnderlineBlackOnString
                                            ElseIf ModCommon.ModInfo.Orgcodex = EnumOrgcodex.UPCSR And StudyWord.Wpos >= ModSt.TextData.Verses(StudyWord.Refx).JumpEnd Then
                                                BlackLineFlag = True
                                                UnderlineBlackOnString = ModRtz.RtzBarHighONx(EnumBarStyle.Thick, EnumSettingsColors.Black, False)
                                                StudyTextBlackUnderlineCodes(RowX, ColX) = UnderlineBlackOnString
                                            End If

                                        Case EnumOrgcodex.FM
                                            ' FM underlines all words of a verse whose _Memory is
                                            ' non-zero.
                                            If ModSt.TextData.Verses(StudyWord.Refx)._Memory <> 0 Then
                                                BlackLineFlag = True
                                                UnderlineBlackOnString = ModRtz.RtzBarHighONx(EnumBarStyle.Thick, EnumSettingsColors.Black, False)
                                                StudyTextBlackUnderlineCodes(RowX, ColX) = UnderlineBlackOnString
                                            End If

                                        Case EnumOrgcodex.CMA
                                            ' CMA walks its entries in order through the cell's
                                            ' entry index. An underline starts only when this word
                                            ' is exactly the entry's first location.
                                            If StudyTextBlackUnderlineEntrys IsNot Nothing AndAlso StudyTextBlackUnderlineEntryx(RowX, ColX) < StudyTextBlackUnderlineEntrys.Length AndAlso (StudyTextBlackUnderlineEntrys(StudyTextBlackUnderlineEntryx(RowX, ColX)).Locations(0).Refx = StudyWord.Refx And StudyTextBlackUnderlineEntrys(StudyTextBlackUnderlineEntryx(RowX, ColX)).Locations(0).Wpos = StudyWord.Wpos) Then
                                                BlackLineFlag = True
                                                UnderlineBlackOnString = ModRtz.RtzBarHighONx(EnumBarStyle.Thick, EnumSettingsColors.Black, False)
                                                StudyTextBlackUnderlineCodes(RowX, ColX) = UnderlineBlackOnString
                                                ' The entry's display text and its info, with ">"
                                                ' trimmed, are added to the margin notes printed
                                                ' under the body.
                                                AccumlatingTopPageMarginInfo.Add("├\b0┤" & StudyTextBlackUnderlineEntrys(StudyTextBlackUnderlineEntryx(RowX, ColX)).DisplayAlt & StudyTextBlackUnderlineEntrys(StudyTextBlackUnderlineEntryx(RowX, ColX)).Info.Trim(">"c))
                                                ' For an entry that runs past its verse, the stop
                                                ' location is found verse by verse. With Wpos 8 and
                                                ' Wlen 6 in a 10-word verse, 3 words are taken, and
                                                ' the next verse takes the remaining 3, so the stop
                                                ' is (next verse, word 3).
                                                If StudyTextBlackUnderlineEntrys(StudyTextBlackUnderlineEntryx(RowX, ColX)).Locations(0).Wpos + StudyTextBlackUnderlineEntrys(StudyTextBlackUnderlineEntryx(RowX, ColX)).Locations(0).Wlen - 1 > ModSt.TextData.Verses(StudyWord.Refx).Words Then
                                                    ' The entry goes past the end of the verse
                                                    Dim LenX2 As Integer
                                                    Dim RefxX As Integer = StudyWord.Refx
                                                    Dim WposX As Integer = StudyTextBlackUnderlineEntrys(StudyTextBlackUnderlineEntryx(RowX, ColX)).Locations(0).Wpos
                                                    Dim WlenX As Integer = StudyTextBlackUnderlineEntrys(StudyTextBlackUnderlineEntryx(RowX, ColX)).Locations(0).Wlen
                                                    While WlenX <> 0
                                                        StudyTextBlackUnderlineLocationStop(RowX, ColX).Refx = RefxX
                                                        LenX2 = ModSt.TextData.Verses(RefxX).Words - WposX + 1
                                                        If LenX2 > WlenX Then LenX2 = WlenX
                                                        StudyTextBlackUnderlineLocationStop(RowX, ColX).Wpos = LenX2
                                                        WlenX -= LenX2
                                                        RefxX += 1
                                                        WposX = 1
                                                    End While
                                                Else
                                                    StudyTextBlackUnderlineLocationStop(RowX, ColX).Refx = StudyWord.Refx
                                                    ' For an entry inside one verse, the stop is its
                                                    ' last word. Wpos 4 with Wlen 3 stops at word 6.
                                                    StudyTextBlackUnderlineLocationStop(RowX, ColX).Wpos = StudyTextBlackUnderlineEntrys(StudyTextBlackUnderlineEntryx(RowX, ColX)).Locations(0).Wpos + StudyTextBlackUnderlineEntrys(StudyTextBlackUnderlineEntryx(RowX, ColX)).Locations(0).Wlen - 1
                                                End If
                                            End If

                                    End Select
                                End If

                                ' ***************************************************************************************************************************
                                ' Print Red Underline
                                Dim UnderlineRedOnString As String = String.Empty
                                If RedLineFlag = False Then
                                    ' The red underline follows the same reopen rule as black,
                                    ' using the cell's red code.
                                    If StudyTextRedUnderlineCodes(RowX, ColX) <> "" Then
                                        UnderlineRedOnString = StudyTextRedUnderlineCodes(RowX, ColX)
                                        RedLineFlag = True
                                    End If

                                    Select Case ModCommon.ModInfo.Orgcodex
                                        Case EnumOrgcodex.AG, EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR, EnumOrgcodex.NAZ

                                            ' The underline might start on a new line - the only way to know is that the underline start matches the word

                                            If StudyTextRedUnderlineEntrys IsNot Nothing AndAlso StudyTextRedUnderlineEntryx(RowX, ColX) < StudyTextRedUnderlineEntrys.Length AndAlso (StudyTextRedUnderlineEntrys(StudyTextRedUnderlineEntryx(RowX, ColX)).Locations(0).Refx = StudyWord.Refx And StudyTextRedUnderlineEntrys(StudyTextRedUnderlineEntryx(RowX, ColX)).Locations(0).Wpos = StudyWord.Wpos) Then
                                                ' Only AG, UPCJR, UPCSR and NAZ start red
                                                ' underlines, and an underline starts only when the
                                                ' word matches the current entry's first location.
                                                RedLineFlag = True
                                                Select Case ModCommon.ModInfo.Orgcodex
                                                    Case EnumOrgcodex.AG, EnumOrgcodex.NAZ
                                                        UnderlineRedOnString = ModRtz.RtzBarLowONx(EnumBarStyle.Dots, EnumSettingsColors.Black)
                                                    Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                                                        ' For UPC codes, entries from the Exclamations list
                                                        ' get a thick blue low bar and all others a thick
                                                        ' red one. AG/NAZ use a black dotted low bar.
                                                        Select Case StudyTextRedUnderlineEntrys(StudyTextRedUnderlineEntryx(RowX, ColX)).Listid
                                                            Case ModSt.EnumListid.Exclamations
                                                                UnderlineRedOnString = ModRtz.RtzBarLowONx(EnumBarStyle.Thick, EnumSettingsColors.Blue)
                                                            Case Else
                                                                UnderlineRedOnString = ModRtz.RtzBarLowONx(EnumBarStyle.Thick, EnumSettingsColors.Red)
                                                        End Select
                                                End Select

                                                StudyTextRedUnderlineCodes(RowX, ColX) = UnderlineRedOnString
                                                If StudyTextRedUnderlineEntrys(StudyTextRedUnderlineEntryx(RowX, ColX)).Locations(0).Wpos + StudyTextRedUnderlineEntrys(StudyTextRedUnderlineEntryx(RowX, ColX)).Locations(0).Wlen - 1 > ModSt.TextData.Verses(StudyWord.Refx).Words Then
                                                    ' The entry goes past the end of the verse
                                                    Dim LenX2 As Integer
                                                    Dim RefxX As Integer = StudyWord.Refx
                                                    Dim WposX As Integer = StudyTextRedUnderlineEntrys(StudyTextRedUnderlineEntryx(RowX, ColX)).Locations(0).Wpos
                                                    Dim WlenX As Integer = StudyTextRedUnderlineEntrys(StudyTextRedUnderlineEntryx(RowX, ColX)).Locations(0).Wlen
                                                    While WlenX <> 0
                                                        StudyTextRedUnderlineLocationStop(RowX, ColX).Refx = RefxX
                                                        LenX2 = ModSt.TextData.Verses(RefxX).Words - WposX + 1
                                                        If LenX2 > WlenX Then LenX2 = WlenX
                                                        StudyTextRedUnderlineLocationStop(RowX, ColX).Wpos = LenX2
                                                        WlenX -= LenX2
                                                        RefxX += 1
                                                        WposX = 1
                                                    End While
                                                Else
                                                    StudyTextRedUnderlineLocationStop(RowX, ColX).Refx = StudyWord.Refx
                                                    StudyTextRedUnderlineLocationStop(RowX, ColX).Wpos = StudyTextRedUnderlineEntrys(StudyTextRedUnderlineEntryx(RowX, ColX)).Locations(0).Wpos + StudyTextRedUnderlineEntrys(StudyTextRedUnderlineEntryx(RowX, ColX)).Locations(0).Wlen - 1
                                                End If
                                            End If
                                    End Select
                                End If

                                ' ***************************************************************************************************************************
                                ' Create Fill Spaces
                                Dim SpaceSub As String = String.Empty
                                ' Fill spacing is a relative shift appended after every word,
                                ' including the last.
                                If FillWordOffset > 0 Then SpaceSub = "├RtzXOffset" & FillWordOffset.ToString & "┤"

                                Dim JumpEndPrefix As String = String.Empty
                                Dim JmpBlackUnderlineOn As String = String.Empty
                                Dim UnderlineBlackOffString As String = String.Empty
                                ' Decides whether the black underline closes on this word.
                                ' HoldFlag keeps it open, and every code not listed closes it at
                                ' once.
                                If BlackLineFlag Then
                                    Dim HoldFlag As Boolean = False
                                    Select Case ModCommon.ModInfo.Orgcodex
                                        Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                                            ' At the jump end, the word's own backslash is dropped
                                            ' and replaced by a bold backslash in front of it.
                                            If StudyWord.Wpos = ModSt.TextData.Verses(StudyWord.Refx).JumpEnd Then
                                                StudyWord.Prefix = StudyWord.Prefix.Replace("\", "")
                                                JumpEndPrefix = ModRtz.RtzFontx(EnumSettingsFonts.Standard, StudyTextFontsizeText, True, False, False) & "\"
                                            End If
                                            ' Underline by jumps
                                            If StudyWord.Wpos < ModSt.TextData.Verses(StudyWord.Refx).JumpBeg Or StudyWord.Wpos >= ModSt.TextData.Verses(StudyWord.Refx).JumpEnd Then
                                                ' Words before the jump start, or at and after the
                                                ' jump end, keep the underline running.
                                                HoldFlag = True
                                            ElseIf StudyWord.Wpos = ModSt.TextData.Verses(StudyWord.Refx).JumpBeg Then
                                                ' Put the jump beginning marker on the word
                                                StudyWord.Suffix = StudyWord.Suffix.Replace("/", "")
                                                ' At the jump start, the slash is moved out of the
                                                ' suffix and passed to HiliteFormat after the off
                                                ' codes, so it follows the closed underline.
                                                JmpBlackUnderlineOn = "/"
                                            End If

                                        Case EnumOrgcodex.FM
                                            ' FM closes the underline on the line's last word or
                                            ' the verse's last word, and holds it on every other
                                            ' word.
                                            If J < StudyTextLines(IX).Words.Count - 1 And Not (StudyWord.Wpos = ModSt.TextData.Verses(StudyWord.Refx).Words) Then HoldFlag = True

                                        Case EnumOrgcodex.CMA
                                            ' Check for end of sequence
                                            If StudyWord.Refx = StudyTextBlackUnderlineLocationStop(RowX, ColX).Refx And StudyWord.Wpos = StudyTextBlackUnderlineLocationStop(RowX, ColX).Wpos Then
                                                StudyTextBlackUnderlineEntryx(RowX, ColX) += 1
                                            Else
                                                HoldFlag = True
                                            End If
                                    End Select

                                    ' A real close clears the stored code, so the underline is not
                                    ' reopened on the next line.
                                    If HoldFlag = False Then
                                        UnderlineBlackOffString = "├BarHighOFF┤"
                                        BlackLineFlag = False
                                        StudyTextBlackUnderlineCodes(RowX, ColX) = ""
                                    Else
                                        If J = StudyTextLines(IX).Words.Count - 1 Then
                                            UnderlineBlackOffString = "├BarHighOFF┤" : BlackLineFlag = False
                                        End If
                                    End If
                                End If

                                Dim UnderlineRedOffString As String = String.Empty
                                ' The red underline follows the same hold and close rules, closing
                                ' at its stop location and advancing the red entry index.
                                If RedLineFlag Then
                                    Dim HoldRedFlag As Boolean = False
                                    Select Case ModCommon.ModInfo.Orgcodex
                                        Case EnumOrgcodex.AG, EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR, EnumOrgcodex.NAZ
                                            ' Check for end of sequence
                                            If StudyWord.Refx = StudyTextRedUnderlineLocationStop(RowX, ColX).Refx And StudyWord.Wpos = StudyTextRedUnderlineLocationStop(RowX, ColX).Wpos Then
                                                StudyTextRedUnderlineEntryx(RowX, ColX) += 1 ' Prepare for the next entry
                                            Else
                                                HoldRedFlag = True
                                            End If
                                    End Select

                                    If HoldRedFlag = False Then
                                        UnderlineRedOffString = "├BarLowOFF┤" : RedLineFlag = False
                                        StudyTextRedUnderlineCodes(RowX, ColX) = ""
                                    Else
                                        If J = StudyTextLines(IX).Words.Count - 1 Then UnderlineRedOffString = "├BarLowOFF┤" : RedLineFlag = False
                                    End If
                                End If

                                ' Each ╔…╗ group in the suffix becomes a word note and is shown as
                                ' a small "[letter]". For example, ",╔a╗╔b╗" yields notes a and b
                                ' and prints ",[a][b]".
                                StudyWord.Endnotes = New List(Of StructWordNote)
                                SuffixCut = StudyWord.Suffix.Trim

                                If StudyWord.Suffix.Contains("╔") Then
                                    ' Pull the endnote letters out of the suffix
                                    WordRtz = StudyWord.Suffix
                                    ' Each found group is removed from the scratch copy, so
                                    ' IndexOf then finds the next group. The loop ends when no ╔
                                    ' is left.
                                    While True
                                        NoteOpenAt = WordRtz.IndexOf("╔")
                                        If NoteOpenAt >= 0 Then
                                            NoteCloseAt = WordRtz.IndexOf("╗", NoteOpenAt + 1)
                                            ' An unclosed group is reported with the verse
                                            ' reference, and parsing stops, keeping the notes
                                            ' found so far.
                                            If NoteCloseAt = -1 Then
                                                MessageBox.Show("Endnote error: " & ModSt.TextData.Verses(StudyWord.Refx).Ref)
                                                Exit While
                                            End If
                                            WordnoteLetter = WordRtz.Substring(NoteOpenAt, NoteCloseAt - NoteOpenAt + 1)
                                            WordNote = New StructWordNote
                                            WordNote.Letter = WordnoteLetter.Replace("╔", "").Replace("╗", "")
                                            WordNote.Word = StudyWord.Text
                                            StudyWord.Endnotes.Add(WordNote)
                                            WordnoteText = RtzFontx(EnumSettingsFonts.Standard, StudyTextFontsizeFootnote, 0, 0, 0) & "[" & WordNote.Letter & "]" & RtzFontx(EnumSettingsFonts.Standard, StudyTextFontsizeText, 0, 0, 0)
                                            SuffixCut = SuffixCut.Replace(WordnoteLetter, WordnoteText)
                                            WordRtz = WordRtz.Replace(WordnoteLetter, "")
                                        Else
                                            Exit While
                                        End If
                                    End While
                                End If

                                ' Create mode for hilite options
                                Dim hilitewordmode As ModSt.StructHiliteMode = New ModSt.StructHiliteMode
                                ' The word's highlight mode starts from the page-level settings
                                ' and adds the word's bold and italic flags, the fill-in-the-blank
                                ' setting and its reference.
                                hilitewordmode = hilitemode
                                hilitewordmode.BoldEverything = StudyWord.Bold
                                hilitewordmode.ItalicEverything = StudyWord.Italic
                                hilitewordmode.UnderlineEverything = False
                                hilitewordmode.Fitb = CalcTextFitb
                                hilitewordmode.Refxs = New Integer() {StudyWord.Refx}
                                ' Underline on-codes go in as formatting at the start of the word.
                                ' The off-codes and the jump slash are passed as the closing
                                ' argument.
                                hilitewordmode.InsertFormatting = UnderlineBlackOnString & UnderlineRedOnString
                                hilitewordmode.RemoveLastSpace = True
                                Dim HilitesOne() As ModSt.StructHilite = Nothing
                                Dim HtagsOne() As ModSt.StructHtag = Nothing
                                Dim Hlvltwo As Long = 0
                                HilitedText = HiliteFormat(StudyWord.Text, hilitewordmode, HilitesOne, False, HtagsOne, Hlvltwo, 0, StudyTextFontsizeText, UnderlineBlackOffString & UnderlineRedOffString & JmpBlackUnderlineOn)
                                ' The word is built as jump prefix, prefix, highlighted text and
                                ' suffix with notes, then "☺" is removed and the ends trimmed.
                                WordRtz = JumpEndPrefix & StudyWord.Prefix & HilitedText & SuffixCut & " "
                                WordRtz = WordRtz.Replace("☺", "").Trim
                                Select Case ModCommon.ModInfo.Orgcodex
                                    Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                                        Dim CommonFenvavoLocator As String
                                        ' Replace the reference marker with a small version of the locator
                                        If WordRtz.Contains(ProxyForRefx) Then
                                            CommonFenvavoLocator = RtzFontx(EnumSettingsFonts.Standard, StudyTextFontsizeText * 0.6, 0, 0, 0) & ModSt.FenvavoLocatorGet(StudyWord.Refx, True)
                                            WordRtz = WordRtz.Replace(ProxyForRefx, CommonFenvavoLocator)
                                            JmpBackKeylineFlag = True
                                        End If

                                        ' Replace the down arrow marker with a boxed arrow
                                        If WordRtz.Contains(ProxyForDownArrow) Then
                                            ' The down-arrow marker becomes a character in the
                                            ' Wingdings3 font inside a square box, followed by a
                                            ' return to the standard font.
                                            DownArrowRtz = RtzFontx(EnumSettingsFonts.Wingdings3, StudyTextFontsizeText, 0, 0, 0) & ModRtz.RtzBoxONx(EnumBoxStyle.Square, EnumSettingsColors.None, EnumSettingsColors.Black, EnumSettingsColors.White, False) & "?" & "├BoxOFF┤" & RtzFontx(EnumSettingsFonts.Standard, StudyTextFontsizeText, 0, 0, 0)
                                            WordRtz = WordRtz.Replace(ProxyForDownArrow, DownArrowRtz)
                                            JmpGoKeylineFlag = True
                                        End If
                                End Select

                                If StudyTextLines(IX).FormatType <> EnumStudyTextFormatType.None Then WordRtz &= " "

                                ' Fill-in-the-blank mode puts keywords in white inside a bar, so
                                ' the reader fills them in.
                                If CalcTextFitb Then
                                    ' *********************************************************************************************************************************************************
                                    ' FITB WORDNOTING - put the fill-in-the-blank formatting on the keywords
                                    Dim Wordx As Integer = WordWordx(StudyWord.Text.ToUpper)
                                    If Wordx > 0 Then
                                        ' This tells us if this word was a keyword or not.  We do not FITB the non-keyword commonwords
                                        Dim IsKeyword As Boolean = ModSt.TextData.Wordxs(Wordx).Keyword > 0 And ModSt.TextData.Wordxs(Wordx).Keyword <= KeywordOccursLimitForStudyTextHiliting
                                        ' Words found in the word table qualify when they are
                                        ' longer than one character and are either not common or
                                        ' are a keyword within the limit.
                                        If StudyWord.Text.Length > 1 And (IsCommonWord(StudyWord.Text.ToUpper) = False Or IsKeyword) Then
                                            ' We strip off the punctuation from the front of the word to place the first character in the white box
                                            Dim HeadLen As Integer = ModSt.FitbGetPrefixLength(StudyWord.Text)
                                            ' Leading punctuation, whose length comes from
                                            ' FitbGetPrefixLength, stays visible, and only the
                                            ' rest of the word is set in white.
                                            Dim NewFitbImage As String = String.Empty
                                            ' In colour output, keywords within the limit are left
                                            ' unbarred, and other qualifying words get a black
                                            ' dotted bar.
                                            If CalcTextRed Then
                                                If HeadLen = 0 Then
                                                    NewFitbImage = RtzColorx(EnumSettingsColors.White, True) & StudyWord.Text & RtzColorx(EnumSettingsColors.Black, False)
                                                Else
                                                    NewFitbImage = StudyWord.Text.Substring(0, HeadLen) & RtzColorx(EnumSettingsColors.White, True) & StudyWord.Text.Substring(HeadLen) & RtzColorx(EnumSettingsColors.Black, False)
                                                End If
                                                If ModSt.TextData.Wordxs(Wordx).Keyword = 0 Or ModSt.TextData.Wordxs(Wordx).Keyword > KeywordOccursLimitForStudyTextHiliting Then NewFitbImage = RtzBarHighONx(EnumBarStyle.Dots, EnumSettingsColors.Black, False) & NewFitbImage & "├BarHighOFF┤"
                                            Else
                                                If HeadLen = 0 Then
                                                    NewFitbImage = RtzColorx(EnumSettingsColors.White, True) & StudyWord.Text & RtzColorx(EnumSettingsColors.Black, False)
                                                Else
                                                    NewFitbImage = StudyWord.Text.Substring(0, HeadLen) & RtzColorx(EnumSettingsColors.White, True) & StudyWord.Text.Substring(HeadLen) & RtzColorx(EnumSettingsColors.Black, False)
                                                End If
                                                Dim BarStyle As ModRtz.EnumBarStyle = ModRtz.EnumBarStyle.Dots
                                                ' In black output the bar shows the keyword level: 1
                                                ' thick, 2 twice, 3 thrice. Other levels keep dots.
                                                If ModSt.TextData.Wordxs(Wordx).Keyword <= KeywordOccursLimitForStudyTextHiliting Then   ' there are three levels (1/2/3) of keywords
                                                    Select Case ModSt.TextData.Wordxs(Wordx).Keyword
                                                        Case 1
                                                            BarStyle = EnumBarStyle.Thick
                                                        Case 2
                                                            BarStyle = EnumBarStyle.Twice
                                                        Case 3
                                                            BarStyle = EnumBarStyle.Thrice
                                                    End Select
                                                End If
                                                NewFitbImage = ModRtz.RtzBarHighONx(BarStyle, EnumSettingsColors.Black, False) & NewFitbImage & "├BarHighOFF┤"
                                            End If
                                            ' ├Highlight tokens are swapped to ₪ while the marked
                                            ' word is replaced, then restored, so the keyword
                                            ' replacement does not change them.
                                            WordRtz = WordRtz.Replace("├Highlight", "₪")
                                            WordRtz = WordRtz.Replace("▐→" & StudyWord.Text & "←▌", "▐→" & NewFitbImage & "←▌")
                                            WordRtz = WordRtz.Replace("₪", "├Highlight")
                                        End If
                                        ' These markers only serve to identify the keyword for the Fitb code - so we strip them out
                                        WordRtz = WordRtz.Replace("▐→", "")
                                        ' The ▐→ ←▌ markers are removed here, so they are stripped
                                        ' only for words found in the word table.
                                        WordRtz = WordRtz.Replace("←▌", "")
                                    End If
                                End If

                                ' Pass the values to the verse/word line
                                LineRtz = LineRtz & VerseNbrCalc & WordRtz & SpaceSub

                                ' Notes are gathered for each word at the current PrintY, into the
                                ' cell's grid and the column's line-top list. This is skipped in
                                ' fill-in-the-blank output.
                                If StudyTextNotesMode And Not CalcTextFitb Then StudyText_PrintPage_Notes_Pop(StudyTextConfig, StudyWord, PrintY, TextLineHeight, NotesGrid, NoteXFilled, SaveLineTops(ColX))

                            Next

                            ' Print the line
                            LineRtz = "├X" & (LayoutOffsetX + TextLeftOffset + TextStartIndentx).ToString & "┤" & LineRtz
                            ' The finished line carries its starting X, which is the cell offset
                            ' plus the column offset plus the indent chosen for the first word.
                            StringA = LineRtz
                            PrintLines(e.Graphics, {StringA}, 0)

                            ' Only the line gap is added here, and the line's own height is not.
                            PrintY += spaceheight

                            ' This part makes sure that lines containing only jumpers advance at the same level as other lines
                            Select Case ModCommon.ModInfo.Orgcodex
                                Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                                    If JmpBackKeylineFlag And Not JmpGoKeylineFlag Then PrintY += 3
                            End Select

                            ' Print the afterline message
                            If StudyTextLines(IX).MessageAfterLines.Count > 0 Then
                                ' Messages after a line start half a line down, at the line's own
                                ' indent.
                                PrintY += TextLineHeight * 0.5

                                Dim MessageLine As String
                                MessageLine = "├X" & (LayoutOffsetX + TextLeftOffset + TextStartIndentx).ToString & "┤" & RtzColorx(EnumSettingsColors.Black, CalcTextRed) & RtzFontx(EnumSettingsFonts.Standard, StudyTextFontMessage.Size, StudyTextFontMessage.Bold, StudyTextFontMessage.Italic, StudyTextFontMessage.Underline)
                                For Each str As String In StudyTextLines(IX).MessageAfterLines
                                    StringA = MessageLine & str
                                    PrintLines(e.Graphics, {StringA}, 0)
                                Next
                            End If

                            If StudyTextLayoutModeOut Then
                                StudyTextLines(IX).Page = ResourcePageCount
                            End If

                            ' A half-line gap is added after a line that asks for one, except
                            ' after the last line in the array.
                            If IX < StudyTextLines.GetUpperBound(0) Then
                                If StudyTextLines(IX).SkipHalfLine Then PrintY += TextLineHeight / 2
                            End If

                            If PageFullFlag Then Exit For
                        Next
                        ' Print the endnotes
                        If NoteXFilled > 0 Then
                            ' The notes are consolidated first. Notes_Process then lays them out
                            ' in the notes column and returns the font size that Notes_Print uses.
                            StudyText_PrintPage_Notes_Consolidate(NotesGrid, NoteXFilled)

                            Dim NotesTopY As Single = 3
                            Dim NotesFontsize As Single = StudyText_PrintPage_Notes_Process(e, PrintBounds, NotesTopY, LayoutOffsetX + NotesLeftOffset, NotesWidth, CalcTextRed, NotesGrid, NoteXFilled)

                            StudyText_PrintPage_Notes_Print(e, PrintBounds, NotesTopY, NotesGrid, NoteXFilled, NotesFontsize)
                        End If

                        ' The cursor moves to where this cell stopped. Because every cell restarts
                        ' from HSaveIStart, the last cell's value is the one carried to the next
                        ' sheet.
                        IStart = NextIStart

                        Dim TextPrintMasterHeader As String = String.Empty
                        ' The header title is set only for BQF, SIM and the UPC codes. In UPC
                        ' breakdown mode it gets a Bible Order or Learning Order prefix based on
                        ' CurrentConfig.
                        Select Case ModCommon.ModInfo.Orgcodex
                            Case EnumOrgcodex.BQF, EnumOrgcodex.SIM, EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                                If CalcTextFitb Then
                                    TextPrintMasterHeader = ResourceDescrip(EnumResource.Fitb)
                                Else
                                    TextPrintMasterHeader = ResourceDescrip(EnumResource.StudyText)
                                    Select Case ModCommon.ModInfo.Orgcodex
                                        Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                                            If ForceBreakdownMode Then
                                                Dim OrderLabel = String.Empty
                                                If CurrentConfig = EnumStudyTextConfig.VERSE_NBR Then OrderLabel = "Bible Order" Else OrderLabel = "Learning Order"
                                                TextPrintMasterHeader = OrderLabel & " " & TextPrintMasterHeader
                                            End If
                                    End Select
                                End If
                        End Select

                        ' Just under the limit line for the header
                        Dim MarginInfoY = (PrintY + 10)
                        ' The header is drawn after the body, so it shows the section ids
                        ' collected while the lines were printed.
                        PrintHeaderAlternating(e.Graphics, TextPrintMasterHeader, ResourceLogLine, PrintedPageCount, PrintBounds.Width, 0, True, RowTopY, FillerPageFlag, True, False)

                        ' The CMA margin notes are joined with commas, their ╔╗ are turned into
                        ' square brackets, and they are shrunk from size 8 to fit the print width.
                        If AccumlatingTopPageMarginInfo.Count > 0 Then
                            Dim MarginInfoText As String = Join(AccumlatingTopPageMarginInfo.ToArray, ", ")
                            MarginInfoText = MarginInfoText.Replace("╔", "[").Replace("╗", "]")
                            Dim strSize = ShrinkToFitFontsize(e.Graphics, PrintBounds.Width, 8, MarginInfoText)
                            ' The margin notes sit 10 below the last printed position and start at
                            ' the cell's left edge instead of the text column.
                            Lines = {RtzFontx(EnumSettingsFonts.Standard, strSize, 0, 0, 0) & "├Y" & (MarginInfoY).ToString & "┤" & "├X" & (LayoutOffsetX).ToString & "┤" & MarginInfoText}
                            ' We always want it to start at the left margin of the page
                            PrintLines(e.Graphics, Lines, 0)
                        End If


                        ' The footer is drawn only when the resource asks for it, and it is marked
                        ' on filler pages.
                        If InResourceParams.FooterFlag Then PrintFooter(e, ModListViewExReport.EnumReportsFooter.Prohibited, "", EnumSettingsFonts.Standard, PrintBounds.Width, e.MarginBounds.Height, True, FillerPageFlag)

                    End If
                End If

            Next

        Next

        ' In layout-in mode, more sheets follow while this page's last index is below IMax.
        If StudyTextLayoutModeIn And NextIStart < IMax Then e.HasMorePages = True
        ' Add a blank page to this resource to make it even if the choice is set to this
        If IStart > IMax And InResourceParams.MakePageCountEvenFlag And IsOdd(PageCount) And (PackageFlag = False Or PackageCount = PackageResources.Count - 1) Then
            ' One more sheet is requested once all lines are printed, the page count is odd and an
            ' even count is wanted. Inside a package this applies only to the last resource.
            e.HasMorePages = True
        End If

        ' See if the Insert page ended with an even insert page
        If InsertEndedFlag Then
            ' Ending the insert moves to the next insert ref and removes this closing sheet from
            ' the printed page count.
            StudyTextInserting = False
            StudyTextInsertsIndex += 1
            PrintedPageCount -= 1
        End If

        SampleCheck(e, PageCount, 2)
    End Sub

End Module
