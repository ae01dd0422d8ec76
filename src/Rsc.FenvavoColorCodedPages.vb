' Prints one page of the SYRETIA color-coded verse pages for the current division. It sets
' margins, header and footer presence, and cell geometry from FenvavoColorCodedPagesConfig and the
' parity of PageCount. It then fills a grid of cells: one cell for each non-pocket configuration,
' and two rows by three columns for the pocket ones. Verses from FenvavoColorCodedItems, starting
' at the shared IStart, are each built as RTZ markup and stacked down the cell until the next one
' would overflow. The index where the page stopped is written back to IStart, and e.HasMorePages
' asks for another call. The module-level state it reads and writes includes IStart, IMax,
' FillerPageFlag and the ModRtz print margins.
Imports NorvoVex.ModCommon
Imports NorvoVex.ModShare
Imports NorvoVex.ModRtz


Partial Module Rsc


    '********************************************************************************************************************************

#Region "SYRETIA Color Coded Pages"


    ''' <summary>
    ''' Each call prints exactly one page. Its result is the drawing on e.Graphics, the value of
    ''' e.HasMorePages, and the new IStart. A later call depends on IStart, FillerPageFlag and the
    ''' FenvavoColorCodedVerticalPageRange values left by the previous one, so calls must come in
    ''' page order.
    ''' </summary>
    Private Sub FenvavoColorCodedPages_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        'SYRETIA Color Coded Pages

        'Declarations
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim PtSz As Single
        Dim HiliteMode As ModSt.StructHiliteMode
        Dim BarcodeFlag As Boolean
        Dim XTab As Integer
        Dim YTab As Single
        Dim XPos As Single
        Dim Y1 As Single
        Dim Y2 As Single
        Dim YOffset As Single
        Dim AdjRef As String
        Dim BookRef As String
        Dim PgNbr As String
        Dim ColorBg As ModSettings.EnumSettingsColors
        Dim HeaderFlag As Boolean
        Dim FooterFlag As Boolean
        Dim NewBookFlag As Boolean
        Dim NbrCellRows As Integer
        Dim NbrCellCols As Integer
        Dim XX As Single
        Dim YY As Single
        Dim Y As Single
        Dim Text As String
        Dim Lines As List(Of String)
        Dim LinesPixels As Single
        Dim PageOfst As Integer
        Dim BarcodeOfst As Integer
        Dim CellTopY As Single
        Dim H As Single
        Dim H2 As Single
        Dim IMaxX As Integer
        Dim OuterRuleHeight As Single
        Dim SinglesTitleText As String
        Dim SinglesPtsz As Single
        Dim NbrSinglesLines As Integer
        Dim NbrSinglesCols As Integer
        Dim SinglesWidth As Single
        Dim SinglesHeight As Single
        Dim HStart As Single
        Dim Fontx As ModSettings.EnumSettingsFonts
        Dim VerseRef As String
        Dim VerseRtz As String
        Dim WithRtz As Boolean
        Dim EndMarkerRtz As String
        Dim LastChar As String
        Dim LocatorRtz As String
        Dim Adjx As Integer
        Dim AttribLines As Integer
        Dim NbrLines As Integer
        Dim TrailingRefRtz As String
        Dim Lines2 As List(Of String)
        Dim HeadingLines As List(Of String)
        Dim HeadingLineHt As Single
        Dim HeadingRtz As String
        Dim VerseBegin As String
        Dim Lines3() As String
        Dim YStart As Single
        Dim ColX As Integer
        Dim FreeHeight As Single
        Dim BarcodeHeight As Single
        Dim BarcodeGap As Single
        Dim BarcodeWidth As Single


        'Set page margins
        If IStart > IMax And ProgInfo.Id = EnumProgId.Pririlor Then FillerPageFlag = True
        ' PageOfst is the extra bottom allowance taken off the usable height. It stays at 25
        ' unless the pocket branch below changes it for the page's parity.
        PageOfst = 25

        ' These defaults of 25 apply unless the configuration switch below replaces them.
        ModRtz.PrintMarginLeft = 25
        ModRtz.PrintMarginTop = 25

        Select Case FenvavoColorCodedPagesConfig
            Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B,
             EnumFenvavoColorCodedPagesConfig.CrossVerses, EnumFenvavoColorCodedPagesConfig.UniqueBeginnings,
             EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                ' On full-size pages the left margin and XTab alternate with page parity: 65/80 on
                ' odd pages and 30/40 on even pages. Both values feed the MarginBounds width
                ' below.
                If IsOdd(PageCount) Then
                    ModRtz.PrintMarginLeft = 65
                    XTab = 80
                Else
                    ModRtz.PrintMarginLeft = 30
                    XTab = 40
                End If

            Case EnumFenvavoColorCodedPagesConfig.Pocket, EnumFenvavoColorCodedPagesConfig.Pocket_B, EnumFenvavoColorCodedPagesConfig.AlphaPocket
                ' Pocket pages keep the left margin and instead alternate the top margin and
                ' PageOfst: 17/50 on odd pages and 40/25 on even pages. XTab is left at 0 here.
                If IsOdd(PageCount) Then
                    ModRtz.PrintMarginTop = 17
                    PageOfst = 50
                Else
                    ModRtz.PrintMarginTop = 40
                    PageOfst = 25
                End If
        End Select

        ' Worked numbers: a full-size odd page gets width Width-65+80 = Width+15 and height
        ' Height+100-25-25 = Height+50. A pocket odd page gets width Width-25 and height
        ' Height+100-17-50 = Height+33. A pocket even page gets height Height+35.
        Dim MarginBounds = New Size(e.MarginBounds.Width - ModRtz.PrintMarginLeft + XTab, e.MarginBounds.Height + 100 - ModRtz.PrintMarginTop - PageOfst)

        ' The division chooses the background color passed to the header, footer, barcode and
        ' vertical routines. A division not listed here leaves ColorBg at the enum's default
        ' value.
        Select Case InResourceParams.Division
            Case EnumDivision.UPCSR_Experienced : ColorBg = ModSettings.EnumSettingsColors.UPCSR_Experienced
            Case EnumDivision.UPCSR_Intermediate : ColorBg = ModSettings.EnumSettingsColors.UPCSR_Intermediate
            Case EnumDivision.UPCJR_Junior : ColorBg = ModSettings.EnumSettingsColors.UPCJR_Junior
            Case EnumDivision.UPCJR_Beginner : ColorBg = ModSettings.EnumSettingsColors.UPCJR_Beginner
        End Select

        'Print Header and Footer
        Select Case FenvavoColorCodedPagesConfig
            Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B,
             EnumFenvavoColorCodedPagesConfig.CrossVerses, EnumFenvavoColorCodedPagesConfig.UniqueBeginnings,
             EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                ' Every full-size configuration starts with both a header and a footer. The
                ' special case just below is the only exception.
                HeaderFlag = True
                FooterFlag = True
                ' The condition is compared with FooterFlag, which is True at this point. So the
                ' footer is dropped only when all four terms hold, and only for that one page.
                If (ModCommon.ModInfo.Season = 2019 And InResourceParams.Division = EnumDivision.UPCJR_Junior And FenvavoColorCodedPagesConfig = EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular And PageCount = 6) = FooterFlag Then
                    FooterFlag = False
                End If

            Case EnumFenvavoColorCodedPagesConfig.Pocket, EnumFenvavoColorCodedPagesConfig.Pocket_B, EnumFenvavoColorCodedPagesConfig.AlphaPocket
                ' On pocket pages HeaderFlag and FooterFlag begin False. So the header appears
                ' only on page 1 and the footer only on even pages.
                If PageCount = 1 Then HeaderFlag = True
                If IsEven(PageCount) Then FooterFlag = True
        End Select


        ' The defaults describe a single cell that fills the margin box. The pocket cases below
        ' replace them with a 2 x 3 grid and fixed cell sizes.
        NbrCellRows = 1
        NbrCellCols = 1
        XX = MarginBounds.Width
        YY = MarginBounds.Height
        SinglesWidth = MarginBounds.Width
        SinglesHeight = MarginBounds.Height / NbrCellRows 'PageHeight
        H2 = 1100
        ' All body text uses the shrink font and size. PtSz is the base for every other height in
        ' this routine.
        Fontx = ShrinkFontx
        PtSz = ShrinkFontsize

        Select Case FenvavoColorCodedPagesConfig
            Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular
                ' SinglesPtsz is always three quarters of PtSz (12 pt gives 9 pt) and is only used
                ' by the superscript conversion. BarcodeOfst differs per configuration and feeds
                ' the footer height, the footer position and the barcode spacing.
                SinglesPtsz = PtSz * 0.75
                NbrSinglesLines = 1 : NbrSinglesCols = 2 : BarcodeOfst = 35

            Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B
                SinglesPtsz = PtSz * 0.75
                NbrSinglesLines = 1 : NbrSinglesCols = 2 : BarcodeOfst = 20

            Case EnumFenvavoColorCodedPagesConfig.CrossVerses
                SinglesPtsz = PtSz * 0.75
                NbrSinglesLines = 1 : NbrSinglesCols = 2 : BarcodeOfst = 20

            ' On pocket pages, J walks NbrCellRows downward in steps of YY
            ' (850 / 2 = 425), and K walks NbrCellCols across in steps of XX (1100 / 3 ≈ 366.7). That
            ' gives six 330 x 365 cells, and H2 matches the 425 cell height.
            Case EnumFenvavoColorCodedPagesConfig.Pocket, EnumFenvavoColorCodedPagesConfig.Pocket_B
                SinglesPtsz = PtSz * 0.75
                NbrCellRows = 2 : NbrCellCols = 3
                NbrSinglesLines = 2 : NbrSinglesCols = 1
                BarcodeOfst = 10
                SinglesWidth = 330
                XX = 1100 / NbrCellCols
                SinglesHeight = 365
                YY = 850 / NbrCellRows
                H2 = 425

            Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                SinglesPtsz = PtSz * 0.75
                NbrSinglesLines = 1 : NbrSinglesCols = 2 : BarcodeOfst = 35
                If FillerPageFlag = True Then
                    FenvavoColorCodedVerticalPageRangeStart = ""
                Else
                    ' The UniqueBeginnings range start is the upper-cased first character of the
                    ' first item on the page. This needs that item's text to be non-empty. A
                    ' filler page has no item, so it gets an empty start.
                    FenvavoColorCodedVerticalPageRangeStart = FenvavoColorCodedItems(IStart).Text.Substring(0, 1).ToUpper
                End If

            Case EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular
                SinglesPtsz = PtSz * 0.75
                NbrSinglesLines = 1 : NbrSinglesCols = 2 : BarcodeOfst = 25

            Case EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                SinglesPtsz = PtSz * 0.75
                NbrSinglesLines = 1 : NbrSinglesCols = 2 : BarcodeOfst = 15

            Case EnumFenvavoColorCodedPagesConfig.AlphaPocket
                SinglesPtsz = PtSz * 0.75
                NbrCellRows = 2 : NbrCellCols = 3
                NbrSinglesLines = 2 : NbrSinglesCols = 1
                BarcodeOfst = 10
                SinglesWidth = 330
                XX = 1100 / NbrCellCols
                SinglesHeight = 365
                YY = 850 / NbrCellRows
                H2 = 425
        End Select

        H = PtSz
        ' H1 (one point larger) is the header size. HRef is the heading size. HRng is a fixed 9.5
        ' pt size used for the footer.
        Dim H1 = PtSz + 1

        Dim HRef = PtSz

        Dim HRng = 9.5F

        ' ---Headers---
        Dim HeaderFontHt As Single
        ' Each of the four blocks measures the height of "X" at one size. These heights serve as
        ' line heights: header, footer range, heading, and body (RtzHt) respectively.
        Using MeasureFont As New Font(ModSettings.SettingsFonts(0, Fontx).Font.Name, H1)
            HeaderFontHt = ModCommon.MeasureHeight("X", MeasureFont)
        End Using
        Dim RtzHtRng As Single
        Using MeasureFont As New Font(ModSettings.SettingsFonts(0, Fontx).Font.Name, HRng)
            RtzHtRng = ModCommon.MeasureHeight("X", MeasureFont)
        End Using

        Dim RtzHtHilite As Single
        Using MeasureFont As New Font(ModSettings.SettingsFonts(0, Fontx).Font.Name, HRef)
            RtzHtHilite = ModCommon.MeasureHeight("X", MeasureFont)
        End Using

        Dim RtzHt As Single
        Using MeasureFont As New Font(ModSettings.SettingsFonts(0, Fontx).Font.Name, PtSz)
            RtzHt = ModCommon.MeasureHeight("X", MeasureFont)
        End Using


        'Footer height
        ModRtz.PrintFooterHeight = CInt(RtzHtRng * NbrSinglesCols + BarcodeOfst)

        'Page Y layout depending upon type of page information
        Select Case FenvavoColorCodedPagesConfig
            ' The cell's text height is adjusted per configuration: 11 units more for the Regular
            ' layouts, none for pocket, and 10 less for the others.
            Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular
                SinglesHeight += 11
            Case EnumFenvavoColorCodedPagesConfig.Pocket, EnumFenvavoColorCodedPagesConfig.Pocket_B, EnumFenvavoColorCodedPagesConfig.AlphaPocket
                'Nothing
            Case Else
                SinglesHeight -= 10
        End Select
        ' PrintFooterHeight is RtzHtRng times NbrSinglesCols plus BarcodeOfst. For example,
        ' RtzHtRng 15 on FullSizeRegular gives 15*2+35 = 65. When a footer is printed, that amount
        ' is taken off the height verses may use.
        If FooterFlag Then
            SinglesHeight -= ModRtz.PrintFooterHeight
        End If



        ' IMaxX starts one past the last item, meaning everything remaining fits. An overflow
        ' check sets it to the item that did not fit, and the headers, the vertical range and the
        ' next IStart use it.
        IMaxX = IMax + 1

        ' A filler page prints no verses. Each cell gets only its header (if flagged), a barcode
        ' and, on pocket pages, the footer.
        If FillerPageFlag Then
            For J = 0 To NbrCellRows - 1
                For K = 0 To NbrCellCols - 1

                    ' The cell origin is rounded to whole units. With XX = 1100/3, column K=1
                    ' lands at 367 and K=2 at 733.
                    XTab = CInt(K * XX)
                    Y1 = CInt(J * YY)

                    If HeaderFlag Then
                        Lines = FenvavoColorCodedPages_PrintPageHeaders(e, IMaxX, ColorBg, XTab, Y1, SinglesWidth, HeaderFontHt, NbrSinglesLines, Fontx, H1)
                        ModRtz.PrintLines(e.Graphics, Lines.ToArray, 0)
                    End If


                    ' The barcode is placed two body lines plus the top margin below the cell's
                    ' top.
                    Y2 = Y1 + (RtzHt * 2) + ModRtz.PrintMarginTop
                    FenvavoColorCodedPages_PrintPageBarcode(e, XTab, Y2, SinglesWidth, ColorBg)

                    Select Case FenvavoColorCodedPagesConfig
                        Case EnumFenvavoColorCodedPagesConfig.Pocket, EnumFenvavoColorCodedPagesConfig.Pocket_B, EnumFenvavoColorCodedPagesConfig.AlphaPocket
                            If FooterFlag Then
                                ' The footer Y is the cell top plus the cell height H2, backed off
                                ' by the margin, PageOfst and footer height, then pushed down by
                                ' BarcodeOfst. Worked example for pocket page 2, row 0:
                                ' 0+425-40-25-F+10 = 370-F.
                                YOffset = Y1 + H2 - ModRtz.PrintMarginTop - PageOfst - ModRtz.PrintFooterHeight + BarcodeOfst
                                Lines = FenvavoColorCodedPages_PrintPageFooters(e, InResourceParams.Division, ColorBg, XTab, YOffset, SinglesWidth, Fontx, HRng)
                                ModRtz.PrintLines(e.Graphics, Lines.ToArray, 0)
                            End If

                    End Select

                Next
            Next

        Else

            ' Normal page: each cell collects its own Lines list and prints it at the end of the
            ' cell.
            For J = 0 To NbrCellRows - 1
                YTab = J * YY
                For K = 0 To NbrCellCols - 1

                    XPos = K * XX

                    ' The zero term adds nothing, so Y1 equals XPos. It is used as the horizontal
                    ' ├X┤ code prefixed to the parsed verse and end-of-material text.
                    Y1 = XPos + (0 * (PtSz / 10))
                    Y2 = XPos + (60 * (PtSz / 10))


                    Select Case FenvavoColorCodedPagesConfig
                        Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B,
                         EnumFenvavoColorCodedPagesConfig.CrossVerses, EnumFenvavoColorCodedPagesConfig.UniqueBeginnings,
                         EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                            ' The cell's top is passed to the header routine through
                            ' CellTopY.
                            CellTopY = YTab
                            ' Text starts one header-font height below the cell top, leaving room
                            ' for the header that is added after the verses.
                            HStart = YTab + HeaderFontHt

                        Case EnumFenvavoColorCodedPagesConfig.Pocket, EnumFenvavoColorCodedPagesConfig.Pocket_B, EnumFenvavoColorCodedPagesConfig.AlphaPocket
                            If HeaderFlag Then
                                CellTopY = YTab
                                HStart = YTab + HeaderFontHt
                            Else
                                ' Without a header the text starts at the cell top, and CellTopY
                                ' is left untouched because it is read only when HeaderFlag is
                                ' set.
                                HStart = YTab
                            End If
                    End Select
                    ' OuterRuleHeight is the running vertical offset inside the cell. Every
                    ' heading, verse line and gap added below advances it, and the fit checks
                    ' compare it with SinglesHeight.
                    OuterRuleHeight = 0

                    ' With a header, NbrSinglesLines-1 body lines are reserved. That is none on
                    ' full-size pages and one line on pocket pages.
                    If HeaderFlag Then OuterRuleHeight += RtzHt * (NbrSinglesLines - 1)

                    Lines = New List(Of String)

                    'Normal (Delta) verse logic
                    For I = IStart To IMax

                        'Progress
                        UpdateProgress(True, I, IMax, "")

                        ' Text starts as a font code, and the verse's reference is appended to it
                        ' below.
                        Text = RtzFontx(Fontx, H, -1, 0, 0)
                        BookRef = ModSt.TextData.Books(ModSt.RefxBookx(FenvavoColorCodedItems(I).Key, False)).Full
                        NewBookFlag = False

                        Select Case FenvavoColorCodedPagesConfig
                            Case EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo, EnumFenvavoColorCodedPagesConfig.AlphaPocket
                                AdjRef = String.Empty

                                ' Alpha layouts box the book name whenever the previous item
                                ' belongs to another book. Item 0 always counts as a new book
                                ' because AdjRef stays empty. Because I-1 may lie on an earlier
                                ' page, a page's first verse is boxed only on a real book change.
                                If I > 0 Then AdjRef = ModSt.TextData.Books(ModSt.RefxBookx(FenvavoColorCodedItems(I - 1).Key, False)).Full
                                If AdjRef <> BookRef Then
                                    NewBookFlag = True
                                End If
                        End Select

                        If NewBookFlag Then
                            ' A new book prints the full book name in a black-and-white square
                            ' box, followed by the chapter and verse.
                            Text += RtzBoxONx(ModRtz.EnumBoxStyle.Square, EnumSettingsColors.None, EnumSettingsColors.Black, EnumSettingsColors.White, False) + BookRef + "├BoxOFF┤ " + ModSt.RefxFormat(FenvavoColorCodedItems(I).Key, 0, EnumRefStyle.ChapterNbrVerseNbr)
                        Else
                            PgNbr = String.Empty
                            ' A Books upper bound of exactly 1 selects the chapter-and-verse
                            ' style; any other bound selects the Mini style.
                            If ModSt.TextData.Books.GetUpperBound(0) = 1 Then
                                PgNbr = ModSt.RefxFormat(FenvavoColorCodedItems(I).Key, 0, EnumRefStyle.ChapterNbrVerseNbr)
                            Else
                                PgNbr = ModSt.RefxFormat(FenvavoColorCodedItems(I).Key, 0, EnumRefStyle.Mini)
                            End If

                            ' Items flagged _RepeatedRefx get their reference inside a red square
                            ' box.
                            If FenvavoColorCodedItems(I)._RepeatedRefx Then
                                Text += RtzBoxONx(ModRtz.EnumBoxStyle.Square, EnumSettingsColors.None, EnumSettingsColors.Red, EnumSettingsColors.Black, False) + PgNbr + "├BoxOFF┤"
                            Else
                                Text += PgNbr
                            End If
                        End If

                        'Keyword highlighting
                        HiliteMode = New ModSt.StructHiliteMode()
                        HiliteMode.Division = InResourceParams.Division
                        HiliteMode.Mode = EnumHiliteMode.Keywords
                        HiliteMode.Refxs = RefxsInit(FenvavoColorCodedItems(I).Key, 0)
                        HiliteMode.Style = EnumHiliteStyle.KeywordsColors
                        HiliteMode.BoldAlsoKeywords = True
                        HiliteMode.JumpFlag = True

                        ' UniqueBeginnings turns off jump endings, people and places, red
                        ' underlines and cross references. Every other configuration keeps all
                        ' four on.
                        HiliteMode.JumpEndingFlag = (FenvavoColorCodedPagesConfig <> EnumFenvavoColorCodedPagesConfig.UniqueBeginnings)
                        HiliteMode.PeoplePlacesFlag = (FenvavoColorCodedPagesConfig <> EnumFenvavoColorCodedPagesConfig.UniqueBeginnings)
                        HiliteMode.RedUnderlinesFlag = (FenvavoColorCodedPagesConfig <> EnumFenvavoColorCodedPagesConfig.UniqueBeginnings)
                        HiliteMode.CrossRefFlag = (FenvavoColorCodedPagesConfig <> EnumFenvavoColorCodedPagesConfig.UniqueBeginnings)

                        HiliteMode.SubsetDivisionRefs = SubsetDivisionRefs
                        HiliteMode.ColorCodedFlag = True

                        Dim Verse As String = FenvavoColorCodedItems(I).Text

                        ' HiliteFormat turns the plain verse into RTZ with keyword colors.
                        ' Trimming, and then removing the spaces just outside each {…} group,
                        ' stops the highlighting from adding gaps around those codes.
                        VerseRtz = HiliteFormat(Verse, HiliteMode, Nothing, False, Nothing, Nothing, Fontx, ShrinkFontsize, "").Trim

                        VerseRtz = StringReplaceAll(VerseRtz, " {", "{")
                        VerseRtz = StringReplaceAll(VerseRtz, "} ", "}")

                        EndMarkerRtz = String.Empty
                        Select Case FenvavoColorCodedPagesConfig
                            Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                                ' For every configuration except UniqueBeginnings the locator and
                                ' end marker are always built. For UniqueBeginnings only
                                ' ForceBreakdownMode sets WithRtz, and nothing in this loop sets
                                ' it back to False.
                                If ModSt.ForceBreakdownMode Then WithRtz = True
                            Case Else : WithRtz = True
                        End Select

                        LocatorRtz = String.Empty
                        If WithRtz Then
                            ' The locator is drawn at 90% size. A repeated reference gets a red
                            ' box. A reference outside SubsetDivisionRefs gets a leading space and
                            ' the trimmed locator in a gray box. Any other reference is appended
                            ' as is.
                            Dim Locator = FenvavoLocatorGet(FenvavoColorCodedItems(I).Key, True)

                            LocatorRtz = RtzFontx(Fontx, PtSz * 0.9, 0, 0, 0)

                            If FenvavoColorCodedItems(I)._RepeatedRefx Then
                                LocatorRtz += RtzBoxONx(ModRtz.EnumBoxStyle.Square, EnumSettingsColors.None, EnumSettingsColors.Red, EnumSettingsColors.Black, False) + Locator + "├BoxOFF┤"
                            Else
                                If SubsetDivisionRefs.Contains(FenvavoColorCodedItems(I).Ref) = False Then
                                    LocatorRtz += " " + RtzBoxONx(ModRtz.EnumBoxStyle.Square, EnumSettingsColors.None, EnumSettingsColors.FENVAVO_OutOfRangeGray, EnumSettingsColors.Black, False) + Locator.Trim + "├BoxOFF┤"
                                Else
                                    LocatorRtz += Locator
                                End If
                            End If

                            Select Case FenvavoColorCodedPagesConfig
                                Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings

                                Case Else
                                    ' Trim(")") strips parentheses from both ends before the last
                                    ' character is tested. For example, "and he said)" ends in "d"
                                    ' and gets the marker, while "rejoice!" gets none. The text
                                    ' must be non-empty after trimming.
                                    VerseRef = FenvavoColorCodedItems(I).Text.Trim(")")
                                    LastChar = VerseRef.Substring(VerseRef.Length - 1)
                                    Select Case LastChar
                                        Case ".", "!", "?"

                                        Case " "

                                        Case Else
                                            'Verse text that does not end a sentence gets a marker appended
                                            EndMarkerRtz = RtzFontx(EnumSettingsFonts.Wingdings3, PtSz, 0, 0, 0) + RtzBoxONx(ModRtz.EnumBoxStyle.Square, EnumSettingsColors.None, EnumSettingsColors.Black, EnumSettingsColors.White, False) + "?" + "├BoxOFF┤"
                                    End Select
                            End Select
                        End If


                        ' NbrLines is how many body lines still fit in this cell. For example,
                        ' (650-0)/14 rounds to 46. It is only used to test whether a 5-line
                        ' attribution block could fit.
                        NbrLines = CInt((SinglesHeight - OuterRuleHeight) / RtzHt) 'Number of actual Rtz lines that will fit on section page


                        HeadingLines = New List(Of String)
                        Adjx = 0
                        Lines2 = New List(Of String)
                        Select Case FenvavoColorCodedPagesConfig
                            Case EnumFenvavoColorCodedPagesConfig.CrossVerses, EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                                Dim HeadingX As String = String.Empty
                                ' CrossVerses and UniqueBeginnings add a heading whenever the
                                ' item's _Heading differs from the previous item's. Item 0 is
                                ' compared with an empty string.
                                If I > 0 Then HeadingX = FenvavoColorCodedItems(I - 1)._Heading
                                If FenvavoColorCodedItems(I)._Heading <> HeadingX Then
                                    Lines2.Add(FenvavoColorCodedItems(I)._Heading)
                                End If
                            Case Else
                                If ModSt.ForceBreakdownMode Then
                                    ' In ForceBreakdownMode, Bible order adds the full book name
                                    ' at the first verse of each book (its RefxLow). Otherwise the
                                    ' section's headings are added at the first verse of its
                                    ' section.
                                    If FenvavoColorCodedPagesBibleOrder Then
                                        Dim VerseKey As Integer = FenvavoColorCodedItems(I).Key
                                        Dim CKey As Integer = ModSt.TextData.Verses(VerseKey).ChapterKey
                                        Dim BookKey As Integer = ModSt.TextData.Chapters(CKey).BookKey
                                        If VerseKey = ModSt.TextData.Books(BookKey).RefxLow Then
                                            Lines2.Add(ModSt.TextData.Books(BookKey).Full)
                                        End If
                                    Else
                                        If ModSt.ForceBreakdownModeSectionFromId(FenvavoColorCodedItems(I)._SectionId).RefxLow = FenvavoColorCodedItems(I).Key Then
                                            'Retrieve Section Headings with special characters
                                            Lines2 = ModSt.ForceBreakdownModeSectionHeadingsFromId(FenvavoColorCodedItems(I)._SectionId, True, False)
                                        End If
                                    End If
                                End If
                        End Select


                        If Lines2.Count > 0 Then

                            AttribLines = 0
                            Select Case FenvavoColorCodedPagesConfig
                                Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular, EnumFenvavoColorCodedPagesConfig.UniqueBeginnings, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular
                                    ' Only these configurations reserve 5 attribution lines. For
                                    ' all others AttribLines stays 0, so the check below never
                                    ' fires.
                                    AttribLines = 5
                                Case EnumFenvavoColorCodedPagesConfig.CrossVerses
                                    AttribLines = 5
                            End Select

                            ' If a heading is due but fewer than 5 lines remain, the item is moved
                            ' whole to the next page, so the heading never sits at a cell's bottom
                            ' without its verse.
                            If AttribLines > 0 And AttribLines > NbrLines Then
                                'Only activated when nbr attribution lines is greater than nbr lines that fit on page
                                IMaxX = I
                                'Begin new page here
                                e.HasMorePages = True
                                Exit For
                            End If


                            ModRtz.RtzParse(e.Graphics, True, RtzFontx(Fontx, HRef, -1, 0, 0), SinglesWidth, 0, 0, False, False)

                            HeadingLines.Clear()

                            For Each OneLine In Lines2
                                Dim Lines9() As String = ModRtz.RtzParse(e.Graphics, True, OneLine, SinglesWidth, 0, 0, False, False)


                                For Each LineX In Lines9
                                    ' Each wrapped heading line is centered within the cell width
                                    ' at XPos, in black inside a black-and-white square box.
                                    HeadingRtz = RtzColorx(EnumSettingsColors.Black, True) + RtzFontx(Fontx, HRef, -1, 0, 0) + RtzJustify(e.Graphics, HorizontalAlignment.Center, LineX, XPos, SinglesWidth, RtzBoxONx(ModRtz.EnumBoxStyle.Square, EnumSettingsColors.None, EnumSettingsColors.Black, EnumSettingsColors.White, False)) + "├BoxOFF┤"
                                    HeadingLines.Add(HeadingRtz)
                                Next
                            Next
                            ' Adjx is the space kept for headings in the fit check, for example 2
                            ' lines * 14 = 28. The headings themselves are drawn with the smaller
                            ' HeadingLineHt, so the space kept is a little more than what is
                            ' drawn.
                            Adjx = CInt(HeadingLines.Count * RtzHtHilite)

                        End If


                        VerseBegin = String.Empty
                        TrailingRefRtz = String.Empty

                        Select Case FenvavoColorCodedPagesConfig
                            ' UniqueBeginnings puts the reference after the verse in black, or in
                            ' a gray box when outside SubsetDivisionRefs, then ends bold. Every
                            ' other configuration puts the reference first, in the verse color.
                            Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                                TrailingRefRtz = " " + RtzColorx(EnumSettingsColors.Black, True) + Text
                                If SubsetDivisionRefs.Contains(FenvavoColorCodedItems(I).Ref) = False Then
                                    TrailingRefRtz = " " + RtzBoxONx(ModRtz.EnumBoxStyle.Square, EnumSettingsColors.None, EnumSettingsColors.FENVAVO_OutOfRangeGray, EnumSettingsColors.Black, False) + Text + "├BoxOFF┤"
                                End If
                                TrailingRefRtz += "├\b0┤"
                            Case Else
                                VerseBegin = RtzColorx(EnumSettingsColors.TextVerse, True) + Text + " "
                        End Select

                        ColX = 0
                        SinglesTitleText = String.Empty

                        ' The verse's parts are joined in a fixed order: reference first, then the
                        ' verse, the trailing reference, the locator and the end marker. The
                        ' result is wrapped to SinglesWidth, so Lines3 holds one RTZ string per
                        ' printed line.
                        Lines3 = ModRtz.RtzParse(e.Graphics, True, "├X" & Y1.ToString & "┤" + VerseBegin + VerseRtz + TrailingRefRtz + LocatorRtz + EndMarkerRtz, SinglesWidth, 0, 0, False, False)

                        'Append the end of material message where one applies
                        Select Case FenvavoColorCodedPagesConfig
                            ' Only FullSizeRegular, FullSizeJumbo and Pocket check for an
                            ' end-of-material message. A non-empty message is parsed separately
                            ' and appended below the verse lines, so it counts in the fit check.
                            Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, EnumFenvavoColorCodedPagesConfig.Pocket

                                VerseRef = FenvavoEndOfMaterialMessage(FenvavoColorCodedItems(I).Ref)

                                If VerseRef <> "" Then
                                    Dim VerseRef2 = RtzFontx(Fontx, PtSz, -1, -1, 0) + VerseRef
                                    Dim Lines4() As String = ModRtz.RtzParse(e.Graphics, True, "├X" & Y1.ToString & "┤" + VerseRef2, SinglesWidth, 0, 0, False, False)
                                    Dim Lines5 As New List(Of String)
                                    Lines5.AddRange(Lines3)
                                    Lines5.AddRange(Lines4)
                                    Lines3 = Lines5.ToArray
                                End If

                        End Select

                        ' Superscript codes in the wrapped lines are converted at SinglesPtsz
                        ' before the height is measured.
                        FenvavoColorCodedPages_SuperscriptConvertCodes(Lines3, Fontx, SinglesPtsz)

                        ' The verse needs one RtzHt per wrapped line. For example, 4 lines at 14
                        ' need 56.
                        LinesPixels = Lines3.Length * RtzHt + ColX

                        'Calc # Lines before Orphan
                        If OuterRuleHeight + Adjx + LinesPixels > SinglesHeight Then
                            'Only activated when nbr lines is greater than nbr lines that fit on page
                            IMaxX = I
                            e.HasMorePages = True
                            Exit For

                        End If

                        If HeadingLines.Count > 0 Then
                            ' Headings are drawn just above the verse at the running offset.
                            ' Pocket pages use a fixed 9.5 spacing; other pages use 0.9 of the
                            ' heading height, for example 12.6 for 14. A quarter-line gap follows,
                            ' about 3.15 in that example.
                            YStart = HStart + OuterRuleHeight
                            Select Case FenvavoColorCodedPagesConfig
                                Case EnumFenvavoColorCodedPagesConfig.Pocket, EnumFenvavoColorCodedPagesConfig.Pocket_B, EnumFenvavoColorCodedPagesConfig.AlphaPocket
                                    HeadingLineHt = 9.5
                                Case Else
                                    HeadingLineHt = RtzHtHilite * 0.9
                            End Select

                            For JJ = 0 To HeadingLines.Count - 1

                                Y = YStart + (JJ * HeadingLineHt)

                                PgNbr = "├Y" + Y.ToString + "┤"
                                PgNbr += "├X" & XPos.ToString & "┤"

                                Lines.Add(PgNbr + HeadingLines(JJ))
                                OuterRuleHeight += HeadingLineHt
                            Next
                            OuterRuleHeight += HeadingLineHt * 0.25
                        End If

                        If ColX > 0 Then
                            Lines.Add("├Y" & (HStart + OuterRuleHeight).ToString + "┤" + "├X" & XPos.ToString & "┤" + SinglesTitleText)
                            OuterRuleHeight += RtzHt / 2
                        End If

                        For Each X1 In Lines3
                            ' Each wrapped line gets absolute ├Y┤ and ├X┤ codes from the running
                            ' offset, then the offset advances one body line.
                            Lines.Add("├Y" & (HStart + OuterRuleHeight).ToString + "┤" + "├X" & XPos.ToString & "┤" + X1)
                            OuterRuleHeight += RtzHt
                        Next

                        Select Case InResourceParams.Division
                            Case EnumDivision.UPCJR_Junior, EnumDivision.UPCJR_Beginner
                                Select Case FenvavoColorCodedPagesConfig
                                    Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B
                                        ' Junior and Beginner jumbo pages add an extra gap between
                                        ' verses, for example 14/2.5 = 5.6.
                                        OuterRuleHeight += RtzHt / 2.5
                                End Select
                        End Select

                        ' A barcode is owed only when the page reaches the last item and PageCount
                        ' is even.
                        If I = IMax And IsEven(PageCount) Then
                            BarcodeFlag = True
                        End If

                        ' The range end is overwritten for each placed verse, so it ends as the
                        ' first letter of the last verse printed on the page.
                        FenvavoColorCodedVerticalPageRangeEnd = FenvavoColorCodedItems(I).Text.Substring(0, 1).ToUpper

                    Next

                    'Filler barcode
                    If BarcodeFlag Then
                        ' BarcodeHeight and BarcodeGap from this call are compared below with the
                        ' space left under the last verse.
                        FenvavoColorCodedPages_PrintPageBarcodeFilename(FenvavoProductNbr, BarcodeHeight, BarcodeGap, BarcodeWidth)
                        FreeHeight = SinglesHeight - OuterRuleHeight - BarcodeOfst
                        If FreeHeight >= BarcodeHeight + BarcodeGap Then
                            ' The barcode is centered in the free space below the text. For
                            ' example, SinglesHeight 650, offset 400 and BarcodeOfst 35 leave 215
                            ' free. A barcode 60 high then sits at HStart+400+17.5+107.5-30, which
                            ' is HStart+495.
                            Y = HStart + OuterRuleHeight + (BarcodeOfst / 2) + (FreeHeight / 2) - (BarcodeHeight / 2) 'Offset vertical bar position
                            FenvavoColorCodedPages_PrintPageBarcode(e, XPos, Y, SinglesWidth, ColorBg)
                        Else
                            'Filler page
                            FillerPageFlag = True
                            e.HasMorePages = True
                        End If

                    End If

                    If HeaderFlag Then
                        ' The header is built after the verses because it needs IMaxX, the index
                        ' where this cell's text stopped. It is positioned from CellTopY.
                        Lines2 = FenvavoColorCodedPages_PrintPageHeaders(e, IMaxX, ColorBg, XPos, CellTopY, SinglesWidth, HeaderFontHt, NbrSinglesLines, Fontx, H1)
                        Lines.AddRange(Lines2)
                    End If

                    If FooterFlag Then
                        ' The footer uses the same position formula as on filler pages, with YTab
                        ' as the cell top.
                        YOffset = YTab + H2 - ModRtz.PrintMarginTop - PageOfst - ModRtz.PrintFooterHeight + BarcodeOfst
                        Lines2 = FenvavoColorCodedPages_PrintPageFooters(e, InResourceParams.Division, ColorBg, XPos, YOffset, SinglesWidth, Fontx, HRng)

                        Lines.AddRange(Lines2)

                    End If

                    ' The headings, verse lines, barcode-free text, header and footer for this
                    ' cell are sent to the printer in one call.
                    ModRtz.PrintLines(e.Graphics, Lines.ToArray, 0)

                Next
            Next

            Select Case FenvavoColorCodedPagesConfig
                Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B,
                     EnumFenvavoColorCodedPagesConfig.CrossVerses, EnumFenvavoColorCodedPagesConfig.UniqueBeginnings,
                     EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                    'print line at top and bottom of column
                    If IsOdd(PageCount) Then
                        ' The vertical range block is printed only on odd full-size pages. It uses
                        ' IMaxX and the range letters recorded above.
                        FenvavoColorCodedPages_PrintPageVertical(e, IMaxX, ColorBg, PageOfst)
                    End If
            End Select

            ' Every cell loop starts at the same IStart. IStart advances only here, once all cells
            ' are drawn, to the IMaxX left by the last overflow, or to IMax+1 if everything fit.
            IStart = IMaxX

        End If

        ' SampleCheck runs once for every page, filler pages included.
        SampleCheck(e, PageCount, 1)

        ' Pririlor always ends on an even page. An odd last page requests one more, and the next
        ' call sees IStart past IMax and prints a filler page.
        If IStart > IMax And IsOdd(PageCount) And ProgInfo.Id = EnumProgId.Pririlor Then
            e.HasMorePages = True
        End If


    End Sub

#End Region

    '********************************************************************************************************************************

End Module
