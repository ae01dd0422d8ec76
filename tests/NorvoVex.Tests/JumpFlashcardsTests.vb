''' <summary>Jump ("Pre-Jump List") and FlashcardsBorder (BQF): tile, options panel, Go, print preview; the jump rules.</summary>
Public Class JumpFlashcardsTests

    ''' <summary>Ui.Go; returns the entries printed.</summary>
    Private Shared Function Go(Main As NamespaceMain.FrmMain, Resource As Rsc.EnumResource, Config As Integer, Range As ModSt.StructRange) As ModSt.StructEntry()
        Ui.Go(Main, Resource, Config, Range)
        Return CType(Ui.RscField("HoldEntrys"), ModSt.StructEntry())
    End Function

    ''' <summary>Dark pixels in the top left card's place (a blank page has none there).</summary>
    Private Shared Function Ink(Page As Image) As Integer
        Dim Bmp As New Bitmap(Page)
        Return (From X In Enumerable.Range(0, 400) From Y In Enumerable.Range(0, 250) Where Bmp.GetPixel(X, Y).GetBrightness < 0.5).Count
    End Function

    <Fact>
    Public Sub JumpListsTheChaptersVerseBeginnings()
        Dim Main = StartTests.StartAs("BQF")
        Try
            Dim Entrys = Go(Main, Rsc.EnumResource.Jump, ModSt.EnumJumpConfig.Alphabetical, Ui.Chapters("2"))
            Assert.Single(Ui.PreviewPages)
            Assert.Equal(ModSt.RangeRefxs(Ui.Chapters("2")).OrderBy(Function(R) R), Entrys.Select(Function(E) E.Key).OrderBy(Function(R) R))
            Dim Words = Ui.RangeWords(Ui.Chapters("2"))
            Assert.All(Entrys, Sub(E) Assert.Subset(Words, New HashSet(Of String)(E.Text.ToUpper.Split(" "c))))
            Assert.Equal({"And one", "And the", "And ye", "Are"}, Entrys.Take(4).Select(Function(E) E.Text))
            Assert.Equal("Jas 2:16", ModSt.TextData.Verses(Entrys(0).Key).Ref)
        Finally
            Main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub FlashcardsBorderPrintsVerseAndQuestionCards()
        Dim Main = StartTests.StartAs("BQF")
        Try
            ' Verse with Reference: a card a verse, twelve (three by four, landscape) a page.
            Dim Entrys = Go(Main, Rsc.EnumResource.FlashcardsBorder, 9, Ui.Chapters("1"))
            Assert.Equal(ModSt.RangeRefxs(Ui.Chapters("1")), Entrys.Select(Function(E) E.Locations(0).Refx))
            Assert.Equal(3, Ui.PreviewPages.Count)
            Assert.True(Ui.PreviewPages(0).Width > Ui.PreviewPages(0).Height)
            ' Questions: a card a verse with questions; a second Go draws its cards from the first again.
            Entrys = Go(Main, Rsc.EnumResource.FlashcardsBorder, 11, Ui.Chapters("2"))
            Assert.Equal({"Jas 2:2"}, Entrys.Select(Function(E) ModSt.TextData.Verses(E.Locations(0).Refx).Ref))
            Assert.True(Ink(Ui.PreviewPages(0)) > 500)
        Finally
            Main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub JumpEntriesAreTheFewestWordsTellingAVerseFromAllOthersInTheConfigsOrder()
        StartTests.StartAs("BQF").Close()
        Dim Refxs = ModSt.RangeRefxs(Ui.Chapters("1,2"))
        Dim Verses = ModSt.JumpToEntry(Refxs, ModSt.EnumJumpConfig.Chronological, True).Select(Function(E) E.Text.ToUpper.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)).ToList
        Dim Ends = Verses.Select(Function(W) W.Reverse.ToArray).ToList
        For Each Ending In {False, True}
            Dim Jumps = ModSt.JumpToEntry(Refxs, If(Ending, ModSt.EnumJumpConfig.ReverseChronological, ModSt.EnumJumpConfig.Chronological))
            Dim Ws = If(Ending, Ends, Verses)
            For I = 0 To Ws.Count - 1
                Dim A = Ws(I), N = Jumps(I).Text.Split(" "c).Length
                Dim Shares = Function(Count As Integer) Ws.Where(Function(B, J) J <> I AndAlso B.Take(Count).SequenceEqual(A.Take(Count))).Any
                Assert.False(Shares(N) And N < A.Length)
                Assert.True(N = 1 OrElse Shares(N - 1))
            Next
        Next
        Dim ByText = Function(Es As ModSt.StructEntry()) Es.OrderBy(Function(E) E.Text, StringComparer.OrdinalIgnoreCase).ThenBy(Function(E) E.Key)
        For Each Config As ModSt.EnumJumpConfig In [Enum].GetValues(GetType(ModSt.EnumJumpConfig))
            Dim Entrys = ModSt.JumpToEntry(Refxs, Config)
            Dim Name = Config.ToString
            ' Reverse* and Last* are the verses' unique endings, the rest their beginnings.
            Dim Ending = Name.StartsWith("Reverse") Or Name.StartsWith("Last")
            Assert.Equal(If(Ending, "persons", "My brethren have"), Entrys.First(Function(E) ModSt.TextData.Verses(E.Key).Ref = "Jas 2:1").Text)
            ' Chronological orders and *Reverse by verse, ByChapter by chapter then text, the rest by text.
            Dim Expected = If(Name.Contains("Chronological") Or Name.EndsWith("Reverse"), Entrys.OrderBy(Function(E) E.Key),
                           If(Name.EndsWith("ByChapter"), ByText(Entrys).OrderBy(Function(E) ModSt.TextData.Verses(E.Key).ChapterKey), ByText(Entrys)))
            Assert.Equal(Expected.Select(Function(E) E.Key), Entrys.Select(Function(E) E.Key))
        Next
        ' A whole verse with the mark at its jump point.
        Assert.StartsWith("My brethren have/ not the faith", ModSt.JumpToEntry({ModSt.TextData.Verses.First(Function(V) V.Ref = "Jas 2:1").Key}, ModSt.EnumJumpConfig.Chronological, True, "/")(0).Text)
    End Sub

End Class
