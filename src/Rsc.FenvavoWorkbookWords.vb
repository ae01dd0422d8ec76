' Prints pages for three workbook exercises: a verse-beginning (and, for UPCSR, verse-ending)
' drill, a unique-word lookup list grouped by chapter or section, and a unique-word
' fill-in-the-blank page. It also holds the Init routines that load the data those pages read.
' Each PrintPage handler runs once per page. It loops over the layout columns, draws the header in
' each one, then walks the module-level HoldVerses or HoldEntrys from IStart through IMax,
' building tagged strings that PrintLines places. The module-level IStart, IMax, FillerPageFlag,
' LayoutOffsetX, PrintGutterLeft and PrintY carry position from one page to the next, and an Init
' must fill the arrays and IMax before the matching PrintPage runs.
Imports System.Drawing.Drawing2D
Imports CP = NorvoVex.ModCommon
Imports ST = NorvoVex.ModSt
Imports CSS = NorvoVex.ModSettings

Partial Module Rsc

    '******************************************************************************
    '* Workbook Modules
    '******************************************************************************



    'FENVAVO Workbook Units


    'FenvavoWorkbook_Blanks

    'FenvavoWorkbook_FirstAndLastWords

    Private Sub FenvavoWorkbook_FirstAndLastWords_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        ' Only Width is read from this size; it is the margin width passed to the header and the
        ' footer.
        Dim Size As New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height - TopOfPageY)
        ' The gutter is recomputed from PageCount on every page and added into the X positions
        ' below, so it can differ from one page to the next.
        PrintGutterLeft = CalcGutter(PageCount)
        Const XMarginRefIndent As Integer = 40
        Const XSpacerWideForHyphen As Integer = 15
        Const XMarginRtTarget As Integer = 25
        Const WidthRemark As Integer = 270
        ' Only the Letter case sets FontFamily. On the A4 cases it keeps the enum's zero value. On
        ' any other paper size both font sizes also stay 0.
        Dim FontFamily As ModSettings.EnumSettingsFonts
        Dim FontSize, FontSizeRtzContext As Single
        Dim XRef, XHyphen, XRtTarget1, XRtStart, XRtTarget2, XLfRemark, X2ndTarget As Integer
        ' FontSize drives the reference pad from FormatRefPad. FontSizeRtzContext drives the line
        ' font, the measured line height and the font tag sent before each entry.
        Select Case InResourceParams.PaperSize
            Case NorvoVex.ModPrint.EnumPaperSize.Letter
                FontFamily = CSS.EnumSettingsFonts.Tahoma
                FontSize = 11.5!
                FontSizeRtzContext = 13.0!
            Case NorvoVex.ModPrint.EnumPaperSize.A4P3Pg2Cols, NorvoVex.ModPrint.EnumPaperSize.A4P3Pg3Cols
                FontSize = 8.0!
                FontSizeRtzContext = 9.0!
        End Select 'By Paper Size
        XRef = 0
        XHyphen = XMarginRefIndent
        ' The offsets, the same on every paper size, chain from the indent. XHyphen 40,
        ' XRtTarget1 55, XRtStart 58, XRtTarget2 83.
        XRtTarget1 = XHyphen + XSpacerWideForHyphen
        XRtStart = XRtTarget1 + 3
        XRtTarget2 = XRtStart + XMarginRtTarget
        ' These two offsets are where the answer lines start and where the heading labels sit. The
        ' first applies to every verse; the second is used only for UPCSR.
        XLfRemark = 120
        X2ndTarget = 450

        'Fillerpage Test

        If IStart > IMax Then
            ' Once the entries run out, the body is skipped, but each column still gets its header
            ' and, when enabled, its footer.
            FillerPageFlag = True
        End If
        ' This font exists to measure the line height, and it is disposed after all columns are
        ' drawn.
        Dim Font As New Font(CSS.SettingsFonts(0, FontFamily).Font.Name, FontSizeRtzContext)
        ' The height of an "X" is scaled to 90% and rounded into an Integer. For example, a
        ' measured 20 gives 18 pixels per line.
        Dim HeightLine As Integer = ModCommon.MeasureTextHeight(e.Graphics, "X", Font) * 0.9
        ' One entry per column plus one. Each column tracks the last section drawn in it, starting
        ' at -1 so the first group gets its heading.
        Dim Chapterx() As Integer = Enumerable.Repeat(-1, LayoutColMax + 1).ToArray
        ' Each column's local Y starts just below the header height.
        Dim Ht As Single = FenvavoWorkbook_HeaderHeight
        ' Every column restarts at this same entry, so the columns on one page show the same
        ' entries. The IStart left after the last column decides where the next page begins.
        Dim KeepIStart As Integer = IStart

        'Layout Columns Loop

        For ColX As Integer = 0 To LayoutColMax - 1

            ' The full page width is split evenly among the columns. For example, a width of 1100
            ' with 2 columns gives offsets 0 and 550.
            LayoutOffsetX = (ColX * PdocLocal.DefaultPageSettings.Bounds.Width) / LayoutColMax

            '****************************
            'PrintHeader
            '****************************

            Dim Title As String = "Verse Beginning"
            ' The title becomes "Verse Beginning Exercise", or "Verse Beginning/Ending Exercise"
            ' when the org code is UPCSR.
            Select Case CP.ModInfo.Orgcodex
                Case CP.EnumOrgcodex.UPCSR
                    Title &= "/Ending"
            End Select
            Title &= " Exercise"
            Dim Subtitle As String = "Fill in the first three words "
            Select Case CP.ModInfo.Orgcodex
                Case CP.EnumOrgcodex.UPCSR
                    Subtitle &= " and the last three words"
            End Select
            Subtitle &= " by reference"

            ' The header is drawn once per column, shifted right by that column's offset.
            Fenvavo_Header(e, Size.Width, InResourceParams.Resource, EnumResource.FENVAVOWorkbook,
                          InTheme, Title, Subtitle, "", PrintedPageCount, LayoutOffsetX)

            ' Both Y and IStart are reset here so this column lays out from the header down,
            ' starting at the page's first entry.
            Dim Y As Integer = Ht
            IStart = KeepIStart

            '*****************************
            'Body
            '*****************************

            'FillerPageFlag detected by OpenProcedure - no data available

            If FillerPageFlag = False Then

                ' This holds the index of the last entry actually drawn. IStart is advanced from
                ' it after the loop.
                Dim HolderIBody As Integer

                For IBody As Integer = IStart To IMax

                    ' Progress is reported per entry against IMax.
                    CP.UpdateProgress(True, IBody, IMax, "")

                    'Get Vars from holding array

                    Dim Vx As Integer = HoldVerses(IBody).Key
                    ' An entry that continues the current group costs one line. Only an entry that
                    ' starts a new group is charged for the whole group.
                    Dim LinesNeeded As Integer = 1

                    'Derive all Drawing and Header Material

                    'Verse & Segment & Section
                    Dim Sx As Integer = 0
                    Dim VerseCount As Integer = 0
                    Dim SectionInfo As String = String.Empty

                    If ST.ForceBreakdownMode = True Then
                        ' _Sectionx is 1-based, so one is subtracted to index
                        ' ForceBreakdownModeSections.
                        Sx = HoldVerses(IBody)._Sectionx - 1
                        ' The section's verse count comes from the locators of its high and low
                        ' verses. For example, locators 5 and 12 give 12 - 5 + 1 = 8 verses.
                        Dim Span As Integer = (ST.TextData.Verses(ST.ForceBreakdownModeSections(Sx).RefxHigh)._Locator - ST.TextData.Verses(ST.ForceBreakdownModeSections(Sx).RefxLow)._Locator) + 1
                        VerseCount = Span
                        SectionInfo = ST.ForceBreakdownModeSections(Sx)._SectionId
                    Else
                        ' Outside breakdown mode the group is the chapter, and its verse count
                        ' comes from the chapter record.
                        Sx = HoldVerses(IBody).ChapterKey
                        VerseCount = ST.TextData.Chapters(HoldVerses(IBody).ChapterKey).VerseCount
                        SectionInfo = ST.TextData.Chapters(HoldVerses(IBody).ChapterKey).Full
                    End If

                    'Column Break

                    If IBody <> IStart And Sx <> Chapterx(ColX) Then
                        ' The new group is charged one heading line plus one line per verse. For
                        ' example, 8 verses need 9 lines. The first entry of a column is never
                        ' charged this way, because IBody equals IStart there.
                        LinesNeeded = 1 + VerseCount
                    End If

                    '-----------------------------------------

                    Dim HeightNeeded As Single = LinesNeeded * HeightLine 'pixels height needed to complete task
                    ' The space left is measured from the module-level PrintY, not from the local
                    ' Y used to place lines.
                    Dim HeightLeft As Single = LayoutMarginBounds.Height - PrintFooterHeight - PrintFooterGap - PrintY 'pixels height available before footer separator line
                    Dim HeightTenLines As Single = 10 * HeightLine 'arbitrary 10 line worth of space
                    ' The group moves to the next page only when it is shorter than ten lines and
                    ' taller than the space left. A group of ten lines or more is started anyway
                    ' and runs on down the column. Example: HeightLine 18 gives HeightTenLines 180; a group
                    ' of 8 lines needs 144, so with 100 left the page ends here.
                    If HeightNeeded < HeightTenLines And HeightNeeded > HeightLeft Then
                        'Leave blank to foot of small margin unless unaccommodatable scenario
                        e.HasMorePages = True
                        ' Leaving here skips the HolderIBody update, so the next page resumes with
                        ' this same entry.
                        Exit For
                    End If

                    '-----------------------------------------

                    'Printing

                    PrintLines(e.Graphics, {RtzColorx(CSS.EnumSettingsColors.TextVerse, False) _
                                     & RtzFontx(FontFamily, FontSizeRtzContext, 0, 0, 0)}, 0.0!)

                    'Column Heading Rubric

                    If Sx <> Chapterx(ColX) Then
                        ' The ├Y…┤ and ├X…┤ tags position the text. The boxed section label is
                        ' followed by a "First three words" label at XLfRemark and, for UPCSR, a
                        ' "Last three words" label at X2ndTarget. Y then advances one line.
                        Dim Line1 As String = "├Y" & Y.ToString & "┤" _
                                            & RtzBoxONx(EnumBoxStyle.Round, CSS.EnumSettingsColors.None, CSS.EnumSettingsColors.Black, CSS.EnumSettingsColors.White, False) _
                                            & SectionInfo _
                                            & "├BoxOFF┤" _
                                            & "├X" & XLfRemark.ToString & "┤First three words of verse"
                        Select Case CP.ModInfo.Orgcodex
                            Case CP.EnumOrgcodex.UPCSR
                                Line1 &= "├X" & X2ndTarget.ToString & "┤Last three words of verse"
                        End Select
                        PrintLines(e.Graphics, {Line1}, 0.0!)
                        Y += HeightLine
                    End If

                    '-----------------------------------------

                    'Box Around Verse Divider

                    If SubsetDivisionRefs.Contains(HoldVerses(IBody).Ref) = False Then
                        ' The rectangle is drawn only for verses whose Ref is not in
                        ' SubsetDivisionRefs. The paper size picks the "~" suffix appended to the
                        ' draw command.
                        Dim Size1 As String = String.Empty
                        Select Case InResourceParams.PaperSize
                            Case NorvoVex.ModPrint.EnumPaperSize.A4P3Pg2Cols, NorvoVex.ModPrint.EnumPaperSize.A4P3Pg3Cols
                                Size1 = "~1~0~1"
                            Case NorvoVex.ModPrint.EnumPaperSize.Letter
                                Size1 = "~2~0~2"
                        End Select 'By Paper Size

                        ' Only the column offset and the gutter are added here. The margin is not
                        ' added in this string, unlike the directly drawn lines further down.
                        Dim SpreadX1 As Single = LayoutOffsetX + PrintGutterLeft
                        Dim VSpacer As Single = HeightLine * 0.6
                        ' The rectangle sits 4 pixels below Y, spans XRtTarget2 (83) wide and 0.6
                        ' of a line high, and is followed by the fixed values 27 and 17 and the
                        ' size suffix. For example, HeightLine 18 gives a height of 10.8.
                        Dim Text3 As String = "├Y" & (Y + 4).ToString _
                                             & "┤" _
                                             & "├X" & SpreadX1.ToString _
                                             & "┤" _
                                             & "├ZDrawRectangle§" _
                                             & (XRtTarget2).ToString _
                                             & "~" & VSpacer.ToString _
                                             & "~" & (27).ToString _
                                             & "~" & (17).ToString _
                                             & Size1 _
                                             & "┤"
                        PrintLines(e.Graphics, {Text3}, 0.0!)
                    End If

                    '-----------------------------------------

                    'Prep Revised 2/25/2011 to eliminat ref code within hilited text.
                    'sorting and hilite totally controlled by routine 
                    Dim Text1 As String = "├Y" & Y.ToString & "┤" _
                                        & FormatRefPad(e.Graphics, FontFamily, FontSize, _
                                                        Vx, XRef, XHyphen,
                                                        XRtTarget1, XRtStart, XRtTarget2)
                    ' These lines are drawn straight to Graphics rather than through PrintLines.
                    ' The margin, gutter and column offset are therefore all added explicitly. The
                    ' answer line runs WidthRemark (270) pixels from XLfRemark, so with margin 50
                    ' and no gutter or offset it spans 170 to 440.
                    Dim Xwork As Single = PrintMarginLeft + PrintGutterLeft + LayoutOffsetX + XLfRemark
                    Dim Xline As Single = Xwork + WidthRemark
                    ' The underline sits 85% of a line below the row's top, just under the text
                    ' baseline.
                    Dim Yline As Single = PrintMarginTop + Y + (HeightLine * 0.85)
                    Dim Pena As New Pen(Color.Black, 1)
                    Pena.DashStyle = DashStyle.Solid
                    e.Graphics.DrawLine(Pena, Xwork, Yline, Xline, Yline)
                    Select Case CP.ModInfo.Orgcodex
                        Case CP.EnumOrgcodex.UPCSR
                            ' For UPCSR, a second answer line of the same length starts at
                            ' X2ndTarget.
                            Xwork = PrintMarginLeft + PrintGutterLeft + LayoutOffsetX + X2ndTarget
                            Xline = Xwork + WidthRemark
                            e.Graphics.DrawLine(Pena, Xwork, Yline, Xline, Yline)

                            ' A short vertical tick 30 pixels left of the second answer line
                            ' separates the two blanks. It runs from 2 pixels above the row down
                            ' 0.85 of a line.
                            Dim Xvert As Single = PrintMarginLeft + PrintGutterLeft + LayoutOffsetX + X2ndTarget - 30 'ACCOMMODATE MARGIN
                            Dim Yvert1 As Single = PrintMarginTop + Y - 2
                            Dim Yvert2 As Single = Yvert1 + (HeightLine * 0.85)
                            Dim Penb As New Pen(Color.Black, 1)
                            Penb.DashStyle = DashStyle.Solid
                            e.Graphics.DrawLine(Penb, Xvert, Yvert1, Xvert, Yvert2)
                            Penb.Dispose()
                    End Select
                    ' The pen is disposed only after the UPCSR branch, which has used its own
                    ' second pen.
                    Pena.Dispose()

                    ' The padded reference is printed after the lines are drawn, at the same Y.
                    PrintLines(e.Graphics, {Text1}, 0.0!)
                    '-----------------------------------------

                    If IBody < IMax AndAlso _
                    FenvavoWorkbook_DivisionEndsMessagePrint(e.Graphics, LayoutMarginBounds.Width, Vx, Vx + 1) = True Then
                        ' When the division-end message prints between this verse and the verse
                        ' index after it, 1.5 extra lines are skipped. The IBody < IMax check
                        ' means the last entry never tests it. The next index tested is Vx + 1,
                        ' not the next held entry.
                        Y += (HeightLine * 1.5)
                    End If
                    Y += HeightLine
                    ' The column's last group is recorded, so the next entry from the same group
                    ' gets no heading.
                    Chapterx(ColX) = Sx
                    HolderIBody = IBody
                Next IBody

                ' Resuming one past the last drawn entry means the entry that failed the space
                ' test comes first on the next page.
                IStart = HolderIBody + 1

            End If 'fillerpage test

            'Footers

            If InResourceParams.FooterFlag = True Then
                ' Footers are drawn per column, and only when the resource parameters ask for
                ' them.
                Dim FooterMode As ModListViewExReport.EnumReportsFooter = ModListViewExReport.EnumReportsFooter.Prohibited
                ' Footers are allowed only when the running program is NorvoVex; otherwise the
                ' footer is printed in prohibited mode.
                If CP.ProgInfo.Id = CP.EnumProgId.NorvoVex Then FooterMode = ModListViewExReport.EnumReportsFooter.Permitted
                PrintFooter(e, _
                            FooterMode, _
                            "", FontFamily, Size.Width, e.MarginBounds.Height, True, FillerPageFlag)
            End If

        Next ColX

        Font.Dispose()

        ' An odd PageCount always requests another page, even after the data ends. When that
        ' happens, the following page runs with FillerPageFlag set.
        If IsOdd(PageCount) = True Then e.HasMorePages = True

        'If Blank page is needed e.HasMorePages = False.
        'The parent calling module determines that.

    End Sub

    'FenvavoWorkbook_OnceUsedWords

    Private Sub FenvavoWorkbook_OnceUsedWords_Init()

        'Pull from KeywordsOnce dbase
        Dim Holder() As ST.StructEntry = ST.KeywordDbread(Nothing, ST.EnumListid.Keywords1, 0, 0, True, CP.EnumSortOrder.Alpha)
        ' In breakdown mode the alphabetical list is re-sorted alphabetically within each section,
        ' so the entries of one section sit together for the grouping below.
        If ST.ForceBreakdownMode = True Then
            ForceBreakdownEntrysSort(Holder, CP.EnumSortOrder.AlphaBySection)
        End If
        HoldEntrys = Holder
        ' A zero-length array gives -1 here, so any IStart of 0 or more exceeds it, and the first
        ' page is treated as a filler.
        IMax = HoldEntrys.GetUpperBound(0) 'Max element in array

    End Sub

    ''' <summary>
    ''' Each unique-word entry is printed with its book and chapter plus a blank for the verse
    ''' number, optional position and "INT" markers, and its highlighted context. Entries are
    ''' grouped under a boxed chapter or section heading.
    ''' </summary>
    Private Sub FenvavoWorkbook_OnceUsedWords_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim Size As New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height - TopOfPageY)

        PrintGutterLeft = CalcGutter(PageCount)

        Const XMarginRefIndent As Single = 140.0!
        Const XSpacerWideForHyphen As Single = 30.0!
        Const XMarginRtTarget As Single = 15.0!
        ' The header-height constant also serves as the width of the book/chapter slot: XRt is
        ' XDescriptor plus this value.
        Const WidthHi As Single = FenvavoWorkbook_HeaderHeight
        Const XHi As Single = 15.0!
        Const XItemNbr As Single = 55.0!
        Const XTargetMeasurex As Single = 400.0!

        Dim FontFamily As ModSettings.EnumSettingsFonts
        Const XBase As Single = 0.0!
        Dim FontSize As Single
        Dim XRef As Single
        Dim XItemDot As Single
        Dim XWord As Single
        Dim XDescriptor As Single
        Dim XRt As Single
        Dim XTarget As Single
        Dim XHiliteContext As Single
        Dim XTarget2 As Single

        ' The font is chosen by paper size and, on Letter, by org code. A Letter page with any org
        ' code other than UPCJR or UPCSR keeps FontSize 0.
        Select Case InResourceParams.PaperSize
            Case NorvoVex.ModPrint.EnumPaperSize.Letter
                Select Case CP.ModInfo.Orgcodex
                    Case Is = CP.EnumOrgcodex.UPCJR
                        FontFamily = CSS.EnumSettingsFonts.Tahoma
                        FontSize = 12.0!
                    Case Is = CP.EnumOrgcodex.UPCSR
                        FontFamily = CSS.EnumSettingsFonts.Tahoma
                        FontSize = 12.5!
                End Select
            Case NorvoVex.ModPrint.EnumPaperSize.A4P3Pg2Cols, NorvoVex.ModPrint.EnumPaperSize.A4P3Pg3Cols
                FontSize = 9.0!
        End Select 'By Paper Size
        ' The offsets, the same on every paper size, chain from XBase. XItemDot 140, XWord 170,
        ' XDescriptor 185, XRt 225, XTarget 240, XTarget2 243, XHiliteContext 303.
        XRef = XBase
        XItemDot = XRef + XMarginRefIndent
        XWord = XItemDot + XSpacerWideForHyphen
        XDescriptor = XWord + XMarginRtTarget
        XRt = XDescriptor + WidthHi
        XTarget = XRt + XHi
        XTarget2 = XTarget + 3.0!
        ' The context column starts after the second target, plus room for an item number (55),
        ' plus 5: 243 + 55 + 5 = 303.
        XHiliteContext = XTarget2 + XItemNbr + 5

        'Fillerpage Test

        If IStart > IMax Then
            FillerPageFlag = True
        End If
        ' LineFont is used both for the line height and to measure the width of the highlighted
        ' context.
        Dim LineFont As Font = New Font(CSS.SettingsFonts(0, FontFamily).Font.Name, FontSize)
        Dim HeightLine As Integer = ModCommon.MeasureTextHeight(e.Graphics, "X", LineFont) * 0.9
        Dim Chapterx() As Integer = Enumerable.Repeat(-1, LayoutColMax + 1).ToArray
        Dim Ht As Single = FenvavoWorkbook_HeaderHeight
        Dim KeepIStart As Integer = IStart

        'Layout Columns Loop

        For i = 0 To LayoutColMax - 1

            ' The column offset is the same even split of the page width used by the verse
            ' exercise.
            LayoutOffsetX = (i * PdocLocal.DefaultPageSettings.Bounds.Width) / LayoutColMax

            '****************************
            'PrintHeader
            '****************************

            Dim TitleLit As String
            ' The heading word follows the mode. The subtitle repeats it in lower case, such as
            ' "alphabetically by chapter".
            If ST.ForceBreakdownMode = True Then
                TitleLit = "Section"
            Else
                TitleLit = "Chapter"
            End If
            Dim Title As String = "Unique Word Exercise by " & TitleLit
            Dim Subtitle As String = "Locate these unique words alphabetically by " & TitleLit.ToLower

            Fenvavo_Header(e, Size.Width, InResourceParams.Resource, EnumResource.FENVAVOWorkbook,
                          InTheme, Title, Subtitle, "", PrintedPageCount, LayoutOffsetX)

            Dim Y As Integer = Ht
            IStart = KeepIStart

            '*****************************
            'Body
            '*****************************

            'FillerPageFlag detected by OpenProcedure - no data available

            If FillerPageFlag = False Then

                Dim HolderIBody As Integer

                For IBody As Integer = IStart To IMax

                    CP.UpdateProgress(True, IBody, IMax, "")

                    'Get Vars from holding array

                    Dim LinesNeeded As Integer = 1

                    'Derive all Drawing and Header Material

                    'Verse & Segment & Section
                    Dim Vx As Integer = ST.TextData.Verses(HoldEntrys(IBody).Locations(0).Refx).ChapterKey
                    ' Vx here is a chapter key taken from the entry's first location, not a verse
                    ' index. It supplies the book key, the chapter number and the book's Mini
                    ' label.
                    Dim Bx As Integer = ST.TextData.Chapters(Vx).BookKey
                    Dim Chapter As String = ST.TextData.Chapters(Vx).Nbr.ToString
                    Dim BookMini As String = ST.TextData.Books(Bx).Mini
                    Dim Sx As Integer = 0
                    Dim SectionInfo As String = String.Empty

                    If ST.ForceBreakdownMode = True Then
                        ' Only the first location of the entry decides its section; any later
                        ' locations are ignored for grouping.
                        Sx = ST.TextData.Verses(HoldEntrys(IBody).Locations(0).Refx)._Sectionx - 1

                        SectionInfo = ST.ForceBreakdownModeSections(Sx)._SectionId
                    Else
                        ' Outside breakdown mode the group key is the chapter key.
                        Sx = Vx
                        SectionInfo = ST.TextData.Chapters(Vx).Full
                    End If

                    'Column Break

                    If IBody <> IStart And Sx <> Chapterx(i) Then
                        'This is a new column or page.  Check current length for big enough to fit unit.

                        Dim WordCountRest As Integer = 0

                        ' Scans the whole HoldEntrys list each time a new group starts. It counts
                        ' the entries whose first location's verse has a ChapterKey (a section
                        ' index in breakdown mode) equal to Sx.
                        For Each xEntry As ST.StructEntry In HoldEntrys
                            Dim KeyX As Integer = ST.TextData.Verses(xEntry.Locations(0).Refx).ChapterKey
                            If ST.ForceBreakdownMode = True Then KeyX = ST.TextData.Verses(xEntry.Locations(0).Refx)._Sectionx - 1
                            If KeyX = Sx Then
                                WordCountRest += 1
                            End If
                        Next xEntry

                        ' The group is charged for every entry it contains, including ones already
                        ' drawn on an earlier page. For example, 12 entries need 13 lines. Since
                        ' 13 is not under ten lines, such a group starts even when little space
                        ' remains.
                        LinesNeeded = 1 + WordCountRest
                    End If

                    '----------------------------------------

                    'Eval space by counting height 
                    Dim HeightNeeded As Single = LinesNeeded * HeightLine 'pixels height needed to complete task
                    Dim HeightLeft As Single = LayoutMarginBounds.Height - PrintFooterHeight - PrintFooterGap - PrintY 'pixels height available before footer separator line
                    Dim HeightTenLines As Single = 10 * HeightLine 'arbitrary 10 line worth of space
                    ' This uses the same ten-line rule as the verse exercise. Only groups charged
                    ' fewer than ten lines are moved whole to the next page.
                    If HeightNeeded < HeightTenLines And HeightNeeded > HeightLeft Then
                        'Leave blank to foot of small margin unless unaccomodatable scenario
                        e.HasMorePages = True
                        ' HolderIBody is not updated, so this entry opens the next page.
                        Exit For
                    End If

                    '----------------------------------------

                    'Printing

                    PrintLines(e.Graphics, {RtzColorx(CSS.EnumSettingsColors.TextVerse, False) _
                                     & RtzFontx(FontFamily, FontSize, 0, 0, 0)}, 0.0!)

                    'Column Heading Rubric

                    If Sx <> Chapterx(i) Then


                        ' The boxed section label is followed by whatever
                        ' FenvavoWorkbook_ChapterHeadingAdd returns for this group.
                        Dim LineOne As String = "├Y" & Y.ToString & "┤" _
                                             & RtzBoxONx(EnumBoxStyle.Round, CSS.EnumSettingsColors.None, CSS.EnumSettingsColors.Black, CSS.EnumSettingsColors.White, False) _
                                             & SectionInfo & "├BoxOFF┤"


                        LineOne &= FenvavoWorkbook_ChapterHeadingAdd(Sx, FontFamily, FontSize)

                        PrintLines(e.Graphics, {LineOne}, 0.0!)
                        Y += HeightLine
                    End If

                    '-----------------------------------------

                    'Vertical Line Used As Bracket Delim at beginning of exercise group

                    If SubsetDivisionRefs.Contains(ST.TextData.Verses(HoldEntrys(IBody).Locations(0).Refx).Ref) = False Then
                        ' As in the verse exercise, the rectangle is drawn only for entries whose
                        ' first-location verse is not in SubsetDivisionRefs. Here it is placed at
                        ' the book/chapter slot.
                        Dim Size1 As String = String.Empty
                        Select Case InResourceParams.PaperSize
                            Case NorvoVex.ModPrint.EnumPaperSize.A4P3Pg2Cols, NorvoVex.ModPrint.EnumPaperSize.A4P3Pg3Cols
                                Size1 = "~1~0~1"
                            Case NorvoVex.ModPrint.EnumPaperSize.Letter
                                Size1 = "~2~0~2"
                        End Select 'By Paper Size

                        ' The rectangle starts at XDescriptor and is WidthHi + XHi + 5 wide, which
                        ' is 40 + 15 + 5 = 60 with the offsets above.
                        Dim SpreadX1 As Single = LayoutOffsetX + XDescriptor + PrintGutterLeft
                        Dim VSpacer As Single = HeightLine * 0.6
                        Dim BoxText As String = "├Y" & (Y + 4).ToString _
                                             & "┤" _
                                             & "├X" & SpreadX1.ToString _
                                             & "┤" _
                                             & "├ZDrawRectangle§" _
                                             & (WidthHi + XHi + 5).ToString _
                                             & "~" & VSpacer.ToString _
                                             & "~" & (27).ToString _
                                             & "~" & (17).ToString _
                                             & Size1 _
                                             & "┤"
                        PrintLines(e.Graphics, {BoxText}, 0.0!)
                    End If

                    '-----------------------------------------

                    Dim Text2 As String = RtzFontx(FontFamily, FontSize, 0, 0, 0) & "├X" & XRef.ToString & "┤" _
                                          & HoldEntrys(IBody).Text
                    Dim Text3 As String = String.Empty
                    ' An entry whose Occurs is exactly 9 gets the marker INT at XItemDot; any
                    ' other count prints nothing there.
                    If HoldEntrys(IBody).Occurs = 9 Then
                        Text3 = "├X" & XItemDot.ToString & "┤" & "INT"
                    End If
                    Dim Text5 As String = String.Empty
                    ' This compares (Wpos = 1) with True. Position 1 marks "b", and a position
                    ' equal to the verse's word count marks "e". A one-word verse gets "b",
                    ' because the first test wins.
                    If HoldEntrys(IBody).Locations(0).Wpos = 1 = True Then
                        Text5 = "b" 'word is in the beginnning of its verse
                    ElseIf HoldEntrys(IBody).Locations(0).Wpos = ST.TextData.Verses(HoldEntrys(IBody).Locations(0).Refx).Words = True Then
                        Text5 = "e" 'word is in the ending of its verse
                    End If
                    ' Only a non-empty marker gets its X tag, so words in mid-verse add nothing to
                    ' the line.
                    If Text5 <> "" Then
                        Text5 = "├X" & XWord.ToString & "┤" & Text5
                    End If

                    ' The book label sits at the descriptor offset. The chapter number is
                    ' right-justified within the 15-pixel span from XRt to XTarget, followed by a
                    ' blank for the verse number.
                    Dim Text4 As String = "├X" & (LayoutOffsetX + XDescriptor).ToString & "┤" & BookMini _
                                & RtzJustify(e.Graphics, HorizontalAlignment.Right, Chapter,
                                             LayoutOffsetX + XRt, XTarget - XRt, "") & ": _____"
                    '==========================================

                    Dim Text6 As String = "├X" & (LayoutOffsetX + XHiliteContext).ToString & "┤" _
                                            & ConcordanceGetHilitedContext(HoldEntrys(IBody).Locations(0), _
                                                                    EnumHiliteStyle.BoldItalicUnderline, False, _
                                                                    XTargetMeasurex, LineFont)
                    '==========================================

                    Dim Text As String = "├Y" & Y.ToString & "┤" _
                                         & Text2 & Text3 & Text5 & Text4 & Text6

                    ' The word, markers, reference prompt and context are joined after a single Y
                    ' tag and printed as one row.
                    PrintLines(e.Graphics, {Text}, 0.0!)

                    '------------------------------------------------

                    If IBody < IMax AndAlso _
                        FenvavoWorkbook_DivisionEndsMessagePrint(e.Graphics, LayoutMarginBounds.Width, HoldEntrys(IBody).Locations(0).Refx, HoldEntrys(IBody + 1).Locations(0).Refx) = True Then
                        ' The next entry's first location is compared with this one to decide
                        ' whether a division-end message goes between them. AndAlso stops
                        ' HoldEntrys(IBody + 1) from being read on the last entry.
                        Y += (HeightLine * 1.5)
                    End If
                    Y += HeightLine
                    ' Recording the group lets the next entry from the same chapter or section
                    ' skip the heading.
                    Chapterx(i) = Sx
                    HolderIBody = IBody
                Next IBody

                ' The next page resumes one past the last entry drawn.
                IStart = HolderIBody + 1

            End If 'fillerpage test

            'Footers

            If InResourceParams.FooterFlag = True Then
                Dim FooterMode As ModListViewExReport.EnumReportsFooter = ModListViewExReport.EnumReportsFooter.Prohibited
                ' Footers are allowed only when the running program is NorvoVex; otherwise the
                ' footer is printed in prohibited mode.
                If CP.ProgInfo.Id = CP.EnumProgId.NorvoVex Then FooterMode = ModListViewExReport.EnumReportsFooter.Permitted
                PrintFooter(e, _
                            FooterMode, _
                            "", FontFamily, Size.Width, e.MarginBounds.Height, True, FillerPageFlag)
            End If

        Next i

        If IsOdd(PageCount) = True Then e.HasMorePages = True

        'If Blank page is needed e.HasMorePages = False.
        'The parent calling module determines that.

    End Sub

    ''' <summary>
    ''' The fill-in-the-blank exercise reads verses rather than keyword entries. The breakdown mode
    ''' flag is passed through to the loader.
    ''' </summary>
    Private Sub FenvavoWorkbook_OnceUsedWordsFitb_Init()

        FenvavoVersesGet(ST.ForceBreakdownMode)

    End Sub

    ''' <summary>
    ''' Instead of placing rows by Y tags, this page flows by PrintY. Each verse's heading, wrapped
    ''' text and divider lines are collected first and printed only if the whole block fits.
    ''' </summary>
    Private Sub FenvavoWorkbook_OnceUsedWordsFitb_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        '-----------------------------------------------------------------

        Dim PrintGutterY As Integer
        ' Only the A4 layouts get 15 extra pixels of height. On Letter, PrintGutterY stays 0.
        Select Case InResourceParams.PaperSize
            Case NorvoVex.ModPrint.EnumPaperSize.A4P3Pg2Cols, NorvoVex.ModPrint.EnumPaperSize.A4P3Pg3Cols
                PrintGutterY = 15
        End Select

        ' For example, margin height 1000 and TopOfPageY 100 give 915 pixels on A4 and 900 on
        ' Letter.
        Dim PrintArea As New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height + PrintGutterY - TopOfPageY)
        PrintGutterLeft = CalcGutter(PageCount)

        If IStart > IMax Then
            FillerPageFlag = True
        End If

        ' Every column restarts at the same PrintY and IStart, so the columns repeat the same
        ' verses.
        Dim KeepPrintY As Single = PrintY
        Dim KeepIStart As Integer = IStart
        For i = 0 To LayoutColMax - 1
            PrintY = KeepPrintY
            IStart = KeepIStart
            LayoutOffsetX = (i * PdocLocal.DefaultPageSettings.Bounds.Width) / LayoutColMax

            'Vase Fillerpage Test 
            If FillerPageFlag = True Then
                ' A filler column gets a header with empty title and subtitle and no body.
                Fenvavo_Header(e, PrintArea.Width, InResourceParams.Resource, EnumResource.FENVAVOWorkbook, InTheme, "", "", "", PrintedPageCount, LayoutOffsetX)
            Else

                '----------------------------------------------------------

                Dim Title As String = "Unique Word " & Quotes("Fill in the Blank") & " Exercise"
                Dim Subtitle As String = "Fill in the Blanks for these Unique Words by chapter & verse"

                Fenvavo_Header(e, PrintArea.Width, InResourceParams.Resource, EnumResource.FENVAVOWorkbook, InTheme, Title, Subtitle, "", PrintedPageCount, LayoutOffsetX)

                'END OF HEADER CODE 

                'BODY '------------------------------------------------

                Dim FontSize As Single = 14.5!
                ' The font is fixed at Book Antiqua 14.5 on every paper size.
                Dim FontFamily As ModSettings.EnumSettingsFonts = ModSettings.EnumSettingsFonts.BookAntiqua

                ' FontHeight is the unscaled height of an "X" and is the per-line cost in the fit
                ' test below.
                Dim FontHeight As Single = MeasureTextHeight(e.Graphics, "X", New Font(CSS.SettingsFonts(0, FontFamily).Font.Name, FontSize))

                ' The full print width is used both to wrap verse text and to center headings.
                Dim MeasureX As Integer = PrintArea.Width

                Dim HolderIBody As Integer

                For IBody As Integer = IStart To IMax

                    CP.UpdateProgress(True, IBody, IMax, "")

                    Dim Vx As Integer = HoldVerses(IBody).Key

                    Dim HolderTxLn As New List(Of String)

                    Dim Sx As Integer = 0
                    Dim LowX As Integer = 0
                    Dim HighX As Integer = 0

                    ' The bounds of the verse's group come from its section in breakdown mode, or
                    ' from its chapter otherwise.
                    If ST.ForceBreakdownMode = True Then
                        Sx = HoldVerses(IBody)._Sectionx - 1
                        LowX = ST.ForceBreakdownModeSections(Sx).RefxLow
                        HighX = ST.ForceBreakdownModeSections(Sx).RefxHigh
                    Else
                        Sx = HoldVerses(IBody).ChapterKey
                        LowX = ST.TextData.Chapters(HoldVerses(IBody).ChapterKey).RefxLow
                        HighX = ST.TextData.Chapters(HoldVerses(IBody).ChapterKey).RefxHigh
                    End If

                    ' A heading is added only when this verse is the first verse of its group. A
                    ' group whose first verse is not among the held verses gets no heading.
                    If LowX = Vx Then

                        Dim HeadingLines As New List(Of String)
                        If ST.ForceBreakdownMode = True Then
                            ' Section headings are split into lines that fit MeasureX. A chapter
                            ' heading is the chapter's full name in upper case, on one line.
                            HeadingLines = FenvavoSectionHeadingLinesGet(ST.ForceBreakdownModeSections(Sx)._SectionId, FontSize, MeasureX)
                        Else
                            HeadingLines.Add(ST.TextData.Chapters(HoldVerses(IBody).ChapterKey).Full.ToUpper)
                        End If
                        For Each HeadingLine As String In HeadingLines
                            Dim TextX As String = RtzBoxONx(EnumBoxStyle.Round, CSS.EnumSettingsColors.None, CSS.EnumSettingsColors.Black, CSS.EnumSettingsColors.White, False) & " " & HeadingLine
                            If ST.ForceBreakdownMode = False Then
                                ' In chapter mode the heading also shows the verse number range,
                                ' such as ": 1 - 31".
                                TextX &= ": " & ST.TextData.Verses(LowX).Nbr.ToString & " - " & ST.TextData.Verses(HighX).Nbr.ToString
                            End If
                            TextX &= " ├BoxOFF┤"
                            ' Each heading line is boxed and centered across the column width.
                            HolderTxLn.Add(RtzFontx(FontFamily, FontSize, -1, 0, 0) & RtzJustify(e.Graphics, HorizontalAlignment.Center, TextX, LayoutOffsetX, MeasureX, ""))
                        Next HeadingLine

                    End If 'NEW CHAPTER BREAK

                    ' These settings go to HiliteFormat, with the verse's own index as the only
                    ' entry in Refxs.
                    Dim UoHilite As New ST.StructHiliteMode
                    With UoHilite
                        .Mode = EnumHiliteMode.None
                        .JumpFlag = True
                        .JumpEndingFlag = False
                        .OnceUsedWordFitbFlag = True
                        .Refxs = {Vx}
                    End With
                    Dim Ref As String = ST.RefxFormat(Vx, 0, ST.EnumRefStyle.Mini)
                    ' Verses not in SubsetDivisionRefs get their short reference boxed in the
                    ' out-of-range gray.
                    If SubsetDivisionRefs.Contains(HoldVerses(IBody).Ref) = False Then
                        Ref = RtzBoxONx(EnumBoxStyle.Round, CSS.EnumSettingsColors.None,
                                        CSS.EnumSettingsColors.FENVAVO_OutOfRangeGray, CSS.EnumSettingsColors.Black, False) _
                                        & Ref & "├BoxOFF┤"
                    End If

                    ' The non-breaking space keeps the reference joined to the first word when the
                    ' text wraps. The verse's locator is appended in parentheses.
                    Dim TextRaw As String = RtzFontx(FontFamily, FontSize, -1, 0, 0) & Ref & ChrW(160) _
                                            & ST.HiliteFormat(HoldVerses(IBody).Text, UoHilite, Nothing, False, Nothing, 0, _
                                                              FontFamily, FontSize, "") _
                                            & " (" & HoldVerses(IBody)._Locator.ToString & ")"
                    ' RtzParse wraps the tagged text to MeasureX and returns one string per
                    ' printed line.
                    Dim TextFmt() As String = RtzParse(e.Graphics, True, TextRaw, MeasureX, 0.0!, 0.0!, False, False)
                    HolderTxLn.AddRange(TextFmt)

                    '-----------------------------------------------------------------------------------

                    'DIVIDER 
                    If FenvavoWorkbook_DivisionEndsMessageNeeded(Vx, Vx + 1) = True Then
                        ' The divider message and a blank line are added to the same block, so
                        ' their height counts in the fit test.
                        HolderTxLn.AddRange(FenvavoWorkbook_DivisionEndsMessageVerbiage(e.Graphics, LayoutMarginBounds.Width, Vx, Vx + 1))
                        HolderTxLn.Add("")
                    End If

                    ' For example, 5 lines at a FontHeight of 22 need 110 pixels, which must not
                    ' exceed the height left below PrintY.
                    Dim TestLength As Single = HolderTxLn.Count * FontHeight
                    Dim TestRemainder As Single = PrintArea.Height - PrintY
                    If TestLength > TestRemainder Then
                        ' IBody is not recorded in HolderIBody, so IStart after the loop points back
                        ' at this verse.
                        e.HasMorePages = True
                        Exit For
                    Else
                        ' The block is printed whole, and only a printed verse is recorded as the
                        ' last one done.
                        PrintLines(e.Graphics, HolderTxLn.ToArray, 0.0!)
                        HolderIBody = IBody
                    End If
                Next IBody 'hold

                ' The next page resumes with the first verse that did not fit.
                IStart = HolderIBody + 1

            End If 'FillerPage test

        Next i

        ' An odd PageCount always asks for one more page, so the page count ends even.
        If IsOdd(PageCount) = True Then
            e.HasMorePages = True
        End If

    End Sub

    ''' <summary>
    ''' This loads the Keywords2 list in place of Keywords1, with False in place of True for the
    ''' fifth argument. It then sorts and sets IMax the same way as the once-used loader.
    ''' </summary>
    Private Sub FenvavoWorkbook_TwiceUsedWords_Init()

        'Pull from KeywordsBuild dbase
        Dim Holder() As ST.StructEntry = ST.KeywordDbread(Nothing, ST.EnumListid.Keywords2, 0, 0, False, CP.EnumSortOrder.Alpha)
        If ST.ForceBreakdownMode = True Then
            ForceBreakdownEntrysSort(Holder, CP.EnumSortOrder.AlphaBySection)
        End If
        HoldEntrys = Holder
        ' As with the once-used list, an empty array leaves IMax at -1.
        IMax = HoldEntrys.GetUpperBound(0) 'Max element in array

    End Sub

End Module
