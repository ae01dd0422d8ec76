''' <summary>Crosswords, Word Search and Bubble Test: tile, options panel, Go, print preview.</summary>
Public Class WordGamesTests

    ''' <summary>As a BBT user: the tile, the range, what Setup sets on the panel, Go. Returns the answers used, upper case.</summary>
    Private Shared Function Answers(Resource As Rsc.EnumResource, Range As StructRange, Optional Setup As Action(Of NamespaceMain.CntOptions) = Nothing) As List(Of String)
        ' Each call starts the program as user BBT and closes the window in Finally, so a failed
        ' assertion still shuts the window before the next test.
        Dim Main = StartTests.StartAs("BBT")
        Try
            Dim Options = Ui.ClickTile(Main, Resource)
            ' The directions label must name the clicked resource, which shows the tile opened the
            ' options for that resource and not another.
            Assert.Equal("Options for: " & Rsc.ResourceDescrip(Resource), Options.LabXDirections.Text)
            Options.RangeControl1.SelectedRange = Range
            If Setup IsNot Nothing Then Setup(Options)
            Ui.RunClosingDialogs(Sub() Options.ButXGo.PerformClick())
            Assert.NotEmpty(Ui.PreviewPages)
            ' Bubble Test answers come from BubbleTestTas, not Blanks; "+" is removed and the text
            ' upper-cased, so a text "faith+works" becomes "FAITHWORKS" and can match a
            ' run-together pair from RangeAnswers.
            If Resource = Rsc.EnumResource.BubbleTest Then Return CType(Ui.RscField("BubbleTestTas"), ModTest.StructTestTa()).Select(Function(A) A.Text.Replace("+", "").ToUpper).ToList
            ' For Crosswords and Word Search only the blanks flagged Used count as printed.
            Dim Used = CType(Ui.RscField("Blanks"), ModTest.StructBlanks()).Where(Function(B) B.Used).ToList
            ' Each clue shows words of its verse around the blank.
            Assert.All(Used, Sub(B) Assert.Matches("[A-Za-z]", B.Qa(0).Question))
            ' Only the first question/answer pair of each used blank is read, and its Answer is
            ' returned as stored, without the upper-casing the Bubble Test branch does.
            Return Used.Select(Function(B) B.Qa(0).Answer).ToList
        Finally
            Main.Close()
        End Try
    End Function

    ''' <summary>The words of the range, and each two neighbours run together (a two-word answer: "JESUSCHRIST").</summary>
    Private Shared Function RangeAnswers(Range As StructRange) As HashSet(Of String)
        Dim Words As New HashSet(Of String)
        For Each Refx In RangeRefxs(Range)
            ' Splitting the upper-cased verse on runs of non-letters drops punctuation, and the
            ' Where drops the empty piece a leading or trailing mark leaves, so "faith, and" gives
            ' FAITH and AND.
            Dim W = System.Text.RegularExpressions.Regex.Split(TextData.Verses(Refx).Text.ToUpper, "[^A-Z]+").Where(Function(X) X <> "").ToArray
            For I = 0 To W.Length - 1
                ' Each word after the first is also added joined to the one before, so FAITH AND
                ' adds FAITHAND; the HashSet drops repeats across verses.
                Words.Add(W(I)) : If I > 0 Then Words.Add(W(I - 1) & W(I))
            Next
        Next
        Return Words
    End Function

    ''' <summary>
    ''' The three resources go in as Integer constants and are cast back to the enum in the body.
    ''' </summary>
    <Theory>
    <InlineData(CInt(Rsc.EnumResource.Crosswords))>
    <InlineData(CInt(Rsc.EnumResource.WordSearch))>
    <InlineData(CInt(Rsc.EnumResource.BubbleTest))>
    Public Sub PrintsWordsOfTheChosenChapter(Resource As Integer)
        Dim Used = Answers(CType(Resource, Rsc.EnumResource), Ui.Chapters("2"))
        Assert.NotEmpty(Used)
        ' Every answer must be a word, or two neighbouring words, of chapter 2; answers are made a
        ' set first so a repeated answer doesn't matter.
        Assert.Subset(RangeAnswers(Ui.Chapters("2")), New HashSet(Of String)(Used))
    End Sub

    <Fact>
    Public Sub WordPatternFilterChangesTheWords()
        ' Lists off, "words that start with" s, unique answers.
        Dim Used = Answers(Rsc.EnumResource.Crosswords, Ui.Chapters("1"), Sub(O)
                                                                        O.LsvExFilter0.Items(0).Checked = False
                                                                        O.ChkOptionsUnique.Checked = True
                                                                        ' Clearing the current cell first means the grid
                                                                        ' holds no cell in edit while the values below are
                                                                        ' set.
                                                                        O.GrdExFilter.CurrentCell = Nothing
                                                                        ' Row 0 of the filter grid: column 0 turns that
                                                                        ' filter on and column 2 holds its pattern.
                                                                        O.GrdExFilter.Rows(0).Cells(0).Value = True
                                                                        O.GrdExFilter.Rows(0).Cells(2).Value = "s"
                                                                    End Sub)
        Assert.NotEmpty(Used)
        ' The pattern was lower-case "s" but the answers come back upper case, so they are checked
        ' against "S".
        Assert.All(Used, Sub(W) Assert.StartsWith("S", W))
        ' A repeated answer would make the Distinct count smaller, so equal counts show the unique
        ' option took effect.
        Assert.Equal(Used.Distinct.Count, Used.Count)
        ' This is read after Answers has closed the window, so the value must have outlived the
        ' panel.
        Assert.True(SettingsLocal(0, 1).Bool)
        ' The printed subtitle carries the pattern upper-cased.
        Assert.EndsWith("start with S", CType(Ui.RscField("InResourceParams"), Rsc.StructResourceParams).Subtitle)
    End Sub

    <Fact>
    Public Sub EmptyRangeShowsTheMessageAndPrintsNothing()
        Dim Main = StartTests.StartAs("BBT")
        Try
            Dim Options = Ui.ClickTile(Main, Rsc.EnumResource.WordSearch)
            ' A custom range whose reference was not found, as a validated user can pick it.
            Options.RangeControl1.EnableCustom = True
            ' A Custom range with neither bound set; RangeRefxs gives Nothing for it, as a later
            ' test asserts.
            Options.RangeControl1.SelectedRange = New StructRange With {.Type = EnumRangeType.Custom}
            Ui.RunClosingDialogs(Sub() Options.ButXGo.PerformClick())
            ' Nothing reaches the preview, and exactly one dialog was shown, ending with the
            ' no-verses message.
            Assert.Empty(Ui.PreviewPages)
            Assert.EndsWith(": No valid verses found. Check your range and/or verse filter and try again.", Ui.Dialogs.Single)
        Finally
            Main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub OptionsPanelInDemoModeKeepsTheRangeToChaptersAndSavesIt()
        Dim Main = StartTests.StartAs("BBT")
        Try
            Dim Options = Ui.ClickTile(Main, Rsc.EnumResource.BubbleTest), Range = Options.RangeControl1
            ' The filter list has a single column on this panel.
            Assert.Equal(1, Options.LsvExFilter0.Columns.Count)
            ' Or on Booleans evaluates all three, so the assertion needs each of custom, breakdown
            ' and range filter to be off.
            Assert.False(Range.EnableCustom Or Range.EnableBreakdown Or Range.EnableRangeFilter)
            Range.SelectedRange = New StructRange With {.Type = EnumRangeType.Custom, .CustomRefxLow = 30, .CustomRefxHigh = 31, .FilterSelect = EnumRangeFilterSelect.Memory}
            Dim Got = Range.SelectedRange
            ' A Custom range with a Memory filter is not kept: reading it back gives a Chapters
            ' range over all verses, chapter "2".
            Assert.Equal(EnumRangeType.Chapters, Got.Type)
            Assert.Equal(EnumRangeFilterSelect.AllVerses, Got.FilterSelect)
            Assert.Equal("2", Got.Chapters)
            ' The range file for Main holds the same chapters, so the coerced value is saved as
            ' well as shown.
            Assert.Equal("2", RangeFromSettings(EnumSettingsRangeFileType.Main).Chapters)
        Finally
            Main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub RangeRefxsFollowChaptersCustomFilterAndPattern()
        ' Only the start is needed; the checks below call module functions directly, with no
        ' window open.
        StartTests.StartAs("BBT").Close()
        Dim Ch2 = TextData.Chapters(2)
        ' A chapter range gives VerseCount refxs in a row from RefxLow, so a chapter at RefxLow 27
        ' with 26 verses gives 27 to 52.
        Assert.Equal(Enumerable.Range(Ch2.RefxLow, Ch2.VerseCount), RangeRefxs(Ui.Chapters("2")))
        ' Bounds given high then low (6, 4) still give 4, 5, 6 in ascending order.
        Assert.Equal({4, 5, 6}, RangeRefxs(New StructRange With {.Type = EnumRangeType.Custom, .CustomRefxLow = 6, .CustomRefxHigh = 4}))
        ' With no bounds the result is Nothing, not an empty sequence.
        Assert.Null(RangeRefxs(New StructRange With {.Type = EnumRangeType.Custom}))
        Dim Memory As New StructRange With {.Chapters = "1", .FilterSelect = EnumRangeFilterSelect.Memory}
        ' With the second argument True, the Memory filter leaves refxs 5, 12 and 22 of chapter 1.
        Assert.Equal({5, 12, 22}, RangeRefxs(Memory, True))
        ' The description counts those three verses and names the filter.
        Assert.Equal("James 1 (3 verses) / Memory Verses", RangeDescrip(Memory, EnumRefStyle.Full, True, True))
        ' "words that end with" TH in chapter 2.
        Dim Concords = ConcordDbread(Ui.Chapters("2"), EnumSearchBy.WordxPattern, 0, ModQues.QuesSqlWordgamePattern(ModQues.EnumQuesCategoryBBX.EndWith, "TH"), False)
        Assert.NotEmpty(Concords)
        ' Only the lower bound is checked; And evaluates both sides, and each hit must end in TH.
        Assert.All(Concords, Sub(C) Assert.True(TextData.Wordxs(C.WordxKey).Word.EndsWith("TH") And C.Location.Refx >= Ch2.RefxLow))
    End Sub

    <Fact>
    Public Sub EntryFilterKeepsTheEntrysLocationsInTheVerse()
        ' "faith" used in two verses, as a keyword list gives it.
        Dim L = Function(Refx As Integer, Wpos As Integer) New StructLocation With {.Refx = Refx, .Wpos = Wpos, .Wlen = 1}
        ' Locations are refx and word position: faith at 3:6 and 30:4, works at 30:9.
        Dim Entrys = {New StructEntry With {.Text = "faith", .Locations = {L(3, 6), L(30, 4)}}, New StructEntry With {.Text = "works", .Locations = {L(30, 9)}}}
        ' Filtering on refx 30 keeps both entries but trims each to its location there, giving
        ' positions 4 and 9.
        Assert.Equal({4, 9}, EntryFilter(Entrys, 30, -1, -1, "").Select(Function(E) E.Locations.Single.Wpos))
        Assert.Equal("works", EntryFilter(Entrys, 30, 9, -1, "").Single.Text)
        ' No entry sits at refx 3, position 7, so the result is Nothing rather than empty.
        Assert.Null(EntryFilter(Entrys, 3, 7, -1, ""))
        ' With -1 for refx and position the locations are ignored; "FA" matches "faith" regardless
        ' of case and both its locations stay.
        Assert.Equal(2, EntryFilter(Entrys, -1, -1, EnumListid.WordsStartWith, "FA").Single.Locations.Length)
        Assert.Equal("works", EntryFilter(Entrys, -1, -1, EnumListid.WordsEndWith, "ks").Single.Text)
        Assert.Equal("faith", EntryFilter(Entrys, -1, -1, EnumListid.WordsContain, "it").Single.Text)
    End Sub

End Class
