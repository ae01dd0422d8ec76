' Lays out fill-in-the-blank worksheet pages for printing and gathers the entry list used for
' flashcards. Fitb_Init must run first: it fills FitbUnits with one unit per verse of the chosen
' range and sets IMax to the last index. Fitb_PrintPage is then called once per printed page; it
' resumes at the module-level IStart, prints units until the page is full, moves IStart forward
' and sets e.HasMorePages. Flashcards_Init collects entries from verses, memory records, keyword
' lists or CSV files into HoldEntrys and IMax, and calls Flashcards_Init_Generic when refs come
' from a user-chosen CSV file.
Imports System.Drawing.Printing

Partial Module Rsc

   ''' <summary>
   ''' Each verse ref becomes its own unit with RefxLow equal to RefxHigh, so the print loop handles
   ''' one verse per unit. An empty range leaves IMax at -1, so the unit loop in Fitb_PrintPage does
   ''' not run when IStart is 0.
   ''' </summary>
   Private Sub Fitb_Init(TempConfig As EnumFitbConfig)
      FitbConfig = TempConfig
      FitbUnits.Clear()

      For Each Ref In ModSt.RangeRefxs(InResourceParams.Range, True)

         Dim P As New StructUnit
         P.RefxLow = Ref
         P.RefxHigh = Ref
         FitbUnits.Add(P)

      Next Ref

      IMax = FitbUnits.Count - 1

   End Sub
   ''' <summary>
   ''' Prints one page: the header, then as many units as fit above the footer, then the footer.
   ''' State carries between calls through IStart, which names the next unit to print, and through
   ''' PrintedSectionxs, which holds section headings already printed.
   ''' </summary>
   Private Sub Fitb_PrintPage(e As PrintPageEventArgs)

      Dim LineHeight As Single

      Dim PreviousChapterKey As Integer

      Dim NbrColumnW As Integer
      Dim EndColumnX As Integer

      Dim ColumnMargin As Integer
      Dim ColumnGap As Integer
      Dim ColumnW As Integer

      Dim YPos As Integer

      '--inits
      Dim LayoutMarginSize As New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height - ModCommon.TopOfPageY)
      Dim Scale As Single = CalcScale(InResourceParams.PaperSize)
      Dim IsImagePaper As Boolean = InResourceParams.PaperSize.ToString.ToUpper.Contains("_IMAGE")
      '--end inits

      '->AG may skip pages, no verses within a filter section, ... GO
      If IStart > IMax And ModCommon.ProgInfo.Id = ModCommon.EnumProgId.Pririlor Then FillerPageFlag = True

      ' The header subtitle depends on the mode. Breakdown mode uses the breakdown description,
      ' AllVerses uses the chapter of the page's first unit, and any other filter uses the filter
      ' description.
      If ModSt.ForceBreakdownMode Then
         PrintHeader(e,
                     ResourceDescrip(EnumResource.Fitb),
                     ModSt.TextData.Breakdowns(InResourceParams.Range.Breakdownx).Description,
                     "",
                     PageCount,
                     e.MarginBounds.Width, 0, True, False, FillerPageFlag)
      Else
         Select Case InResourceParams.Range.FilterSelect

            Case ModSt.EnumRangeFilterSelect.AllVerses
               Dim ChapterFull As String = String.Empty
               ' ChapterFull stays empty when no units remain (IStart > IMax), as on a filler
               ' page, because FitbUnits(IStart) would be out of range.
               If IStart <= IMax Then ChapterFull = ModSt.TextData.Chapters(ModSt.TextData.Verses(FitbUnits(IStart).RefxLow).ChapterKey).Full
               PrintHeader(e,
                           ResourceDescrip(EnumResource.Fitb),
                           ChapterFull,
                           "",
                           PageCount,
                           e.MarginBounds.Width, 0, True, False, FillerPageFlag)

            Case Else
               PrintHeader(e,
                           ResourceDescrip(EnumResource.Fitb),
                           ModSt.RangeFilterSelectDescrip(ModCommon.ModInfo.Orgcodex, InResourceParams.Range.FilterSelect),
                           "",
                           PageCount,
                           e.MarginBounds.Width, 0, True, False, FillerPageFlag)

         End Select

      End If

      ' LineHeight drives all font sizes below. NorvoVex uses the configured font size and
      ' Pririlor uses a fixed 12 scaled by paper size; any other program id leaves it at 0.
      Select Case ModCommon.ProgInfo.Id
         Case ModCommon.EnumProgId.NorvoVex
            LineHeight = InResourceParams.Fontsize
         Case ModCommon.EnumProgId.Pririlor
            LineHeight = 12 * Scale

      End Select

      If Not FillerPageFlag Then

         ' With LineHeight 12, these give 9, 10.8, 12 and 10 (CInt rounds 9.6 up).
         Dim NbrFontsizeBig As Integer = CInt(LineHeight * 0.75)
         Dim RefFontsizeBig As Single = CSng(LineHeight * 0.9)
         Dim TextFontsize As Single = LineHeight
         Dim RefFontsizeSmall As Integer = CInt(LineHeight * 0.8)

         Dim SectionMarginLeft As Integer = 0
         Dim UnitNbrColumnX As Integer = 0

         Dim NbrTextFont As Font
         NbrTextFont = New Font(ModSettings.SettingsFonts(0, 0).Font.Name, TextFontsize)
         ' The height of one text line, measured from "X" in the text font, is the unit for every
         ' vertical fit check below.
         Dim LineTextHeight As Single = ModCommon.MeasureTextHeight(e.Graphics, "X", NbrTextFont)

         Dim NbrColStartX As Integer    '--first column printed
         Dim EndColumns As Integer      '--last column printed
         Dim UNANbrColumns As Integer
         Dim LeftMarginUsed As Integer

         ' The number column width and left margin depend on the mode. With Scale 1, AllVerses
         ' gets a 20-wide number column and no margin. Other filters reserve a margin of 22 (FM,
         ' PSA, PRO, ECC, HB) or 12 in front of a 30-wide column.
         If ModSt.ForceBreakdownMode Then
            NbrColumnW = CInt(50 * Scale)
            LeftMarginUsed = 0
         Else
            Select Case InResourceParams.Range.FilterSelect
               Case ModSt.EnumRangeFilterSelect.AllVerses
                  NbrColumnW = CInt(20 * Scale)
                  LeftMarginUsed = 0

               Case Else
                  Select Case ModCommon.ModInfo.Orgcodex
                     Case ModCommon.EnumOrgcodex.FM, ModCommon.EnumOrgcodex.PSA, ModCommon.EnumOrgcodex.PRO, ModCommon.EnumOrgcodex.ECC,
                     ModCommon.EnumOrgcodex.HB
                        UNANbrColumns = CInt(22 * Scale)
                        NbrColumnW = CInt(30 * Scale)
                     Case Else
                        UNANbrColumns = CInt(12 * Scale)
                        NbrColumnW = CInt(30 * Scale)
                  End Select
                  LeftMarginUsed = UNANbrColumns

            End Select
         End If

         ' UNANbrColumns is 0 outside the filtered case. With Scale 1 in the FM case, VerseX = 22
         ' + 30 + 10 = 62; for AllVerses it is 0 + 20 + 10 = 30.
         Dim VerseX As Integer = CInt(UNANbrColumns + NbrColumnW + 10 * Scale) '--X position on the page, leaves room for NbrColumn in front

         ' ColumnW starts at the full margin width; only the Columns config halves it.
         ColumnW = e.MarginBounds.Width
         ColumnMargin = CInt(5 * Scale)

         '--choose format
         EndColumnX = CInt(e.MarginBounds.Width / 2 + ColumnMargin)   '--X position on the page for end column

         ColumnGap = CInt(5 * Scale)

         ' NbrColStartX to EndColumns picks which copies of each line get built. Span 0 keeps the
         ' hint letter of each blank and span 1 hides it. Prompting builds span 0 only,
         ' NoPrompting builds span 1 only, and Columns builds both side by side.
         Select Case FitbConfig
            Case EnumFitbConfig.Columns
               '->adjust margins
               ColumnW = CInt(ColumnW / 2 - ColumnGap * 2)
               ' With a 600-wide margin and Scale 1, ColumnW becomes 600 / 2 - 10 = 290 and
               ' EndColumnX is 305, so the right-hand copy is shifted by 5 + 305 + 5 = 315.
               NbrColStartX = 0
               EndColumns = 1
               ' Draws the divider at EndColumnX, starting at the current PrintY, with a length
               ' that stops at the footer height.
               ModRtz.PrintLines(e.Graphics, {"├ZColumnline" & 2 & "~" & EndColumnX.ToString & "~" & ModRtz.PrintY.ToString & "~" & (e.MarginBounds.Height - ModRtz.PrintY - ModRtz.PrintFooterHeight).ToString & "┤"}, 0)
            Case EnumFitbConfig.NoPrompting
               NbrColStartX = 1
               EndColumns = 1
            Case EnumFitbConfig.Prompting
               NbrColStartX = 0
               EndColumns = 0
         End Select

         ' Holds the sections whose headings are placed on this page; only index 0 is used. After
         ' a unit is printed they are merged into PrintedSectionxs, so a heading is not repeated
         ' on later pages.
         Dim ColumnSectionxUsed(1) As List(Of Integer)
         For I = 0 To 1
            ColumnSectionxUsed(I) = New List(Of Integer)
         Next
         Dim ColumnSectionxColumnIndex As Integer = 0  '-center
         Dim PrintedRangeRows As New List(Of Integer)

         For UnitIndex = IStart To IMax
            ModCommon.UpdateProgress(True, UnitIndex, IMax, "")
            If ModSt.ForceBreakdownMode = False Then
               If InResourceParams.Range.FilterSelect = ModSt.EnumRangeFilterSelect.AllVerses Then
                  ' In AllVerses mode, a chapter change is handed to ControlBreak; when it returns
                  ' True, the page stops here.
                  If ControlBreak(ModSt.TextData.Verses(FitbUnits(UnitIndex).RefxLow).ChapterKey, UnitIndex, IStart, PreviousChapterKey, e) Then Exit For
               End If
            End If
            '==============================================================================
            Dim TextHeight As Single = LineTextHeight
            ' On image paper, the gap added per body line shrinks to a fifth of a text line.
            If IsImagePaper Then TextHeight = CSng(LineTextHeight * 0.2)

            '--build new section heading
            Dim SectionRTZ As String = String.Empty
            If Not IsImagePaper Then
               Select Case ModCommon.ModInfo.Orgcodex
                  Case ModCommon.EnumOrgcodex.AG, ModCommon.EnumOrgcodex.GO
                     ' Headings are built only for AG and GO. The unit's verse must start a
                     ' section whose heading has not been printed on an earlier page and has not
                     ' been used on this one.
                     If ModSt.RefxStartsSection(FitbUnits(UnitIndex).RefxLow, 0, False) AndAlso (Not PrintedSectionxs(ColumnSectionxColumnIndex).Contains(ModSt.TextData.Verses(FitbUnits(UnitIndex).RefxLow)._Sectionx) And
                        Not ColumnSectionxUsed(ColumnSectionxColumnIndex).Contains(ModSt.TextData.Verses(FitbUnits(UnitIndex).RefxLow)._Sectionx)) Then
                        ColumnSectionxUsed(ColumnSectionxColumnIndex).Add(ModSt.TextData.Verses(FitbUnits(UnitIndex).RefxLow)._Sectionx)
                        Dim TempRtz As String = String.Empty
                        Dim font As String = ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Text, TextFontsize, -1, -1, 0)
                        ' The heading is wrapped to ColumnW. Each wrapped line gets an X token at
                        ' SectionMarginLeft, and lines without the ¶ mark get the font token
                        ' prepended again.
                        Dim NewSectionRtz As String() = ModRtz.RtzParse(e.Graphics, True, font & "¶" & ModSt.TextData.Sections(ModSt.TextData.Verses(FitbUnits(UnitIndex).RefxLow)._Sectionx).Heading, ColumnW, 0, 0, False, False)
                        For Each LineX In NewSectionRtz
                           If TempRtz <> "" Then TempRtz &= vbLf
                           TempRtz &= "├X" & SectionMarginLeft.ToString & "┤"
                           If Not LineX.Contains("¶") Then TempRtz &= font
                           TempRtz &= LineX
                        Next
                        SectionRTZ &= TempRtz
                     End If
               End Select
            End If
            '--end build section heading
            '==============================================================================
            Dim RTZ As String = String.Empty

            ' Builds the markup for the unit: a prefix for each verse, then the verse text with
            ' its blanks.
            For AY = FitbUnits(UnitIndex).RefxLow To FitbUnits(UnitIndex).RefxHigh

               If RTZ <> "" Then RTZ &= vbLf
               Dim TempRtz2 As String = ModSt.TextData.Verses(AY).Text
               ' The prefix depends on the mode. Breakdown mode gives a mini reference. AllVerses
               ' gives a memory-dot token carrying the memory value, column width and verse
               ' number. Other filters give an image (except for BB and BBB) plus the reference
               ' with its spaces removed. The AllVerses and filtered prefixes end by setting the
               ' text font at VerseX.
               Select Case True
                  Case ModSt.ForceBreakdownMode
                     RTZ &= ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Text, NbrFontsizeBig, 0, 0, 0) & "├X" & UnitNbrColumnX.ToString & "┤" & ModSt.RefxFormat(AY, 0, ModSt.EnumRefStyle.Mini)
                  Case InResourceParams.Range.FilterSelect = ModSt.EnumRangeFilterSelect.AllVerses
                     Dim NbrRtz As String = ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, RefFontsizeBig, -1, 0, 0) &
                                             "├ZMemoryDot§" & CInt(ModSt.TextData.Verses(AY)._Memory) & "~" & NbrColumnW.ToString & "~0~" & ModSt.TextData.Verses(AY).Nbr.ToString & "~┤"
                     RTZ &= "├X" & LeftMarginUsed.ToString & "┤" & NbrRtz & "├Li" & VerseX.ToString & "┤" & ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Text, TextFontsize, 0, 0, 0)
                  Case Else
                     Select Case ModCommon.ModInfo.Orgcodex
                        Case ModCommon.EnumOrgcodex.BB, ModCommon.EnumOrgcodex.BBB

                        Case Else
                           RTZ &= "├X" & UnitNbrColumnX.ToString & "┤" & ModSt.RangeFilterImageRtzFromRefx(ModCommon.ModInfo.Orgcodex, AY, False, TextFontsize, False)

                     End Select
                     Dim RefStr As String = ModSt.RefxFormat(AY, 0, ModSt.EnumRefStyle.Mini).Replace(" ", "")
                     RTZ &= "├X" & LeftMarginUsed.ToString & "┤" & ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Text, CSng(RefFontsizeBig * 0.7), 0, 0, 0) & RefStr & "├Li" & VerseX.ToString & "┤" & ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Text, TextFontsize, 0, 0, 0)
               End Select

               ' A YPos of 1 makes the ColX loop further down run exactly once, with ColX = 1.
               YPos = 1

               ' Each text line of the verse is parsed into words, and element 0 of the parse
               ' output is skipped. The built lines are joined into RTZ without a separator.
               Dim UnaLines() As String = TempRtz2.Split(vbLf)
               For Each UnaLine In UnaLines
                  Dim TempRtz As String = String.Empty
                  Dim ParseOutput As ModCommon.StructParse() = ModSt.ParseText(UnaLine, True, 0, False, "")
                  For I3 = 1 To ParseOutput.GetUpperBound(0)
                     ' Format takes the keyword value only for Wordx and Link words and is 0
                     ' otherwise; the Select Case True with Case True always runs.
                     Dim Format As Integer = 0
                     Select Case True
                        Case True
                           Select Case ModSt.TextData.Wordxs(ParseOutput(I3).WordxKey).Keyword
                              Case ModSt.EnumKeyword.Wordx, ModSt.EnumKeyword.Link
                                 Format = ModSt.TextData.Wordxs(ParseOutput(I3).WordxKey).Keyword
                           End Select
                     End Select
                     ' Common words print as they are, with a bar highlight when Format is set.
                     ' All other words become blank tokens.
                     If ParseOutput(I3).Common Then
                        TempRtz &= ParseOutput(I3).Bef
                        If Format > 0 Then
                           TempRtz &= ModRtz.RtzBarHighONx(Format, ModSettings.EnumSettingsColors.Used0, False) & ParseOutput(I3).Word & "├BarHighOFF┤"
                        Else
                           TempRtz &= ParseOutput(I3).Word
                        End If
                        TempRtz &= ParseOutput(I3).Aft
                     Else
                        Dim Style As String = "├RtzBlank"
                        If Not IsImagePaper And InResourceParams.LargeBlanks Then Style = "├RtzBlankBig"
                        Dim LetterCustom As String = " "
                        ' Each blank carries a "*" marker and one hint letter: the word's first
                        ' character, or a space when Val reads the word as a nonzero number. The
                        ' marker is later removed or turned into spaces when the span copies are
                        ' built.
                        If Val(ParseOutput(I3).Word) = 0 Then LetterCustom = ParseOutput(I3).Word.Substring(0, 1)
                        TempRtz &= ParseOutput(I3).Bef & Style & Format.ToString & "~*" & LetterCustom & "┤" & ParseOutput(I3).Aft
                     End If

                  Next I3
                  RTZ &= TempRtz
               Next UnaLine

            Next AY

            ' Section markup and body markup are wrapped to ColumnW separately, so their line
            ' counts can be measured.
            Dim SectionLines As New List(Of String)
            If SectionRTZ <> "" Then
               SectionLines.AddRange(ModRtz.RtzParse(e.Graphics, True, SectionRTZ, ColumnW, 0, 0, False, False))
            End If
            Dim BodyLines As New List(Of String)
            BodyLines.AddRange(ModRtz.RtzParse(e.Graphics, True, RTZ, ColumnW, 0, 0, False, False))

            ' With LineTextHeight 14, one heading line and two body lines, the block needs 14 × 3
            ' + 14 × 2 + 1 = 71. TextHeight is counted once per body line to cover the RtzYOffset
            ' gaps added below.
            Dim TotalLineHeight As Single = LineTextHeight * (SectionLines.Count + BodyLines.Count) + TextHeight * BodyLines.Count + 1

            '--keeptogether (resource row and any heading)
            If Not IsImagePaper And TotalLineHeight + ModRtz.PrintY > e.MarginBounds.Height - ModRtz.PrintFooterHeight - ModRtz.PrintFooterGap Then

               ' The unit does not fit, so the page ends without printing it and the next call
               ' starts with it. Image paper skips this check.
               IStart = UnitIndex
               e.HasMorePages = True
               Exit For

            Else
               '-----------------------

               Dim ColumnLines As New List(Of String)
               ' There is one slot per wrapped body line. In the Columns config, both copies of a
               ' line are appended into the same slot.
               Dim TempLines(BodyLines.Count - 1) As String
               Dim TempLinesIndex As Integer = 0

               For ColX = YPos To 1

                  If FitbConfig = EnumFitbConfig.Columns And ColX = 1 Then
                     For ColumnX = 0 To SectionLines.Count - 1
                        ' In the Columns config, each heading line gets a copy of itself appended
                        ' with its X position shifted into the right column, so the heading
                        ' appears over both columns.
                        SectionLines(ColumnX) &= SectionLines(ColumnX).Replace("├X" & SectionMarginLeft.ToString & "┤", "├X" & (SectionMarginLeft + ColumnMargin + EndColumnX + ColumnGap).ToString & "┤")
                     Next
                  End If

                  Dim BodyLinesArray() As String = BodyLines.ToArray
                  For ColumnX = 0 To BodyLinesArray.GetUpperBound(0)
                     ' Each body line is copied once per span. In the Columns config, the
                     ' right-hand copy has its X and Li positions moved by ColumnMargin +
                     ' EndColumnX + ColumnGap.
                     For SpanColStartX = NbrColStartX To EndColumns
                        Dim TempStr As String = BodyLinesArray(ColumnX)
                        TempStr = TempStr.Replace("©", "")

                        If FitbConfig = EnumFitbConfig.Columns And SpanColStartX = EndColumns Then
                           TempStr = TempStr.Replace("├X" & UnitNbrColumnX.ToString & "┤", "├X" & (UnitNbrColumnX + ColumnMargin + EndColumnX + ColumnGap).ToString & "┤")
                           TempStr = TempStr.Replace("├X" & LeftMarginUsed.ToString & "┤", "├X" & (LeftMarginUsed + ColumnMargin + EndColumnX + ColumnGap).ToString & "┤")
                           TempStr = TempStr.Replace("├Li" & VerseX.ToString & "┤", "├Li" & (VerseX + ColumnMargin + EndColumnX + ColumnGap).ToString & "┤")
                        End If

                        ' Take a blank token ending "~*G". Span 0 removes the marker and shows
                        ' "G". Other spans overwrite the marker and letter with "@@" and then with
                        ' spaces, so the blank keeps its width but loses the hint.
                        If SpanColStartX = 0 Then
                           TempStr = TempStr.Replace("*", "")
                        Else
                           Dim Pos As Integer
                           Do
                              Pos = TempStr.IndexOf("*")
                              If Pos = -1 Then Exit Do
                              TempStr = ModCommon.MidEquals(TempStr, Pos, 2, "@@")
                           Loop
                           TempStr = TempStr.Replace("@", " ")
                        End If

                        TempLines(TempLinesIndex) &= TempStr
                     Next SpanColStartX
                     TempLinesIndex += 1
                  Next ColumnX

               Next ColX
               PrintedSectionxs(ColumnSectionxColumnIndex).AddRange(ColumnSectionxUsed(ColumnSectionxColumnIndex))

               If e.HasMorePages Then Exit For

               '--change lines 
               For I = 0 To SectionLines.Count - 1
                  Dim HalfLine As String = String.Empty
                  ' Every heading line is closed with a Halfline token and, except for the page's
                  ' first unit, opened with one too; ¶ marks are removed.
                  If UnitIndex <> IStart Then HalfLine = "├Halfline┤"
                  SectionLines(I) = HalfLine & SectionLines(I).Replace("¶", "") & "├Halfline┤"
               Next

               ColumnLines.AddRange(SectionLines)

               For I = 0 To TempLines.Length - 1
                  ' Each body line gets an RtzYOffset of TextHeight, except the first one when a
                  ' heading sits directly above it.
                  If I > 0 Or SectionLines.Count = 0 Then TempLines(I) = "├RtzYOffset" & TextHeight & "┤" & TempLines(I)
               Next I

               ColumnLines.AddRange(TempLines)
               ' Heading lines and then body lines are drawn in one PrintLines call.
               ModRtz.PrintLines(e.Graphics, ColumnLines.ToArray, 0)

               '-----------------------
               If IsImagePaper Then
                  ' On image paper, each unit is also saved as an image, at most once per RefxLow.
                  ' The print position and margins are saved, set to 0, 5 and 5 for the image, and
                  ' restored afterwards so the page layout is not disturbed.
                  If Not PrintedRangeRows.Contains(FitbUnits(UnitIndex).RefxLow) Then
                     PrintedRangeRows.Add(FitbUnits(UnitIndex).RefxLow)
                     Dim ImageHeight As Integer = CInt(LineTextHeight * SectionLines.Count + LineTextHeight * TempLines.Length + TextHeight * TempLines.Length)
                     Dim PrintY As Integer = CInt(ModRtz.PrintY)
                     Dim PrintMarginLeft As Integer = ModRtz.PrintMarginLeft
                     Dim PrintMarginTop As Integer = ModRtz.PrintMarginTop

                     ModRtz.PrintY = 0
                     ModRtz.PrintMarginLeft = 5
                     ModRtz.PrintMarginTop = 5

                     Dim ImageLines As New List(Of String)
                     ImageLines.AddRange(TempLines)
                     ImageCreateFromParsedLines("FITB", LayoutMarginSize, ImageHeight, FitbUnits(UnitIndex).RefxLow, FitbUnits(UnitIndex).RefxHigh, ImageLines)

                     ModRtz.PrintY = PrintY
                     ModRtz.PrintMarginLeft = PrintMarginLeft
                     ModRtz.PrintMarginTop = PrintMarginTop
                  End If
                  ' Image paper prints one unit per page: IStart advances by one, and another page
                  ' is requested while units remain.
                  IStart = UnitIndex + 1
                  e.HasMorePages = IStart <= IMax
                  Exit For
               End If

            End If    '--keeptogether


         Next UnitIndex

         ' When the loop ends without requesting another page, IStart is set past the end, so
         ' later pages find no units left.
         If Not e.HasMorePages Then IStart = IMax + 1

      End If

      '--add one more page (if divison breakdown not same as last page of prev division (real At))
      If IStart > IMax And (ModCommon.IsOdd(PageCount) And InResourceParams.MakePageCountEvenFlag) And ModCommon.ProgInfo.Id = ModCommon.EnumProgId.Pririlor Then   '--make the previous division an even nbr of pages
         ' For Pririlor with even page counts, an odd count gets one more page. That page finds
         ' IStart > IMax and prints as a filler page.
         e.HasMorePages = True
      End If

      ' The footer and the sample check run on every page, filler pages included.
      PrintFooter(e, ModListViewExReport.EnumReportsFooter.Permitted, "", ModSettings.EnumSettingsFonts.Standard, e.MarginBounds.Width, e.MarginBounds.Height, True, FillerPageFlag)

      SampleCheck(e, PageCount, 1)

   End Sub

   ''' <summary>
   ''' Builds HoldEntrys, the card list, from the source chosen by FlashcardsConfig. It then numbers
   ''' the entries and, when SingleFlag is set, reorders them for the page layout.
   ''' </summary>
   Private Sub Flashcards_Init()

      Dim List As New List(Of ModSt.StructEntry)
      '--statement shows how to change upcix for first entry (for front/back page)
      Dim Start As Integer
      ' Only BBB adds no leading entry, and it starts numbering at 1 only for memory verses. Every
      ' other org gets a leading NewPage entry, which receives number 0.
      Select Case ModCommon.ModInfo.Orgcodex
         Case ModCommon.EnumOrgcodex.BBB
            Select Case FlashcardsConfig
               Case EnumFlashcardsConfig.MemoryVerse
                  Start = 1
            End Select
         Case Else
            Dim FrFirst As New ModSt.StructEntry
            FrFirst.NewPage = True
            List.Add(FrFirst)
      End Select
      Select Case FlashcardsConfig

         Case EnumFlashcardsConfig.Verse
            Dim Refxs As New List(Of Integer)
            Select Case ModCommon.ModInfo.Orgcodex
               Case ModCommon.EnumOrgcodex.AG
                  ' For AG's XP5 division, only verses of breakdowns whose description contains
                  ' "XP5-ALL" are used. Otherwise, or when none match, every verse from index 1 to
                  ' the last is used.
                  Select Case InResourceParams.Division
                     Case ModCommon.EnumDivision.AG_XP5
                        For Each Breakdown In ModSt.TextData.Breakdowns
                           If Breakdown.Description.Contains("XP5-ALL") Then Refxs.AddRange(Breakdown.Refxs)
                        Next Breakdown
                  End Select
            End Select
            If Refxs.Count = 0 Then
               For I = 1 To ModSt.TextData.Verses.GetUpperBound(0)
                  Refxs.Add(I)
               Next I
            End If

            ' Each card holds one verse ref and that verse's text.
            For Each Refx In Refxs
               Dim T As New ModSt.StructEntry
               T.Locations = {New ModSt.StructLocation}
               T.Locations(0).Refx = Refx
               T.Text = ModSt.TextData.Verses(Refx).Text
               List.Add(T)
            Next Refx

         Case EnumFlashcardsConfig.VerseGeneric
            Dim Refxs As List(Of Integer) = Flashcards_Init_Generic()
            For I = 0 To Refxs.Count - 1
               Dim T As New ModSt.StructEntry
               T.Locations = {New ModSt.StructLocation}
               T.Locations(0).Refx = Refxs(I)
               T.Text = ModSt.TextData.Verses(Refxs(I)).Text
               List.Add(T)
            Next I

         ' MemoryVerse and Club300 read any memory verse, Club150 uses the Memory filter, and FTV
         ' keeps the enum's default value. Each memory record becomes one card spanning RefxLow to
         ' RefxHigh, with its heading and prompt.
         Case EnumFlashcardsConfig.MemoryVerse, EnumFlashcardsConfig.FTV, EnumFlashcardsConfig.Club150, EnumFlashcardsConfig.Club300
            Dim FilterSelect As ModSt.EnumRangeFilterSelect
            Select Case FlashcardsConfig
               Case EnumFlashcardsConfig.MemoryVerse
                  FilterSelect = ModSt.EnumRangeFilterSelect.MemoryAny
               Case EnumFlashcardsConfig.Club150
                  FilterSelect = ModSt.EnumRangeFilterSelect.Memory
               Case EnumFlashcardsConfig.Club300
                  FilterSelect = ModSt.EnumRangeFilterSelect.MemoryAny
            End Select
            Dim Memorys = ModSt.MemoryDbRead(New ModSt.StructRange With {.Type = ModSt.EnumRangeType.Breakdown, .Breakdownx = 0, .FilterSelect = FilterSelect}, ModSt.EnumRangeFilter.None)
            For Each Memory In Memorys
               Dim T As New ModSt.StructEntry
               T.Locations = {New ModSt.StructLocation}
               T.Locations(0).Refx = Memory.RefxLow
               T.Locations(0).RefxTo = Memory.RefxHigh
               T.Text = Memory.Segs
               T.TextDisplay = Memory.HeadingFull
               T.DisplaySubTitle = Memory.Prompt
               List.Add(T)
            Next

         Case EnumFlashcardsConfig.OnceUsed, EnumFlashcardsConfig.TwiceUsed
            '--get only words
            Dim FilterListid As ModSt.EnumListid
            Select Case FlashcardsConfig
               Case EnumFlashcardsConfig.OnceUsed
                  FilterListid = ModSt.EnumListid.Keywords1  '--onceused
               Case EnumFlashcardsConfig.TwiceUsed
                  FilterListid = ModSt.EnumListid.Keywords2  '--twiceused
            End Select
            ' A keyword entry from the once-used or twice-used list is kept unless its word also
            ' belongs to the proper people list or the proper places list.
            Dim ExcludeListidNames() As ModSt.EnumListid = {ModSt.EnumListid.ProperPeople, ModSt.EnumListid.ProperPlaces}

            Dim Entrys = ModSt.KeywordDbread(InResourceParams.Range, FilterListid, 0, 0, False, ModCommon.EnumSortOrder.Chrono)
            Dim BsC As Integer
            For Each Entry In Entrys
               BsC += 1
               ModCommon.UpdateProgress(True, BsC, Entrys.Length, "Filtering")

               Dim UseEntry As Boolean = True

               Dim Listids = ModSt.WordxListids(Entry.WordxKey, False)
               If Listids.Count > 0 Then  '--excludes
                  For Each Listid In Listids
                     If Array.IndexOf(ExcludeListidNames, Listid) >= 0 Then
                        UseEntry = False
                        Exit For
                     End If
                  Next Listid
               End If

               If UseEntry Then List.Add(Entry)

            Next Entry
            ' Clears the progress display once filtering is done.
            ModCommon.UpdateProgress(True, 0, 0, "")

         Case EnumFlashcardsConfig.LeaderGuide
            ' Each CSV row gives a reference in field 1 and words in field 2. The words are split
            ' on "/" when present and on spaces otherwise, and each word becomes its own card at
            ' that reference.
            Dim Path As String = PathProgFilesInput & "\" & "Data_MemoryVerseWords.csv"
            Dim NorvoVex As List(Of String()) = ModCommon.FileReadCSV(Path, False)
            If NorvoVex.Count > 0 Then
               For Each Fields In NorvoVex
                  Dim RefxString As String = Fields(1)
                  Dim Refx As Integer = ModSt.RefRefx(RefxString)
                  Dim Words As String = Fields(2)
                  Dim WordsSplit As String = " "
                  If Words.Contains("/") Then WordsSplit = "/"
                  Dim WordsArray() As String = Words.Split({WordsSplit}, StringSplitOptions.RemoveEmptyEntries)
                  For Each WordX In WordsArray
                     Dim T As New ModSt.StructEntry
                     T.Locations = {New ModSt.StructLocation}
                     T.Locations(0).Refx = Refx
                     T.Text = WordX
                     List.Add(T)
                  Next
               Next Fields
            End If

      End Select

      HoldEntrys = List.ToArray

      If HoldEntrys IsNot Nothing AndAlso HoldEntrys.Length > 0 Then

         '--these are initially assigned before refilling HoldEntry
         For I = 0 To HoldEntrys.Length - 1
            ' Entries are numbered from Start in list order before any reordering, so the numbers
            ' keep the original order after the SingleFlag rearrangement.
            HoldEntrys(I).FenvavoXcount = I + Start
         Next I
         If InResourceParams.SingleFlag Then
            '--arrainge the (non-sorted) list into single entries per page
            Dim PagesNeeded As Integer = CInt(Math.Ceiling(HoldEntrys.Length / 12))
            Dim CardValue(,,) As Integer = New Integer(PagesNeeded - 1, 3 - 1, 4 - 1) {}
            Dim CardValueX As Integer
            For BY = 0 To 4 - 1
               For AY = 0 To 3 - 1
                  For AX = 0 To PagesNeeded - 1
                     CardValueX += 1
                     If CardValueX <= HoldEntrys.Length Then
                        CardValue(AX, AY, BY) = CardValueX
                     End If
                  Next
               Next
            Next

            ' Slots are read page by page, and a 0 slot becomes an empty entry, so each page
            ' contributes exactly 12. With 25 entries this gives 36, and page 0 reads 1, 4, 7, 10,
            ' 13, 16, 19, 22, 25 followed by three blanks.
            Dim SortedEntrys As List(Of ModSt.StructEntry) = New List(Of ModSt.StructEntry)
            For AX = 0 To PagesNeeded - 1
               For AY = 0 To 3
                  For BY = 0 To 2
                     If CardValue(AX, BY, AY) > 0 Then
                        SortedEntrys.Add(HoldEntrys(CardValue(AX, BY, AY) - 1))
                     Else
                        SortedEntrys.Add(New ModSt.StructEntry)
                     End If
                  Next
               Next
            Next
            HoldEntrys = SortedEntrys.ToArray
         End If

         ' Here IMax holds the entry count, whereas Fitb_Init stores the last index.
         IMax = HoldEntrys.Length

      End If

   End Sub
   ''' <summary>
   ''' Asks the user for a CSV file of references and returns them sorted; a cancelled dialog
   ''' returns an empty list.
   ''' </summary>
   Private Function Flashcards_Init_Generic() As List(Of Integer)

      Dim Refxs As New List(Of Integer)

      Dim OFD As New OpenFileDialog
      With OFD
         .AutoUpgradeEnabled = False
         .Title = "Select file with refs"
         .InitialDirectory = ModCommon.PathProgFiles
         .Filter = "CSV Files|*.csv"
         .Multiselect = False
         If .ShowDialog = DialogResult.OK Then
            Dim RefsCSV As New List(Of Integer)
            Dim CSVFile As List(Of String()) = ModCommon.FileReadCSV(OFD.FileName, False)

            For Each Fields In CSVFile
               ' Field 0 is the chapter. A row whose first field is "Chapter" is a header and is
               ' skipped.
               Select Case Fields(0)
                  Case "Chapter"
                     '-skip header line
                  Case Else
                     ' Columns 1 to 3 hold comma-separated verse numbers, and each resolved ref is
                     ' added ColX times. For chapter "5" with "3,7" in column 2, the refs for
                     ' "5:3" and "5:7" are each added twice; refs that resolve to 0 are skipped.
                     For ColX = 1 To 3
                        Dim VerseList As String = Fields(ColX)
                        If VerseList <> "" Then
                           Dim Verses As String() = VerseList.Split(",")
                           For Each Verse In Verses
                              Dim StringRef As String = Fields(0) & ":" & Verse
                              Dim Refx As Integer = ModSt.RefRefx(StringRef)
                              If Refx = 0 Then
                                 Continue For
                              End If
                              For J = 1 To ColX
                                 RefsCSV.Add(Refx)
                              Next
                           Next
                        End If
                     Next
               End Select
            Next

            ' Sorting orders the cards by ref and puts repeated refs next to each other.
            RefsCSV.Sort()

            Refxs.AddRange(RefsCSV)

         End If
         ' The dialog is disposed whether or not a file was chosen.
         .Dispose()
      End With

      Return Refxs

   End Function

End Module
