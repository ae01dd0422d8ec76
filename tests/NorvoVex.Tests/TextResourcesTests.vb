''' <summary>Fill in the Blank, Prompterizer and Keyword Test: tile, options panel, Go, print preview; the blank and keyword rules.</summary>
Public Class TextResourcesTests

    ''' <summary>How many pixel rows of a preview page hold ink.</summary>
    Private Shared Function InkRows(Page As Image) As Integer
        ' The image is copied into a Bitmap so GetPixel can be used; the Using disposes the copy.
        Using B As New Bitmap(Page)
            ' Only every fourth pixel column is read. A row counts when any read pixel has
            ' brightness below 0.5. For a width of 850, columns 0, 4, up to 844 are read, 212 in
            ' all.
            Return Enumerable.Range(0, B.Height).Count(Function(Y) Enumerable.Range(0, B.Width \ 4).Any(Function(X) B.GetPixel(4 * X, Y).GetBrightness < 0.5))
        End Using
    End Function

    <Fact>
    Public Sub FitbBlanksTheChosenChapterAndLargeBlanksTakeMoreRoom()
        Dim Main = StartTests.StartAs("BBT")
        Try
            ' Configuration 1 for chapter 2, with large blanks switched off.
            Ui.Go(Main, Rsc.EnumResource.Fitb, 1, Ui.Chapters("2"), Sub(O) O.ChkOptionsLargeBlanks.Checked = False)
            ' FitbUnits has one unit per verse of chapter 2, in verse order.
            Assert.Equal(ModSt.RangeRefxs(Ui.Chapters("2")), CType(Ui.RscField("FitbUnits"), List(Of Rsc.StructUnit)).Select(Function(U) U.RefxLow))
            ' The page count with normal blanks is the baseline for the large-blank run.
            Dim Pages = Ui.PreviewPages.Count
            Ui.Go(Main, Rsc.EnumResource.Fitb, 1, Ui.Chapters("2"), Sub(O) O.ChkOptionsLargeBlanks.Checked = True)
            ' The large-blank choice is saved in the local settings.
            Assert.True(SettingsLocal(0, 2).Bool)
            Assert.True(Ui.PreviewPages.Count > Pages)
            ' The option is kept: the next panel opens with it checked.
            Assert.True(Ui.ClickTile(Main, Rsc.EnumResource.Fitb).ChkOptionsLargeBlanks.Checked)
        Finally
            Main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PrompterizerPromptsTheChosenVersesAndNewPageBreaksAtEachChapter()
        Dim Main = StartTests.StartAs("BBT")
        Try
            ' Configuration 0 for chapters 1 and 2, with the default options.
            Ui.Go(Main, Rsc.EnumResource.Prompterizer, 0, Ui.Chapters("1,2"))
            ' HoldRefxs holds every verse of the two chapters, in order.
            Assert.Equal(ModSt.RangeRefxs(Ui.Chapters("1,2")), CType(Ui.RscField("HoldRefxs"), Integer()))
            ' The ink on the first page without new pages is the baseline.
            Dim Ink = InkRows(Ui.PreviewPages(0))
            ' James 1 alone on the first page: it holds less.
            Ui.Go(Main, Rsc.EnumResource.Prompterizer, 0, Ui.Chapters("1,2"), Sub(O) O.ChkOptionsNewPage.Checked = True)
            ' With a new page per chapter, the first page holds only chapter 1, so it has fewer
            ' inked rows.
            Assert.True(InkRows(Ui.PreviewPages(0)) < Ink)
        Finally
            Main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub KeywordTestShufflesTheChosenVersesThenRepeatsThemAsTheKey()
        Dim Main = StartTests.StartAs("BBT")
        Try
            Ui.Go(Main, Rsc.EnumResource.KeywordTest, 0, Ui.Chapters("2"))
            Dim Refxs = CType(Ui.RscField("HoldRefxs"), Integer())
            ' KeywordTestAnswerkeyStart is the index in HoldRefxs where the answer key starts.
            Dim KeyStart = CInt(Ui.RscField("KeywordTestAnswerkeyStart"))
            ' The test part holds exactly the verses of chapter 2, in any order.
            Assert.Equal(ModSt.RangeRefxs(Ui.Chapters("2")).OrderBy(Function(R) R), Refxs.Take(KeyStart).OrderBy(Function(R) R))
            ' The key repeats the test's order. For 25 verses, HoldRefxs has 50 entries, and entry
            ' 25 onward equals entries 0 to 24.
            Assert.Equal(Refxs.Take(KeyStart), Refxs.Skip(KeyStart))
            ' The test fits one page; the key starts on a page of its own.
            Assert.Equal(2, Ui.PreviewPages.Count)
        Finally
            Main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub BlanksKeepCommonWordsAndShareRepeatedAnswers()
        ' The common words "it" and "in" are not blanked. Each question holds its blank followed
        ' by the kept words and punctuation up to the next blank.
        Dim Qa = ModTest.BlanksQaFind(ModSt.ParseText("Count it all joy; joy in it.", True, 0, False, ""), False)
        Assert.Equal({"COUNT", "ALL", "JOY", "JOY"}, Qa.Select(Function(Q) Q.Answer))
        Assert.Equal({"_____ ", "it _____ ", "_____; ", "_____ in it."}, Qa.Select(Function(Q) Q.Question))
        ' A text of only common words gives Nothing, not an empty list.
        Assert.Null(ModTest.BlanksQaFind(ModSt.ParseText("It is in the", True, 0, False, ""), False))
        ' Tqs and Tas each have six slots, indexes 0 to 5.
        Dim Tqs(5) As ModTest.StructTestTq, Tas(5) As ModTest.StructTestTa
        ' The result is the next free slot: four items placed from slot 0 leave 4.
        Assert.Equal(4, ModTest.TestBlanksAdd(New ModTest.StructBlanks With {.Qa = Qa}, 0, True, Tqs, Tas))
        ' The two JOY blanks share codex 2, so a repeated answer is one answer.
        Assert.Equal({0, 1, 2, 2}, Tqs.Take(4).Select(Function(T) T.Codex))
        Assert.StartsWith("*", Tqs(0).Text)
        ' An item that does not fit is not placed.
        Assert.Equal(4, ModTest.TestBlanksAdd(New ModTest.StructBlanks With {.Qa = Qa}, 4, True, Tqs, Tas))
        Assert.Null(Tqs(4).Text)
    End Sub

    <Fact>
    Public Sub KeywordsAreBarredByUseAndFitbHidesThem()
        StartTests.StartAs("BBT").Close()
        ' Wordxs holds each word of the text with its number of uses.
        Dim Words = ModSt.TextData.Wordxs
        ' Words longer than three letters used once, twice and three times, taken from the loaded
        ' text.
        Dim Once = Words.First(Function(W) W.Occurs = 1 AndAlso W.Word.Length > 3).Word
        Dim Twice = Words.First(Function(W) W.Occurs = 2 AndAlso W.Word.Length > 3).Word
        Dim Often = Words.First(Function(W) W.Occurs = 3 AndAlso W.Word.Length > 3).Word
        Dim Text = Once & " " & Twice & " " & Often
        Dim Mode As New ModSt.StructHiliteMode With {.Mode = EnumHiliteMode.Keywords, .Style = EnumHiliteStyle.KeywordsBar}
        ' The keywords bar style marks words by how often they are used.
        Dim Bars = ModSt.HiliteFormat(Text, Mode)
        Assert.Contains(RtzBarHighONx(EnumBarStyle.Once, EnumSettingsColors.Black) & Once, Bars)
        Assert.Contains(RtzBarHighONx(EnumBarStyle.Twice, EnumSettingsColors.Black) & Twice, Bars)
        ' Three pieces mean two bars are closed. The word used three times gets no bar.
        Assert.Equal(3, Bars.Split({"BarHighOFF"}, StringSplitOptions.None).Length)
        ' Fitb: the hilited words in white over their bar, so the blank keeps the word's width.
        Dim White = RtzColorx(EnumSettingsColors.White, True)
        ' With Fitb, a barred word is written in white over its bar, so the blank keeps the word's
        ' width.
        Mode.Fitb = True
        Dim Blanks = ModSt.HiliteFormat(Text, Mode)
        Assert.Contains(White & Once, Blanks)
        Assert.Contains(White & Twice, Blanks)
        ' The word used three times has no bar and stays visible.
        Assert.DoesNotContain(White & Often, Blanks)
        ' The once-used flag alone hides only words used once.
        Dim OnceBlanks = ModSt.HiliteFormat(Text, New ModSt.StructHiliteMode With {.OnceUsedWordFitbFlag = True})
        Assert.Contains(White & Once, OnceBlanks)
        Assert.DoesNotContain(White & Twice, OnceBlanks)
    End Sub

    <Fact>
    Public Sub BlanksWrapAsWordsAndLargeBlanksTakeMoreLines()
        ' The text sets its own font, as the program's resources do, so no earlier print's font is measured.
        Dim Text = RtzFontx(EnumSettingsFonts.Standard, 11) & String.Concat(Enumerable.Repeat("├RtzBlank0~*a┤ ", 12))
        ' The bitmap exists only to give RtzParse a Graphics for measuring text.
        Using B As New Bitmap(10, 10), G = Graphics.FromImage(B)
            ' RtzParse returns one entry per line at a width of 300, and twelve normal blanks need
            ' more than one line.
            Dim Small = ModRtz.RtzParse(G, False, Text, 300).Length
            Assert.True(Small > 1)
            ' The same twelve blanks made large need more lines.
            Assert.True(ModRtz.RtzParse(G, False, Text.Replace("RtzBlank", "RtzBlankBig"), 300).Length > Small)
        End Using
    End Sub

End Class
