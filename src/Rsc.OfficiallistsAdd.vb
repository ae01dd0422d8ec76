' Builds the entries for one or more official lists and appends them to the caller's entry array,
' so that several list ids can be laid out together in one printed resource. For each requested
' list id it sets up the print margins, a measurement graphics object and the print font, then
' picks a data source by list id: keyword, manual-list, two-word or memory reads, or entries it
' builds itself. It then rewrites the result for the active organisation code and gives it titles
' and subheadings. It reads and writes module state shared with the printing code:
' OfficiallistsConfig, InResourceParams, VirtualPdoc and the ModRtz margins and font. When a
' chapter number is given, every read is limited to the part of the resource range that falls
' inside that chapter.
Imports System.Drawing.Printing

Partial Module Rsc

  ''' <summary>
  ''' Entrys is ByRef: new entries go after any existing ones, and the caller gets the combined
  ''' array back. ChapterListChapterx of 0 or less means no chapter restriction. SortOrder is the
  ''' caller's order; some list ids override it for their own step only.
  ''' </summary>
  Public Sub Officiallists_Init_Add(ByVal Listids() As ModSt.EnumListid, ByVal ChapterListChapterx As Integer, _
                                    ByVal SortOrder As ModCommon.EnumSortOrder, _
                                    ByVal ShowFlag As Boolean, ByVal NewPageFlag As Boolean, _
                                    ByVal SplitSentence As Boolean, ByVal ShrinkageCount As Integer, _
                                    ByRef Entrys() As ModSt.StructEntry)

    Dim Ecount As Integer
    Dim i As Integer
    ' The original length is kept so that, once the loop ends, the first newly added entry can be
    ' found and flagged for a new page.
    If Not Entrys Is Nothing Then Ecount = Entrys.Length

    ' OfficiallistsConfig is module-level state and is only ever raised to ChapterLists here; with
    ' no chapter it keeps whatever value it already had. Later steps read it to choose reduction
    ' and headings.
    If ChapterListChapterx > 0 Then OfficiallistsConfig = EnumOfficialListsConfig.ChapterLists

    Dim SubTitle As String = String.Empty
    Dim SubRange As ModSt.StructRange = InResourceParams.Range
    ' Example: chapter bounds 101–130 and a range covering refxs 95–110 give a SubRange of refxs
    ' 101–110, and the chapter's full name becomes the progress subtitle.
    If ChapterListChapterx > 0 Then
      Dim Refxs() As Integer = ModSt.RangeRefxs(InResourceParams.Range)
      Dim RefxList As New List(Of Integer)
      For Each Refx As Integer In Refxs
        If Refx >= ModSt.TextData.Chapters(ChapterListChapterx).RefxLow And Refx <= ModSt.TextData.Chapters(ChapterListChapterx).RefxHigh Then RefxList.Add(Refx)
      Next
      SubRange.Type = ModSt.EnumRangeType.Refxs
      SubRange.Refxs = RefxList.ToArray
      SubTitle = ModSt.TextData.Chapters(ChapterListChapterx).Full
    End If

    Dim EntryList As New List(Of ModSt.StructEntry)
    If Not Entrys Is Nothing Then EntryList.AddRange(Entrys)

    ' The message is shown unconditionally, but it is cleared at the end only through ShowFlag.
    ModCommon.UpdateMessage(True, 13)
    Dim CallerSortOrder As ModCommon.EnumSortOrder = SortOrder
    For Each StepListid In Listids
      i += 1
      ' Restores the caller's order on every pass, because the numeric list ids overwrite
      ' SortOrder below and would otherwise leak their order into the next list id.
      SortOrder = CallerSortOrder
      ModCommon.UpdateProgress(ShowFlag, i, Listids.Length, SubTitle & " " & ModSt.ListidDescrip(StepListid))

      ' Margins are recalculated on each pass before measuring. The page size below depends on the
      ' ModRtz margins these calls set.
      PrintPage_MarginAdjustments()
      ModPrint.PdocBeginPrint_CalcMargins(InResourceParams.PaperSize, 0, 0, ModRtz.PrintMarginLeft, ModRtz.PrintMarginTop, 0)

      ' A new measurement graphics object is created per list id and disposed at the end of the
      ' same pass. Assigning the params and reducing or formatting entries measure text with it.
      Dim MeasureDoc As New Printing.PrintDocument
      Dim g As Graphics = MeasureDoc.PrinterSettings.CreateMeasurementGraphics
      ' The margins are subtracted from both sides, so the usable width is the page bounds minus
      ' twice the left margin; the height is treated the same way with the top margin.
      Dim PageWidth As Single = VirtualPdoc.DefaultPageSettings.Bounds.Width - ModRtz.PrintMarginLeft * 2
      Dim PageHeight As Single = VirtualPdoc.DefaultPageSettings.Bounds.Height - ModRtz.PrintMarginTop * 2

      Dim PageSize As New Drawing.Size(PageWidth, PageHeight + ModRtz.PrintHeightAdjust)
      Dim ResourceParams As StructOfficiallistsParams = Officiallists_AssignParams(g, PageSize, StepListid, ShrinkageCount)
      ' The global print font uses the first configured font face at the size that the params
      ' worked out for this list id and shrinkage count.
      ModRtz.PrintFont = New Font(ModSettings.SettingsFonts(0, 0).Font.Name, ResourceParams.Fontsize, FontStyle.Regular)

      Dim StepSortOrder As ModCommon.EnumSortOrder = SortOrder
      ' In breakdown mode an ascending-chrono request is read and sorted by locator instead.
      ' SortOrder itself stays ChronoHigh, so the section subheadings further down still apply.
      If ModSt.ForceBreakdownMode And SortOrder = ModCommon.EnumSortOrder.ChronoHigh Then
        StepSortOrder = ModCommon.EnumSortOrder.LocatorHigh
      End If

      Dim StepEntrys() As ModSt.StructEntry = Nothing
      Select Case StepListid

        ' Builds two fixed summary rows, verse count and word count, for the chapter. Both share
        ' one Locations array, pointing at the chapter's first verse.
        Case EnumListid.Details
          Dim DetailList As New List(Of ModSt.StructEntry)

          Dim DetailEntryA As New ModSt.StructEntry
          DetailEntryA.Listid = EnumListid.Details
          ReDim DetailEntryA.Locations(0)
          DetailEntryA.Locations(0).Refx = ModSt.TextData.Chapters(ChapterListChapterx).RefxLow
          DetailEntryA.DisplayAlt = "Verses:"
          DetailEntryA.Text = ModSt.TextData.Chapters(ChapterListChapterx).VerseCount.ToString
          DetailList.Add(DetailEntryA)

          ' The structure is reused after being added. Only its strings change, and the list holds
          ' a separate copy of each value.
          DetailEntryA.DisplayAlt = "Words:"
          DetailEntryA.Text = ModSt.TextData.Chapters(ChapterListChapterx).Words.ToString
          DetailList.Add(DetailEntryA)

          StepEntrys = DetailList.ToArray

        Case EnumListid.Sections
          ' Every section entry is relocated to the chapter's first verse before it is kept. If no
          ' sections are found, StepEntrys stays Nothing and the list adds nothing.
          Dim SectionEntrys As List(Of ModSt.StructEntry) = ModSt.ListsFindSections(SubRange)
          If SectionEntrys.Count > 0 Then
            Dim SectionList As New List(Of ModSt.StructEntry)
            For Each eSectionEntry As ModSt.StructEntry In SectionEntrys
              eSectionEntry.Locations(0).Refx = ModSt.TextData.Chapters(ChapterListChapterx).RefxLow
              SectionList.Add(eSectionEntry)
            Next
            StepEntrys = SectionList.ToArray
          End If

        Case EnumListid.Keywords, EnumListid.Keywords1, EnumListid.Keywords2, EnumListid.Keywords3, EnumListid.Keywords1Heading, EnumListid.KeywordsAndPhrases

          ' Only plain Chrono asks the keyword read for chronological order; ChronoHigh does not.
          Dim SortChrono As Boolean = False
          Select Case SortOrder
            Case EnumSortOrder.Chrono
              SortChrono = True
          End Select

          ' For the three org codes listed, a keyword appears at most 3 times; all others use the
          ' shared limit for lists.
          Dim MaximumOccurs As Integer = ModSt.KeywordOccursLimitForLists
          Select Case ModCommon.ModInfo.Orgcodex
            Case ModCommon.EnumOrgcodex.UPCSR, ModCommon.EnumOrgcodex.AACS, ModCommon.EnumOrgcodex.BBB
              MaximumOccurs = 3
          End Select

          Dim KeywordEntrys As New List(Of ModSt.StructEntry)
          Dim eEntrys() As ModSt.StructEntry = ModSt.KeywordDbread(SubRange, StepListid, MaximumOccurs, 0, SortChrono, SortOrder)
          If Not eEntrys Is Nothing Then KeywordEntrys.AddRange(eEntrys)
          ' The combined keyword list also takes in the two- and three-word phrase lists, read
          ' with the same order.
          If StepListid = EnumListid.KeywordsAndPhrases Then KeywordEntrys.AddRange(ModSt.ManlistDbread(SubRange, New EnumListid() {EnumListid.WordPhrase2, EnumListid.WordPhrase3}, SortOrder))

          ' Cross-reference pass, only in Chrono order and only for these three keyword lists.
          ' Entries that have cross-references get a comma-separated verse reference tag. Entries
          ' without cross-references are dropped, except in Keywords2, which keeps the first entry
          ' for each distinct text tagged with its own verse.
          If SortOrder = ModCommon.EnumSortOrder.Chrono AndAlso (StepListid = EnumListid.Keywords Or StepListid = EnumListid.Keywords2 Or StepListid = EnumListid.Keywords3) Then
            Dim CrossRefdList As New List(Of ModSt.StructEntry)
            Dim KeywordStatements As New List(Of String)
            ' For Each over structures yields copies, so the tag written here lives only in the
            ' copy added to CrossRefdList.
            For Each KeywordEntry As ModSt.StructEntry In KeywordEntrys
              Dim WordKeyLocations() As ModSt.StructLocation = ModSt.KeywordCrossRefs(KeywordEntry.WordxKey, KeywordEntry.Locations(0).Refx)
              If Not WordKeyLocations Is Nothing Then
                KeywordEntry.TextTag = ""
                Select Case ModCommon.ModInfo.Orgcodex
                  Case EnumOrgcodex.UPCSR
                    ' For UPCSR the tag lists the entry's own distinct refxs rather than the
                    ' cross-reference locations. Example: Refxs {12, 12, 40} give the references
                    ' of verses 12 and 40, with the repeat skipped.
                    Dim RefsRead As New List(Of Integer)
                    For Each KeywordRefx As Integer In KeywordEntry.Refxs
                      If Not RefsRead.Contains(KeywordRefx) Then
                        RefsRead.Add(KeywordRefx)
                        StringAddDelim(KeywordEntry.TextTag, ", ")
                        KeywordEntry.TextTag &= ModSt.TextData.Verses(KeywordRefx).Ref
                      End If
                    Next
                  Case Else
                    For Each WordKeyLocation As ModSt.StructLocation In WordKeyLocations
                      StringAddDelim(KeywordEntry.TextTag, ", ")
                      KeywordEntry.TextTag &= ModSt.TextData.Verses(WordKeyLocation.Refx).Ref
                    Next
                End Select
                CrossRefdList.Add(KeywordEntry)
              Else
                If StepListid = EnumListid.Keywords2 Then
                  If Not KeywordStatements.Contains(KeywordEntry.Text) Then
                    KeywordEntry.TextTag = ModSt.TextData.Verses(KeywordEntry.Locations(0).Refx).Ref
                    CrossRefdList.Add(KeywordEntry)
                    KeywordStatements.Add(KeywordEntry.Text)
                  End If
                End If
              End If
            Next
            StepEntrys = CrossRefdList.ToArray
          Else
            StepEntrys = KeywordEntrys.ToArray
          End If
          ' Breakdown mode re-sorts keywords with StepSortOrder, which is LocatorHigh when
          ' ChronoHigh was asked for.
          If ModSt.ForceBreakdownMode Then ForceBreakdownEntrysSort(StepEntrys, StepSortOrder)

        Case EnumListid.Verse, EnumListid.VerseMemorySingle, EnumListid.VerseMemoryMultiple, EnumListid.Verse1, EnumListid.Verse2

          ' Memory rows gathered here, by org code, are turned into entries by
          ' Officiallists_Init_Add_Verses.
          Dim VerseMemorys As New List(Of ModSt.StructTextData.StructMemory)

          Select Case ModCommon.ModInfo.Orgcodex

            Case EnumOrgcodex.CMA, EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR, EnumOrgcodex.AACS
              ' One single-verse row per refx in the resource range, typed by that verse's own
              ' memory designation.
              For Each Refx As Integer In ModSt.RangeRefxs(InResourceParams.Range, True)
                Dim VerseMemory As New ModSt.StructTextData.StructMemory
                VerseMemory.Type = ModSt.TextData.Verses(Refx)._Memory
                VerseMemory.RefxLow = Refx
                VerseMemory.RefxHigh = Refx
                VerseMemorys.Add(VerseMemory)
              Next

            Case EnumOrgcodex.OVBQ, EnumOrgcodex.MACSA
              ' Include only verses designated for reinforcement in the filtered Breakdowns
              Dim ReinforceBlockx As Integer = 0
              ' Verse1 maps to block 1 and Verse2 to block 2; every other verse list id keeps
              ' block 0. The block is turned into a breakdown index whose memory-filtered rows are
              ' read.
              Select Case StepListid
                Case EnumListid.Verse1
                  ReinforceBlockx = 1
                Case EnumListid.Verse2
                  ReinforceBlockx = 2
              End Select
              Dim ReinforceBreakdownx As Integer = ModSt.BreakdownxFromBlockx(ReinforceBlockx)
              Dim ReinforcementMemorys() As ModSt.StructTextData.StructMemory = ModSt.MemoryDbRead(New ModSt.StructRange() With {.Type = ModSt.EnumRangeType.Breakdown, .Breakdownx = ReinforceBreakdownx}, ModSt.EnumRangeFilter.Memory)
              VerseMemorys.AddRange(ReinforcementMemorys)

            Case Else

              ' Reads every memory row with no range or filter. For OVBT, BBB and AG: Verse keeps
              ' any designated row, VerseMemorySingle keeps designated rows of one verse, and
              ' VerseMemoryMultiple keeps designated rows that span verses. Other list ids in that
              ' group keep nothing, because SelectFlag stays False. All other org codes keep every
              ' row.
              Dim EligibleVerses() As ModSt.StructTextData.StructMemory = ModSt.MemoryDbRead(New ModSt.StructRange, ModSt.EnumRangeFilter.None)
              For Each MemoryRow As ModSt.StructTextData.StructMemory In EligibleVerses
                Dim SelectFlag As Boolean = False
                Select Case ModCommon.ModInfo.Orgcodex
                  Case EnumOrgcodex.OVBT, EnumOrgcodex.BBB, EnumOrgcodex.AG
                    Select Case StepListid
                      Case EnumListid.Verse
                        SelectFlag = MemoryRow.Type <> ModSt.EnumRangeFilter.None
                      Case EnumListid.VerseMemorySingle
                        SelectFlag = MemoryRow.Type <> ModSt.EnumRangeFilter.None And MemoryRow.RefxLow = MemoryRow.RefxHigh
                      Case EnumListid.VerseMemoryMultiple
                        SelectFlag = MemoryRow.Type <> ModSt.EnumRangeFilter.None And MemoryRow.RefxLow <> MemoryRow.RefxHigh
                    End Select
                  Case Else
                    SelectFlag = True
                End Select
                If SelectFlag Then VerseMemorys.Add(MemoryRow)
              Next

          End Select

          StepEntrys = Officiallists_Init_Add_Verses(StepListid, SortOrder, VerseMemorys)

        ' Builds a grid with one entry per chapter. The chapter's memory rows are appended to its
        ' text as a comma-separated list of verse references, each with a prefix for its memory
        ' type.
        Case EnumListid.MemoryDots

          If Not ModSt.TextData.Memorys Is Nothing Then

            Dim MemoryReadFlag() As Boolean = New Boolean(ModSt.TextData.Memorys.GetUpperBound(0)) {}

            Dim GridRowLimit As Integer
            ' Paper sizes not listed leave GridRowLimit at 0. The count checked below starts at 1,
            ' so it can then never match.
            Select Case InResourceParams.PaperSize
              Case EnumPaperSize.Short, EnumPaperSize.A4
                GridRowLimit = GridYMax
              Case EnumPaperSize.Wide, EnumPaperSize.Manualx18, EnumPaperSize.Manualx20
                GridRowLimit = GridYMax
            End Select
            Dim GridCount As Integer

            Dim PagingVerbiage As String = ModPhrase.VerbiageForMemoryVerse()

            ' Chapter indexes start at 1. StepEntrys starts as Nothing, and ReDim Preserve creates
            ' it on the first chapter.
            For ChapterRowx As Integer = 1 To ModSt.TextData.Chapters.GetUpperBound(0)

              ReDim Preserve StepEntrys(GridCount)

              With StepEntrys(GridCount)
                ReDim Preserve .Locations(0)
                ' A chapter that begins where its book begins opens a new subheading carrying the
                ' book's full name.
                If ModSt.TextData.Chapters(ChapterRowx).RefxLow = ModSt.TextData.Books(ModSt.TextData.Chapters(ChapterRowx).BookKey).RefxLow Then
                  .DisplaySubTitle = ModSt.TextData.Books(ModSt.TextData.Chapters(ChapterRowx).BookKey).Full
                  .NewSub = True
                End If
                .DisplayLeftTitle = ModSt.TextData.Chapters(ChapterRowx).Nbr.ToString
                .DisplayLeftTitleWidth = 25
              End With
              GridCount += 1

              Dim ChapterMemorys As New List(Of ModSt.StructTextData.StructMemory)
              For MemoryRowx As Integer = 0 To ModSt.TextData.Memorys.GetUpperBound(0)
                ' A memory row belongs to the chapter of its first verse, so a row spanning a
                ' chapter boundary is listed only under its starting chapter.
                If Not MemoryReadFlag(MemoryRowx) And ModSt.TextData.Verses(ModSt.TextData.Memorys(MemoryRowx).RefxLow).ChapterKey = ChapterRowx Then ChapterMemorys.Add(ModSt.TextData.Memorys(MemoryRowx))
              Next
              For Each ChapterMemory As ModSt.StructTextData.StructMemory In ChapterMemorys
                Dim MemoryText As String = ModSt.RefxFormat(ChapterMemory.RefxLow, ChapterMemory.RefxHigh, ModSt.EnumRefStyle.VerseNbr)
                Dim MemoryPrefix As String = String.Empty
                Select Case ModSt.TextData.Verses(ChapterMemory.RefxLow)._Memory
                  Case EnumRangeFilter.Memory
                    MemoryPrefix = "&"
                  Case EnumRangeFilter.Club300
                    MemoryPrefix = "@"
                  Case EnumRangeFilter.ConsecStart
                    MemoryPrefix = "|"
                End Select
                ' The last entry's item count is its comma count plus one. Example: "&3,5" holds 2
                ' items. When the count reaches GridRowLimit, a continuation entry with a blank
                ' left title is opened, so no cell holds more than GridRowLimit items.
                Dim StatementRows As Integer = ModCommon.IndexOfCount(StepEntrys(StepEntrys.GetUpperBound(0)).Text, ",") + 1
                If StatementRows = GridRowLimit Then
                  ReDim Preserve StepEntrys(GridCount)
                  With StepEntrys(GridCount)
                    ReDim Preserve .Locations(0)
                    .FenvavoContinuation = True
                    .DisplayLeftTitle = ""
                    .DisplayLeftTitleWidth = 25
                  End With
                  GridCount += 1
                ElseIf StepEntrys(StepEntrys.GetUpperBound(0)).Text <> "" Then
                  StepEntrys(StepEntrys.GetUpperBound(0)).Text &= ","
                End If
                StepEntrys(StepEntrys.GetUpperBound(0)).Text &= MemoryPrefix & MemoryText
              Next

            Next

            Select Case ModCommon.ModInfo.Orgcodex
              Case EnumOrgcodex.CMA
                For StatementRow As Integer = 0 To StepEntrys.Length - 1
                  StepEntrys(StatementRow).Title = PagingVerbiage
                Next
            End Select

          End If

        Case EnumListid.KeywordsChapter, EnumListid.BackToBacks, EnumListid.Alliterations, EnumListid.Possessives, EnumListid.WordPhrase2, EnumListid.WordPhrase3
          StepEntrys = ModSt.ManlistDbread(SubRange, New EnumListid() {StepListid}, SortOrder)

        Case EnumListid.NumbersAll, EnumListid.Numbers, EnumListid.Ordinals, EnumListid.Cardinals, EnumListid.Comparatives, EnumListid.Superlatives

          ' SortOrder is the ByVal parameter itself, so this override also carries into the
          ' headings below for this list id; it is reset to the caller's order for the next one.
          If StepListid = EnumListid.Superlatives Then
            SortOrder = EnumSortOrder.Value
          Else
            If ModCommon.ModInfo.Orgcodex = EnumOrgcodex.AG Then
              SortOrder = EnumSortOrder.Chrono
            Else
              SortOrder = EnumSortOrder.Alpha
            End If
          End If

          ' The key-conditions flag is set only for BBT, BBB and AG. The read is told whether
          ' chapter-list configuration is active.
          Dim KeyConditions As Boolean = ModCommon.OrgcodexIn(New EnumOrgcodex() {EnumOrgcodex.BBT, EnumOrgcodex.BBB, EnumOrgcodex.AG})
          StepEntrys = ModSt.ManlistDbread(SubRange, New EnumListid() {StepListid}, SortOrder, 0, 0, 0, "", KeyConditions, False, OfficiallistsConfig = EnumOfficialListsConfig.ChapterLists, True)
          If Not StepEntrys Is Nothing Then
            Select Case StepListid
              Case EnumListid.Numbers, EnumListid.Ordinals, EnumListid.Cardinals
                Select Case ModCommon.ModInfo.Orgcodex
                  Case EnumOrgcodex.CMA, EnumOrgcodex.OVBT
                    ' For CMA and OVBT, every entry with the same numeric value shows all the
                    ' distinct texts for that value, sorted and joined. Example: value 3 with
                    ' texts "three" and "third" makes each of those entries read "third / three".
                    Dim LineValues As New List(Of Single)
                    For Each StepEntry As ModSt.StructEntry In StepEntrys
                      If Not LineValues.Contains(StepEntry.Value) Then LineValues.Add(StepEntry.Value)
                    Next
                    For Each LineValue As Single In LineValues
                      Dim LineTexts As New List(Of String)
                      For Each StepEntry As ModSt.StructEntry In StepEntrys
                        If StepEntry.Value = LineValue Then
                          If Not LineTexts.Contains(StepEntry.Text) Then LineTexts.Add(StepEntry.Text)
                        End If
                      Next
                      LineTexts.Sort()
                      Dim LineText As String = Join(LineTexts.ToArray, " / ")
                      For eStepEntry As Integer = 0 To StepEntrys.GetUpperBound(0)
                        If StepEntrys(eStepEntry).Value = LineValue Then StepEntrys(eStepEntry).Text = LineText
                      Next
                    Next
                End Select
            End Select
          End If

          ' Chapter lists are reduced only when sentences may be split; plain lists are always
          ' trimmed to fit.
          Select Case OfficiallistsConfig
            Case EnumOfficialListsConfig.ChapterLists
              If SplitSentence Then StepEntrys = Officiallists_Init_Add_ReduceChapterLists(g, ResourceParams, StepListid, SortOrder, StepEntrys)
            Case EnumOfficialListsConfig.Lists
              StepEntrys = Officiallists_Init_Add_ReduceOverLimit(g, ResourceParams, StepEntrys)
          End Select

        Case EnumListid.WordWithinWord, EnumListid.WordsOneLetterDifferent, EnumListid.Anagrams
          ' Two-word lists always sort by key and ignore the requested order.
          StepEntrys = ModSt.TwowordDbread(SubRange, New EnumListid() {StepListid}, , , ModCommon.EnumSortOrder.Key)

        Case EnumListid.Parentheticals, EnumListid.Questions, EnumListid.Exclamations, EnumListid.OldTestaments
          StepEntrys = ModSt.ManlistDbread(SubRange, New EnumListid() {StepListid}, StepSortOrder)
          If Not StepEntrys Is Nothing Then
            If SplitSentence Then StepEntrys = Officiallists_Init_Add_SentenceFormat(g, ResourceParams, StepEntrys, ShrinkageCount)
          End If

        Case EnumListid.OldTestamentsByBook
          Dim BookEntrys As New List(Of ModSt.StructEntry)
          Dim StatementEntrys() As ModSt.StructEntry = ModSt.ManlistDbread(SubRange, New EnumListid() {EnumListid.OldTestaments}, StepSortOrder)
          For Each StatementEntry As ModSt.StructEntry In StatementEntrys
            ' Each statement is repeated once per book named in its Info, after any ">" is removed
            ' and the text is split on ";". Example: ">A;B" gives two entries, with Info "A" and
            ' "B".
            Dim BookNames() As String = StatementEntry.Info.Replace(">", "").Split(";")
            For Each BookName As String In BookNames
              StatementEntry.Info = BookName
              BookEntrys.Add(StatementEntry)
            Next
          Next
          StepEntrys = BookEntrys.ToArray

      End Select

      If Not StepEntrys Is Nothing Then

        Dim ListTitle As String = String.Empty
        ' CMA and OVBT get a "Lists:" prefix and AG a fixed title. Others use the first entry's
        ' own title if it has one, else the list's title.
        Select Case ModCommon.ModInfo.Orgcodex
          Case EnumOrgcodex.CMA, EnumOrgcodex.OVBT
            ListTitle = "Lists: " & ModSt.ListidTitle(StepListid)
          Case EnumOrgcodex.AG
            ListTitle = "Full Analysis"
          Case Else
            If StepEntrys IsNot Nothing AndAlso StepEntrys.Length <> 0 AndAlso StepEntrys(0).Title <> "" Then
              ListTitle = StepEntrys(0).Title
            Else
              ListTitle = ModSt.ListidTitle(StepListid)
            End If
        End Select

        Dim ListSubTitle As String = String.Empty

        For eEntry As Integer = 0 To StepEntrys.Length - 1

          With StepEntrys(eEntry)

            ' Only in plain list configuration, and only at the first entry, AG sets a subtitle
            ' and a count. Because ListSubTitle keeps its value, every later entry of this list id
            ' also gets that subtitle.
            If OfficiallistsConfig = EnumOfficialListsConfig.Lists Then
              If eEntry = 0 Then
                Select Case ModCommon.ModInfo.Orgcodex
                  Case EnumOrgcodex.AG
                    ListSubTitle = ModSt.ListidDescrip(StepListid)
                    Select Case StepEntrys(eEntry).Listid
                      Case EnumListid.WordPhrase2, EnumListid.WordPhrase3
                        ' Phrase lists count distinct phrases, using TextTag when it is set and
                        ' Text otherwise. Other lists count entries of the same list id that are
                        ' not continuation rows.
                        Dim SubstatementTexts As New List(Of String)
                        For Each Substatement As ModSt.StructEntry In StepEntrys
                          If Substatement.Listid = StepEntrys(eEntry).Listid Then
                            Dim SubstatementText As String = Substatement.TextTag
                            If SubstatementText = "" Then SubstatementText = Substatement.Text
                            If Not SubstatementTexts.Contains(SubstatementText) Then SubstatementTexts.Add(SubstatementText)
                          End If
                        Next
                        .DisplaySubCount = SubstatementTexts.Count
                      Case Else
                        Dim ContinuedListCount As Integer = 0
                        For Each Substatement As ModSt.StructEntry In StepEntrys
                          If Substatement.Listid = StepEntrys(eEntry).Listid And Not Substatement.FenvavoContinuation Then ContinuedListCount += 1
                        Next
                        .DisplaySubCount = ContinuedListCount
                    End Select
                    .NewSub = True
                  Case Else
                    ' We do not need DisplaySubCount values
                End Select
              End If
            End If

            ' Every entry is restamped with the step's list id and its possibly overridden sort
            ' order, so entries read under a different id, such as the phrase lists, end up under
            ' this id.
            .Listid = StepListid
            If ListSubTitle <> "" Then .DisplaySubTitle = ListSubTitle
            .Random = SortOrder
            .Title = ListTitle

            Select Case ModCommon.ModInfo.Orgcodex
              Case EnumOrgcodex.OVBT, EnumOrgcodex.CMA
                ' Do not print 'Chrono' on sort order headings
              Case Else
                ' For org codes other than OVBT and CMA, the title shows the order that was
                ' actually used. Other orders add nothing.
                Select Case SortOrder
                  Case EnumSortOrder.Chrono, EnumSortOrder.ChronoHigh
                    .Title &= " — Learning Order"
                  Case EnumSortOrder.Alpha
                    .Title &= " — Alphabetical"
                End Select
            End Select

          End With

        Next ' Entry

        If ModSt.ForceBreakdownMode Then

          ' In breakdown mode with ChronoHigh, keyword entries are grouped by the section id of
          ' the verse at their last location. A new subheading starts whenever that id changes
          ' from the previous keyword entry.
          If SortOrder = ModCommon.EnumSortOrder.ChronoHigh Then
            Dim VerseSectionId As String = String.Empty
            Dim SubSectionId As String = String.Empty
            For eStepEntry As Integer = 0 To StepEntrys.Length - 1
              Select Case StepEntrys(eStepEntry).Listid
                Case EnumListid.Keywords
                  Dim sVerseSectionId As String = ModSt.TextData.Verses(StepEntrys(eStepEntry).Locations(StepEntrys(eStepEntry).Locations.Length - 1).Refx)._SectionId
                  If sVerseSectionId <> VerseSectionId Then
                    VerseSectionId = sVerseSectionId
                    SubSectionId = sVerseSectionId
                    StepEntrys(eStepEntry).NewSub = True
                  End If
                  StepEntrys(eStepEntry).DisplaySubTitle = SubSectionId
              End Select
            Next
          End If

        Else

          ' Otherwise keyword and Verse1 entries are grouped by the chapter of their first
          ' location's verse. Starting the key at 0 makes the first such entry always open a
          ' subheading.
          Dim VerseChapterKey As Integer = 0
          Dim SubChapterName As String = String.Empty
          For eStepEntry As Integer = 0 To StepEntrys.Length - 1
            Select Case StepEntrys(eStepEntry).Listid
              Case EnumListid.Keywords, EnumListid.Verse1
                Dim sVerseChapterKey As Integer = ModSt.TextData.Verses(StepEntrys(eStepEntry).Locations(0).Refx).ChapterKey
                If sVerseChapterKey <> VerseChapterKey Then
                  VerseChapterKey = sVerseChapterKey
                  SubChapterName = ModSt.TextData.Chapters(ModSt.TextData.Verses(StepEntrys(eStepEntry).Locations(0).Refx).ChapterKey).Full
                  StepEntrys(eStepEntry).NewSub = True
                End If
                StepEntrys(eStepEntry).DisplaySubTitle = SubChapterName
            End Select
          Next

        End If

        EntryList.AddRange(StepEntrys)

      End If

      ' Disposed here at the end of each pass, because a new measurement object is made for the
      ' next list id.
      g.Dispose()
      MeasureDoc.Dispose()
    Next

    ' When nothing at all was collected, Entrys is left exactly as the caller passed it.
    If EntryList.Count > 0 Then Entrys = EntryList.ToArray
    ' Marks the first newly added entry so the new lists start a page. Example: 10 existing
    ' entries plus 5 new ones set NewPage on Entrys(10). Nothing is marked when no entries were
    ' added.
    If NewPageFlag AndAlso Not Entrys Is Nothing AndAlso Ecount < Entrys.Length Then Entrys(Ecount).NewPage = True

    ' Progress is reset to empty after all list ids are done.
    ModCommon.UpdateProgress(ShowFlag, 0, 0, "")
    ModCommon.UpdateMessage(ShowFlag, 0)

  End Sub

End Module
