' Builds and prints a leader guide: three init routines fill the shared lists LeaderGuideIntros,
' LeaderGuideRelays and LeaderGuideUnits from CSV files, and LeaderGuide_PrintPage, called once
' per printed page, picks a drawing routine by CurrentConfig. Page progress lives in module state
' shared with those routines: IStart indexes the next item and IMax the last, PageCount parity
' picks front or back layouts, and LayoutOffsetX, LayoutOffsetY and PrintY place the current cell.
' The lists must be filled before printing, because the drawing routines index them directly.
Imports System.Drawing.Printing
Partial Module Rsc

#Region "App Specific"


#Region "Leader Guide"

    ''' <summary>
    ''' Uses the first CSV row as a header naming each column, then turns every later row into one
    ''' intro entry until a row whose first field is "END". Empty fields are skipped, so that member
    ''' keeps its default. Unknown header names are ignored, and Val gives 0 for non-numeric text.
    ''' </summary>
    Private Sub LeaderGuide_Init_Intros(Resource As EnumResource)
        LeaderGuideIntros.Clear()
        Dim Fieldx() As String = Nothing
        ' The file name comes from EnumResource.LeaderGuide, not from the Resource argument, so
        ' this always reads LeaderGuide_Intro.csv under PathProgFilesInput.
        For Each Fieldy As String() In ModCommon.FileReadCSV(PathProgFilesInput & "\" & EnumResource.LeaderGuide.ToString & "_Intro.csv", False)
            If Fieldy(0) = "END" Then
                Exit For
            End If
            If Fieldx Is Nothing Then
                ' The header is copied once and then used to map every later row's field positions
                ' to member names.
                ReDim Fieldx(Fieldy.GetUpperBound(0))
                For ix As Integer = 0 To Fieldy.Length - 1
                    Fieldx(ix) = Fieldy(ix)
                Next
                Continue For
            End If
            Dim _LeaderGuideIntro As New StructLeaderGuideIntro
            With _LeaderGuideIntro
                .Verbiages = New List(Of String)
                For ix As Integer = 0 To Fieldy.Length - 1
                    If Fieldy(ix) = "" Then
                        Continue For
                    End If
                    Select Case Fieldx(ix)
                        Case "Pagex"
                            .Pagex = Val(Fieldy(ix))
                        Case "Colx"
                            .Colx = Val(Fieldy(ix))
                        Case "Skipy"
                            .Skipy = Val(Fieldy(ix))
                        Case "Heading"
                            .Heading = Fieldy(ix)
                        Case "SubHeading"
                            .SubHeading = Fieldy(ix)
                        Case "Indent"
                            .Indent = Val(Fieldy(ix))
                        Case "Width"
                            .GraphicWidth = Val(Fieldy(ix))
                        Case "Height"
                            .GraphicHeight = Val(Fieldy(ix))
                        Case "Verbiage"
                            ' A value starting with C:\ is taken as an image path; if a row has
                            ' several, the last one wins. Other Verbiage values are formatted and
                            ' appended in column order, so one row can carry several text lines.
                            If Fieldy(ix).StartsWith("C:\") Then
                                .GraphicFile = Fieldy(ix)
                            Else '<--- May need to process special markup
                                .Verbiages.Add(LeaderGuide_PrintPage_Format(Fieldy(ix)))
                            End If
                    End Select
                Next
                LeaderGuideIntros.Add(_LeaderGuideIntro)
            End With
        Next
    End Sub

    ''' <summary>
    ''' Rows are label/value pairs in Field(0) and Field(1). "Game #" starts a new game, and a row
    ''' with an empty first field commits the current game. A game block not followed by such a row
    ''' is never added. Unlike the intro reader, "END" rows are skipped and reading continues.
    ''' </summary>
    Private Sub LeaderGuide_Init_Relays(Resource As EnumResource)
        LeaderGuideRelays.Clear()
        Dim Relay As New StructLeaderGuideRelayGame
        For Each Field As String() In ModCommon.FileReadCSV(PathProgFilesInput & "\LeaderGuide_Relay.csv", False)
            Select Case Field(0)
                Case ""
                    LeaderGuideRelays.Add(Relay)
                    Continue For
                Case "END"
                    Continue For
                Case "Game #"
                    Relay = New StructLeaderGuideRelayGame
                    Relay.GameNbr = Val(Field(1))
                Case "Materials"
                    Relay.Materials = LeaderGuide_PrintPage_Format(Field(1))
                Case "Setup"
                    Relay.Setup = LeaderGuide_PrintPage_Format(Field(1))
                Case "Relay"
                    Relay.Relay = LeaderGuide_PrintPage_Format(Field(1))
                Case "Game Goal"
                    Relay.Goal = LeaderGuide_PrintPage_Format(Field(1))
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Loads the units, then checks how the units' parts cover the verse list and reports the
    ''' result through PrivateMessages.
    ''' </summary>
    Private Sub LeaderGuide_Init_Units(Resource As EnumResource)
        LeaderGuideUnits.Clear()
        Dim LeaderGuideUnitsX As StructUnit() = LeaderGuideUnitsRead()
        LeaderGuideUnits.Clear()
        LeaderGuideUnits.AddRange(LeaderGuideUnitsX)


        'Validate that each Ref is used once
        Dim RefxUsage(ModSt.TextData.Verses.GetUpperBound(0)) As Integer
        ' Counts how many parts cover each verse index. For example, parts spanning 1–3 and 3–5
        ' give index 3 a count of 2, so it is reported as found multiple times.
        For Each UnitX As StructUnit In LeaderGuideUnitsX
            With UnitX
                For Each Part As StructUnitPart In .Parts
                    For Refx As Integer = Part.RefxLow To Part.RefxHigh
                        RefxUsage(Refx) += 1
                    Next
                Next
            End With
        Next
        Dim PmWork As New List(Of String)
        ' Starts at 1, so index 0 is never reported. The outcome is either the single all-used
        ' message or every problem line.
        For Refx As Integer = 1 To RefxUsage.GetUpperBound(0)
            Select Case RefxUsage(Refx)
                Case 0
                    PmWork.Add("Ref Not used:  " & ModSt.TextData.Verses(Refx).Ref)
                Case Is > 1
                    PmWork.Add("Ref found multiple times: " & ModSt.TextData.Verses(Refx).Ref)
            End Select
        Next
        If PmWork.Count = 0 Then
            PrivateMessages.Add("** ALL REFS USED ONCE")
        Else
            PrivateMessages.AddRange(PmWork)
        End If

    End Sub

    Private Sub LeaderGuide_PrintPage(e As PrintPageEventArgs)
        ' The usable height excludes TopOfPageY, which the drawing routines treat as already
        ' taken.
        Dim DocSize As New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height - TopOfPageY)
        Dim Scale As Single = CalcScale(InResourceParams.PaperSize)
        ' On Pririlor, once every item is printed, further pages only get a page number, as blank
        ' filler.
        If IStart > IMax And ProgInfo.Id = EnumProgId.Pririlor Then
            FillerPageFlag = True
        End If
        ' The gutter depends on PageCount, so facing pages can get different inner margins.
        PrintGutterLeft = CalcGutter(PageCount)
        Select Case CurrentConfig
            Case EnumConfig.Units
                ' For units on a one-page resource, an odd page is emitted with nothing drawn. The
                ' routine returns before IStart moves, so the same unit is drawn on the following
                ' page.
                If ResourcePageCount = 1 And IsOdd(PageCount) Then
                    e.HasMorePages = True
                    Exit Sub
                End If

        End Select
        Dim BasePrintY As Single = PrintY
        ' Splits the page into a LayoutRowMax by LayoutColMax grid. For example, with 2 rows, 2
        ' columns, bounds 850×1100 and BasePrintY 0, the cells start at Y 0 and 550 and at X 0 and
        ' 425.
        For Rowx As Integer = 0 To LayoutRowMax - 1
            LayoutOffsetY = BasePrintY + (Rowx * PdocLocal.DefaultPageSettings.Bounds.Height) / LayoutRowMax
            PrintY = LayoutOffsetY
            UpdateProgress(True, IStart, IMax, "")
            For Colx As Integer = 0 To LayoutColMax - 1
                LayoutOffsetX = (Colx * PdocLocal.DefaultPageSettings.Bounds.Width) / LayoutColMax
                If FillerPageFlag Then
                    ' Filler pages skip all content, and each cell gets only a page number.
                    GoTo PrintPageNbr
                End If
                Select Case CurrentConfig
                    Case EnumConfig.Intros
                        LeaderGuide_PrintPage_DrawIntros(e.Graphics, DocSize, ResourcePageCount)

                    Case EnumConfig.Units
                        ' IStart does not change inside the grid loops, so every cell on the page
                        ' draws the same unit.
                        Dim Unit As StructUnit = LeaderGuideUnits(IStart)
                        LeaderGuide_PrintPage_DrawUnits(e.Graphics, DocSize, Scale, LayoutOffsetX, LayoutOffsetY + 10, Unit)

                    Case EnumConfig.Relays
                        LeaderGuide_PrintPage_DrawRelayQuoteGames(e.Graphics, DocSize, LayoutOffsetX, 0, IStart)
                End Select
PrintPageNbr:
                LeaderGuide_PrintPage_DrawPageNbr(e.Graphics, DocSize, PrintedPageCount)
            Next
        Next


        'Advance Istart
        Dim ContinueBack As Boolean
        Select Case CurrentConfig
            Case EnumConfig.Units
                ContinueBack = True
                ' A unit's front is drawn on an even page and its back on an odd page, so IStart
                ' advances only after the odd page. DrawUnits uses the same parity to pick which
                ' part to draw.
                If IsOdd(PageCount) Then
                    IStart += 1
                End If
            Case EnumConfig.Relays
                ' A relay page holds four games. DrawRelayQuoteGames stops at the end of
                ' LeaderGuideRelays on the last page.
                IStart += 4
            Case Else
                IStart += 1
        End Select
        ' For units, ContinueBack keeps requesting pages on even PageCount even when IStart is
        ' past IMax, so a back page is still produced.
        If IStart <= IMax Or
            (ContinueBack And IsEven(PageCount)) Then
            e.HasMorePages = True
        Else
            e.HasMorePages = False
        End If

        '>>> Handle sampleonly printing
        SampleCheck(e, PageCount, 1)
    End Sub
    ''' <summary>
    ''' Draws every intro entry whose Pagex and Colx match this page, column 0 first and then column
    ''' 1. Entries stack downward within a column. Even and odd pages mirror the vertical heading
    ''' position: x is the base minus 30 on even pages and the base plus DocSize.Width minus 30 on
    ''' odd pages. The net xBase change is +5 on even pages and −45 on odd pages.
    ''' </summary>
    Private Sub LeaderGuide_PrintPage_DrawIntros(g As Graphics, DocSize As Size, Pagex As Integer)
        Dim x As Single = LayoutOffsetX + PrintMarginLeft + PrintGutterLeft
        Dim xBase As Single = LayoutOffsetX + PrintMarginLeft + PrintGutterLeft
        If IsEven(Pagex) Then
            xBase += 25
            x -= 30
        Else
            xBase -= 25
            x += DocSize.Width - 30
        End If
        xBase -= 20
        Dim y As Single = LayoutOffsetY + PrintMarginTop - 15

        Dim FontHeading As New Font(SettingsFonts(0, EnumSettingsFonts.ArialBlackSmall).Font.Name, 30, FontStyle.Bold)
        For Colx As Integer = 0 To 1
            ' Each column restarts at LayoutOffsetY. Skipy is added before an entry and the drawn
            ' height after it.
            Dim ystart As Single = LayoutOffsetY
            For Each LeaderGuideIntro As StructLeaderGuideIntro In LeaderGuideIntros
                With LeaderGuideIntro
                    If .Pagex = Pagex And
                        .Colx = Colx Then
                    Else
                        Continue For
                    End If
                    If .Heading <> "" Then
                        'Draw Heading
                        DrawTextVertical(g, Color.Black, Color.LightGray, FontHeading, EnumAlign.Left, .Heading, DocSize, x, y)
                    End If
                    If .SubHeading <> "" Then
                        'Draw SubHeading
                        Dim FontSize As Single = 11
                        Dim FontSubHeading As Font
                        FontSubHeading = New Font("Arial", FontSize, FontStyle.Bold)
                        Dim xSubHeading As Single = x + FontHeading.Height * 0.4
                        Dim Heading As String = .Heading
                        ' The subheading starts 10 units past the heading's measured length along
                        ' the vertical run. It is shifted across by 0.4 of the heading font height
                        ' so it sits beside the heading.
                        Dim ySubHeading As Single = y + MeasureWidth(Heading, FontHeading) + 10
                        DrawTextVertical(g, Color.Gray, Color.White, FontSubHeading, EnumAlign.Left, .SubHeading, New Size(0, 0), xSubHeading, ySubHeading)
                        FontSubHeading.Dispose()
                    End If


                    ' Text blocks wrap at 85% of the document width.
                    Dim GraphicX As Single = DocSize.Width * 0.85
                    Dim MaxHeight As Single = 0
                    ystart += .Skipy
                    If .GraphicFile <> "" Then
                        'Add Graphic
                        Dim img As New Bitmap(.GraphicFile)
                        ' Images go into a fixed rectangle sized by GraphicWidth and
                        ' GraphicHeight. MaxHeight stays 0 on this path, so the next entry's Skipy
                        ' must leave room below the image.
                        ImageDraw(g, img, EnumAlign.Center, 1, 0, DocSize.Width, False, Color.Black, New Rectangle(xBase, PrintMarginTop + ystart, .GraphicWidth, .GraphicHeight))
                        img.Dispose()
                    Else
                        'Add Verbiages
                        LeaderGuide_PrintPage_DrawBlock(g, "", "", .Verbiages, False, 10, False, xBase + .Indent, GraphicX, ystart,, , , MaxHeight)
                    End If
                    ystart += MaxHeight
                End With
            Next


            ' The second column starts half the document width to the right.
            xBase += DocSize.Width / 2
        Next
        LeaderGuide_PrintPage_DrawPageNbr(g, DocSize, PrintedPageCount)

    End Sub


    ''' <summary>
    ''' Even pages use part 0 with a 45-unit indent; odd pages use part 1 with a 15-unit indent, so
    ''' a unit needs at least two parts. The read-aloud text, the rapid-fire game and the bottom
    ''' items stack downward.
    ''' </summary>
    Private Sub LeaderGuide_PrintPage_DrawUnits(g As Graphics, DocSize As Size, Scale As Single, Xstart As Single, Ystart As Single, Unit As StructUnit)

        Dim ColumnStartForRead As Integer = 0
        Dim ColumnWidthForRead As Integer = 45
        If IsOdd(PageCount) Then
            ColumnStartForRead = 1
            ColumnWidthForRead = 15
        End If
        'Read Text
        Dim ColumnReadX As Single = Xstart + ColumnWidthForRead
        Dim ColumnReadWidth As Single = DocSize.Width - PrintMarginLeft
        Dim ColumnReadY As Single = Ystart - 10
        Dim ColumnReadHeight As Single

        Dim ReadVerbiage As String = "Have students take turns reading " & ModSt.RefxFormat(Unit.Parts(ColumnStartForRead).RefxLow, Unit.Parts(ColumnStartForRead).RefxHigh, ModSt.EnumRefStyle.Mini) & " aloud using their Study Guide."
        LeaderGuide_PrintPage_DrawReadTheText(g, ReadVerbiage, ColumnReadX, ColumnReadWidth, ColumnReadY, ColumnReadHeight)

        'Rapid FireColumnX
        Dim ColumnRapidFireX As Single = Xstart + ColumnWidthForRead
        Dim ColumnRapidFireWidth As Single = DocSize.Width - PrintMarginLeft
        ' This relies on DrawReadTheText filling ColumnReadHeight, so rapid fire starts 10 units
        ' below the read text.
        Dim ColumnRapidFireY As Single = ColumnReadY + ColumnReadHeight + 10
        Dim GameTitle As String = "RAPID FIRE"
        LeaderGuide_PrintPage_DrawRapidFire(g, EnumResource.LeaderGuide, EnumRapidFireConfig.RelayOrderScoreLog, DocSize, Scale, Unit.Parts(ColumnStartForRead), GameTitle, ColumnRapidFireX, ColumnRapidFireWidth, ColumnRapidFireY, 565, 0)

        'Bottom Stuff
        Dim BottomY As Single = LayoutOffsetY + DocSize.Height - 100
        If IsEven(PageCount) Then
            DrawGameTitleLeft(g, DocSize, InResourceParams.Resource, Unit, Xstart + 15, Ystart)
            Dim MemoryVerseX As Single = Xstart + ColumnWidthForRead
            Dim MemoryVerseY As Single = BottomY
            LeaderGuide_PrintPage_DrawMemoryVerse(g, DocSize, Unit, MemoryVerseX, MemoryVerseY, 0)
        Else
            ' On odd pages the side title moves past the right edge of the content (DocSize.Width
            ' + 35), mirroring its left placement on even pages.
            DrawGameTitleLeft(g, DocSize, InResourceParams.Resource, Unit, Xstart + DocSize.Width + 35, Ystart)
            'ScoreLog
            LeaderGuide_PrintPage_DrawScoreLog(g, Xstart + ColumnWidthForRead, BottomY)

        End If


    End Sub

    ''' <summary>
    ''' Draws a titled supply sheet of four sessions. Each session has a vertical heading and a
    ''' two-column table (widths 30 and 120): a header row plus five empty rows. On non-landscape
    ''' paper the sessions wrap after the second into a 2×2 grid; on landscape all four run side by
    ''' side.
    ''' </summary>
    Private Sub LeaderGuide_PrintPage_DrawSupplyList(g As Graphics, DocSize As Size, Pagex As Integer)
        Dim x As Single = LayoutOffsetX + PrintGutterLeft
        Dim HeaderHeight As Single
        ' Landscape paper gets no header offset. All other sizes shift the session columns right
        ' by FenvavoWorkbook_HeaderHeight.
        If InResourceParams.PaperSize = EnumPaperSize.HORZ Or
            InResourceParams.PaperSize = EnumPaperSize.HORZ_VIRTUAL Then
        Else
            HeaderHeight = FenvavoWorkbook_HeaderHeight
        End If
        Dim ystart As Integer = LayoutOffsetY

        'Section Header
        Dim Blockx As Integer
        Dim Title As String = "BBB Made Easy Suppy List"
        ' Each line is prefixed with a token carrying its Y value (ystart, then ystart + 25),
        ' which PrintLines receives with the text.
        Dim Line1 As String = "├Y" & ystart.ToString & "┤" &
                              RtzFontx(EnumSettingsFonts.Standard, 12, -1, 0, 0) &
                              RtzJustify(g, HorizontalAlignment.Center, Title, x, DocSize.Width, "") &
                              "├Y" & (ystart + 25).ToString & "┤" &
                              RtzJustify(g, HorizontalAlignment.Center, "BLOCK " & Blockx.ToString, x, DocSize.Width, "")
        Dim Lines As New List(Of String)
        Lines.Add(Line1)
        Lines.Add("")
        PrintLines(g, Lines.ToArray, 0)

        Const RowFontSize1 As Single = 12
        Const RowFontSize2 As Single = 8
        Dim RowHeightStart As Single = PrintMarginTop + PrintY - 5
        Const ColCount As Integer = 2
        Dim FontDayHeading As New Font(SettingsFonts(0, EnumSettingsFonts.ArialBlackSmall).Font.Name, 15, FontStyle.Bold)
        Dim DayWidth As Single = PrintMarginLeft + x + FontDayHeading.Height + HeaderHeight
        Dim DayX As Single = DayWidth
        Dim FirstDayBottomY As Single
        Dim SessionIx As Integer
        Dim FontRow As New Font(SettingsFonts(0, EnumSettingsFonts.Arial).Font.Name, RowFontSize2)
        For DayIx As Integer = 0 To 3
            Dim StartingRowHeight As Single = RowHeightStart
            ' The vertical heading goes just left of the session's table, one heading-font height
            ' plus 5 before DayX.
            Dim DayY As Integer = DayX - FontDayHeading.Height - 5
            Dim DayHeaderY As Integer = StartingRowHeight
            SessionIx += 1

            'Day Heading
            Dim DayHeadlingXX As Single = FontDayHeading.Height
            DrawTextVertical(g, Color.Black, SettingsColors(0, EnumRscColors.HeadingBkgdX).Color, FontDayHeading, EnumAlign.Left, "Session " & SessionIx.ToString, DocSize, DayY, DayHeaderY, DayHeadlingXX)

            'Column heading
            Dim Cluster As StructCluster = ClusterInit()
            Cluster.Y = StartingRowHeight
            Cluster.FontBody = New Font(SettingsFonts(0, EnumSettingsFonts.Arial).Font.Name, RowFontSize1)
            Cluster.HeightFactor = 0.65
            For Colx As Integer = 0 To ColCount - 1
                Dim Cell As StructCell = CellInit()
                With Cell
                    .X = DayX
                    .BorderWidth = 1
                    Select Case Colx
                        Case 0
                            .Width = 30
                            .Body.Text = "Segment"
                        Case 1
                            .Width = 120
                            .Body.Text = "Supplies per Team"
                    End Select
                End With
                Cluster.Cells.Add(Cell)

                ' After the header cells, DayX has advanced 150. Adding the heading height plus 20
                ' below gives the left edge of the next session.
                DayX += Cell.Width

            Next
            Dim HeightDay As Single = ClusterDraw(g, Cluster)
            StartingRowHeight += HeightDay

            'Rows
            For i As Integer = 0 To 4
                Dim RowCluster As StructCluster = ClusterInit()
                RowCluster.Y = StartingRowHeight
                RowCluster.FontBody = FontRow
                RowCluster.HeightFactor = 1.2
                For Colx As Integer = 0 To ColCount - 1
                    Dim Cell As StructCell = CellInit()
                    With Cell
                        ' Body rows copy the header cells' X and width so the columns line up.
                        .X = Cluster.Cells(Colx).X
                        .Width = Cluster.Cells(Colx).Width
                        .BorderWidth = 1
                    End With
                    RowCluster.Cells.Add(Cell)
                Next
                Dim Height As Single = ClusterDraw(g, RowCluster)
                StartingRowHeight += Height
            Next

            DayX += FontDayHeading.Height + 20

            ' Only the first session's bottom is kept, and it becomes the top of the wrapped
            ' second row of sessions.
            If FirstDayBottomY = 0 Then
                FirstDayBottomY = StartingRowHeight
            End If
            If DayIx = 1 Then
                If InResourceParams.PaperSize = EnumPaperSize.HORZ Or
                    InResourceParams.PaperSize = EnumPaperSize.HORZ_VIRTUAL Then
                Else
                    'Wrap to next row
                    DayX = DayWidth
                    RowHeightStart = FirstDayBottomY
                End If
            End If

        Next
        FontRow.Dispose()


    End Sub

    ''' <summary>
    ''' Draws up to four relay games starting at Istart and stops early at the end of
    ''' LeaderGuideRelays. Headings number games from 1 (Gamex + 1). Each game body is five labelled
    ''' paragraphs, with the labels made bold by the ├\b1┤ and ├\b0┤ tokens.
    ''' </summary>
    Private Sub LeaderGuide_PrintPage_DrawRelayQuoteGames(g As Graphics, DocSize As Size, Xstart As Single, Ystart As Single, Istart As Integer)

        For i As Integer = 0 To 3
            Dim Gamex As Integer = Istart + i
            If Gamex > LeaderGuideRelays.Count - 1 Then
                Exit For
            End If
            Dim NextStartY As Single

            'Main Heading
            PrintLines(g,
              LeaderGuide_PrintPage_DrawHeading(g, EnumSettingsFonts.ArialBlack, 16, Xstart, -1, Ystart, "Relay Quote Game " & (Gamex + 1).ToString, "", NextStartY), 0)

            Dim FontSize As Single = 15
            Dim BodyX As Single = Xstart + 25
            Dim BodyY As Single = Ystart + NextStartY + FontSize
            Dim BodyWidth As Single = LayoutOffsetX + DocSize.Width - BodyX - 10
            Dim ActualHeight As Single
            Dim Verbiages As New List(Of String)
            With Verbiages
                ' Materials always begin with the fixed verse-card text, followed by the game's
                ' own list.
                .Add("├\b1┤MATERIALS: ├\b0┤" & "A verse card set, " & LeaderGuideRelays(Gamex).Materials)
                .Add("├\b1┤SETUP: ├\b0┤" & LeaderGuideRelays(Gamex).Setup)
                .Add("├\b1┤VERSE RELAY: ├\b0┤" & "Players read verse aloud together and flip over card, continue until all cards are flipped. Players put verse in order and begin game relay.")
                .Add("├\b1┤RELAY GAME: ├\b0┤" & LeaderGuideRelays(Gamex).Relay)
                .Add("├\b1┤GOAL: ├\b0┤" & LeaderGuideRelays(Gamex).Goal)

                LeaderGuide_PrintPage_DrawBlock(g,
                                                "", "",
                                                Verbiages,
                                                True, 9, False,
                                                BodyX, BodyWidth,
                                                BodyY,
                                                100, 0, False, ActualHeight)
            End With
            ' The next game starts 10 units below PrintY, which the heading and block drawing
            ' calls leave at the bottom of what they drew.
            Ystart = PrintY + 10
        Next
    End Sub

#End Region
#End Region

End Module
