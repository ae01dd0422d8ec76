' Prints the FENVAVO study-scripture resources and prepares their entry lists. The Init routines
' choose a configuration, fill an entry array such as HoldEntrys and set IMax. Each PrintPage call
' then consumes entries from the shared IStart up to IMax, measuring each entry against the page
' height, and stores the next start index in IStart, setting e.HasMorePages when entries remain.
' Both PrintPage routines repeat the same run of entries in every layout column: each column
' restarts from the held IStart and PrintY. The page position state (PrintY, LayoutOffsetX,
' PrintGutterLeft, FillerPageFlag) is shared with the Rtz printing helpers.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Net.Http
Imports System.Math

Partial Module Rsc

#Region "FENVAVO"

#Region "FENVAVO Study Scriptures"
    ''' <summary>
    ''' Lays out one page of verses in two text columns inside each layout column. Each verse gets a
    ''' boxed reference, highlighted text, a locator, an optional end marker and an optional
    ''' end-of-material message, with book, chapter or section headings placed before the first
    ''' verse of each group. Entries come from HoldVerses(IStart..IMax).
    ''' </summary>
    Private Sub FenvavoStudyScriptures_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        '****************************************************************************************************
        'Set local variables
        '****************************************************************************************************
        Dim TextColumn As Integer = 0 'the text column the entries go into: 0 left, 1 right
        ' Index of the last entry actually printed; after each layout column it sets the next
        ' IStart, so an entry that did not fit is retried first on the next page.
        Dim IstartForSave As Integer
        '****************************************************************************************************
        'Set the page boundaries
        '****************************************************************************************************
        Dim PrintGutterY As Single
        ' Only the legal paper sizes get a 15-unit extra height allowance; for Letter,
        ' PrintGutterY keeps its default of 0.
        Select Case InResourceParams.PaperSize
            Case EnumPaperSize.Legal11by14, EnumPaperSize.Legal8by11
                PrintGutterY = 15
        End Select
        ' Usable height is the margin height plus the gutter allowance, minus the space already
        ' taken above TopOfPageY.
        Dim PageBounds As New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height + PrintGutterY - TopOfPageY)
        ' Bible Order and Learning Order layouts print with no left binding gutter; any other
        ' configuration takes a gutter that CalcGutter derives from the page count.
        Select Case FenvavoStudyScripturesConfig
            Case EnumFenvavoStudyScripturesConfig.ByChrono, EnumFenvavoStudyScripturesConfig.BySection
                ModRtz.PrintGutterLeft = 0
            Case Else
                ModRtz.PrintGutterLeft = CalcGutter(PageCount)
        End Select
        ' Once the entries are used up, the Pririlor program still prints the page heading. It
        ' skips the verses through the Continue For below.
        If IStart > IMax And ProgInfo.Id = EnumProgId.Pririlor Then FillerPageFlag = True
        '****************************************************************************************************
        'Standard Heading
        '****************************************************************************************************
        Dim ProductLabel = "Study Scriptures"
        ' The order name is appended only in breakdown mode, and only for ByChrono or BySection;
        ' any other config leaves the label ending in the dash.
        If ForceBreakdownMode = True Then
            ProductLabel &= " – "
            If ForceBreakdownMode = True Then
                Select Case FenvavoStudyScripturesConfig
                    Case EnumFenvavoStudyScripturesConfig.ByChrono
                        ProductLabel &= "Bible Order"
                    Case EnumFenvavoStudyScripturesConfig.BySection
                        ProductLabel &= "Learning Order"
                End Select
            End If
        End If
        '****************************************************************************************************
        'Handle Show Publications
        '****************************************************************************************************
        Dim ShowPubs As Boolean = False
        '****************************************************************************************************
        'Calculate some common sizes 
        '****************************************************************************************************
        Dim ScreenFont As EnumSettingsFonts
        Dim VerseHeadFontSize As Single
        Dim VerseFontSize As Single
        Dim OutlineFontSize As Single
        ' Only these two Orgcodex values set the font and sizes, and both currently choose the
        ' same Tahoma sizes; any other value leaves the sizes at 0.
        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.UPCJR
                ScreenFont = EnumSettingsFonts.Tahoma
                VerseHeadFontSize = 12.5
                VerseFontSize = 11.5
                OutlineFontSize = 11.5
            Case EnumOrgcodex.UPCSR
                ScreenFont = EnumSettingsFonts.Tahoma
                VerseHeadFontSize = 12.5
                VerseFontSize = 11.5
                OutlineFontSize = 11.5
        End Select
        Dim RtzVerseHeadFont = RtzFontx(ScreenFont, VerseFontSize, -1, 0, -1)
        Dim RtzVerseFont = RtzFontx(ScreenFont, VerseFontSize, 0, 0, 0)
        '****************************************************************************************************
        'Set the column dimensions
        '****************************************************************************************************
        Dim ColumnWidth As Single = PageBounds.Width / 2
        Dim ColumnGutter As Single = 15
        Dim ColumnStart = LayoutOffsetX + ColumnWidth + ColumnGutter
        ' Index 0 is the left text column and index 1 the right one. TextColumn selects between
        ' them.
        Dim LayoutX As Single() = {0, ColumnStart + ColumnGutter}
        ' Text is wrapped 7 units inside each side of a half-page column; e.g. a 700-wide page
        ' gives ColumnWidth 350 and TextWidth 336.
        Dim TextWidth As Integer = ColumnWidth - (7 * 2)
        '****************************************************************************************************
        'BoxON/BoxOFF end marker
        '****************************************************************************************************
        Dim TxtEndMarker As String
        ' The end marker switches to the WingDings3 font, draws a boxed square around one glyph,
        ' then returns to the Standard font so the following text is unaffected. It replaces
        ' ProxyForDownArrow only after line parsing.
        TxtEndMarker = RtzFontx(EnumSettingsFonts.WingDings3, OutlineFontSize, 0, 0, 0) & RtzBoxONx(EnumBoxStyle.Square, EnumSettingsColors.NotSet, EnumSettingsColors.Black, EnumSettingsColors.White, False) & "?├BoxOFF┤" & RtzFontx(EnumSettingsFonts.Standard, OutlineFontSize, 0, 0, 0)
        '****************************************************************************************************
        'Process the heading for each column of scripture text
        '****************************************************************************************************
        Dim HoldPrintY = PrintY
        Dim HoldIStart = IStart
        ' Each pass fills one layout column across the physical page; with LayoutColMax = 2 the
        ' same block of verses is printed twice, side by side.
        For TempColNbr = 0 To (LayoutColMax - 1)
            'Reset the column-specific variables
            PrintY = HoldPrintY 'reset printY to top of page
            IStart = HoldIStart
            ' Each layout column begins in its left text column; the overflow check below moves it
            ' to the right one.
            TextColumn = 0
            '****************************************************************************************************
            'Set the left margin start point for the current layout column
            '****************************************************************************************************
            LayoutOffsetX = TempColNbr * PdocLocal.DefaultPageSettings.Bounds.Width / LayoutColMax
            ColumnStart = LayoutOffsetX + ColumnWidth + ColumnGutter
            ' The right text column starts a full column width plus two gutters in from the layout
            ' column's left edge; with ColumnWidth 350 that is 380.
            LayoutX(1) = ColumnWidth + 2 * ColumnGutter
            '****************************************************************************************************
            'Print the heading for each new column of scripture text
            '****************************************************************************************************
            Fenvavo_Header(e, PageBounds.Width, InResourceParams.Resource, EnumResource.FenvavoStudyScriptures, InTheme, ProductLabel, "", "", PrintedPageCount, LayoutOffsetX)
            ' A filler page gets only its heading; the verse loop and the column divider are
            ' skipped.
            If FillerPageFlag = True Then Continue For
            '****************************************************************************************************
            'Loop through all the verses until all the space on the page is used up
            '****************************************************************************************************
            PrintY -= 11
            Dim VersesStartPrintY As Integer = PrintY
            ' LineHeight is the height of one "X" in the verse size, used to estimate the height
            ' of each entry before printing it.
            Dim LineHeight = MeasureTextHeight(e.Graphics, "X", New System.Drawing.Font(SettingsFonts(0, 0).Font.Name, VerseFontSize))
            For I = IStart To IMax
                '****************************************************************************************************
                'Update the progress display here to show that active work is occuring
                '****************************************************************************************************
                UpdateProgress(True, I, IMax, "")
                '****************************************************************************************************
                'Set up the variables/properties needed to process this pass
                '****************************************************************************************************
                'Standard stuff
                Dim RefV = HoldVerses(I).Key
                ' The chapter key is needed later to find the chapter's first verse for the
                ' chapter heading.
                Dim RefC = TextData.Verses(RefV).ChapterKey
                Dim HiliteMode As New StructHiliteMode
                HiliteMode.Division = InResourceParams.Division
                ' Senior material uses no keyword highlighting but marks jump endings. Junior
                ' material highlights keywords in bold italic, limited to one highlighted
                ' occurrence, without jump-ending marks.
                Select Case ModInfo.Orgcodex
                    Case EnumOrgcodex.UPCSR
                        HiliteMode.Mode = EnumHiliteMode.None
                        HiliteMode.JumpEndingFlag = True
                    Case EnumOrgcodex.UPCJR
                        HiliteMode.Mode = EnumHiliteMode.Keywords
                        HiliteMode.KeywordOccursHiliteLimit = 1
                        HiliteMode.Style = EnumHiliteStyle.BoldItalic
                        HiliteMode.JumpEndingFlag = False
                End Select
                ' Jump marking is always on and limited to this one verse.
                HiliteMode.JumpFlag = True
                HiliteMode.Refxs = {RefV}
                Dim TextRef As String
                TextRef = RtzVerseHeadFont
                TextRef &= ModSt.RefxFormat(RefV, 0, EnumRefStyle.Full)
                ' A verse outside the current division's subset gets its reference drawn in a gray
                ' box so the reader can tell it is out of range.
                If SubsetDivisionRefs.Contains(TextData.Verses(RefV).Ref) = False Then TextRef = RtzBoxONx(EnumBoxStyle.Square, EnumSettingsColors.NotSet, EnumSettingsColors.FENVAVO_OutOfRangeGray, EnumSettingsColors.Black, False) & TextRef & "├BoxOFF┤"
                Dim TextVerse As String
                TextVerse = ""
                TextVerse &= RtzVerseFont
                TextVerse &= ModSt.HiliteFormat(TextData.Verses(RefV).Text, HiliteMode, Nothing, False, Nothing, 0, 0, VerseFontSize, "")
                TextVerse &= ModSt.FenvavoLocatorGet(RefV, True)
                ' Closing parentheses are trimmed from both ends, so a verse ending in ".)" still
                ' counts as ending a sentence.
                Dim VerseTextHold As String = TextData.Verses(RefV).Text.Trim(")"c)
                ' The proxy character is appended only after ".", "!" or "?"; it is swapped for
                ' the boxed end marker once the text has been split into lines.
                Select Case VerseTextHold.Substring(VerseTextHold.Length - 1)
                    Case ".", "!", "?" : TextVerse &= ProxyForDownArrow
                End Select
                '****************************************************************************************************
                'Handle End-of-Section/End-of-Book messages
                '****************************************************************************************************
                Dim TempMessage = FenvavoEndOfMaterialMessage(TextData.Verses(RefV).Ref)
                ' The end-of-section or end-of-book message goes on its own line at 1.1 times the
                ' verse size, e.g. 11.5 * 1.1 = 12.65.
                If TempMessage <> "" Then TextVerse &= vbLf & RtzFontx(EnumSettingsFonts.Standard, VerseFontSize * 1.1, -1, -1, 0) & TempMessage & vbLf
                '****************************************************************************************************
                'Parse the current entry into individual lines of text
                '****************************************************************************************************
                Dim Lines As String() = RtzParse(e.Graphics, True, TextRef & " " & TextVerse, TextWidth, 0, 0, False, False)
                Dim SectionHeadings As New List(Of String)
                ' The section is looked up for every entry, though only the BySection branch uses
                ' it.
                Dim TempSection As ModSt.StructTextData.StructSection = ForceBreakdownModeSectionFromId(HoldVerses(I)._SectionId)
                ' In Learning Order a heading is added only when this verse is the first verse
                ' (RefxLow) of its section.
                If FenvavoStudyScripturesConfig = EnumFenvavoStudyScripturesConfig.BySection Then
                    If TempSection.RefxLow = HoldVerses(I).Key Then
                        Dim TempList = FenvavoSectionHeadingLinesGet(HoldVerses(I)._SectionId, VerseHeadFontSize, ColumnWidth)
                        SectionHeadings.AddRange(TempList)
                    End If
                Else
                    ' In breakdown mode the heading comes at the first verse of each book;
                    ' otherwise it comes at the first verse of each chapter.
                    If ModSt.ForceBreakdownMode = True Then
                        Dim TempBookKey = ModSt.TextData.Chapters(RefC).BookKey
                        If RefV = ModSt.TextData.Books(TempBookKey).RefxLow Then
                            'Get a list of the batches of the current chapter
                            Dim RefvBatches As New List(Of List(Of Integer))
                            Dim LastNbr As Integer = -1
                            ' Groups the book's verse keys into runs of consecutive verse numbers.
                            ' A new run starts whenever Nbr is not the previous Nbr + 1, e.g.
                            ' numbers 1,2,3,7,8 form {1,2,3} and {7,8}, and a new chapter
                            ' restarting at 1 also starts a new run.
                            For TempRefV = ModSt.TextData.Books(TempBookKey).RefxLow To ModSt.TextData.Books(TempBookKey).RefxHigh
                                If RefvBatches.Count = 0 OrElse ModSt.TextData.Verses(TempRefV).Nbr <> LastNbr + 1 Then RefvBatches.Add(New List(Of Integer))
                                LastNbr = ModSt.TextData.Verses(TempRefV).Nbr
                                RefvBatches(RefvBatches.Count - 1).Add(TempRefV)
                            Next
                            Dim RefList As String = ""
                            If ShowPubs Then
                                ' The first run is formatted in Full style and later runs in
                                ' VerseNbr style, separated by "; ", e.g. a full reference for 1–3
                                ' followed by "; 7–8".
                                For TempRefVBatch = 0 To RefvBatches.Count - 1
                                    Dim TempStyle As EnumRefStyle
                                    If TempRefVBatch = 0 Then
                                        TempStyle = EnumRefStyle.Full
                                    Else
                                        TempStyle = EnumRefStyle.VerseNbr
                                        RefList &= "; "
                                    End If
                                    Dim TempText As String = ModSt.RefxFormat(RefvBatches(TempRefVBatch)(0), RefvBatches(TempRefVBatch)(RefvBatches(TempRefVBatch).Count - 1), TempStyle)
                                    RefList &= TempText
                                Next
                            Else
                                RefList = ModSt.TextData.Books(TempBookKey).Full
                            End If
                            ' Spaces pad the heading text inside its round box.
                            SectionHeadings.Add(" " & RefList & " ")
                        End If
                    Else
                        ' Same run-building as the book case, limited to the current chapter's key
                        ' range.
                        If RefV = ModSt.TextData.Chapters(RefC).RefxLow Then
                            'Get a list of the batches of the current chapter
                            Dim RefvBatches As New List(Of List(Of Integer))
                            Dim LastNbr As Integer = -1
                            For TempRefV = ModSt.TextData.Chapters(RefC).RefxLow To ModSt.TextData.Chapters(RefC).RefxHigh
                                If RefvBatches.Count = 0 OrElse ModSt.TextData.Verses(TempRefV).Nbr <> LastNbr + 1 Then RefvBatches.Add(New List(Of Integer))
                                LastNbr = ModSt.TextData.Verses(TempRefV).Nbr
                                RefvBatches(RefvBatches.Count - 1).Add(TempRefV)
                            Next
                            Dim RefList As String = ""
                            If ShowPubs Then
                                For TempRefVBatch = 0 To RefvBatches.Count - 1
                                    Dim TempStyle As EnumRefStyle
                                    If TempRefVBatch = 0 Then
                                        TempStyle = EnumRefStyle.Full
                                    Else
                                        TempStyle = EnumRefStyle.VerseNbr
                                        RefList &= "; "
                                    End If
                                    Dim TempText As String = ModSt.RefxFormat(RefvBatches(TempRefVBatch)(0), RefvBatches(TempRefVBatch)(RefvBatches(TempRefVBatch).Count - 1), TempStyle)
                                    RefList &= TempText
                                Next
                            Else
                                RefList = ModSt.TextData.Chapters(RefC).Full
                            End If
                            SectionHeadings.Add(" " & RefList & " ")
                        End If
                    End If
                End If
                '****************************************************************************************************
                'Check to see if the entry will fit in the current column and if not then end the page
                '****************************************************************************************************
                Dim TempPrintY As Single = (Lines.Length + SectionHeadings.Count) * LineHeight
                ' On overflow in the left text column, the entry moves to the right column at the
                ' top of the verse area. In the right column, the page ends and IStart records
                ' this entry so the next page starts with it.
                If ModRtz.PrintY + TempPrintY > PageBounds.Height Then
                    If TextColumn = 0 Then
                        TextColumn += 1
                        ModRtz.PrintY = VersesStartPrintY
                    Else
                        'If the entry will not fit on the page then try to break it after the prompt if partway through
                        'The process is a bit convoluted though because of the version-specific variables
                        IStart = I
                        e.HasMorePages = True
                        Exit For
                    End If
                End If
                '****************************************************************************************************
                'If the firstpart of a book/chapter then add a section heading to the lines
                '****************************************************************************************************
                If SectionHeadings.Count > 0 Then
                    ' Headings are placed before the verse lines, boxed and centered across the
                    ' current text column.
                    Dim Lines2 As New List(Of String)
                    For Each Entry In SectionHeadings
                        Dim TempText = RtzBoxONx(EnumBoxStyle.Round, EnumSettingsColors.NotSet, EnumSettingsColors.Black, EnumSettingsColors.White, False) & Entry & "├BoxOFF┤"
                        Lines2.Add(RtzFontx(EnumSettingsFonts.Standard, VerseHeadFontSize, -1, 0, 0) & RtzJustify(e.Graphics, HorizontalAlignment.Center, TempText, LayoutOffsetX + LayoutX(TextColumn), TextWidth, ""))
                    Next
                    Lines2.AddRange(Lines)
                    Lines = Lines2.ToArray
                End If
                For TempLineNbr = 0 To Lines.Length - 1
                    ' The proxy is replaced line by line after parsing, so the wrapping was
                    ' measured with the proxy and not with the longer font and box markup.
                    If Lines(TempLineNbr) <> "" Then Lines(TempLineNbr) = Lines(TempLineNbr).Replace(ProxyForDownArrow, TxtEndMarker)
                Next
                ' Positions all lines horizontally at the current text column's left edge.
                RtzLinesX(Lines, LayoutOffsetX + LayoutX(TextColumn))
                ' The Y tag pins the entry's first line to the current PrintY.
                Lines(0) = "├Y" & ModRtz.PrintY.ToString & "┤" & Lines(0)
                ModRtz.PrintLines(e.Graphics, Lines, 0)
                '****************************************************************************************************
                'Save the last entry processed before checking for more passes
                '****************************************************************************************************
                IstartForSave = I
            Next
            '****************************************************************************************************
            'Print a vertical dividing line both sides of the outermost columns
            '****************************************************************************************************
            ModRtz.PrintLines(e.Graphics, {"├ZColumnline" & 0 & "~" & ColumnStart.ToString & "~" & VersesStartPrintY.ToString & "~" & LayoutMarginBounds.Height.ToString & "┤"}, 0)
            '****************************************************************************************************
            'End the loop for next column
            '****************************************************************************************************
            IStart = IstartForSave + 1
        Next
        ' An odd page count requests one more page, so output ends on an even count; the extra
        ' page prints as a filler or a heading-only page.
        If IsOdd(PageCount) = True Then e.HasMorePages = True
        Call SampleCheck(e, PageCount, 2)
    End Sub
    ''' <summary>
    ''' Returns 15 for junior and 20 for senior material, and 0 for any other Orgcodex.
    ''' </summary>
    Private Function FenvavoStudyScriptures_QuizVerseBreak() As Integer
        Dim retFenvavoStudyScriptures_QuizVerseBreak As Integer = 0
        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.UPCJR : retFenvavoStudyScriptures_QuizVerseBreak = 15
            Case EnumOrgcodex.UPCSR : retFenvavoStudyScriptures_QuizVerseBreak = 20
        End Select
        Return retFenvavoStudyScriptures_QuizVerseBreak
    End Function
#End Region

#Region "FENVAVO Unique Verses"
    ''' <summary>
    ''' Turns the configuration code into a jump configuration, builds HoldEntrys from HoldRefxs and
    ''' sets IMax for FenvavoUniqueVerses_PrintPage. It must run before that routine, which reads
    ''' HoldEntrys and FenvavoUniqueVersesConfig.
    ''' </summary>
    Private Sub FenvavoUniqueVerses_Init(ByVal TempConfig As Integer)
        'Set the configuration code
        FenvavoUniqueVersesConfig = CType(TempConfig, EnumFenvavoUniqueVersesConfig)
        '****************************************************************************************************
        'Get the config parameters from the config code
        '****************************************************************************************************
        Dim ConfigJump As ModSt.EnumJumpConfig
        ' Beginnings configs sort by the start of the verse; endings configs use the reverse
        ' alphabetical orders, one of them grouped by chapter.
        Select Case FenvavoUniqueVersesConfig
            Case EnumFenvavoUniqueVersesConfig.BeginningsByAlpha : ConfigJump = ModSt.EnumJumpConfig.Alphabetical
            Case EnumFenvavoUniqueVersesConfig.BeginningsByChrono : ConfigJump = ModSt.EnumJumpConfig.Chronological
            Case EnumFenvavoUniqueVersesConfig.EndingsByEnding : ConfigJump = ModSt.EnumJumpConfig.ReverseAlphabetical
            Case EnumFenvavoUniqueVersesConfig.EndingsByChapter : ConfigJump = ModSt.EnumJumpConfig.ReverseAlphabeticalByChapter
        End Select
        '****************************************************************************************************
        'Refine the jumps
        '****************************************************************************************************
        HoldEntrys = ModSt.JumpToEntry(HoldRefxs, ConfigJump, False, "")
        '****************************************************************************************************
        'Sort in learning order for bible teacher materials
        '****************************************************************************************************
        If ForceBreakdownMode = True Then
            Select Case FenvavoUniqueVersesConfig
                Case EnumFenvavoUniqueVersesConfig.BeginningsByChrono
                    ' Only Beginnings-by-Chrono is re-sorted, by section, in breakdown mode, which
                    ' matches the "by Section" title used when printing.
                    Array.Sort(HoldEntrys, New ModSt.IComparerSortEntry(EnumSortOrder.AlphaBySection))
            End Select
        End If
        '****************************************************************************************************
        'Set the start and max counters
        '****************************************************************************************************
        IMax = HoldEntrys.GetUpperBound(0)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Prints one text column per layout column. Each entry shows either the whole verse, the
    ''' reference plus opening words, or the right-justified tail of the verse with the jump ending
    ''' underlined, depending on FenvavoUniqueVersesConfig.
    ''' </summary>
    Private Sub FenvavoUniqueVerses_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        '****************************************************************************************************
        'Variable setup
        '****************************************************************************************************
        Dim IstartForSave As Integer
        '****************************************************************************************************
        'Set the page layout
        '****************************************************************************************************
        Dim TopOfText As Single
        Dim PrintGutterY As Single
        ' Legal sizes get a 15-unit height allowance and a binding gutter from the page count;
        ' Letter gets no left gutter.
        Select Case InResourceParams.PaperSize
            Case EnumPaperSize.Legal11by14, EnumPaperSize.Legal8by11
                TopOfText = 0
                PrintGutterY = 15
                ModRtz.PrintGutterLeft = CalcGutter(PageCount)
            Case EnumPaperSize.Letter
                ModRtz.PrintGutterLeft = 0
        End Select
        Dim PageBounds As New Size(LayoutMarginBounds.Width + TopOfText, LayoutMarginBounds.Height + PrintGutterY - TopOfPageY)
        '****************************************************************************************************
        'Calculate some common sizes 
        '****************************************************************************************************
        Dim Scale As Single = CalcScale(InResourceParams.PaperSize)
        Dim ScreenFont As EnumSettingsFonts
        Dim VerseHeadFontSize As Single
        Dim MiniRefFontSize As Single
        Dim VerseFontSize As Single
        Select Case InResourceParams.PaperSize
            Case EnumPaperSize.Legal11by14, EnumPaperSize.Legal8by11
                ScreenFont = EnumSettingsFonts.Standard
                VerseHeadFontSize = 10 * Scale
                MiniRefFontSize = 9 * Scale
                VerseFontSize = 9 * Scale
            Case EnumPaperSize.Letter
                Select Case ModInfo.Orgcodex
                    Case EnumOrgcodex.UPCJR
                        ScreenFont = EnumSettingsFonts.Tahoma
                        VerseHeadFontSize = 12.5
                        MiniRefFontSize = 11.5
                        VerseFontSize = 11.5
                    Case EnumOrgcodex.UPCSR
                        ScreenFont = EnumSettingsFonts.Tahoma
                        VerseHeadFontSize = 12.5
                        MiniRefFontSize = 11.5
                        VerseFontSize = 11.5
                End Select
        End Select
        '****************************************************************************************************
        'Set the column dimensions
        '****************************************************************************************************
        Dim IndentWidth = 3 * Scale
        ' The reference column is sized by measuring a sample reference in the mini font, so real
        ' references of that form fit in the reserved space.
        Dim RefWidth As Single = MeasureTextWidth(e.Graphics, "Xxx 99:99", New System.Drawing.Font(SettingsFonts(0, ScreenFont).Font.Name, MiniRefFontSize))
        ' Text width is the page width less the reference column and an indent on each side; e.g.
        ' 700 − 70 − 6 = 624 at Scale 1.
        Dim TextWidth As Integer = PageBounds.Width - RefWidth - (IndentWidth * 2)
        '****************************************************************************************************
        'Standard Heading
        '****************************************************************************************************
        If IStart > IMax And ProgInfo.Id = EnumProgId.Pririlor Then FillerPageFlag = True
        '****************************************************************************************************
        'Set the page layout direction
        '****************************************************************************************************
        Dim PageTitle As String = BracketsDelete("()", InTheme, "", 0, -1, False).Trim
        Dim PartTitle As String = String.Empty
        ' The part title names the configuration; the two by-position configs say "Section" in
        ' breakdown mode, matching the section sort in the Init routine.
        Select Case FenvavoUniqueVersesConfig
            Case EnumFenvavoUniqueVersesConfig.BeginningsByAlpha : PartTitle = "Unique Beginnings –Complete Verse"
            Case EnumFenvavoUniqueVersesConfig.BeginningsByChrono
                PartTitle = "Unique Beginnings by "
                If ForceBreakdownMode = True Then
                    PartTitle &= "Section"
                Else
                    PartTitle &= "Chapter & Verse"
                End If
            Case EnumFenvavoUniqueVersesConfig.EndingsByEnding : PartTitle = "Verse Endings – by Ending"
            Case EnumFenvavoUniqueVersesConfig.EndingsByChapter
                PartTitle = "Verse Endings – by "
                If ForceBreakdownMode = True Then
                    PartTitle &= "Section"
                Else
                    PartTitle &= "Chapter & Verse"
                End If
                PartTitle &= " – by Ending"
        End Select
        '****************************************************************************************************
        'Process the heading for each column of scripture text
        '****************************************************************************************************
        Dim HoldPrintY = PrintY
        Dim HoldIStart = IStart
        For TempColNbr = 0 To (LayoutColMax - 1)
            'Reset the column-specific variables
            PrintY = HoldPrintY 'reset printY to top of page
            IStart = HoldIStart
            '****************************************************************************************************
            'Set the left margin start point for the current layout column
            '****************************************************************************************************
            LayoutOffsetX = TempColNbr * PdocLocal.DefaultPageSettings.Bounds.Width / LayoutColMax
            '****************************************************************************************************
            'Print the heading for each new column of scripture text
            '****************************************************************************************************
            Select Case InResourceParams.PaperSize
                ' Legal paper uses the alternating header and starts the text at that header's
                ' height; Letter uses the FENVAVO header with the theme and part titles.
                Case EnumPaperSize.Legal11by14, EnumPaperSize.Legal8by11
                    PrintHeaderAlternating(e.Graphics, PartTitle, "", PrintedPageCount, PageBounds.Width, 0, True, TopOfPageY, FillerPageFlag, True, False)
                    PrintY = PrintHeaderAlternatingHeight()
                Case EnumPaperSize.Letter
                    Fenvavo_Header(e, PageBounds.Width, InResourceParams.Resource, EnumResource.FenvavoUniqueVerses, PageTitle, PartTitle, "", "", PrintedPageCount, LayoutOffsetX)
            End Select
            ' Unlike the study-scripture page, the 11-unit lift is applied here before the filler
            ' check.
            PrintY -= 11
            If FillerPageFlag = True Then Continue For
            '****************************************************************************************************
            'Loop through all the verses until all the space on the page is used up
            '****************************************************************************************************
            Dim LineIndent As Single = 0
            Dim LineHeight = MeasureTextHeight(e.Graphics, "X", New System.Drawing.Font(SettingsFonts(0, 0).Font.Name, MiniRefFontSize))
            ' Reset for each layout column, so every column shows the first section box of its run
            ' again.
            Dim SectionIdLast As String = String.Empty
            For I = IStart To IMax
                '****************************************************************************************************
                'Update the progress display here to show that active work is occurring
                '****************************************************************************************************
                UpdateProgress(True, I, IMax, "")
                '****************************************************************************************************
                'Set up the variables/properties needed to process this pass
                '****************************************************************************************************
                'Standard stuff
                Dim RefV = HoldEntrys(I).Locations(0).Refx
                'Fill the array
                Dim TextRef As String
                ' References use the mini style at the mini font size.
                TextRef = RtzFontx(ScreenFont, MiniRefFontSize, 0, 0, 0) & ModSt.RefxFormat(RefV, 0, EnumRefStyle.Mini)
                If SubsetDivisionRefs.Contains(TextData.Verses(RefV).Ref) = False Then
                    TextRef = RtzBoxONx(EnumBoxStyle.Square, EnumSettingsColors.NotSet, EnumSettingsColors.FENVAVO_OutOfRangeGray, EnumSettingsColors.Black, False) & TextRef & "├BoxOFF┤"
                End If

                Dim TextVerse As String
                TextVerse = RtzFontx(ScreenFont, VerseFontSize, 0, 0, 0)
                Dim NormalFont As New Drawing.Font(SettingsFonts(0, ScreenFont).Font.Name, VerseFontSize, FontStyle.Regular)
                Dim Lines() As String = Nothing
                Select Case FenvavoUniqueVersesConfig
                    Case EnumFenvavoUniqueVersesConfig.BeginningsByAlpha, EnumFenvavoUniqueVersesConfig.BeginningsByChrono
                        Dim TempModeStr = String.Empty
                        Select Case FenvavoUniqueVersesConfig
                            Case EnumFenvavoUniqueVersesConfig.BeginningsByAlpha
                                Dim HiliteMode As New StructHiliteMode
                                HiliteMode.Mode = EnumHiliteMode.None
                                HiliteMode.JumpFlag = True
                                HiliteMode.Refxs = {RefV}
                                ' Beginnings-by-Alpha prints the whole verse with its jump marked,
                                ' followed by the reference in parentheses.
                                TempModeStr = TextVerse & ModSt.HiliteFormat(TextData.Verses(RefV).Text, HiliteMode, Nothing, False, Nothing, 0, 0, VerseFontSize, "")
                                TextVerse = TempModeStr & " (" & TextRef & ")"
                            Case EnumFenvavoUniqueVersesConfig.BeginningsByChrono
                                Dim ColumnWidth As Single = 100
                                ' Beginnings-by-Chrono prints the reference, moves to x = 100 with
                                ' the X tag, and then prints the words ParseWords returns up to
                                ' the verse's JumpBeg.
                                TextVerse = TextRef & "├X" & ColumnWidth.ToString & "┤" & ModSt.ParseWords(TextData.Verses(RefV).Text, 1, TextData.Verses(RefV).JumpBeg, True, False)
                                'Add the section head if applicable
                                If ForceBreakdownMode = True Then
                                    ' A round-boxed section id is inserted on its own line only
                                    ' when the section changes from the previous entry.
                                    If TextData.Verses(RefV)._SectionId <> SectionIdLast Then
                                        SectionIdLast = TextData.Verses(RefV)._SectionId
                                        Dim TempSection = RtzBoxONx(EnumBoxStyle.Round, EnumSettingsColors.NotSet, EnumSettingsColors.Black, EnumSettingsColors.White, False) & TextData.Verses(RefV)._SectionId & "├BoxOFF┤"
                                        TextVerse = TempSection & vbNewLine & TextVerse
                                    End If
                                End If
                        End Select
                        ' Both beginnings layouts are wrapped to TextWidth and may span several
                        ' lines.
                        Lines = RtzParse(e.Graphics, True, TextVerse, TextWidth, 0, 0, False, False)
                    Case EnumFenvavoUniqueVersesConfig.EndingsByEnding, EnumFenvavoUniqueVersesConfig.EndingsByChapter
                        ' The reference column begins 115 units in from the right margin.
                        Dim RefBegX = PrintMarginLeft + LayoutMarginBounds.Width - 115
                        Dim TextHiVerse As String = String.Empty
                        Dim HiVerseWidth As Single = 0
                        Dim ParseVerse As ModCommon.StructParse() = ModCommon.ParseGeneric(TextData.Verses(HoldEntrys(I).Locations(0).Refx).Text, 0, False, "")
                        ' Builds the longest tail of the verse that fits in TextWidth by
                        ' prepending words from the last one backward, stopping at the first word
                        ' that would overflow; word 0 is never included. When the word at JumpEnd
                        ' is reached, an underline-on tag goes in front of it. For example, with
                        ' 12 words and JumpEnd 9, words 9–12 are underlined and any earlier words
                        ' that fit are not.
                        For TempI = ParseVerse.GetUpperBound(0) To 1 Step -1
                            Dim Temp = ParseVerse(TempI).Bef & ParseVerse(TempI).Word & ParseVerse(TempI).Aft
                            Dim Keep = MeasureTextWidth(e.Graphics, Temp, NormalFont)
                            If HiVerseWidth + Keep <= TextWidth Then
                                HiVerseWidth += Keep
                                TextHiVerse = Temp & TextHiVerse
                                If TempI = TextData.Verses(HoldEntrys(I).Locations(0).Refx).JumpEnd Then TextHiVerse = "├\ul1┤" & TextHiVerse
                            Else
                                Exit For
                            End If
                        Next
                        ' Underlining is switched off at the end of the tail so it does not carry
                        ' into the reference.
                        TextHiVerse = TextHiVerse.Trim & "├\ul0┤"
                        Lines = New String(0) {}
                        ' Endings always print as one line: the tail is right-justified to end 10
                        ' units before the reference column, and then the reference is placed at
                        ' RefBegX within this layout column.
                        Lines(0) = "├X" & LayoutOffsetX & "┤" & TextVerse & RtzJustify(e.Graphics, HorizontalAlignment.Right, TextHiVerse, LayoutOffsetX, RefBegX - 10, "") & "├X" & (LayoutOffsetX + RefBegX).ToString & "┤" & TextRef
                End Select
                ' The measuring font is created per entry and disposed here once both branches
                ' have finished with it.
                NormalFont.Dispose()
                Dim TempPrintY As Integer = 0
                ' TempPrintY is fixed at 0, so the needed height is just the line count times
                ' LineHeight.
                Dim TempHeight As Single = (Lines.Length + TempPrintY) * LineHeight
                ' With one text column, an entry that does not fit ends the page, and IStart
                ' records it for the next page.
                If ModRtz.PrintY + TempHeight > PageBounds.Height Then
                    'If the entry will not fit on the page then try to break it after the prompt if partway through
                    'The process is a bit convoluted though because of the version-specific variables
                    IStart = I
                    e.HasMorePages = True
                    Exit For
                End If
                '****************************************************************************************************
                'Print the text lines
                '****************************************************************************************************
                RtzLinesX(Lines, LineIndent)
                Lines(0) = "├Y" & ModRtz.PrintY.ToString & "┤" & Lines(0)
                '****************************************************************************************************
                'Print any inter-chapter dividers that might be needed
                '****************************************************************************************************
                If FenvavoUniqueVersesConfig = EnumFenvavoUniqueVersesConfig.EndingsByChapter Then
                    ' In Endings-by-Chapter a thin gray divider follows the last entry of each
                    ' chapter. The last entry overall is never compared, because there is no next
                    ' entry.
                    If I < HoldEntrys.GetUpperBound(0) Then
                        Dim I_ChapterKey = TextData.Verses(HoldEntrys(I).Locations(0).Refx).ChapterKey
                        Dim IPlus1_ChapterKey = TextData.Verses(HoldEntrys(I + 1).Locations(0).Refx).ChapterKey
                        If I_ChapterKey <> IPlus1_ChapterKey Then
                            ' Growing the array to two elements relies on the endings branch
                            ' having produced exactly one line.
                            ReDim Preserve Lines(1)
                            Lines(1) = RtzDivider("├ZDividerThin~", EnumSettingsColors.FENVAVO_GrayDivider, LayoutOffsetX + LineIndent, LayoutOffsetX + PageBounds.Width)
                        End If
                    End If
                End If
                PrintLines(e.Graphics, Lines, 0)
                '****************************************************************************************************
                'Save the last entry processed before checking for more passes
                '****************************************************************************************************
                IstartForSave = I
            Next
            '****************************************************************************************************
            'End the loop for next column
            '****************************************************************************************************
            IStart = IstartForSave + 1
        Next
        ' The same SampleCheck call with PageCount and 2 as in the study-scripture page ends this
        ' page as well.
        Call SampleCheck(e, PageCount, 2)
    End Sub
#End Region

#Region "FENVAVO Workbook"
    ''' <summary>
    ''' Stores the workbook configuration and runs its own Init routine; a value not listed here
    ''' leaves IMax and the entry data as they were.
    ''' </summary>
    Private Sub FenvavoWorkbook_Init(ByVal TempConfig As Integer)
        'Set the configuration code
        FenvavoWorkbookConfig = CType(TempConfig, EnumFenvavoWorkbookConfig)
        Select Case FenvavoWorkbookConfig
            Case EnumFenvavoWorkbookConfig.StudyQuizzes
                FenvavoWorkbook_StudyQuizzes_Init()
            Case EnumFenvavoWorkbookConfig.LocateThisVerseBeginnings, EnumFenvavoWorkbookConfig.LocateThisVerseEndings
                FenvavoWorkbook_LocateThisVerse_Init()
            Case EnumFenvavoWorkbookConfig.OnceUsedWordsFitb
                FenvavoWorkbook_OnceUsedWordsFitb_Init()
            Case EnumFenvavoWorkbookConfig.FirstAndLastWords
                FenvavoWorkbook_FirstAndLastWords_Init()
            Case EnumFenvavoWorkbookConfig.OnceUsedWords
                FenvavoWorkbook_OnceUsedWords_Init()
            Case EnumFenvavoWorkbookConfig.TwiceUsedWords
                FenvavoWorkbook_TwiceUsedWords_Init()
        End Select
    End Sub
#Region "FENVAVO Workbook - Study Quizzes"
    ''' <summary>
    ''' Loads the season's Study Quizzes question file from the program folder. It reads the
    ''' question sets numbered above 0 sorted by set number, their coverage and format settings, and
    ''' the Qi data, and sets IMax to the highest set so pages iterate by set.
    ''' </summary>
    Private Sub FenvavoWorkbook_StudyQuizzes_Init()
        Dim FileX As New System.IO.FileInfo(PathProgFiles & "\From Whitfield\" & ModInfo.Season.ToString & " WorkbookStudyQuizzes.qwriter")
        If FileX.Exists Then
            ' The file-open fixes are applied before any reading, so every later read sees the
            ' fixed file.
            Call QuesFileOpenFixes(FileX.FullName)
            'Open/Get the Qd array(s)
            FenvavoWorkbook_StudyQuizzes_Qds = QuesFileToQd(FileX.FullName, "QuesSet>0", EnumSortOrder.SetNbr, False)
            ' With no questions, only the message is shown and IMax becomes 0; the coverage,
            ' set-max and Qi fields keep their earlier values.
            If Not FenvavoWorkbook_StudyQuizzes_Qds Is Nothing Then
                Dim SetxList = QuesSetxsFromQds(FenvavoWorkbook_StudyQuizzes_Qds)
                'Coverages & format settings
                FenvavoWorkbook_StudyQuizzes_FormatSettings = QuesCoveragesPop(FileX.FullName, Nothing, SetxList.ToArray)
                ' The last set in the list is taken as the maximum, which depends on the order
                ' QuesSetxsFromQds returns.
                FenvavoWorkbook_StudyQuizzes_SetMax = SetxList.Item(SetxList.Count - 1)
                IMax = FenvavoWorkbook_StudyQuizzes_SetMax
                'Open/Get the Qi array
                FenvavoWorkbook_StudyQuizzes_Qi = QuesFileToQi(FileX.FullName, False)
            Else
                MessageBox.Show("Error: No questions found on input file for Study Quizzes.")
                IMax = 0
            End If
        Else
            ' A missing file shows an error and sets IMax to 0 without loading any question data.
            MessageBox.Show("Error: No input file found for StudyQuizzes.")
            IMax = 0
        End If
    End Sub
#End Region
#End Region

#Region "FENVAVO Jump Scriptures Keyword"
#End Region

#End Region
End Module
