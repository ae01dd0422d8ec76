' Draws auxiliary pages for a print job (blank, ad, forward, breakdown chart and a resource chart)
' and saves composed text as a framed TIFF graphic. The Ad, Forward, Breakdown and Chart handlers
' repeat their content over a LayoutRowMax by LayoutColMax grid of tiles on one sheet, setting
' LayoutOffsetX/LayoutOffsetY for each tile and resetting PrintY so every tile starts at the same
' height. The handlers share module state: PrintY, the layout offsets, PageCount,
' ResourcePageCount, IMax, HoldEntrys and AuxPageChartParams. AuxPageForward_Init and
' AuxPageChart_Init fill IMax, HoldEntrys and the chart parameters, so they must run before the
' matching PrintPage handler. Continuation is signalled only by setting e.HasMorePages to True.
Imports System.IO
Imports NorvoVex.ModRtz
Imports NorvoVex.ModSt
Imports NorvoVex.ModCommon

Partial Module Rsc

#Region "| CREATE GRAPHICS }"

  ''' <summary>
  ''' Renders the lines onto a white bitmap, then copies that bitmap onto a larger one that has
  ''' padding on every side and a rounded frame, and saves the result as a TIFF named from the tag
  ''' and the verse range.
  ''' </summary>
  Private Sub ImageCreateFromParsedLines(ByVal ResourceTag As String, ByVal DocSize As Size, ByVal Ystart As Integer, ByVal RefxLow As Integer, ByVal RefxHigh As Integer, ByVal Lines As List(Of String))
    ' The canvas is the document width plus four left margins; e.g. width 600 and margin 20 give
    ' 680. The height is the caller's Ystart plus one top margin.
    Dim tmpWidth As Integer = (DocSize.Width + (PrintMarginLeft * 4))
    Dim tmpHeight As Integer = Ystart + PrintMarginTop

    Dim BitmapBase As New Bitmap(tmpWidth, tmpHeight)
    Dim g As Graphics = Graphics.FromImage(BitmapBase)
    g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
    g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
    g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
    g.Clear(Color.White)

    PrintLines(g, Lines.ToArray)

    Dim Border As Integer = 0
    Dim Rounded As Integer = 3
    Dim Shadow As Integer = 3
    ' Each side gains Border + Rounded + Shadow = 0 + 3 + 3 = 6 pixels, so a 680 by 900 base
    ' becomes 692 by 912.
    Dim BitmapRounded As New Bitmap(tmpWidth + ((Border + Rounded + Shadow) * 2), tmpHeight + ((Border + Rounded + Shadow) * 2))
    Dim gr As Graphics = Graphics.FromImage(BitmapRounded)
    gr.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
    gr.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
    gr.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
    gr.Clear(Color.White)
    ' The frame is drawn first and the text bitmap is drawn over it at the 6-pixel offset, so the
    ' text sits inside the frame.
    DrawRoundedRectangle(gr, BitmapRounded.Width, BitmapRounded.Height, Border, Rounded)
    gr.DrawImage(BitmapBase, Border + Rounded + Shadow, Border + Rounded + Shadow)

    ' Verse numbers are padded to two digits for the file name, e.g. verse 5 becomes "05".
    Dim mini1 As String = ModSt.TextData.Verses(RefxLow).Nbr.ToString("00")
    Dim mini2 As String = ModSt.TextData.Verses(RefxHigh).Nbr.ToString("00")

    Dim DirInfo As New DirectoryInfo($"{PathProgFiles}\Resource Graphics")
    If DirInfo.Exists = False Then DirInfo.Create()
    ' The chapter in the name comes from RefxLow only, so a range that crosses chapters is named
    ' after its first chapter.
    Dim fiGraphic As New FileInfo($"{DirInfo.FullName}\{ResourceTag} {ModSt.TextData.Chapters(ModSt.TextData.Verses(RefxLow).ChapterKey).Mini}-{mini1}-{mini2}.tif")
    ' FileInfo.Delete does not throw when the file is absent; deleting first makes the save
    ' replace any earlier graphic of the same name.
    fiGraphic.Delete()
    BitmapRounded.Save(fiGraphic.FullName, System.Drawing.Imaging.ImageFormat.Tiff)
    gr.Dispose()
    BitmapRounded.Dispose()
    g.Dispose()
    BitmapBase.Dispose()
  End Sub

#End Region

#Region "| AUX PAGE }"

#Region "| Blank }"

  ''' <summary>
  ''' Prints nothing and ends the page sequence.
  ''' </summary>
  Private Sub AuxPageBlank_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
    e.HasMorePages = False
  End Sub

#End Region

#Region "| Ad }"

  Private Sub AuxPageAd_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
    ' The usable height leaves out TopOfPageY, which is already taken by the page top.
    Dim DocSize As New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height - TopOfPageY)
    PrintGutterLeft = CalcGutter(PageCount)
    Dim Scale As Single = CalcScale(InResourceParams.PaperSize)

    ' PrintY is captured once so every tile restarts from the same height rather than from where
    ' the previous tile ended.
    Dim YstartAd As Single = PrintY

    Dim Section As Integer
    ' Odd pages use ad section 1 and even pages use section 2; e.g. page 3 gives section 1 and
    ' page 4 gives section 2.
    If ModCommon.IsOdd(PageCount) Then
      Section = 1
    Else
      Section = 2
    End If

    For Row = 0 To LayoutRowMax - 1
      ' Tiles split the full page bounds evenly; e.g. a height of 1100 with two rows gives offsets
      ' 0 and 550.
      LayoutOffsetY = Row * PdocLocal.DefaultPageSettings.Bounds.Height / LayoutRowMax
      For Col = 0 To LayoutColMax - 1
        LayoutOffsetX = Col * PdocLocal.DefaultPageSettings.Bounds.Width / LayoutColMax
        PrintY = YstartAd
        AuxPageAd_PrintPage_Ad(e.Graphics, DocSize, Scale, LayoutOffsetX + PrintMarginLeft, Section)
      Next
    Next
  End Sub

  ''' <summary>
  ''' Prints one ad tile: the first image verbiage of the section if any, then the titles and the
  ''' App verbiage lines.
  ''' </summary>
  Private Sub AuxPageAd_PrintPage_Ad(ByVal g As Graphics, ByVal DocSize As Size, ByVal Scale As Single, ByVal Xstart As Single, ByVal Section As Integer)

    Dim Verbiages As List(Of StructVerbiage)
    Verbiages = VerbiageGetFromCsv(EnumDivision.None, Nothing, EnumResource.AuxPageAd.ToString, EnumSubTag.Image.ToString, Section, InResourceParams.PaperSize, Scale, InResourceParams.ColorFlag)
    If Verbiages.Count > 0 Then
      VerbiageImagePrint(g, DocSize, Scale, Verbiages(0))
    End If

    Verbiages = VerbiageGetFromCsv(EnumDivision.None, Nothing, EnumResource.AuxPageAd.ToString, EnumSubTag.App.ToString, Section, InResourceParams.PaperSize, Scale, InResourceParams.ColorFlag)
    If Verbiages.Count > 0 Then
      ' The titles are printed before the App text, so the text follows them on the page.
      PreTitle_PrintPage_PrintTitles(g, DocSize, Scale, vbNullString, 1, "")
      Dim tmpList As New List(Of String)

      ' VerbiagesPrint returns the formatted lines, and PrintLines renders them on the same
      ' Graphics.
      tmpList.AddRange(VerbiagesPrint(g, Scale, Verbiages, LayoutOffsetX, DocSize.Width))

      Dim ParsedLines As String() = tmpList.ToArray
      PrintLines(g, ParsedLines)
    End If
  End Sub

#End Region

#Region "| Forward }"

  Private Sub AuxPageForward_Init()
    ' IMax holds the number of forward sections, which AuxPageForward_PrintPage compares with
    ' ResourcePageCount to decide whether another page follows.
    IMax = AuxPageMaxSection(EnumDivision.None, EnumResource.AuxPageForward)
  End Sub

  Private Sub AuxPageForward_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
    Dim DocSize As New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height - TopOfPageY)
    PrintGutterLeft = CalcGutter(PageCount)
    Dim Scale As Single = CalcScale(InResourceParams.PaperSize)

    ' A start of 0 means forward pages ignore the incoming PrintY and begin at the top of each
    ' tile.
    Dim YstartForward As Single = 0
    ' The section printed on this page equals ResourcePageCount, so page n of the forward prints
    ' section n.
    Dim Section As Integer = ResourcePageCount

    Dim Verbiages As List(Of StructVerbiage)
    Verbiages = VerbiageGetFromCsv(EnumDivision.None, Nothing, EnumResource.AuxPageForward.ToString, Nothing, Section, InResourceParams.PaperSize, Scale, InResourceParams.ColorFlag)
    If Verbiages.Count > 0 Then

      For Row = 0 To LayoutRowMax - 1
        LayoutOffsetY = Row * PdocLocal.DefaultPageSettings.Bounds.Height / LayoutRowMax

        For Col = 0 To LayoutColMax - 1
          PrintY = LayoutOffsetY + YstartForward
          LayoutOffsetX = Col * PdocLocal.DefaultPageSettings.Bounds.Width / LayoutColMax

          ' Resetting the counter in each tile makes enumerated items restart their numbering in
          ' every tile.
          EnumerationCounter = 0

          ' A Y marker carrying the tile's start is printed before any verbiage so later lines
          ' begin at that height.
          PrintLines(e.Graphics, {$"├Y{PrintY}┤"})

          For Each Verbiage In Verbiages
            If Verbiage.SubTag = EnumSubTag.Image.ToString Then
              VerbiageImagePrint(e.Graphics, DocSize, Scale, Verbiage, True)
            Else
              If Verbiage.SubTag = EnumSubTag.Divider.ToString Then
                Dim PenDivider As New Pen(Color.Black, 2)
                PenDivider.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                ' The divider starts at the margin plus the tile offset plus the first tab stop,
                ' and at the verbiage's own vertical start. It runs one document width to the
                ' right and drops 2 pixels.
                Dim x1 As Integer = PrintMarginLeft + LayoutOffsetX + Verbiage.Tabxs(0)
                Dim y1 As Integer = PrintMarginTop + LayoutOffsetY + Verbiage.YstartVert
                e.Graphics.DrawLine(PenDivider, x1, y1, x1 + DocSize.Width, y1 + 2)
                PenDivider.Dispose()
              Else
                ' Each text verbiage is printed alone, preceded by the current Y marker, so it
                ' continues from PrintY after any image or divider before it.
                Dim tmpVerbiages As New List(Of StructVerbiage)
                tmpVerbiages.Add(Verbiage)
                Dim tmpList As New List(Of String)
                tmpList.Add($"├Y{PrintY}┤")
                tmpList.AddRange(VerbiagesPrint(e.Graphics, Scale, tmpVerbiages, LayoutOffsetX, DocSize.Width))
                PrintLines(e.Graphics, tmpList.ToArray)
              End If
            End If
          Next
        Next
      Next
    End If

    ' With IMax 3, pages with ResourcePageCount 1 and 2 ask for more, and at 3 HasMorePages keeps
    ' its default of False.
    If ResourcePageCount < IMax Then
      e.HasMorePages = True
    End If

  End Sub

#End Region

#Region "| Instructions }"

  ''' <summary>
  ''' Prints the breakdown chart only when a Chart verbiage exists. Instructions come from the
  ''' current division's section 1, while the Chart and About verbiages use no division and section
  ''' 0.
  ''' </summary>
  Private Sub AuxPageBreakdown_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
    Dim DocSize As New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height - TopOfPageY)
    PrintGutterLeft = CalcGutter(PageCount)
    Dim Scale As Single = CalcScale(InResourceParams.PaperSize)

    Dim YstartInstructions As Single = PrintY

    Dim vInstructions As List(Of StructVerbiage) = VerbiageGetFromCsv(InResourceParams.Division, Nothing, EnumResource.AuxPageBreakdown.ToString, EnumSubTag.Instructions.ToString, 1, InResourceParams.PaperSize, Scale, InResourceParams.ColorFlag)
    Dim vChart As List(Of StructVerbiage) = VerbiageGetFromCsv(EnumDivision.None, Nothing, EnumResource.AuxPageBreakdown.ToString, EnumSubTag.Chart.ToString, 0, InResourceParams.PaperSize, Scale, InResourceParams.ColorFlag)

    If vChart.Count > 0 Then
      Dim vAbout As List(Of StructVerbiage) = VerbiageGetFromCsv(EnumDivision.None, Nothing, EnumResource.AuxPageBreakdown.ToString, EnumSubTag.About.ToString, 0, InResourceParams.PaperSize, Scale, InResourceParams.ColorFlag)

      For Row = 0 To LayoutRowMax - 1
        LayoutOffsetY = Row * PdocLocal.DefaultPageSettings.Bounds.Height / LayoutRowMax
        For Col = 0 To LayoutColMax - 1
          LayoutOffsetX = Col * PdocLocal.DefaultPageSettings.Bounds.Width / LayoutColMax
          PrintY = YstartInstructions
          ' Each tile draws the instructions and the chart table first, then the About text below
          ' them.
          AuxPageBreakdown_PrintPage_Chart(e.Graphics, DocSize, Scale, LayoutOffsetX + PrintMarginLeft, vInstructions, vChart)

          If vAbout.Count > 0 Then
            Dim tmpList As New List(Of String)
            tmpList.AddRange(VerbiagesPrint(e.Graphics, Scale, vAbout, LayoutOffsetX, DocSize.Width))
            PrintLines(e.Graphics, tmpList.ToArray)
          End If
        Next
      Next
    End If

  End Sub

  ''' <summary>
  ''' Draws an optional pre-title image, the instructions, any skip lines, then a four-column table
  ''' with a header row and one row for each block or breakdown, leaving PrintY at the table's
  ''' bottom.
  ''' </summary>
  Private Sub AuxPageBreakdown_PrintPage_Chart(ByVal g As Graphics, ByVal DocSize As Size, ByVal Scale As Single, ByVal Xstart As Single, ByVal Instructions As List(Of StructVerbiage), ByVal Chart As List(Of StructVerbiage))

    Select Case ModCommon.ModInfo.Orgcodex
      Case EnumOrgcodex.BBT, EnumOrgcodex.BBB, EnumOrgcodex.AG, EnumOrgcodex.BQF,
            EnumOrgcodex.CMA, EnumOrgcodex.NAZ, EnumOrgcodex.SIM
        Dim v As List(Of StructVerbiage) = VerbiageGetFromCsv(InResourceParams.Division, Nothing, EnumResource.PreTitle.ToString, EnumSubTag.Image.ToString, 0, InResourceParams.PaperSize, Scale, InResourceParams.ColorFlag)
        If v.Count > 0 Then
          VerbiageImagePrint(g, DocSize, Scale, v(0), True)
        End If

      Case Else
    End Select

    Dim tmpList As New List(Of String)

    ' The instructions print only when the first one has text, so an empty instructions entry adds
    ' no blank lines.
    If Instructions.Count > 0 AndAlso Instructions(0).Texts.Length > 0 Then
      tmpList.AddRange(VerbiagesPrint(g, Scale, Instructions, LayoutOffsetX, DocSize.Width))
    End If

    ' Chart(0) is read without a count check; the caller calls this only when vChart is not empty.
    If Chart(0).SkipLines > 0 Then
      tmpList.Add(ModRtz.RtzFontx(EnumSettingsFonts.Standard, Chart(0).FontSize))
      tmpList.AddRange(VerbiagesAddSkipLines(Chart(0).SkipLines))
    End If
    PrintLines(g, tmpList.ToArray)

    Dim Ytop As Single = LayoutOffsetY + PrintMarginTop + PrintY
    ' These are the default widths. Only AG changes them, widening the first column to 120; at
    ' scale 1 the totals are 310 and 370.
    Dim ColWidth1 As Integer = 60
    Dim ColWidth2 As Integer = 130
    Dim ColWidth3 As Integer = 60
    Dim ColWidth4 As Integer = 60
    Select Case ModCommon.ModInfo.Orgcodex
      Case EnumOrgcodex.FM, EnumOrgcodex.BBB, EnumOrgcodex.BQF
        ColWidth1 = 60
        ColWidth2 = 130
        ColWidth3 = 60
        ColWidth4 = 60
      Case EnumOrgcodex.AG
        ColWidth1 = 120
        ColWidth2 = 130
        ColWidth3 = 60
        ColWidth4 = 60
    End Select
    ' The Integer widths are multiplied by a Single and stored back as Integer, so each is
    ' rounded; e.g. 130 × 0.85 = 110.5 rounds to even, giving 110.
    ColWidth1 *= Scale
    ColWidth2 *= Scale
    ColWidth3 *= Scale
    ColWidth4 *= Scale
    Dim WidthTotal As Integer = ColWidth1 + ColWidth2 + ColWidth3 + ColWidth4
    ' The table is centred in the tile; e.g. a width of 600 with a total of 310 starts at Xstart +
    ' 145.
    Dim Xstartx As Single = Xstart + ((DocSize.Width / 2) - (WidthTotal / 2))

    Dim c As ModRtz.StructCluster = ModRtz.ClusterInit
    c.Y = Ytop
    c.FontBody = New Font(ModSettings.SettingsFonts(0, 0).Font.Name, Chart(0).FontSize)
    ' Rows are 1.5 times the font height; e.g. a font height of 20 gives rows of 30.
    Dim RowHeight As Integer = CInt(c.FontBody.Height * 1.5)
    c.TotalHeightBody = RowHeight
    Dim x As Single
    x = Xstartx
    ' The header cells are placed left to right, with x advancing by each width. The body rows
    ' later copy X and Width from these cells so their columns line up.
    For z = 0 To 3
      Dim Cell As ModRtz.StructCell = ModRtz.CellInit
      Cell.X = x
      Cell.BorderWidth = 0.5
      Select Case z
        Case 0
          Cell.Width = ColWidth1
          Cell.Body.Text = OrgcodexVerbiage(EnumVerbiage.BlockMonth)
        Case 1
          Cell.Width = ColWidth2
          Cell.Body.Text = StudyTextLayoutTagText
        Case 2
          Cell.Width = ColWidth3
          Cell.Body.Text = "Verses"
        Case 3
          Cell.Width = ColWidth4
          Cell.Body.Text = OrgcodexVerbiage(EnumVerbiage.MemoryVerse)
      End Select
      c.Cells.Add(Cell)
      x += Cell.Width
    Next
    ' ClusterDraw returns the height it drew, which moves Ytop down for the first body row.
    Dim YHeight As Single = ClusterDraw(g, c)
    Ytop += YHeight

    Select Case ModCommon.ModInfo.Orgcodex
      Case EnumOrgcodex.FM, EnumOrgcodex.BBB, EnumOrgcodex.BQF
        ' FM, BBB and BQF get one row for each block from 1 to BreakdownBlockMax, mapped to a
        ' breakdown index through BreakdownxFromBlockx.
        Dim BlockMax As Integer = BreakdownBlockMax()
        For Blockx = 1 To BlockMax
          Dim ct As ModRtz.StructCluster = ModRtz.ClusterInit
          ct.Y = Ytop
          ct.Padding = 2
          ct.FontBody = c.FontBody
          ct.TotalHeightBody = RowHeight
          Dim Range As New ModSt.StructRange
          Range.Type = EnumRangeType.Breakdown
          Range.Breakdownx = BreakdownxFromBlockx(Blockx)
          For z = 0 To 3
            Dim Cell As ModRtz.StructCell = ModRtz.CellInit
            Cell.X = c.Cells(z).X
            Cell.Width = c.Cells(z).Width
            Cell.BorderWidth = 0.5
            Select Case z
              Case 0
                Cell.Body.Text = CStr(ModSt.TextData.Breakdowns(Range.Breakdownx).Blockx)
              Case 1
                Cell.Body.Text = ModSt.RefxsDescrip(ModSt.TextData.Breakdowns(Range.Breakdownx).Refxs, EnumRefStyle.Mini, False, True)
              Case 2
                Cell.Body.Text = CStr(ModSt.TextData.Breakdowns(Range.Breakdownx).Refxs.Count)
              Case 3
                ' The memory cell stays blank when MemoryDbRead returns Nothing.
                Dim Memorys() As ModSt.StructTextData.StructMemory = ModSt.MemoryDbRead(Range, EnumRangeFilter.Memory)
                If Not Memorys Is Nothing Then
                  Cell.Body.Text = Memorys.Length.ToString
                End If
            End Select
            ct.Cells.Add(Cell)
          Next
          Dim YHeightBlock As Single = ClusterDraw(g, ct)
          Ytop += YHeightBlock
        Next
      Case EnumOrgcodex.AG

        ' AG instead lists the filtered breakdowns, and the last filter flag is True only when the
        ' division name contains "XP5".
        Dim Breakdowns As List(Of StructBreakdown) = BreakdownsFilter(True, False, False, False, True, True, InResourceParams.Division.ToString.Contains("XP5"))
        For Each Breakdown In Breakdowns
          Dim ct As ModRtz.StructCluster = ModRtz.ClusterInit
          ct.Y = Ytop
          ct.Padding = 2
          ct.FontBody = c.FontBody
          ct.TotalHeightBody = RowHeight
          Dim Range As New ModSt.StructRange
          Range.Type = EnumRangeType.Breakdown
          Range.Breakdownx = Breakdown.Index
          For z = 0 To 3
            Dim Cell As ModRtz.StructCell = ModRtz.CellInit
            Cell.X = c.Cells(z).X
            Cell.Width = c.Cells(z).Width
            Cell.BorderWidth = 0.5
            Select Case z
              Case 0
                Cell.Body.Text = Breakdown.Description.Truncate("(").Trim
              Case 1
                ' The range runs from the breakdown's first refx to its last, so each breakdown
                ' needs at least one refx.
                Cell.Body.Text = ModSt.RefxFormat(Breakdown.Refxs(0), Breakdown.Refxs(Breakdown.Refxs.Count - 1), EnumRefStyle.Mini)
              Case 2
                Cell.Body.Text = Breakdown.Refxs.Count
              Case 3
                Dim Memorys() As ModSt.StructTextData.StructMemory = ModSt.MemoryDbRead(Range, EnumRangeFilter.Memory)
                If Not Memorys Is Nothing Then
                  Cell.Body.Text = Memorys.Length.ToString
                End If
            End Select
            ct.Cells.Add(Cell)
          Next
          Dim YHeight2 As Single = ClusterDraw(g, ct)
          Ytop += YHeight2
        Next
    End Select

    ' PrintY now holds the bottom of the last row, including the tile offset and top margin added
    ' to Ytop at the start, and the About text continues from there.
    PrintY = Ytop
  End Sub

#End Region

#Region "| Resource Chart }"

  ''' <summary>
  ''' Resets the print counters, fills HoldEntrys for the chosen chart, reads the chart settings
  ''' from the CSV, then shrinks the font until the chart fits the page limit.
  ''' </summary>
  Private Sub AuxPageChart_Init(ByVal Resource As EnumResource)
    AuxPageChartItemsPrinted = 0
    AuxPageChartPagesPrinted = 0
    Select Case Resource
      Case EnumResource.AuxPageChartChapters
        AuxPageChart_Init_Chapters()
      Case EnumResource.AuxPageChartVerses
        AuxPageChart_Init_Verses()
    End Select

    ' IMax is the number of entries to print.
    IMax = HoldEntrys.Length

    AuxPageChartParams = New StructAuxPageChartParams
    AuxPageChartParams.PageLimit = Val(VerbiageAssign(VerbiageGetFromCsv(InResourceParams.Division, Nothing, Resource.ToString, EnumSubTag.PageLimit.ToString, 0, InResourceParams.PaperSize, 0, InResourceParams.ColorFlag)))
    AuxPageChartParams.ColGroupMax = Val(VerbiageAssign(VerbiageGetFromCsv(InResourceParams.Division, Nothing, Resource.ToString, EnumSubTag.ColGroupMax.ToString, 0, InResourceParams.PaperSize, 0, InResourceParams.ColorFlag)))
    AuxPageChartParams.ColNames = New List(Of String)
    Dim tmp = VerbiageAssign(VerbiageGetFromCsv(InResourceParams.Division, Nothing, Resource.ToString, EnumSubTag.ColNames.ToString, 0, InResourceParams.PaperSize, 0, InResourceParams.ColorFlag))
    ' Column names are "~"-separated; e.g. "Chapter~Verses" gives two columns.
    AuxPageChartParams.ColNames.AddRange(tmp.Split("~"))
    Dim Scale As Single = CalcScale(InResourceParams.PaperSize)
    AuxPageChartParams.ColWidths = New List(Of Integer)
    tmp = VerbiageAssign(VerbiageGetFromCsv(InResourceParams.Division, Nothing, Resource.ToString, EnumSubTag.ColWidths.ToString, 0, InResourceParams.PaperSize, 0, InResourceParams.ColorFlag))
    For Each x In tmp.Split("~")
      ' Widths are scaled for the paper; e.g. "80" at scale 0.9 becomes 72.
      AuxPageChartParams.ColWidths.Add(Val(x) * Scale)
    Next
    AuxPageChartParams.RowHeightFactor = Val(VerbiageAssign(VerbiageGetFromCsv(InResourceParams.Division, Nothing, Resource.ToString, EnumSubTag.RowHeightFactor.ToString, 0, InResourceParams.PaperSize, 0, InResourceParams.ColorFlag)))
    AuxPageChartParams.RowMax = Val(VerbiageAssign(VerbiageGetFromCsv(InResourceParams.Division, Nothing, Resource.ToString, EnumSubTag.RowMax.ToString, 0, InResourceParams.PaperSize, 0, InResourceParams.ColorFlag)))
    AuxPageChartParams.RepeatOnPage = Val(VerbiageAssign(VerbiageGetFromCsv(InResourceParams.Division, Nothing, Resource.ToString, EnumSubTag.RepeatOnPage.ToString, 0, InResourceParams.PaperSize, 0, InResourceParams.ColorFlag)))

    ' The chart verbiage is read under PackageResources(PackageCount) rather than Resource, and at
    ' least one entry must exist for listVerbiages(0).
    Dim listVerbiages As List(Of StructVerbiage) = VerbiageGetFromCsv(InResourceParams.Division, Nothing, PackageResources(PackageCount).ToString, EnumSubTag.Chart.ToString, 0, InResourceParams.PaperSize, Scale, InResourceParams.ColorFlag)
    AuxPageChartParams.Verbiage = listVerbiages(0)
    Dim PdocMeasuring As New Printing.PrintDocument
    ' Measuring graphics from the default printer settings let row heights be computed before
    ' printing starts.
    Dim gMeasuring As Graphics = PdocMeasuring.PrinterSettings.CreateMeasurementGraphics

Recalc:
    ' Each pass disposes the previous font before building one at the current, possibly reduced,
    ' size.
    If AuxPageChartParams.Font IsNot Nothing Then AuxPageChartParams.Font.Dispose()
    AuxPageChartParams.Font = New Font(ModSettings.SettingsFonts(0, 0).Font.Name, AuxPageChartParams.Verbiage.FontSize)
    AuxPageChartParams.RowHeight = MeasureTextHeight(gMeasuring, "X", AuxPageChartParams.Font)
    ' The height of "X" is scaled by RowHeightFactor; e.g. 16 × 1.5 gives 24.
    AuxPageChartParams.RowHeight *= AuxPageChartParams.RowHeightFactor

    Dim RowMax As Integer
    ' A configured RowMax is used as given and skips shrinking. A RowMax of 0 means the row count
    ' is derived from 700 scaled pixels.
    If AuxPageChartParams.RowMax = 0 Then
      Dim RowAvailablePixels As Single = 700 * Scale
      ' E.g. 700 pixels at scale 1 with rows of 25 gives 28 rows.
      RowMax = Math.Floor(RowAvailablePixels / AuxPageChartParams.RowHeight)
    Else
      RowMax = AuxPageChartParams.RowMax
      GoTo ExitRecalc
    End If

    Dim PageCount As Integer = 1
    ' A PageLimit of 0 accepts any page count. Otherwise, 150 entries with 28 rows and 2 column
    ' groups fill 56 items per page, which needs 3 pages; a limit of 2 forces another pass.
    If AuxPageChartParams.PageLimit > 0 Then
      Dim itemsPerPage As Integer = RowMax * AuxPageChartParams.ColGroupMax
      PageCount = Math.Ceiling(HoldEntrys.Length / itemsPerPage)
      If PageCount <= AuxPageChartParams.PageLimit Then
        GoTo ExitRecalc
      End If
    Else
      GoTo ExitRecalc
    End If

    ' The font shrinks by half a point per pass until the chart fits the page limit.
    AuxPageChartParams.Verbiage.FontSize -= 0.5

    GoTo Recalc

ExitRecalc:
    ' The computed or configured row count is written back into the chart parameters.
    AuxPageChartParams.RowMax = RowMax
    gMeasuring.Dispose()
    PdocMeasuring.Dispose()
  End Sub

  ''' <summary>
  ''' Index 0 is skipped. Each chapter entry shows the chapter's Mini text, with its verse count as
  ''' the alternate display.
  ''' </summary>
  Private Sub AuxPageChart_Init_Chapters()
    Dim Chapters As New List(Of ModSt.StructEntry)
    For i = 1 To TextData.Chapters.Length - 1
      Dim entry As New ModSt.StructEntry
      entry.Text = TextData.Chapters(i).Mini
      entry.DisplayAlt = TextData.Chapters(i).VerseCount.ToString
      Chapters.Add(entry)
    Next
    HoldEntrys = Chapters.ToArray
  End Sub

  ''' <summary>
  ''' NAZ and SIM list every verse from index 1 with its memory type, CMA combines Memory and
  ''' Club300 records, and the others use Memory records for the selected range.
  ''' </summary>
  Private Sub AuxPageChart_Init_Verses()
    Dim tmpMemorys As New List(Of ModSt.StructTextData.StructMemory)

    Select Case ModCommon.ModInfo.Orgcodex
      Case EnumOrgcodex.NAZ, EnumOrgcodex.SIM
        For i = 1 To ModSt.TextData.Verses.Length - 1
          Dim VerseMemory As New ModSt.StructTextData.StructMemory
          VerseMemory.RefxLow = i
          VerseMemory.RefxHigh = i
          VerseMemory.Type = ModSt.TextData.Verses(i)._Memory
          tmpMemorys.Add(VerseMemory)
        Next

      Case EnumOrgcodex.CMA
        Dim rg() As ModSt.StructTextData.StructMemory
        rg = ModSt.MemoryDbRead(InResourceParams.Range, EnumRangeFilter.Memory)
        ' AddRange throws if MemoryDbRead returns Nothing.
        tmpMemorys.AddRange(rg)
        rg = ModSt.MemoryDbRead(InResourceParams.Range, EnumRangeFilter.Club300)
        tmpMemorys.AddRange(rg)

      Case Else
        Dim rg() As ModSt.StructTextData.StructMemory
        rg = ModSt.MemoryDbRead(InResourceParams.Range, EnumRangeFilter.Memory)
        tmpMemorys.AddRange(rg)
    End Select

    Dim tmpEntrys As New List(Of ModSt.StructEntry)
    For Each Memory In tmpMemorys
      Dim entry As New ModSt.StructEntry
      ' Each entry gets one location spanning RefxLow to RefxHigh and shows the range in mini
      ' reference style.
      ReDim entry.Locations(0)
      entry.Locations(0).Refx = Memory.RefxLow
      entry.Locations(0).RefxTo = Memory.RefxHigh
      entry.Text = ModSt.RefxFormat(Memory.RefxLow, Memory.RefxHigh, EnumRefStyle.Mini)
      tmpEntrys.Add(entry)
    Next
    HoldEntrys = tmpEntrys.ToArray
  End Sub

  Private Sub AuxPageChart_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
    Dim DocSize As New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height - TopOfPageY)
    PrintGutterLeft = CalcGutter(PageCount)
    Dim Scale As Single = CalcScale(InResourceParams.PaperSize)

    Dim YstartChart As Single = PrintY

    Dim PrintEnd As Integer
    For Row = 0 To LayoutRowMax - 1
      LayoutOffsetY = Row * PdocLocal.DefaultPageSettings.Bounds.Height / LayoutRowMax
      For Col = 0 To LayoutColMax - 1
        LayoutOffsetX = Col * PdocLocal.DefaultPageSettings.Bounds.Width / LayoutColMax
        PrintY = YstartChart
        ' Every tile in a row starts at the same AuxPageChartItemsPrinted, passing Col so the
        ' chart routine can pick its place.
        PrintEnd = AuxPageChart_PrintPage_Chart(e.Graphics, DocSize, Scale, Col, LayoutOffsetX + PrintMarginLeft + PrintGutterLeft, LayoutOffsetY + PrintMarginTop, AuxPageChartItemsPrinted)
      Next
      ' After each row of tiles only the PrintEnd returned for the last column is added to the
      ' running count.
      AuxPageChartItemsPrinted += PrintEnd
    Next

    ' Another page is requested while fewer items have been printed than HoldEntrys holds.
    If AuxPageChartItemsPrinted < HoldEntrys.Length Then
      e.HasMorePages = True
    End If

  End Sub

#End Region

#End Region

#Region "| Structures }"

#Region "| Links }"

#End Region

#Region "| Record Types }"

#End Region

#End Region

End Module
