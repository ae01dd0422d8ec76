''' <summary>SQ Test with its verse picker, the question files and their download, the Commentary tile.</summary>
Public Class QuestionsTests

    ''' <summary>An answer to FrmVerses: checks the items at Indexes as clicks do (Clear first when asked) and closes it.</summary>
    Private Shared Function PickVerses(Indexes As Integer(), Optional Clear As Boolean = False) As Func(Of Form, Boolean)
        ' The returned function answers only FrmVerses and returns False for other forms, so
        ' RunClosingDialogs records and closes them.
        Return Function(F)
                   Dim V = TryCast(F, FrmVerses)
                   If V Is Nothing Then Return False
                   For Each I In Indexes
                       ' The item is selected before it is checked, as a click does, so handlers
                       ' tied to the selection also run.
                       V.ClbVerses.SelectedIndex = I
                       V.ClbVerses.SetItemChecked(I, True)
                   Next
                   ' With Clear, the items are checked first, so the Clear button has something to
                   ' clear.
                   If Clear Then V.ButClear.PerformClick()
                   ' Closing the picker lets the Go click carry on with the picked verses.
                   V.Close()
                   Return True
               End Function
    End Function

    ''' <summary>Clicks the database label; Handle answers the download dialog.</summary>
    Private Shared Sub ClickLabel(Main As NamespaceMain.FrmMain, Handle As Func(Of Form, Boolean))
        ' The click runs inside RunClosingDialogs, so the download dialog it opens is passed to
        ' Handle.
        Ui.RunClosingDialogs(Sub() Ui.Raise(Main.LabDatabase, "OnClick", EventArgs.Empty), Handle)
    End Sub

    Private Shared Function Files(Ftp As FrmFtp) As String()
        ' The file names the download dialog offers, in list order.
        Return Ftp.ClbFiles.Items.Cast(Of String).ToArray
    End Function

    <Fact>
    Public Sub SqTestPrintsTheQuestionsOfThePickedVerses()
        Dim Main = StartTests.StartAs("BBT")
        Try
            Dim Options = Ui.ClickTile(Main, Rsc.EnumResource.SqTest)
            ' The verse picker lists the verses of chapter 1 only.
            Options.RangeControl1.SelectedRange = Ui.Chapters("1")
            ' Checked, then cleared: none picked; the panel stays.
            Ui.RunClosingDialogs(Sub() Options.ButXGo.PerformClick(), PickVerses({1, 2}, True))
            ' With every pick cleared, Go shows only this message and prints nothing.
            Assert.EndsWith(": No verses selected.", Ui.Dialogs.Single)
            Assert.Contains(Options, Main.Controls.Cast(Of Control))
            ' James 1:2 and 1:3.
            Ui.RunClosingDialogs(Sub() Options.ButXGo.PerformClick(), PickVerses({1, 2}))
            ' Two preview pages.
            Assert.Equal(2, Ui.PreviewPages.Count)
            ' Picker items 1 and 2 are the second and third verses of the chapter, which are
            ' RefxLow + 1 and + 2.
            Dim Picked = {TextData.Chapters(1).RefxLow + 1, TextData.Chapters(1).RefxLow + 2}
            ' SqTestSqs is the Rsc module's private list of the questions the last print used.
            Dim Printed = CType(Ui.RscField("SqTestSqs"), List(Of StructSq))
            ' Every question the database holds for the two verses is printed.
            Assert.Equal(SqDbread(New StructRange With {.Type = EnumRangeType.Refxs, .Refxs = Picked}).Length, Printed.Count)
            ' The distinct verses of the printed questions are exactly the two picked ones, so
            ' each picked verse has at least one question and no other verse has any.
            Assert.Equal(Picked, Printed.Select(Function(Sq) Sq.Refx).Distinct.OrderBy(Function(R) R))
        Finally
            Main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SqTestOfAVerseWithoutQuestionsSaysSo()
        Dim Main = StartTests.StartAs("BBT")
        Try
            Dim Options = Ui.ClickTile(Main, Rsc.EnumResource.SqTest)
            Options.RangeControl1.SelectedRange = Ui.Chapters("1")
            ' James 1:7 has no study question in the sample database.
            Ui.RunClosingDialogs(Sub() Options.ButXGo.PerformClick(), PickVerses({6}))
            Assert.Contains(Ui.Dialogs, Function(D) D.EndsWith("No study questions found for the selected verses."))
            ' The questions list of the print is left empty.
            Assert.Empty(CType(Ui.RscField("SqTestSqs"), List(Of StructSq)))
        Finally
            Main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SqDatabaseCheckSaysWhatIsWrong()
        StartTests.StartAs("BBT").Close()
        ' The last three arguments are passed by reference; the check fills in Control, Msg and
        ' Info.
        Dim Control As ModSql.StructSqlControl = Nothing, Msg As String = "", Info As String = ""
        ' The shipped databases are in "<season> <orgcode>" folders under the program files
        ' folder.
        Dim Folder = SystemProgramFilesDirectory & "\2026 "
        ' For a matching text and organization, Msg stays empty and Control holds the Orgcode read
        ' from the database.
        ModSql.SQLiteDbControlCheck("KJV James", "", Folder & "BBT\SqBBT.datadb", False, True, False, Control, Msg, Info)
        Assert.Equal("", Msg)
        Assert.Equal("BBT", Control.Orgcode)
        ' A database made for another organization names both organizations in Msg.
        ModSql.SQLiteDbControlCheck("KJV James", "", Folder & "BBB\SqBBB.datadb", False, True, False, Control, Msg, Info)
        Assert.Equal("SqBBB.datadb is for 2026 BBB, not for 2026 BBT.", Msg)
        ' A wrong text name gives a message naming both texts.
        ModSql.SQLiteDbControlCheck("NIV James", "", Folder & "BBT\SqBBT.datadb", False, True, False, Control, Msg, Info)
        Assert.Equal("SqBBT.datadb is for the text KJV James, not for NIV James.", Msg)
        ' A missing file is reported with a message beginning "Database not found".
        ModSql.SQLiteDbControlCheck("", "", Folder & "BBT\None.datadb", False, True, False, Control, Msg, Info)
        Assert.StartsWith("Database not found", Msg)
    End Sub

    <Fact>
    Public Sub DownloadBringsNewerQuestionsTheLabelShows()
        Dim Main = StartTests.StartAs("BBT")
        Try
            ' The shipped version 1 is loaded at start.
            Assert.Equal("BBT Questions version 1: 16 questions", Main.LabDatabase.Text)
            ' It grows to the left, inside the window.
            Assert.InRange(Main.LabDatabase.Right, Main.ClientSize.Width - 5, Main.ClientSize.Width)
            ClickLabel(Main, Function(F)
                                 Dim Ftp = TryCast(F, FrmFtp)
                                 If Ftp Is Nothing Then Return False
                                 ' All three question files on the server are offered.
                                 Assert.Equal({"QuesBBT.txt", "QuesBQF v1.txt", "QuesBQF v2.txt"}, Files(Ftp).OrderBy(Function(N) N))
                                 ' OK downloads the offered files, and the label then shows the
                                 ' new version.
                                 Ftp.ButOk.PerformClick()
                                 Return True
                             End Function)
            Assert.True(IO.File.Exists(PathAppDataDownloads & "\QuesBBT.txt"))
            ' The downloaded version 2 wins over the shipped version 1.
            Assert.Equal("BBT Questions version 2: 20 questions", Main.LabDatabase.Text)
            Assert.Equal(20, QuesQi.Count)
        Finally
            Main.Close()
            ' The downloads are deleted so later starts load the shipped version 1 again.
            If IO.Directory.Exists(PathAppDataDownloads) Then IO.Directory.Delete(PathAppDataDownloads, True)
        End Try
    End Sub

    <Fact>
    Public Sub BqfVersionCheckShowsTheNewerVersionAndOnlyItIsOffered()
        Dim Main = StartTests.StartAs("BQF")
        Try
            Dim Loaded = "BQF Questions version 1: 12 questions"
            Assert.StartsWith(Loaded, Main.LabDatabase.Text)
            ' The server check runs while the window is already up, so the label is polled for up
            ' to 15 seconds. DoEvents lets the label's update run in between.
            Dim Until = Now.AddSeconds(15)
            Do While Not Main.LabDatabase.Text.EndsWith(")") AndAlso Now < Until
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
            Assert.Equal(Loaded & " (version 2 on the server)", Main.LabDatabase.Text)
            Dim Offered As String() = Nothing
            ClickLabel(Main, Function(F)
                                 If TypeOf F IsNot FrmFtp Then Return False
                                 Offered = Files(CType(F, FrmFtp))
                                 F.Close()
                                 Return True
                             End Function)
            ' The BQF file offered is only version 2, not the version 1 already loaded.
            Assert.Equal({"QuesBBT.txt", "QuesBQF v2.txt"}, Offered.OrderBy(Function(N) N))
        Finally
            Main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CommentaryOpensItsPdfWithTheSystemViewer()
        ' The system's PDF viewer here copies the file it is given (xdg-open reads these settings).
        Dim Opened = IO.Path.Combine(IO.Path.GetTempPath, "NorvoVex-opened.pdf")
        ' A copy left by an earlier run would make the wait below end at once.
        IO.File.Delete(Opened)
        ' XDG_DATA_HOME and XDG_CONFIG_HOME must be set in the test environment. A desktop entry
        ' under the applications folder is an application xdg-open can choose.
        Dim Apps = IO.Path.Combine(Environment.GetEnvironmentVariable("XDG_DATA_HOME"), "applications")
        IO.Directory.CreateDirectory(Apps)
        IO.File.WriteAllText(IO.Path.Combine(Apps, "pdfcopy.desktop"), "[Desktop Entry]" & vbLf & "Type=Application" & vbLf & "Name=pdfcopy" & vbLf & "Exec=cp %f " & Opened & vbLf)
        ' mimeapps.list makes pdfcopy the default application for PDF files, so opening the
        ' commentary copies it to Opened.
        IO.File.WriteAllText(IO.Path.Combine(Environment.GetEnvironmentVariable("XDG_CONFIG_HOME"), "mimeapps.list"), "[Default Applications]" & vbLf & "application/pdf=pdfcopy.desktop" & vbLf)
        Dim Main = StartTests.StartAs("BBT")
        Try
            ' The Commentary tile opens no options panel.
            Assert.Null(Ui.ClickTile(Main, Rsc.EnumResource.Commentary))
            Dim Until = Now.AddSeconds(10)
            ' The viewer runs as a separate process, so the copy is polled for up to 10 seconds.
            Do While Not IO.File.Exists(Opened) AndAlso Now < Until
                Threading.Thread.Sleep(100)
            Loop
            ' The file can appear before cp has finished writing it, so a short wait comes before
            ' the bytes are compared.
            Threading.Thread.Sleep(200)
            ' The copy matches the program's Commentary.pdf byte for byte.
            Assert.Equal(IO.File.ReadAllBytes(PathProgFiles & "\Commentary.pdf"), IO.File.ReadAllBytes(Opened))
        Finally
            Main.Close()
        End Try
    End Sub

End Class
