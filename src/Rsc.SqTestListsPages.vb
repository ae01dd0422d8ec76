Imports System.Drawing.Printing

Partial Module Rsc

#Region "Declarations"
    ''' <summary>
    ''' The resource of the tile last clicked on FrmMain. CntOptions and the Go handler branch on it.
    ''' </summary>
    Friend CurrentResource As EnumResource
    ''' <summary>
    ''' Set nowhere in this module; a maintainer changing its meaning must find its readers
    ''' elsewhere in the partial module.
    ''' </summary>
    Private ReclassifyKeywordsFlag As Boolean
    ''' <summary>
    ''' Filled by SqTest_Init and read by SqTest_PrintPage, which indexes it for both the question
    ''' pages and the answer key, so its order must not change between those calls.
    ''' </summary>
    Private SqTestSqs As List(Of ModSt.StructSq)

    ''' <summary>Leader guide configs, numbered as the config list hands them in (EnumLeaderGuideConfig).</summary>
    Private Enum EnumConfig
        ''' <summary>
        ''' Members take the values 0, 1 and 2 in the order written, and LeaderGuide_Init casts the
        ''' incoming integer straight to this type, so reordering them changes which config runs.
        ''' </summary>
        Intros
        Units
        Relays
    End Enum
    Private Enum EnumRscColors
        ''' <summary>
        ''' Shares the numeric value of the leader guide background setting, so casting it gives
        ''' that settings color.
        ''' </summary>
        HeadingBkgdX = ModSettings.EnumSettingsColors.LeaderGuideBackground
    End Enum
#End Region

#Region "Print events"
    ''' <summary>Prints Text (Rtz) at PrintY across the margins when it fits above the footer; else prints nothing and returns False.</summary>
    Private Function PrintRtzIfFits(e As PrintPageEventArgs, Text As String) As Boolean
        ' Wraps the Rtz text to the full margin width, with one string per printed line.
        Dim LineArray() As String = RtzParse(e.Graphics, True, Text, e.MarginBounds.Width, 0, 0, False, False)
        ' Space left is the margin height less the footer and its gap. For example, with height
        ' 950, footer 30 and gap 10 the limit is 910; three lines of 18 at PrintY 860 reach 914,
        ' so nothing prints and the caller moves the item to the next page.
        If LineArray.Length * PrintFont.GetHeight(e.Graphics) + PrintY > e.MarginBounds.Height - PrintFooterHeight - PrintFooterGap Then Return False
        ' PrintLines advances PrintY, which is what lets the next call measure from below this
        ' text.
        PrintLines(e.Graphics, LineArray, 0)
        Return True
    End Function

    ''' <summary>
    ''' ColorHold's slots are not in enum order: slot 0 holds Used3, slot 1 Used1 and slot 2 Used2,
    ''' so this pairing must mirror the one that filled ColorHold or the settings colors come back
    ''' swapped.
    ''' </summary>
    Private Sub EndPrint(sender As Object, e As PrintEventArgs)
        ' Puts back the colors BeginPrint swapped for the basic layout.
        SettingsColors(0, EnumSettingsColors.Used3).Color = ColorHold(0)
        SettingsColors(0, EnumSettingsColors.Used1).Color = ColorHold(1)
        SettingsColors(0, EnumSettingsColors.Used2).Color = ColorHold(2)
    End Sub
#End Region

#Region "Study Questions"
    ''' <summary>
    ''' Collects the study questions for the selected range, one reference at a time, so the result
    ''' follows the order of the references rather than the order of the database.
    ''' </summary>
    Private Function SqsOfRange() As List(Of ModSt.StructSq)
        Dim Refxs() As Integer = ModSt.RangeRefxs(InResourceParams.Range, False)
        Dim Retval As New List(Of ModSt.StructSq)
        Dim Sqs() As ModSt.StructSq = ModSt.SqDbread(Nothing)
        ' Returns an empty list rather than Nothing, so callers can take Count or ToArray without
        ' a check.
        If Sqs Is Nothing OrElse Refxs Is Nothing Then Return Retval
        For Each Refx In Refxs
            ' Passing the same reference as both bounds keeps only the questions of that one
            ' reference.
            Retval.AddRange(Sqs_Filter(Sqs, Refx, Refx))
        Next
        Return Retval
    End Function

    Private Sub SqTest_Init(ByVal TempConfig As EnumSqTestConfig)
        SqTestConfig = TempConfig
        SqTestSqs = SqsOfRange()
        If SqTestConfig = EnumSqTestConfig.Random Then
            ' Each question gets a random sort key; since OrderBy is stable, questions whose keys
            ' tie keep their range order.
            SqTestSqs = SqTestSqs.OrderBy(Function(Sq) RandomGet(0, 10000)).ToList
        End If
        ' The questions come first, then the answer key with one entry per question. With none,
        ' IMax is 0 so that ResourceInit shows the message.
        SqTestAnswerKeyStart = SqTestSqs.Count
        ' Example: 5 questions give IMax 9, with items 0–4 as questions and 5–9 as their answers,
        ' and an answer key start of 5.
        IMax = Math.Max(SqTestSqs.Count * 2 - 1, 0)
        If SqTestSqs.Count = 0 Then ResourceInvalidMessage = "No study questions found for the selected verses."
    End Sub

    Private Sub SqTest_PrintPage(ByVal e As PrintPageEventArgs)
        Const FontSize As Single = 11
        ' Used in the Li indent codes so the number hangs left of the question, answer line and
        ' answer text.
        Dim LineIndent As Integer = 30
        ' In the answer key, a new page starts where the questions end.
        Dim OnKey As Boolean = IStart >= SqTestAnswerKeyStart
        ' On question pages Last is the final question, so PrintItemsPage ends the page there and,
        ' since Last is below IMax, asks for another page that starts the key. With 5 questions,
        ' page one prints 0–4 and the next prints 5–9 under "Answer Key".
        PrintItemsPage(e, ResourceDescrip(EnumResource.SqTest),
                       Function(i)
                           UpdateProgress(True, i, IMax, "")
                           ' Maps a key item back to its question, e.g. i = 7 with a start of 5
                           ' gives Nbr 2, printed as "3.".
                           Dim Nbr As Integer = If(i < SqTestAnswerKeyStart, i, i - SqTestAnswerKeyStart)
                           Dim Sq As ModSt.StructSq = SqTestSqs(Nbr)
                           Dim Text As String = RtzFontx(EnumSettingsFonts.Text, FontSize, 0, 0, 0) & (Nbr + 1).ToString & ". " & "├Li" & LineIndent.ToString & "┤"
                           If i < SqTestAnswerKeyStart Then
                               ' A question prints its reference in bold, then a 60-underscore
                               ' line at the same indent for the written answer.
                               Return Text & "├\b1┤" & RefxFormat(Sq.Refx, 0, EnumRefStyle.Mini) & "├\b0┤ " & Sq.Question & vbLf & "├Li" & LineIndent.ToString & "┤" & StringCreate("_", 60) & "├Halfline┤"
                           End If
                           Return Text & SqFormat(Sq.Answer, Nothing, EnumSqBullet.None, LineIndent, LineIndent, LineIndent, 0, EnumSettingsFonts.Text, FontSize, False, False, True, True)
                       End Function, If(OnKey, "Answer Key", InResourceParams.Subtitle), If(OnKey, IMax, SqTestAnswerKeyStart - 1))
    End Sub

    Private Sub Sq_Init(ByVal TempConfig As EnumSqConfig)
        StudyQuestionsConfig = TempConfig
        StudyQuestionsSqs = SqsOfRange().ToArray
        ' An empty array gives -1, so no item is printed.
        IMax = StudyQuestionsSqs.GetUpperBound(0)
    End Sub

    ''' <summary>
    ''' Unlike PrintItemsPage, this keeps its own Last and lays out two columns side by side.
    ''' </summary>
    Private Sub SqColumns_PrintPage(ByVal e As PrintPageEventArgs)
        ' Question in the left column and its answer in the right one. With separate answers the
        ' right column stays empty and the answers follow on pages of their own.
        Const FontSize As Single = 10
        Dim ColWidth As Integer = e.MarginBounds.Width \ 2 - 10
        Dim Separate As Boolean = StudyQuestionsConfig = EnumSqConfig.QuestionTextSeparateAnswers
        Dim Count As Integer = StudyQuestionsSqs.Length
        PrintHeader(e, ResourceDescrip(EnumResource.Sq), InResourceParams.Subtitle, "", PageCount, e.MarginBounds.Width, 0, True, False, False)
        ' With separate answers the range doubles, e.g. 4 questions give items 0–7, where items
        ' 4–7 are the answers.
        Dim Last As Integer = If(Separate, Count * 2 - 1, Count - 1)
        For i As Integer = IStart To Last
            UpdateProgress(True, i, Last, "")
            ' Item 6 of 4 questions reads question 2 again, this time to print its answer in the
            ' left column.
            Dim Sq As ModSt.StructSq = StudyQuestionsSqs(i Mod Count)
            Dim Font As String = RtzFontx(EnumSettingsFonts.Text, FontSize, 0, 0, 0)
            Dim Left As String = Font & RefxFormat(Sq.Refx, 0, EnumRefStyle.Mini) & " " & Sq.Question
            Dim Right As String = Font & Sq.Answer
            If Separate And i >= Count Then Left = Font & RefxFormat(Sq.Refx, 0, EnumRefStyle.Mini) & " " & Sq.Answer
            Dim LinesLeft() As String = RtzParse(e.Graphics, True, Left, ColWidth, 0, 0, False, False)
            Dim LinesRight() As String = If(Separate, New String() {}, RtzParse(e.Graphics, True, Right, ColWidth, 0, 0, False, False))
            ' A row is as tall as its taller column.
            Dim Height As Single = Math.Max(LinesLeft.Length, LinesRight.Length) * PrintFont.GetHeight(e.Graphics)
            ' The whole row moves to the next page, so a question is never split from its answer.
            If Height + PrintY > e.MarginBounds.Height - PrintFooterHeight - PrintFooterGap Then
                IStart = i
                e.HasMorePages = True
                Exit For
            End If
            ' Both columns start at the same Y: the left one prints, PrintY is reset for the right
            ' one, and then the row ends below the taller of the two.
            Dim Y As Single = PrintY
            PrintLines(e.Graphics, LinesLeft, 0)
            Dim YLeft As Single = PrintY
            PrintY = Y
            ' Shifts the right column's lines to start 20 past the left column's width.
            RtzLinesX(LinesRight, ColWidth + 20)
            PrintLines(e.Graphics, LinesRight, 0)
            PrintY = Math.Max(YLeft, PrintY)
        Next
        ' When all rows fit, IStart moves past the last so later pages start after it.
        If e.HasMorePages = False Then IStart = Last + 1
        PrintFooter(e, ModListViewExReport.EnumReportsFooter.Permitted, "", EnumSettingsFonts.Standard, e.MarginBounds.Width, e.MarginBounds.Height, True, False)
    End Sub
#End Region

#Region "Lists"
    ''' <summary>
    ''' The config is ignored; every section is listed.
    ''' </summary>
    Private Sub SectionList_Init(ByVal TempConfig As Integer)
        IMax = TextData.Sections.GetUpperBound(0)
    End Sub

    Private Sub SectionList_PrintPage(ByVal e As PrintPageEventArgs)
        ' Each section prints its reference range, a tab and its heading at size 11.
        PrintItemsPage(e, ResourceDescrip(EnumResource.SectionList), Function(i) RtzFontx(EnumSettingsFonts.Text, 11, 0, 0, 0) & TextData.Sections(i).RefRange & vbTab & TextData.Sections(i).Heading)
    End Sub

    ''' <summary>
    ''' A page of one Rtz text per item from IStart to Last (IMax when -1) under the header Title and
    ''' Subtitle (the resource's when Nothing); what does not fit, and what comes after Last, goes on
    ''' the next page.
    ''' </summary>
    Private Sub PrintItemsPage(e As PrintPageEventArgs, Title As String, ItemText As Func(Of Integer, String), Optional Subtitle As String = Nothing, Optional Last As Integer = -1)
        ' A Last of -1 means the list runs to IMax.
        If Last < 0 Then Last = IMax
        ' If tests only for Nothing, so an empty Subtitle prints as empty instead of falling back
        ' to the resource's subtitle.
        PrintHeader(e, Title, If(Subtitle, InResourceParams.Subtitle), "", PageCount, e.MarginBounds.Width, 0, True, False, False)
        For i As Integer = IStart To Last
            Dim Text As String = ItemText(i)
            ' The item that does not fit becomes the first item of the next page.
            If Not PrintRtzIfFits(e, Text) Then
                IStart = i
                e.HasMorePages = True
                Exit For
            End If
        Next
        If e.HasMorePages = False Then
            IStart = Last + 1
            ' Ending at a Last below IMax still asks for a new page, which is how a caller starts
            ' a section, such as an answer key, on a fresh page.
            e.HasMorePages = Last < IMax
        End If
        PrintFooter(e, ModListViewExReport.EnumReportsFooter.Permitted, "", EnumSettingsFonts.Standard, e.MarginBounds.Width, e.MarginBounds.Height, True, False)
    End Sub
#End Region

#Region "Pages"
    Private Sub BlankPageNotes_PrintPage(ByVal e As PrintPageEventArgs)
        ' A ruled page headed "Notes".
        PrintHeader(e, "Notes", "", "", PageCount, e.MarginBounds.Width, 0, True, False, False)
        Dim LineGap As Single = 24
        ' Rules stop once another gap would reach the footer. For example, with a limit of 910,
        ' PrintY 50 and a gap of 24, lines go at 74, 98 and so on up to 866.
        Do While PrintY + LineGap < e.MarginBounds.Height - PrintFooterHeight - PrintFooterGap
            PrintY += LineGap
            ' PrintY is measured from the top margin here, so the top margin is added to place
            ' each rule.
            e.Graphics.DrawLine(Pens.Gray, PrintMarginLeft, PrintMarginTop + PrintY, PrintMarginLeft + e.MarginBounds.Width, PrintMarginTop + PrintY)
        Loop
        PrintFooter(e, ModListViewExReport.EnumReportsFooter.PageNbr, "", EnumSettingsFonts.Standard, e.MarginBounds.Width, e.MarginBounds.Height, True, False)
    End Sub

    Private Sub TestingColor_PrintPage(ByVal e As PrintPageEventArgs)
        ' One swatch per color setting with its name, to check a printer's colors.
        Dim Y As Single = PrintMarginTop
        ' Every value of the enum is tried, including any that lie outside the color table.
        For Each Colorx As EnumSettingsColors In [Enum].GetValues(GetType(EnumSettingsColors))
            ' Skips values with no column in the color table, so the index below stays in range.
            If Colorx < 0 OrElse Colorx > SettingsColors.GetUpperBound(1) Then Continue For
            Using Brush As New SolidBrush(SettingsColors(0, Colorx).Color)
                e.Graphics.FillRectangle(Brush, PrintMarginLeft, Y, 60, 14)
            End Using
            e.Graphics.DrawString(Colorx.ToString, SettingsFonts(0, 0).Font, Brushes.Black, PrintMarginLeft + 70, Y)
            Y += 18
        Next
    End Sub

    ''' <summary>
    ''' Example: a config whose enum name is Basic yields "FLASHCARDS_BASIC"; a number with no enum
    ''' name yields its digits, such as "FLASHCARDS_99".
    ''' </summary>
    Private Function FlashcardsPdf(ByVal Config As Integer) As String
        ' The name of the PDF item a flashcard config prints to.
        Return "FLASHCARDS_" & CType(Config, EnumFlashcardsConfig).ToString.ToUpper
    End Function
#End Region

#Region "Leader Guide"
    Private Sub LeaderGuide_Init(ByVal TempConfig As Integer)
        ' A value other than 0, 1 or 2 matches no case, and nothing is initialized.
        Select Case CType(TempConfig, EnumConfig)
            Case EnumConfig.Intros
                LeaderGuide_Init_Intros(InResourceParams.Resource)
            Case EnumConfig.Relays
                LeaderGuide_Init_Relays(InResourceParams.Resource)
            Case EnumConfig.Units
                LeaderGuide_Init_Units(InResourceParams.Resource)
        End Select
    End Sub
#End Region

#Region "FENVAVO"
    Private Sub FenvavoStudyScriptures_Init(ByVal TempConfig As Integer)
        FenvavoStudyScripturesConfig = CType(TempConfig, EnumFenvavoStudyScripturesConfig)
        FenvavoVersesGet(ForceBreakdownMode)
    End Sub

    ''' <summary>
    ''' Loads questions the same way Sq_Init does, but leaves StudyQuestionsConfig as it was.
    ''' </summary>
    Private Sub FenvavoStudyPkg_Questions_Init()
        StudyQuestionsSqs = SqsOfRange().ToArray
        IMax = StudyQuestionsSqs.GetUpperBound(0)
    End Sub

    Private Sub FenvavoStudyPkg_Questions_PrintPage(ByVal e As PrintPageEventArgs)
        SqStacked_PrintPage(e)
    End Sub

    Private Sub FenvavoStudyPkg_Keywords_Init()
        ' Once, twice and thrice used keywords, by the order the config names.
        Dim Occurs As Integer = 1
        Dim SortOrder As EnumSortOrder = EnumSortOrder.Alpha
        Select Case FenvavoStudyPkgConfig
            Case EnumFenvavoStudyPkgConfig.TwiceUsedByAlpha, EnumFenvavoStudyPkgConfig.TwiceUsedByChrono, EnumFenvavoStudyPkgConfig.TwiceUsedByLast
                Occurs = 2
            Case EnumFenvavoStudyPkgConfig.ThriceUsedByAlpha, EnumFenvavoStudyPkgConfig.ThriceUsedByChrono, EnumFenvavoStudyPkgConfig.ThriceUsedByLast
                Occurs = 3
        End Select
        ' Sorting comes from the config name's suffix, e.g. TwiceUsedByLast gives Occurs 2 and
        ' ChronoHigh; names with neither suffix keep Alpha.
        If FenvavoStudyPkgConfig.ToString.EndsWith("Chrono") Then SortOrder = EnumSortOrder.Chrono
        If FenvavoStudyPkgConfig.ToString.EndsWith("Last") Then SortOrder = EnumSortOrder.ChronoHigh
        HoldEntrys = ModSt.KeywordDbread(InResourceParams.Range, EnumListid.Keywords, Occurs, Occurs, False, SortOrder)
        ' -1 when nothing is read, so PrintItemsPage prints only the header and footer.
        IMax = If(HoldEntrys Is Nothing, -1, HoldEntrys.GetUpperBound(0))
    End Sub

    Private Sub FenvavoStudyPkg_Lists_Init()
        Dim Name As String = FenvavoStudyPkgConfig.ToString
        ' Names matching no prefix below, including any that start with Geo, read a proper-name
        ' list; Geo selects places.
        Dim Listid As EnumListid = EnumListid.Propers
        If Name.StartsWith("Animals") Then Listid = EnumListid.Animals
        If Name.StartsWith("BodyParts") Then Listid = EnumListid.BodyParts
        If Name.StartsWith("Geo") Then Listid = EnumListid.ProperPlaces
        ' Alpha and Chrono suffixes pick those orders; any other name sorts by Locator.
        Dim SortOrder As EnumSortOrder = If(Name.EndsWith("Alpha"), EnumSortOrder.Alpha, If(Name.EndsWith("Chrono"), EnumSortOrder.Chrono, EnumSortOrder.Locator))
        HoldEntrys = ModSt.ManlistDbread(InResourceParams.Range, {Listid}, SortOrder)
        IMax = If(HoldEntrys Is Nothing, -1, HoldEntrys.GetUpperBound(0))
    End Sub

    Private Sub FenvavoStudyPkg_Keywords_PrintPage(ByVal e As PrintPageEventArgs)
        FenvavoStudyPkg_Entrys_PrintPage(e)
    End Sub

    Private Sub FenvavoStudyPkg_Lists_PrintPage(ByVal e As PrintPageEventArgs)
        FenvavoStudyPkg_Entrys_PrintPage(e)
    End Sub

    Private Sub FenvavoStudyPkg_Entrys_PrintPage(ByVal e As PrintPageEventArgs)
        ' Each entry with the references where it is found.
        PrintItemsPage(e, ResourceDescrip(InResourceParams.Resource),
                       Function(i) RtzFontx(EnumSettingsFonts.Text, 10, 0, 0, 0) & "├\b1┤" & HoldEntrys(i).Text & "├\b0┤  " &
                           String.Join(", ", HoldEntrys(i).Refxs.Select(Function(Refx) RefxFormat(Refx, 0, EnumRefStyle.Mini))))
    End Sub
#End Region

#Region "Score Book"
    Private Sub ScoreBook_PrintPage_Board(g As Graphics, Bounds As Size, YPos As Integer)
        ' A scoreboard: three team rows by twenty question columns and a total.
        Dim Font As Font = SettingsFonts(0, 0).Font
        ' The first 80 units hold the team labels, and the rest splits into 21 cells, e.g. a width
        ' of 710 gives cells 30 wide.
        Dim CellW As Single = (Bounds.Width - 80) / 21.0F, CellH As Single = 28
        Dim X0 As Single = LayoutOffsetX + PrintMarginLeft
        For Col As Integer = 0 To 20
            ' Columns 0–19 are headed 1–20, and column 20 is the total.
            g.DrawString(If(Col = 20, "Total", (Col + 1).ToString), Font, Brushes.Black, X0 + 80 + Col * CellW, YPos)
        Next
        For Row As Integer = 0 To 2
            ' Rows start 20 below the header line, with the label 6 lower to sit inside the row.
            Dim Y As Single = YPos + 20 + Row * CellH
            g.DrawString("Team " & (Row + 1).ToString, Font, Brushes.Black, X0, Y + 6)
            For Col As Integer = 0 To 20
                g.DrawRectangle(Pens.Black, X0 + 80 + Col * CellW, Y, CellW, CellH)
            Next
        Next
    End Sub

    Private Sub ScoreBook_PrintPage_Sheet(g As Graphics, Bounds As Size, YPos As Integer, Element As ModSt.EnumScoreBookElement)
        ' A score sheet: one row per question with columns for each quizzer's points. The sample
        ' sheet is filled in to show its use.
        Dim Font As Font = SettingsFonts(0, 0).Font
        ' A 40-unit number column, then six equal columns, e.g. a width of 640 gives cells 100
        ' wide.
        Dim CellW As Single = (Bounds.Width - 40) / 6.0F, CellH As Single = 20
        Dim X0 As Single = LayoutOffsetX + PrintMarginLeft
        For Row As Integer = 0 To 20
            Dim Y As Single = YPos + Row * CellH
            ' Row 0 is the header marked "#", and rows 1–20 are the questions.
            g.DrawString(If(Row = 0, "#", Row.ToString), Font, Brushes.Black, X0, Y + 3)
            For Col As Integer = 0 To 5
                g.DrawRectangle(Pens.Black, X0 + 40 + Col * CellW, Y, CellW, CellH)
                ' The sample puts "20" on a diagonal pattern: row 1 column 4, row 2 column 3, row
                ' 5 columns 0 and 5, and so on.
                If Element = ModSt.EnumScoreBookElement.Sample AndAlso Row > 0 AndAlso (Row + Col) Mod 5 = 0 Then
                    g.DrawString("20", Font, Brushes.Black, X0 + 44 + Col * CellW, Y + 3)
                End If
            Next
        Next
    End Sub
#End Region

End Module
