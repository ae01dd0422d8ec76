''' <summary>Crosswords, Word Search and Bubble Test: tile, options panel, Go, print preview.</summary>
Public Class WordGamesTests

    Private Shared Function Chapter(Nbr As Integer) As ModSt.StructRange
        Return New ModSt.StructRange With {.Type = ModSt.EnumRangeType.Chapters, .Chapters = Nbr.ToString}
    End Function

    <Fact>
    Public Sub CrosswordsPrintsWordsOfTheChosenChapter()
        Dim Main = StartTests.StartAs("BBT")
        Try
            Dim Options = Ui.ClickTile(Main, Rsc.EnumResource.Crosswords)
            Assert.Equal("Options for: " & Rsc.ResourceDescrip(Rsc.EnumResource.Crosswords), Options.LabXDirections.Text)
            Options.RangeControl1.gc = Chapter(2)
            Ui.RunClosingDialogs(Sub() Options.ButXGo.PerformClick())
            Assert.NotEmpty(Ui.PreviewPages)
            Dim Words = Ui.RangeWords(Chapter(2))
            Dim Blanks = CType(Ui.RscField("Blanks"), ModTest.StructBlanks())
            Assert.NotEmpty(Blanks)
            For Each B In Blanks.Where(Function(X) X.Used)
                Assert.Contains(B.Qa(0).Answer.ToUpper, Words)
            Next
        Finally
            Main.Close()
        End Try
    End Sub

End Class
