' Lays out pages of study questions and answers in two stacked columns, as a print-page handler
' that keeps its place in module state (IStart, ICommitted, PrintY and the per-layout printed
' lists) between calls. Each question from IStart to IMax is turned into wrapped rich-text lines
' for an optional section heading, the question and its answer. These are measured and held in
' parallel lists while a column is chosen that keeps both columns balanced and under a height
' limit. A chapter change or an entry that will not fit commits the held block, which prints a
' chapter header, the entries and a divider line. The page then either continues below or ends,
' setting IStart and HasMorePages for the next call; SqStacked_ColHeight gives the column heights
' for both the placement test and the committed block.
Imports System.Drawing.Printing

Partial Module Rsc

    'Various

    Private Sub SqStacked_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        'Columnar layout, question text in one cell, answer in adjacent extended cell. 
        'Follows query order.
        Dim LayoutMarginSize As New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height + PrintHeightAdjust - TopOfPageY)

        ' The gutter is recomputed from PageCount on every page. Once all questions are used, a
        ' Pririlor page is marked as a filler so that it prints only a header.
        PrintGutterLeft = CalcGutter(PageCount)
        If IStart > IMax And ProgInfo.Id = EnumProgId.Pririlor Then
            FillerPageFlag = True
        End If

        ' Each layout column restarts from the same PrintY and IStart, so every layout copy prints
        ' the same run of questions. IStart and PrintY are left as the last copy set them.
        Dim SavestartY As Single = PrintY
        Dim SaveIStart As Integer = IStart
        For LayoutCol As Integer = 0 To LayoutColMax - 1
            PrintY = SavestartY
            IStart = SaveIStart
            ' Layout copies split the full page width evenly. For example, a width of 850 with
            ' LayoutColMax 2 gives offsets 0 and 425.
            LayoutOffsetX = CInt(LayoutCol * (PdocLocal.DefaultPageSettings.Bounds.Width) / (LayoutColMax))

            If FillerPageFlag Then
                PrintHeaderAlternating(e.Graphics, ResourceDescrip(EnumResource.Sq), "", PrintedPageCount, LayoutMarginSize.Width, 0, True, TopOfPageY, FillerPageFlag, True, False)
            Else

                Dim Factor As Single = CalcFactor()
                Dim ScaleFactor As Single = CalcScale(InResourceParams.PaperSize)
                Dim FontSizeText As Single = CSng(8.5 * ScaleFactor * Factor)
                Dim FontSizeQuest As Single = CSng(8.5 * ScaleFactor * Factor)
                Dim FontSizeAnswer As Single = CSng(8.5 * ScaleFactor * Factor)
                Dim FontSizeNumber As Single = CSng(8 * ScaleFactor * Factor)
                Dim LeadingText As Single = FontSizeQuest
                ' Each of the two stacked columns gets half the margin width. QuestStandardMarginX
                ' is the x of the divider line, and column 1 starts one separator width to its
                ' right.
                Dim WidePage As Single = CSng(LayoutMarginSize.Width / 2)
                Dim OffsetX As Single = 0

                Dim QuestNumberWidth As Single = ModCommon.MeasureWidth("99", New Font(SettingsFonts(EnumSettingsFonts.Text, 0).Font.Name, CSng(LeadingText * 1.2)))
                Dim QuestWidth As Single = QuestNumberWidth + 5 * Factor
                Dim QuestNumberSeparatorWidth As Single = 7 * Factor
                Dim QuestStandardMarginX As Single = LayoutOffsetX + WidePage + QuestNumberSeparatorWidth

                Dim LeadingTextNumber As Single = 20 * Factor
                Dim QuestMaxWidthText As Integer = CInt(WidePage - QuestWidth - LeadingTextNumber)
                Dim TextNumberIndent As Integer = CInt(QuestWidth + 10 * Factor)
                ' The checkbox glyph width fixes where answer text starts, after the number indent
                ' and the box, so answer lines wrap narrower than question lines.
                Dim CheckWidth As Integer = ModCommon.MeasureTextWidth(e.Graphics, "}", New Font(SettingsFonts(EnumSettingsFonts.Text, EnumSettingsLetter.Checkbox).Font.Name, FontSizeAnswer))
                Dim AnswerIndentX As Integer = CInt(TextNumberIndent + CheckWidth + 5 * Factor)
                Dim QuestMaxWidthAnswer As Integer = CInt(WidePage - AnswerIndentX - LeadingTextNumber)

                Dim OffsetY As Integer = 0
                Dim ColMax As Integer = 0

                Dim QuestLineHeight As Single = ModCommon.MeasureTextHeight(e.Graphics, "X", New Font(SettingsFonts(EnumSettingsFonts.Text, 0).Font.Name, FontSizeQuest))
                Dim AnswerLineHeight As Single = ModCommon.MeasureTextHeight(e.Graphics, "X", New Font(SettingsFonts(EnumSettingsFonts.Text, 0).Font.Name, FontSizeAnswer))

                Dim VerticalSpacingBig As Single = 20 * Factor
                Dim VerticalSpacingSmall As Single = 15 * Factor
                Dim OptionLineCount As Integer = CInt(PrintHeaderAlternatingHeight)
                Dim ColumnHeightMax As Integer
                Dim FirstChapter As Boolean

                ' When this page continues the chapter of the previous question, no chapter header
                ' is needed at the top, so only one header height is reserved instead of two.
                If IStart > 0 AndAlso TextData.Verses(StudyQuestionsSqs(IStart).Refx).ChapterKey = TextData.Verses(StudyQuestionsSqs(IStart - 1).Refx).ChapterKey Then
                    ColumnHeightMax = CInt(LayoutMarginSize.Height - OptionLineCount - VerticalSpacingSmall)
                    FirstChapter = False
                Else
                    ColumnHeightMax = CInt(LayoutMarginSize.Height - OptionLineCount * 2 - VerticalSpacingSmall)
                    FirstChapter = True
                End If
                ' Both keys start at the first question's chapter, so the first question never
                ' counts as a chapter change. FirstChapterKey is kept for the chapter list in the
                ' page header.
                Dim FirstChapterKey As Integer = TextData.Verses(StudyQuestionsSqs(IStart).Refx).ChapterKey, LastChapterKey As Integer = TextData.Verses(StudyQuestionsSqs(IStart).Refx).ChapterKey

                'Set y coordinate
                PrintY = ModCommon.TopOfPageY

                OffsetY = CInt(PrintY)

                ' These parallel lists hold the block not yet printed; the same index in each
                ' describes one question. Its lines are joined with "~" and split again at print
                ' time.
                Dim HoldSqx As New List(Of Integer)
                Dim HoldRefx As New List(Of Integer)
                Dim HoldText As New List(Of String)
                Dim HoldAnswer As New List(Of String)
                Dim HoldHeight As New List(Of Single)
                Dim HoldColX As New List(Of Integer)
                Dim AnswerFont As Font = Nothing

                ' Sections and verse references tagged during this block are tracked apart from
                ' the printed lists, so each is shown once per layout copy. They are moved into
                ' the printed lists only when a block is committed and the page continues.
                Dim CurrentSectionxs(1) As List(Of Integer)
                Dim CurrentRefxs(1) As List(Of Integer)
                For ColIndex As Integer = 0 To 1
                    CurrentSectionxs(ColIndex) = New List(Of Integer)
                    CurrentRefxs(ColIndex) = New List(Of Integer)
                Next

                For i As Integer = IStart To IMax

                    'Update progress.
                    ModCommon.UpdateProgress(True, i, IMax, "")

                    Dim Chapterkey As Integer = TextData.Verses(StudyQuestionsSqs(i).Refx).ChapterKey

                    'Section head.
                    Dim HeadingRtz() As String = Nothing
                    ' A heading is emitted only when the verse opens a section that has been
                    ' neither printed nor queued for this layout copy.
                    If RefxStartsSection(StudyQuestionsSqs(i).Refx, 0, False) AndAlso (Not PrintedSectionxs(LayoutCol).Contains(TextData.Verses(StudyQuestionsSqs(i).Refx)._Sectionx) And Not CurrentSectionxs(LayoutCol).Contains(TextData.Verses(StudyQuestionsSqs(i).Refx)._Sectionx)) Then
                        CurrentSectionxs(LayoutCol).Add(TextData.Verses(StudyQuestionsSqs(i).Refx)._Sectionx)
                        Dim Rtz As String = "├cf" & 0 & "┤" &
                            RtzFontx(EnumSettingsFonts.Text, FontSizeText, -1, -1, 0) &
                            TextData.Sections(TextData.Verses(StudyQuestionsSqs(i).Refx)._Sectionx).Heading
                        HeadingRtz = RtzParse(e.Graphics, True, Rtz, QuestMaxWidthText, 0, 0, False, False)
                    End If

                    'Refx.
                    Dim RefxString As String = String.Empty
                    ' Only the first question on a verse carries its "[refx]" tag. At print time
                    ' the tag is swapped for a memory dot with the verse number.
                    If Not PrintedRefxs(LayoutCol).Contains(StudyQuestionsSqs(i).Refx) And Not CurrentRefxs(LayoutCol).Contains(StudyQuestionsSqs(i).Refx) Then
                        CurrentRefxs(LayoutCol).Add(StudyQuestionsSqs(i).Refx)
                        RefxString = "[" & StudyQuestionsSqs(i).Refx.ToString & "]"
                    End If

                    'Question.
                    Dim Question As String = ModCommon.BracketsDelete("<>", StudyQuestionsSqs(i).Question, "", 0, -1, False).Trim
                    Question = Question.Replace("|", "")
                    Dim Truncated As String = String.Empty
                    ModCommon.Truncate(Question, "/", Truncated)
                    If Truncated <> "" Then
                        Question = Truncated
                    End If
                    Dim HiliteMode1 As New ModSt.StructHiliteMode
                    HiliteMode1.Mode = EnumHiliteMode.None
                    HiliteMode1.Refxs = ModSt.RefxsInit(StudyQuestionsSqs(i).Refx, 0)
                    Dim Beginx As String = RtzFontx(EnumSettingsFonts.Standard, FontSizeQuest, 0, 0, 0)
                    Dim QuestionRtz() As String = RtzParse(e.Graphics, True, Question, QuestMaxWidthText, 0, 0, False, False)

                    'Hiliting & formatting.
                    For j As Integer = 0 To QuestionRtz.Length - 1
                        QuestionRtz(j) = HiliteFormat(QuestionRtz(j), HiliteMode1, Nothing, False, Nothing, 0, 0, FontSizeQuest, "")
                    Next

                    ' The reference tag and the standard font code go in front of the first
                    ' question line, ahead of any heading lines added next.
                    QuestionRtz(0) = RefxString & Beginx & QuestionRtz(0)

                    'Add section head.
                    If Not HeadingRtz Is Nothing Then
                        Dim Present As New List(Of String)
                        Present.AddRange(HeadingRtz)
                        Present.AddRange(QuestionRtz)
                        QuestionRtz = Present.ToArray()
                    End If

                    Dim QuestionHeight As Single = QuestionRtz.Length * QuestLineHeight

                    'Answer.
                    Dim Answer As String = ModCommon.BracketsDelete("[]", StudyQuestionsSqs(i).Answer, "", 0, -1, False)
                    Answer = Answer.Trim
                    ' Each answer gets a fresh bold font, and the previous one is disposed first.
                    ' PrintFont is set to it as shared state for the printing routines.
                    If AnswerFont IsNot Nothing Then AnswerFont.Dispose()
                    AnswerFont = New Font(SettingsFonts(EnumSettingsFonts.Text, 0).Font.Name, FontSizeAnswer, FontStyle.Bold)
                    PrintFont = AnswerFont

                    Dim AnswerRtz() As String = RtzParse(e.Graphics, True, Answer, QuestMaxWidthAnswer, 0, 0, False, False)
                    Dim AnswerHeight As Single = AnswerRtz.Length * AnswerLineHeight

                    ' An entry's height is its question lines plus answer lines. The divider gap
                    ' is added later, per question, by SqStacked_ColHeight.
                    Dim LineHeight As Single = QuestionHeight + AnswerHeight

                    Dim ColHeight(1) As Single
                    ' -1 tells SqStacked_ColHeight to record the first entry in column 1. It stays
                    ' -1 when column 1 is empty.
                    Dim ColMarkFirstInRow2 As Integer = -1
                    If HoldHeight.Count > 0 Then
                        SqStacked_ColHeight(HoldColX, HoldHeight, FontSizeNumber, ColHeight, ColMarkFirstInRow2)
                    End If

                    Dim Commit As Boolean = False, Force As Boolean = False
                    Dim ThisColx As Integer = -1

                    Select Case True
                        'A new chapter.
                        Case Chapterkey <> LastChapterKey
                            Commit = True
                            If TextData.Chapters(Chapterkey).BookKey <> TextData.Chapters(LastChapterKey).BookKey Then
                                Force = True
                            End If
                        ' Column 1 takes the entry if it stays no taller than column 0, or if this
                        ' is the page's second question, and it stays under the limit. For
                        ' example, with column 0 at 120, column 1 at 60 and an entry of 50, 110 is
                        ' at most 120, so it goes right.
                        Case (LineHeight + ColHeight(1) <= ColHeight(0) Or i = IStart + 1) And LineHeight + ColHeight(1) <= ColumnHeightMax
                            ThisColx = 1
                        ' Otherwise the top entry of column 1 moves to the bottom of column 0 if
                        ' both columns then fit. Raw held heights are used here. For example, with
                        ' column 0 at 100, column 1 at 90 (its top entry 40), a new entry of 50
                        ' and a limit of 160, the test is 140 and 100, so the move happens.
                        Case ColMarkFirstInRow2 >= 0 AndAlso (ColHeight(0) + HoldHeight(ColMarkFirstInRow2) <= ColumnHeightMax And ColHeight(1) - HoldHeight(ColMarkFirstInRow2) + LineHeight <= ColumnHeightMax)
                            HoldColX(ColMarkFirstInRow2) = 0
                            ThisColx = 1
                        ' Column 0 is filled first only while column 1 is still empty. Once column
                        ' 1 holds entries, the new entry goes there or a commit follows.
                        Case ColMarkFirstInRow2 = -1 AndAlso ColHeight(0) + LineHeight <= ColumnHeightMax
                            ThisColx = 0
                        Case Else
                            ' No placement fits, so the held block is printed and the page ends.
                            Commit = True
                            Force = True
                    End Select

                    ' The last question is added to the block here, because the page will end
                    ' before the normal add below runs.
                    If Not Commit And (i = IMax) Then
                        HoldSqx.Add(i)
                        HoldRefx.Add(StudyQuestionsSqs(i).Refx)
                        HoldText.Add(Join(QuestionRtz, "~"))
                        HoldAnswer.Add(Join(AnswerRtz, "~"))
                        HoldHeight.Add(LineHeight)
                        HoldColX.Add(ThisColx)
                        Commit = True
                        Force = True
                        ICommitted = IMax
                    End If

                    If Commit Then
                        ' ColMax is the bottom of the previous block on this page, and 0 before
                        ' the first block.
                        OffsetY = ColMax
                        ' A chapter header is printed above the block, with big spacing before it.
                        ' Its title comes from LastChapterKey, the chapter of the held entries,
                        ' not of the question that caused the commit.
                        If FirstChapter Then

                            OffsetY += CInt(VerticalSpacingBig)
                            ModRtz.PrintLines(e.Graphics, New String() {"├Y" & OffsetY.ToString & "┤"}, 0)

                            'First chapter. Chapter descrip at top.
                            PrintHeaderAlternating(e.Graphics, TextData.Chapters(LastChapterKey).Full.ToUpper, "", 0, LayoutMarginSize.Width, 0, False, TopOfPageY, False, True, False)
                            OffsetY = CInt(PrintY + VerticalSpacingSmall)
                            FirstChapter = False
                        Else
                            ' A continued chapter gets no header text, only its height as space.
                            OffsetY += OptionLineCount
                        End If

                        Dim ColTop As Integer = OffsetY
                        ColMax = 0

                        Dim LayoutX As Integer = LayoutOffsetX
                        Dim StartOfRowColMark As Integer = -1
                        Dim ColY(1) As Single

                        For q As Integer = 0 To HoldText.Count - 1

                            ' Entries are held in column order, all column 0 then all column 1. A
                            ' change of column mark therefore resets y to the block top and moves
                            ' x to the right half.
                            If HoldColX(q) <> StartOfRowColMark Then
                                StartOfRowColMark = HoldColX(q)

                                OffsetY = ColTop
                                If HoldColX(q) = 1 Then
                                    LayoutX = CInt(QuestStandardMarginX + QuestNumberSeparatorWidth)
                                End If
                            End If

                            Dim sqx As Integer = HoldSqx(q)
                            StudyQuestionsSqs(sqx)._Printed = True

                            Dim QuestionRefx As Integer = HoldRefx(q)
                            Dim AllText() As String = HoldText(q).Split("~"c)
                            Dim AllAnswers() As String = HoldAnswer(q).Split("~"c)
                            Dim HoldLineHeight As Integer = CInt(HoldHeight(q))

                            Dim AnswerOffset As Integer = 0
                            ModRtz.RtzLinesX(AllText, LayoutX + QuestWidth)
                            ' A y code on the first line places the whole entry. OffsetY then
                            ' advances by its height plus FontSizeNumber, matching the
                            ' per-question gap added by SqStacked_ColHeight.
                            AllText(0) = "├Y" & OffsetY.ToString & "┤" & AllText(0)

                            'Handle insertion resource.
                            For w As Integer = 0 To AllText.Length - 1
                                Dim CheckExtract1 As String = String.Empty
                                ModCommon.BracketsDelete("[]", AllText(w), CheckExtract1, 0, -1, False)

                                If CheckExtract1 <> "" Then
                                    ' The character after the opening bracket starts the verse
                                    ' number, and Val reads its digits up to the closing bracket.
                                    Dim RefxInsert As Integer = CInt(Val(CheckExtract1.Substring(1)))
                                    Dim T1 As String = "├X" & (LayoutX + OffsetX).ToString & "┤" &
                                        RtzFontx(EnumSettingsFonts.Standard, LeadingText, -1, 0, 0) &
                                        "├ZMemoryDot§" & TextData.Verses(RefxInsert)._Memory & "~" & QuestNumberWidth.ToString & "~" & "0~" & TextData.Verses(RefxInsert).Nbr.ToString & "~┤" & "├X" & (LayoutX + QuestWidth).ToString & "┤"
                                    AllText(w) = AllText(w).Replace(CheckExtract1, T1)
                                End If
                            Next

                            'For each option.
                            For w As Integer = 0 To AllAnswers.Length - 1
                                ' Each answer line gets an arrow bullet at the number indent and
                                ' text at the answer indent.
                                AllAnswers(w) = ModSt.SqFormat(AllAnswers(w), New ModSt.StructHiliteMode, EnumSqBullet.Arrow, 0, LayoutX + TextNumberIndent, LayoutX + AnswerIndentX, AnswerOffset, 1, FontSizeAnswer, True, False, False, False)
                            Next

                            ModRtz.PrintLines(e.Graphics, AllText, 0)
                            ModRtz.PrintLines(e.Graphics, AllAnswers, 0)

                            OffsetY = OffsetY + (HoldLineHeight + FontSizeNumber)
                            ' ColY keeps the running bottom of each column, so the taller one sets
                            ' where the next block starts.
                            ColY(HoldColX(q)) = OffsetY
                        Next

                        SqStacked_ColHeight(HoldColX, HoldHeight, FontSizeNumber, ColHeight, ColMarkFirstInRow2)

                        Dim ColMaxY As Single
                        ' The taller column decides both the next block's top (ColMax) and the
                        ' height passed to the divider line (ColMaxY).
                        If ColY(0) >= ColY(1) Then
                            ColMax = CInt(ColY(0))
                            ColMaxY = ColHeight(0)
                        Else
                            ColMax = CInt(ColY(1))
                            ColMaxY = ColHeight(1)
                        End If
                        SqStacked_ColHeight(HoldColX, HoldHeight, FontSizeNumber, ColHeight, ColMarkFirstInRow2)

                        'Column vertical line.
                        ModRtz.PrintLines(e.Graphics, New String() {"├ZColumnline" & 0 & "~" & QuestStandardMarginX.ToString & "~" & ColTop.ToString & "~" & ColMaxY.ToString & "┤"}, 0)

                        ' The page ends on a forced commit, on the last question, or once the
                        ' block bottom passes three quarters of the height. For example, with a
                        ' height of 1000, this happens past 750. ICommitted is then the previous
                        ' question, so question i starts the next page.
                        If Force Or i = IMax Or ColMax > LayoutMarginSize.Height * 0.75 Then
                            e.HasMorePages = ICommitted < IMax
                            IStart = i
                            Exit For
                        Else
                            'Continue on this page with a new section.
                            HoldSqx = New List(Of Integer)
                            HoldRefx = New List(Of Integer)
                            HoldText = New List(Of String)
                            HoldAnswer = New List(Of String)
                            HoldHeight = New List(Of Single)
                            HoldColX = New List(Of Integer)
                            ThisColx = 0

                            'Add current section, refx to module list.
                            PrintedSectionxs(LayoutCol).AddRange(CurrentSectionxs(LayoutCol))
                            PrintedRefxs(LayoutCol).AddRange(CurrentRefxs(LayoutCol))

                            ' The next block on this page must fit in the height left below this
                            ' one, less spacing and room for its chapter header.
                            ColumnHeightMax = CInt(LayoutMarginSize.Height - ColMax - VerticalSpacingBig - OptionLineCount - VerticalSpacingSmall)

                            ' The new block prints a chapter header, and the current question
                            ' starts it in column 0.
                            FirstChapter = True
                        End If
                    End If

                    ' The current question joins the block after any commit, so the question that
                    ' triggered a continuing commit opens the next block.
                    HoldSqx.Add(i)
                    HoldRefx.Add(StudyQuestionsSqs(i).Refx)
                    HoldText.Add(Join(QuestionRtz, "~"))
                    HoldAnswer.Add(Join(AnswerRtz, "~"))
                    HoldHeight.Add(LineHeight)
                    HoldColX.Add(ThisColx)
                    LastChapterKey = Chapterkey
                    ICommitted = i

                Next

                'Chapter string.
                Dim ChapterList As String = String.Empty
                Dim CurBookKey As Integer = -1
                For i As Integer = FirstChapterKey To LastChapterKey
                    StringAddDelim(ChapterList, ", ")
                    ' CurBook is read from FirstChapterKey, so the book name appears only in front
                    ' of the first chapter number. The following numbers are appended with comma
                    ' separators.
                    Dim CurBook As Integer = TextData.Chapters(FirstChapterKey).BookKey
                    If CurBookKey = -1 Or CurBook <> CurBookKey Then
                        CurBookKey = CurBook
                        ChapterList &= TextData.Books(TextData.Chapters(i).BookKey).Full & " "
                    End If
                    ChapterList &= TextData.Chapters(i).Nbr.ToString
                Next

                PrintHeaderAlternating(e.Graphics, ResourceDescrip(EnumResource.Sq), ChapterList, PrintedPageCount, LayoutMarginSize.Width, 0, True, TopOfPageY, False, True, False)
            End If
        Next

        If Not e.HasMorePages Then
            ' With no further pages, IStart is moved past the end, which is what marks a later
            ' padding page as a filler.
            IStart = IMax + 1
        End If

        ' Pririlor pads to an even page count. Example: after page 5, one more page is requested,
        ' and it prints as a header-only filler because IStart > IMax. In a package, only the last
        ' resource is padded.
        If ProgInfo.Id = EnumProgId.Pririlor And IStart > IMax And InResourceParams.MakePageCountEvenFlag And ModCommon.IsOdd(PageCount) And (Not PackageFlag Or PackageCount = PackageResources.Count - 1) Then
            e.HasMorePages = True
        End If

        ' SampleCheck runs on every page, after HasMorePages is final.
        SampleCheck(e, PageCount, 2)

    End Sub

    ''' <summary>
    ''' Sums the held entry heights per column and adds one HeightQuesDivider for each entry. For
    ''' example, heights 30, 40 and 25 in columns 0, 0 and 1 with a divider of 8 give 86 and 33,
    ''' with a mark of 2. The mark is written only while the caller's value is -1, so a mark already
    ''' set is kept.
    ''' </summary>
    Private Sub SqStacked_ColHeight(ByVal HoldColx As List(Of Integer), ByVal HoldHeight As List(Of Single), ByVal HeightQuesDivider As Single, ByRef ColHeight() As Single, ByRef ColMarkFirstInRow2 As Integer)
        ColHeight(0) = 0
        ColHeight(1) = 0
        Dim QuestionCount() As Integer = {0, 0}
        For i As Integer = 0 To HoldHeight.Count - 1
            Dim col As Integer = HoldColx(i)
            ColHeight(col) += HoldHeight(i)
            QuestionCount(col) += 1
            If ColMarkFirstInRow2 = -1 And col = 1 Then
                ColMarkFirstInRow2 = i
            End If
        Next
        For i As Integer = 0 To 1
            If QuestionCount(i) > 0 Then
                ColHeight(i) += QuestionCount(i) * HeightQuesDivider
            End If
        Next
    End Sub


End Module
