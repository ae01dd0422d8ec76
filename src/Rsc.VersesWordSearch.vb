' Lays out printed pages for several verse-list resources and builds a word-search grid, all
' through state shared across the Rsc module. Each Init routine fills HoldEntrys and IMax from
' HoldRefxs, and must run before its PrintPage routine. Each PrintPage call resumes at the shared
' IStart and draws entries until the next one would reach the footer area. It then sets
' HasMorePages and stores the stopping entry back in IStart for the next page. WordSearch_Process
' repeatedly picks unused Blanks answers and hands them to WordSearch_GridCheck, which both tests
' a placement and commits it into WordSearchGrid, GridUsedWords, WordSearchPt and BlanksAssigned.
Partial Module Rsc

#Region "Variables"

#End Region

#Region "Custom"

  Private Sub Custom_PrintPage(e As Printing.PrintPageEventArgs)

    ' The block height excludes the space above TopOfPageY; only its width is used below, for the
    ' header and footer.
    Dim BlockSize As New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height - TopOfPageY)

    PrintGutterLeft = CalcGutter(PageCount)

    Dim Heading As String = String.Empty
    ' Only AlphabeticalQuotesForSituations gets a title; any other CustomConfig prints an empty
    ' heading.
    Select Case CustomConfig
      Case EnumCustomConfig.AlphabeticalQuotesForSituations
        Heading = "Alphabetical Quotes for Situations"
    End Select

    Dim FontSize As Single
    Dim LineLength As Single
    Dim MarginGut As Single
    ' Sizes are picked per paper size; any other paper size leaves all three values at zero.
    Select Case InResourceParams.PaperSize
      Case ModPrint.EnumPaperSize.Letter
        FontSize = 11
        LineLength = 725
        MarginGut = 7
      Case ModPrint.EnumPaperSize.Executive, ModPrint.EnumPaperSize.HalfLetter
        FontSize = 9
        LineLength = 450
        MarginGut = 5
    End Select

    Dim LeftPosMargin As Integer = 0
    Dim LeftPosTextXref As Integer = 25

    Dim FontMain As New Font(ModSettings.SettingsFonts(ModSettings.EnumSettingsFonts.Standard, 0).Font.Name, FontSize)
    ' The height of a single "X" serves as the per-line height in the fit test below, so every
    ' wrapped line is assumed to be one standard line tall.
    Dim Height As Integer = CInt(ModCommon.MeasureTextHeight(e.Graphics, "X", FontMain))
    FontMain.Dispose()
    Dim HeaderYBuffer As Single = PrintHeaderAlternatingHeight()

    ' Each layout column restarts from this same entry, so with more than one column the same
    ' entries are laid out again at the next horizontal offset.
    Dim IStartBefore As Integer = IStart
    For ColCnt As Integer = 0 To LayoutColMax - 1

      ' Columns split the full page width evenly; for example, with 2 columns on an 850-wide page,
      ' column 1 starts at x = 425.
      LayoutOffsetX = CInt((ColCnt * PdocLocal.DefaultPageSettings.Bounds.Width) / LayoutColMax)

      PrintHeaderAlternating(e.Graphics, Heading, "", PrintedPageCount, BlockSize.Width, 0, True, TopOfPageY, FillerPageFlag, True, False)

      PrintY = HeaderYBuffer
      IStart = IStartBefore

      ' A filler page gets its header and footer but no entries.
      If FillerPageFlag = False Then

        Dim IEnd As Integer = IMax - 1
        For I As Integer = IStart To IEnd

          ModCommon.UpdateProgress(True, I, IMax, "")

          Dim OutRtfx As New List(Of String)
          Select Case CustomConfig
            Case EnumCustomConfig.AlphabeticalQuotesForSituations
              ' The text and cross-reference fonts differ only in the fourth RtzFontx argument.
              Dim TextFont As String = ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, FontSize, 0, 0, 0)
              Dim XrefFont As String = ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, FontSize, 0, -1, 0)
              ' The entry text and its DisplayAlt line are wrapped separately, each to the line
              ' length left after its own indent (0 and 25), then placed at their columns and
              ' joined so the fit test counts both.
              Dim OutRtf() As String = ModRtz.RtzParse(e.Graphics, True, TextFont & HoldEntrys(I).Text, LineLength - LeftPosMargin, 0, 0, False, False)
              Dim OutRtfXref() As String = ModRtz.RtzParse(e.Graphics, True, XrefFont & HoldEntrys(I).DisplayAlt, LineLength - LeftPosTextXref, 0, 0, False, False)
              ModRtz.RtzLinesX(OutRtf, LayoutOffsetX + LeftPosMargin)
              ModRtz.RtzLinesX(OutRtfXref, LayoutOffsetX + LeftPosTextXref)
              OutRtfx.AddRange(OutRtf)
              OutRtfx.AddRange(OutRtfXref)
          End Select

          ' For example, with Height 15, four lines, PrintY 900, a bounds height of 1000, a footer
          ' height of 40 and a gap of 10: 60 + 900 = 960 is above 950, so this entry moves to the
          ' next page.
          If OutRtfx.Count * Height + PrintY > LayoutMarginBounds.Height - PrintFooterHeight - PrintFooterGap Then ' Test to see if we can fit in additional line & footer
            ' IEnd keeps the index of the entry that did not fit, so the next page starts with it.
            IEnd = I
            e.HasMorePages = True
            Exit For
          End If

          PrintLines(e.Graphics, OutRtfx.ToArray, 0)

          ' MarginGut adds the vertical gap between entries (7 on Letter, 5 on the smaller sizes).
          PrintY += MarginGut

        Next

        ' If the loop ends without a break, IEnd stays at IMax - 1 and HasMorePages stays false.
        IStart = IEnd

      End If

      ' The footer is drawn once per layout column.
      If InResourceParams.FooterFlag Then
        ' The footer is permitted only when running as NorvoVex and prohibited otherwise.
        Dim FooterMode As ModListViewExReport.EnumReportsFooter = ModListViewExReport.EnumReportsFooter.Prohibited
        If ModCommon.ProgInfo.Id = ModCommon.EnumProgId.NorvoVex Then
          FooterMode = ModListViewExReport.EnumReportsFooter.Permitted
        End If
        PrintFooter(e, FooterMode, "", ModSettings.EnumSettingsFonts.Standard, BlockSize.Width, e.MarginBounds.Height, True, FillerPageFlag)
      End If

    Next

    ' When printing would end on an odd page count and even page counts are requested for the
    ' matching program id, one more blank filler page is requested; FillerPageFlag then suppresses
    ' the entries on it.
    If (Not e.HasMorePages) And IsOdd(PageCount) And InResourceParams.MakePageCountEvenFlag And ProgInfo.Id = ModCommon.EnumProgId.Georg Then
      FillerPageFlag = True
      e.HasMorePages = True
    End If

    ' Sample check
    SampleCheck(e, PageCount, 1)

  End Sub

#End Region

#Region "VersesFull"

  ''' <summary>
  ''' Builds HoldEntrys from HoldRefxs according to the chosen config, then sets IMax to the entry
  ''' count. A config outside the listed cases leaves HoldEntrys as it was.
  ''' </summary>
  Private Sub VersesFull_Init(ByVal TempConfig As EnumVersesFullConfig)

    VersesFullConfig = TempConfig

    Dim HoldEntrysList As New List(Of ModSt.StructEntry)
    Select Case VersesFullConfig

      Case EnumVersesFullConfig.MemoryBw, EnumVersesFullConfig.MemoryColor
        Select Case ModCommon.ModInfo.Orgcodex
          Case ModCommon.EnumOrgcodex.FM
            ' When Orgcodex is FM, Memory and ConsecStart verses each start an entry, and a
            ' ConsecEnd verse closes the most recently added one. The range is then printed by
            ' walking Refx to RefxTo. A ConsecEnd therefore needs an earlier entry in the list, or
            ' the index Count - 1 is out of range.
            For Each iM As Integer In HoldRefxs
              Select Case ModSt.TextData.Verses(iM)._Memory
                Case ModSt.EnumRangeFilter.Memory, ModSt.EnumRangeFilter.ConsecStart
                  Dim TempEntry As New ModSt.StructEntry
                  TempEntry.Locations = New ModSt.StructLocation() {New ModSt.StructLocation()}
                  TempEntry.Locations(0).Refx = iM
                  HoldEntrysList.Add(TempEntry)
                Case ModSt.EnumRangeFilter.ConsecEnd
                  HoldEntrysList(HoldEntrysList.Count - 1).Locations(0).RefxTo = iM
              End Select
            Next
          Case Else
            For Each iM As Integer In HoldRefxs
              ' Other codes give every verse with any memory marking its own single-verse entry.
              If ModSt.TextData.Verses(iM)._Memory <> ModSt.EnumRangeFilter.None Then
                Dim TempEntry As New ModSt.StructEntry
                TempEntry.Locations = New ModSt.StructLocation() {New ModSt.StructLocation()}
                TempEntry.Locations(0).Refx = iM
                HoldEntrysList.Add(TempEntry)
              End If
            Next
        End Select

        HoldEntrys = HoldEntrysList.ToArray

      Case EnumVersesFullConfig.AlphabeticalBw
        Select Case ModCommon.ModInfo.Orgcodex
          Case ModCommon.EnumOrgcodex.MACSA
            ' When Orgcodex is MACSA, only verses marked Memory are listed; for other codes every
            ' verse in HoldRefxs is listed. In both cases the parsed verse text is kept for the
            ' alphabetical sort.
            For Each iM As Integer In HoldRefxs
              Select Case ModSt.TextData.Verses(iM)._Memory
                Case ModSt.EnumRangeFilter.Memory
                  Dim TempEntry As New ModSt.StructEntry
                  TempEntry.Locations = New ModSt.StructLocation() {New ModSt.StructLocation()}
                  TempEntry.Locations(0).Refx = iM
                  TempEntry.Text = ModSt.ParseWords(ModSt.TextData.Verses(iM).Text, 0, 0, False, False)
                  HoldEntrysList.Add(TempEntry)
              End Select
            Next
          Case Else
            For Each iM As Integer In HoldRefxs
              Dim TempEntry As New ModSt.StructEntry
              TempEntry.Locations = New ModSt.StructLocation() {New ModSt.StructLocation()}
              TempEntry.Locations(0).Refx = iM
              TempEntry.Text = ModSt.ParseWords(ModSt.TextData.Verses(iM).Text, 0, 0, False, False)
              HoldEntrysList.Add(TempEntry)
            Next
        End Select
        HoldEntrys = HoldEntrysList.ToArray
        ' The alphabetical sort runs only for AlphabeticalBw; the memory configs keep HoldRefxs
        ' order.
        Array.Sort(HoldEntrys, New ModSt.IComparerSortEntry(ModCommon.EnumSortOrder.Alpha))

    End Select

    ' IMax is a count here, and the print loop runs to IMax - 1.
    IMax = HoldEntrys.Length

  End Sub

  Private Sub VersesFull_PrintPage(ByVal e As Printing.PrintPageEventArgs)

    Dim BlockSize As New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height - TopOfPageY)

    PrintGutterLeft = CalcGutter(PageCount)

    Dim Heading As String = String.Empty
    Select Case VersesFullConfig
      Case EnumVersesFullConfig.MemoryBw, EnumVersesFullConfig.MemoryColor
        Heading = ModPhrase.VerbiageForMemoryVerse()
      Case EnumVersesFullConfig.AlphabeticalBw
        Select Case ModCommon.ModInfo.Orgcodex
          Case ModCommon.EnumOrgcodex.MACSA
            Heading = "FTVs Alphabetized"
          Case Else
            Heading = "Alphabetical Scripture Portion"
        End Select
    End Select

    Dim FontSize As Single
    Dim FontSizeText As Single
    Dim LineLength As Single
    Dim MarginGut As Single
    Select Case InResourceParams.PaperSize
      Case ModPrint.EnumPaperSize.Letter
        FontSize = 9
        FontSizeText = 11
        LineLength = 725
        MarginGut = 7
      Case ModPrint.EnumPaperSize.Executive, ModPrint.EnumPaperSize.HalfLetter
        FontSize = 8
        FontSizeText = 9
        LineLength = 450
        MarginGut = 5
    End Select

    ' Indents scale with the text font size. At 11 pt the values are 0, 22 and 110; at 9 pt they
    ' are 0, 18 and 90.
    Dim LeftPosMargin As Integer = CInt(0 * (FontSizeText / 10))
    Dim LeftPosTextRtz As Integer = CInt(20 * (FontSizeText / 10))
    Dim LeftPosTextRef As Integer = CInt(100 * (FontSizeText / 10))
    ' Alphabetical output has no reference column, so the verse text starts at the margin.
    If VersesFullConfig = EnumVersesFullConfig.AlphabeticalBw Then LeftPosTextRef = LeftPosMargin
    ' Without memory verses the symbol column is dropped. For example, on Letter the text starts
    ' at 110 - 22 = 88 and the reference at 0.
    If ModSt.MemoryVersesFound = False Then
      LeftPosTextRef -= LeftPosTextRtz
      LeftPosTextRtz = 0 ' Don't indent if no memory verses show up on the page
    End If

    ' Verse text wraps to the width right of its start column, e.g. 725 - 110 = 615 on Letter.
    Dim LineLengthNew As Single = LineLength - LeftPosTextRef
    Dim PeoplePlacesFlag As Boolean
    Select Case ModCommon.ModInfo.Orgcodex
      Case ModCommon.EnumOrgcodex.ASV, ModCommon.EnumOrgcodex.NASA, ModCommon.EnumOrgcodex.AACS
        PeoplePlacesFlag = True
    End Select

    Dim Height As Integer = CInt(ModCommon.MeasureTextHeight(e.Graphics, "X", New Font(ModSettings.SettingsFonts(ModSettings.EnumSettingsFonts.Standard, 0).Font.Name, FontSizeText)))
    Dim HeaderYBuffer As Single = PrintHeaderAlternatingHeight()

    Dim IStartBefore As Integer = IStart
    For ColCnt As Integer = 0 To LayoutColMax - 1

      LayoutOffsetX = CInt((ColCnt * PdocLocal.DefaultPageSettings.Bounds.Width) / LayoutColMax)

      PrintHeaderAlternating(e.Graphics, Heading, "", PrintedPageCount, BlockSize.Width, 0, True, TopOfPageY, FillerPageFlag, True, False)

      PrintY = HeaderYBuffer
      IStart = IStartBefore

      If FillerPageFlag = False Then

        Dim IEnd As Integer = IMax - 1
        For I As Integer = IStart To IEnd

          ModCommon.UpdateProgress(True, I, IMax, "")

          Dim EnableColor As Boolean = False

          Dim TempHilite As New ModSt.StructHiliteMode
          TempHilite.Mode = ModRtz.EnumHiliteMode.Keywords
          TempHilite.PeoplePlacesFlag = PeoplePlacesFlag

          ' Highlighting is built for the entry's first verse only.
          TempHilite.Refxs = ModSt.RefxsInit(HoldEntrys(I).Locations(0).Refx, 0)

          Select Case VersesFullConfig
            Case EnumVersesFullConfig.MemoryBw, EnumVersesFullConfig.AlphabeticalBw
              TempHilite.Style = ModRtz.EnumHiliteStyle.KeywordsBar
            Case EnumVersesFullConfig.MemoryColor
              TempHilite.Style = ModRtz.EnumHiliteStyle.KeywordsRoundInverse
              EnableColor = True
          End Select

          Dim InText As String = String.Empty
          Select Case ModCommon.ModInfo.Orgcodex
            Case ModCommon.EnumOrgcodex.FM
              Dim TempRefxTo As Integer = HoldEntrys(I).Locations(0).RefxTo
              ' RefxTo is an Integer, so an unset value compares equal to Nothing (0), and the
              ' range collapses to the single start verse.
              If TempRefxTo = Nothing Then TempRefxTo = HoldEntrys(I).Locations(0).Refx
              For ICnt As Integer = HoldEntrys(I).Locations(0).Refx To TempRefxTo
                ' Each verse in the range is preceded by its number in parentheses, separated from
                ' earlier text by StringAddDelim; this text is not passed through HiliteFormat.
                StringAddDelim(InText, " (" & ModSt.TextData.Verses(ICnt).Nbr.ToString & ") ")
                InText &= ModSt.TextData.Verses(ICnt).Text
              Next
            Case Else
              Dim VerseText As String = ModSt.TextData.Verses(HoldEntrys(I).Locations(0).Refx).Text
              InText = ModSt.HiliteFormat(VerseText, TempHilite, Nothing, False, Nothing, Nothing, 0, FontSizeText, "")
          End Select

          Dim OutRtfPre As String = String.Empty
          Dim OutRtfPost As String = String.Empty
          Dim OutRtfIndentFirst As Single = 0
          ' The dot-leader token sits 2 units left of the text column, in this layout column.
          Dim DotLeader As String = "├RtzDots" & (LayoutOffsetX + LeftPosTextRef - 2).ToString & "┤"
          Select Case VersesFullConfig
            Case EnumVersesFullConfig.AlphabeticalBw
              Select Case ModCommon.ModInfo.Orgcodex
                Case ModCommon.EnumOrgcodex.MACSA
                  ' MACSA alphabetical entries carry their reference at the end of the text,
                  ' indent the first line by 50, and drop the dot leader.
                  InText = InText & " (" & ModSt.TextData.Verses(HoldEntrys(I).Locations(0).Refx).Ref & ")"
                  OutRtfIndentFirst = 50
                  DotLeader = String.Empty
              End Select
            Case Else
              Select Case ModCommon.ModInfo.Orgcodex
                Case ModCommon.EnumOrgcodex.FM
                  ' For FM the reference comes from RefxFormat over the whole Refx to RefxTo
                  ' range, placed at the margin.
                  OutRtfPost = "├X" & (LayoutOffsetX + LeftPosMargin).ToString & "┤" & ModRtz.RtzColorx(ModSettings.EnumSettingsColors.TextVerse, EnableColor) & ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, FontSize, 0, 0, 0) & ModSt.RefxFormat(HoldEntrys(I).Locations(0).Refx, HoldEntrys(I).Locations(0).RefxTo, ModSt.EnumRefStyle.Mini)
                Case Else
                  If ModSt.MemoryVersesFound Then
                    ' The range-filter symbol is added at the margin only when some memory verses
                    ' exist, matching the indent choice above.
                    OutRtfPre = "├X" & (LayoutOffsetX + LeftPosMargin).ToString & "┤" & ModSt.RangeFilterImageRtzFromRefx(ModCommon.ModInfo.Orgcodex, HoldEntrys(I).Locations(0).Refx, False, CInt(FontSize), False)
                  End If
                  OutRtfPost = "├X" & (LayoutOffsetX + LeftPosTextRtz).ToString & "┤" & ModRtz.RtzColorx(ModSettings.EnumSettingsColors.TextVerse, EnableColor) & ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, FontSize, -1, 0, 0) & ModSt.TextData.Verses(HoldEntrys(I).Locations(0).Refx).Ref
              End Select
          End Select

          Dim OutRtf() As String = ModRtz.RtzParse(e.Graphics, True, InText, LineLengthNew, 0, OutRtfIndentFirst, False, False)

          ' Same footer fit test as in Custom_PrintPage, using the wrapped line count of this
          ' entry.
          If OutRtf.Length * Height + PrintY > LayoutMarginBounds.Height - PrintFooterHeight - PrintFooterGap Then ' Test to see if we can fit in additional line & footer
            IEnd = I
            e.HasMorePages = True
            Exit For
          End If

          ' X positions are applied to the wrapped lines before the prefix is joined onto the
          ' first line, so the symbol, reference and dot leader print ahead of the first text
          ' line.
          ModRtz.RtzLinesX(OutRtf, LayoutOffsetX + LeftPosTextRef)
          OutRtf(0) = OutRtfPre & OutRtfPost & DotLeader & OutRtf(0)
          PrintLines(e.Graphics, OutRtf, 0)
          PrintY += MarginGut

        Next

        IStart = IEnd

      End If

      If InResourceParams.FooterFlag Then
        Dim FooterMode As ModListViewExReport.EnumReportsFooter = ModListViewExReport.EnumReportsFooter.Prohibited
        If ModCommon.ProgInfo.Id = ModCommon.EnumProgId.NorvoVex Then
          FooterMode = ModListViewExReport.EnumReportsFooter.Permitted
        End If
        PrintFooter(e, FooterMode, "", ModSettings.EnumSettingsFonts.Standard, BlockSize.Width, e.MarginBounds.Height, True, FillerPageFlag)
      End If

    Next

    If (Not e.HasMorePages) And IsOdd(PageCount) And InResourceParams.MakePageCountEvenFlag And ProgInfo.Id = ModCommon.EnumProgId.Georg Then
      FillerPageFlag = True
      e.HasMorePages = True
    End If

    ' Sample check
    SampleCheck(e, PageCount, 1)

  End Sub

#End Region

#Region "VersesPartial"

  ''' <summary>
  ''' Builds entries through JumpToEntry, sorted forward for unique beginnings or in reverse for
  ''' unique endings.
  ''' </summary>
  Private Sub VersesPartial_Init(ByVal TempConfig As EnumVersesPartialConfig)

    VersesPartialConfig = TempConfig

    Dim JumpTemp As ModSt.EnumJumpConfig
    Select Case VersesPartialConfig
      Case EnumVersesPartialConfig.UniqueBeginnings
        JumpTemp = ModSt.EnumJumpConfig.Alphabetical
      Case EnumVersesPartialConfig.UniqueEndings
        JumpTemp = ModSt.EnumJumpConfig.ReverseAlphabetical
    End Select

    HoldEntrys = ModSt.JumpToEntry(HoldRefxs, JumpTemp, False, "")

    ' Unlike the other Init routines, IMax holds the last index here, and VersesPartial_PrintPage
    ' loops through IMax inclusive.
    IMax = HoldEntrys.GetUpperBound(0)

  End Sub

  Private Sub VersesPartial_PrintPage(ByVal e As Printing.PrintPageEventArgs)

    Dim MarginGut As Integer = 50
    ' The block width adds the 50 gutter back after removing the left margin.
    Dim BlockSize As New Size(e.MarginBounds.Width - PrintMarginLeft + MarginGut, e.MarginBounds.Height + 100 - PrintMarginTop)
    PrintGutterLeft = CalcGutter(PageCount)

    Dim Heading As String = String.Empty
    Select Case ModCommon.ModInfo.Orgcodex
      Case ModCommon.EnumOrgcodex.OJT, ModCommon.EnumOrgcodex.OJTFD
        Heading = DivisionDescrip(InResourceParams.Division, False, True) & " – "
        Select Case VersesPartialConfig
          Case EnumVersesPartialConfig.UniqueBeginnings
            Heading &= " Unique Beginnings"
          Case EnumVersesPartialConfig.UniqueEndings
            Heading &= " Unique Endings"
        End Select
      Case Else
        Heading = "ADD TITLE"
    End Select

    Dim FontSizeXref As Single
    Dim FontSizeText As Single
    Dim EntryGap As Single
    Select Case InResourceParams.PaperSize
      Case ModPrint.EnumPaperSize.Letter
        FontSizeXref = 9
        FontSizeText = 11
        EntryGap = 7
      Case ModPrint.EnumPaperSize.Executive, ModPrint.EnumPaperSize.HalfLetter
        FontSizeXref = 8
        FontSizeText = 9
        EntryGap = 5
    End Select

    Dim MarginLeft As Integer = 10
    Dim Height As Single = ModCommon.MeasureTextHeight(e.Graphics, "X", New Font(ModSettings.SettingsFonts(ModSettings.EnumSettingsFonts.Standard, 0).Font.Name, FontSizeText))
    ' The reference column is sized from the width of a sample reference in the reference font.
    Dim TextWidthRef As Single = ModCommon.MeasureTextWidth(e.Graphics, "Xxx 99:99", New Font(ModSettings.SettingsFonts(ModSettings.EnumSettingsFonts.Standard, 0).Font.Name, FontSizeXref))
    ' Each page holds two text columns. Each is half the block width less the reference width and
    ' the 10 left margin, and the reference starts 3 past the text.
    Dim TextWidth As Single = (BlockSize.Width / 2) - TextWidthRef - MarginLeft
    Dim MarginGutNew As Single = 25
    Dim LeftPosTextRtz As Single = 0
    Dim XrefLeft As Single = TextWidth + 3

    Dim HeaderYBuffer As Single = PrintHeaderAlternatingHeight()

    Dim IStartBefore As Integer = IStart
    For ColCnt As Integer = 0 To LayoutColMax - 1

      LayoutOffsetX = CInt((ColCnt * PdocLocal.DefaultPageSettings.Bounds.Width) / LayoutColMax)

      PrintHeaderAlternating(e.Graphics, Heading, "", PrintedPageCount, BlockSize.Width, 0, True, TopOfPageY, FillerPageFlag, True, False)

      PrintY = HeaderYBuffer
      ' YHold keeps the top Y so the second text column can start again at the same height.
      Dim YHold As Integer = CInt(PrintY)
      IStart = IStartBefore

      If FillerPageFlag = False Then

        Dim Center As Integer = CInt(LayoutOffsetX + (BlockSize.Width / 2))
        Dim ColumnCnt As Integer = 0
        Dim LeftPosMargin As Integer = 0

        Dim IEnd As Integer = IMax
        For I As Integer = IStart To IEnd

          ModCommon.UpdateProgress(True, I, IMax, "")

          Dim LineFormatted As String = ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, FontSizeText, 0, 0, 0) & HoldEntrys(I).Text
          Dim OutRtf() As String = ModRtz.RtzParse(e.Graphics, True, LineFormatted, TextWidth, 0, MarginGutNew, False, False)
          Dim ColumnLine As String = String.Empty

          ' The first overflow moves to the right half of the page instead of ending it; only an
          ' overflow in the right half ends the page and sets HasMorePages.
          If OutRtf.Length * Height + PrintY > LayoutMarginBounds.Height - PrintFooterHeight - PrintFooterGap Then
            If ColumnCnt > 0 Then
              IEnd = I
              e.HasMorePages = True
              Exit For
            End If
            ColumnCnt += 1
            ' The right half starts 10 past the center line, measured from this layout column's
            ' offset.
            LeftPosMargin = CInt(Center - LayoutOffsetX + MarginLeft)
            ' A column-line token draws the divider at the center, from YHold down to the block
            ' height less the footer. A "├Y" token carrying YHold is placed with it before the
            ' entry.
            ColumnLine = "├ZColumnline" & 0 & "~" & Center.ToString & "~" & YHold.ToString & "~" & CInt(BlockSize.Height - YHold - PrintFooterHeight).ToString & "┤"
            ColumnLine &= "├Y" & YHold.ToString & "┤"
          End If

          For ICnt As Integer = 0 To OutRtf.Length - 1
            Dim Pos As Integer
            ' Any X token up to the first "┤" is stripped and replaced, so each line is placed by
            ' this code. The first line sits at the column start and continuation lines are
            ' indented by 25.
            If OutRtf(ICnt).Contains("├X") Then
              Dim PosClose As Integer = OutRtf(ICnt).IndexOf("┤")
              OutRtf(ICnt) = OutRtf(ICnt).Substring(PosClose + 1)
            End If
            If ICnt = 0 Then
              Pos = CInt(LayoutOffsetX + LeftPosMargin + LeftPosTextRtz)
            Else
              Pos = CInt(LayoutOffsetX + LeftPosMargin + LeftPosTextRtz + MarginGutNew)
            End If

            OutRtf(ICnt) = "├X" & Pos.ToString & "┤" & OutRtf(ICnt)
          Next

          OutRtf(0) = ColumnLine & OutRtf(0)

          Dim OutRtfXref As String = "├RtzDots" & (LayoutOffsetX + LeftPosMargin + XrefLeft - 2).ToString & "┤" &
                                     "├X" & (LayoutOffsetX + LeftPosMargin + XrefLeft).ToString & "┤" &
                                     ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, FontSizeXref, 0, 0, 0) & ModSt.TextData.Verses(HoldEntrys(I).Locations(0).Refx).Ref
          ' The reference, with its dot-leader token, is added after the entry's last wrapped
          ' line.
          OutRtf(OutRtf.Length - 1) &= OutRtfXref

          PrintLines(e.Graphics, OutRtf, 0)

          PrintY += EntryGap

        Next

        IStart = IEnd

      End If

    Next

    ' Requests a blank filler page under the same conditions as the other PrintPage routines; no
    ' footer is drawn in this layout.
    If (Not e.HasMorePages) And IsOdd(PageCount) And InResourceParams.MakePageCountEvenFlag And ProgInfo.Id = ModCommon.EnumProgId.Georg Then
      FillerPageFlag = True
      e.HasMorePages = True
    End If

    ' Sample check
    SampleCheck(e, PageCount, 1)

  End Sub

#End Region

#Region "WordSearch"

  ''' <summary>
  ''' Clears the grid, the used-word list and the start points, then places one answer per outer
  ''' pass. It ends once BlanksAssigned reaches BlanksMax, or when a pass finds no unused answer
  ''' that fits.
  ''' </summary>
  Private Sub WordSearch_Process(ByVal Range As ModSt.StructRange, ByVal RaiseErrorFlag As Boolean)

    If Blanks IsNot Nothing Then

      ' The leading "~" lets every stored answer be matched with a separator on both sides.
      GridUsedWords = "~"
      ReDim WordSearchGrid(GridXMax, GridYMax)
      WordSearchPt = Nothing

      For IQA As Integer = 0 To Blanks.GetUpperBound(0)

        ModCommon.UpdateProgress(True, IQA, BlanksMax, "Found: " & Rsc.BlanksAssigned.ToString)

        Dim Added As Boolean = False
        For I As Integer = 0 To Blanks.GetUpperBound(0) ' Cycle thru answers to find a new one to add
          If Blanks(I).Used = False Then
            ' Used answers are kept in GridUsedWords, separated by "~". The answer is matched
            ' together with its separators, so only an identical placed answer counts as used.
            If Not InResourceParams.UniqueAnswers Or (GridUsedWords.IndexOf("~" & Blanks(I).Qa(0).Answer & "~") = -1) Then
              ' Get a random compass direction
              Dim Compass As EnumCompass = ModCommon.RandomGet(1, 8)
              ' Cycle thru random positions for word
              Dim CompassUsed(874) As Boolean ' We've got 35 * 25 = 875 positions that we can check
              ' Up to 875 distinct random cells are tried for one direction; RandomGetUsed marks
              ' picked cells in CompassUsed so none repeats.
              For J As Integer = 0 To CompassUsed.GetUpperBound(0)
                Dim Random As Integer = ModCommon.RandomGetUsed(0, CompassUsed.GetUpperBound(0), CompassUsed, -1)
                ' The cell index is split into a row and a column of a 35-wide grid. For example,
                ' 100 gives Y = 2 and X = 100 - 70 = 30.
                Dim Y As Integer = CInt(Int(Random / 35))
                Dim X As Integer = Random - (Y * 35)
                Dim Pt As New Point(X, Y)
                If Pt.X >= 0 And Pt.Y >= 0 Then
                  If WordSearch_GridCheck(Compass, Pt, I) = True Then
                    Added = True
                    Exit For
                  End If
                End If
              Next
            End If
          End If
          ' Only one answer is placed per outer pass, so each pass searches again from the first
          ' unused answer.
          If Added Then Exit For
        Next I
        If BlanksAssigned >= BlanksMax Then
          Exit For
        ElseIf Added = False Then
          Exit For ' Quit when we can't find an answer that fits
        End If
      Next IQA

      ModCommon.UpdateProgress(True, 0, 0, "") ' Reset progress

    End If

  End Sub

  ''' <summary>
  ''' Tests whether the answer of Blanks(S) fits at Pt in the given direction, and places it if so.
  ''' Returns True only when the word was written.
  ''' </summary>
  Private Function WordSearch_GridCheck(ByVal Compass As EnumCompass, ByVal Pt As Point, ByVal S As Integer) As Boolean

    Dim MoveX As Integer
    Dim MoveY As Integer
    Dim EndX As Integer
    Dim EndY As Integer
    ' CompassAddEnd supplies the step per letter and the last cell of the word, used for the
    ' bounds check and both letter walks.
    CompassAddEnd(Compass, Blanks(S).Qa(0).Answer, Pt, MoveX, MoveY, EndX, EndY)

    ' Both ends must lie within columns 0 to 33 and rows 0 to 23, and no other word may already
    ' start at Pt. Failing this leaves the default False.
    If Pt.X >= 0 And EndX <= 33 And EndX >= 0 And Pt.Y >= 0 And EndY <= 23 And EndY >= 0 And WordSearchGrid(Pt.X, Pt.Y).Compass = EnumCompass.None Then
      ' See if all characters that we want to overlay match
      WordSearch_GridCheck = True
      Dim X As Integer = Pt.X
      Dim Y As Integer = Pt.Y
      For Each C As Char In Blanks(S).Qa(0).Answer
        ' Crossing words are allowed where letters agree. For example, "CAT" may pass through a
        ' cell already holding "A" as its second letter, but not one holding "O".
        If WordSearchGrid(X, Y).Letter <> "" And WordSearchGrid(X, Y).Letter <> C Then
          WordSearch_GridCheck = False
          Exit For
        End If
        X += MoveX
        Y += MoveY
      Next
      If WordSearch_GridCheck Then
        ' Only the start cell records the direction, clue and answer; the other cells hold just
        ' their letter.
        With WordSearchGrid(Pt.X, Pt.Y)
          .Compass = Compass
          .Clue = Blanks(S).Qa(0).Question
          .Answer = Blanks(S).Qa(0).Answer
        End With
        X = Pt.X
        Y = Pt.Y
        For Each C As Char In Blanks(S).Qa(0).Answer
          WordSearchGrid(X, Y).Letter = C
          X += MoveX
          Y += MoveY
        Next
        ' Appending the answer and a "~" keeps the list as "~CAT~DOG~", which the uniqueness test
        ' in WordSearch_Process searches.
        Rsc.GridUsedWords &= Blanks(S).Qa(0).Answer & "~"
        ' WordSearchPt grows by one per placement, so entry BlanksAssigned is the start point of
        ' the answer just placed.
        ReDim Preserve Rsc.WordSearchPt(Rsc.BlanksAssigned)
        Rsc.WordSearchPt(Rsc.BlanksAssigned) = Pt
        Blanks(S).Used = True
        Rsc.BlanksAssigned += 1
      End If
    End If

  End Function

#End Region

End Module
