' Lays out three printed resources that share module-level paging state: a bubble-answer test, a
' verse commentary, and the setup for concordances. The print-page handlers read IStart, print
' from that position, move IStart forward, and set e.HasMorePages while work remains up to IMax.
' Blanks_RangeInit builds a list of chapter and breakdown ranges of the kind BubbleTest_Printpage
' indexes by IStart / 2. For each new range, BubbleTest_Printpage reloads Blanks and calls
' BubbleTest_Process to fill BubbleTestTqs and BubbleTestTas before laying them out.
' Commentary_Init loads commentary rows and sets IMax, and Commentary_PrintPage walks those rows,
' passing comment text that did not fit on one page to the next through CommentaryCarryover.
' Concordance_Init picks font sizes and per-page limits, loads the concordances and sets IMax.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Module Rsc
	
	
    ''' <summary>
    ''' Walks breakdowns from index 1 upward; each one adds a Chapters range for every chapter not
    ''' listed yet, followed by its own Breakdown range. Example: if breakdown 1 spans chapters 3
    ''' and 4 and breakdown 2 spans chapters 4 and 5, the result is ch3, ch4, bd1, ch5, bd2, bd0,
    ''' bd0. A chapter shared by two breakdowns is listed only under the first one.
    ''' </summary>
    Private Function Blanks_RangeInit() As ModSt.StructRange()

        Dim BlanksRange() As ModSt.StructRange = Nothing
        Dim BlanksRangeCount As Integer
        ' Sized to the chapter upper bound so chapter indexes from RangeChapterxs can index it
        ' directly; a set mark keeps a chapter from being added twice.
        Dim ChapterMarks(ModSt.TextData.Chapters.GetUpperBound(0)) As Boolean

        With ModSt.TextData 'Add each breakdown
            For I As Integer = 1 To .Breakdowns.GetUpperBound(0)
                Dim Chapxs() As Integer = ModSt.RangeChapterxs(New ModSt.StructRange With {.Type = ModSt.EnumRangeType.Breakdown, .Breakdownx = I})
                For Each Chapterx As Integer In Chapxs 'Add each undone chapter
                    If Not ChapterMarks(Chapterx) Then
                        ChapterMarks(Chapterx) = True
                        ' The array grows by one slot per entry; BlanksRangeCount is always the
                        ' next free slot, so at the end it equals the number of entries.
                        ReDim Preserve BlanksRange(BlanksRangeCount)
                        With BlanksRange(BlanksRangeCount)
                            .Type = ModSt.EnumRangeType.Chapters
                            .Chapters = Chapterx.ToString
                        End With
                        BlanksRangeCount += 1
                    End If
                Next Chapterx
                ReDim Preserve BlanksRange(BlanksRangeCount)
                With BlanksRange(BlanksRangeCount) 'breakdown summary
                    .Type = ModSt.EnumRangeType.Breakdown
                    .Breakdownx = I
                End With
                BlanksRangeCount += 1
            Next I
        End With

        ' Always appends two Breakdownx 0 entries, so the result is never Nothing, even when the
        ' breakdown loop does not run.
        For J As Integer = 1 To 2 'book+psalms and two dividers
            ReDim Preserve BlanksRange(BlanksRangeCount)
            With BlanksRange(BlanksRangeCount)
                .Type = ModSt.EnumRangeType.Breakdown
                .Breakdownx = 0
            End With
            BlanksRangeCount += 1
        Next J

        Blanks_RangeInit = BlanksRange

    End Function

#Region "Bubble Test"

    'Printing

	Private Sub BubbleTest_Process(ByVal Range As ModSt.StructRange)

		'process blanks into arry
		
		If Not Blanks Is Nothing Then
			
			'pop blank test arrays
			ReDim BubbleTestTqs(BlanksMax - 1)
			' The answer array has one more slot than the question array (0 to BlanksMax, against
			' 0 to BlanksMax - 1); the answer trim below scans from index 1.
			ReDim BubbleTestTas(BlanksMax)
			
			'pop blank test quesitons by order of appearance until blanksreqd are allocated


            'initially all blanks were converted from the bible to blanks based upon verse serial position
            'a a restrcition was put on the creation of the blanks based upon serial count ratios of the
            'answers to the questions and the verses
            'now the procedure is reversed whereby the questions are uploaded in order of appearance
            'until the ratios have been fulfilled.
            'whereby previously because the verses were handled serially and some of them contained 
            'such a high concentration of questions, EM mdc and other high concentration books were forced out of the test

			For Each MatBlank As ModTest.StructBlanks In Blanks
				' TestBlanksAdd is given the running count as its starting position. If a blank's
				' allocation would take the total past BlanksMax, BlanksAssigned stays unchanged,
				' so the next blank is offered the same starting position.
				Dim AllocatedBlanks As Integer = ModTest.TestBlanksAdd(MatBlank, BlanksAssigned, False, BubbleTestTqs, BubbleTestTas)
				If AllocatedBlanks > 0 Then
					If BlanksAssigned + AllocatedBlanks <= BlanksMax Then
						BlanksAssigned += AllocatedBlanks
                        ' Stops as soon as exactly BlanksMax blanks are assigned; blanks that
                        ' would overshoot are passed over, and smaller ones later in Blanks may
                        ' still fill the remaining slots.
                        If BlanksAssigned = BlanksMax Then Exit For
					End If
				End If
			Next MatBlank
			
			' If the quota was not filled, the questions are cut just before the first empty Text.
			' Example: BlanksMax 60 with slots 0 to 44 filled gives ReDim (44), which leaves 45
			' entries. If slot 0 is empty, ReDim (-1) leaves a zero-length array.
			If BlanksAssigned <> BlanksMax Then
				
				'reduct dimensions of qa to as high as possible
				Dim TestTqMax As Integer = BubbleTestTqs.GetUpperBound(0)
				For I As Integer = 0 To TestTqMax
                    If BubbleTestTqs(I).Text = "" Then
                        ReDim Preserve BubbleTestTqs(I - 1)
                        Exit For
                    End If
                Next I

			End If
			
			' Answers are cut at the first Text that is Nothing, not an empty string as with the
			' questions. The scan starts at index 1, so slot 0 is always kept.
			Dim TestTaMax As Integer = BubbleTestTas.GetUpperBound(0)
			For A As Integer = 1 To TestTaMax
                If BubbleTestTas(A).Text Is Nothing Then
                    ReDim Preserve BubbleTestTas(A - 1)
                    Exit For
                End If
            Next A
			
			'sort questions on last name
			ModTest.TestMatAnswersAlpha(BubbleTestTas, BubbleTestTqs)
			' Runs after the answers are alphabetized, so the question order is mixed only once
			' the answer list is final.
			ModTest.TestMatQuestionsMix(ModTest.EnumTestSecType.Fitb, BubbleTestTqs)
			
		End If
		
	End Sub
	
    ''' <summary>
    ''' The parity of IStart picks the page kind. Under Georg, an even IStart loads range IStart / 2
    ''' and rebuilds the arrays, and the next, odd IStart prints the same arrays with PageFlag True,
    ''' which fills each bubble with its code. Example: IStart 4 loads BlanksRange(2), and IStart 5
    ''' reprints it with codes. Other programs never rebuild the arrays here, so they must already
    ''' be populated.
    ''' </summary>
    Private Sub BubbleTest_Printpage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim PageFlag As Boolean = ModCommon.IsOdd(IStart) 'True = Odd page = Print question section
        Dim BlankRangeDescrip As String = String.Empty
        If ModCommon.ProgInfo.Id = ModCommon.EnumProgId.Georg Then
            If Not PageFlag Then
                ' For even IStart the division is exact, so the implicit Double-to-Integer
                ' conversion under Option Strict Off adds no rounding.
                Dim BlankRangeX As Integer = IStart / 2
                BlankRangeDescrip = ModSt.RangeDescrip(BlanksRange(BlankRangeX), ModSt.EnumRefStyle.Full, False, False)
                Blanks = Blanks_Pop(EnumResource.BubbleTest, BlanksRange(BlankRangeX))
                BubbleTest_Process(BlanksRange(BlankRangeX))
            End If
        Else
            ' Outside Georg the description comes from the single range the caller asked for, with
            ' the trimmed subtitle on a second line.
            BlankRangeDescrip = ModSt.RangeDescrip(InResourceParams.Range, ModSt.EnumRefStyle.Full, False, False) & ControlChars.Lf & InResourceParams.Subtitle.Trim
        End If

        PrintHeader(e, ResourceDescrip(EnumResource.BubbleTest), BlankRangeDescrip, "", -1, e.MarginBounds.Width, 0, True, PageFlag, False)

        'reset progress
        ModCommon.UpdateProgress(True, IStart, IMax, "")

        ' Answers are printed in three columns, each a third of the margin width.
        Dim LineWidth As Integer = e.MarginBounds.Width / 3
        Dim RtfTemp() As String = Nothing
        Dim RtfPage As String = ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, 8, 0, 0, 0)
        Dim RtfTempHeight As Integer = ModRtz.PrintFont.GetHeight(e.Graphics)
        Dim RtfTempAllHeight As Integer


        'Test Answers
        '------------
        Dim TestaMax As Integer = BubbleTestTas.Length
        Dim AnswersPrinted As Integer
        ' A single pass adds every answer to AnswersPrinted, so TestaMax drops to zero or below
        ' and the loop ends after one pass. An empty answer array gives zero lines.
        Do
            ' Rounds length / 3 up, because the fraction is only ever 0, .333 or .667. Example: 7
            ' answers gives 2.33 + 0.9, truncated to 3 lines. Indexes run down each column first
            ' (col * LinesMax + line), so column 0 holds answers 0 to 2, column 1 holds 3 to 5,
            ' and column 2 holds 6.
            Dim LinesMax As Integer = Int((BubbleTestTas.Length / 3) + 0.9)
            For Line As Integer = 0 To LinesMax - 1
                For AnswerCol As Integer = 0 To 2
                    Dim TestAX As Integer = AnswerCol * LinesMax + Line
                    If TestAX <= BubbleTestTas.GetUpperBound(0) Then
                        Dim TestACol As Integer = AnswerCol * LineWidth
                        Dim TestACodex As String = ModTest.TestCodeConvert(TestAX)
                        ' Right-aligns each code so that its period falls 70 units into the
                        ' column, whatever the code's width.
                        TestACol += 70 - ModCommon.MeasureTextWidth(e.Graphics, TestACodex, ModRtz.PrintFont)
                        ' "+" in answer text prints as a space.
                        RtfPage &= "├X" & TestACol.ToString & "┤" & TestACodex & ". " & BubbleTestTas(TestAX).Text.Replace("+", " ")
                        AnswersPrinted = AnswersPrinted + 1
                    End If
                Next AnswerCol
                RtfPage &= Chr(10)
            Next Line
            TestaMax = TestaMax - AnswersPrinted
        Loop Until TestaMax <= 0

        RtfPage &= ModRtz.RtzDivider("├ZDividerDot~", ModSettings.EnumSettingsColors.Black, 0, e.MarginBounds.Width)
        RtfTemp = ModRtz.RtzParse(e.Graphics, True, RtfPage, e.MarginBounds.Width, 0, 0, False, False)
        ' The height of the answer block is estimated as the number of parsed lines times the
        ' 8-point line height, and is subtracted later from the space left for questions.
        RtfTempAllHeight = RtfTemp.Length * RtfTempHeight

        ' Switches the shared print font to 10 points, so the question line height measured below
        ' uses this size.
        ModRtz.PrintFont = New Font(ModSettings.SettingsFonts(0, 0).Font.Name, 10)

        'Test Questions
        '--------------
        Dim QuestionIndent As Integer = e.MarginBounds.Width / 2
        Dim OptionIndent As Integer = 6
        Dim BulletFont As New Font("Wingdings 3", 12)
        ' Only the bullet's width is needed, so the font is disposed right after measuring.
        Dim BulletX As Integer = ModCommon.MeasureTextWidth(e.Graphics, "}", BulletFont)
        BulletFont.Dispose()
        Dim TempLineType() As String = Nothing
        Dim TempLineID() As Integer = Nothing
        Dim TempLineMax As Integer
        Dim TestQx As Integer

        ' Joins consecutive question entries into one question until the next entry starts with
        ' "*". Inside each entry, "--" becomes a line break and "_____" becomes the 1-based entry
        ' number in brackets. Example: entry index 4 shows "[5]", the same number the bubble grid
        ' uses.
        Do While TestQx < BubbleTestTqs.Length

            Dim TestQ As String = String.Empty
            Dim TempTQCount As Integer = 0
            Do 'Multi-line question
                'Get Answer
                Dim TestQLine As String = BubbleTestTqs(TestQx + TempTQCount).Text.Trim
                TestQLine = TestQLine.Replace("--", Chr(10))

                Dim BNumber As Integer = TestQx + TempTQCount + 1
                Dim BNumberStr As String = BNumber.ToString
                TestQLine = TestQLine.Replace("_____", "[" & BNumberStr & "]")

                TestQ &= TestQLine & " "
                If TestQx + TempTQCount + 1 < BubbleTestTqs.Length Then
                    'Look ahead, move beyond line if not bullet point
                    If BubbleTestTqs(TestQx + TempTQCount + 1).Text <> "" Then
                        If BubbleTestTqs(TestQx + TempTQCount + 1).Text.Substring(0, 1) = "*" Then Exit Do
                    End If
                Else
                    Exit Do
                End If
                TempTQCount = TempTQCount + 1
            Loop
            TestQ = TestQ.Substring(1) 'Remove space
            ' Moves past every entry just joined, so the next pass starts at the following "*"
            ' entry.
            TestQx = TestQx + (TempTQCount + 1)

            'Output question
            Dim RtfQuestion() As String = ModRtz.RtzParse(e.Graphics, True, TestQ, QuestionIndent - BulletX - OptionIndent, 0, 0, False, False)

            ' Stores each wrapped line. Only the first line of a question gets an ID, the
            ' already-advanced TestQx, which is at least 1; continuation lines keep 0, so the ID >
            ' 0 test below marks where a question starts and places a bullet.
            For I As Integer = 0 To RtfQuestion.GetUpperBound(0)
                ReDim Preserve TempLineType(TempLineMax)
                TempLineType(TempLineMax) = RtfQuestion(I)
                ReDim Preserve TempLineID(TempLineMax)

                If I = 0 Then
                    TempLineID(TempLineMax) = TestQx
                End If

                TempLineMax = TempLineMax + 1
            Next I

        Loop

        Dim LineDescripHeight As Integer = ModRtz.PrintFont.GetHeight(e.Graphics)
        ' Counts the 10-point lines that fit below the header after the answer block and a 65-unit
        ' allowance. If none fit, the page prints no answers, questions or bubbles, only the
        ' header and footer.
        Dim LinesDescripMax As Integer = (e.MarginBounds.Height - ModRtz.PrintY - RtfTempAllHeight - 65) / LineDescripHeight
        If LinesDescripMax > 0 Then


            ' Splits the lines into two columns, with the left one taking the rounded-up half.
            ' Example: 9 lines gives a limit of 5, so the left column holds 0 to 4 and the right
            ' holds 5 to 8. When the limit is capped, the right column starts at the cap, so 20
            ' lines with a cap of 6 print 0 to 11 and drop the rest.
            Dim TempLineMaxLimit As Integer = Int((TempLineMax / 2) + 0.9)
            If TempLineMaxLimit > LinesDescripMax Then TempLineMaxLimit = LinesDescripMax

            Dim TempLine(TempLineMaxLimit - 1) As String
            Dim TempLine1 As String = String.Empty
            For I As Integer = 0 To TempLineMaxLimit - 1
                Dim J As Integer = TempLineMaxLimit + I
                TempLine1 = ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, 10, 0, 0, 0)
                TempLine1 &= "├X0┤"

                'bullet
                If TempLineID(I) > 0 Then
                    TempLine1 &= ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Wingdings3, 12, 0, 0, 0) & "}"
                    TempLine1 &= ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, 10, 0, 0, 0)
                End If
                'insert text for Option
                TempLine1 &= "├X" & BulletX.ToString & "┤" & TempLineType(I)
                ' The right column's bullet starts at the page midpoint plus the option gap, and
                ' its text starts one bullet width further on.
                TempLine1 &= "├X" & (QuestionIndent + OptionIndent).ToString & "┤"

                If J <= TempLineMax - 1 Then
                    'bullet
                    If TempLineID(J) > 0 Then
                        TempLine1 &= ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Wingdings3, 12, 0, 0, 0) & "}"
                        TempLine1 &= ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, 10, 0, 0, 0)
                    End If
                    'insert text for Option
                    TempLine1 &= "├X" & (QuestionIndent + BulletX + OptionIndent).ToString & "┤" & TempLineType(J)

                End If
                TempLine(I) = TempLine1
            Next I

            ' Prints the answer block and divider first, then the two question columns under them.
            ModRtz.PrintLines(e.Graphics, RtfTemp, 0)
            ModRtz.PrintLines(e.Graphics, TempLine, 0)

            'divider
            Dim BubbleSmall As String = ModRtz.RtzDivider("├ZDividerThick~", ModSettings.EnumSettingsColors.Black, 0, e.MarginBounds.Width) & Chr(10)
            BubbleSmall &= ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, 9, 0, 0, 0)
            Dim Bubble As String = String.Empty
            ' Builds a grid of 4 groups of 15 bubbles numbered 1 to 60, and only up to the number
            ' of question entries, so entries past 60 get no bubble. Bubble is set only when
            ' PageFlag is True, so on the other pages every bubble's code stays empty.
            Dim BubbleMax As Integer = 15
            For I As Integer = 1 To 4
                For J As Integer = 1 To BubbleMax
                    Dim BubbleQ As Integer = ((I - 1) * BubbleMax) + J
                    If BubbleQ <= BubbleTestTqs.Length Then
                        If PageFlag Then
                            Bubble = ModTest.TestCodeConvert(BubbleTestTqs(BubbleQ - 1).Codex)
                        End If
                        BubbleSmall &= "├Bub" & I.ToString & "~" & J.ToString & "~" & BubbleQ.ToString & "~" & Bubble & "┤"
                    End If
                Next J
            Next I
            RtfTemp = ModRtz.RtzParse(e.Graphics, True, BubbleSmall, e.MarginBounds.Width, 0, 0, False, False)
            ModRtz.PrintLines(e.Graphics, RtfTemp, 0)

        End If

        'Next page
        IStart = IStart + 1

        'Set e.HasMorePages flag and cleanup as printing has been completed
        e.HasMorePages = IStart <= IMax
        ' IStart has already been advanced, so the footer is drawn after HasMorePages is settled.
        PrintFooter(e, ModListViewExReport.EnumReportsFooter.Permitted, "", ModSettings.EnumSettingsFonts.Standard, e.MarginBounds.Width, e.MarginBounds.Height, True, False)

    End Sub

#End Region

#Region "Commentary"

    'Printing

    Private Sub Commentary_Init(ByVal TempConfig As EnumCommentaryConfig)

        ' Stores the configuration and clears any carried-over text, so a new print never starts
        ' with leftovers from an earlier run.
        CommentaryConfig = TempConfig

        CommentaryCarryover = ""

        ' Derives three switches: outline for OutlineCommentsVerse, OutlineComments and Outline;
        ' comments for OutlineCommentsVerse, OutlineComments and CommentsVerse; verse only for the
        ' two Verse configurations. The "=" signs after the first are comparisons combined with
        ' Or.
        CommentaryOutline = CommentaryConfig = EnumCommentaryConfig.OutlineCommentsVerse Or CommentaryConfig = EnumCommentaryConfig.OutlineComments Or CommentaryConfig = EnumCommentaryConfig.Outline
        CommentaryComments = CommentaryConfig = EnumCommentaryConfig.OutlineCommentsVerse Or CommentaryConfig = EnumCommentaryConfig.OutlineComments Or CommentaryConfig = EnumCommentaryConfig.CommentsVerse
        CommentaryVerse = CommentaryConfig = EnumCommentaryConfig.OutlineCommentsVerse Or CommentaryConfig = EnumCommentaryConfig.CommentsVerse

        Dim RefxLow, RefxHigh As Integer
        ModSt.RangeRefxLowHigh(InResourceParams.Range, RefxLow, RefxHigh)

        Dim I As Integer = ModSt.TextData.Verses(RefxLow).ChapterKey + 1 'setup to check for comment availability for the startx chapter

        Do
            Commentary = ModSt.CommentaryDbread(New ModSt.StructRange With {.Type = ModSt.EnumRangeType.Custom, .CustomRefxLow = RefxLow, .CustomRefxHigh = RefxHigh}, True, True, True)
            If Not Commentary Is Nothing Then Exit Do
            I -= 1
            RefxLow = ModSt.TextData.Chapters(I).RefxLow
        Loop

        ' Pages are counted by commentary row; IMax is the last row index.
        IMax = Commentary.GetUpperBound(0)

    End Sub

    Private Sub Commentary_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        ' Static, so the indent of the last outline level carries into the comments printed on
        ' later pages; it is reset only when printing starts from row 0.
        Static LevelMaxX As Integer

        'Determine data subtitle

        'Commentary always prints books separately (as opposed to concordances and blanks)


        If IStart > IMax And ModCommon.ProgInfo.Id = ModCommon.EnumProgId.Georg Then
            ' Under Georg, a call made after the last row marks a filler page, which gets a header
            ' and footer but no content.
            FillerPageFlag = True
            InResourceParams.Subtitle = String.Empty
        Else
            ' The subtitle is the full name of the book of the first row on this page.
            InResourceParams.Subtitle = ModSt.TextData.Books(ModSt.RefxBookx(Commentary(IStart).RefxLow, False)).Full
        End If

        PrintHeader(e, ResourceDescrip(EnumResource.Commentary), InResourceParams.Subtitle, "", PageCount, e.MarginBounds.Width, 0, True, False, FillerPageFlag)

        If IStart = 0 Then LevelMaxX = 0

        If Not FillerPageFlag Then

            Dim ContentYStart As Integer = ModRtz.PrintY
            Dim FontsizeLevel As Single = InResourceParams.Fontsize
            Dim FontsizeComment As Single = InResourceParams.Fontsize
            Dim FontsizeVerse As Single = InResourceParams.Fontsize * 0.75

            ' With the verse column, the main text takes 70% of the width. Example: a margin width
            ' of 700 gives a main width of 490 and a verse width of 210, with the guide line at
            ' 495 and verse text at 500.
            Dim WidthPercent As Single = 1 'overwritten below
            If CommentaryVerse Then WidthPercent = 0.7
            Dim MainWidth As Integer = e.MarginBounds.Width * WidthPercent 'Main
            Dim VerseWidth As Integer = e.MarginBounds.Width * (1 - WidthPercent) 'Verse
            Dim VerseLeftMargin As Integer = MainWidth + 5
            Dim VerseX As Integer = VerseLeftMargin + 5

            If CommentaryVerse Then
                'guide lines
                ModRtz.PrintLines(e.Graphics, {"├ZColumnline" & 2 & "~" & VerseLeftMargin.ToString & "~" & ModRtz.PrintY.ToString & "~" & (e.MarginBounds.Height - ModRtz.PrintY - ModRtz.PrintFooterHeight).ToString & "┤"}, 0)
            End If

            ' Every overflow exit leaves IStart on the row that did not fit, so the next page
            ' begins by printing that row again.
            For I As Integer = IStart To IMax

                ModCommon.UpdateProgress(True, I, IMax, "")

                'Get book

                If Commentary(I).RefxLow > 0 Then
                    Dim BookPrev As Integer
                    For J As Integer = I To IStart Step -1
                        If Commentary(J).RefxLow > 0 Then
                            Dim Bookx As Integer = ModSt.RefxBookx(Commentary(J).RefxLow, False)
                            If Bookx > 0 Then
                                BookPrev = Bookx
                                Exit For
                            End If
                        End If
                    Next J

                    'Break CONTROL book change only
                    If ControlBreak(ModSt.RefxBookx(Commentary(I).RefxLow, False), I, IStart, BookPrev, e) Then Exit For

                End If

                '****Level

                Select Case True

                    ' An outline row is placed with a hanging indent: the label sits at LevelMaxX
                    ' - 25 and the comment at LevelMaxX. Example: Levelx 2 puts the label at 25
                    ' and the text at 50. "!!" is removed from the label.
                    Case CommentaryOutline And (Commentary(I).Level.Trim <> "")

                        'Note level locally to print in cascading indent

                        LevelMaxX = Commentary(I).Levelx * 25
                        Dim CommentLevel As String = ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Text, FontsizeLevel, -1, 0, 0)

                        CommentLevel &= "├X" & (LevelMaxX - 25).ToString & "┤" & Commentary(I).Level.Replace("!!", "")
                        CommentLevel &= "├Li" & LevelMaxX.ToString & "┤" & Commentary(I).Comment & "├\b0┤"

                        Dim RtfTemp() As String = ModRtz.RtzParse(e.Graphics, True, CommentLevel, MainWidth, 0, 0, False, False)

                        ModRtz.RtzLinesX(RtfTemp, LevelMaxX - 25)

                        'page overflow
                        Dim RtfHeight As Integer = RtfTemp.Length * ModCommon.MeasureTextHeight(e.Graphics, "X", ModRtz.PrintFont)
                        ' An outline block is never split; if all of it does not fit above the
                        ' footer, the whole row moves to the next page.
                        If RtfHeight + ContentYStart > e.MarginBounds.Height - ModRtz.PrintFooterHeight Then
                            IStart = I
                            e.HasMorePages = True
                            Exit For
                        Else
                            RtfTemp(0) = "├Y" & ContentYStart.ToString & "┤" & RtfTemp(0)
                            ModRtz.PrintLines(e.Graphics, RtfTemp, 0)

                            ContentYStart += RtfHeight
                        End If

                    ' Only rows with an empty level reach this case. A row with a level is skipped
                    ' when the outline switch is off.
                    Case CommentaryComments And (Commentary(I).Level.Trim = String.Empty)

                        '****Comments

                        'LEVEL EMPTY -> NO OUTLINE PRINTED AND NO MAIN COMMENTS

                        Dim RtfVerseYNext As Integer = 0
                        Dim VerseYNext As Single = 0

                        ' Verses are printed only for Hot rows and only when no carried-over
                        ' comment is pending, so a comment continued from the previous page does
                        ' not print its verses again.
                        If CommentaryVerse And Commentary(I).Hot And CommentaryCarryover = "" Then

                            '** Verse

                            'determine verse read for appropriate verse breaks
                            Dim VerseRefxHigh As Integer = Commentary(I).RefxHigh
                            ' The verse span ends at this row's RefxHigh unless a later Hot row
                            ' starts before that point, in which case it ends one verse before
                            ' that row. Example: a row covering 100 to 110 and a Hot row starting
                            ' at 105 gives verses 100 to 104.
                            For VerseNext As Integer = I + 1 To Commentary.GetUpperBound(0)
                                If Commentary(VerseNext).Hot And Commentary(VerseNext).RefxLow < Commentary(I).RefxHigh Then
                                    VerseRefxHigh = Commentary(VerseNext).RefxLow - 1
                                    Exit For
                                End If
                            Next VerseNext

                            Dim TempVerseRtf As String = String.Empty
                            If Commentary(I).RefxLow > 0 Then

                                For VerseXRead As Integer = Commentary(I).RefxLow To VerseRefxHigh


                                    Dim VerseRtfPart As String = ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Text, FontsizeVerse, 0, 0, 0)

                                    ' Each verse starts with a bold, bracketed short reference,
                                    ' followed by its text with keyword-bar highlighting. Verses
                                    ' are separated by line feeds.
                                    VerseRtfPart &= "├\b1┤" & ModCommon.Brackets(ModSt.RefxFormat(VerseXRead, 0, ModSt.EnumRefStyle.Mini)) & "├\b0┤ "

                                    Dim HiliteMode As New ModSt.StructHiliteMode With {.Mode = ModRtz.EnumHiliteMode.Keywords, .Style = ModRtz.EnumHiliteStyle.KeywordsBar, .Refxs = ModSt.RefxsInit(VerseXRead, 0)}
                                    'Take keywords from the hilitemode
                                    VerseRtfPart &= ModSt.HiliteFormat(ModSt.TextData.Verses(VerseXRead).Text, HiliteMode, Nothing, False, Nothing, 0, 1, FontsizeVerse, "")


                                    If TempVerseRtf <> "" Then TempVerseRtf &= Chr(10)
                                    TempVerseRtf &= VerseRtfPart

                                Next
                                Dim RtfTemp() As String = ModRtz.RtzParse(e.Graphics, True, TempVerseRtf, VerseWidth, 0, 0, False, False)
                                If Not RtfTemp Is Nothing Then

                                    ModRtz.RtzLinesX(RtfTemp, VerseX)

                                    'page overflow
                                    RtfVerseYNext = RtfTemp.Length * ModCommon.MeasureTextHeight(e.Graphics, "X", ModRtz.PrintFont)
                                    ' If the verse column would run past the footer, the page
                                    ' stops and the whole row, verses included, is printed on the
                                    ' next page.
                                    If RtfVerseYNext + ContentYStart > e.MarginBounds.Height - ModRtz.PrintFooterHeight Then
                                        IStart = I
                                        e.HasMorePages = True
                                        Exit For
                                    Else
                                        RtfTemp(0) = "├Y" & ContentYStart.ToString & "┤" & RtfTemp(0)
                                        ModRtz.PrintLines(e.Graphics, RtfTemp, 0)

                                        VerseYNext = ModRtz.PrintY
                                    End If

                                End If
                            End If
                        End If

                        '** Comment

                        Dim CommentPrev As String
                        Dim Comment As String = ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Text, FontsizeComment, 0, 0, 0)

                        ' Pending carryover replaces the row's comment, so only the lines left
                        ' over from the last page are printed. The carryover is cleared before
                        ' this row can add new overflow to it.
                        CommentPrev = Commentary(I).Comment.Trim
                        If CommentaryCarryover <> "" Then
                            CommentPrev = CommentaryCarryover
                            CommentaryCarryover = ""
                        End If

                        'remove all hilites and apply as normal

                        Comment &= CommentPrev

                        Dim RtfTemp1() As String = ModRtz.RtzParse(e.Graphics, True, Comment, (MainWidth - LevelMaxX), 0, 0, False, False)

                        'page overflow
                        Dim LineHeight As Single = ModCommon.MeasureTextHeight(e.Graphics, "X", ModRtz.PrintFont)
                        Dim ContentYLineNext As Integer = 0
                        Dim ContentLines As String() = Nothing
                        ' Each "├Halfline┤" marker adds half a line height. Example: a line height
                        ' of 14 with one marker gives 21. The running height keeps growing after
                        ' the first line that does not fit, so every later line also goes to the
                        ' carryover, and the lines that do fit stay contiguous from index 0.
                        For Line As Integer = 0 To RtfTemp1.GetUpperBound(0)

                            Dim LineHeightExtra As Integer = ModCommon.IndexOfCount(RtfTemp1(Line), "├Halfline┤")
                            Dim LineHeightTotal As Integer = LineHeight + (LineHeightExtra * (LineHeight / 2))

                            If LineHeightTotal + ContentYLineNext + ContentYStart > e.MarginBounds.Height - ModRtz.PrintFooterHeight Then

                                If RtfTemp1(Line).Length >= "├Halfline┤".Length Then
                                    If RtfTemp1(Line).Substring(0, "├Halfline┤".Length) = "├Halfline┤" Then
                                        ' A line that starts with a half-line marker is preceded
                                        ' by a line feed in the carryover, so its spacing survives
                                        ' when the carryover is parsed again on the next page.
                                        CommentaryCarryover &= Chr(10)
                                    End If
                                End If


                                CommentaryCarryover &= RtfTemp1(Line) & " "
                            Else
                                ReDim Preserve ContentLines(Line)
                                ContentLines(Line) = RtfTemp1(Line)
                            End If
                            ContentYLineNext += LineHeightTotal
                        Next Line

                        Dim MainYNext As Single = 0
                        If Not ContentLines Is Nothing Then
                            ModRtz.RtzLinesX(ContentLines, LevelMaxX)
                            ContentLines(0) = "├Y" & ContentYStart.ToString & "┤" & ContentLines(0)
                            ModRtz.PrintLines(e.Graphics, ContentLines, 0)
                            MainYNext = ModRtz.PrintY
                        End If

                        ' On overflow the page ends at this row with the carryover set, so the
                        ' next page resumes this row with its remaining lines. Otherwise the next
                        ' row starts below whichever column, main or verse, reached lower.
                        If ContentYLineNext + ContentYStart > e.MarginBounds.Height - ModRtz.PrintFooterHeight Then

                            IStart = I
                            e.HasMorePages = True
                            Exit For
                        Else
                            If MainYNext > VerseYNext Then
                                ContentYStart = MainYNext
                            Else
                                ContentYStart = VerseYNext
                            End If
                        End If

                End Select

            Next I

            ' When no overflow occurred, every row is done; IStart moves past IMax so that later
            ' calls see the end.
            If Not e.HasMorePages Then IStart = IMax + 1

        End If

        'stop for filler page
        If IStart > IMax And ModCommon.IsOdd(PageCount) And InResourceParams.MakePageCountEvenFlag And ModCommon.ProgInfo.Id = ModCommon.EnumProgId.Georg Then e.HasMorePages = True


        ' Drawn after the filler check, so a filler page also gets the footer.
        PrintFooter(e, ModListViewExReport.EnumReportsFooter.Permitted, "", ModSettings.EnumSettingsFonts.Standard, e.MarginBounds.Width, e.MarginBounds.Height, True, False)

        SampleCheck(e, PageCount, 1)

    End Sub

#End Region

#Region "Concordances"

    ''' <summary>
    ''' The paper size and organization code set the verse font size, the list configurations set
    ''' the per-page limits, and then the concordances are loaded. IMax becomes -1 when none are
    ''' returned.
    ''' </summary>
    Private Sub Concordance_Init(ByVal TempConfig As EnumConcordanceConfig)

        ConcordanceConfig = TempConfig

        Concordances = New List(Of StructConcordance)


        'Concordancing fontsize
        Select Case InResourceParams.PaperSize

            Case ModPrint.EnumPaperSize.Letter

                'ready proposal is 10 font allowance 12 for full size letter

                Select Case ModCommon.ModInfo.Orgcodex

                    Case ModCommon.EnumOrgcodex.UPCJR, ModCommon.EnumOrgcodex.UPCSR
                        ' On Letter paper, two organization codes use 10 points and all others use
                        ' 8.5.
                        ConcordanceFontsizeVerse = 10

                    Case Else
                        ConcordanceFontsizeVerse = 8.5

                End Select

            Case ModPrint.EnumPaperSize.DELUXE, ModPrint.EnumPaperSize.DELUXE_VIRTUAL

                ' Deluxe paper uses 7.5 points, dropping to 7 when PrintAdjustForMassiveSize is
                ' set. Paper sizes not listed leave the earlier value in place.
                ConcordanceFontsizeVerse = 7.5

                If PrintAdjustForMassiveSize Then ConcordanceFontsizeVerse = 7

            Case ModPrint.EnumPaperSize.BASIC, ModPrint.EnumPaperSize.BASIC_VIRTUAL

                ConcordanceFontsizeVerse = 7

        End Select

        'font 1-2 sizes down
        ConcordanceFontsizeRef = ConcordanceFontsizeVerse
        ' The reference list uses 90% of the verse size. Example: 8.5 gives 7.65.
        ConcordanceFontsizeRefList = ConcordanceFontsizeVerse * 0.9

        '**Concordances defer to words regardless of Instance or Chapter number


        Dim CommentConcordancesPerPage, CommentWordsPerPage As Integer

        'Distinct-concordance print config values
        'If commentary is displayed, the concordance must follow the order of the comments and have no duplicates
        'if commentary is not displayed, the concordance must follow the order of the comments and show multiple
        '   concordances for repeat words and duplicates


        Dim ResourceConcordanceOnly As Boolean
        ' Only the two list configurations set limits. Most organization codes get 20 concordances
        ' per page and UPCJR/UPCSR get 6. CMA also gets 50 words per page in all three branches.
        ' AG sets only ResourceConcordanceOnly, which leaves both counts at 0, and SingleColumn
        ' leaves them at 0 as well.
        Select Case ConcordanceConfig
            Case EnumConcordanceConfig.SingleColumnList, EnumConcordanceConfig.DoubleColumnList
                'concordanceconfig gives the user the option of maximum words per page and leaves the compute to determine the number of concordance per page
                'custom allows the user to fix the number of words per concordance page and limit the concordance conversion to fit the fixed number of concordance
                'per page, so here the number of concordances per page is fixed and the concordances themselves stretch beyond the limit of words per concordance.

                Select Case ModCommon.ModInfo.Orgcodex

                    Case ModCommon.EnumOrgcodex.BBT
                        CommentConcordancesPerPage = 20
                    Case ModCommon.EnumOrgcodex.AG : ResourceConcordanceOnly = True
                    Case ModCommon.EnumOrgcodex.UPCJR, ModCommon.EnumOrgcodex.UPCSR
                        CommentConcordancesPerPage = 6
                    Case ModCommon.EnumOrgcodex.AACS : CommentConcordancesPerPage = 20
                    Case ModCommon.EnumOrgcodex.FM : CommentConcordancesPerPage = 20

                    Case ModCommon.EnumOrgcodex.CMA
                        Select Case True

                            Case InResourceParams.PaperSize = ModPrint.EnumPaperSize.Letter
                                CommentConcordancesPerPage = 20
                                CommentWordsPerPage = 50

                            Case PrintAdjustForMassiveSize
                                CommentConcordancesPerPage = 20
                                CommentWordsPerPage = 50

                            Case Else : CommentConcordancesPerPage = 20
                                CommentWordsPerPage = 50

                        End Select

                    Case ModCommon.EnumOrgcodex.NAZ, ModCommon.EnumOrgcodex.SA : CommentConcordancesPerPage = 20
                    Case Else
                        CommentConcordancesPerPage = 20
                End Select

            Case EnumConcordanceConfig.SingleColumn

        End Select

        ' Replaces the empty list created above with the loaded concordances, and makes the last
        ' index the paging bound.
        Concordances = Concordance_GetConcordances(CommentConcordancesPerPage, CommentWordsPerPage, ResourceConcordanceOnly)
        IMax = Concordances.Count - 1

    End Sub

#End Region
End Module
