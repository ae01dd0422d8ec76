' Prints flashcards, one printed page per call. Flashcards_PrintPage lays out a grid of 4 rows by
' 3 columns of cells and picks the HoldEntrys entry for each cell from the module's PageCount. It
' prints card fronts on odd pages and card backs on even pages. Fronts go to
' Flashcards_PrintPage_Front, which builds a heading string and a body string in the ├…┤ markup
' and passes each to ModRtz.PrintLines. Backs come from Flashcards_GetVerse, or from the
' instructions routine for NewPage entries. The shared values IMax, PageCount, FlashcardsConfig,
' InResourceParams and FlashcardsLogo drive both methods, and e.HasMorePages decides whether
' printing goes on.
Option Explicit On

Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Reflection

Partial Module Rsc

#Region "Declarations"

    'Passedin:


    '################################################################################
    Private Sub Flashcards_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' The ModRtz margins are set before any PrintLines call on this page, so every card drawn
        ' below uses these offsets.
        ModRtz.PrintMarginLeft = -2
        ModRtz.PrintMarginTop = -3

        Dim XEntry As Single, YEntry As Single, WidthEntry As Single, HeightEntry As Single, WidthHeading As Single, HeightHeading As Single
        ' The six geometry values read after this call are the grid origin (XEntry, YEntry), the
        ' cell pitch (WidthEntry, HeightEntry) and the drawable card area (WidthHeading,
        ' HeightHeading).
        FlashcardsSize(XEntry, YEntry, WidthEntry, HeightEntry, WidthHeading, HeightHeading)

        Dim XTabs() As Integer
        ' Tab positions are handed to Flashcards_GetVerse, which puts them into its ├X…┤ and ├Li…┤
        ' codes. Later they are searched for and replaced with the real column X, so these values
        ' must match the patterns used in the MemoryVerse branch below.
        ReDim XTabs(2)
        Dim XRefx As Integer = CInt(XEntry + (0 * WidthEntry))
        XTabs(0) = XRefx + 0
        XTabs(1) = XRefx + 0
        XTabs(2) = XRefx + 15

        Dim LastCardEntry As Boolean
        ' Progress total: by default each entry takes a front page and a back page. With
        ' SingleFlag, 12 cards share each page, so the count is divided by 12; for example IMax 30
        ' gives 60 / 12 = 5.
        Dim DivisorPages As Integer = IMax * 2
        If InResourceParams.SingleFlag Then DivisorPages = CInt(DivisorPages / 12)
        UpdateProgress(True, PageCount, DivisorPages, "")

        Dim FontSize As Single
        ' I1 is the row (0 to 3) and I2 is the column (0 to 2), so the grid has 12 cells per page.
        For I1 As Integer = 0 To 3
            For I2 As Integer = 0 To 2
                Dim EntryIx As Integer
                If InResourceParams.SingleFlag Then
                    ' In single mode, pages come in front/back pairs that share one block of 12
                    ' entries. Page 1 gives floor(0.5)*12 = 0 and page 2 gives floor(0.5)*12 = 0,
                    ' while pages 3 and 4 both give 12.
                    If IsOdd(PageCount) Then
                        EntryIx = CInt(Math.Floor(PageCount / 2) * 12)
                    Else
                        EntryIx = CInt((Math.Floor((PageCount - 1) / 2) * 12))
                    End If
                    EntryIx += (I1 * 3) + I2
                    ' Back pages mirror the front so that each back lands behind its front.
                    ' FlipShortFlag swaps columns 0 and 2; otherwise the rows are reversed.
                    ' Example: row 0, column 1 is 0 + 1 = 1, plus 9 gives entry 10, the entry
                    ' printed in row 3 of the front.
                    If IsEven(PageCount) Then
                        If InResourceParams.FlipShortFlag Then
                            Select Case I2
                                Case 0
                                    EntryIx += 2
                                Case 2
                                    EntryIx -= 2
                            End Select
                        Else
                            Select Case I1
                                Case 0
                                    EntryIx += 9
                                Case 1
                                    EntryIx += 3
                                Case 2
                                    EntryIx -= 3
                                Case 3
                                    EntryIx -= 9
                            End Select
                        End If
                    End If
                    ' LastCardEntry is local and starts False on every call, so it shows only
                    ' whether the final entry fell on this page.
                    If EntryIx = IMax - 1 Then LastCardEntry = True

                Else
                    ' Without SingleFlag, every cell on a page shows the same entry, which
                    ' advances every two pages. Page 1 gives 1, page 2 gives 1, page 3 gives 2,
                    ' and subtracting one makes them zero-based.
                    If IsOdd(PageCount) Then
                        EntryIx = CInt((PageCount + 1) / 2)
                    Else
                        EntryIx = CInt(PageCount / 2)
                    End If
                    EntryIx -= 1
                End If

                ' The outer test keeps the index in range before HoldEntrys is indexed. The inner
                ' non-short-circuit And would still evaluate HoldEntrys(EntryIx) without it.
                If EntryIx < IMax Then
                    If (EntryIx < IMax) And (HoldEntrys(EntryIx).Text <> "" Or HoldEntrys(EntryIx).NewPage) Then
                        ' Cell origin is the grid origin plus whole cell pitches. For example,
                        ' column 2 with WidthEntry 250 and XEntry 20 gives 520.
                        Dim XPrint As Integer = CInt(I2 * WidthEntry + XEntry)
                        Dim YPrint As Integer = 0
                        YPrint = CInt(I1 * HeightEntry + YEntry)
                        If IsOdd(PageCount) Then
                            Dim XPrintFront As Single = XPrint - 5
                            ' A NewPage entry prints a front with number 0, which
                            ' Flashcards_PrintPage_Front turns into the "ABOUT THESE CARDS..."
                            ' title.
                            If HoldEntrys(EntryIx).NewPage Then
                                Flashcards_PrintPage_Front(e.Graphics, CInt(XPrintFront), YPrint, CInt(WidthHeading), CInt(HeightEntry), 0, FlashcardsLogo.ResizeFactor, 0, 0, 0, Nothing, "", Nothing, PdfItem)
                            Else
                                Dim CardNbr As Integer = HoldEntrys(EntryIx).FenvavoXcount
                                Dim FrontVerbiage As String
                                Dim FrontVerbiageFont As Font
                                Select Case FlashcardsConfig
                                    Case EnumFlashcardsConfig.LeaderGuide
                                        ' On leader guide cards, the card number is the primary
                                        ' refx of the first location, not FenvavoXcount.
                                        CardNbr = ModSt.RefxPrimaryx(HoldEntrys(EntryIx).Locations(0).Refx)
                                End Select
                                ' FrontVerbiage and its font are reset for each cell. An empty
                                ' FrontVerbiage makes Flashcards_PrintPage_Front skip its verbiage
                                ' block, which is the only place that reads the font.
                                FrontVerbiage = String.Empty
                                FrontVerbiageFont = Nothing
                                Select Case FlashcardsConfig
                                    Case EnumFlashcardsConfig.FTV
                                        ' FrontVerbiage is passed as the last argument of
                                        ' ParseText and is then uppercased and drawn in bold 14 pt
                                        ' above the card.
                                        Dim Parses() As ModCommon.StructParse = ModSt.ParseText(ModSt.TextData.Verses(HoldEntrys(EntryIx).Locations(0).Refx).Text, False, ModSt.TextData.Verses(HoldEntrys(EntryIx).Locations(0).Refx).JumpBeg, True, FrontVerbiage)
                                        FrontVerbiage = FrontVerbiage.ToUpper
                                        FrontVerbiageFont = New Font(SettingsFonts(0, 0).Font.Name, 14, FontStyle.Bold)
                                    Case Else
                                        Select Case ModInfo.Orgcodex
                                            Case EnumOrgcodex.BBT, EnumOrgcodex.BBB
                                                Select Case FlashcardsConfig
                                                    Case EnumFlashcardsConfig.MemoryVerse
                                                        FrontVerbiage = HoldEntrys(EntryIx).DisplaySubTitle
                                                        FrontVerbiageFont = New Font(SettingsFonts(0, 0).Font.Name, 12, FontStyle.Italic)
                                                    Case EnumFlashcardsConfig.LeaderGuide
                                                        FrontVerbiage = ModSt.TextData.Verses(HoldEntrys(EntryIx).Locations(0).Refx).Text
                                                        FrontVerbiageFont = New Font(SettingsFonts(0, 0).Font.Name, 12, FontStyle.Regular)
                                                End Select
                                        End Select
                                End Select
                                ' Fronts whose first location has a Refx of zero or less are left
                                ' blank.
                                If HoldEntrys(EntryIx).Locations(0).Refx > 0 Then
                                    Flashcards_PrintPage_Front(e.Graphics, CInt(XPrintFront), YPrint, CInt(WidthHeading), CInt(HeightEntry), 0, FlashcardsLogo.ResizeFactor, EntryIx, HoldEntrys(EntryIx).Locations(0).Refx, CardNbr, HoldEntrys(EntryIx), FrontVerbiage, FrontVerbiageFont, PdfItem)
                                End If
                                ' The font was made fresh for this cell, so it is disposed after
                                ' the front call has finished with it.
                                If FrontVerbiageFont IsNot Nothing Then FrontVerbiageFont.Dispose()
                            End If

                        Else
                            If HoldEntrys(EntryIx).NewPage Then
                                Flashcards_PrintPage_Instructions_Back(e.Graphics, XPrint, YPrint, WidthHeading, HeightHeading, 0.15F)
                            Else
                                '... Get the Verse
                                Dim Verses() As String = Flashcards_GetVerse(e.Graphics, FlashcardsConfig,
                                                 HoldEntrys(EntryIx),
                                                 XTabs,
                                                 WidthHeading, HeightHeading, 0.15F, FontSize)
                                ' A cell with no verse lines is left empty; Continue For goes on
                                ' to the next column.
                                If Verses Is Nothing Then Continue For

                                'Print - Manipulation 1
                                'Now vertical justification is attempted... - this could probably be improved on
                                Dim Height1 As Single
                                Using Font1 As New Font(SettingsFonts(0, 0).Font.Name, FontSize)
                                    ' Line height is measured on "X" at the FontSize left after
                                    ' the Flashcards_GetVerse call. Together with the line count,
                                    ' it gives the block height for vertical centring.
                                    Height1 = MeasureTextHeight(e.Graphics, "X", Font1)
                                End Using
                                Dim HeightFull As Single = Height1 * Verses.Length
                                ' GapY is the space left in the card, half of which goes above the
                                ' text. Example: HeightHeading 200 with 5 lines of 20 gives GapY
                                ' 100, so the first line starts at YPrint + 50 - 10.
                                Dim GapY As Single = HeightHeading - HeightFull
                                Dim VersesC(Verses.GetUpperBound(0)) As String
                                ' The markup edits go into a copy, leaving the returned array as
                                ' it came.
                                Verses.CopyTo(VersesC, 0)
                                ' Only the first line gets the Y position and black colour codes;
                                ' the later lines follow on from it when printed.
                                VersesC(0) = "├Y" & (YPrint + (GapY / 2) + -10).ToString & "┤" & RtzColorx(EnumSettingsColors.Black, False) & VersesC(0)
                                Select Case True
                                    ' Select Case True runs the first branch whose condition
                                    ' holds. MemoryVerse cards for BBT or BBB reach the first
                                    ' branch even though the LeaderGuide test comes after it.
                                    Case FlashcardsConfig = EnumFlashcardsConfig.MemoryVerse And OrgcodexIn(EnumOrgcodex.BBT, EnumOrgcodex.BBB)
                                        '... Change to DisplayVerse
                                        For I5 As Integer = 0 To VersesC.Length - 1
                                            ' The X and Li codes that Flashcards_GetVerse wrote at
                                            ' the shared tab positions are moved to this column's
                                            ' X, keeping the 15-unit hanging indent.
                                            VersesC(I5) = VersesC(I5).Replace("├X" & XTabs(0) & "┤", "├X" & XPrint.ToString & "┤")
                                            VersesC(I5) = VersesC(I5).Replace("├X" & XTabs(1) & "┤", "├X" & (XPrint + 0).ToString & "┤")
                                            VersesC(I5) = VersesC(I5).Replace("├Li" & XTabs(2) & "┤", "├Li" & (XPrint + 15).ToString & "┤")
                                        Next
                                        ModRtz.PrintLines(e.Graphics, VersesC, 0.15F)
                                    Case FlashcardsConfig = EnumFlashcardsConfig.LeaderGuide
                                        ' LeaderGuide backs show the entry text in one centred 25
                                        ' pt bold cell, 45 units below the card top, instead of
                                        ' the verse lines.
                                        Dim YImg As Single = YPrint + 45
                                        Dim ImgFont = New Font(SettingsFonts(0, 6).Font.Name, 25, FontStyle.Bold)
                                        Dim Height As Single = ModCommon.MeasureTextHeight(e.Graphics, "X", ImgFont)
                                        ModListViewExReport.ReportsCell(e.Graphics, HoldEntrys(EntryIx).Text, XPrint, YImg, WidthHeading, Height, ImgFont, HorizontalAlignment.Center, False, True, False, Color.White, Color.Black, 0)
                                        ImgFont.Dispose()

                                    Case Else
                                        ' Other configs shift the lines horizontally to the cell's
                                        ' X before printing.
                                        ModRtz.RtzLinesX(VersesC, XPrint)
                                        ModRtz.PrintLines(e.Graphics, VersesC, 0.15F)
                                End Select
                            End If
                        End If
                    End If

                End If

            Next
        Next
        If InResourceParams.SingleFlag Then
            ' Single mode keeps printing until the page holding the last entry is done. An odd
            ' (front) page always asks for one more page so that its backs get printed.
            e.HasMorePages = Not LastCardEntry Or IsOdd(PageCount)
        Else
            ' Two pages per entry: printing stops once PageCount reaches IMax * 2.
            e.HasMorePages = PageCount < IMax * 2
        End If
        SampleCheck(e, PageCount, 2)
    End Sub
    ''' <summary>
    ''' Draws one card front at X, Y. It picks a subtitle and title layout from ModInfo.Orgcodex and
    ''' FlashcardsConfig, shrinks any verbiage to fit a fixed height, and prints a heading then a
    ''' body. An Nbr of 0 marks the "about" card. VerbiageFont must be set whenever Verbiage is not
    ''' empty.
    ''' </summary>
    Public Sub Flashcards_PrintPage_Front(ByVal g As Graphics, ByVal X As Integer, ByVal Y As Integer, ByVal WidthText As Integer, ByVal Height As Integer, ByVal VertGap As Integer, ByVal ResizeFactor As Single, ByVal Ix As Integer, ByVal Refx As Integer, ByVal Nbr As Integer, ByVal Entry As ModSt.StructEntry, ByVal Verbiage As String, ByVal VerbiageFont As Font, ByVal ItemName As String)
        Dim TitleRtz As Boolean
        Dim LogoWidth As Integer
        Dim HeightSm As Single = 13
        Dim HeightXs As Single = 10

        Dim HeightDivider As Single = 20

        Dim SubHeadingTextHeight As Single = 14
        ' YEntryText is the title's offset below the card top; some configs below move it up to
        ' make room.
        Dim YEntryText As Integer = 60
        Dim StrVerbiage As String = String.Empty
        Dim SubTitle As String = String.Empty
        Dim InfoDelim As String = "–"
        Dim InfoRight As String = ""

        ' The subtitle feeds the heading: either joined with Nbr in the logo layout, or drawn as a
        ' boxed label in the default layout.
        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.BBT
                Select Case FlashcardsConfig
                    Case EnumFlashcardsConfig.Verse
                        SubTitle = "Verse"
                    Case EnumFlashcardsConfig.MemoryVerse
                        SubTitle = "Memory"
                        YEntryText = 50
                    Case EnumFlashcardsConfig.OnceUsed
                        SubTitle += "1x"
                    Case EnumFlashcardsConfig.TwiceUsed
                        SubTitle += "2x"
                End Select
            Case EnumOrgcodex.BBB
                ' BBB cards are labelled by block. For LeaderGuide, InfoDelim is emptied so the
                ' heading reads, for example, "Block 3, Set 12", with the one-based card position
                ' in InfoRight below it.
                Dim Blockx As Integer = BlockxFromRefx(Refx)
                SubTitle = "Block " & Blockx.ToString
                Select Case FlashcardsConfig
                    Case EnumFlashcardsConfig.MemoryVerse
                        YEntryText = 50
                    Case EnumFlashcardsConfig.LeaderGuide
                        SubHeadingTextHeight = 11
                        YEntryText = 40
                        SubTitle &= ", Set "
                        InfoDelim = ""
                        InfoRight = "(" & (Ix + 1).ToString & ")"
                End Select
            Case EnumOrgcodex.AG
                Select Case FlashcardsConfig
                    Case EnumFlashcardsConfig.Verse
                        If InResourceParams.Division = EnumDivision.AG_XP5 Then
                            SubTitle = "XP5"
                        Else
                            SubTitle = "Quote"
                        End If
                    Case EnumFlashcardsConfig.MemoryVerse
                        SubTitle = "Primary"
                End Select
            Case EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ
                Select Case FlashcardsConfig
                    Case EnumFlashcardsConfig.Verse
                        SubTitle = "Verse"
                    Case EnumFlashcardsConfig.FTV
                        SubTitle = "FTV"
                        If Verbiage <> "" Then YEntryText = 30
                End Select
            Case EnumOrgcodex.CMA
                Select Case FlashcardsConfig
                    Case EnumFlashcardsConfig.Verse
                        SubTitle = "Verse"
                    Case EnumFlashcardsConfig.Club150
                        SubTitle = "Club150"
                    Case EnumFlashcardsConfig.Club300
                        SubTitle = "Club300"
                End Select
            Case EnumOrgcodex.NAZ, EnumOrgcodex.SA
                Select Case FlashcardsConfig
                    Case EnumFlashcardsConfig.Verse
                        SubTitle = "A"
                    Case EnumFlashcardsConfig.MemoryVerse
                        SubTitle = "M"
                End Select
        End Select

        Dim BoxStyle As ModRtz.EnumBoxStyle = EnumBoxStyle.None

        ' Title starts with a font code at SubHeadingTextHeight whose third argument, -1, requests
        ' bold. Branches that assign Title outright drop this code, while those that append keep
        ' it.
        Dim Title As String = ModRtz.RtzFontx(EnumSettingsFonts.Standard, SubHeadingTextHeight, -1, 0, 0)
        If Nbr = 0 Then
            '  …ABOUT THESE CARDS…
            Title &= "ABOUT THESE CARDS..."
        Else
            Select Case FlashcardsConfig
                ' BBB and BBT verse titles skip the range-filter image prefix; every other
                ' organisation gets it.
                Case EnumFlashcardsConfig.Verse, EnumFlashcardsConfig.VerseGeneric
                    Title &= ModSt.RefxFormat(Entry.Locations(0).Refx, Entry.Locations(0).RefxTo, ModSt.EnumRefStyle.Full)
                    Select Case ModInfo.Orgcodex
                        Case EnumOrgcodex.BBB, EnumOrgcodex.BBT
                            TitleRtz = False
                        Case Else
                            TitleRtz = True
                    End Select
                Case EnumFlashcardsConfig.MemoryVerse, EnumFlashcardsConfig.Club150, EnumFlashcardsConfig.Club300
                    Title &= Entry.TextDisplay
                    TitleRtz = True
                ' FTV leaves Title as the bare font code; its visible text comes from the verbiage
                ' instead.
                Case EnumFlashcardsConfig.FTV
                Case EnumFlashcardsConfig.OnceUsed, EnumFlashcardsConfig.TwiceUsed
                    BoxStyle = EnumBoxStyle.Round
                    ' This assignment replaces the font code that Title was declared with by the
                    ' plain entry text, which is shown in a rounded box.
                    Title = Entry.Text
                Case EnumFlashcardsConfig.LeaderGuide
                    Title = ModSt.RefxFormat(Entry.Locations(0).Refx, Entry.Locations(0).RefxTo, ModSt.EnumRefStyle.Full)
            End Select
        End If
        If TitleRtz Then
            ' The range-filter image markup goes before the font code, so the image is drawn ahead
            ' of the title text.
            Title = ModSt.RangeFilterImageRtzFromRefx(ModInfo.Orgcodex, Entry.Locations(0).Refx, False, SubHeadingTextHeight, False) & Title
        End If

        ' Verbiage
        If Verbiage <> "" Then
            ' The verbiage starts 5 units below the title line and must fit in 75 units of height.
            Dim YStart As Single = Y + YEntryText + 5, HeightYInv As Single = 75, FontSizeV As Single = VerbiageFont.Size
            Dim VerbiageLines() As String = Nothing
            Dim HeightV As Single
            ' The font shrinks in 0.5 pt steps until the wrapped lines fit. Example: 12 pt at 18
            ' units per line with 5 lines is 90, which is more than 75, so the next try is 11.5
            ' pt.
            Do
                Using FontV As New Font(VerbiageFont.Name, FontSizeV, VerbiageFont.Style)
                    HeightV = ModCommon.MeasureHeight("X", FontV)
                End Using
                Dim VerbiageFull As String = ModRtz.RtzFontx(EnumSettingsFonts.Standard, FontSizeV, If(VerbiageFont.Bold, -1, 0), If(VerbiageFont.Italic, -1, 0), 0) & Verbiage
                VerbiageLines = ModRtz.RtzParse(g, True, VerbiageFull, WidthText, 0, 0, False, False)
                If (VerbiageLines.Length * HeightV) <= HeightYInv Then Exit Do
                FontSizeV -= 0.5
            Loop
            ' YStart grows before each line is written, so the first verbiage line sits one line
            ' height below YStart's starting value. Every line repeats the colour and font codes
            ' and is centred across WidthText.
            For Each VerbiageLine As String In VerbiageLines
                YStart += HeightV
                StrVerbiage &= "├Y" & YStart.ToString & "┤" & ModRtz.RtzColorx(EnumSettingsColors.Black, False) & ModRtz.RtzFontx(EnumSettingsFonts.Standard, FontSizeV, If(VerbiageFont.Bold, -1, 0), If(VerbiageFont.Italic, -1, 0), 0) & ModRtz.RtzJustify(g, HorizontalAlignment.Center, VerbiageLine, X, WidthText, "")
            Next
        End If

        ' Heading
        Dim Heading As String = String.Empty
        ' The logo layout is used when either logo text is set; otherwise the
        ' organisation-specific heading below is used.
        If FlashcardsLogo.Texts(0) <> "" Or FlashcardsLogo.Texts(1) <> "" Then
            Dim ColorIn5 As EnumSettingsColors
            HeightSm = 11
            If FlashcardsLogo.Texts(0) <> "" Then
                ColorIn5 = EnumSettingsColors.GrayFlashcardsHeading
                ColorIn5 = EnumSettingsColors.Black
                Dim Rect5 As Rectangle = New Rectangle(X, Y + 5, 0, 0)
                ' Texts(0) names the logo, which is looked up under the user's Documents folder
                ' and drawn at the card's top left.
                Using Img5 As Bitmap = New Bitmap(ModSt.LogoGetFile(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\GARVIRIO Projects\Graphics\Logos", ModInfo.Orgcodex, EnumDivision.None, False, False, FlashcardsLogo.Texts(0), True))
                    ModSt.ImageDraw(g, Img5, EnumAlign.Left, ResizeFactor, 0, 0, False, SettingsColors(0, ColorIn5).Color, Rect5)
                End Using
                ' The logo rectangle's width pushes the heading description right, in its ├X…┤
                ' code below, so the text starts after the logo.
                LogoWidth = Rect5.Width
            End If

            Dim Config As String = SubTitle
            ' Config joins subtitle, delimiter and number, for example "Verse" with "–" and 12
            ' gives "Verse–12". With no subtitle it is just the number.
            If Config <> "" Then Config &= InfoDelim
            Config &= Nbr.ToString
            Dim HeadingDesc As String = FlashcardsLogo.Texts(1)
            If HeadingDesc <> "" Then
                ' The heading description sits at FlashcardsLogo.YstartHorz below the top, to the
                ' right of the logo plus Tabxs(0), in the logo's font settings.
                Heading = "├Y" & (Y + FlashcardsLogo.YstartHorz).ToString & "┤├X" & (X + LogoWidth + FlashcardsLogo.Tabxs(0)).ToString & "┤" & ModRtz.RtzFontx(EnumSettingsFonts.Standard, FlashcardsLogo.FontSize, If(FlashcardsLogo.FontBold, -1, 0), If(FlashcardsLogo.FontItalic, -1, 0), 0) & HeadingDesc
            End If
            ' The config text is right-justified 3 units inside the card's right edge; any
            ' InfoRight goes below it at three-quarters size.
            Heading &= "├Y" & (Y + 7).ToString & "┤" & ModRtz.RtzFontx(EnumSettingsFonts.Standard, HeightSm, 0, 0, 0) & ModRtz.RtzJustify(g, HorizontalAlignment.Right, Config, X, WidthText - 3, "")
            If InfoRight <> "" Then Heading &= "├Y" & (Y + 23).ToString & "┤" & ModRtz.RtzFontx(EnumSettingsFonts.Standard, CSng(HeightSm * 0.75), 0, 0, 0) & ModRtz.RtzJustify(g, HorizontalAlignment.Right, InfoRight, X, WidthText - 3, "")
        Else
            Select Case ModInfo.Orgcodex
                Case EnumOrgcodex.UPCSR
                    Heading = "├Y" & Y.ToString & "┤├X" & (X + 0).ToString & "┤" & ModRtz.RtzColorx(EnumSettingsColors.Black, False) & ModRtz.RtzFontx(EnumSettingsFonts.Standard, HeightSm, -1, 0, 0) & ModInfo.Orgcodex.ToString
                    ' UPCSR shows "2x-" and a three-digit number, so Nbr 7 gives "2x-007".
                    Dim Config As String = "2x-" & Nbr.ToString("000")
                    Heading &= "├Y" & (Y + 6).ToString & "┤" & ModRtz.RtzFontx(EnumSettingsFonts.Standard, HeightSm, -1, 0, 0) & ModRtz.RtzFontx(EnumSettingsFonts.Standard, HeightXs, 0, 0, 0) & ModRtz.RtzJustify(g, HorizontalAlignment.Right, Config, X, WidthText - 3, "")
                    Heading &= "├Y" & (Y + HeightDivider).ToString & "┤" & ModRtz.RtzDivider("├ZDividerThin~", EnumSettingsColors.Black, X, X + WidthText)

                Case Else
                    Heading = "├Y" & Y.ToString & "┤├X" & (X + 0).ToString & "┤" & ModRtz.RtzColorx(EnumSettingsColors.Black, False) & ModRtz.RtzFontx(EnumSettingsFonts.Standard, HeightSm, -1, 0, 0)
                    If SubTitle <> "" Then
                        ' The subtitle and number are drawn as two adjacent square boxes with
                        ' swapped colours, so the number appears inverted against the subtitle.
                        Heading &= ModRtz.RtzBoxONx(EnumBoxStyle.Square, EnumSettingsColors.Black, EnumSettingsColors.Black, EnumSettingsColors.White, False) & " " & SubTitle & " ├BoxOFF┤" & ModRtz.RtzBoxONx(EnumBoxStyle.Square, EnumSettingsColors.Black, EnumSettingsColors.White, EnumSettingsColors.Black, False) & " " & Nbr.ToString & " ├BoxOFF┤"
                    Else
                        Select Case FlashcardsConfig
                            Case EnumFlashcardsConfig.LeaderGuide
                                Heading &= "Verse Card Set #" & Nbr.ToString
                            Case Else
                                Heading &= Nbr.ToString
                        End Select
                    End If
                    ' Right side of the default heading: organisation code and Bible description
                    ' in the smaller HeightXs size, then a thin divider at HeightDivider below the
                    ' top.
                    Heading &= "├Y" & (Y + 6).ToString & "┤" & ModRtz.RtzFontx(EnumSettingsFonts.Standard, HeightSm, -1, 0, 0) & ModRtz.RtzFontx(EnumSettingsFonts.Standard, HeightXs, 0, 0, 0) & ModRtz.RtzJustify(g, HorizontalAlignment.Right, ModInfo.Orgcodex.ToString & " – " & ModSt.BiblexDescrip(ModSt.TextData.Bible.Biblex, False), X, WidthText - 3, "")
                    Heading &= "├Y" & (Y + HeightDivider).ToString & "┤" & ModRtz.RtzDivider("├ZDividerThin~", EnumSettingsColors.Black, X, X + WidthText)
            End Select
        End If
        ' The heading prints on its own before the body, and both calls use 0 where the back-page
        ' calls use 0.15F.
        ModRtz.PrintLines(g, New String() {Heading}, 0)

        'Body
        ModRtz.RtzFontx(EnumSettingsFonts.Standard, SubHeadingTextHeight, -1, 0, 0)
        ' The body holds the centred title at YEntryText, followed by the verbiage lines, which
        ' carry their own Y codes.
        Dim BodyRtz As String = "├Y" & (Y + YEntryText).ToString & "┤"
        If BoxStyle = EnumBoxStyle.None Then
            BodyRtz &= ModRtz.RtzJustify(g, HorizontalAlignment.Center, Title, X, WidthText, "") & "├BoxOFF┤"
        Else
            ' Boxed titles pass the box-on code to RtzJustify. The trailing ├BoxOFF┤ ends the box
            ' so it does not spread into the verbiage.
            BodyRtz &= ModRtz.RtzJustify(g, HorizontalAlignment.Center, Title, X, WidthText, ModRtz.RtzBoxONx(BoxStyle, -1, EnumSettingsColors.Black, EnumSettingsColors.White, False)) & "├BoxOFF┤"
        End If
        BodyRtz &= StrVerbiage
        ModRtz.PrintLines(g, New String() {BodyRtz}, 0)
    End Sub

#End Region

End Module
