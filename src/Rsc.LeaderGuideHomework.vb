' Draws the leader-guide and homework print pages into a GDI+ Graphics. Homework_Init loads the
' units and sets IStart and IMax. The print loop then calls Homework_PrintPage once per page, and
' it reads and advances IStart. That method picks the unit at IStart and repeats the same content
' for each layout column. It draws the title and rapid-fire parts, then either a memory-verse
' block on even pages or the score chart on odd pages. The other routines draw the practice
' worksheet, score log, reward zone and decorative shapes. All of them share the module-level
' print position (PrintY, PrintMarginTop/Left, LayoutOffsetX/Y) and advance downward by the
' heights that ClusterDraw returns.
Partial Module Rsc
    ''' <summary>
    ''' Prints a block heading, then a nine-column header row, then two sessions of four rows each,
    ''' where players' scores are circled. Column positions are taken from the header row so every
    ''' later row lines up with it.
    ''' </summary>
    Private Sub LeaderGuide_PrintPage_DrawWorksheet(ByVal g As System.Drawing.Graphics, ByVal ResolutionFactor As Single, ByVal DocSize As Drawing.Size, ByVal Xstart As Integer, ByVal Ystart As Integer, ByVal Pagex As Integer)
        ' Xstart is ByVal, so scaling it here does not affect the caller. Because it is an
        ' Integer, the scaled value is rounded back to a whole number.
        Xstart = Xstart * ResolutionFactor
        Dim BlockHead As String = "BBB WORKSHEET FOR PRACTICE – Block "
        Dim HeadN As String = BlockHead & LeaderGuideWorksheet(Pagex).Blockx.ToString & ""
        Dim HeadX As Single = Xstart + 10
        ' The string carries a "├Y…┤" position marker, a font code and the heading centred across
        ' the width left after Xstart and a 20-unit right margin; PrintLines interprets these
        ' codes.
        Dim HeadY As String = "├Y" & Ystart.ToString & "┤" & RtzFontx(EnumSettingsFonts.Standard, 12, -1, 0, 0) & RtzJustify(g, Windows.Forms.HorizontalAlignment.Center, HeadN, HeadX, DocSize.Width - Xstart - 20, "")
        Dim VerseList As List(Of String) = New List(Of String)
        VerseList.Add(HeadY)
        VerseList.Add("├Halfline┤")
        PrintLines(g, VerseList.ToArray, 0)

        ' PrintY is read only after the heading has been printed, so the grid starts relative to
        ' wherever printing stands at this point, pulled up by 5.
        Dim TopY As Single = PrintMarginTop + PrintY - 5
        Dim y As Single

        'DRAWING LOOP
        Dim RuledLineWidth As Integer = 1 * ResolutionFactor
        ' MyFontHead supplies both the font and the height of the vertical "Session" labels drawn
        ' later.
        Dim MyFontHead As Font = New Font(ModSettings.SettingsFonts(0, ModSettings.EnumSettingsFonts.SelectAKey_TEXT).Font.Name, 15, System.Drawing.FontStyle.Bold)
        Dim GridHeight As Single = 12
        Dim Gridy As Single = 8
        Dim Cluster As ModRtz.StructCluster
        Dim Cell As ModRtz.StructCell
        Dim x1 As Integer
        Dim GridBounds(1) As Integer
        Dim Y1 As Integer
        Dim Heightx As Single
        x1 = Xstart
        ' Visual Basic ignores case in names, so Y here is the same variable as y declared above.
        Y = TopY
        Cluster = ModRtz.ClusterInit()
        Cluster.Y = Y
        Cluster.FontBody = New Font(SettingsFonts(0, 0).Font.Name, GridHeight)
        Cluster.HeightFactor = 0.65
        ' Y1 is computed once from TopY. The banner for both sessions is drawn at Y1 + 1, inside
        ' the header row, where the blank first line of the segment headings leaves room for it.
        Y1 = TopY + (1 / 4) * ResolutionFactor
        ' Column widths with ResolutionFactor 1 are 90, then 80 five times, then 68 three times,
        ' and each width is followed by a 1-unit rule. Column 1 therefore starts at Xstart+91 and
        ' column 5 ends at Xstart+495.
        For ColX As Integer = 0 To 8
            Cell = ModRtz.CellInit()
            Cell.X = x1
            Cell.Width = 80 * ResolutionFactor
            Cell.BorderWidth = 1
            Select Case ColX
                Case 0
                    Cell.Body.Text = "Enter" & vbLf & "Player's" & vbLf & "Names"
                    Cell.Width = 90 * ResolutionFactor
                Case 1
                    Cell.Body.Text = vbLf & "First" & vbLf & "Segment"
                    ' GridBounds(0) is the inner left edge of the first segment column, for
                    ' example Xstart+92 with factor 1.
                    GridBounds(0) = Cell.X + 1
                Case 2
                    Cell.Body.Text = vbLf & "Second" & vbLf & "Segment"
                Case 3
                    Cell.Body.Text = vbLf & "Third" & vbLf & "Segment"
                Case 4
                    Cell.Body.Text = vbLf & "Fourth" & vbLf & "Segment"
                Case 5
                    Cell.Body.Text = vbLf & "Fifth" & vbLf & "Segment"
                    ' GridBounds(1) is the inner right edge of the fifth segment column, for
                    ' example Xstart+415+80-1 = Xstart+494 with factor 1. The banner width is then
                    ' 494-92 = 402.
                    GridBounds(1) = Cell.X + Cell.Width - 1
                Case 6
                    Cell.Body.Text = "Homework" & vbLf & "up to 150" & vbLf & "per week"
                    Cell.Width = 68 * ResolutionFactor
                Case 7
                    Cell.Body.Text = "Mem. Verses" & vbLf & "(25 each) up to" & vbLf & "125 per week"
                    Cell.Width = 68 * ResolutionFactor
                Case 8
                    Cell.Body.Text = "Total BBB" & vbLf & "Bucks Earned" & vbLf & "for Week"
                    Cell.Width = 68 * ResolutionFactor
            End Select
            Cluster.Cells.Add(Cell)
            x1 += Cell.Width + RuledLineWidth
        Next
        ' ClusterDraw returns the height it drew, and that height moves Y down below the header
        ' row.
        Heightx = ClusterDraw(g, Cluster)
        Y += Heightx

        'CIRCLE BBB BUCKS EARNED PER PLAYER FOR EACH UNIT (MIN 25, MAX 50)
        For SessionX As Integer = LeaderGuideWorksheet(Pagex).Sessionx To LeaderGuideWorksheet(Pagex).Sessionx + 1
            ' The 8-unit gap is added only before the second session, so the first session sits
            ' directly under the header row.
            If SessionX > LeaderGuideWorksheet(Pagex).Sessionx Then Y += 8 * ResolutionFactor
            Dim SessionHeight As Single = MyFontHead.Height
            Dim SessionGapFromTopOfTheBox As Single = 5 * ResolutionFactor
            ' The label is placed to the left of the grid, one scaled label height plus the gap
            ' away. For example, a height of 24 with factor 1 puts it at Xstart-29.
            Dim SessionLeft As Integer = Xstart - (SessionHeight * ResolutionFactor) - SessionGapFromTopOfTheBox
            Dim SessionTop As Integer = Y
            DrawTextVertical(g, Color.Black, SettingsColors(0, ModSettings.EnumSettingsColors.LeaderGuideBackground).Color, MyFontHead, EnumAlign.Left, "Session " & SessionX.ToString, DocSize, SessionLeft, SessionTop, SessionHeight)
            Dim S As String = "CIRCLE BBB BUCKS EARNED PER PLAYER FOR EACH UNIT (MIN 25, MAX 50)"
            Dim Font As Font = New Font("Arial", 8, System.Drawing.FontStyle.Bold)
            Dim MaxWidth As Single = GridBounds(1) - GridBounds(0)
            Dim MaxHeight As Single = (Font.Height * 0.95) * ResolutionFactor
            Dim SolidBrush As New SolidBrush(System.Drawing.Color.White)
            ' The white fill hides whatever lies under the banner before the centred caption is
            ' written over it.
            g.FillRectangle(SolidBrush, GridBounds(0), Y1 + 1, MaxWidth, MaxHeight)
            ModListViewExReport.ReportsCell(g, S, GridBounds(0), Y1 + 1, MaxWidth, MaxHeight, Font, HorizontalAlignment.Center, False, True, False, System.Drawing.Color.White, System.Drawing.Color.Black, 0)
            ' The brush and font are created on each pass of the session loop, so they are
            ' disposed on each pass as well.
            SolidBrush.Dispose()
            Font.Dispose()
            Dim SessionCluster As ModRtz.StructCluster = ModRtz.ClusterInit()
            SessionCluster.FontBody = New Font(ModSettings.SettingsFonts(0, 0).Font.Name, Gridy)
            SessionCluster.HeightFactor = 1.85
            For RowX As Integer = 1 To 4
                SessionCluster.Y = Y
                For ColX As Integer = 0 To 8
                    Cell = ModRtz.CellInit()
                    ' Each row copies X and Width from the matching header cell, so every row
                    ' lines up with the header columns.
                    Cell.X = Cluster.Cells(ColX).X
                    Cell.Width = Cluster.Cells(ColX).Width
                    Cell.BorderWidth = 1
                    Cell.SplitLineVert = True
                    Select Case ColX
                        Case 1 To 5
                            ' The segment columns show the values 25 to 50 in steps of 5, twice
                            ' per cell, which matches the MIN 25 / MAX 50 caption; SplitLineVert
                            ' is set on these cells.
                            Cell.Body.Text = "25 30 35 40 45 50" & vbLf & "25 30 35 40 45 50"
                        Case Else
                            ' The other columns get a lone line feed, so they are blank but still
                            ' take the row's height.
                            Cell.Body.Text = vbLf
                    End Select
                    SessionCluster.Cells.Add(Cell)
                Next
                ' After each of the four rows, Y advances by the drawn height plus 3 units of
                ' spacing.
                Heightx = ClusterDraw(g, SessionCluster)
                Y += Heightx + 3
            Next
        Next
    End Sub
    Private Sub Homework_Init(ByVal TempConfig As EnumRapidFireConfig)
        ' The unit list is cleared before loading, so calling this more than once does not
        ' duplicate units.
        LeaderGuideUnits.Clear()
        LeaderGuide_Init_Units(EnumResource.LeaderGuide)
        ' IMax is the last valid index; with no units loaded it is -1.
        IMax = LeaderGuideUnits.Count - 1
        IStart = 0
    End Sub
    Private Sub Homework_PrintPage(ByVal e As Printing.PrintPageEventArgs)
        Dim CurrentUnit As StructUnit
        Dim Scale As Single
        Dim BasePrintY As Single
        ' The usable height excludes TopOfPageY, the space reserved at the top of the page.
        Dim DocSize As Drawing.Size = New Drawing.Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height - ModCommon.TopOfPageY)
        Scale = CalcScale(InResourceParams.PaperSize)
        ' FillerPageFlag is only ever set here, never cleared. It is set once IStart has passed
        ' the last unit and the program id matches; a filler page then skips all drawing in
        ' configuration 1.
        If IStart > IMax And ModCommon.ProgInfo.Id = EnumProgId.Pririlor Then FillerPageFlag = True
        ModRtz.PrintGutterLeft = CalcGutter(PageCount)
        ' The unit is chosen once per page, before the column loop, so every layout column prints
        ' the same unit.
        CurrentUnit = LeaderGuideUnits(IStart)
        BasePrintY = ModRtz.PrintY
        ' Each layout column repeats the same page content. Every column restarts at the Y
        ' position saved in BasePrintY, offset by LayoutOffsetY.
        For ColX As Integer = 0 To LayoutColMax - 1
            ModRtz.PrintY = (LayoutOffsetY) + BasePrintY
            ' Each column is shifted by an equal share of the page width. For example, with 2
            ' columns and a width of 1100, the columns start at 0 and 550.
            LayoutOffsetX = ((ColX * PdocLocal.DefaultPageSettings.Bounds.Width) / LayoutColMax)
            ' Only configuration 1 draws anything; configuration 0 leaves the page blank apart
            ' from what follows the loop.
            Select Case CurrentConfig
                Case 0
                Case 1
                    Dim HeadLeft As String = String.Empty
                    If FillerPageFlag Then

                    Else
                        ModCommon.UpdateProgress(True, IStart, IMax, "")
                        PrintHeaderAlternating(e.Graphics, ResourceDescrip(EnumResource.Homework), HeadLeft, PrintedPageCount, DocSize.Width, 0, True, ModCommon.TopOfPageY, FillerPageFlag, True, False)

                        Dim Partx As Integer
                        Dim Gutterx As Integer
                        Dim TitleX As Integer
                        ' Page parity picks both the unit part (Partx 0 or 1) and the side the
                        ' title is drawn on. It must match the parity test at 212, or a unit's
                        ' parts would split across units.
                        If IsEven(PageCount) Then
                            Partx = 0
                            Gutterx = 40
                            TitleX = LayoutOffsetX + 15
                        Else
                            Partx = 1
                            Gutterx = 25
                            ' On odd pages the title is placed past the right edge of the document
                            ' area, 30 units beyond DocSize.Width.
                            TitleX = LayoutOffsetX + DocSize.Width + 30
                        End If
                        Dim TitleY As Integer = LayoutOffsetY + 25

                        DrawGameTitleLeft(e.Graphics, DocSize, EnumResource.Homework, CurrentUnit, TitleX, TitleY)

                        'GAME
                        Dim RapidFireX As Single = LayoutOffsetX + Gutterx
                        Dim RapidFireWidth As Single = DocSize.Width - ModRtz.PrintMarginLeft - 10
                        Dim RapidFireY As Single = LayoutOffsetY + 15
                        ' A limit of 600 makes DrawRapidFire shrink its text until the parsed
                        ' lines fit this height.
                        Dim RapidFireMaxHeight As Single = 600
                        Dim RapidFireHeight As Single = 0
                        LeaderGuide_PrintPage_DrawRapidFire(e.Graphics, EnumResource.Homework, EnumRapidFireConfig.UpToAndThru, DocSize, Scale, CurrentUnit.Parts(Partx), "RAPID FIRE", RapidFireX, RapidFireWidth, RapidFireY, RapidFireMaxHeight, RapidFireHeight)

                        'VERSE MEMORY
                        Dim VerseMemoryY As Single = LayoutOffsetY + DocSize.Height - 100
                        If IsEven(PageCount) Then
                            Dim MemoryFontHeading As Single = 12
                            Dim MemoryBoxX As Single = LayoutOffsetX + 50
                            ' Since MemoryBoxX already includes LayoutOffsetX, the width comes out
                            ' as DocSize.Width - 60 in any column. For example, a width of 700
                            ' gives 640.
                            Dim MemoryBoxWidth As Single = LayoutOffsetX + (DocSize.Width) - MemoryBoxX - 10
                            Dim MemoryBoxY As Single = VerseMemoryY
                            Dim MemoryBoxHeight As Single
                            Dim VerseList2 As List(Of String) = New List(Of String)
                            VerseList2.Add(ModSt.TextData.Verses(CurrentUnit.MemoryRefx).Text)
                            LeaderGuide_PrintPage_DrawBlock(e.Graphics, "VERSE" & vbCrLf & "MEMORY", "#" & CurrentUnit.Memoryx & " — " & ModSt.RefxFormat(CurrentUnit.MemoryRefx, 0, EnumRefStyle.Full), VerseList2, False, MemoryFontHeading, True, MemoryBoxX, MemoryBoxWidth, MemoryBoxY, 75, 75, True, MemoryBoxHeight)
                        Else
                            Dim ScoreX As Single = LayoutOffsetX + ModRtz.PrintGutterLeft
                            Dim ScoreY As Single = VerseMemoryY
                            Homework_PrintPage_DrawScoreChart(e.Graphics, CurrentUnit, ScoreX, ScoreY)
                        End If
                    End If
            End Select
        Next

        ' IStart moves on only after an odd page. An even page followed by an odd one therefore
        ' prints parts 0 and 1 of the same unit before the next unit starts.
        If IsOdd(PageCount) Then IStart += 1
        ' More pages are requested while IStart still indexes a unit, so the last unit's odd page
        ' ends the print job.
        If IStart <= IMax Then
            e.HasMorePages = True
        Else
            e.HasMorePages = False
        End If

        'SAMPLE FLAG, RESET PRIVATE MESSAGES
        SampleCheck(e, PageCount, 1)
    End Sub
    ''' <summary>
    ''' Draws three "5 MINUTES" check columns with a light-gray "X" row beneath them. It then adds a
    ''' text cell to their right and a blank box below that text for the parents' daily total.
    ''' </summary>
    Private Sub Homework_PrintPage_DrawScoreChart(ByVal g As System.Drawing.Graphics, ByVal Unit As StructUnit, ByVal Xstart As Single, ByVal Ystart As Single)
        Dim HeadingFontSize As Single = 14
        Dim TextFontSize As Single = 12
        ' HeadingSize (20) is used for the "X" row and the entry box, while HeadingFontSize (14)
        ' is used for the cell headings of the first row.
        Dim HeadingSize As Single = 20
        Dim TextSize As Single = 12
        Dim HeadingFont As Font = New Font(SettingsFonts(0, EnumSettingsFonts.Standard).Font.Name, HeadingSize)
        Dim TextFont As Font = New Font(SettingsFonts(0, EnumSettingsFonts.Standard).Font.Name, TextSize)
        'HEADING
        Dim BoxesX As Single = PrintMarginLeft + Xstart
        Dim BoxesY As Single = PrintMarginTop + Ystart
        Dim BoxWidth As Single = 112
        Dim BoxLineWidth As Integer = 4
        Dim TextX As Single = PrintMarginLeft + Xstart
        ' TextY keeps the original top, so the explanatory text lines up with the top of the first
        ' row rather than with the "X" row.
        Dim TextY As Single = BoxesY

        Dim MyCluster As StructCluster = ModRtz.ClusterInit()
        Dim MyCell As StructCell
        Dim ClusterSize As Single
        MyCluster.Y = BoxesY
        MyCluster.FontHeading = New Font(SettingsFonts(0, EnumSettingsFonts.Standard).Font.Name, HeadingFontSize)
        MyCluster.FontBody = New Font(SettingsFonts(0, EnumSettingsFonts.Standard).Font.Name, TextFontSize)
        MyCluster.HeightFactor = 0.65
        'CHECKBOXES
        For ColX As Integer = 0 To 2
            MyCell = ModRtz.CellInit()
            MyCell.X = BoxesX
            MyCell.Width = BoxWidth
            MyCell.BorderWidth = 0.5
            MyCell.Heading.Backcolor = ModSettings.SettingsColors(0, ModSettings.EnumSettingsColors.LeaderGuideBackground).Color
            MyCell.Heading.Forecolor = System.Drawing.Color.Black
            MyCell.Heading.Text = "5 MINUTES"
            Select Case ColX
                Case 0
                    MyCell.Body.Text = "Today's Segment Verses"
                Case 1
                    MyCell.Body.Text = "Review Verses"
                Case 2
                    MyCell.Body.Text = "Memory Verses"
            End Select
            MyCluster.Cells.Add(MyCell)
            BoxesX += BoxWidth + BoxLineWidth
            ' TextX moves in step with the boxes, so after three columns it sits 3 × (112 + 4) =
            ' 348 units to the right, beside the last box.
            TextX += BoxWidth + BoxLineWidth
        Next
        'PRINT
        ClusterSize = ModRtz.ClusterDraw(g, MyCluster)
        'TEXT
        BoxesY += ClusterSize
        Dim CheckClusterAll As StructCluster = ModRtz.ClusterInit()
        CheckClusterAll.Y = BoxesY
        CheckClusterAll.FontBody = HeadingFont
        CheckClusterAll.HeightFactor = 0.65
        'CHECKBOXES
        For ColX As Integer = 0 To 2
            MyCell = ModRtz.CellInit()
            MyCell.X = MyCluster.Cells(ColX).X
            MyCell.Width = MyCluster.Cells(ColX).Width
            MyCell.BorderWidth = 0.5
            MyCell.Body.Text = "X"
            MyCell.Body.LightGray = True
            CheckClusterAll.Cells.Add(MyCell)
        Next
        'PRINT
        ModRtz.ClusterDraw(g, CheckClusterAll)

        Dim TextCluster As StructCluster = ModRtz.ClusterInit()
        TextCluster.Y = TextY
        TextCluster.FontBody = TextFont
        TextCluster.TotalHeightBody = ClusterSize
        Dim TextCell As StructCell = ModRtz.CellInit()
        TextCell.X = TextX
        ' The text cell takes its width from the first check cell, so it matches the box width of
        ' 112.
        TextCell.Width = CheckClusterAll.Cells(0).Width
        TextCell.BorderWidth = 0.5
        TextCell.Body.Text = "Each box checked is worth" & vbLf & "10 BBB Bucks. Parents" & vbLf & "enter total for day below:"
        TextCluster.Cells.Add(TextCell)
        ' ClusterSize is reused here and now holds the text cell's drawn height, which places the
        ' entry box directly under the text.
        ClusterSize = ModRtz.ClusterDraw(g, TextCluster)
        'CHECKBOXES - ENTER DAILY TOTAL OF BBB BUCKS
        MyCluster = ModRtz.ClusterInit()
        MyCluster.Y = TextY + ClusterSize
        MyCluster.FontBody = HeadingFont
        MyCluster.HeightFactor = 0.65
        MyCell = ModRtz.CellInit()
        MyCell.X = TextX
        MyCell.Width = CheckClusterAll.Cells(0).Width
        MyCell.Body.Text = " "
        MyCell.BorderWidth = 0.5
        MyCluster.Cells.Add(MyCell)
        ModRtz.ClusterDraw(g, MyCluster)
    End Sub
    ''' <summary>
    ''' Wraps Verbiage to Width and then draws it inside a "READ THE WORD" bubble. BubbleHeight is
    ''' returned by reference from the bubble routine.
    ''' </summary>
    Private Sub LeaderGuide_PrintPage_DrawReadTheText(ByVal g As System.Drawing.Graphics, ByVal Verbiage As String, ByVal Xstart As Single, ByVal Width As Single, ByVal Ystart As Single, ByRef BubbleHeight As Single)
        Dim Font As Font = New Drawing.Font(ModSettings.SettingsFonts(0, EnumSettingsFonts.ReadTheWordBubble).Font.Name, 9)
        ' The height of one line is measured on "X" and multiplied by the number of lines. For
        ' example, 6 lines at 14 units each give a bubble body of 84.
        Dim LineHeight As Single = ModCommon.MeasureTextHeight(g, "X", Font)

        ' Colour and font codes are placed in front of the text, so the parsed lines come out in
        ' TimesNewRoman at the bubble font's size.
        Dim RtzText As String = "" & ModRtz.RtzColorx(EnumSettingsColors.Used0, False) & ModRtz.RtzFontx(EnumSettingsFonts.TimesNewRoman, Font.Size, 0, 0, 0) & Verbiage
        Dim VerseLines() As String
        VerseLines = ModRtz.RtzParse(g, True, RtzText, Width, 0, 0, False, False)
        ' Each line is given an "├X…┤" marker with the bubble's left position.
        ModRtz.RtzLinesPrefix(VerseLines, "├X" & Xstart.ToString & "┤")
        Dim BubbleHeightTemp As Single = VerseLines.Length * LineHeight

        LeaderGuide_PrintPage_DrawBubble(g, "", "READ THE WORD", VerseLines, Xstart, Width, Ystart, BubbleHeightTemp, EnumSettingsColors.White, EnumSettingsColors.LeaderGuideBorder, BubbleHeight)
    End Sub
    ''' <summary>
    ''' Prints a titled heading with the part's reference range, then parses the part's rapid-fire
    ''' lines and draws them in a bubble labelled with the part letter. ActualHeight is returned as
    ''' the distance PrintY has moved from Ystart.
    ''' </summary>
    Private Sub LeaderGuide_PrintPage_DrawRapidFire(ByVal g As System.Drawing.Graphics, ByVal Resource As EnumResource, ByVal TempRapidFireConfig As EnumRapidFireConfig, ByVal DocSize As Drawing.Size, ByVal Scale As Single, ByVal Part As StructUnitPart, ByVal Title As String, ByVal Xstart As Single, ByVal Width As Single, ByVal Ystart As Single, ByVal MaxHeight As Single, ByRef ActualHeight As Single)
        ' DocSize2 keeps the page height but narrows the width to the bubble, so lines wrap at
        ' Width.
        Dim DocSize2 As Drawing.Size = New Drawing.Size(Width, DocSize.Height)
        Dim BodyFontx As EnumSettingsFonts = EnumSettingsFonts.Standard
        Dim FontSize As Single = 9
        Dim Font As Font = New Font(ModSettings.SettingsFonts(0, BodyFontx).Font.Name, FontSize)
        Dim HeadingMarginY As Single = 7
        Dim HeadingStyle As EnumSettingsFonts = EnumSettingsFonts.ArialBlack
        Dim HeadingFontSize As Single = 15
        'BODY Y
        Dim Y As Single = Ystart
        Dim HeadingHeight As Single
        Dim RefString = "— " & ModSt.RefxFormat(Part.RefxLow, Part.RefxHigh, EnumRefStyle.Mini)
        Dim Text() As String = LeaderGuide_PrintPage_DrawHeading(g, HeadingStyle, HeadingFontSize, Xstart, Width, Y, Title, RefString, HeadingHeight)
        PrintLines(g, Text, 0)

        Dim BodyYStart As Single = Y + HeadingHeight + 10
        Dim FontSize2 As Single
        FontSize2 = FontSize
        Dim Heightx As Single
        Dim LinesX As Integer
        Dim RapidFireY As Single
        Dim Shrunken As Boolean
        ' This loop repeats until the lines fit MaxHeight. The first overflow only sets Shrunken,
        ' which is passed to the parser; each later overflow lowers the size by 0.5. For example,
        ' the sizes run 9, then 9 with Shrunken set, then 8.5, then 8.
        While True
            RapidFireY = BodyYStart
            Heightx = 0
            LinesX = 0
            Part.RapidFireY = RapidFireY
            Dim DummyY As Single = RapidFireY
            ' The parser moves DummyY down as it lays out lines, so the body height is how far
            ' DummyY moved.
            Part.RapidFireLines = RapidFire_GetParsedLines(g, TempRapidFireConfig, BodyFontx, FontSize2, DocSize2, Scale, Part, Shrunken, False, Xstart, DummyY, LinesX)
            Part.RapidFireHeight = DummyY - RapidFireY
            Heightx += Part.RapidFireHeight

            RapidFireY += Part.RapidFireHeight + (HeadingMarginY * 2)
            ' A MaxHeight of 0 turns off the size check and accepts the first layout.
            If MaxHeight = 0 Or Heightx <= MaxHeight Then Exit While
            PrivateMessages.Add("Shrinking page " & PageCount.ToString)
            If Shrunken Then FontSize2 -= 0.5
            Shrunken = True
        End While
        RapidFireParts.Add(Part)
        ' Partx 0 gives "Part A" and Partx 1 gives "Part B", by offsetting from character code 65.
        Dim BubbleTitle As String = "Part " & Chr(65 + Part.Partx)
        ' The bubble starts HeadingMarginY above the stored body start, so its frame surrounds the
        ' first line.
        LeaderGuide_PrintPage_DrawBubble(g, BubbleTitle, "", Part.RapidFireLines.ToArray, Xstart, Width, Part.RapidFireY - HeadingMarginY, Part.RapidFireHeight, EnumSettingsColors.LeaderGuideBackground, EnumSettingsColors.LeaderGuideBorder, Nothing)
        ActualHeight = PrintY - Ystart
    End Sub
    ''' <summary>
    ''' Draws one Bezier curve in the leader-guide background colour; Width sets the pen thickness,
    ''' not the curve's extent. Unflipped, the points are (125,0), (200,115), (125,115) and
    ''' (200,230) from the start position. Flip swaps the X and Y arrays, which turns the vertical
    ''' curve into a horizontal one.
    ''' </summary>
    Private Sub LeaderGuide_PrintPage_DrawCurve(ByVal g As System.Drawing.Graphics, ByVal Xstart As Single, ByVal Ystart As Single, ByVal Width As Single, ByVal Flip As Boolean)
        Dim Bezier = New System.Drawing.Pen(ModSettings.SettingsColors(0, ModSettings.EnumSettingsColors.LeaderGuideBackground).Color, Width)
        ' The smoothing mode is left at HighQuality on g after this method returns.
        g.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
        Dim Y0 As Integer = 115
        Dim X() As Single = {125, 200, 125, 200}
        Dim Y() As Single = {0, Y0, Y0, Y0 * 2}
        If Flip Then
            Y = New Single() {125, 200, 125, 200}
            X = New Single() {0, Y0, Y0, Y0 * 2}
        End If
        g.DrawBezier(Bezier, Xstart + X(0), Ystart + Y(0), Xstart + X(1), Ystart + Y(1), Xstart + X(2), Ystart + Y(2), Xstart + X(3), Ystart + Y(3))
        Bezier.Dispose()
    End Sub
    ''' <summary>
    ''' Fills a black rounded rectangle using four quarter-circle pies, each with a diameter equal
    ''' to Height, plus three rectangles. Because the diameter equals the full height, the middle
    ''' rectangle has zero height and the shape becomes a pill. For example, with Width 200 and
    ''' Height 20, the strips are 180 wide and 10 tall.
    ''' </summary>
    Private Sub LeaderGuide_PrintPage_DrawDivider(ByVal g As System.Drawing.Graphics, ByVal Xstart As Single, ByVal Ystart As Single, ByVal Width As Single, ByVal Height As Single)
        Dim CurveWidth As Integer = Height
        Dim B As SolidBrush = New SolidBrush(Color.Black)
        Dim OldAntialias As Drawing2D.SmoothingMode = g.SmoothingMode
        g.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighSpeed
        ' The start angles 180, 270, 90 and 0 select the top-left, top-right, bottom-left and
        ' bottom-right quarters.
        g.FillPie(B, Xstart, Ystart, CurveWidth, CurveWidth, 180, 90)
        g.FillPie(B, Xstart + Width - CurveWidth, Ystart, CurveWidth, CurveWidth, 270, 90)
        g.FillPie(B, Xstart, Ystart + Height - CurveWidth, CurveWidth, CurveWidth, 90, 90)
        g.FillPie(B, Xstart + Width - CurveWidth, Ystart + Height - CurveWidth, CurveWidth, CurveWidth, 0, 90)
        g.FillRectangle(B, Xstart + CSng(CurveWidth / 2), Ystart, Width - CurveWidth, CSng(CurveWidth / 2))
        g.FillRectangle(B, Xstart, Ystart + CSng(CurveWidth / 2), Width, Height - CurveWidth)
        g.FillRectangle(B, Xstart + CSng(CurveWidth / 2), Ystart + Height - CSng(CurveWidth / 2), Width - CurveWidth, CSng(CurveWidth / 2))
        ' The caller's smoothing mode is restored, so the HighSpeed setting does not carry over to
        ' later drawing.
        g.SmoothingMode = OldAntialias
    End Sub
    ''' <summary>
    ''' Returns 11 zigzag points between the two points. The points alternate 10 units above and
    ''' below the line, and the last point lands on ende. For example, from (0,0) to (100,0) the X
    ''' values are 0, 10, …, 100 and the Y values alternate 10 and -10.
    ''' </summary>
    Private Function Sine(ByVal start As Point, ByVal ende As Point) As Point()
        ' calculate distance and angle of line
        Dim dx As Integer = ende.X - start.X
        Dim dy As Integer = ende.Y - start.Y
        Dim dist As Double = CSng(Math.Sqrt(dx ^ 2 + dy ^ 2))
        Dim angle As Double = CSng(Math.Atan2(dy, dx))
        ' calculate the points of a horizontal sine wave
        Dim points(10) As Point
        Dim i As Integer
        Dim offset As Integer = 10
        For i = 0 To 10
            ' The points are built along the X axis first and only then rotated onto the real
            ' line.
            points(i) = New Point(dist / 10 * i, offset)
            offset = -offset
        Next i
        ' apply rotation and translation to the points
        Dim mx As New Drawing2D.Matrix()
        mx.Rotate(angle / Math.PI * 180)
        ' Append applies the translation after the rotation, so the shape turns about the origin
        ' and is then moved to start.
        mx.Translate(start.X, start.Y, Drawing2D.MatrixOrder.Append)
        mx.TransformPoints(points)
        Return points
    End Function
    ''' <summary>
    ''' Prints a "MEMORY VERSE #n" heading with the full reference, then draws the verse text in a
    ''' block below it. The block's drawn height is returned through Height.
    ''' </summary>
    Private Sub LeaderGuide_PrintPage_DrawMemoryVerse(ByVal g As System.Drawing.Graphics, ByVal DocSize As Drawing.Size, ByVal Unit As StructUnit, ByVal Xstart As Single, ByVal Ystart As Single, ByRef Height As Single)
        Dim HeadingStyle As EnumSettingsFonts = EnumSettingsFonts.ArialBlack
        Dim HeadingFontSize As Single = 13
        'BODY Y
        Dim Y As Single = Ystart
        Dim HeadingHeight As Single
        Dim RefString = String.Empty
        ' A width of -1 is passed to the heading routine in place of a real width.
        Dim Text() As String = LeaderGuide_PrintPage_DrawHeading(g, HeadingStyle, HeadingFontSize, Xstart, -1, Y, "MEMORY VERSE #" & Unit.Memoryx.ToString & " — " & ModSt.RefxFormat(Unit.MemoryRefx, 0, EnumRefStyle.Full), RefString, HeadingHeight)
        PrintLines(g, Text, 0)

        Dim BoxX As Single = Xstart
        Dim BoxY As Single = Y + HeadingHeight
        ' The box stretches from Xstart to 10 units before the right edge of the current layout
        ' column.
        Dim BoxWidth As Single = LayoutOffsetX + DocSize.Width - BoxX - 10
        Dim VerseList As List(Of String) = New List(Of String)
        VerseList.Add(ModSt.TextData.Verses(Unit.MemoryRefx).Text)
        Dim VerseNoAuthor As Single = 75
        Dim VerseBoxHeight As Single = 75
        Dim BoxHeight As Single
        LeaderGuide_PrintPage_DrawBlock(g, "", "", VerseList, False, 15, True, BoxX, BoxWidth, BoxY, VerseNoAuthor, VerseBoxHeight, True, BoxHeight)
        Height = BoxHeight
    End Sub
    ''' <summary>
    ''' Prints the "SCORE LOG" heading and subheading, then a five-column header row and a second
    ''' row of score bands with the bucks earned for each.
    ''' </summary>
    Private Sub LeaderGuide_PrintPage_DrawScoreLog(ByVal g As System.Drawing.Graphics, ByVal Xstart As Single, ByVal Ystart As Single)
        Dim GameRecordX As Single = LayoutOffsetX
        ' On horizontal paper sizes the log is moved 195 units to the right within the column.
        If InResourceParams.PaperSize = ModPrint.EnumPaperSize.HORZ Or InResourceParams.PaperSize = ModPrint.EnumPaperSize.HORZ_VIRTUAL Then GameRecordX = LayoutOffsetX + 195

        Dim HeadingY As String = "SCORE LOG"
        Dim SubHeadingY As String = "(Circle score for each game, then write total in last box.)"
        Dim HeadY As String = "├Y" & (Ystart).ToString & "┤├X" & GameRecordX.ToString & "┤" & RtzFontx(EnumSettingsFonts.Standard, 12, -1, 0, 0) & HeadingY
        If SubHeadingY <> "" Then
            ' The subheading is placed 3 units below the heading's Y marker and uses a smaller
            ' font with different style arguments.
            HeadY &= "├Y" & (Ystart + 3).ToString & "┤" & RtzFontx(EnumSettingsFonts.Standard, 10, 0, -1, 0) & SubHeadingY
        End If
        Dim VerseList As List(Of String) = New List(Of String)
        VerseList.Add(HeadY)
        VerseList.Add("├Halfline┤")
        PrintLines(g, VerseList.ToArray, 0)

        'GAME TOTALS
        Dim GameRecordStartX As Integer = ModRtz.PrintMarginLeft + ModRtz.PrintGutterLeft + GameRecordX
        Dim GameFontHeading As Single = 12
        Dim SubHeadingHeight As Single = 10
        Dim SubItemHeadingHeight As Single = 20
        Dim TotalY As Single = ModRtz.PrintMarginTop + ModRtz.PrintY - 8
        Dim GridLineWidth As Integer = 4
        Dim MyCluster As StructCluster
        Dim MyCell As StructCell
        'CHECKBOXES
        MyCluster = ModRtz.ClusterInit()
        MyCluster.Y = TotalY
        MyCluster.FontBody = New Font(SettingsFonts(0, 0).Font.Name, GameFontHeading)
        MyCluster.HeightFactor = 0.65
        Dim CellX As Integer = GameRecordStartX
        ' With widths 98, 98, 50, 98 and 98 and a 4-unit gap, the columns start at offsets 0, 102,
        ' 204, 258 and 360, and the last one ends at 458.
        For ColX As Integer = 0 To 4
            MyCell = ModRtz.CellInit()
            MyCell.X = CellX
            MyCell.Width = 98
            MyCell.BorderWidth = 0.5
            Select Case ColX
                Case 0
                    MyCell.Body.Text = "Minute To Get It" & vbLf & "Part A"
                Case 1
                    MyCell.Body.Text = "Minute To Get It" & vbLf & "Part B"
                Case 2
                    MyCell.Body.Text = "Memory" & vbLf & "Verse"
                    MyCell.Width = 50
                Case 3
                    MyCell.Body.Text = "Relay" & vbLf & "Quote Game"
                Case 4
                    MyCell.Body.Text = "Total BBB Bucks" & vbLf & "Earned Per Player"
            End Select
            MyCluster.Cells.Add(MyCell)
            CellX += MyCell.Width + GridLineWidth
        Next
        Dim Heightx As Single = ModRtz.ClusterDraw(g, MyCluster)
        TotalY += Heightx

        Dim ClusterAll As StructCluster = ModRtz.ClusterInit()
        ClusterAll.Y = TotalY
        ClusterAll.FontHeading = New Font(SettingsFonts(0, 0).Font.Name, SubHeadingHeight)
        ClusterAll.FontBody = New Font(SettingsFonts(0, 0).Font.Name, SubItemHeadingHeight)
        'CHECKBOXES
        For ColX As Integer = 0 To 4
            Dim CellAll As StructCell = ModRtz.CellInit()
            ' Band cells copy X and Width from the header row, so the two rows line up.
            CellAll.X = MyCluster.Cells(ColX).X
            CellAll.Width = MyCluster.Cells(ColX).Width
            CellAll.BorderWidth = 0.5
            CellAll.SplitLineHorz = True
            Select Case ColX
                Case 0
                    ' The heading row holds the score bands and the body row holds the bucks for
                    ' each band: 0-14 earns 5, 15-24 earns 10, 25+ earns 15.
                    CellAll.Heading.Text = "0-14" & vbTab & "15-24" & vbTab & "25+"
                    CellAll.Body.Text = "5" & vbTab & "10" & vbTab & "15"
                Case 1
                    CellAll.Heading.Text = "0-14" & vbTab & "15-24" & vbTab & "25+"
                    CellAll.Body.Text = "5" & vbTab & "10" & vbTab & "15"
                Case 2
                    CellAll.Heading.Text = "Complete"
                    CellAll.Body.Text = "10"
                ' The relay column pays 5 for 0 to 9 and 10 for 10 or more, while the memory-verse
                ' column pays a flat 10. The total column has no case and stays blank for writing
                ' in.
                Case 3
                    CellAll.Heading.Text = "0-9" & vbTab & "10+"
                    CellAll.Body.Text = "5" & vbTab & "10"
            End Select
            ClusterAll.Cells.Add(CellAll)
        Next
        'PRINT
        Heightx = ModRtz.ClusterDraw(g, ClusterAll)
        TotalY += Heightx + 10
    End Sub
    ''' <summary>
    ''' Draws the "STEP 5 / REWARD ZONE" bubble, using the same wrapping approach as the
    ''' read-the-text bubble. The text is first passed through LeaderGuide_PrintPage_Format, and its
    ''' height also counts half-line markers.
    ''' </summary>
    Private Sub LeaderGuide_PrintPage_DrawRewardZone(ByVal g As System.Drawing.Graphics, ByVal Xstart As Single, ByVal Width As Single, ByVal Ystart As Single, ByRef BubbleHeight As Single)
        Dim Font As Font = New Drawing.Font(ModSettings.SettingsFonts(0, EnumSettingsFonts.ReadTheWordBubble).Font.Name, 9)
        Dim LineHeight As Single = ModCommon.MeasureTextHeight(g, "X", Font)

        Dim VerbiageX = "Be sure to record score for each component step on score sheet. <i>(provided in this book)</i>."
        Dim Verbiage As String = LeaderGuide_PrintPage_Format(VerbiageX)
        Dim RtzText As String = "" & ModRtz.RtzColorx(EnumSettingsColors.Used0, False) & ModRtz.RtzFontx(EnumSettingsFonts.TimesNewRoman, Font.Size, 0, 0, 0) & Verbiage
        Dim VerseLines() As String
        VerseLines = ModRtz.RtzParse(g, True, RtzText, Width, 0, 0, False, False)
        ' The line marker here is "├Li" and includes LayoutOffsetX, so the text follows the
        ' current layout column.
        ModRtz.RtzLinesPrefix(VerseLines, "├Li" & (LayoutOffsetX + Xstart).ToString & "┤")
        Dim HalflineCount As Integer = ModCommon.IndexOfCount(RtzText, "├Halfline┤")
        ' Each "├Halfline┤" found in the source text adds one full line height. For example, 3
        ' lines, 1 marker and a line height of 14 give 56.
        Dim BubbleHeightTemp As Single = VerseLines.Length * LineHeight + (HalflineCount * LineHeight)
        LeaderGuide_PrintPage_DrawBubble(g, "STEP 5", "REWARD ZONE", VerseLines, Xstart, Width, Ystart, BubbleHeightTemp, EnumSettingsColors.LeaderGuideBackground, EnumSettingsColors.LeaderGuideBorder, BubbleHeight)
    End Sub
End Module
