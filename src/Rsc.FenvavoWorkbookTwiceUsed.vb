' Prints the "twice used words" workbook pages, plus the header, heading, division-end and
' end-of-material helpers they rely on, and loads custom entry lists from an Excel sheet.
' FenvavoWorkbook_TwiceUsedWords_PrintPage runs once per page. It lays out entries from HoldEntrys
' between IStart and IMax in each layout column across the page, and every layout column starts
' again from the same entry. Each entry row holds the word and two reference cells, for the first
' and last locations of that word. Work passes between calls through module state: IStart advances
' past the last printed entry, FillerPageFlag asks for a blank page so the page count comes out
' even, and e.HasMorePages tells the print loop to call again. HoldEntrys and IMax must be set,
' for example by Custom_Init, before printing starts.
Imports System.Runtime.InteropServices

Partial Module Rsc
    'SO REF: GLOBAL (MOD_RSC.vb)

    Private Sub FenvavoWorkbook_TwiceUsedWords_PrintPage(ByVal e As Printing.PrintPageEventArgs)
        'SO INIT: GLOBAL TO ANY TYPE OF SHEETS TO SUPPORT REPEATED WORK SHEETS
        Dim PrintArea As New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height - TopOfPageY)
        ' The gutter is worked out again on every page from the page count, and only the
        ' answer-box X position further down adds it.
        PrintGutterLeft = CalcGutter(PageCount)
        'SO SETTINGS:
        'SO FONTS:
        'SO COLS:
        Dim ColWord(1) As Single
        Dim ColPart(1) As Single
        Dim ColSpace(1) As Single
        Dim ColPlacer(1) As Single
        Dim ColEnd(1) As Single
        Dim ColWidthGap As Single = 140
        Dim ColWidthPad As Single = 30

        Dim ColWidthTextPart As Single = FenvavoWorkbook_HeaderHeight
        Dim ColWidthTextSpace As Single = 15

        Dim ColWidthChapt As Single = 55

        'SO INIT FONTS:
        Dim Fontx As ModSettings.EnumSettingsFonts
        ' On Legal paper the font face and sizes depend on Orgcodex, while on the two letter sizes
        ' only the sizes are set and Fontx keeps the enum's zero value.
        Dim FontVerseSizeMajor As Single
        Dim FontVerseSizeSub As Single
        Dim ColStart As Single
        Dim ColWidth As Single
        Dim FontVerseText As Font
        Dim FontVerseExp As Font
        Dim FontVerseTextHeight As Integer                      'SO MEASURE USED TO CALC PRINT POS FOR QC

        Select Case InResourceParams.PaperSize
            Case ModPrint.EnumPaperSize.Legal
                Select Case ModCommon.ModInfo.Orgcodex
                    Case EnumOrgcodex.UPCJR
                        Fontx = EnumSettingsFonts.Tahoma
                        FontVerseSizeMajor = 12.5
                        FontVerseSizeSub = 14.5
                    Case EnumOrgcodex.UPCSR
                        Fontx = EnumSettingsFonts.Tahoma
                        FontVerseSizeMajor = 14.5
                        FontVerseSizeSub = 16.5
                End Select
            Case ModPrint.EnumPaperSize._8x11inch, ModPrint.EnumPaperSize._11x8inch
                FontVerseSizeMajor = 8       'SO RUNNING TEXT (TEXT, EXPONENTS)
                FontVerseSizeSub = 9        'SO RUNNING TEXT (EXPONENTS)
        End Select
        ' ColStart (0) places the word text at the left edge of the layout column, and ColWidth
        ' (140) places the "INT" marker.
        ColStart = 0
        ColWidth = ColWidthGap

        ' Every paper size gets the same columns. Worked example: column 0 starts at 140 + 30 =
        ' 170, giving word 200, part 240, space 255, placer 258 and column end 338. Column 1 then
        ' starts at 338, giving 368, 408, 423, 426 and 506.
        For ColIndex As Integer = 0 To 1
            Dim XOffset As Integer
            Select Case ColIndex
                Case 0
                    XOffset = ColWidth + ColWidthPad
                Case 1
                    ' Column 1 depends on ColEnd(0) from the previous pass, so the loop order
                    ' must stay 0 then 1.
                    XOffset = ColEnd(0)
            End Select
            ColWord(ColIndex) = XOffset + ColWidthPad                'SO WORD
            ColPart(ColIndex) = ColWord(ColIndex) + ColWidthTextPart     'SO PART
            ColSpace(ColIndex) = ColPart(ColIndex) + ColWidthTextSpace     'SO SPACE
            ColPlacer(ColIndex) = ColSpace(ColIndex) + 3                 'SO PLACER:
            ColEnd(ColIndex) = ColPlacer(ColIndex) + ColWidthChapt + 25  'SO COL END
        Next
        ' Both fonts take the face of settings font (0, Fontx) and are disposed at the end of the
        ' method, because a new pair is built on every page.
        FontVerseText = New Font(ModSettings.SettingsFonts(0, Fontx).Font.Name, FontVerseSizeMajor)
        FontVerseExp = New Font(ModSettings.SettingsFonts(0, Fontx).Font.Name, FontVerseSizeSub)
        ' One line height is 90% of the height of "X" in the larger font, rounded to an Integer,
        ' so a 16.2 measure gives 14.58, stored as 15. Every vertical step, the page-break test
        ' and the box inset are based on this value.
        FontVerseTextHeight = ModCommon.MeasureTextHeight(e.Graphics, "X", FontVerseExp) * 0.9

        '**FOR REFX LEFT THAT HAS TEXT(s) INSERTED VIA OBJECT
        '**FOR REFX LEFT THAT HAS NO TEXT INSERTED VIA OBJECT

        'SO SETTINGS:
        Dim CurrentChapt() As Integer = Enumerable.Repeat(-1, LayoutColMax + 1).ToArray
        ' YPOS never moves, so every layout column begins at the same Y. CurrentChapt starts at -1
        ' per column so that the first entry of a column always prints a group heading.
        Dim YPOS As Single = FenvavoWorkbook_HeaderHeight

        ' IStart is restored from this copy at the top of each layout column, so every column
        ' prints the same run of entries side by side. Only the last column's stopping point
        ' decides where the next page starts.
        Dim IStartHold As Integer = IStart
        For ColIndex As Integer = 0 To LayoutColMax - 1
            ' Splits the page width evenly, so a 1100-wide page with LayoutColMax 2 gives offsets
            ' 0 and 550.
            LayoutOffsetX = CInt(ColIndex * PdocLocal.DefaultPageSettings.Bounds.Width / LayoutColMax)

            Dim Title As String = "Repeated Word Exercise by "
            If ModSt.ForceBreakdownMode Then
                Title += "Section"
            Else
                Title += "Chapter"
            End If
            Dim Subtitle As String = "Locate these words found two times in our verses of study."
            'SO TOP OF PAGE PRINTING
            Fenvavo_Header(e, PrintArea.Width, InResourceParams.Resource, EnumResource.FENVAVOWorkbook, InTheme, Title, Subtitle, "", PrintedPageCount, LayoutOffsetX)
            'FENVAVO HEADER CODE (E,PSIZE,RESOURCE PARAMS.):

            Dim YPOS_Reset As Integer = YPOS
            ' Each layout column restarts from the entry this page began with.
            IStart = IStartHold
            'SO CHAPTER ENTRIES:
            Dim ILast As Integer
            ' A filler page prints only its header and footer.
            If FillerPageFlag Then
                'SO DO NOTHING
            Else
                For I = IStart To IMax
                    '29SEP2022, TUE:
                    ModCommon.UpdateProgress(True, I, IMax, "")

                    'Calc entries heights:
                    Dim LinesCount As Integer = 1
                    ' An entry is grouped by the chapter of its last location. That is also the
                    ' key that the heading notice and the division-end check use.
                    Dim ChapterKey = ModSt.TextData.Verses(HoldEntrys(I).Locations(HoldEntrys(I).Locations.Length - 1).Refx).ChapterKey
                    Dim BreakdownIndex = 0
                    Dim BreakdownSectionId As String = String.Empty
                    If ModSt.ForceBreakdownMode Then
                        ' _Sectionx counts from 1, so subtracting 1 gives the 0-based index into
                        ' ForceBreakdownModeSections.
                        BreakdownIndex = ModSt.TextData.Verses(HoldEntrys(I).Locations(HoldEntrys(I).Locations.Length - 1).Refx)._Sectionx - 1
                        BreakdownSectionId = ModSt.ForceBreakdownModeSections(BreakdownIndex)._SectionId
                    Else
                        BreakdownIndex = ChapterKey
                        BreakdownSectionId = ModSt.TextData.Chapters(ChapterKey).Full
                    End If
                    ' The first entry on a page keeps LinesCount at 1. A later entry that opens a
                    ' new group reserves one heading line plus one line for every entry in
                    ' HoldEntrys in that group.
                    If I <> IStart And BreakdownIndex <> CurrentChapt(ColIndex) Then
                        'SO ++ FOR NEW
                        Dim GroupEntryCount As Integer = 0
                        For Each Entryz As ModSt.StructEntry In HoldEntrys
                            ' VB evaluates And before Or, so this reads as (section mode and same
                            ' section) or (chapter mode and same chapter). Because these operators
                            ' don't short-circuit, both verse lookups run for each entry.
                            If ModSt.ForceBreakdownMode And ModSt.TextData.Verses(Entryz.Locations(Entryz.Locations.Length - 1).Refx)._Sectionx - 1 = BreakdownIndex Or Not ModSt.ForceBreakdownMode And ModSt.TextData.Verses(Entryz.Locations(Entryz.Locations.Length - 1).Refx).ChapterKey = BreakdownIndex Then
                                GroupEntryCount += 1
                            End If
                        Next
                        LinesCount = 1 + GroupEntryCount
                    End If
                    ' The page breaks only when the block is smaller than ten lines and still
                    ' doesn't fit. With a 15-unit line the cutoff is 150, so a 3-line block (45)
                    ' breaks when less than 45 remains, while a 12-line block (180) is printed
                    ' without this check.
                    Dim EntryHeightRequired As Single = LinesCount * FontVerseTextHeight
                    Dim EntryHeightAvailable As Single = LayoutMarginBounds.Height - PrintFooterHeight - PrintFooterGap - PrintY
                    Dim Cutoff As Single = (10 * FontVerseTextHeight)
                    Select Case True
                        Case EntryHeightRequired < Cutoff And EntryHeightRequired > EntryHeightAvailable
                            e.HasMorePages = True
                            Exit For
                    End Select

                    ' Sets the verse color and the larger font for the heading that may follow.
                    ModRtz.PrintLines(e.Graphics, {RtzColorx(EnumSettingsColors.TextVerse) & RtzFontx(Fontx, FontVerseSizeSub)})
                    If BreakdownIndex <> CurrentChapt(ColIndex) Then
                        ' The heading is the section or chapter id in a round box, placed at the
                        ' current Y. The optional notice is appended at 0.75 of the larger size,
                        ' so 16.5 becomes 12.375.
                        Dim HeadingText = "├Y" & YPOS_Reset.ToString & "┤" & RtzBoxONx(EnumBoxStyle.Round, EnumSettingsColors._NA, EnumSettingsColors.Black, EnumSettingsColors.White, False) & BreakdownSectionId & "├BoxOFF┤"
                        HeadingText &= FenvavoWorkbook_ChapterHeadingAdd(ChapterKey, Fontx, FontVerseSizeSub * 0.75)

                        ModRtz.PrintLines(e.Graphics, {HeadingText})
                        YPOS_Reset += FontVerseTextHeight
                    End If
                    ' Each entry row begins at the current Y with the smaller font, and the word
                    ' sits at the left of the layout column.
                    Dim LineStart = "├Y" & YPOS_Reset.ToString & "┤" & RtzFontx(Fontx, FontVerseSizeMajor)
                    Dim EntryLine As String = LineStart & "├X" & (LayoutOffsetX + ColStart).ToString & "┤" & HoldEntrys(I).Text
                    '** INTERNAL OK FOR "OT" & "NT":
                    If HoldEntrys(I).Occurs = 9 Then
                        ' For entries whose Occurs equals 9, an "INT" marker is placed 140 units
                        ' from the left of the layout column.
                        EntryLine &= "├X" & (LayoutOffsetX + ColWidth).ToString & "┤INT"
                    End If
                    ' Cell 0 uses the first location and cell 1 the last. An entry with a single
                    ' location shows the same verse in both cells.
                    For ColIndex2 As Integer = 0 To 1
                        Dim RefSpotx As Integer
                        Select Case ColIndex2
                            Case 0
                                'SO USE TOP:
                                RefSpotx = 0
                            Case Else
                                'SO USE BOTTOM:
                                RefSpotx = HoldEntrys(I).Locations.Length - 1
                        End Select
                        Dim ChapterKey1 As Integer = ModSt.TextData.Verses(HoldEntrys(I).Locations(RefSpotx).Refx).ChapterKey
                        Dim BookKey1 As Integer = ModSt.TextData.Chapters(ChapterKey1).BookKey
                        Dim Chap1 As String = ModSt.TextData.Chapters(ChapterKey1).Nbr.ToString
                        Dim Book1 = ModSt.TextData.Books(BookKey1).Mini
                        Dim BookMiniWidth As Single = ModCommon.MeasureTextWidth(e.Graphics, ModSt.TextData.Books(BookKey1).Mini, FontVerseText) * 0.85
                        ' The box width comes from this array by cell: in cell 0 it matches 85% of
                        ' the book abbreviation's width, and in cell 1 it spans part plus space
                        ' plus 5, which is 60 with the default column widths.
                        Dim Pos() As Integer = {BookMiniWidth, ColWidthTextPart + ColWidthTextSpace + 5}           'SO TOP OF BOX, ABOVE NUMBER AND UNDERNEATH THE TITLE
                        ' Verses listed in SubsetDivisionRefs get no rectangle. All other verses
                        ' get one drawn 4 units below the row and inset by 60% of a line height.
                        If Not SubsetDivisionRefs.Contains(ModSt.TextData.Verses(HoldEntrys(I).Locations(RefSpotx).Refx).Ref) Then

                            Dim BoxExtension As String = String.Empty
                            ' The extra DrawRectangle arguments depend on paper size. Any other
                            ' paper size passes none.
                            Select Case InResourceParams.PaperSize
                                Case ModPrint.EnumPaperSize.Legal
                                    BoxExtension = "~2~0~2"
                                Case ModPrint.EnumPaperSize._8x11inch, ModPrint.EnumPaperSize._11x8inch
                                    BoxExtension = "~1~0~1"
                            End Select
                            'SO SQUARE BOX:
                            Dim ColOffset As Single = LayoutOffsetX + ColWord(ColIndex2) + PrintGutterLeft
                            Dim ColInset As Single = FontVerseTextHeight * 0.6
                            Dim BoxLine As String = "├Y" & (YPOS_Reset + 4).ToString & "┤├X" & ColOffset.ToString & "┤├ZDrawRectangle§" & Pos(ColIndex2).ToString & "~" & ColInset.ToString & "~" & 27 & "~" & 17 & BoxExtension & "┤"
                            ModRtz.PrintLines(e.Graphics, {BoxLine})
                        End If
                        ' Cell 0 shows the book with blanks for both chapter and verse. Cell 1
                        ' shows the book, right-justifies the chapter number within the 15-unit
                        ' space column, then leaves a blank for the verse.
                        Dim ChapterText = "├X" & (LayoutOffsetX + ColWord(ColIndex2)).ToString & "┤" & Book1
                        Select Case ColIndex2
                            Case 0
                                ChapterText &= "_____ "
                            Case 1
                                ChapterText &= RtzJustify(e.Graphics, HorizontalAlignment.Right, Chap1, LayoutOffsetX + ColPart(ColIndex2), ColSpace(ColIndex2) - ColPart(ColIndex2), "")
                        End Select
                        ChapterText &= ": _____"
                        '29SEP2022:
                        Dim LocatorText = ModSt.WposBeginOrEndRefx(HoldEntrys(I).Locations(RefSpotx).Refx, HoldEntrys(I).Locations)
                        If LocatorText <> "" Then
                            LocatorText = "├X" & ((LayoutOffsetX + ColEnd(ColIndex2)).ToString & "┤") & LocatorText
                        End If
                        EntryLine &= ChapterText & LocatorText
                    Next

                    ' The whole row, with the word, marker, both cells and locators, goes out as a
                    ' single line.
                    ModRtz.PrintLines(e.Graphics, {EntryLine})
                    ' Keeps HoldEntrys(I + 1) inside the array: IMax is its last index.
                    If I < IMax Then
                        ' When the next entry leaves the chapter in which the division ends, the
                        ' message is printed and the row advance grows by 1.5 lines, to 2.5 in
                        ' total.
                        If FenvavoWorkbook_DivisionEndsMessagePrint(e.Graphics, LayoutMarginBounds.Width, HoldEntrys(I).Locations(HoldEntrys(I).Locations.Length - 1).Refx, HoldEntrys(I + 1).Locations(HoldEntrys(I + 1).Locations.Length - 1).Refx) Then
                            YPOS_Reset += 1.5 * FontVerseTextHeight
                        End If
                    End If
                    YPOS_Reset += FontVerseTextHeight

                    ' Remembering the group index means the next entry repeats its heading only
                    ' when the group changes.
                    CurrentChapt(ColIndex) = BreakdownIndex
                    ILast = I
                Next
                ' The next page starts after the last entry printed. A break exits before ILast is
                ' updated, so the entry that didn't fit comes first on the next page.
                IStart = ILast + 1
            End If
            ' The footer goes on every layout column. Footer mode is Permitted only when the
            ' program id is NorvoVex.
            If InResourceParams.FooterFlag Then
                Dim FooterMode As ModListViewExReport.EnumReportsFooter
                If ModCommon.ProgInfo.Id = EnumProgId.NorvoVex Then
                    FooterMode = ModListViewExReport.EnumReportsFooter.Permitted
                Else
                    FooterMode = ModListViewExReport.EnumReportsFooter.Prohibited
                End If
                PrintFooter(e, FooterMode, "", Fontx, PrintArea.Width, e.MarginBounds.Height, True, FillerPageFlag)
            End If
        Next

        'SO LAST PAGE CHECK:
        Select Case True
            ' Once all entries are printed on an odd-numbered page, one more filler page is
            ' requested, which the next call prints blank.
            Case IStart > IMax And ModCommon.IsOdd(PageCount)
                FillerPageFlag = True
                e.HasMorePages = True
        End Select
        ' "FINAL PAGE" is centered starting at the offset left over from the last layout column.
        If Not e.HasMorePages Then
            Dim FinalPageLines As New List(Of String)
            FinalPageLines.Add(vbCrLf)
            FinalPageLines.Add(RtzFontx(Fontx, 20, -1) & RtzJustify(e.Graphics, HorizontalAlignment.Center, "FINAL PAGE", LayoutOffsetX, LayoutMarginBounds.Width))

            ModRtz.PrintLines(e.Graphics, FinalPageLines.ToArray)
        End If
        FontVerseText.Dispose()
        FontVerseExp.Dispose()
    End Sub

    ''' <summary>
    ''' Returns an inline notice only for season 2022, UPCSR, and the chapter whose Maxi is "Mar
    ''' 14". Otherwise it returns an empty string. The notice drops to 0.75 of the size it is given,
    ''' then restores that size at its end so text after it keeps the heading font.
    ''' </summary>
    Private Function FenvavoWorkbook_ChapterHeadingAdd(ByVal ChapterKey As Integer, ByVal Fontx As ModSettings.EnumSettingsFonts, ByVal Fontsize As Single) As String
        Dim Notice As String = String.Empty
        Select Case ModCommon.ModInfo.Season
            Case 2022
                '*OK: TERMINOLOGY NEEDED IF WE HAVE TO INJECT IN THE MIDDLE OF A CHAPTER (UPCSR ONLY):
                'SO MAR 14, LAYER 1: THERE IS ONE WORD IN A LAYER 2 REFERENCE TO BE INCLUDED:
                If ModCommon.ModInfo.Orgcodex = EnumOrgcodex.UPCSR And ModSt.TextData.Chapters(ChapterKey).Maxi = "Mar 14" Then
                    Notice = RtzFontx(Fontx, Fontsize * 0.75, False, True) & "├RtzYOffset5┤ Intermediate Material ends at Mark 14:36. Highlighted references (" & RtzBoxONx(ModRtz.EnumBoxStyle.Square, EnumSettingsColors._NA, EnumSettingsColors.LightGray, EnumSettingsColors.Black, False) & "Mar 14:├BoxOFF┤) are Experienced ONLY verses" & RtzFontx(Fontx, Fontsize)
                End If
        End Select
        Return Notice
    End Function

    ''' <summary>
    ''' The division end is the chapter of the last entry in SubsetDivisionRefs. The centered
    ''' message and a half line print only when ThisRefx is in that chapter and NextRefx is in
    ''' another. In that case it returns True; in all other cases it returns the default False.
    ''' </summary>
    Private Function FenvavoWorkbook_DivisionEndsMessage(ByVal g As Graphics, ByVal Width As Integer, ByVal ThisRefx As Integer, ByVal NextRefx As Integer) As Boolean
        'SO GET LOCATION OF REFX (INTER, EXPER)
        Dim RefxDivisionEnds = ModSt.RefRefx(SubsetDivisionRefs(SubsetDivisionRefs.Count - 1))
        Dim LayerDivisionEnds = ModSt.TextData.Verses(RefxDivisionEnds).ChapterKey
        Dim ThisLayer = ModSt.TextData.Verses(ThisRefx).ChapterKey
        Dim NextLayer = ModSt.TextData.Verses(NextRefx).ChapterKey

        Select Case True
            Case ThisLayer <> NextLayer And ThisLayer = LayerDivisionEnds
                Dim DivisionName As String = String.Empty
                Select Case ModCommon.ModInfo.Orgcodex
                    Case EnumOrgcodex.UPCSR
                        DivisionName = "Intermediate"
                    Case EnumOrgcodex.UPCJR
                        DivisionName = "Beginner"
                End Select
                'SO PRINTING REQ @ LAYER CHG
                Dim Text As String = ""
                Text = RtzFontx(EnumSettingsFonts.Standard, 10, True) & RtzJustify(g, HorizontalAlignment.Center, DivisionName & " Ends at " & SubsetDivisionRefs(SubsetDivisionRefs.Count - 1), LayoutOffsetX, Width)
                ModRtz.PrintLines(g, {Text})
                ModRtz.PrintLines(g, {"├Halfline┤"})
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Applies the same chapter test as FenvavoWorkbook_DivisionEndsMessage, but prints nothing. A
    ''' NextRefx at or above the upper bound of Verses gives False without comparing chapters.
    ''' </summary>
    Private Function FenvavoWorkbook_DivisionEndsMessageNeeded(ByVal ThisRefx As Integer, ByVal NextRefx As Integer) As Boolean
        'SO GET LOCATION OF REFX (INTER, EXPER)
        Dim RefxDivisionEnds = ModSt.RefRefx(SubsetDivisionRefs(SubsetDivisionRefs.Count - 1))
        Dim LayerDivisionEnds = ModSt.TextData.Verses(RefxDivisionEnds).ChapterKey
        Dim ThisLayer = ModSt.TextData.Verses(ThisRefx).ChapterKey
        If NextRefx < ModSt.TextData.Verses.GetUpperBound(0) Then
            Dim NextLayer = ModSt.TextData.Verses(NextRefx).ChapterKey
            If ThisLayer <> NextLayer And ThisLayer = LayerDivisionEnds Then
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' The division name comes from Orgcodex, and the ref named in the text is the last entry of
    ''' SubsetDivisionRefs. The list holds a single centered line.
    ''' </summary>
    Private Function FenvavoWorkbook_DivisionEndsMessageVerbiage(ByVal g As Graphics, ByVal Width As Integer, ByVal ThisRefx As Integer, ByVal NextRefx As Integer) As List(Of String)
        Dim Text As New List(Of String)
        Dim DivisionName As String = String.Empty
        Select Case ModCommon.ModInfo.Orgcodex
            Case ModCommon.EnumOrgcodex.UPCSR
                DivisionName = "Intermediate"
            Case ModCommon.EnumOrgcodex.UPCJR
                DivisionName = "Beginner"
        End Select
        'SO PRINTING REQ @ LAYER CHG
        Dim DivisionEndsText As String = RtzFontx(EnumSettingsFonts.Standard, 10, True) & RtzJustify(g, HorizontalAlignment.Center, DivisionName & " Ends at " & SubsetDivisionRefs(SubsetDivisionRefs.Count - 1), LayoutOffsetX, Width)
        Text.Add(DivisionEndsText)
        Return Text
    End Function

    ''' <summary>
    ''' Prints the message and a spacing half line only when the check passes. True tells the caller
    ''' to move its Y down.
    ''' </summary>
    Private Function FenvavoWorkbook_DivisionEndsMessagePrint(ByVal g As Graphics, ByVal Width As Integer, ByVal ThisRefx As Integer, ByVal NextRefx As Integer) As Boolean
        If FenvavoWorkbook_DivisionEndsMessageNeeded(ThisRefx, NextRefx) Then
            Dim Text As List(Of String) = FenvavoWorkbook_DivisionEndsMessageVerbiage(g, Width, ThisRefx, NextRefx)
            'SO PRINTING REQ @ LAYER CHG
            ModRtz.PrintLines(g, Text.ToArray)
            'SO TO SPACE LAYERS:
            ModRtz.PrintLines(g, {"├Halfline┤"})
            Return True
        End If
    End Function

    ''' <summary>
    ''' When Ref is the last division ref, this returns the division-end wording. Otherwise, when
    ''' Ref is the verse at the last refx of the last breakdown, it returns the end-of-study
    ''' wording. In every other case it returns an empty string. SubsetDivisionRefs and Breakdowns
    ''' must both be non-empty.
    ''' </summary>
    Private Function FenvavoEndOfMaterialMessage(ByVal Ref As String) As String
        Dim Message As String = String.Empty
        Dim LastSubsetRef As String = SubsetDivisionRefs(SubsetDivisionRefs.Count - 1)
        Select Case Ref = LastSubsetRef
            Case True
                Select Case ModCommon.ModInfo.Orgcodex
                    Case EnumOrgcodex.UPCJR
                        Message = "Beginner Verses End Here"
                    Case EnumOrgcodex.UPCSR
                        Message = "Intermediate Verses End Here"
                End Select
            Case Else
                Dim BreakdownLast = ModSt.TextData.Breakdowns(ModSt.TextData.Breakdowns.Length - 1)
                Dim FinalKey = BreakdownLast.Refxs(BreakdownLast.Refxs.Count - 1)
                Select Case Ref = ModSt.TextData.Verses(FinalKey).Ref
                    Case True
                        Select Case ModCommon.ModInfo.Orgcodex
                            Case EnumOrgcodex.UPCJR
                                Message = "End of Junior Study"
                            Case EnumOrgcodex.UPCSR
                                Message = "End of Experienced Study"
                        End Select
                End Select
        End Select
        Return Message
    End Function

    Private Sub Fenvavo_Header(ByVal e As Printing.PrintPageEventArgs, ByVal WidthMax As Integer, ByVal PackageResource As EnumResource, ByVal Resource As Rsc.EnumResource, ByVal Theme As String, ByVal Title As String, ByVal Subtitle As String, ByVal ThirdLine As String, ByVal PageCount As Integer, ByVal LayoutOffsetX As Single)
        'SO FONT SIZE:
        Dim FontSizeTitle As Single = 10
        Dim FontSizeText As Single = 8                                  'SO CANDIDATE FOR ELIMINATION

        'SO ETOILE SUR SEASON NOTE INSERTION:
        'SO FENVAVO IS BOXED WITH TITLE: FIRST LINE OF PAGE

        'SO GET DIV (JR VS SR):
        Dim FenvavoDiv As String = String.Empty
        Select Case ModCommon.ModInfo.Orgcodex
            Case ModCommon.EnumOrgcodex.UPCJR : FenvavoDiv = "JUNIOR"
            Case ModCommon.EnumOrgcodex.UPCSR : FenvavoDiv = "SENIOR"
        End Select

        'SO DCW ATTEMPT:
        Dim PageHeaderText As String = ModCommon.ModInfo.Season.ToString & " ├\ul1┤" & FenvavoDiv & "├\ul0┤ – " & RtzBoxONx(ModRtz.EnumBoxStyle.Square, ModSettings.EnumSettingsColors._NA, EnumSettingsColors.Black, EnumSettingsColors.White, False) & " " & Title.ToUpper & " ├BoxOFF┤ – " & Theme & " – Page " & PageCount.ToString
        Dim PageHeader As New List(Of String)
        PageHeader.Add(RtzFontx(EnumSettingsFonts.Standard, FontSizeTitle, True) & RtzJustify(e.Graphics, HorizontalAlignment.Center, PageHeaderText, LayoutOffsetX, WidthMax))
        'SO SUBTITLE
        If Subtitle <> "" Then
            PageHeader.Add(RtzJustify(e.Graphics, HorizontalAlignment.Center, Subtitle, LayoutOffsetX, WidthMax))
        End If
        If ThirdLine <> "" Then
            PageHeader.Add(RtzJustify(e.Graphics, HorizontalAlignment.Center, ThirdLine, LayoutOffsetX, WidthMax))
        End If
        'SO COPYRIGHT:
        Dim WorkbookFlag = PackageResource = EnumResource.PackageFenvavoWorkBook Or Resource.ToString.ToUpper.Contains("WORKBOOK")
        Select Case Resource
            Case EnumResource.FenvavoStudyScriptures
                '**FOR STUDY SCRIPTURES PERMISSION INSERT
                'SO OVERRIDE FOR STUDY SCRIPTURES DENOTED IN A GENERIC FENVAVO PACKAGE
                If PackageResource = EnumResource.PackageFenvavoWorkBook Then
                    WorkbookFlag = True
                End If
        End Select
        Dim Copyright2 As String = String.Empty
        Select Case WorkbookFlag
            Case True
                Select Case Resource
                    Case EnumResource.FenvavoStudyScriptures
                        Copyright2 = RtzFontx(EnumSettingsFonts.Standard, FontSizeText, True) & "Permission granted to copy this " & ModCommon.Quotes("Study Scriptures") & " section for others. This ONLY applies to this section"
                    Case Else
                        Copyright2 = RtzFontx(EnumSettingsFonts.Standard, FontSizeText, True) & "©" & (ModCommon.ModInfo.Season - 1).ToString & " IxlaVex" & RtzFontx(EnumSettingsFonts.Standard, FontSizeText, False) & " – You may copy for the quizzer that this guide was purchased for. – " & RtzFontx(EnumSettingsFonts.Standard, FontSizeText, True) & "Copying for others is PROHIBITED"
                End Select
            Case Else
                Select Case Resource
                    Case EnumResource.Concordance, EnumResource.Breakdowns, EnumResource.ChapterPrint, EnumResource.SpellCheck
                        Copyright2 = RtzFontx(EnumSettingsFonts.Standard, FontSizeText, True) & "©" & (ModCommon.ModInfo.Season - 1).ToString & " IxlaVex" & RtzFontx(EnumSettingsFonts.Standard, FontSizeText, False) & " – You may copy this material for other members of the same team. – " & RtzFontx(EnumSettingsFonts.Standard, FontSizeText, True) & "Copying for others is PROHIBITED"
                End Select
        End Select
        If Copyright2 <> "" Then
            PageHeader.Add(RtzJustify(e.Graphics, HorizontalAlignment.Center, Copyright2, LayoutOffsetX, WidthMax))
        End If

        PageHeader(0) = "├Y" & TopOfPageY.ToString & "┤" & PageHeader(0)
        ModRtz.PrintLines(e.Graphics, PageHeader.ToArray)

        '30SEP2022:
        Dim HT As Integer
        Using TitleFont As New Font(ModSettings.SettingsFonts(0, EnumSettingsFonts.Arial).Font.Name, FontSizeTitle)
            HT = MeasureHeight("X", TitleFont)
        End Using
        ' PrintY is set to the line count times the height of "X" in the title font, so three
        ' lines at 16 give 48. That figure feeds the space check on the workbook page.
        ModRtz.PrintY = (HT * PageHeader.Count)
    End Sub

    ''' <summary>
    ''' Wraps each section heading line greedily by measured word width in bold Arial, starting a
    ''' fresh output line for each heading line. With WidthMax 300 and words 120, 120 and 80 wide,
    ''' the third word starts a new line because 320 &gt; 300.
    ''' </summary>
    Private Function FenvavoSectionHeadingLinesGet(ByVal SectionId As String, ByVal Fontsize As Single, ByVal WidthMax As Integer) As List(Of String)
        Dim Text As New List(Of String)
        Dim Fontx As New Font(ModSettings.SettingsFonts(0, EnumSettingsFonts.Arial).Font.Name, Fontsize, FontStyle.Bold)
        Dim _Lines As New List(Of String)
        _Lines.AddRange(ModSt.ForceBreakdownModeSectionHeadingsFromId(SectionId, True, False))
        For Each Line As String In _Lines
            Text.Add("")
            'SO MEASURE GUIDED SECTION:
            Dim PosRun As Integer = 0
            Dim ParseValue = ModCommon.ParseGeneric(Line)
            ' Parsed item 0 is skipped. Before, word and after text are measured together, so
            ' punctuation counts toward the width.
            For ColIndex As Integer = 1 To ParseValue.Length - 1
                Dim Entry = ParseValue(ColIndex)
                Dim WordText = Entry.Bef & Entry.Word & Entry.Aft
                Dim Wid As Single = ModCommon.MeasureWidth(WordText, Fontx)                  'SO WIDTH OF LINE
                Select Case True
                    Case PosRun + Wid > WidthMax
                        Text.Add("")
                        PosRun = 0
                End Select
                Text(Text.Count - 1) &= WordText
                PosRun += Wid
            Next
        Next
        Return Text
    End Function

    Private Sub Custom_Init(ByVal TempConfig As EnumVersesFullConfig)
        ' Only the Sits configuration loads entries. Any other value leaves HoldEntrys empty and
        ' IMax 0.
        CustomConfig = CType(TempConfig, EnumCustomConfig)
        '**CODE FOR "CUSTOM" SIGIL PRINTING TEMPLATES
        '**SO HOOK FOR INDIVIDUAL ADJUSTMENTS RATHER THAN EXPANDING PHYLOSOPHY
        Dim Entrys As New List(Of ModSt.StructEntry)
        Select Case CustomConfig
            Case EnumCustomConfig.Sits
                Dim xlApp As New Microsoft.Office.Interop.Excel.Application
                Dim xlWorkBook As Microsoft.Office.Interop.Excel.Workbook

                ' Opens the workbook read-only. Rows are read from column 1 (entry text) and
                ' column 2 (DisplayAlt) until a row has either cell empty.
                xlWorkBook = xlApp.Workbooks.Open(ModCommon.PathProgFiles & "\THMH SITS.xlsx", True, True)
                Dim Row As Integer
                For Each xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet In xlWorkBook.Worksheets
                    Do
                        Row += 1

                        Dim Col1 = ModExcel.ExcelImportCell(xlWorkSheet, Row, 1)
                        Dim Col2 = ModExcel.ExcelImportCell(xlWorkSheet, Row, 2)
                        If Col1 = "" Or Col2 = "" Then
                            Exit For
                        End If
                        Dim Entry As New ModSt.StructEntry
                        Entry.Text = Col1                    'SO CODE ModPrint.sit62 FOR USE
                        Entry.DisplayAlt = Col2              'SO "" TO DOC SITS REFERENCE
                        Entrys.Add(Entry)
                    Loop
                Next
                ' Closes without saving, quits Excel and releases both COM objects, so no Excel
                ' process is left behind by this load.
                CType(xlWorkBook, Microsoft.Office.Interop.Excel._Workbook).Close(SaveChanges:=False)
                xlApp.Quit()

                ModExcel.ExcelReleaseObject(xlApp)
                ModExcel.ExcelReleaseObject(xlWorkBook)
        End Select
        HoldEntrys = Entrys.ToArray
        ' IMax is set to the entry count.
        IMax = HoldEntrys.Length
    End Sub
End Module
