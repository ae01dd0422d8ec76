' Lays out printed workbook pages from the print state shared across module Rsc. Each PrintPage
' routine is called once per page: it reads the cursor IStart against IMax, draws onto the event's
' Graphics through PrintLines, advances IStart and sets e.HasMorePages. Junior study quizzes print
' one whole set per page and shrink the font until the set fits. Other divisions flow questions
' across pages and break at each set change. The Locate This Verse pages need their Init routine
' to fill HoldEntrys and IMax first; they then print entries in columns, with a heading per
' chapter or section and a blank for the verse number. The Junior quiz pages and the Locate This
' Verse pages ask for one more page while PageCount is odd.
Imports System.Reflection
Imports System.Drawing

Imports System.Drawing.Printing

Partial Module Rsc


#Region "_2022_FenvavoWorkbook"

#Region "_1_Study_Quizzes"
    Private Sub FenvavoWorkbook_StudyQuizzes_PrintPage(e As Printing.PrintPageEventArgs)

        ' The usable text area is the full margin width by the margin height less the space above
        ' TopOfPageY; every RtzParse call below wraps to TextSize.Width.
        Dim TextSize As New Size(LayoutMarginBounds.Width, CInt(LayoutMarginBounds.Height - TopOfPageY))

        ' The gutter depends on PageCount and is recomputed on every call.
        PrintGutterLeft = CalcGutter(PageCount)

        ' Font and size are reset to Standard at 10 pt on every page, so a size that the Junior
        ' retry loop shrank for one set does not carry into the next set.
        With FenvavoWorkbook_StudyQuizzes_FormatSettings
            .Fontx = ModSettings.EnumSettingsFonts.Standard
            .FontSize = 10.0!
            ' Tab stops are measured with a font built from the current settings, so they must be
            ' computed after Fontx and FontSize are set.
            .Tabs = QuesFormatTabs(e.Graphics, New Font(ModSettings.SettingsFonts(0, .Fontx).Font.Name, .FontSize), 0, .Width)
        End With

        PrintY = TopOfPageY

        ' IStart means different things per division. For Junior it counts sets from zero, so the
        ' set number is IStart + 1. Otherwise it indexes FenvavoWorkbook_StudyQuizzes_Qds, and the
        ' set comes from the question found there.
        Dim Division As EnumDivision = InResourceParams.Division
        Dim SetxCur As Integer
        If Division = EnumDivision.UPCJR_Junior Then
            SetxCur = IStart + 1
        Else
            SetxCur = FenvavoWorkbook_StudyQuizzes_Qds(IStart).Setx
        End If

        ' The coverage for the current set supplies both the verse range used in the checks below
        ' and the per-quiz heading.
        Dim QuesCoverage As StructQuesCoverage = QuesCoverageFromSetx(FenvavoWorkbook_StudyQuizzes_FormatSettings.Coverages, SetxCur)

        Fenvavo_Header(e, e.MarginBounds.Width, InResourceParams.Resource, EnumResource.FENVAVOWorkbook, InTheme, "STUDY QUIZZES", "Sample Quiz #" & SetxCur.ToString & FenvavoWorkbook_StudyQuizzes_FormatSettings.CoverageHeadingTotal, FenvavoWorkbook_StudyQuizzes_FormatSettings.CoverageHeadingByQuiz(SetxCur), PageCount, 0.0!)
        PrintY -= 10.0!

        ' This is the room left below the header, and every fit test on this page compares against
        ' it.
        Dim PrintHeightLeft As Single = e.MarginBounds.Height - PrintY

        If Division = EnumDivision.UPCJR_Junior Then

            Dim Setx As Integer = IStart + 1

            Dim Qds As List(Of StructQuesQd) = QuesQdsToSet(FenvavoWorkbook_StudyQuizzes_Qds, Setx)
            ' Only this set's questions are kept, as an array for QuesRenumber and the loops
            ' below.
            Dim Qds2 As StructQuesQd() = Qds.ToArray

            ' Renumbers the set's questions before they are checked and printed.
            QuesRenumber(Qds2, FenvavoWorkbook_StudyQuizzes_Qi, True)

            Dim PrivateMessagesForThisSetOnly As New List(Of String)

            For Each Qd As StructQuesQd In Qds2

                ' Sets numbered FenvavoWorkbook_StudyQuizzes_SetMax or higher skip the range
                ' check.
                If Setx < FenvavoWorkbook_StudyQuizzes_SetMax Then
                    'Only applies to regular court room quizzes

                    If TextData.Verses(Qd.RefxHigh)._Locator > TextData.Verses(QuesCoverage.RefxHigh)._Locator Then

                        ' Locators order the verses, so a highest reference past the coverage's
                        ' high locator means the question reaches beyond this quiz.
                        PrivateMessagesForThisSetOnly.Add("Quiz: " & Setx.ToString & " Nbr: " & Qd.Nbr.ToString & " " & TextData.Verses(Qd.RefxHigh).Ref & " is outside the verse range for this quiz which is " & RefxFormat(QuesCoverage.RefxLow, QuesCoverage.RefxHigh, EnumRefStyle.Mini))

                    ElseIf TextData.Verses(Qd.RefxHigh)._Locator < TextData.Verses(QuesCoverage.RefxLow)._Locator Then

                        ' When even the highest reference falls before the low locator, every
                        ' reference in the question lies before the range.
                        PrivateMessagesForThisSetOnly.Add("Quiz: " & Setx.ToString & " Nbr: " & Qd.Nbr.ToString & " no refs in this question are within the verse range for this quiz which is " & RefxFormat(QuesCoverage.RefxLow, QuesCoverage.RefxHigh, EnumRefStyle.Mini))

                    End If

                End If

            Next

            '*****************************
            'Send messages for this set
            'back to the validation window
            '*****************************
            If PrivateMessagesForThisSetOnly.Count = 0 Then
            Else
                ' The checks run before the retry label, so a font shrink and restart never adds
                ' the same message twice; an empty list adds nothing.
                PrivateMessages.AddRange(PrivateMessagesForThisSetOnly)
            End If


' Each pass rebuilds the whole preview at the current FontSize. Only the fit test at the end
' decides whether to print or loop back.
RestartForJrContinuation:

            ' Line height comes from the first settings font at the current size. The font is
            ' disposed once measured, because only the number is kept.
            Dim PositionFont As New Font(ModSettings.SettingsFonts(0, 0).Font.Name, FenvavoWorkbook_StudyQuizzes_FormatSettings.FontSize)
            Dim LineHeight As Integer = CInt(MeasureHeight("X", PositionFont))
            PositionFont.Dispose()

            ' HeighCount counts full lines and HalflineLineCount counts half-line spacers; both
            ' restart at zero on every pass.
            Dim HeighCount As Integer = 0, HalflineLineCount As Integer = 0
            Dim PrintLinesPreview As New List(Of String)
            ' Starts at -1, so the first question opens a heading unless its own point value is
            ' also -1.
            Dim PointsPrior As Integer = -1

            For Nbr As Integer = 0 To Qds2.Length - 1

                Dim QuesHeading As String = String.Empty
                Dim PointsCurrent As Integer = ModQues.QuesPointsFromNbr(ModSt.FileDriver("", False), Qds2(Nbr).Nbr)
                ' A heading appears only when the point value changes from the previous question.
                ' The label is (points + 1) * 10, so 0 prints 10 POINT QUESTIONS and 2 prints 30,
                ' in bold and followed by a rule of 20 dashes.
                If PointsCurrent <> PointsPrior Then
                    QuesHeading = "├\b1┤" & ((PointsCurrent + 1) * 10).ToString & " POINT QUESTIONS " & StringCreate("—", 20) & "├\b0┤"
                End If
                PointsPrior = PointsCurrent

                If QuesHeading <> String.Empty Then
                    ' Every heading except the one on the first question gets a line feed above
                    ' it, and each heading ends with a half-line spacer.
                    If Nbr <> 0 Then
                        QuesHeading = vbLf & QuesHeading
                    End If
                    QuesHeading = QuesHeading & vbLf & "├Halfline┤"

                    Dim QuesHeadingLines As String() = RtzParse(e.Graphics, True, QuesHeading, TextSize.Width, 0.0!, 0.0!, False, False)
                    PrintLinesPreview.AddRange(QuesHeadingLines)
                    ' The heading counts as one full line plus one half line, whatever number of
                    ' lines RtzParse returned for it.
                    HeighCount += 1
                    HalflineLineCount += 1
                End If

                With FenvavoWorkbook_StudyQuizzes_FormatSettings
                    .ColorFlag = False
                    .Fontx = ModSettings.EnumSettingsFonts.Printed
                    ' This branch runs only for Junior, so the ShowVerse comparison yields False
                    ' and verse text is left out.
                    .ShowVerse = InResourceParams.Division = EnumDivision.UPCSR_Experienced
                End With

                Dim Left = QuesNbrDisplay(FenvavoWorkbook_StudyQuizzes_Qi, Qds2(Nbr), Nbr, True, True)
                ' Left is the displayed question number. QuesFormat receives it and returns the
                ' question in Rtz markup, which is prefixed here with the Printed font at the
                ' current size.
                Dim Right = RtzFontx(ModSettings.EnumSettingsFonts.Printed, FenvavoWorkbook_StudyQuizzes_FormatSettings.FontSize, 0, 0, 0) & QuesFormat(EnumMarkupScheme.Rtz, e.Graphics, FenvavoWorkbook_StudyQuizzes_Qi, Qds2(Nbr), Left, FenvavoWorkbook_StudyQuizzes_FormatSettings)

                Dim QuestionLines As String() = RtzParse(e.Graphics, True, Right, TextSize.Width, 0.0!, 0.0!, False, False)
                PrintLinesPreview.AddRange(QuestionLines)

                ' Each question adds its wrapped line count to the estimate, plus one trailing
                ' half-line spacer.
                HeighCount += QuestionLines.Length
                PrintLinesPreview.Add("├Halfline┤")
                HalflineLineCount += 1

            Next

            ' Half lines count half a line. With LineHeight 14, 30 lines and 12 half lines this
            ' gives 30 × 14 + 12 × 7 = 504.
            Dim PrintHeightEstimated As Single = HeighCount * LineHeight + (HalflineLineCount * (LineHeight / 2))

            ' Nothing is printed until the whole set fits. Each retry drops 0.5 pt and rebuilds
            ' the preview and LineHeight at the smaller size, so one Junior set always takes exactly
            ' one page.
            If PrintHeightEstimated > PrintHeightLeft Then
                FenvavoWorkbook_StudyQuizzes_FormatSettings.FontSize -= 0.5!
                GoTo RestartForJrContinuation
            Else
                PrintLines(e.Graphics, PrintLinesPreview.ToArray, 0.0!)
            End If

            IStart = IStart + 1
            ' With one set per page, the set counter advances by one, and more pages follow while
            ' IStart is below IMax.
            e.HasMorePages = IStart < IMax

            ' An odd PageCount forces one more page, so the run stops only on an even page count.
            If IsOdd(PageCount) Then
                e.HasMorePages = True
            End If

        Else

            ' The line height is measured once here. FontSize stays at the 10 pt set above,
            ' because this branch never shrinks it.
            Dim LineHeight As Integer = CInt(MeasureHeight("X", New Font(ModSettings.SettingsFonts(0, 0).Font.Name, FenvavoWorkbook_StudyQuizzes_FormatSettings.FontSize)))

            Dim PointsPrior As Integer = -1
            ' When resuming mid-list, the previous question's Points seeds PointsPrior, so a page
            ' that starts inside a point group does not repeat that group's heading.
            If IStart > 0 Then
                PointsPrior = FenvavoWorkbook_StudyQuizzes_Qds(IStart - 1).Points
            End If

            ' Tracks the height already printed on this page, which is added to each question's
            ' estimate before the fit test.
            Dim PrintHeightUsed As Single = 0

            For Nbr As Integer = IStart To FenvavoWorkbook_StudyQuizzes_Qds.Length - 1

                ' Each question is built into its own preview together with any heading it opens,
                ' so a heading always lands on the same page as its first question.
                Dim PrintLinesPreview As New List(Of String)
                Dim HeighCount As Integer = 0, HalflineLineCount As Integer = 0

                Dim QuesHeading As String = String.Empty
                Dim PointsCurrent As Integer = ModQues.QuesPointsFromNbr(ModSt.FileDriver("", False), FenvavoWorkbook_StudyQuizzes_Qds(Nbr).Nbr)
                If PointsCurrent <> PointsPrior Then
                    QuesHeading = "├\b1┤" & ((PointsCurrent + 1) * 10).ToString & " POINT QUESTIONS " & StringCreate("—", 20) & "├\b0┤"
                End If
                PointsPrior = PointsCurrent

                If QuesHeading <> String.Empty Then
                    ' Only the question at the top of the page goes without the line feed above
                    ' its heading.
                    If Nbr <> IStart Then
                        QuesHeading = vbLf & QuesHeading
                    End If
                    QuesHeading = QuesHeading & vbLf & "├Halfline┤"

                    Dim QuesHeadingLines As String() = RtzParse(e.Graphics, True, QuesHeading, TextSize.Width, 0.0!, 0.0!, False, False)
                    PrintLinesPreview.AddRange(QuesHeadingLines)
                    HeighCount += 1
                    HalflineLineCount += 1
                End If

                With FenvavoWorkbook_StudyQuizzes_FormatSettings
                    .ColorFlag = False
                    .Fontx = ModSettings.EnumSettingsFonts.Printed
                    ' Outside Junior, verses are always shown.
                    .ShowVerse = True
                End With

                Dim Left = QuesNbrDisplay(FenvavoWorkbook_StudyQuizzes_Qi, FenvavoWorkbook_StudyQuizzes_Qds(Nbr), Nbr, True, True)
                Dim Right = RtzFontx(ModSettings.EnumSettingsFonts.Printed, FenvavoWorkbook_StudyQuizzes_FormatSettings.FontSize, 0, 0, 0) & QuesFormat(EnumMarkupScheme.Rtz, e.Graphics, FenvavoWorkbook_StudyQuizzes_Qi, FenvavoWorkbook_StudyQuizzes_Qds(Nbr), Left, FenvavoWorkbook_StudyQuizzes_FormatSettings)

                Dim QuestionLines As String() = RtzParse(e.Graphics, True, Right, TextSize.Width, 0.0!, 0.0!, False, False)
                PrintLinesPreview.AddRange(QuestionLines)

                HeighCount += QuestionLines.Length
                ' Here half lines are counted from the ├Halfline┤ markers inside the formatted
                ' question, rather than added once per question.
                HalflineLineCount += IndexOfCount(Right, "├Halfline┤")

                Dim PrintHeightEstimated As Single = HeighCount * LineHeight + (HalflineLineCount * (LineHeight / 2))

                ' Example: with PrintHeightLeft 600 and 540 already used, a question estimated at
                ' 70 gives 610 > 600. IStart is left on that question, so it opens the next page.
                If PrintHeightUsed + PrintHeightEstimated > PrintHeightLeft Then
                    IStart = Nbr
                    e.HasMorePages = True
                    Exit For
                Else
                    PrintLinesPreview.Add("├Halfline┤")
                    PrintLines(e.Graphics, PrintLinesPreview.ToArray, 0.0!)
                    ' Once drawn, the question's height plus the half-line spacer after it is
                    ' charged against the page.
                    PrintHeightUsed += PrintHeightEstimated + (LineHeight / 2)
                End If

                If Nbr < FenvavoWorkbook_StudyQuizzes_Qds.Length - 1 Then

                    Dim Setx = FenvavoWorkbook_StudyQuizzes_Qds(Nbr + 1).Setx

                    ' When the next question belongs to a different set, the page ends even if
                    ' room remains, so every set starts on a fresh page. After the last question
                    ' neither exit is taken, and HasMorePages keeps its default of False.
                    If Setx <> FenvavoWorkbook_StudyQuizzes_Qds(Nbr).Setx Then
                        IStart = Nbr + 1
                        e.HasMorePages = True
                        Exit For
                    End If

                End If

            Next

        End If

    End Sub

#End Region

#Region "LocateThisVerse"
    ''' <summary>
    ''' Fills HoldEntrys with the verse entries that the Locate This Verse pages walk, and sets
    ''' IMax; PrintPage reads both.
    ''' </summary>
    Private Sub FenvavoWorkbook_LocateThisVerse_Init()

        Dim JumpToConfig As ModSt.EnumJumpConfig

        ' Beginnings sort alphabetically and endings reverse-alphabetically; any other config
        ' leaves JumpToConfig at its enum default.
        Select Case FenvavoWorkbookConfig
            Case EnumFenvavoWorkbookConfig.LocateThisVerseBeginnings
                JumpToConfig = ModSt.EnumJumpConfig.Alphabetical

            Case EnumFenvavoWorkbookConfig.LocateThisVerseEndings
                JumpToConfig = ModSt.EnumJumpConfig.ReverseAlphabetical

        End Select

        Dim FenvavoWorkbookEntrysBase As ModSt.StructEntry() = ModSt.JumpToEntry(HoldRefxs, JumpToConfig, False, "")

        If ModSt.ForceBreakdownMode = True Then
            ' In force-breakdown mode the entries are re-sorted in AlphaBySection order before
            ' being stored, matching the section headings that PrintPage draws in that mode.
            ForceBreakdownEntrysSort(FenvavoWorkbookEntrysBase, ModCommon.EnumSortOrder.AlphaBySection)
        End If

        HoldEntrys = FenvavoWorkbookEntrysBase
        ' IMax is the last valid index, not the count: 40 entries give 39, and PrintPage loops Ndx
        ' up to IMax inclusive.
        IMax = HoldEntrys.GetUpperBound(0)

    End Sub

    Private Sub FenvavoWorkbook_LocateThisVerse_PrintPage(e As PrintPageEventArgs)

        Dim PrintFontx As ModSettings.EnumSettingsFonts, FontSizeFenvavo As Single, FontSizeOther As Single

        Dim TextSize As New Size(LayoutMarginBounds.Width, CInt(LayoutMarginBounds.Height - TopOfPageY))

        PrintGutterLeft = CalcGutter(PageCount)

        ' These are column widths in layout units for the book abbreviation, the chapter number,
        ' the extra box width and the answer blank; the Select on FenvavoWorkbookConfig places
        ' them.
        Const MiniWidth As Integer = 40

        Const ExampleWidth As Integer = 15

        Const FormAdd As Integer = 5

        Const NumberWidth As Integer = 55

        Dim ExampleXStart As Integer
        Dim ExampleXEnd As Integer
        Dim FormXStart As Integer
        Dim FormxEnd As Integer

        ' Only Lg sets PrintFontx; on Sm and Xs it keeps its default. The column positions after
        ' this Select hold for every size.
        Select Case InResourceParams.PaperSize
            Case EnumPaperSize.Lg
                Select Case ModInfo.Orgcodex
                    Case EnumOrgcodex.UPCJR
                        ' Both organisation codes use the same Tahoma sizes: 13 pt for verse text
                        ' and 11.5 pt for the reference.
                        PrintFontx = ModSettings.EnumSettingsFonts.Tahoma
                        FontSizeOther = 11.5!
                        FontSizeFenvavo = 13.0!

                    Case EnumOrgcodex.UPCSR
                        PrintFontx = ModSettings.EnumSettingsFonts.Tahoma
                        FontSizeOther = 11.5!
                        FontSizeFenvavo = 13.0!

                End Select

            Case EnumPaperSize.Sm, EnumPaperSize.Xs
                FontSizeOther = 8.0!
                FontSizeFenvavo = 9.0!
        End Select

        Select Case FenvavoWorkbookConfig
            Case EnumFenvavoWorkbookConfig.LocateThisVerseBeginnings
                ' Beginnings run left to right: the reference starts at 0, the chapter number is
                ' right-justified in 40..55, and verse text starts at 110.
                ExampleXStart = 0
                FormXStart = MiniWidth
                FormxEnd = FormXStart + ExampleWidth
                ExampleXEnd = FormxEnd + NumberWidth

            Case EnumFenvavoWorkbookConfig.LocateThisVerseEndings
                ' Endings mirror this against the right edge. With TextSize.Width 700, the chapter
                ' sits in 630..645, the reference starts at 590 and verse text ends at 580,
                ' leaving 55 for the blank.
                FormxEnd = TextSize.Width - NumberWidth
                FormXStart = FormxEnd - ExampleWidth
                ExampleXStart = FormXStart - MiniWidth
                ExampleXEnd = ExampleXStart - 10

        End Select


        If IStart > IMax Then
            ' Once every entry has been printed, the page is drawn as a filler, with its header
            ' and footer but no entries.
            FillerPageFlag = True
        End If

        Dim FontFenvavo As New Font(ModSettings.SettingsFonts(0, PrintFontx).Font.Name, FontSizeFenvavo)

        ' The row pitch is 90% of the measured text height, so 20 becomes 18; every vertical step
        ' and fit test uses it.
        Dim PositionTextHeight As Integer = CInt(MeasureTextHeight(e.Graphics, "X", FontFenvavo) * 0.9)

        Dim LastHeadingKeys As Integer(), LayoutY As Single = FenvavoWorkbook_HeaderHeight, StartRef As Integer = IStart
        ' LastHeadingKeys holds, per column, the chapter or section key whose heading was drawn
        ' last. Starting at -1 means each column opens with a heading unless its first key is -1.
        ' StartRef keeps the page's first entry.
        LastHeadingKeys = Enumerable.Repeat(-1, LayoutColMax + 1).ToArray

        For Col As Integer = 0 To LayoutColMax - 1

            ' Columns split the full page width evenly: a width of 850 with two columns gives
            ' offsets 0 and 425.
            LayoutOffsetX = CInt(Col * PdocLocal.DefaultPageSettings.Bounds.Width / LayoutColMax)

            Dim Subject As String = "Chapter"
            If ModSt.ForceBreakdownMode = True Then
                Subject = "Section"
            End If

            Dim FenvavoWorkbookHeader As String = String.Empty,
                FenvavoWorkbookDescription As String = String.Empty

            Select Case FenvavoWorkbookConfig
                Case EnumFenvavoWorkbookConfig.LocateThisVerseBeginnings
                    Select Case ModInfo.Orgcodex
                        Case EnumOrgcodex.UPCJR
                            FenvavoWorkbookHeader = Quotes("Locate This Verse by " & Subject & " Exercise")

                        Case EnumOrgcodex.UPCSR
                            FenvavoWorkbookHeader = Quotes("Quotation Completion Work Exercise")

                    End Select

                    FenvavoWorkbookDescription = "Fill in the verse number for these unique beginnings by " & Subject.ToLower
                Case EnumFenvavoWorkbookConfig.LocateThisVerseEndings
                    FenvavoWorkbookHeader = "Verse Ending Work Exercise"
                    FenvavoWorkbookDescription = "Fill in the verse number for these verse endings by " & Subject.ToLower
            End Select

            Fenvavo_Header(e, TextSize.Width, InResourceParams.Resource, EnumResource.FENVAVOWorkbook, InTheme, FenvavoWorkbookHeader, FenvavoWorkbookDescription, "", PrintedPageCount, LayoutOffsetX)

            Dim PrintY2 As Integer = CInt(LayoutY), LastNdx As Integer

            ' Every column restarts from StartRef, so each column lays out the same run of
            ' entries.
            IStart = StartRef

            If Not FillerPageFlag Then

                For Ndx As Integer = IStart To IMax
                    UpdateProgress(True, Ndx, IMax, "")
                    ' By default an entry only needs to fit one row.
                    Dim ChaptersToCover As Integer = 1

                    Dim ChapterKey As Integer = TextData.Verses(HoldEntrys(Ndx).Locations(0).Refx).ChapterKey
                    Dim BookKey As Integer = TextData.Chapters(ChapterKey).BookKey
                    Dim Chapter As String = TextData.Chapters(ChapterKey).Nbr.ToString
                    Dim Mini As String = TextData.Books(BookKey).Mini

                    Dim Beg As Integer = 0, Verses As Integer = 0, MiniSection As String = String.Empty

                    If ModSt.ForceBreakdownMode Then
                        ' In force-breakdown mode the groups are sections. _Sectionx less one
                        ' indexes ForceBreakdownModeSections, and the verse count spans the
                        ' locators inclusively, so 120 to 135 gives 16.
                        Beg = TextData.Verses(HoldEntrys(Ndx).Locations(0).Refx)._Sectionx - 1
                        Dim VerseCount As Integer = TextData.Verses(ForceBreakdownModeSections(Beg).RefxHigh)._Locator - TextData.Verses(ForceBreakdownModeSections(Beg).RefxLow)._Locator + 1
                        Verses = VerseCount
                        MiniSection = ForceBreakdownModeSections(Beg)._SectionId
                    Else
                        Beg = ChapterKey
                        Verses = TextData.Chapters(ChapterKey).VerseCount
                        MiniSection = TextData.Chapters(ChapterKey).Full
                    End If

                    If Ndx <> IStart And Beg <> LastHeadingKeys(Col) Then
                        ' A new group that is not the first entry on the page must fit its heading
                        ' plus all of its verses.
                        ChaptersToCover = 1 + Verses
                    End If

                    Dim ChapterHeight As Single = ChaptersToCover * PositionTextHeight
                    Dim HeightLeft As Single = (LayoutMarginBounds.Height - PrintFooterHeight - PrintFooterGap) - PrintY
                    Dim HeightTenLines As Single = 10 * PositionTextHeight

                    ' Only groups shorter than ten rows are kept whole. With a row of 18, a 7-row
                    ' group (126) moves to the next page when less than 126 remains, while a
                    ' 26-row group (468) starts here regardless.
                    If ChapterHeight < HeightTenLines And ChapterHeight > HeightLeft Then
                        e.HasMorePages = True
                        Exit For
                    End If

                    ' Sets the verse colour and the verse font before any text of this entry is
                    ' printed.
                    PrintLines(e.Graphics, New String() {RtzColorx(ModSettings.EnumSettingsColors.TextVerse, False) & RtzFontx(PrintFontx, FontSizeFenvavo, 0, 0, 0)}, 0.0!)

                    ' A heading is drawn when the group key differs from the column's last one: a
                    ' rounded box holding the chapter name or section id at PrintY2, after which
                    ' PrintY2 moves one row down.
                    If Beg <> LastHeadingKeys(Col) Then

                        Dim ChapterLine As String = "├Y" & PrintY2.ToString & "┤" & RtzBoxONx(EnumBoxStyle.Round, ModSettings.EnumSettingsColors.Null, ModSettings.EnumSettingsColors.Black, ModSettings.EnumSettingsColors.White, False) & MiniSection & "├BoxOFF┤"

                        ChapterLine = ChapterLine & FenvavoWorkbook_ChapterHeadingAdd(Beg, PrintFontx, FontSizeFenvavo)

                        PrintLines(e.Graphics, New String() {ChapterLine}, 0.0!)

                        PrintY2 += PositionTextHeight

                    End If

                    Dim FenvavoWorkbookContinuation As String = String.Empty

                    ' Entries whose verse reference is in SubsetDivisionRefs get no answer box.
                    If Not SubsetDivisionRefs.Contains(TextData.Verses(HoldEntrys(Ndx).Locations(0).Refx).Ref) Then

                        Dim Line As String = String.Empty

                        ' The Line suffix depends only on paper size; Lg and Sm/Xs are the only
                        ' cases, and any other size leaves it empty.
                        Select Case InResourceParams.PaperSize
                            Case EnumPaperSize.Lg
                                Line = "~2~0~2"

                            Case EnumPaperSize.Sm, EnumPaperSize.Xs
                                Line = "~1~0~1"

                        End Select

                        ' The box X adds the column offset, the reference start and the page
                        ' gutter, and its Y follows PrintY2.
                        Dim XFromLocationFormLine As Single = LayoutOffsetX + ExampleXStart + PrintGutterLeft
                        Dim YFromParagraphAboveFormLine As Single = CSng(PositionTextHeight * 0.6)
                        ' The box width is MiniWidth + ExampleWidth + FormAdd = 40 + 15 + 5 =
                        ' 60. It sits 4 below the text line.
                        Dim LineFomPattern As String = "├Y" & (PrintY2 + 4).ToString & "┤" & "├X" & XFromLocationFormLine.ToString & "┤" & "├ZDrawRectangle§" & (MiniWidth + ExampleWidth + FormAdd).ToString & "~" & YFromParagraphAboveFormLine.ToString & "~" & 27 & "~" & 17 & Line & "┤"

                        PrintLines(e.Graphics, New String() {LineFomPattern}, 0.0!)

                    End If

                    ' This reference part is shared by both layouts: the book abbreviation at the
                    ' reference start, the chapter right-justified between FormXStart and
                    ' FormxEnd, then a colon and the blank for the verse number.
                    Dim FenvavoWorkbookRight As String = "├Y" & PrintY2.ToString & "┤" & "├X" & (LayoutOffsetX + ExampleXStart).ToString & "┤" & RtzFontx(PrintFontx, FontSizeOther, 0, 0, 0) & Mini & RtzJustify(e.Graphics, HorizontalAlignment.Right, Chapter, LayoutOffsetX + FormXStart, FormxEnd - FormXStart, "") & ": _____"

                    Select Case FenvavoWorkbookConfig
                        Case EnumFenvavoWorkbookConfig.LocateThisVerseBeginnings
                            ' Beginnings take words 1 through JumpBeg of the verse and place them
                            ' after the reference, at ExampleXEnd.
                            Dim Verse As String = ParseWords(TextData.Verses(HoldEntrys(Ndx).Locations(0).Refx).Text,
                                                                        1,
                                                                        TextData.Verses(HoldEntrys(Ndx).Locations(0).Refx).JumpBeg, True, False)
                            FenvavoWorkbookContinuation = FenvavoWorkbookRight & "├X" & ExampleXEnd.ToString & "┤" & Verse

                        Case EnumFenvavoWorkbookConfig.LocateThisVerseEndings

                            Dim VerseReconstruct = ""
                            Dim VerseReconstructedMeasure As Single = 0
                            Dim VerseQdsText As String = TextData.Verses(HoldEntrys(Ndx).Locations(0).Refx).Text

                            Dim Parse As ModCommon.StructParse() = ModCommon.ParseGeneric(VerseQdsText, 0, False, "")

                            ' Words are taken from the last one backward, down to index 1, while
                            ' their measured widths total at most 700. For example, widths 300,
                            ' 250 and 200 from the end stop after two words at 550, because 750
                            ' would exceed 700.
                            For N = Parse.GetUpperBound(0) To 1 Step -1
                                Dim ParseWord As String = Parse(N).Bef & Parse(N).Word & Parse(N).Aft

                                Dim VerseReconstructedWord As Single = MeasureTextWidth(e.Graphics, ParseWord, FontFenvavo)

                                If VerseReconstructedMeasure + VerseReconstructedWord <= 700 Then
                                    VerseReconstructedMeasure = VerseReconstructedMeasure + VerseReconstructedWord
                                    VerseReconstruct = ParseWord & VerseReconstruct
                                    ' Reaching the word at JumpEnd opens underlining there, so the
                                    ' underline runs from that word to the end of the verse. If
                                    ' the width limit stops the loop first, nothing is underlined.
                                    If N = TextData.Verses(HoldEntrys(Ndx).Locations(0).Refx).JumpEnd Then
                                        VerseReconstruct = "├\ul1┤" & VerseReconstruct
                                    End If
                                Else
                                    Exit For
                                End If
                            Next N

                            ' The closing underline tag is appended in every case.
                            VerseReconstruct = VerseReconstruct.Trim & "├\ul0┤"

                            ' The ending text is right-justified into the span that starts at the
                            ' column offset and is ExampleXEnd wide, and it precedes the reference
                            ' part.
                            FenvavoWorkbookContinuation = RtzJustify(e.Graphics, HorizontalAlignment.Right, VerseReconstruct, LayoutOffsetX, ExampleXEnd, "") & FenvavoWorkbookRight

                    End Select

                    PrintLines(e.Graphics, New String() {(FenvavoWorkbookContinuation)}, 0.0!)
                    If Ndx < IMax Then
                        ' A division-end message may be printed between this entry and the next;
                        ' when it is, 1.5 extra rows are skipped.
                        If FenvavoWorkbook_DivisionEndsMessagePrint(e.Graphics, LayoutMarginBounds.Width, HoldEntrys(Ndx).Locations(0).Refx, HoldEntrys(Ndx + 1).Locations(0).Refx) Then
                            PrintY2 = CInt(PrintY2 + (PositionTextHeight * 1.5))
                        End If
                    End If

                    PrintY2 += PositionTextHeight

                    ' Recording the key stops the next entry in the same group from drawing the
                    ' heading again.
                    LastHeadingKeys(Col) = Beg

                    ' LastNdx lets printing resume just after the last entry drawn.
                    LastNdx = Ndx
                Next Ndx

                ' After an early exit at a page break, this points IStart at the first unprinted
                ' entry.
                IStart = LastNdx + 1
            End If

            ' Each column gets its own footer when FooterFlag is set. The footer uses Permitted
            ' only for the NorvoVex program id.
            If InResourceParams.FooterFlag Then
                PrintFooter(e,
                                  If(ProgInfo.Id = EnumProgId.NorvoVex, ModListViewExReport.EnumReportsFooter.Permitted, ModListViewExReport.EnumReportsFooter.Prohibited),
                                  "",
                                  PrintFontx,
                                  TextSize.Width,
                                  e.MarginBounds.Height,
                                  True,
                                  FillerPageFlag)
            End If

        Next Col
        ' As with Junior quizzes, an odd PageCount requests one more page; once the entries have
        ' run out, that page is drawn as a filler.
        If IsOdd(PageCount) Then
            e.HasMorePages = True
        End If

        ' The font is disposed only after all columns, because each column measures verse endings
        ' with it.
        FontFenvavo.Dispose()

    End Sub

#End Region 'LocateThisVerse
    ''' <summary>
    ''' Prepares the First and Last Words pages by loading verses through FenvavoVersesGet, passing
    ''' whether force-breakdown mode is on.
    ''' </summary>
    Private Sub FenvavoWorkbook_FirstAndLastWords_Init()

        Call FenvavoVersesGet(ModSt.ForceBreakdownMode)

    End Sub

#End Region

End Module
