' Lays out printed pages for three resources (Prompterizer verse prompts, contender study
' questions and rapid fire question parts), plus a helper that formats one shrink-to-fit entry.
' Each resource has an Init that fills shared state (IMax, its config, its list of items) and must
' run before its PrintPage. PrintPage is called once per physical page: it reads the shared IStart
' cursor, prints items until space or a break rule stops it, stores the next item in IStart and
' sets e.HasMorePages. Pages can hold LayoutColMax columns; every column resets PrintY and IStart
' to their page-start values and shifts X by LayoutOffsetX, so each column begins from the same
' item. Output is built as markup strings with ├...┤ tags, wrapped by ModRtz.RtzParse and drawn by
' ModRtz.PrintLines.
Imports NorvoVex.ModCommon
Imports NorvoVex.ModRtz
Imports NorvoVex.ModSt
Imports NorvoVex.ModSpellCheck
Imports NorvoVex.ModValid


Imports System.Linq
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.Drawing

Partial Module Rsc


#Region "Base Level Calls"


#Region "Variables"

#End Region

#Region "Support"


    ''' <summary>
    ''' Returns a markup fragment for one entry: the font is stepped down until the text fits
    ''' EntryWidth, the text is recentred in the original line height when shrunk, optional dots and
    ''' indent tags follow, and Y and font are restored so later entries on the same line stay
    ''' aligned. Example: Fontsize 10, text measuring 130 at 10 and 118 at 9.5, EntryWidth 120, so
    ''' FontsizeX ends at 9.5. It reads and may rewrite the shared ModRtz.PrintY.
    ''' </summary>
    Private Function OfficialLists_PrintPage_Format_Shrink(ByVal g As Graphics, ByVal TextToMeasure As String, ByVal TextToDisplay As String, ByVal XStart As Single, ByVal EntryWidth As Single, ByVal DotsGap As Single, ByVal DotsFlag As Boolean, ByVal IndentFlag As Boolean, ByVal Suffix As String, ByVal Fontsize As Single, ByVal FontsizeRef As Single) As String

        'Purpose: format parallel line to print on 8.5 x 14 legal page

        Dim PrintY As Integer
        Dim LineHeight As Single
        Dim FontsizeX As Single
        Dim TextWidth As Integer
        Dim TextOut As String
        Dim TextHeight As Single

        ' With a blank TextToMeasure nothing but the dots, indent and suffix parts is emitted.
        TextOut = String.Empty
        ' The fallback is tested before trimming, so a whitespace-only TextToDisplay is kept and
        ' then trims to an empty display string.
        If TextToDisplay = "" Then TextToDisplay = TextToMeasure
        TextToMeasure = TextToMeasure.Trim
        TextToDisplay = TextToDisplay.Trim

        'Get printy variable for later reset of printy back to original line
        PrintY = ModRtz.PrintY

        'Determine font size of this entry
        FontsizeX = Fontsize

        'Print Text
        If TextToMeasure <> "" Then

            'Measure linespacing - needed later to move y back up and insert text into the middle of hole in the line
            LineHeight = ModCommon.MeasureTextHeight(g, "X", New Font(ModSettings.SettingsFonts(EnumSettingsFonts.Standard, 0).Font.Name, Fontsize))

            'Shrink to fit
            Do
                ' Each trial font is disposed after its measurement; only the size survives the
                ' loop.
                Using MeasureFont As New Font(ModSettings.SettingsFonts(EnumSettingsFonts.Standard, 0).Font.Name, FontsizeX)
                    ' A trailing space is measured with the text so the fit leaves room for one
                    ' space after it.
                    TextWidth = ModCommon.MeasureTextWidth(g, TextToMeasure & " ", MeasureFont)
                End Using
                If TextWidth <= EntryWidth Then Exit Do
                ' Steps of half a point: 10, 9.5, 9 and so on until the width test passes.
                FontsizeX = FontsizeX - 0.5
            Loop

            'After getting shrunk text size, measure linespacing - used to realign text to middle of hole
            TextHeight = ModCommon.MeasureTextHeight(g, "X", New Font(ModSettings.SettingsFonts(EnumSettingsFonts.Standard, 0).Font.Name, FontsizeX))

            'Mark book jumps
            TextToDisplay = TextToDisplay.Replace(">", RtzFontx(EnumSettingsFonts.Standard, FontsizeX, -1, 0, 0) & "/" & RtzFontx(EnumSettingsFonts.Standard, FontsizeX, 0, 0, 0))
            ' Both jump markers become a glyph placed between two RtzFontx calls at the shrunk
            ' size that differ only in their third argument.
            TextToDisplay = TextToDisplay.Replace(ReplaceJumpNotValidSymbol, RtzFontx(EnumSettingsFonts.Standard, FontsizeX, -1, 0, 0) & "ǁ" & RtzFontx(EnumSettingsFonts.Standard, FontsizeX, 0, 0, 0))

            'Recenter text to middle of hole
            If Fontsize <> FontsizeX Then TextOut &= "├Y" & (ModRtz.PrintY + (LineHeight - TextHeight) / 2).ToString & "┤"

            ' The shrunk font tag comes after any Y tag so the recentred text is drawn at the new
            ' size.
            TextOut &= RtzFontx(EnumSettingsFonts.Standard, FontsizeX, 0, 0, 0)

            TextOut &= TextToDisplay
        End If

        'Dots
        If DotsFlag Then
            ' Dots are anchored halfway into the gap after the entry: XStart 100, EntryWidth 200,
            ' DotsGap 20 gives 310.
            Dim DotX As Integer = XStart + EntryWidth + DotsGap / 2
            TextOut &= "├RtzDots" & DotX.ToString & "┤"
        End If

        'Indent
        If IndentFlag Then
            ' Moves X past the entry and the whole gap, so with the same numbers the next content
            ' starts at 320.
            Dim EntryWidthIndent As Integer = XStart + EntryWidth + DotsGap
            TextOut &= "├X" & EntryWidthIndent.ToString & "┤"
        End If

        'Reset Y
        If Fontsize <> FontsizeX Then
            ' Puts Y back to the line's original value and returns to the unshrunk size, undoing
            ' the recentring offset.
            TextOut &= "├Y" & PrintY.ToString & "┤" & RtzFontx(EnumSettingsFonts.Standard, Fontsize, 0, 0, 0)
            ModRtz.PrintY = PrintY
        End If

        If Suffix <> "" Then
            ' The suffix is drawn at FontsizeRef, so it is never shrunk with the entry.
            TextOut &= RtzFontx(EnumSettingsFonts.Standard, FontsizeRef, 0, 0, 0) & Suffix
        End If

        Return TextOut

    End Function


    'Prompterizer
    Private Sub Prompterizer_Init(ByVal TempConfig As EnumKeywordTestConfig)

        'Get config
        PrompterizerConfig = CType(TempConfig, EnumPrompterizerConfig)

        'Derive total refs to print
        If HoldRefxs IsNot Nothing Then
            ' IMax is the upper bound, so the page loop running IStart To IMax is inclusive; with
            ' no refs IMax keeps its prior value.
            IMax = HoldRefxs.GetUpperBound(0)
        End If

    End Sub


    ''' <summary>
    ''' Prints one Prompterizer page: each verse from IStart is shown as the first letters of its
    ''' words, with keyword words barred or boxed by config, after a reference prefix; it stops at a
    ''' control break or when the next verse would reach the footer, leaving IStart on that verse.
    ''' </summary>
    Private Sub Prompterizer_PrintPage(ByVal e As PrintPageEventArgs)

        Dim MainBounds As Size

        ' While nothing has been printed (IStart 0) and PageCount is even, the page stays blank
        ' and another page is requested, so content begins on the next page.
        If (IStart = 0) And IsEven(PageCount) Then
            e.HasMorePages = True
            Exit Sub
        End If

        ' Usable height excludes the top heading area TopOfPageY.
        MainBounds = New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height - TopOfPageY)

        ModRtz.PrintGutterLeft = CalcGutter(PageCount)

        Dim NormalFont As Font
        Dim NormalFontsize As Single
        ' Pririlor uses font slot 5 with a fixed style value and 1.15 times its size for the
        ' reference font; others use 0.75 times, so a 10-point slot gives 11.5 or 7.5. The verse
        ' text itself uses NormalFont.Size.
        If ModCommon.ProgInfo.Id = EnumProgId.Pririlor Then
            NormalFont = New Font(SettingsFonts(EnumSettingsFonts.Standard, 5).Font, CType(16, FontStyle))
            NormalFontsize = NormalFont.Size * 1.15
        Else
            NormalFont = New Font(SettingsFonts(EnumSettingsFonts.Standard, 5).Font.Name, SettingsFonts(EnumSettingsFonts.Standard, 5).Font.Size)
            NormalFontsize = NormalFont.Size * 0.75
        End If


        ' Saved so every column restarts from the same Y and the same ref.
        Dim PrintYAtHeadingStart = ModRtz.PrintY
        Dim IStartAtHeadingStart = IStart

        For I = 0 To LayoutColMax - 1

            ModRtz.PrintY = PrintYAtHeadingStart
            IStart = IStartAtHeadingStart

            ' Column X offset is an equal share of the page width: width 850 with 2 columns gives
            ' 0 and 425.
            LayoutOffsetX = (I * PdocLocal.DefaultPageSettings.Bounds.Width) / LayoutColMax

            'Print page header
            Dim XText As Integer
            If ModCommon.ProgInfo.Id = EnumProgId.Pririlor Then
                ' The title uses the chapter of HoldRefxs(IStart), so IStart must index a valid
                ' ref here.
                PrintHeaderAlternating(e.Graphics, "Prompterizer", TextData.Chapters(TextData.Verses(HoldRefxs(IStart)).ChapterKey).Full, PrintedPageCount, MainBounds.Width, 0, True, TopOfPageY, FillerPageFlag, True, False)
                ModRtz.PrintY = ModRtz.PrintY + 10
            Else
                'Regular Prompterizer
                Dim TitleRef As String = String.Empty
                ' With NewPage set the title is the chapter name; otherwise it describes the whole
                ' range, with the filter description appended when a filter is chosen.
                If InResourceParams.NewPage Then
                    TitleRef = ModSt.TextData.Chapters(TextData.Verses(HoldRefxs(IStart)).ChapterKey).Full
                Else
                    TitleRef = RangeDescrip(InResourceParams.Range, EnumRefStyle.Mini, False, False)
                End If
                If InResourceParams.Range.FilterSelect <> 0 Then TitleRef = TitleRef & " / " & RangeFilterSelectDescrip(ModCommon.ModInfo.Orgcodex, InResourceParams.Range.FilterSelect)
                PrintHeader(e, ResourceDescrip(EnumResource.Prompterizer), TitleRef, "", PageCount, e.MarginBounds.Width, 0, True, False, (IStart > IMax))

            End If

            'Get tab locations
            Dim XTab As Integer
            Dim XRef As Integer
            Dim XVerse As Integer

            If ModCommon.ProgInfo.Id = EnumProgId.Pririlor Then
                ' Tab stops scale with the font: at 10 points XRef is 20 and XVerse 70, at 12
                ' points 24 and 84. Pririlor only sets XVerse (25 at 10 points); XTab and XRef
                ' stay 0.
                XVerse = (25 * (NormalFont.Size / 10))
            Else
                XTab = 0
                XRef = (20 * (NormalFont.Size / 10))
                XVerse = (70 * (NormalFont.Size / 10))

            End If

            ' Wrap width for the verse is computed before the column offset is added, so it does
            ' not depend on the column.
            XText = MainBounds.Width - XVerse

            ' All tab stops move right by the column offset.
            XTab += LayoutOffsetX
            XRef += LayoutOffsetX
            XVerse += LayoutOffsetX

            If FillerPageFlag Then
                'Insert filler page
                PrintHeaderAlternating(e.Graphics, ResourceDescrip(EnumResource.Prompterizer), "", PrintedPageCount, MainBounds.Width, 0, True, TopOfPageY, FillerPageFlag, True, False)
            Else
                'Normal page
                Dim PreviousChapterKey = 0
                ' ControlBreak receives the verse's chapter key, N, IStart, PreviousChapterKey and
                ' e; a True result ends this page.
                For N = IStart To IMax

                    UpdateProgress(True, N, IMax, "")

                    If ModCommon.ProgInfo.Id <> EnumProgId.Pririlor Then
                        If InResourceParams.Range.FilterSelect = EnumRangeFilterSelect.AllVerses Then
                            If InResourceParams.NewPage Then
                                ' Outside Pririlor, chapter control breaks apply only when all
                                ' verses are selected and NewPage is set. Pririlor always checks
                                ' for them.
                                If ControlBreak(ModSt.TextData.Verses(HoldRefxs(N)).ChapterKey, N, IStart, PreviousChapterKey, e) Then Exit For
                            End If
                        End If
                    Else
                        If ControlBreak(ModSt.TextData.Verses(HoldRefxs(N)).ChapterKey, N, IStart, PreviousChapterKey, e) Then Exit For
                    End If

                    ' RtzString is the per-verse prefix; it starts with an X tag at XTab.
                    Dim RtzString As String = "├X" & XTab.ToString & "┤"

                    If ModCommon.ProgInfo.Id = EnumProgId.Pririlor Then
                        ' Pririlor prints a memory dot of fixed width 20 carrying the verse's
                        ' _Memory value and number, coloured with the verse text colour in Color
                        ' config and black otherwise.
                        Dim BoxWidth = 20
                        If PrompterizerConfig = EnumPrompterizerConfig.Color Then
                            RtzString &= "├ZMemoryDot§" & ModSt.TextData.Verses(HoldRefxs(N))._Memory & "~" & BoxWidth.ToString & "~" & EnumSettingsColors.TextVerse & "~" & ModSt.TextData.Verses(HoldRefxs(N)).Nbr.ToString & "~┤"
                        Else
                            RtzString &= "├ZMemoryDot§" & ModSt.TextData.Verses(HoldRefxs(N))._Memory & "~" & BoxWidth.ToString & "~" & EnumSettingsColors.Black & "~" & ModSt.TextData.Verses(HoldRefxs(N)).Nbr.ToString & "~┤"
                        End If
                    Else
                        'Regular Prompterizer
                        RtzString &= RangeFilterImageRtzFromRefx(ModCommon.ModInfo.Orgcodex, HoldRefxs(N), False, CInt(NormalFont.Size), False) & RtzFontx(EnumSettingsFonts.Text, NormalFontsize) & "├X" & XRef.ToString & "┤" & ModSt.RefxFormat(HoldRefxs(N), 0, EnumRefStyle.Mini)
                    End If

                    ' Verse words use NormalFont.Size, not the scaled NormalFontsize used for the
                    ' reference.
                    Dim VerseRtz As String = RtzFontx(ModSettings.EnumSettingsFonts.Text, NormalFont.Size)

                    Dim ParseLines = ModSt.ParseText(ModSt.TextData.Verses(HoldRefxs(N)).Text, True, 0, False, "")
                    ' Parsed words start at index 1; index 0 is skipped.
                    For J = 1 To ParseLines.GetUpperBound(0)

                        'Word + bef
                        VerseRtz &= ParseLines(J).Bef

                        'Bar / box on
                        Dim considerWord As Boolean = False

                        ' Only words whose keyword value is 1 or 2 get a bar or box; all others
                        ' print plainly.
                        Dim keywd = ModSt.TextData.Wordxs(ParseLines(J).WordxKey).Keyword
                        If keywd = 1 OrElse keywd = 2 Then
                            considerWord = True
                        End If

                        If considerWord Then
                            If PrompterizerConfig = EnumPrompterizerConfig.BW Then
                                ' The keyword number is converted to text and then to
                                ' EnumBarStyle, so the bar style follows the keyword value.
                                VerseRtz &= RtzBarHighONx(CType(TextData.Wordxs(ParseLines(J).WordxKey).Keyword.ToString, EnumBarStyle), EnumSettingsColors.Black, False)
                            ElseIf PrompterizerConfig = EnumPrompterizerConfig.Color Then
                                VerseRtz &= RtzBoxONx(EnumBoxStyle.Square, -1, RtzKeywordColorx(TextData.Wordxs(ParseLines(J).WordxKey).Keyword, True), EnumSettingsColors.White, False)
                            End If
                        End If

                        ' Keeps the first letter of each hyphen-separated piece, so "well-known"
                        ' prints as "w-k". Each piece must be non-empty, since Substring(0, 1)
                        ' throws on an empty piece.
                        Dim parts = ParseLines(J).Word.Split("-"c)
                        For K = 0 To parts.GetUpperBound(0)
                            If K > 0 Then VerseRtz &= "-"
                            VerseRtz &= parts(K).Substring(0, 1)
                        Next

                        ' Closes the same bar or box opened above for this word, chosen by the
                        ' same config test.
                        If considerWord Then
                            If PrompterizerConfig = EnumPrompterizerConfig.BW Then
                                VerseRtz &= "├BarHighOFF┤"
                            ElseIf PrompterizerConfig = EnumPrompterizerConfig.Color Then
                                VerseRtz &= "├BoxOFF┤"
                            End If
                        End If

                        'Aft
                        VerseRtz &= ParseLines(J).Aft

                    Next
                    ' Wraps the prompt text to the verse column width XText.
                    Dim LineArray() As String = ModRtz.RtzParse(e.Graphics, True, VerseRtz, XText, 0, 0, False, False)
                    Dim LineHeight As Integer = NormalFont.GetHeight(e.Graphics)

                    ' Example: 3 lines, PrintVertGap 1.2 and line height 14 give 50.4, stored as
                    ' 50.
                    Dim ParagraphHeight As Integer = LineArray.Length * PrintVertGap * LineHeight

                    ' A verse that would cross into the footer area is not printed; IStart points
                    ' at it so the next page begins there.
                    If (ParagraphHeight + ModRtz.PrintY) > e.MarginBounds.Height - ModRtz.PrintFooterHeight - ModRtz.PrintFooterGap Then
                        IStart = N
                        e.HasMorePages = (IStart <= IMax)
                        Exit For
                    End If

                    ' Shifts the wrapped lines to the verse tab after the fit test.
                    ModRtz.RtzLinesX(LineArray, XVerse)

                    ' Pririlor prints the prefix as its own line before the verse lines; other
                    ' programs prepend it to the first verse line so both share one line.
                    If ModCommon.ProgInfo.Id = EnumProgId.Pririlor Then
                        ModRtz.PrintLines(e.Graphics, {RtzString}, 0)
                        ModRtz.PrintLines(e.Graphics, LineArray, 0)
                    Else
                        'Regular Prompterizer
                        LineArray(0) = RtzString & LineArray(0)
                        ModRtz.PrintLines(e.Graphics, LineArray, 0)
                    End If

                    ' Fixed 10-unit gap between verses, not counted in ParagraphHeight.
                    ModRtz.PrintY += 10

                Next N
            End If
        Next I

        'Print footers
        If ModCommon.ProgInfo.Id = EnumProgId.NorvoVex Then
            ' The footer is printed only when the program is NorvoVex.
            PrintFooter(e, ModListViewExReport.EnumReportsFooter.Permitted, "", EnumSettingsFonts.Standard, e.MarginBounds.Width, e.MarginBounds.Height, True, False)
        End If

    End Sub


#End Region

#Region "Questions"

    ''' <summary>
    ''' Loads all contender questions in chronological order; when the question file is absent it
    ''' shows a message and leaves IMax at 0.
    ''' </summary>
    Private Sub Questions_Init(ByVal TempConfig As EnumOfficialListsConfig)

        'Get config
        QuestionsConfig = CType(TempConfig, EnumQuestionsConfig)

        IMax = 0

        Dim FileX As New IO.FileInfo(ModQues.QuesFileAgXP5)

        If Not FileX.Exists Then
            MessageBox.Show("No Contender Study Questions file.")
            Exit Sub
        End If

        'Derive total contender questions
        QuestionsQi = ModQues.QuesFileToQi(ModQues.QuesFileAgXP5, False)
        QuestionsQds = ModQues.QuesRangeToQd({ModQues.QuesFileAgXP5}, "", True, EnumSortOrder.Chrono, False)
        ' Here IMax is the count of questions, not an upper bound as in the other Init methods.
        IMax = QuestionsQds.Length

    End Sub

    ''' <summary>
    ''' Prints question entries from IStart in each column, accumulating used height in YCum and
    ''' stopping a column when the next entry would exceed the space left below PrintY.
    ''' </summary>
    Private Sub Questions_PrintPage(ByVal e As PrintPageEventArgs)

        Dim MainBounds As Size
        MainBounds = New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height - TopOfPageY)

        ModRtz.PrintGutterLeft = CalcGutter(PageCount)

        Dim FormatSettings As New ModQues.StructQuesFormatSettings
        With FormatSettings
            .Fontx = EnumSettingsFonts.Standard
            .FontSize = 9.5
            .ColorFlag = False
            .ShowVerse = False
            ' Tab stops come from the same font and size used for the entries, and the tag rewrite
            ' below depends on them.
            .Tabs = ModQues.QuesFormatTabs(e.Graphics, New Font(ModSettings.SettingsFonts(EnumSettingsFonts.Standard, .Fontx).Font.Name, .FontSize), 0, .Width)

        End With

        ' The height budget is measured from PrintY before the header is printed.
        Dim YMax As Single = e.MarginBounds.Height - ModRtz.PrintY
        Dim LineHeight As Integer = ModCommon.MeasureHeight("X", New Font(ModSettings.SettingsFonts(EnumSettingsFonts.Standard, FormatSettings.Fontx).Font.Name, FormatSettings.FontSize))

        ' Columns restart from TopOfPageY rather than the PrintY current on entry.
        Dim PrintYAtHeadingStart = TopOfPageY
        Dim IStartAtHeadingStart = IStart

        Dim OverflowFlag As Boolean

        For I = 0 To LayoutColMax - 1

            LayoutOffsetX = (I * PdocLocal.DefaultPageSettings.Bounds.Width) / LayoutColMax

            ModRtz.PrintY = PrintYAtHeadingStart
            IStart = IStartAtHeadingStart

            'Print page header
            PrintHeaderAlternating(e.Graphics, "Contender Study Questions", "", PrintedPageCount, MainBounds.Width, 0, True, TopOfPageY, FillerPageFlag, True, False)
            ModRtz.PrintY = ModRtz.PrintY + 10

            Dim YCum As System.Single = 0
            For J = IStart To QuestionsQds.Length - 1

                Dim TextLines As New List(Of String)

                Dim PrintLineCount As Integer = 0
                Dim Parent As String = ""

                Dim QuesString = RtzFontx(EnumSettingsFonts.Printed, FormatSettings.FontSize) & ModQues.QuesFormat(EnumMarkupScheme.Rtz, e.Graphics, QuestionsQi, QuestionsQds(J), Parent, FormatSettings)

                Dim QuesLines = ModRtz.RtzParse(e.Graphics, True, QuesString, MainBounds.Width, 0, 0, False, False)
                For K = 0 To QuesLines.Length - 1
                    ' Each wrapped line starts with an X tag at the column offset.
                    QuesLines(K) = "├X" & LayoutOffsetX.ToString & "┤" & QuesLines(K)

                    ' Lines in later columns have their tab and indent tags moved by the column
                    ' offset: Tabs(1) 120 with offset 425 becomes ├ZTab545┤.
                    If I > 0 Then
                        'Adjust tabs
                        Dim TabOld As String
                        Dim TabNew As String
                        TabOld = "├ZTab" & FormatSettings.Tabs(1) & "┤"
                        TabNew = "├ZTab" & (FormatSettings.Tabs(1) + LayoutOffsetX).ToString & "┤"
                        QuesLines(K) = QuesLines(K).Replace(TabOld, TabNew)
                        Dim LiTabOld As String
                        Dim LiTabNew As String
                        LiTabOld = "├Li" & FormatSettings.Tabs(2) & "┤"
                        LiTabNew = "├Li" & (FormatSettings.Tabs(2) + LayoutOffsetX).ToString & "┤"
                        QuesLines(K) = QuesLines(K).Replace(LiTabOld, LiTabNew)

                    End If

                Next

                TextLines.AddRange(QuesLines)

                PrintLineCount = QuesLines.Length

                ' Entry height is line count times one line; the half-line spacer is added to YCum
                ' only after printing.
                Dim EntryHeightToMeasure = PrintLineCount * LineHeight
                ' An entry that does not fit ends the column; in later columns IStart moves to it,
                ' another page is requested and the remaining columns are skipped. In the first
                ' column the loop just ends.
                If (YCum + EntryHeightToMeasure) > YMax Then
                    If I > 0 Then
                        'begin new column
                        IStart = J
                        e.HasMorePages = True
                        OverflowFlag = True
                    End If
                    Exit For
                End If

                ' A half-line spacer follows each entry; 4 lines of 12 add 48 plus 6 to YCum.
                TextLines.Add("├Halfline┤")
                ModRtz.PrintLines(e.Graphics, TextLines.ToArray, 0)
                YCum += EntryHeightToMeasure + (LineHeight / 2)


            Next J

            ' After an overflow no further columns are printed on this page.
            If OverflowFlag Then Exit Sub

        Next I


    End Sub

#End Region

#Region "Rapid Fire"

    ''' <summary>
    ''' Builds one part per verse that has any Sq entries, filtering the Sq list to that single
    ''' verse.
    ''' </summary>
    Private Sub RapidFire_Init(ByVal TempConfig As EnumRapidFireConfig)

        RapidFireConfig = TempConfig

        RapidFireParts.Clear()

        Dim Sqs = ModSt.SqDbread(Nothing)

        ' Verses are taken from index 1, so the Refx - 1 lookups in RapidFire_PrintPage stay in
        ' range.
        Dim RefxHigh = ModSt.TextData.Verses.GetUpperBound(0)

        For Refx = 1 To RefxHigh

            Dim SqInRange = Sqs_Filter(Sqs, Refx, Refx)
            If SqInRange.Count > 0 Then
                Dim StructTemp As StructUnitPart
                StructTemp = New StructUnitPart
                With StructTemp
                    .RefxLow = Refx
                    .RefxHigh = Refx
                    .Sqs = SqInRange
                End With
                RapidFireParts.Add(StructTemp)
            End If

        Next

        ' IMax is the last part index; with no parts it is -1, so the print loop does not run.
        IMax = RapidFireParts.Count - 1

    End Sub

    ''' <summary>
    ''' Prints rapid fire parts from IStart, each optionally preceded by chapter and section
    ''' headings, tracking height in YPosition; it stops on overflow or at a chapter or breakdown
    ''' change depending on Orgcodex and config, then prints the header with the page's chapter
    ''' range.
    ''' </summary>
    Private Sub RapidFire_PrintPage(ByVal e As PrintPageEventArgs)

        Dim MainBounds As Size
        Dim PrintYAtHeadingStart As Single
        Dim IStartAtHeadingStart As Integer
        Dim RefxHigh2 As Integer

        MainBounds = New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height - TopOfPageY)
        Dim ScaleFactor As Single = CalcScale(InResourceParams.PaperSize)

        Dim RapidFireFontsize As Single
        ' Configs other than these two leave the font size at 0.
        Select Case RapidFireConfig
            Case EnumRapidFireConfig.WithVerses : RapidFireFontsize = 9
            Case EnumRapidFireConfig.WithoutVerses : RapidFireFontsize = 8.5
        End Select


        ' For Pririlor, a page requested after the last part becomes a filler page.
        If (IStart > IMax) And ModCommon.ProgInfo.Id = EnumProgId.Pririlor Then
            FillerPageFlag = True
        End If


        'Gutter to left bounds of page if left bound of marginbounds is greater than zero, which means the left bounds of the margin bounds was set
        'beyond 0 to account for gutter on left margin caused by duplexer
        ModRtz.PrintGutterLeft = CalcGutter(PageCount)


        ' Refs already given the extra image-size pass on this page; the list is shared by all
        ' columns of the page.
        Dim PageQues As New List(Of Integer)

        PrintYAtHeadingStart = ModRtz.PrintY
        IStartAtHeadingStart = IStart

        For I = 0 To LayoutColMax - 1

            ModRtz.PrintY = PrintYAtHeadingStart
            IStart = IStartAtHeadingStart
            LayoutOffsetX = (I * PdocLocal.DefaultPageSettings.Bounds.Width) / LayoutColMax

            If FillerPageFlag Then
                'Insert filler page
                PrintHeaderAlternating(e.Graphics, ResourceDescrip(EnumResource.RapidFire), "", PrintedPageCount, MainBounds.Width, 0, True, TopOfPageY, FillerPageFlag, True, False)
            Else
                'Normal page
                Dim PageIStart = IStart
                ' YPosition starts below the heading and is kept by hand instead of through
                ' PrintY.
                Dim YPosition As Integer = PrintHeaderAlternatingHeight()
                ' Gaps and font scale with paper size: ScaleFactor 1.5 gives a 7.5 gap stored as 8
                ' and a 4.5 gap stored as 4, since the conversion rounds halves to even.
                Dim DotLineGap As Integer = 5 * ScaleFactor
                Dim VerseGap As Integer = 3 * ScaleFactor
                Dim NormalFontsize As Single = (10 * ScaleFactor)
                Dim LineHeight = ModCommon.MeasureTextHeight(e.Graphics, "X", New Font(ModSettings.SettingsFonts(EnumSettingsFonts.Standard, 1).Font.Name, NormalFontsize))
                Dim StringHead As String
                Dim ParseLines() As String
                IStart = PageIStart
                For J = IStart To IMax
                    UpdateProgress(True, J, IMax, "")

                    'Verses
                    StringHead = String.Empty
                    ' A chapter heading is added when the part's first verse is in a different
                    ' chapter from the verse before it; a section heading is added on its own line
                    ' when the section changes.
                    If TextData.Verses(RapidFireParts(J).RefxLow).ChapterKey <> TextData.Verses(RapidFireParts(J).RefxLow - 1).ChapterKey Then
                        StringHead = RtzFontx(EnumSettingsFonts.Text, NormalFontsize, -1, 0, 0) & RtzJustify(e.Graphics, HorizontalAlignment.Center, TextData.Chapters(TextData.Verses(RapidFireParts(J).Sqs(0).Refx).ChapterKey).Full, LayoutOffsetX, MainBounds.Width, "")
                    End If

                    If TextData.Verses(RapidFireParts(J).Sqs(0).Refx)._Sectionx <> TextData.Verses(RapidFireParts(J).Sqs(0).Refx - 1)._Sectionx Then
                        StringAddDelim(StringHead, vbCrLf)
                        StringHead &= RtzFontx(EnumSettingsFonts.Text, NormalFontsize, -1, -1, 0) & RtzJustify(e.Graphics, HorizontalAlignment.Center, TextData.Sections(TextData.Verses(RapidFireParts(J).Sqs(0).Refx)._Sectionx).Heading, LayoutOffsetX, MainBounds.Width, "")
                    End If

                    Dim AssembledLines As New List(Of String)

                    ' The heading gets an explicit Y tag, and YPosition then advances by its lines
                    ' plus VerseGap.
                    If StringHead <> "" Then
                        YPosition += DotLineGap
                        StringHead = "├Y" & YPosition.ToString & "┤" & StringHead
                        ParseLines = ModRtz.RtzParse(e.Graphics, True, StringHead, MainBounds.Width, 0, 0, False, False)
                        AssembledLines.AddRange(ParseLines)
                        YPosition += (LineHeight * ParseLines.Length) + VerseGap
                    End If

                    ' For paper sizes whose name contains "_IMAGE", the first time a ref appears
                    ' on the page the parts are parsed once more with margins set to 5; the
                    ' margins are restored afterwards and that result goes only into local
                    ' variables.
                    If InResourceParams.PaperSize.ToString.ToUpper.Contains("_IMAGE") Then
                        If Not PageQues.Contains(RapidFireParts(J).RefxLow) Then
                            PageQues.Add(RapidFireParts(J).RefxLow)

                            Dim PrintMarginLeftHold As Integer = ModRtz.PrintMarginLeft
                            Dim PrintMarginTopHold As Integer = ModRtz.PrintMarginTop

                            ModRtz.PrintMarginLeft = 5
                            ModRtz.PrintMarginTop = 5

                            'Call to ensure this page fits
                            Dim GetHeightAlt As Single = 0
                            Dim GetCountAlt As Integer = 0
                            RapidFire_GetParsedLines(e.Graphics, RapidFireConfig, EnumSettingsFonts.Standard, RapidFireFontsize, MainBounds, ScaleFactor, RapidFireParts(J), False, True, 0, GetHeightAlt, GetCountAlt)
                            ModRtz.PrintMarginLeft = PrintMarginLeftHold
                            ModRtz.PrintMarginTop = PrintMarginTopHold

                        End If
                    End If

                    'Normal execution
                    Dim GetCount As Integer = 0
                    ' YPosition is passed in and compared with the footer limit right after this
                    ' call, before anything for this part is printed.
                    Dim ParsedLines = RapidFire_GetParsedLines(e.Graphics, RapidFireConfig, EnumSettingsFonts.Standard, RapidFireFontsize, MainBounds, ScaleFactor, RapidFireParts(J), False, False, LayoutOffsetX, YPosition, GetCount)
                    AssembledLines.AddRange(ParsedLines)

                    ' On overflow the part, including any heading built for it, moves whole to the
                    ' next page.
                    If YPosition > e.MarginBounds.Height - ModRtz.PrintFooterHeight - ModRtz.PrintFooterGap Then
                        e.HasMorePages = True
                        IStart = J
                        Exit For
                    End If

                    ModRtz.PrintLines(e.Graphics, AssembledLines.ToArray, 0)

                    ' RefxHigh2 records the last verse printed and ends the page range in the
                    ' header.
                    RefxHigh2 = RapidFireParts(J).Sqs(RapidFireParts(J).Sqs.Count - 1).Refx
                    Dim ChapterKey1 = TextData.Verses(RapidFireParts(J).Sqs(0).Refx).ChapterKey
                    Dim Breakdownx1 = RefxBreakdownx(RapidFireParts(J).Sqs(0).Refx)
                    Dim ChapterKey2 = -1
                    Dim Breakdownx2 = -1
                    ' Next-verse values come from the verse after the part's first Sq, not from
                    ' the next part; on the last part they stay -1.
                    If J < IMax Then
                        Breakdownx2 = RefxBreakdownx(RapidFireParts(J).Sqs(0).Refx + 1)
                        ChapterKey2 = TextData.Verses(RapidFireParts(J).Sqs(0).Refx + 1).ChapterKey
                    End If
                    Dim VersexBlnPageBreak As Boolean = False
                    Select Case ModCommon.ModInfo.Orgcodex

                        ' For BBT only the WithVerses config breaks pages; WithoutVerses leaves
                        ' the flag False.
                        Case EnumOrgcodex.BBT
                            Select Case RapidFireConfig
                                Case EnumRapidFireConfig.WithVerses
                                    ' AndAlso binds tighter than OrElse, so this breaks when the
                                    ' next verse exists and its breakdown differs, or whenever the
                                    ' chapter keys differ. On the last part ChapterKey2
                                    ' stays -1, so the flag is always set there, and the J <> IMax
                                    ' check stops it from asking for another page.
                                    If (Breakdownx2 <> -1) AndAlso (Not Breakdownx1 = Breakdownx2) OrElse (ChapterKey1 <> ChapterKey2) Then
                                        VersexBlnPageBreak = True
                                    End If
                                Case EnumRapidFireConfig.WithoutVerses
                            End Select

                        ' BBB applies the same break test whatever the config.
                        Case EnumOrgcodex.BBB
                            'Break if page changes, even if chapter is the same
                            If (Breakdownx2 <> -1) AndAlso (Not Breakdownx1 = Breakdownx2) OrElse (ChapterKey1 <> ChapterKey2) Then
                                VersexBlnPageBreak = True
                            End If

                    End Select


                    ' After a break the next page starts at the following part; on the last part
                    ' no further page is requested.
                    If VersexBlnPageBreak Then
                        If J <> IMax Then
                            e.HasMorePages = True
                            IStart = J + 1
                        End If
                        Exit For
                    End If

                Next

                'Page range
                Dim PageHead As String = ModSt.ChapterxFormat(TextData.Verses(RapidFireParts(PageIStart).RefxLow).ChapterKey, TextData.Verses(RefxHigh2).ChapterKey, EnumRefStyle.Mini)

                ' The header is built after the loop so its range can span from the page's first
                ' part to the last verse printed; only BBB prefixes the Orgcodex name.
                Dim BookTitleCond As String = String.Empty
                Select Case ModCommon.ModInfo.Orgcodex
                    Case EnumOrgcodex.BBB : BookTitleCond = OrgcodexName(ModCommon.ModInfo.Orgcodex, True) & " "
                End Select

                ' Inside a package study guide the title is replaced with a fixed text.
                Dim TitleStr = ResourceDescrip(EnumResource.RapidFire)
                If InResourceParams.Resource = EnumResource.PackageStudyGuide Then TitleStr = "Rapid Fire Questions"

                'Print header
                PrintHeaderAlternating(e.Graphics, BookTitleCond & TitleStr, PageHead, PrintedPageCount, MainBounds.Width, 0, True, TopOfPageY, False, True, False)

            End If

        Next


        'Add final page if needbe
        If Not e.HasMorePages Then IStart = IMax + 1
        ' The line above marks the run as finished by moving IStart past IMax; for Pririlor, an
        ' odd page count then gets one more page when even counts are wanted, outside a package or
        ' for its last resource.
        If (ModCommon.ProgInfo.Id = EnumProgId.Pririlor) And (IStart > IMax) And (InResourceParams.MakePageCountEvenFlag) And IsOdd(PageCount) And ((Not PackageFlag) Or (PackageCount = PackageResources.Count - 1)) Then e.HasMorePages = True

        SampleCheck(e, PageCount, 1)

    End Sub


#End Region


#End Region


End Module
