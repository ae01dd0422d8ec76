' Prepares and prints flashcards: one routine writes the legend and instructions panel, another
' formats a single card's verse text, and the rest set card geometry and fill the entry list.
' FlashcardsSingleSide_Init and FlashcardsBorder_Init both set the shared FlashcardsConfig and,
' when they find entries, replace HoldEntrys and IMax; the instructions routine then reads
' FlashcardsConfig to choose its legend text. Both drawing routines use the same shrink-to-fit
' loop. It parses Rtz markup into lines at the current font size, measures their height with
' ModRtz.PrintFont, and lowers the size by 0.5 until the block fits the given text height. Choices
' depend on ModInfo.Orgcodex and on InResourceParams (font size, division, flip setting).
Imports NorvoVex.ModRtz

Partial Module Rsc
#Region "Print Instructions"
#Region "Print Flashcards Instructions"
    ''' <summary>
    ''' Builds the legend for the current organization, adds the blank-card advisory, shrinks the
    ''' font until the parsed lines fit TextHeight, then prints the lines at XStart and YStart with
    ''' VertGap between them.
    ''' </summary>
    Public Sub Flashcards_PrintPage_Instructions_Back(g As Graphics, XStart As Single, YStart As Single,
                TextWidth As Single, TextHeight As Single, VertGap As Single)

        ' Index of the first verse whose _Memory is Memory. It stays 0 if no such verse exists, or
        ' if the organization is not scanned below; the legend image is then built from index 0.
        Dim MemoryFirst_Refx As Integer
        Dim Club300First_Refx As Integer

        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.BBT, EnumOrgcodex.AG, EnumOrgcodex.AACS, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ, EnumOrgcodex.CMA, EnumOrgcodex.NAZ, EnumOrgcodex.SA
                ' The scan starts at 1, so element 0 of Verses is never looked at. The "= 0" tests
                ' keep only the first match. Club300 and ConsecStart share one index, so whichever
                ' of them comes first wins.
                For Refx = 1 To TextData.Verses.GetUpperBound(0)
                    Select Case TextData.Verses(Refx)._Memory
                        Case EnumRangeFilter.Memory
                            If MemoryFirst_Refx = 0 Then MemoryFirst_Refx = Refx
                        Case EnumRangeFilter.Club300
                            If Club300First_Refx = 0 Then Club300First_Refx = Refx
                        Case EnumRangeFilter.ConsecStart
                            If Club300First_Refx = 0 Then Club300First_Refx = Refx
                    End Select
                Next
        End Select

        ' Used only to produce keyword-bar markup and to supply ColorFlag and Scheme for the range
        ' images of NAZ, SA and WBB.
        Dim Hilite As New StructHiliteMode With {.Mode = EnumHiliteMode.Keywords}
        Dim Lines As String() = Nothing
        ' Starts at the configured size and drops by 0.5 on each pass that overflows.
        Dim HoldFont = InResourceParams.Fontsize

        Do
            ' Both lists are rebuilt on every pass because the range images take HoldFont, so
            ' their size follows the current font.
            Dim TextOrgcodex As New List(Of String)
            Dim TextLegends As New List(Of String)

            Select Case ModInfo.Orgcodex
                Case EnumOrgcodex.BBT
                    TextOrgcodex.Add(RangeFilterImageRtzFromRefx(ModInfo.Orgcodex, MemoryFirst_Refx, False, HoldFont, False) & " = Memory Verse")
                    TextLegends.Add(RtzBarHighONx(EnumBarStyle.Once, EnumSettingsColors.Black, False) & "Single underline├BarHighOFF┤ = Once Used Words")
                    TextLegends.Add(RtzBarHighONx(EnumBarStyle.Twice, EnumSettingsColors.Black, False) & "Double underline├BarHighOFF┤ = Twice Used Words")

                Case EnumOrgcodex.AG
                    TextOrgcodex.Add(RangeFilterImageRtzFromRefx(ModInfo.Orgcodex, MemoryFirst_Refx, False, HoldFont, False) & " = Primary Verse")
                    TextLegends.Add(HiliteStyleOn(Hilite, EnumHiliteStyle.KeywordsBar, 1) & "Single Underline├BarHighOFF┤ = 1x Words")
                    If InResourceParams.Division <> EnumDivision.AG_TBQ Then
                        'AGM verse includes secondary parallel verses
                    Else
                        TextLegends.Add(HiliteStyleOn(Hilite, EnumHiliteStyle.KeywordsBar, 2) & "Double Underline├BarHighOFF┤ = 2x Words")
                    End If

                Case EnumOrgcodex.AACS
                    TextOrgcodex.Add(RangeFilterImageRtzFromRefx(ModInfo.Orgcodex, MemoryFirst_Refx, False, HoldFont, False) & " = PQA Memory Verse")
                    TextOrgcodex.Add("├\b1┤Bold/├\b0┤ = Jump")
                    TextLegends.Add(RtzBarHighONx(EnumBarStyle.Once, EnumSettingsColors.Black, False) & "Single underline├BarHighOFF┤ = Once Used Words")
                    TextLegends.Add(RtzBarHighONx(EnumBarStyle.Twice, EnumSettingsColors.Black, False) & "Double underline├BarHighOFF┤ = Twice Used Words")

                Case EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ
                    TextOrgcodex.Add(RangeFilterImageRtzFromRefx(ModInfo.Orgcodex, MemoryFirst_Refx, False, HoldFont, False) & " = FTV")
                    TextOrgcodex.Add("├\b1┤Bold/├\b0┤ = FTV Jump Point")
                    TextLegends.Add(RtzBarHighONx(EnumBarStyle.Once, EnumSettingsColors.Black, False) & "Single underline├BarHighOFF┤ = Once Used Words")
                    TextLegends.Add(RtzBarHighONx(EnumBarStyle.Twice, EnumSettingsColors.Black, False) & "Double underline├BarHighOFF┤ = Twice Used Words")

                Case EnumOrgcodex.CMA
                    TextOrgcodex.Add(RangeFilterImageRtzFromRefx(ModInfo.Orgcodex, MemoryFirst_Refx, False, HoldFont, False) & " = Club 150 & Club 300")
                    TextOrgcodex.Add(RangeFilterImageRtzFromRefx(ModInfo.Orgcodex, Club300First_Refx, False, HoldFont, False) & " = Club 300 only")
                    TextLegends.Add("├\b1┤Bold Print├\b0┤ = Unique Words")
                    TextLegends.Add("├\b1┤/├\b0┤ = Jump point, ├\b1┤ǁ├\b0┤ = No valid jump point")

                Case EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB
                    TextLegends.Add(HiliteStyleOn(Hilite, EnumHiliteStyle.KeywordsBar, 1) & "Single Underline├BarHighOFF┤ = 1x Words")
                    TextLegends.Add(HiliteStyleOn(Hilite, EnumHiliteStyle.KeywordsBar, 2) & "Double Underline├BarHighOFF┤ = 2x Words")
                    TextOrgcodex.Add("├\b1┤Bold Print├\b0┤ = Pre-Jump")
                    ' Unlike the other organizations, which pass False, these images take their
                    ' color flag and the RTF scheme test from Hilite.
                    TextOrgcodex.Add(RangeFilterImageRtzFromRefx(ModInfo.Orgcodex, MemoryFirst_Refx, Hilite.ColorFlag, HoldFont, Hilite.Scheme = EnumMarkupScheme.Rtf) & "Single Memory Verse")
                    TextOrgcodex.Add(RangeFilterImageRtzFromRefx(ModInfo.Orgcodex, Club300First_Refx, Hilite.ColorFlag, HoldFont, Hilite.Scheme = EnumMarkupScheme.Rtf) & "Multiple Memory Verse")

            End Select

            Dim Text As New List(Of String)
            ' Order and content depend on the configuration. NAZ, SA and WBB get only the legends
            ' for Verse, and legends before organization lines for the memory configurations. BBT
            ' and BBB memory configurations get one plain instruction sentence. A configuration
            ' not listed here, such as LeaderGuide, leaves Text empty, so only the advisory
            ' prints.
            Select Case FlashcardsConfig
                Case EnumFlashcardsConfig.Verse
                    Select Case ModInfo.Orgcodex
                        Case EnumOrgcodex.BBT
                            Text.AddRange(TextOrgcodex)
                            Text.AddRange(TextLegends)
                        Case EnumOrgcodex.AG, EnumOrgcodex.AACS, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ, EnumOrgcodex.CMA
                            Text.AddRange(TextOrgcodex)
                            Text.AddRange(TextLegends)
                        Case EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB
                            Text.AddRange(TextLegends)
                    End Select

                Case EnumFlashcardsConfig.OnceUsed, EnumFlashcardsConfig.TwiceUsed
                    Text.AddRange(TextOrgcodex)
                    Text.AddRange(TextLegends)

                Case EnumFlashcardsConfig.MemoryVerse, EnumFlashcardsConfig.FTV, EnumFlashcardsConfig.Club150, EnumFlashcardsConfig.Club300
                    Select Case ModInfo.Orgcodex
                        Case EnumOrgcodex.BBT, EnumOrgcodex.BBB
                            Text.Add("Read the verse reference (or prompt) on the front of the card, then quote the corresponding verse(s) on the back.")
                        Case EnumOrgcodex.AG, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ
                            Text.AddRange(TextOrgcodex)
                            Text.AddRange(TextLegends)
                        Case EnumOrgcodex.CMA
                            Text.AddRange(TextOrgcodex)
                            Text.AddRange(TextLegends)
                        Case EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB
                            Text.AddRange(TextLegends)
                            Text.AddRange(TextOrgcodex)
                    End Select
            End Select

            ' The advisory is always the last item and uses a font half a point smaller than the
            ' current HoldFont.
            Dim TextAdvisory = New List(Of String)
            TextAdvisory.AddRange(Text)
            TextAdvisory.Add(ModRtz.RtzFontx(EnumSettingsFonts.Standard, HoldFont - 0.5, 0, -1) & "Due to production procedures, " &
                     "white or color blank cards may be located throughout the set. Please discard them. Thank you.")

            ' The leading font tag sets the whole block to HoldFont. Joining with CRLF starts each
            ' legend item on its own line before RtzParse wraps it to TextWidth.
            Dim TextRtz = ModRtz.RtzFontx(EnumSettingsFonts.Standard, HoldFont) & Join(TextAdvisory.ToArray, vbCrLf)
            Lines = ModRtz.RtzParse(g, True, TextRtz, TextWidth)

            ' A line holding a Quarterline tag counts as 1.5 lines. Example: five lines, one with
            ' that tag, give a LineCount of 5.5.
            Dim LineCount As Single = 0
            For Each Line As String In Lines
                LineCount += 1
                If Line.Contains("├Quarterline┤") Then LineCount += 0.5
            Next

            Dim SizeHeight As Integer = CInt(ModRtz.PrintFont.GetHeight(g))
            ' Example: font height 20, LineCount 5.5, five lines and VertGap 4 give 20*5.5 + 5*4 =
            ' 130, which fits a TextHeight of 130 from FlashcardsSize.
            Dim Length = CInt(SizeHeight * LineCount + (Lines.Length * VertGap))
            If Length <= TextHeight Then
                Exit Do
            Else
                HoldFont -= 0.5
            End If
        Loop

        ' LinesY is a separate array, so the X and Y markup added next changes the copy and not
        ' Lines.
        Dim LinesY(Lines.GetUpperBound(0)) As String
        Lines.CopyTo(LinesY, 0)

        ModRtz.RtzLinesX(LinesY, XStart)
        ' The Y tag on the first line places the block at YStart, and black is set before any text
        ' prints.
        LinesY(0) = "├Y" & YStart.ToString & "┤" & RtzColorx(EnumSettingsColors.Black, False) & LinesY(0)
        ModRtz.PrintLines(g, LinesY, VertGap)

    End Sub

#End Region
#End Region

#Region "Flashcards Construction"

    ''' <summary>
    ''' Returns fixed card geometry: a 350 by 200 card with 35 margins, and a text box 70 smaller in
    ''' each dimension (280 by 130).
    ''' </summary>
    Private Sub FlashcardsSize(ByRef SheetMarginLeft As Single, ByRef SheetMarginTop As Single, ByRef CardWidth As Single, ByRef CardHeight As Single, ByRef TextWidth As Single, ByRef TextHeight As Single)
        CardWidth = 350
        CardHeight = 200
        SheetMarginLeft = 35
        SheetMarginTop = 35

        ' On even page counts the sheet shifts 45 units, to the left margin when FlipShortFlag is
        ' set and to the top margin otherwise.
        If IsEven(PageCount) Then
            If InResourceParams.FlipShortFlag Then
                SheetMarginLeft += 45
            Else
                SheetMarginTop += 45
            End If
        End If

        TextWidth = CardWidth - 70
        TextHeight = CardHeight - 70
    End Sub
    ''' <summary>
    ''' For LeaderGuide, reads the memory-verse word list and builds one entry for each verse
    ''' followed by one entry for each listed word. Other configurations only set FlashcardsConfig.
    ''' </summary>
    Private Sub FlashcardsSingleSide_Init(TempConfig As EnumFlashcardsConfig)
        FlashcardsConfig = TempConfig

        Dim Entrys As New List(Of ModSt.StructEntry)

        Select Case FlashcardsConfig
            Case EnumFlashcardsConfig.LeaderGuide
                ' The CSV is read from the program input folder.
                Dim Pathx As String = PathProgFilesInput & "\Data_MemoryVerseWords.csv"
                Dim Lines As List(Of String()) = ModCommon.FileReadCSV(Pathx, False)

                If Lines.Count > 0 Then
                    For Each Line As String() In Lines
                        ' Each row needs at least three columns: column 1 is the reference and
                        ' column 2 the word list. Column 0 is not read.
                        Dim SelectRef = Line(1)
                        Dim Refx As Integer = ModSt.RefRefx(SelectRef)
                        Dim Psg = Line(2)
                        Dim Delim As String = " "
                        ' A slash anywhere switches the delimiter. Example: "love/joy peace"
                        ' splits into "love" and "joy peace", while "love joy" splits into two
                        ' words.
                        If Psg.Contains("/") Then Delim = "/"
                        Dim HoldEntry As New ModSt.StructEntry

                        ' The first entry for a row carries the whole verse text, with Refx and
                        ' RefxTo both set to the verse.
                        HoldEntry = New ModSt.StructEntry With {
                            .Locations = {New ModSt.StructLocation With {
                                      .Refx = Refx,
                                      .RefxTo = Refx
                                      }
                        },
                            .Text = TextData.Verses(Refx).Text
                        }
                        Entrys.Add(HoldEntry)

                        For Each SelectWord As String In Psg.Split({Delim}, StringSplitOptions.RemoveEmptyEntries)
                            ' Word entries set only Refx; their Text is the single word or phrase.
                            HoldEntry = New ModSt.StructEntry With {
                                    .Locations = {New ModSt.StructLocation With {
                                                               .Refx = Refx
                                                               }
                                    },
                                    .Text = SelectWord
                                }
                            Entrys.Add(HoldEntry)
                        Next
                    Next
                End If
        End Select

        ' HoldEntrys and IMax are replaced only when at least one entry was built; an empty or
        ' missing list leaves their earlier values in place. IMax here is the entry count.
        If Entrys.Count > 0 Then
            HoldEntrys = Entrys.ToArray
            IMax = HoldEntrys.Length
        End If
    End Sub

    ''' <summary>
    ''' Formats one entry's card text for Config and returns the parsed lines. HoldFontSize reports
    ''' the font size of the final, fitting pass. Holdx needs three elements on the BBT/BBB
    ''' MemoryVerse path.
    ''' </summary>
    Private Function Flashcards_GetVerse(g As Graphics, Config As EnumFlashcardsConfig, Entry As ModSt.StructEntry,
                                         Holdx As Integer(), TextWidth As Single, TextHeight As Single, VertGap As Single, ByRef HoldFontSize As Single) As String()

        Dim Lines As String() = Nothing
        Dim TwoVerseConnector As Boolean = False
        ' TwoVerseConnector marks an entry that is shown as one verse with a reference header.
        ' TwiceUsed sets it only when both locations are in the same verse, so TwiceUsed entries
        ' need at least two locations.
        Select Case Config
            Case EnumFlashcardsConfig.Verse, EnumFlashcardsConfig.VerseGeneric, EnumFlashcardsConfig.MemoryVerse, EnumFlashcardsConfig.FTV,
                 EnumFlashcardsConfig.Club150, EnumFlashcardsConfig.Club300, EnumFlashcardsConfig.LeaderGuide, EnumFlashcardsConfig.OnceUsed
                TwoVerseConnector = True
            Case EnumFlashcardsConfig.TwiceUsed
                If Entry.Locations(0).Refx = Entry.Locations(1).Refx Then TwoVerseConnector = True
        End Select

        'reduce font size until all verses fit on a single panel
        Dim HoldFont = InResourceParams.Fontsize
        Do
            HoldFontSize = HoldFont

            Dim PrintReference As Boolean = True
            ' These organizations never get the reference header, even when TwoVerseConnector is
            ' set.
            Select Case ModInfo.Orgcodex
                Case EnumOrgcodex.BBT, EnumOrgcodex.BBB, EnumOrgcodex.AG, EnumOrgcodex.NAZ
                    PrintReference = False
            End Select

            Dim TextReference As String = String.Empty
            ' The header is the black color, a range image when the verse has a nonzero _Memory,
            ' and the full reference, ending with a line feed.
            If TwoVerseConnector And PrintReference Then
                TextReference = ModRtz.RtzColorx(EnumSettingsColors.Black, False)
                If PrintReference Then
                    If TextData.Verses(Entry.Locations(0).Refx)._Memory > 0 Then _
                        TextReference &= RangeFilterImageRtzFromRefx(ModInfo.Orgcodex, Entry.Locations(0).Refx, False, HoldFont, False)
                    TextReference &= ModRtz.RtzFontx(EnumSettingsFonts.Standard, HoldFont, EnumPrintAlignment.LeftMargin) & RefxFormat(Entry.Locations(0).Refx, pRefStyle:=EnumRefStyle.Full) & "├\b0┤" & vbLf
                End If
            End If

            Dim XOffSet As Integer = 0
            Dim Text As String = String.Empty
            Select Case Config
                Case EnumFlashcardsConfig.Verse, EnumFlashcardsConfig.VerseGeneric, EnumFlashcardsConfig.MemoryVerse, EnumFlashcardsConfig.FTV, EnumFlashcardsConfig.Club150, EnumFlashcardsConfig.Club300
                    ' BBT and BBB memory verses skip keyword highlighting and lay out the memory
                    ' segments, split on "=", as arrow-bulleted items.
                    If Config = EnumFlashcardsConfig.MemoryVerse And OrgcodexIn(EnumOrgcodex.BBT, EnumOrgcodex.BBB) Then
                        Dim HiliteOff As New StructHiliteMode With {
                            .Mode = EnumHiliteMode.None
                        }
                        Dim TextMemory = MemorySegsFormatForParsing(Entry.Text, "=")
                        Text = SqFormat(TextMemory, HiliteOff, EnumSqBullet.Arrow, Holdx(0), Holdx(1), Holdx(2), 13, 0, HoldFont, False, True)
                    Else
                        Dim Hilite As New StructHiliteMode

                        ' Sets each organization's highlight style. Organizations not listed get
                        ' keyword bars with the default limit.
                        Select Case ModInfo.Orgcodex
                            Case EnumOrgcodex.BBT, EnumOrgcodex.BBB
                                Select Case Config
                                    Case EnumFlashcardsConfig.MemoryVerse, EnumFlashcardsConfig.LeaderGuide
                                        Hilite.Mode = EnumHiliteMode.None
                                    Case Else
                                        Hilite.Mode = EnumHiliteMode.Keywords
                                        Hilite.Style = EnumHiliteStyle.KeywordsBar
                                End Select
                                Hilite.KeywordOccursHiliteLimit = 2

                            Case EnumOrgcodex.AG
                                Hilite.Mode = EnumHiliteMode.Keywords
                                Hilite.Style = EnumHiliteStyle.KeywordsBar
                                ' Divisions other than TBQ and XP5 keep the default
                                ' KeywordOccursHiliteLimit.
                                Select Case InResourceParams.Division
                                    Case EnumDivision.AG_TBQ
                                        Hilite.KeywordOccursHiliteLimit = 2
                                    Case EnumDivision.AG_XP5
                                        Hilite.KeywordOccursHiliteLimit = 1
                                End Select

                            Case EnumOrgcodex.AACS, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ
                                Hilite.Mode = EnumHiliteMode.Keywords
                                Hilite.Style = EnumHiliteStyle.KeywordsBar
                                Hilite.JumpFlag = True

                            Case EnumOrgcodex.BQF, EnumOrgcodex.SIM
                                Hilite.Mode = EnumHiliteMode.None

                            Case EnumOrgcodex.CMA
                                Hilite.Mode = EnumHiliteMode.Keywords
                                Hilite.Style = EnumHiliteStyle.Bold
                                Hilite.JumpFlag = True

                            Case EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB
                                Hilite.Mode = EnumHiliteMode.Keywords
                                Hilite.Style = EnumHiliteStyle.KeywordsBar
                                ' Jump marks are shown only on MemoryVerse cards for these
                                ' organizations.
                                Hilite.JumpFlag = (Config = EnumFlashcardsConfig.MemoryVerse)
                                Hilite.KeywordOccursHiliteLimit = 2

                            Case Else
                                Hilite.Mode = EnumHiliteMode.Keywords
                                Hilite.Style = EnumHiliteStyle.KeywordsBar
                        End Select

                        ' Keyword counts are computed against the first location's verse only.
                        Hilite.Refxs = RefxsInit(Entry.Locations(0).Refx)
                        Text = HiliteFormat(Entry.Text, Hilite,,,,, 0, HoldFont)
                    End If

                Case EnumFlashcardsConfig.LeaderGuide
                    ' The stored text is used as is, trimmed: the verse text for a verse entry, or
                    ' the word for a word entry.
                    Text = Entry.Text.Trim

                Case EnumFlashcardsConfig.OnceUsed
                    Dim Hilite As New StructHiliteMode With {
                        .Mode = EnumHiliteMode.Keywords,
                        .Style = EnumHiliteStyle.KeywordsBar
                    }
                    Hilite.Refxs = RefxsInit(Entry.Locations(0).Refx)

                    ' One mark with Wlen 1 shades just the word at the entry's location, on top of
                    ' the keyword bars.
                    Dim Hilites(0) As StructHilite
                    With Hilites(0)
                        .Style = EnumHiliteStyle.ShadeBlackWithWhiteRound
                        .Bold = True
                        .Location = Entry.Locations(0)
                        .Location.Wlen = 1
                    End With
                    Text = HiliteFormat(TextData.Verses(Entry.Locations(0).Refx).Text, Hilite, Hilites, HoldFontSize:=HoldFont)

                Case EnumFlashcardsConfig.TwiceUsed
                    'multiple verse reference double marked indicators in Hilite array at proper offsets,
                    'this style of processing needed when verse is a compound entry formed by two adjacent verses
                    Dim HoldReferences As String = String.Empty
                    ' Vx counts the locations used across both loops. Example: locations in verses
                    ' 10 and 12 take two outer passes, one mark each, with a reference prefix
                    ' before each verse. Locations both in verse 10 add two marks in one inner
                    ' pass, so one verse prints with both words shaded.
                    Dim Vx = 0
                    Do
                        Dim Idx = 0
                        Dim Refx As Integer = 0
                        Dim Hilites As StructHilite()

                        Do
                            ' Idx is 0 at the start of each outer pass, so the array is cut back
                            ' to one element and each verse gets only its own marks.
                            ReDim Preserve Hilites(Idx)
                            With Hilites(Idx)
                                .Style = EnumHiliteStyle.ShadeBlackWithWhiteRound
                                .Bold = True
                                Vx += 1
                                Refx = Entry.Locations(Vx - 1).Refx
                                .Location = Entry.Locations(Vx - 1)
                                .Location.Wlen = 1
                            End With
                            Idx += 1
                        Loop Until Vx = 2 Or Entry.Locations(0).Refx <> Entry.Locations(1).Refx

                        'add to references if required
                        If HoldReferences <> "" Then HoldReferences &= vbCrLf & "├RtzYOffset" & (ModRtz.PrintFont.GetHeight(g) / 2).ToString & "┤"
                        ' The bold reference prefix appears only for entries spanning two verses,
                        ' since same-verse entries rely on the header.
                        If Not TwoVerseConnector Then
                            If TextData.Verses(Refx)._Memory > 0 _
                                    Then HoldReferences &= RangeFilterImageRtzFromRefx(ModInfo.Orgcodex, Refx, False, HoldFont, False) & ModRtz.RtzFontx(EnumSettingsFonts.Standard, HoldFont)
                            HoldReferences &= "├\b1┤" & TextData.Verses(Refx).Ref & "├\b0┤ – "
                        End If

                        'process text
                        Dim Hilite As New StructHiliteMode With {
                            .Mode = EnumHiliteMode.Keywords,
                            .Style = EnumHiliteStyle.KeywordsBar
                        }
                        Hilite.Refxs = RefxsInit(Refx)
                        HoldReferences &= HiliteFormat(TextData.Verses(Refx).Text, Hilite, Hilites, HoldFontSize:=HoldFont)

                    Loop Until Vx = 2 Or Entry.Locations(1).Refx = 0
                    ' The outer loop ends after two locations or when the second location's Refx
                    ' is 0, so a one-verse entry prints a single block.
                    Text &= HoldReferences
            End Select

            ' Lines wrap at TextWidth because XOffSet stays 0.
            Lines = ModRtz.RtzParse(g, True, TextReference & Text, XOffSet + TextWidth)
            Dim SizeHeight As Integer = CInt(ModRtz.PrintFont.GetHeight(g))
            ' Example: font height 16, six lines and VertGap 0.2 give 96 * 1.2 = 115.2, which fits
            ' a TextHeight of 130. Here VertGap scales the height as a fraction instead of adding
            ' a fixed gap per line.
            If (SizeHeight * Lines.Length) * (1 + VertGap) <= TextHeight Then
                Exit Do
            Else
                HoldFont -= 0.5
            End If
        Loop

        Return Lines
    End Function

    ''' <summary>
    ''' Resets FlashcardsPrinted and builds one entry per verse for bordered cards or question
    ''' pages. IMax then counts pages of twelve entries.
    ''' </summary>
    Private Sub FlashcardsBorder_Init(TempConfig As EnumFlashcardsConfig)
        FlashcardsConfig = TempConfig
        FlashcardsPrinted = 0

        Dim Entrys As New List(Of ModSt.StructEntry)

        Select Case FlashcardsConfig
            Case EnumFlashcardsConfig.Club150b, EnumFlashcardsConfig.Club300b, EnumFlashcardsConfig.QuotesWithRef, EnumFlashcardsConfig.QuotesWithoutRef
                ' One entry is made per element of HoldRefxs, using only the verse index.
                For Idx = 0 To HoldRefxs.GetUpperBound(0)
                    Dim HoldEntry As New ModSt.StructEntry
                    HoldEntry.Locations = New ModSt.StructLocation() {New ModSt.StructLocation With {.Refx = HoldRefxs(Idx)}}
                    Entrys.Add(HoldEntry)
                Next

            Case EnumFlashcardsConfig.Questions
                'create a pseudo entry collection each of twelve entries per page
                Dim Sql As String = ModQues.QuesSql(InResourceParams.Range,,,, "QuesKind<>" & EnumQuesKind.Statistical, True)

                Dim Questions = ModQues.QuesRangeToQd(New String() {ModQues.QuesFileOfficial}, Sql, False, EnumSortOrder.Chrono)
                ' If the query returns Nothing, no entries are built, and HoldEntrys and IMax keep
                ' their earlier values.
                If Questions Is Nothing Then Exit Select

                Dim BackupRef = 0
                For Each SelectEntry In Questions
                    ' Only a repeat of the previous question's RefxLow is skipped, so a verse
                    ' appearing again after another verse gets a second entry.
                    If SelectEntry.RefxLow = BackupRef Then Continue For
                    Dim HoldEntry As New ModSt.StructEntry
                    HoldEntry.Locations = New ModSt.StructLocation() {New ModSt.StructLocation With {.Refx = SelectEntry.RefxLow}}
                    Entrys.Add(HoldEntry)
                    BackupRef = SelectEntry.RefxLow
                Next

        End Select

        If Entrys.Count > 0 Then
            HoldEntrys = Entrys.ToArray
            ' The 0.99 rounds up to whole pages. Example: 25 entries give Int(2.08 + 0.99) = 3
            ' pages, and 24 entries give Int(2.99) = 2 pages.
            IMax = Int(HoldEntrys.Length / 12 + 0.99)
        End If

    End Sub
#End Region

End Module
