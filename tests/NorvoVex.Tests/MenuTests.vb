Imports System.Reflection
Imports DevComponents.DotNetBar

''' <summary>FrmMain's File and Help menus, its driver button, links and status bar.</summary>
Public Class MenuTests

    ''' <summary>Clicks a menu item or link of the main window, as the user does.</summary>
    Private Shared Sub Click(Item As Object)
        ' A LinkLabel gets OnLinkClicked with its first link, as a click on its text does; any
        ' other item gets OnClick.
        Dim Link = TryCast(Item, LinkLabel)
        If Link IsNot Nothing Then
            Ui.Raise(Link, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(Link.Links(0)))
        Else
            Ui.Raise(Item, "OnClick")
        End If
    End Sub

    ''' <summary>A menu item of the main window.</summary>
    Private Shared Function Item(Main As Form, Name As String) As ButtonItem
        ' Menu items are non-public instance properties of the form, read by reflection; a wrong
        ' name makes GetProperty return Nothing and GetValue throw.
        Return CType(Main.GetType.GetProperty(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Main), ButtonItem)
    End Function

    ''' <summary>A private field of a form (a WithEvents one under its name with "_").</summary>
    Private Shared Function Field(Of T)(Frm As Form, Name As String) As T
        Dim Flags = BindingFlags.NonPublic Or BindingFlags.Instance
        ' The plain name is tried first, then the name with a leading underscore; if neither
        ' exists GetValue is called on Nothing and throws.
        Return CType(If(Frm.GetType.GetField(Name, Flags), Frm.GetType.GetField("_" & Name, Flags)).GetValue(Frm), T)
    End Function

    ''' <summary>
    ''' Opens the tile's options, clicks Go with whatever the panel holds and returns the params the
    ''' build recorded.
    ''' </summary>
    Private Shared Function Print(Main As NamespaceMain.FrmMain, Resource As Rsc.EnumResource) As Rsc.StructResourceParams
        Dim Options = Ui.ClickTile(Main, Resource)
        Ui.RunClosingDialogs(Sub() Options.ButXGo.PerformClick())
        Return CType(Ui.RscField("InResourceParams"), Rsc.StructResourceParams)
    End Function

    <Fact>
    Public Sub OptionsKeepFontAndColourForTheNextStartAndPrint()
        Dim Main = StartTests.StartAs("PH")
        ' The display settings file is deleted in Finally so later tests start without the red
        ' colour and large font.
        Dim Saved = PathAppData & "\PH Display.txt"
        Try
            ' The callback handles only the settings form, returning False for any other dialog.
            Ui.RunClosingDialogs(Sub() Click(Item(Main, "ButtonItemFileOptions")),
                                 Function(F)
                                     If Not TypeOf F Is FrmSettings Then Return False
                                     ' Field returns the form's own array, so setting an element
                                     ' changes what OK saves.
                                     Field(Of Color())(F, "Colors")(EnumSettingsColors.Black) = Color.Red
                                     Field(Of Font())(F, "Fonts")(EnumSettingsFonts.Forms) = New Font("Arial", 13)
                                     Field(Of Button)(F, "ButOk").PerformClick()
                                     Return True
                                 End Function)
            ' Closing and starting again shows the colour and font are read back from the saved
            ' file, not kept in memory.
            Main.Close()
            Main = StartTests.StartAs("PH")
            Assert.Equal(Color.Red.ToArgb, SettingsColors(0, EnumSettingsColors.Black).Color.ToArgb)
            ' The Fitb params carry size 13, the Forms font chosen above.
            Assert.Equal(13, Print(Main, Rsc.EnumResource.Fitb).Fontsize)
            Dim Page = CType(Ui.PreviewPages(0), Bitmap)
            ' Samples every third pixel in each direction, Width*Height\9 of them; a 300 by 300
            ' page gives 10000 samples at x and y 0, 3, up to 297, and at least one must be
            ' exactly red.
            Assert.Contains(Enumerable.Range(0, Page.Width * Page.Height \ 9).Select(Function(I) Page.GetPixel(I Mod (Page.Width \ 3) * 3, I \ (Page.Width \ 3) * 3).ToArgb), Function(C) C = Color.Red.ToArgb)
        Finally
            IO.File.Delete(Saved)
            Main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ValidationIsRefusedAndTheTitleKeepsDemo()
        Dim Main = StartTests.StartAs("BBT")
        Dim Status As String = ""
        Try
            Ui.RunClosingDialogs(Sub() Click(Item(Main, "ButtonItemFileValidation")),
                                 Function(F)
                                     If Not TypeOf F Is FrmUser Then Return False
                                     Field(Of TextBox)(F, "TxtName").Text = "Tester"
                                     Field(Of TextBox)(F, "TxtValCode").Text = "ABC-123"
                                     Field(Of Button)(F, "ButValidate").PerformClick()
                                     ' The status text is captured inside the callback, while the
                                     ' form is still there to read.
                                     Status = Field(Of Label)(F, "LabStatus").Text
                                     Return False
                                 End Function)
            ' ValidationServer.Validate returns False for every name and code, so the status must
            ' say refused.
            Assert.Contains("refused", Status)
            Main.Close()
            Main = StartTests.StartAs("BBT")
            ' After a restart the program is still in demo mode, yet the title shows the code
            ' entered, so the refused code was kept; User.txt is deleted in Finally.
            Assert.True(DemoMode)
            Assert.EndsWith("[ABC-123] (DEMO)", Main.Text)
        Finally
            IO.File.Delete(PathAppData & "\User.txt")
            Main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub DriverGivesTheDivisionGoPrintsFor()
        Dim Main = StartTests.StartAs("UPCJR")
        ' The driver text is kept here and handed back to FileDriver in Finally so this test's
        ' choice doesn't carry into others.
        Dim Text = ModSt.FileDriver("", False)
        Try
            Ui.RunClosingDialogs(Sub() Main.ButDriver.PerformClick(),
                                 Function(F)
                                     If Not TypeOf F Is FrmSettings Then Return False
                                     Dim Lst = Field(Of ListBox)(F, "LstDriver")
                                     ' Three entries are listed for UPCJR; index 2 picks "KJV
                                     ' James Junior".
                                     Assert.Equal({"KJV James", "KJV James Beginner", "KJV James Junior"}, Lst.Items.Cast(Of String).ToArray)
                                     Lst.SelectedIndex = 2
                                     Field(Of Button)(F, "ButOk").PerformClick()
                                     Return True
                                 End Function)
            Assert.Contains("KJV James Junior", Main.Text)
            Assert.Equal("KJV James Junior", Main.ButDriver.Text)
            ' Printing after the change uses the Junior division, so Go follows the driver picked.
            Assert.Equal(EnumDivision.UPCJR_Junior, Print(Main, Rsc.EnumResource.Fitb).Division)
            Assert.Equal(EnumDivision.UPCSR_Muscovite_II, DivisionFromString("KJV James Muscovite II"))
            ' A name with no division after "KJV James" gives None.
            Assert.Equal(EnumDivision.None, DivisionFromString("KJV James"))
        Finally
            IO.File.Delete(PathAppData & "\UPCJR Driver.txt")
            ModSt.FileDriver(Text, False)
            Main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub HelpContentsSupportAndWebLinkGoToTheSystemLauncher()
        ' A stand-in launcher first on the PATH records what it is asked to open
        Dim Dir = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath, "launcher" & Guid.NewGuid.ToString("N"))).FullName
        ' The script appends each argument it is given to a log file, one line per open request.
        IO.File.WriteAllText(Dir & "/xdg-open", "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & Dir & "/log""" & vbLf)
        ' WaitForExit makes sure the script is executable before the program can run it.
        Process.Start("chmod", "+x " & Dir & "/xdg-open").WaitForExit()
        Dim OldPath = Environment.GetEnvironmentVariable("PATH")
        ' The directory goes before the old PATH, so this script is found ahead of any other
        ' launcher.
        Environment.SetEnvironmentVariable("PATH", Dir & ":" & OldPath)
        Dim Main = StartTests.StartAs("BBT")
        Try
            Click(Item(Main, "ButtonItemHelpContents"))
            Click(Item(Main, "ButtonItemHelpSupport"))
            Click(Main.LnkWeb)
            Dim Log = Dir & "/log"
            ' The launches run outside the test, so it polls up to 50 times at 100 ms, about five
            ' seconds, for all three lines.
            For I = 1 To 50
                If IO.File.Exists(Log) AndAlso IO.File.ReadAllLines(Log).Length = 3 Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Dim Opened = IO.File.ReadAllLines(Log)
            ' Help contents must open a local help file that exists.
            Assert.Contains(Opened, Function(L) L.EndsWith("/Common Install Files/NorvoVex Help.html") AndAlso IO.File.Exists(L))
            Assert.Contains(Opened, Function(L) L.EndsWith("/support"))
            Assert.Contains(Opened, Function(L) L.EndsWith("/shop"))
        Finally
            ' PATH is restored before the directory is removed, so later tests don't look in a
            ' deleted directory.
            Environment.SetEnvironmentVariable("PATH", OldPath)
            IO.Directory.Delete(Dir, True)
            Main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AboutResourcesHelpAndExit()
        Dim Main = StartTests.StartAs("BBT")
        Dim About As String = ""
        Ui.RunClosingDialogs(Sub() Click(Item(Main, "ButtonItemInfoAbout")),
                             Function(F)
                                 ' Every control's text on the dialog is joined, so the checks
                                 ' below can find text anywhere on it.
                                 About = String.Join(vbLf, F.Controls.Cast(Of Control).Select(Function(C) C.Text))
                                 Return False
                             End Function)
        Assert.Contains("NorvoVex" & vbCrLf & "Version ", About)
        Assert.Contains("2026 BBT", About)
        Ui.RunClosingDialogs(Sub() Click(Main.LnkAbout))
        ' The About link shows exactly one dialog, whose text starts with the About heading.
        Assert.StartsWith("About NorvoVex", Assert.Single(Ui.Dialogs))
        Ui.RunClosingDialogs(Sub() Click(Item(Main, "ButtonItemInfoResources")))
        Assert.Contains("More study resources for 2026 BBT", Assert.Single(Ui.Dialogs))
        Click(Item(Main, "ButtonItemHelp"))
        ' Clicking the Help menu only expands it; it is collapsed again before Exit.
        Assert.True(Item(Main, "ButtonItemHelp").Expanded)
        Item(Main, "ButtonItemHelp").Expanded = False
        Click(Item(Main, "ButtonItemFileExit"))
        ' Exit disposes the main window, which is why this test has no Finally closing it.
        Assert.True(Main.IsDisposed)
    End Sub

    <Fact>
    Public Sub StatusBarShowsProgressWhileAResourceBuilds()
        Dim Main = StartTests.StartAs("BBT")
        Dim Seen As New List(Of String)
        Try
            ' The handler records the progress label on each repaint while the bar is visible,
            ' catching text that is gone once the build ends.
            AddHandler Main.StatusStrip1.Paint, Sub() If Main.ToolStripProgressBar1.Control.Visible Then Seen.Add(Main.ToolStripStatusLabelProgress.Text)
            Print(Main, Rsc.EnumResource.Fitb)
            ' At least one repaint showed an "n of m" style text; after the build the bar is
            ' hidden and the message is empty.
            Assert.Contains(Seen, Function(S) S.Contains(" of "))
            Assert.False(Main.ToolStripProgressBar1.Control.Visible)
            Assert.Equal("", Main.ToolStripStatusLabelMessage.Text)
        Finally
            Main.Close()
        End Try
    End Sub

End Class
