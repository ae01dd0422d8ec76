''' <summary>Fill in the Blank, Prompterizer and Keyword Test: tile, options panel, Go, print preview.</summary>
Public Class TextResourcesTests

    Private Shared Function Chapter(Nbr As Integer) As ModSt.StructRange
        Return New ModSt.StructRange With {.Type = ModSt.EnumRangeType.Chapters, .Chapters = Nbr.ToString}
    End Function

    Private Shared Sub Go(Resource As Rsc.EnumResource, Config As Integer, Nbr As Integer, Optional Setup As Action(Of NamespaceMain.CntOptions) = Nothing)
        Dim Main = StartTests.StartAs("BBT")
        Try
            Dim Options = Ui.ClickTile(Main, Resource)
            Ui.PickConfig(Options, Config)
            Options.RangeControl1.gc = Chapter(Nbr)
            If Setup IsNot Nothing Then Setup(Options)
            Ui.RunClosingDialogs(Sub() Options.ButXGo.PerformClick())
            Dim Dir = Environment.GetEnvironmentVariable("HJ4A_PNG")
            If Dir <> "" Then
                For I = 0 To Ui.PreviewPages.Count - 1
                    Ui.PreviewPages(I).Save(IO.Path.Combine(Dir, Resource.ToString & Config & "_" & Nbr & "_" & I & ".png"))
                Next
                IO.File.WriteAllText(IO.Path.Combine(Dir, Resource.ToString & Config & "_" & Nbr & ".txt"), String.Join(vbLf, Ui.Dialogs))
            End If
        Finally
            Main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Scratch()
        Dim Mem = New ModSt.StructRange With {.Type = ModSt.EnumRangeType.Chapters, .Chapters = "1,2", .FilterSelect = ModSt.EnumRangeFilterSelect.MemoryAny}
        Dim Cus = New ModSt.StructRange With {.Type = ModSt.EnumRangeType.Custom, .CustomRefxLow = 5, .CustomRefxHigh = 9}
        Dim One = New ModSt.StructRange With {.Type = ModSt.EnumRangeType.Custom, .CustomRefxLow = 5, .CustomRefxHigh = 5}
        For Each R In {Rsc.EnumResource.Fitb, Rsc.EnumResource.Prompterizer, Rsc.EnumResource.KeywordTest}
            Go(R, 1, 21, Sub(O) O.RangeControl1.gc = Mem)
            Go(R, 1, 22, Sub(O) O.RangeControl1.gc = Cus)
            Go(R, 1, 23, Sub(O) O.RangeControl1.gc = One)
        Next
        Dim Main = StartTests.StartAs("BBT")
        Dim Options = Ui.ClickTile(Main, Rsc.EnumResource.Fitb)
        Dim B As New Bitmap(Main.Width, Main.Height)
        Main.DrawToBitmap(B, New Rectangle(0, 0, Main.Width, Main.Height))
        B.Save("/tmp/hj4a-png/main.png")
        Main.Close()
    End Sub

End Class
