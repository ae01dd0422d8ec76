' Lays out one block of official-list entries on the current print page. It first finds the run of
' entries that belong together, then works out how many rows fit below PrintY, draws the block's
' headings, and prints the rows in columns as strings of inline ├…┤ codes through
' ModRtz.PrintLines. It reads and advances state it shares with the rest of Rsc, such as PrintY,
' TopOfPageY, OfficiallistsConfig and SubsetDivisionRefs. The height reserved for headings before
' the fit test follows the same branches as the headings drawn afterwards, so the two parts must
' change together. The ByRef start index is moved past the entries drawn, so a following call
' starts at the first entry not yet printed.
Partial Module Rsc
    ''' <summary>
    ''' Prints as many entries of one block as fit on the page, starting at IStart, with IMax as an
    ''' exclusive upper bound. The result is True when nothing was drawn because the block may not
    ''' start here, or when the block needs at least all the remaining rows. It is False when the
    ''' block needs fewer rows than remain. IStart is advanced by the number of cells drawn.
    ''' </summary>
    Private Function Officiallists_PrintPage_Format(ByRef g As Graphics, ByRef DocSize As Size, ByRef Entrys As ModSt.StructEntry(), ByRef IStart As Integer, ByVal IMax As Integer, ByVal TopOfPage As Boolean, ByVal ForceContinuePage As Boolean, ByVal NewMain As Boolean, ByVal HasSubHeadings As Boolean, ByVal NewSub As Boolean, ByVal ShrinkageCount As Integer, ByVal XShift As Single) As Boolean
        'Do not change this print format without considering all of the other official lists types
        'Do not change this print format unless you are prepared to rework the entire composition algorithm

        Dim Params As StructOfficiallistsParams = Officiallists_AssignParams(g, DocSize, Entrys(IStart).Listid, ShrinkageCount)
        ' The font exists only to measure one line's height on g at the list's font size, and it
        ' is disposed at once. That height is the unit for every vertical step below.
        Dim Font As New Font(ModSettings.SettingsFonts(0, 0).Font.Name, Params.Fontsize)
        Dim LineHeight As Single = Font.GetHeight(g)
        Font.Dispose()
        Dim MainLines As Integer = 0
        Dim Lines As Integer = 0
        Dim IEnd As Integer
        Dim EntryIndex As Integer
        ' Scans forward to find the block's extent. Example: IStart is 10, entries 10 to 14 share
        ' list, Random value, title and subtitle, and entry 15 has NewSub set, so Lines is 5 and
        ' IEnd is 14. NewSub on the first entry itself does not end the block.
        For EntryIndex = IStart To IMax - 1
            ' The subtitle test applies only with HasSubHeadings, so a list without subheadings
            ' can run across subtitle changes.
            If Entrys(EntryIndex).Listid <> Entrys(IStart).Listid Or Entrys(EntryIndex).Random <> Entrys(IStart).Random Or Entrys(EntryIndex).Title <> Entrys(IStart).Title Or (EntryIndex <> IStart And Entrys(EntryIndex).NewSub) Or (HasSubHeadings AndAlso Entrys(EntryIndex).DisplaySubTitle <> Entrys(IStart).DisplaySubTitle) Then
                Exit For
            End If
            ' MainLines skips FenvavoContinuation rows, so a continued item counts once. It feeds
            ' the AG count shown after the chapter list title.
            If Not Entrys(EntryIndex).FenvavoContinuation Then MainLines += 1
            Lines += 1
        Next
        ' IEnd is the last index of the block, and column cells that map past it stay blank.
        IEnd = IStart + Lines - 1
        ' Left edge of the block. XShift moves every heading and column sideways by the same
        ' amount and is also passed to the header printer.
        Dim L As Single = LayoutOffsetX + XShift
        ' These gap heights are used both in the height reservation and when the headings are
        ' drawn. All three equal one line.
        Dim lineheight0 As Single = LineHeight
        Dim lineheight1 As Single = LineHeight
        Dim lineheight2 As Single = LineHeight
        Dim QuarterLineHeight As Single = LineHeight * 0.25
        Dim ThreeQuarterLineHeight As Single = LineHeight * 0.75
        Dim HeaderHeight As Single = PrintHeaderAlternatingHeight()
        ' The reserved header height is taken as one line height, replacing the value from the
        ' line above.
        HeaderHeight = LineHeight
        Dim SubHeadingHeight As Single = LineHeight
        Dim HeaderFooterHeight As Single
        ' Adds up the height of the headings this call will draw before deciding how many rows
        ' fit. It follows the same branches as the later Select that draws the headings, so a
        ' change to one needs a matching change to the other. Example for ChapterLists starting a
        ' new chapter mid-page with LineHeight 20: lineheight0 20 plus HeaderHeight 20 plus
        ' lineheight2 20 reserves 60.
        Select Case OfficiallistsConfig
            Case EnumOfficialListsConfig.ChapterLists
                If TopOfPage Or NewMain Then
                    If Not TopOfPage And NewMain Then HeaderFooterHeight += lineheight0
                    HeaderFooterHeight += HeaderHeight + lineheight2
                Else
                    ' A chapter continued mid-page only needs the three-quarter-line step that the
                    ' drawing branch takes before its heading box.
                    HeaderFooterHeight += ThreeQuarterLineHeight
                End If
            Case EnumOfficialListsConfig.Lists
                ' A list title is drawn only at the top of a page or at a new main block, and only
                ' when the title is not empty.
                If (TopOfPage Or NewMain) And Entrys(IStart).Title <> "" Then
                    If Not TopOfPage And NewMain Then
                        HeaderFooterHeight += lineheight0
                        HeaderFooterHeight += lineheight2
                    End If
                    ' This matches the drawing step, which advances PrintY by HeaderHeight only at
                    ' the top of a page or when there are no subheadings.
                    If TopOfPage Or Not HasSubHeadings Then HeaderFooterHeight += HeaderHeight
                End If
                ' In a list with subheadings, every block gets a subheading line, preceded by a
                ' one-line gap unless it is at the top of the page.
                If HasSubHeadings Then
                    If Not TopOfPage Then HeaderFooterHeight += lineheight1
                    HeaderFooterHeight += SubHeadingHeight
                End If
        End Select
        Dim FontDeltaY As Integer
        ' A small adjustment to the usable height, set by paper size. Paper sizes not listed here,
        ' such as Stapled, keep 0.
        Select Case InResourceParams.PaperSize
            Case ModPrint.EnumPaperSize.BASIC, ModPrint.EnumPaperSize.BASIC_VIRTUAL
                FontDeltaY = -15
            Case ModPrint.EnumPaperSize.DELUXE, ModPrint.EnumPaperSize.DELUXE_VIRTUAL, ModPrint.EnumPaperSize.Letter
                FontDeltaY = -10
        End Select

        ' At the top of the page the current y is not subtracted, so the whole document height,
        ' less footer and headings, is available.
        Dim PrintBottomY As Single = PrintY
        If PrintY = TopOfPageY Then
            PrintBottomY -= TopOfPageY
        End If
        ' H is the height left for rows. Example: DocSize.Height 1000, PrintFooterHeight 50,
        ' headings 40, PrintY 300 mid-page and FontDeltaY -10 give H = 600. With LineHeight 20,
        ' ItemMax is then 30 rows.
        Dim H As Single = DocSize.Height - PrintFooterHeight - HeaderFooterHeight - PrintBottomY + FontDeltaY
        Dim ItemMax As Integer = CInt(Math.Floor(H / LineHeight))
        ' Rows needed when the block is spread over ColMax columns. The / operator divides as
        ' floating point, so 70 entries in 3 columns give Ceiling(23.33) = 24 rows.
        Dim RowMax As Integer = CInt(Math.Ceiling(Lines / Params.ColMax))
        Dim Shift As Boolean = True
        ' In ChapterLists, a new chapter is not started mid-page unless at least 20 rows remain.
        If OfficiallistsConfig = EnumOfficialListsConfig.ChapterLists And Not TopOfPage And NewMain And ItemMax < 20 Then
            Shift = False
        End If
        ' These early returns draw nothing and leave IStart unchanged. Fewer than 3 free rows
        ' never start a block.
        If Shift = False Or ItemMax < 3 Then
            Return True
        ElseIf Not TopOfPage And Not ForceContinuePage And RowMax > ItemMax Then
            If OfficiallistsConfig <> EnumOfficialListsConfig.ChapterLists Then Return True
            If Not NewMain Then Return True
        End If
        ' From here Shift holds the result. When the block needs at least all the remaining rows,
        ' RowMax is cut to ItemMax, and the columns take only the first RowMax*ColMax entries.
        Shift = False
        If RowMax >= ItemMax Then
            RowMax = ItemMax
            Shift = True
        End If
        ' With one column, the cut is moved back so that a FenvavoSeries is not split across
        ' pages. This happens only when the entry after the cut has the same Listid and belongs to
        ' the same series.
        If Params.ColMax = 1 Then
            'rowmax must be divisible by the wordx number to contain the entire unit on the same column
            Dim L1 As Integer = IStart + RowMax - 1
            ' L1 is the entry in the last row of this page. Example: IStart 40 and RowMax 30 give
            ' L1 69. If entries 66 to 72 all carry series 5, RowMax steps down to 26 and L1
            ' becomes 65, so page output ends at 65 and entry 66 opens the next page.
            If Entrys(L1).FenvavoSeries > 0 Then
                ' Guards the look-ahead at L1 + 1 at the end of the array.
                If L1 < Entrys.GetUpperBound(0) Then
                    Dim series As Integer = Entrys(L1).FenvavoSeries
                    If Entrys(L1).Listid = Entrys(L1 + 1).Listid And Entrys(L1 + 1).FenvavoSeries = series Then
                        ' Each step drops the last row until the row at the cut belongs to a
                        ' different series. The series then starts on the next page. If the
                        ' series fills every row of a new page, the cut stays where it was.
                        Dim RowMaxCut As Integer = RowMax
                        Do
                            RowMax -= 1
                            ' Mid-page, a series that reaches back to IStart leaves RowMax at 0.
                            ' The row loop then draws no entries and IStart is not advanced.
                            If RowMax < 1 Then
                                If TopOfPage Then RowMax = RowMaxCut
                                Exit Do
                            End If
                            L1 = IStart + RowMax - 1
                            If Not Entrys(L1).FenvavoSeries = series Then Exit Do
                        Loop
                    End If
                End If
            End If
        End If
        Dim title As String
        Dim displaysubtitle As String
        Dim text As String
        ' Draws the headings that were reserved for above, moving PrintY by the same named gaps.
        Select Case OfficiallistsConfig
            Case EnumOfficialListsConfig.ChapterLists
                title = ChapterListsTitle()
                displaysubtitle = String.Empty
                ' For AG, chapter lists other than Details show the number of main entries after
                ' the list title, e.g. " (12)". Continuation rows are not counted.
                Select Case ModCommon.ModInfo.Orgcodex
                    Case ModCommon.EnumOrgcodex.AG
                        If Entrys(IStart).Listid <> ModSt.EnumListid.Details Then
                            displaysubtitle = " (" & MainLines.ToString & ")"
                        End If
                End Select
                If TopOfPage Or NewMain Then
                    If Not TopOfPage And NewMain Then PrintY += lineheight0
                    ' The header carries the chapter list title and the full name of the chapter
                    ' that holds the block's first entry.
                    PrintHeaderAlternating(g, title, ModSt.TextData.Chapters(ModSt.TextData.Verses(Entrys(IStart).Locations(0).Refx).ChapterKey).Full, PrintedPageCount, DocSize.Width, XShift, TopOfPage, TopOfPageY, FillerPageFlag, True, False)
                    PrintY += lineheight2
                Else
                    PrintY += ThreeQuarterLineHeight
                End If
                ' The heading line is placed at the left edge and shows the list title in a square
                ' box, then the optional count, then a quarter-line vertical offset before the
                ' rows.
                text = "├X" & L.ToString & "┤" _
                & ModRtz.RtzBoxONx(ModRtz.EnumBoxStyle.Square, EnumSettingsColors.None, EnumSettingsColors.Black, EnumSettingsColors.White, False) _
                & ModRtz.RtzFontx(EnumSettingsFonts.Standard, Params.Fontsize, -1, 0, 0) _
                & ModSt.ListidTitle(Entrys(IStart).Listid, True) _
                & "├BoxOFF┤" _
                & displaysubtitle _
                & "├RtzYOffset" & QuarterLineHeight.ToString & "┤"
                ModRtz.PrintLines(g, {text}, 0)
            Case EnumOfficialListsConfig.Lists
                If (TopOfPage Or NewMain) And Entrys(IStart).Title <> "" Then
                    If Not TopOfPage And NewMain Then PrintY += lineheight0
                    PrintHeaderAlternating(g, Entrys(IStart).Title, "", PrintedPageCount, DocSize.Width, XShift, TopOfPage, TopOfPageY, FillerPageFlag, True, False)
                    ' Advances past the title only where the reservation above counted
                    ' HeaderHeight.
                    If TopOfPage Or Not HasSubHeadings Then PrintY += HeaderHeight
                End If
                If HasSubHeadings Then
                    If Not TopOfPage Then PrintY += lineheight1
                    ' The subheading shows DisplaySubTitle in a box, followed by its count in the
                    ' normal font when the count is positive.
                    Dim Heading As String = Entrys(IStart).DisplaySubTitle
                    Dim cont As String = String.Empty
                    If Entrys(IStart).DisplaySubCount > 0 Then cont = " (" & Entrys(IStart).DisplaySubCount.ToString & ")"
                    text = _
                    "├X" & L.ToString & "┤" _
                    & ModRtz.RtzFontx(EnumSettingsFonts.Standard, Params.Fontsize, -1, 0, 0) _
                    & ModRtz.RtzBoxONx(ModRtz.EnumBoxStyle.Square, EnumSettingsColors.None, EnumSettingsColors.Black, EnumSettingsColors.White, False) _
                    & Heading _
                    & "├BoxOFF┤" _
                    & ModRtz.RtzFontx(EnumSettingsFonts.Standard, Params.Fontsize, 0, 0, 0) _
                    & cont
                    ' A block that is neither a new main block nor a new subheading carries on a
                    ' subheading from an earlier page, so it is marked as continued.
                    If Not NewMain And Not NewSub Then text &= "  (continued)"
                    ModRtz.PrintLines(g, {text}, 0)
                End If
        End Select
        Dim Count As Integer = 0
        ' Each pass prints one row across all columns. Entries fill columns top to bottom, so row
        ' i of column c shows entry c*RowMax + i + IStart.
        For i = 0 To RowMax - 1
            ' The row's y is saved so that the next row starts exactly one line lower, whatever
            ' the drawing calls do to PrintY.
            Dim LineY As Single = PrintY
            Dim divider As String = String.Empty

            'print across the page in the left column first
            Dim formatfontandcolor As String = ModRtz.RtzColorx(EnumSettingsColors.Used0, False) & ModRtz.RtzFontx(EnumSettingsFonts.Standard, Params.Fontsize, 0, 0, 0)
            ' Lines to print below this row. Only the MemoryDots case fills it.
            Dim others As New List(Of String)
            For c = 0 To Params.ColMax - 1
                ' Columns are ColWidth apart and indented by the first entry's
                ' DisplayLeftTitleWidth. Assigning the Single sum to an Integer rounds it.
                Dim colx As Integer = L + c * Params.ColWidth + Entrys(IStart).DisplayLeftTitleWidth
                ' Example: with IStart 100, RowMax 24 and ColMax 3, row 0 shows entries 100, 124
                ' and 148.
                Dim index As Integer = c * RowMax + i + IStart
                ' The last column may be short. With 70 entries (IEnd 169), rows 22 and 23 of the
                ' third column would map to 170 and 171, so they stay empty.
                If index <= IEnd Then
                    formatfontandcolor &= "├X" & colx.ToString & "┤"
                    Dim SectionPrefix As String = String.Empty
                    ' In breakdown mode, references are prefixed with the section id of the
                    ' entry's first verse. The Lists cases below use this prefix.
                    If ForceBreakdownMode Then SectionPrefix = ModSt.TextData.Verses(Entrys(index).Locations(0).Refx)._SectionId & " "
                    ' The layout of each cell depends on the configuration and on the list of the
                    ' block's first entry, not on the list of the cell's own entry.
                    Select Case OfficiallistsConfig
                        Case EnumOfficialListsConfig.ChapterLists
                            Select Case Entrys(IStart).Listid
                                ' DisplayAlt fills the number area, and Text starts after RefWidth
                                ' plus NbrGap.
                                Case ModSt.EnumListid.Details
                                    formatfontandcolor &= ModRtz.RtzFontx(EnumSettingsFonts.Standard, Params.Fontsize, 0, 0, 0)
                                    formatfontandcolor &= Entrys(index).DisplayAlt
                                    formatfontandcolor &= "├X" & (colx + Params.RefWidth + Params.NbrGap).ToString & "┤"
                                    formatfontandcolor &= Entrys(index).Text
                                Case ModSt.EnumListid.Sections
                                    formatfontandcolor &= ModRtz.RtzFontx(EnumSettingsFonts.Standard, Params.FontsizeRef, 0, 0, 0)
                                    ' Drops everything up to and including the first space of
                                    ' DisplayRefs. If there is no space, IndexOf gives -1 and the
                                    ' whole string is kept.
                                    formatfontandcolor &= Entrys(index).DisplayRefs.Substring(Entrys(index).DisplayRefs.IndexOf(" ") + 1)
                                    formatfontandcolor &= "├X" & (colx + Params.RefWidth + Params.NbrGap).ToString & "┤"
                                    ' A width of 999999 leaves the text practically without a
                                    ' width limit.
                                    formatfontandcolor &= OfficialLists_PrintPage_Format_Shrink(g, Entrys(index).Text, Entrys(index).Text, colx + Params.RefWidth + Params.NbrGap, 999999, Params.RefGap, False, False, "", Params.Fontsize, Params.FontsizeRef)
                                Case ModSt.EnumListid.Keywords1, ModSt.EnumListid.Alliterations, ModSt.EnumListid.Possessives, ModSt.EnumListid.BackToBacks
                                    ' Only BackToBacks entries get a keyword-bar highlight string.
                                    ' The others pass an empty string.
                                    Dim hilite_local As String = String.Empty
                                    Select Case Entrys(index).Listid
                                        Case ModSt.EnumListid.BackToBacks
                                            Dim syle As New ModSt.StructHiliteMode
                                            syle.Mode = ModRtz.EnumHiliteMode.Keywords
                                            syle.Style = ModRtz.EnumHiliteStyle.KeywordsBar
                                            hilite_local = ModSt.HiliteFormat(Entrys(index).Text, syle, Nothing, False, Nothing, 0, 0, -1, "") & " "
                                    End Select
                                    ' The verse number is printed only for the first of
                                    ' consecutive array entries that share the same list and verse
                                    ' number. The previous entry may sit at the bottom of the
                                    ' column before, or on the previous page.
                                    Dim PrintVerseNbr As Boolean = True
                                    If index > 0 Then
                                        If Entrys(index).Listid = Entrys(index - 1).Listid And ModSt.TextData.Verses(Entrys(index).Locations(0).Refx).Nbr = ModSt.TextData.Verses(Entrys(index - 1).Locations(0).Refx).Nbr Then
                                            PrintVerseNbr = False
                                        End If
                                    End If
                                    If PrintVerseNbr Then
                                        formatfontandcolor &= ModRtz.RtzFontx(EnumSettingsFonts.Standard, Params.FontsizeRef, 0, 0, 0)
                                        formatfontandcolor &= ModRtz.RtzJustify(g, HorizontalAlignment.Right, ModSt.TextData.Verses(Entrys(index).Locations(0).Refx).Nbr.ToString, colx, Params.NbrWidth, "")
                                    End If
                                    formatfontandcolor &= "├X" & (colx + Params.NbrWidth + Params.NbrGap).ToString & "┤"
                                    formatfontandcolor &= OfficialLists_PrintPage_Format_Shrink(g, Entrys(index).Text, hilite_local, colx + Params.NbrWidth + Params.NbrGap, Params.EntryWidth, Params.RefGap, False, False, "", Params.Fontsize, Params.FontsizeRef)
                                Case ModSt.EnumListid.Keywords, ModSt.EnumListid.Keywords2, ModSt.EnumListid.Keywords3
                                    ' Repeated verse numbers are suppressed exactly as in the case
                                    ' above.
                                    Dim PrintVerseNbr As Boolean = True
                                    If index > 0 Then
                                        If Entrys(index).Listid = Entrys(index - 1).Listid And ModSt.TextData.Verses(Entrys(index).Locations(0).Refx).Nbr = ModSt.TextData.Verses(Entrys(index - 1).Locations(0).Refx).Nbr Then
                                            PrintVerseNbr = False
                                        End If
                                    End If
                                    If PrintVerseNbr Then
                                        formatfontandcolor &= ModRtz.RtzFontx(EnumSettingsFonts.Standard, Params.FontsizeRef, 0, 0, 0)
                                        formatfontandcolor &= ModRtz.RtzJustify(g, HorizontalAlignment.Right, ModSt.TextData.Verses(Entrys(index).Locations(0).Refx).Nbr.ToString, colx, Params.NbrWidth, "")
                                    End If
                                    formatfontandcolor &= "├X" & (colx + Params.NbrWidth + Params.NbrGap).ToString & "┤"
                                    ' Without a TextTag, the text is shrunk with no reference gap,
                                    ' no tag and both flags off. With a TextTag, the tag and
                                    ' RefGap are passed with both flags set.
                                    If Entrys(index).TextTag = "" Then
                                        formatfontandcolor &= OfficialLists_PrintPage_Format_Shrink(g, Entrys(index).Text, "", colx + Params.NbrWidth + Params.NbrGap, Params.EntryWidth, 0, False, False, "", Params.Fontsize, Params.FontsizeRef)
                                    Else
                                        formatfontandcolor &= OfficialLists_PrintPage_Format_Shrink(g, Entrys(index).Text, "", colx + Params.NbrWidth + Params.NbrGap, Params.EntryWidth, Params.RefGap, True, True, Entrys(index).TextTag, Params.Fontsize, Params.FontsizeRef)
                                    End If
                                Case ModSt.EnumListid.Parentheticals, ModSt.EnumListid.Questions, ModSt.EnumListid.Exclamations, ModSt.EnumListid.OldTestaments
                                    ' Only the first row of a series, marked "*", shows its verse
                                    ' number, or a range such as 12-14 when the location ends on
                                    ' another verse. Later rows of the series show text only.
                                    If Entrys(index).FenvavoSeriesStart = "*" Then
                                        formatfontandcolor &= ModRtz.RtzFontx(EnumSettingsFonts.Standard, Params.FontsizeRef, 0, 0, 0)
                                        Dim s As String = ModSt.TextData.Verses(Entrys(index).Locations(0).Refx).Nbr.ToString
                                        If Entrys(index).Locations(0).RefxTo <> Entrys(index).Locations(0).Refx Then
                                            s &= "-" & ModSt.TextData.Verses(Entrys(index).Locations(0).RefxTo).Nbr.ToString
                                        End If
                                        formatfontandcolor &= ModRtz.RtzJustify(g, HorizontalAlignment.Right, s, colx, Params.NbrWidth, "")
                                    End If
                                    formatfontandcolor &= "├X" & (colx + Params.NbrWidth + Params.NbrGap).ToString & "┤"
                                    formatfontandcolor &= OfficialLists_PrintPage_Format_Shrink(g, Entrys(index).Text, Entrys(index).Text, colx + Params.NbrWidth + Params.NbrGap, 999999, Params.RefGap, False, False, "", Params.Fontsize, Params.FontsizeRef)
                                Case Else
                                    ' Repeated labels are blanked. TextDisplay is shown only when
                                    ' the list or the TextDisplay differs from the previous array
                                    ' entry, so a run of equal labels prints once.
                                    Dim lastlistid As ModSt.EnumListid = ModSt.EnumListid.None
                                    Dim laststorelist As String = String.Empty
                                    If index - 1 >= 0 Then
                                        lastlistid = Entrys(index - 1).Listid
                                        laststorelist = Entrys(index - 1).TextDisplay
                                    End If
                                    Dim text1 As String = String.Empty
                                    If Entrys(index).Listid <> lastlistid Or Entrys(index).TextDisplay <> laststorelist Then
                                        text1 = Entrys(index).TextDisplay
                                    End If
                                    formatfontandcolor &= OfficialLists_PrintPage_Format_Shrink(g, text1, "", colx, Params.EntryWidth, Params.RefGap, True, True, Entrys(index).TextTag, Params.Fontsize, Params.FontsizeRef)
                            End Select
                        Case EnumOfficialListsConfig.Lists
                            Select Case Entrys(IStart).Listid
                                Case ModSt.EnumListid.Keywords, ModSt.EnumListid.Keywords1, ModSt.EnumListid.Keywords2, ModSt.EnumListid.Keywords3, ModSt.EnumListid.KeywordsAndPhrases
                                    ' Collects the verse index of each location of the entry. With
                                    ' ReclassifyKeywordsFlag set, duplicates are dropped and
                                    ' first-seen order is kept.
                                    Dim wordxlocations As New List(Of Integer)
                                    If ReclassifyKeywordsFlag Then
                                        For Each locationx In Entrys(index).Locations
                                            If Not wordxlocations.Contains(locationx.Refx) Then wordxlocations.Add(locationx.Refx)
                                        Next
                                    Else
                                        For Each locationx In Entrys(index).Locations
                                            wordxlocations.Add(locationx.Refx)
                                        Next
                                    End If
                                    Dim refx As String = String.Empty
                                    For Each refxx In wordxlocations
                                        ' TORTARIA separates references with "," alone, and every
                                        ' other organisation uses ", ".
                                        If refx <> "" Then
                                            refx &= ","
                                            Select Case ModCommon.ModInfo.Orgcodex
                                                Case ModCommon.EnumOrgcodex.TORTARIA
                                                Case Else
                                                    refx &= " "
                                            End Select
                                        End If
                                        Dim RefText As String = ModSt.RefEdit(ModSt.TextData.Verses(refxx).Ref)
                                        Select Case ModCommon.ModInfo.Orgcodex
                                            Case ModCommon.EnumOrgcodex.FENVAVO, ModCommon.EnumOrgcodex.TORTARIA
                                                ' For FENVAVO and TORTARIA, a reference outside
                                                ' SubsetDivisionRefs is drawn in a gray box.
                                                If Not SubsetDivisionRefs.Contains(ModSt.TextData.Verses(refxx).Ref) Then
                                                    RefText = ModRtz.RtzBoxONx(ModRtz.EnumBoxStyle.Square, EnumSettingsColors.None, EnumSettingsColors.FENVAVO_OutOfRangeGray, EnumSettingsColors.Black, False) _
                                                    & RefText _
                                                    & "├BoxOFF┤"
                                                End If
                                        End Select
                                        ' Each reference is preceded by a font code at
                                        ' FontsizeRef. The joined string is passed to the shrink
                                        ' step as the entry's reference text.
                                        refx &= ModRtz.RtzFontx(EnumSettingsFonts.Standard, Params.FontsizeRef, 0, 0, 0) & RefText
                                    Next
                                    formatfontandcolor &= OfficialLists_PrintPage_Format_Shrink(g, Entrys(index).Text, "", colx, Params.EntryWidth, Params.RefGap, True, True, refx, Params.Fontsize, Params.FontsizeRef)
                                ' Here the verse number is suppressed whenever the previous array
                                ' entry has the same verse number, without checking that it is in
                                ' the same list.
                                Case ModSt.EnumListid.Keywords1Heading, ModSt.EnumListid.KeywordsChapter, ModSt.EnumListid.WordPhrase2, ModSt.EnumListid.WordPhrase3
                                    Dim PrintVerseNbr As Boolean = True
                                    If index > 0 Then
                                        If ModSt.TextData.Verses(Entrys(index).Locations(0).Refx).Nbr = ModSt.TextData.Verses(Entrys(index - 1).Locations(0).Refx).Nbr Then
                                            'multiple entries on the same verse
                                            PrintVerseNbr = False
                                        End If
                                    End If
                                    If PrintVerseNbr Then
                                        formatfontandcolor &= ModRtz.RtzFontx(EnumSettingsFonts.Standard, Params.FontsizeRef, 0, 0, 0)
                                        formatfontandcolor &= ModRtz.RtzJustify(g, HorizontalAlignment.Right, ModSt.TextData.Verses(Entrys(index).Locations(0).Refx).Nbr.ToString, colx, Params.NbrWidth, "")
                                    End If
                                    formatfontandcolor &= "├X" & (colx + Params.NbrWidth + Params.NbrGap).ToString & "┤"
                                    Dim text1 As String = Entrys(index).Text
                                    Select Case Entrys(IStart).Listid
                                        Case ModSt.EnumListid.KeywordsChapter
                                            'highlight unique words
                                            Dim wordx As Integer = ModSt.WordWordx(text1)
                                            If ModSt.TextData.Wordxs(wordx).Occurs = 1 Then text1 = "├\ul1┤" & text1 & "├\ul0┤"
                                    End Select
                                    formatfontandcolor &= OfficialLists_PrintPage_Format_Shrink(g, Entrys(index).Text, text1, colx, Params.EntryWidth, Params.NbrGap, False, False, "", Params.Fontsize, Params.FontsizeRef)
                                Case ModSt.EnumListid.Verse, ModSt.EnumListid.Verse1, ModSt.EnumListid.Verse2, ModSt.EnumListid.VerseMemorySingle, ModSt.EnumListid.VerseMemoryMultiple
                                    Dim s As String = String.Empty
                                    ' A single-verse location prints its edited reference, boxed
                                    ' in gray for FENVAVO and TORTARIA when it is outside
                                    ' SubsetDivisionRefs. A range prints in the Mini style without
                                    ' that check.
                                    If Entrys(index).Locations(0).Refx = Entrys(index).Locations(0).RefxTo Then
                                        s = ModSt.RefEdit(ModSt.TextData.Verses(Entrys(index).Locations(0).Refx).Ref)
                                        Select Case ModCommon.ModInfo.Orgcodex
                                            Case ModCommon.EnumOrgcodex.FENVAVO, ModCommon.EnumOrgcodex.TORTARIA
                                                If Not SubsetDivisionRefs.Contains(ModSt.TextData.Verses(Entrys(index).Locations(0).Refx).Ref) Then
                                                    s = ModRtz.RtzBoxONx(ModRtz.EnumBoxStyle.Square, EnumSettingsColors.None, EnumSettingsColors.FENVAVO_OutOfRangeGray, EnumSettingsColors.Black, False) _
                                                    & s _
                                                    & "├BoxOFF┤"
                                                End If
                                        End Select
                                    Else
                                        s = ModSt.RefxFormat(Entrys(index).Locations(0).Refx, Entrys(index).Locations(0).RefxTo, ModSt.EnumRefStyle.Mini)
                                    End If
                                    formatfontandcolor &= OfficialLists_PrintPage_Format_Shrink(g, Entrys(index).Text, "", colx, Params.EntryWidth, Params.RefGap, True, True, SectionPrefix & s, Params.Fontsize, Params.FontsizeRef)
                                Case ModSt.EnumListid.MemoryDots
                                    ' Only Random value 2 adds content. Other values leave the
                                    ' cell empty, though Count still advances.
                                    Select Case Entrys(index).Random
                                        Case 2
                                            If Entrys(index).Text <> "" Then
                                                ' The left title is right-justified into a
                                                ' DisplayLeftTitleWidth area that ends 5 units left
                                                ' of colx.
                                                If Entrys(index).DisplayLeftTitleWidth > 0 Then formatfontandcolor &= ModRtz.RtzJustify(g, HorizontalAlignment.Right, Entrys(index).DisplayLeftTitle, colx - Entrys(index).DisplayLeftTitleWidth - 5, Entrys(index).DisplayLeftTitleWidth, "")
                                                formatfontandcolor &= "├X" & colx.ToString & "┤"
                                                Dim dotwidth As Single
                                                Dim dotadj As Single
                                                ' The dot width and the divider's vertical
                                                ' adjustment depend on paper size. Other sizes leave
                                                ' both at 0.
                                                Select Case InResourceParams.PaperSize
                                                    Case ModPrint.EnumPaperSize.BASIC, ModPrint.EnumPaperSize.BASIC_VIRTUAL, ModPrint.EnumPaperSize.Stapled
                                                        dotwidth = 13
                                                        dotadj = -3.5
                                                    Case ModPrint.EnumPaperSize.DELUXE, ModPrint.EnumPaperSize.DELUXE_VIRTUAL, ModPrint.EnumPaperSize.Letter
                                                        dotwidth = 17
                                                        dotadj = -3
                                                End Select
                                                ' Text is a comma-separated list of tokens. The
                                                ' first character of each token picks the range
                                                ' filter, and the rest is carried in the MemoryDot
                                                ' code. Example: "&12,|3" gives a Memory-filter code
                                                ' with 12, then a Consec-filter code with 3. Empty
                                                ' tokens are removed, so Substring(0, 1) always
                                                ' finds a character.
                                                For Each line In Entrys(index).Text.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                                                    Dim dotwidth1 As Single = dotwidth
                                                    Dim filter As ModSt.EnumRangeFilter
                                                    Select Case line.Substring(0, 1)
                                                        Case "&"
                                                            filter = ModSt.EnumRangeFilter.Memory
                                                        Case "@"
                                                            filter = ModSt.EnumRangeFilter.Club300
                                                        Case "|"
                                                            filter = ModSt.EnumRangeFilter.Consec
                                                            dotwidth1 *= 2
                                                    End Select
                                                    ' The code carries dotwidth, but x advances by
                                                    ' dotwidth1, which is doubled for Consec tokens.
                                                    formatfontandcolor &= "├ZMemoryDot§" & filter & "~" & dotwidth.ToString & "~0~" & line.Substring(1) & "~┤├RtzXOffset" & dotwidth1.ToString & "┤"
                                                Next
                                                ' When the next entry is a continuation row, the
                                                ' divider is left out so the rows read as one item.
                                                ' Otherwise a thin light-gray divider spanning the
                                                ' page width follows this row.
                                                If index < Entrys.GetUpperBound(0) AndAlso Entrys(index + 1).FenvavoContinuation Then
                                                    'numbers continue on the next line
                                                Else
                                                    divider = "├RtzYOffset" & dotadj.ToString & "┤" _
                                                    & ModRtz.RtzDivider("├ZDividerThin~", EnumSettingsColors.LightGray, L, L + DocSize.Width)
                                                End If
                                            End If
                                            ' After the last array entry, or when the next entry
                                            ' is in another list, the AboutBW verbiage is added
                                            ' below a half line. This happens even when this
                                            ' entry's Text is empty.
                                            If index >= Entrys.GetUpperBound(0) OrElse Entrys(index + 1).Listid <> ModSt.EnumListid.MemoryDots Then
                                                Dim bwentries As List(Of StructVerbiage) = VerbiageGetFromCsv(InResourceParams.Division, String.Empty, EnumResource.StudyText.ToString, "AboutBW", 9, InResourceParams.PaperSize, 1, InResourceParams.ColorFlag)
                                                If bwentries.Count > 0 Then
                                                    others.Add("├Halfline┤")
                                                    For Each entry In bwentries
                                                        ' Only verbiage entries for the current division are
                                                        ' printed, each in italics at the column's x.
                                                        If entry.Division = InResourceParams.Division Then
                                                            others.Add("├X" & colx.ToString & "┤├\i1┤" & entry.Texts(0) & "├\i0┤")
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Case 5
                                            System.Diagnostics.Debugger.Break()
                                    End Select
                                Case ModSt.EnumListid.Ordinals, ModSt.EnumListid.NumbersAll, ModSt.EnumListid.BackToBacks, ModSt.EnumListid.Numbers, ModSt.EnumListid.Alliterations, ModSt.EnumListid.Possessives, ModSt.EnumListid.Consecutive To ModSt.EnumListid.EndTime2
                                    Dim Refx As String = String.Empty
                                    ' The reference is chosen in this order: an occurrence count
                                    ' such as "3 times", then DisplayRefs, then the section prefix
                                    ' and the first verse's reference. In Visual Basic a Nothing
                                    ' string equals "", so a DisplayRefs of Nothing also falls
                                    ' through to the verse reference.
                                    If Entrys(index).Occurs > 0 Then
                                        Refx = Entrys(index).Occurs & " times"
                                    ElseIf Entrys(index).DisplayRefs <> "" Then
                                        Refx = Entrys(index).DisplayRefs
                                    Else
                                        Refx = SectionPrefix & ModSt.TextData.Verses(Entrys(index).Locations(0).Refx).Ref
                                        Select Case ModCommon.ModInfo.Orgcodex
                                            Case ModCommon.EnumOrgcodex.FENVAVO, ModCommon.EnumOrgcodex.TORTARIA
                                                If Not SubsetDivisionRefs.Contains(ModSt.TextData.Verses(Entrys(index).Locations(0).Refx).Ref) Then
                                                    Refx = ModRtz.RtzBoxONx(ModRtz.EnumBoxStyle.Square, EnumSettingsColors.None, EnumSettingsColors.FENVAVO_OutOfRangeGray, EnumSettingsColors.Black, False) _
                                                    & Refx _
                                                    & "├BoxOFF┤"
                                                End If
                                        End Select
                                        Refx = ModRtz.RtzFontx(EnumSettingsFonts.Standard, Params.FontsizeRef, 0, 0, 0) & Refx
                                    End If
                                    ' The label is shown only when TextTag differs from the
                                    ' previous array entry's. Otherwise text1 and hilit1 stay
                                    ' empty and only the reference prints.
                                    Dim laststorelist As String = String.Empty
                                    If index - 1 >= 0 Then laststorelist = Entrys(index - 1).TextTag
                                    Dim text1 As String = String.Empty
                                    Dim hilit1 As String = String.Empty
                                    If Entrys(index).TextTag <> laststorelist Then
                                        text1 = Entrys(index).TextDisplay
                                        Select Case Entrys(index).Listid
                                            Case ModSt.EnumListid.BackToBacks
                                                Dim syle As New ModSt.StructHiliteMode
                                                syle.Mode = ModRtz.EnumHiliteMode.Keywords
                                                syle.Style = ModRtz.EnumHiliteStyle.KeywordsBar
                                                hilit1 = ModSt.HiliteFormat(Entrys(index).TextDisplay, syle, Nothing, False, Nothing, 0, 0, -1, "") & " "
                                            Case Else
                                                hilit1 = Entrys(index).TextDisplay
                                        End Select
                                    End If
                                    ' A DisplayRefs that starts with a space turns off the RefxEnd
                                    ' flag passed to the shrink step.
                                    Dim RefxBeg As Boolean = True
                                    Dim RefxEnd As Boolean = True
                                    If Entrys(index).DisplayRefs IsNot Nothing Then
                                        If Entrys(index).DisplayRefs.StartsWith(" ") Then
                                            RefxEnd = False
                                        End If
                                    End If
                                    formatfontandcolor &= OfficialLists_PrintPage_Format_Shrink(g, text1, hilit1, colx, Params.EntryWidth, Params.RefGap, RefxEnd, RefxBeg, Refx, Params.Fontsize, Params.FontsizeRef)
                                Case ModSt.EnumListid.WordWithinWord, ModSt.EnumListid.WordsOneLetterDifferent, ModSt.EnumListid.Anagrams
                                    Dim refx As String = String.Empty
                                    ' The first word is printed only when WordxKey differs from
                                    ' the previous entry's. The paired word always prints in a
                                    ' second area, EntryWidth plus RefGap to the right.
                                    If index = 0 Or (index > 0 AndAlso Entrys(index).WordxKey <> Entrys(index - 1).WordxKey) Then
                                        refx = ModSt.TextData.Wordxs(Entrys(index).WordxKey).Word.Trim & " "
                                    End If
                                    formatfontandcolor &= OfficialLists_PrintPage_Format_Shrink(g, refx, "", colx, Params.EntryWidth, Params.RefGap, True, True, "", Params.Fontsize, Params.FontsizeRef)
                                    refx = " " & ModSt.TextData.Wordxs(Entrys(index).XWordxKey).Word.Trim
                                    formatfontandcolor &= OfficialLists_PrintPage_Format_Shrink(g, refx, "", colx + Params.EntryWidth + Params.RefGap, Params.EntryWidth, 0, False, False, "", Params.Fontsize, Params.FontsizeRef)
                                Case ModSt.EnumListid.Parentheticals, ModSt.EnumListid.Exclamations, ModSt.EnumListid.Questions, ModSt.EnumListid.OldTestaments
                                    Dim refx As String = String.Empty
                                    ' A series start shows its reference range, followed by a
                                    ' dot-leader code up to colx + RefWidth. The text always
                                    ' starts at that position, with a leading space.
                                    If Entrys(index).FenvavoSeriesStart = "*" Then
                                        refx = SectionPrefix & ModSt.RefEdit(ModSt.RefxFormat(Entrys(index).Locations(0).Refx, Entrys(index).Locations(0).RefxTo, ModSt.EnumRefStyle.Mini))
                                        Select Case ModCommon.ModInfo.Orgcodex
                                            Case ModCommon.EnumOrgcodex.FENVAVO, ModCommon.EnumOrgcodex.TORTARIA
                                                If Not SubsetDivisionRefs.Contains(ModSt.TextData.Verses(Entrys(index).Locations(0).Refx).Ref) Then
                                                    refx = ModRtz.RtzBoxONx(ModRtz.EnumBoxStyle.Square, EnumSettingsColors.None, EnumSettingsColors.FENVAVO_OutOfRangeGray, EnumSettingsColors.Black, False) _
                                                    & refx _
                                                    & "├BoxOFF┤"
                                                End If
                                        End Select
                                        formatfontandcolor &= ModRtz.RtzFontx(EnumSettingsFonts.Standard, Params.FontsizeRef, 0, 0, 0) _
                                        & refx _
                                        & "├RtzDots" & (colx + Params.RefWidth).ToString & "┤"
                                    End If
                                    formatfontandcolor &= "├X" & (colx + Params.RefWidth).ToString & "┤"
                                    formatfontandcolor &= ModRtz.RtzFontx(EnumSettingsFonts.Standard, Params.Fontsize, 0, 0, 0)
                                    formatfontandcolor &= " " & Entrys(index).Text.Trim
                            End Select
                    End Select
                    Count += 1
                End If
            Next
            ' All columns of the row go out in one string through a single PrintLines call.
            ModRtz.PrintLines(g, {formatfontandcolor}, 0)
            ' Fixes the next row one line below this row.
            PrintY = LineY + LineHeight
            ' The divider and any extra lines are drawn after the row's position is fixed, so they
            ' fall below it.
            If divider <> "" Then
                ModRtz.PrintLines(g, {divider}, 0)
            End If
            If others.Count > 0 Then
                For Each other In others
                    ModRtz.PrintLines(g, {other}, 0)
                Next
            End If
        Next
        ' IStart moves past the cells drawn, which is at most RowMax*ColMax and never past IEnd.
        IStart += Count
        Lines -= Count
        Return Shift
    End Function


End Module
