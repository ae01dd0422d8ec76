Imports System.IO
Imports System.Reflection
Imports System.Data.SQLite
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies

''' <summary>Announcements, FrmOrg, FrmDbPassword, ModSpelling and ListViewEx as the program starts them.</summary>
Public Class PartsTests

    ''' <summary>
    ''' Mono's WebBrowser has no engine here and drops DocumentText; this engine in its place keeps
    ''' the last page set (Page) and the last address navigated to (Address).
    ''' </summary>
    Private Class PageKeeper
        Inherits RealProxy
        ''' <summary>
        ''' Every proxy made for a nested interface keeps the first keeper as Root, so a page or
        ''' address set through any sub-object lands in the one Page and Address the test reads.
        ''' </summary>
        Private ReadOnly Root As PageKeeper
        Friend Page, Address As String

        ''' <summary>
        ''' A Root of Nothing makes this proxy the root itself; Invoke passes Root on to each nested
        ''' proxy it creates.
        ''' </summary>
        Private Sub New(T As Type, Root As PageKeeper)
            MyBase.New(T)
            Me.Root = If(Root, Me)
        End Sub

        ''' <summary>
        ''' Puts a transparent proxy of the declared type of the browser's private webHost field
        ''' into that field, so each call the WebBrowser makes on its host reaches Invoke, and
        ''' returns the root keeper whose Page and Address the test reads.
        ''' </summary>
        Friend Shared Function Attach(Browser As WebBrowser) As PageKeeper
            Dim Host = GetType(WebBrowserBase).GetField("webHost", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim Keeper As New PageKeeper(Host.FieldType, Nothing)
            Host.SetValue(Browser, Keeper.GetTransparentProxy)
            Return Keeper
        End Function

        Public Overrides Function Invoke(Msg As IMessage) As IMessage
            Dim M = CType(Msg, IMethodCallMessage), T = CType(M.MethodBase, MethodInfo).ReturnType
            ' A value type gets its default instance because a Nothing result could not be unboxed
            ' into, say, a Boolean return. A Void method and any reference type start from
            ' Nothing.
            Dim Result As Object = If(T.IsValueType And T IsNot GetType(Void), Activator.CreateInstance(T), Nothing)
            ' Property accessors arrive as method calls named set_X and get_X, so matching on the
            ' names catches the page being written and read back.
            Select Case M.MethodName
                Case "set_OuterHTML" : Root.Page = CStr(M.GetArg(0))
                Case "get_OuterHTML" : Result = Root.Page
                Case "Go" : Root.Address = CStr(M.GetArg(0))
                ' Any other call that returns an interface gets a new proxy of that interface
                ' sharing Root. A chain such as document, then element, then OuterHTML therefore
                ' reaches the keeper instead of stopping at Nothing.
                Case Else : If T.IsInterface Then Result = New PageKeeper(T, Root).GetTransparentProxy
            End Select
            ' The call's return value is the result, with no out arguments and the caller's call
            ' context passed back.
            Return New ReturnMessage(Result, Nothing, 0, M.LogicalCallContext, M)
        End Function
    End Class

    <Fact>
    Public Sub StartShowsTheAnnouncementsOfThisProgramAndOrganization()
        Dim Main = StartTests.StartAs("BQF")
        Try
            Dim Ann = Application.OpenForms.Cast(Of Form).SelectMany(Function(F) F.Controls.OfType(Of Announcements)).Single
            ' The keeper replaces the host after start, so only the page written from the next
            ' step on is captured.
            Dim Keeper = PageKeeper.Attach(Ann.WebBroAnnouncement)
            ' Clicking the group box writes the announcements again, this time into the keeper.
            Ui.Raise(Ann.GbxAnnouncements, "OnClick", EventArgs.Empty)
            ' The expected HTML keeps the exact separators between the list items. The BQF entry
            ' shows in white on SeaGreen.
            Assert.Contains("<ul style=""padding-left: 16px;"">" & vbLf & "<li><p style=""background-color:SeaGreen; color:white"">Version 2 of the BQF questions is on the server.</p></li>" & vbCrLf & vbLf & "</ul>", Keeper.Page)
        Finally
            Main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AnnouncementsKeepThoseOfTheProgramAndOrganizationElseShowTheHost()
        ' Starting once sets the program's global state for the organization. The Announcements
        ' below is then built on its own.
        StartTests.StartAs("BBT").Close()
        ' The announcements file on the server, addressed under the host name.
        Dim Host = FtpConnectInfoGet(EnumFtpConnectTo.BrideRexCom).Hostname, Xml = Host & "/announcements/2026.xml"
        Dim Ann As New Announcements, Keeper = PageKeeper.Attach(Ann.WebBroAnnouncement)
        ' With no file, program or organization, the built-in text is shown, and no entry for BQF
        ' or another program's users appears.
        Ann.UpdateAnnouncements("", "", "")
        Assert.Contains(">New study questions", Keeper.Page)
        Assert.DoesNotContain("BQF", Keeper.Page)
        Assert.DoesNotContain("Georg", Keeper.Page)
        ' For another program's id with BQF, that program's users entry shows in Firebrick, and
        ' the BQF questions entry does not.
        Ann.UpdateAnnouncements(Xml, "Georg", "BQF")
        Assert.Contains("background-color:Firebrick; color:white"">Georg users", Keeper.Page)
        Assert.DoesNotContain("BQF questions", Keeper.Page)
        ' With no program id, the BQF entry and the other program's users entry both show, each in
        ' its own colour.
        Ann.UpdateAnnouncements(Xml, "", "BQF")
        Assert.Contains("SeaGreen; color:white"">Version 2", Keeper.Page)
        Assert.Contains("Firebrick; color:white"">Georg users", Keeper.Page)
        ' An entry of another program without a colour leaves the others their own colours.
        Dim Own = Path.Combine(Path.GetTempPath, Path.GetRandomFileName & ".xml"), Entry = "<A><ProgIds>~{0}~</ProgIds><Orgcodes>~BBT~</Orgcodes>{1}<Text>{2}</Text></A>"
        ' Each entry fills the template with the program id as {0}, an optional BackColor element
        ' as {1} and the text as {2}, and ids sit between ~ marks. The middle entry is for another
        ' program and has no colour.
        File.WriteAllText(Own, "<Root><Announcements>" & String.Format(Entry, "NorvoVex", "<BackColor>SteelBlue</BackColor>", "First") & String.Format(Entry, "Georg", "", "Other") & String.Format(Entry, "NorvoVex", "<BackColor>SeaGreen</BackColor>", "Second") & "</Announcements></Root>")
        ' Only the two entries for this program show, and each keeps its own BackColor.
        Ann.UpdateAnnouncements(Own, "NorvoVex", "BBT")
        Assert.Contains("SteelBlue; color:white"">First", Keeper.Page)
        Assert.Contains("SeaGreen; color:white"">Second", Keeper.Page)
        ' Clearing Page makes the next Null assertion prove that no page was written at all.
        Keeper.Page = Nothing
        ' For organization PH the page is left alone and the browser is sent to the host's
        ' address.
        Ann.UpdateAnnouncements(Xml, "NorvoVex", "PH")
        Assert.Null(Keeper.Page)
        Assert.Equal(Host, Keeper.Address)
    End Sub

    <Fact>
    Public Sub DebugStartPicksTheTextInFrmOrg()
        ' The current directory is saved for the Finally, and a fresh temporary folder serves as
        ' the new one.
        Dim Cwd = Environment.CurrentDirectory, Tmp = Path.Combine(Path.GetTempPath, Path.GetRandomFileName)
        ' Path.Combine treats this Windows-style path as relative here, so the folder is made
        ' under Tmp. Once the next line moves the current directory to Tmp, relative lookups of
        ' the same string land there.
        Directory.CreateDirectory(Path.Combine(Tmp, "C:/Users/Builder/Documents/GARVIRIO Projects/Graphics/Covers/2026"))
        Environment.CurrentDirectory = Tmp
        ' DebugMode is global and is reset in the Finally, together with the admin flags it leads
        ' to.
        DebugMode = True
        Dim Main As NamespaceMain.FrmMain = Nothing, Stayed As Boolean
        Try
            Ui.RunClosingDialogs(Sub() Main = StartTests.StartAs("BBT"),
                Function(F)
                    Dim Org = TryCast(F, FrmOrg)
                    If Org Is Nothing Then Return False
                    ' BeginInvoke posts these steps to run after the handler returns, while
                    ' FrmOrg's modal loop is running.
                    Org.BeginInvoke(Sub()
                                        ' Clearing the saved season makes the season come from the
                                        ' cell click below, not from the settings.
                                        Global.NorvoVex.My.MySettings.Default.StartSeasonAndSub = ""
                                        ' The asserts below show that the close is refused and a
                                        ' "Select a text." box opens while no text is picked, so
                                        ' Visible is still True right after Close.
                                        Org.Close()
                                        Stayed = Org.Visible
                                        ' The bounds of the 2026 column cell in the BQF row. Row
                                        ' and column are found by sub-item name, not by position.
                                        Dim Cell = Org.LsvExOrg.Items.Cast(Of ListViewItem).Single(Function(I) I.SubItems("Orgcode").Text = "BQF").SubItems("Col2026").Bounds
                                        ' A left-button mouse down 5 pixels inside that cell picks
                                        ' BQF and 2026. This closes the dialog and sets the
                                        ' organization, season, admin mode and program-files path
                                        ' checked below.
                                        Ui.Raise(Org.LsvExOrg, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, Cell.X + 5, Cell.Y + 5, 0))
                                    End Sub)
                    Return True
                End Function)
            Assert.True(Stayed)
            Assert.Contains(": Select a text.", Ui.Dialogs)
            Assert.Equal("BQF", Global.NorvoVex.My.MySettings.Default.StartOrgcode)
            Assert.Equal(EnumOrgcodex.BQF, ModInfo.Orgcodex)
            Assert.Equal("2026", ModInfo.SeasonAndSub)
            Assert.True(AdminMode)
            Assert.EndsWith("2026 BQF", PathProgFiles)
        Finally
            Main?.Close()
            ' These flags are global, so they are reset to keep later tests from starting in debug
            ' or admin mode.
            DebugMode = False : UseOrgForModes = False : AdminModeFromOrg = False : AdminMode = False
            Environment.CurrentDirectory = Cwd
        End Try
    End Sub

    ''' <summary>A copy of SqBBT.datadb whose Control row asks for Password.</summary>
    Private Shared Function LockedDb(Password As String) As String
        ' A random file name gives each call its own copy, so one test's password never carries
        ' over to another.
        Dim File = Path.Combine(Path.GetTempPath, Path.GetRandomFileName & ".datadb")
        IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ProgFiles", "2026 BBT", "SqBBT.datadb"), File)
        ' The UPDATE has no WHERE clause, so it sets the password on every Control row.
        Using Cn As New SQLiteConnection("Data Source=" & File), Cmd As New SQLiteCommand("UPDATE Control SET Password = @P", Cn)
            Cn.Open()
            Cmd.Parameters.AddWithValue("@P", Password)
            Cmd.ExecuteNonQuery()
        End Using
        Return File
    End Function

    ''' <summary>How many of the last Open's tries found the password dialog still open.</summary>
    Private Shared Typed As Integer

    ''' <summary>
    ''' Opens File with ModSql.SQLiteConn as a user does: each of Tries is typed into the password
    ''' dialog and sent with OK (with Enter when it ends in vbCr), one step at a time, each after the
    ''' last one's "Invalid password." box is closed and only while the dialog is still open; then
    ''' Cancel. Remove ticks "Don't ask again".
    ''' </summary>
    Private Shared Function Open(File As String, Remove As Boolean, ParamArray Tries() As String) As SQLiteConnection
        Dim Cn As SQLiteConnection = Nothing, Pw As FrmDbPassword = Nothing
        ' Typed counts the tries used in this call only, and the tests read it after Open returns.
        Typed = 0
        ' The 150 ms timer runs each step on the UI thread while the password dialog's modal loop
        ' runs. Using disposes it once SQLiteConn returns.
        Using Steps As New Timer With {.Interval = 150}
            AddHandler Steps.Tick, Sub()
                                       ' Stopping first keeps further ticks from entering the
                                       ' handler while a message box raised by this step is open.
                                       ' The timer restarts at the end of the step.
                                       Steps.Stop()
                                       ' After the dialog has closed on a right password, or has
                                       ' been disposed, no further steps run.
                                       If Pw.IsDisposed OrElse Not Pw.Visible Then Return
                                       ' Once every try is used and the dialog is still open,
                                       ' Cancel ends it. With no tries this happens on the first
                                       ' tick.
                                       If Typed = Tries.Length Then Pw.ButExCancel.PerformClick() : Return
                                       Dim T = Tries(Typed)
                                       Typed += 1
                                       Pw.ChkRemove.Checked = Remove
                                       Pw.TxtPassword.Text = T.TrimEnd(CChar(vbCr))
                                       ' OK or Enter returns only after the handler's "Invalid
                                       ' password." box, if any, has been closed by
                                       ' RunClosingDialogs's own timer. The restart below
                                       ' therefore times the next try from then.
                                       If T.EndsWith(vbCr) Then Ui.Raise(Pw.TxtPassword, "OnKeyDown", New KeyEventArgs(Keys.Enter)) Else Pw.ButExOk.PerformClick()
                                       Steps.Start()
                                   End Sub
            Ui.RunClosingDialogs(Sub() Cn = ModSql.SQLiteConn(File),
                Function(F)
                    ' Only the password form is kept. Every other dialog, such as the
                    ' invalid-password box, is recorded and closed by RunClosingDialogs.
                    If TypeOf F IsNot FrmDbPassword Then Return False
                    Pw = CType(F, FrmDbPassword)
                    Steps.Start()
                    Return True
                End Function)
        End Using
        Return Cn
    End Function

    <Fact>
    Public Sub LockedDatabaseAsksForItsPasswordOncePerSessionRefusesWrongAndCancelAndCanRemoveIt()
        StartTests.StartAs("BBT").Close()
        ' The sample database now asks for this password.
        Dim File = LockedDb("james")
        ' One wrong try, then the password in another case ended by Enter: it is accepted, so case
        ' is ignored.
        Using Cn = Open(File, False, "wrong", "James" & vbCr)
            Assert.NotNull(Cn)
        End Using
        Assert.Equal(2, Typed)
        ' The single wrong try gave exactly one recorded box.
        Assert.Equal({ProgTitle() & ": Invalid password."}, Ui.Dialogs)
        ' With no tries, a dialog would end in Cancel and give Nothing. A connection with no
        ' dialogs shows that the password accepted above is remembered for the session.
        Using Cn = Open(File, False)
            Assert.NotNull(Cn)
        End Using
        Assert.Empty(Ui.Dialogs)
        ' This forgets the passwords accepted in this session, so the next Open asks again.
        DbPasswordsOk.Clear()
        ' A near miss sent with Enter, an extra letter, then an empty entry: all three are
        ' refused, after which Cancel makes SQLiteConn return Nothing.
        Assert.Null(Open(File, False, "jame" & vbCr, "jamess", ""))
        Assert.Equal(3, Typed)
        Assert.Equal(3, Ui.Dialogs.Where(Function(D) D.EndsWith("Invalid password.")).Count)
        ' The right password with "Don't ask again" ticked.
        Using Cn = Open(File, True, "JAMES")
            Assert.NotNull(Cn)
        End Using
        DbPasswordsOk.Clear()
        ' Even with the session list cleared, no dialog opens, because the password was removed
        ' from the database.
        Using Cn = Open(File, False)
            Assert.NotNull(Cn)
        End Using
        Assert.Empty(Ui.Dialogs)
    End Sub

    <Fact>
    Public Sub SpellingListsWordsOfNeitherTextNorDictionary()
        StartTests.StartAs("BBT").Close()
        SpellingInit()
        ' Only the two misspelt words are reported, each with the text name and the reference.
        ' Numbers, the possessive "tribes'", the hyphenated word and capitalised words pass.
        Assert.Equal({"Misspelling in Ques 1: Jmaes in 1:1", "Misspelling in Ques 1: breathren in 1:1"},
                     SpellingCheck("Ques 1", "Jmaes, a servant of God, to the 12 tribes' breathren: a well-beloved Bible book.", "1:1"))
        ' True means the word was new to the user dictionary. The same word in another case gives
        ' False.
        Assert.True(SpellingAdd("breathren"))
        Assert.False(SpellingAdd("Breathren"))
        ' The added word outlasts a new SpellingInit. With an empty reference the message has no "
        ' in " part.
        SpellingInit()
        Assert.Equal({"Misspelling in Q: Jmaes"}, SpellingCheck("Q", "Jmaes breathren", ""))
    End Sub

    <Fact>
    Public Sub ConfigListKeepsOneChoiceChecked()
        Dim Main = StartTests.StartAs("BBT")
        Try
            ' The Crosswords tile opens an options panel whose configuration list is checked here.
            Dim Options = Ui.ClickTile(Main, Rsc.EnumResource.Crosswords), Lsv = Options.LsvExConfig
            Dim Checked = Function() Lsv.CheckedItems.Cast(Of ListViewItem).Select(Function(I) I.Index).ToArray
            ' Whichever of items 0 and 1 is not the first checked one.
            Dim Other = If(Checked()(0) = 0, 1, 0)
            ' Selecting an item checks it alone, makes its Tag the current configuration and
            ' colours it LightSteelBlue.
            Lsv.Items(Other).Selected = True
            Assert.Equal({Other}, Checked())
            Assert.Equal(CInt(Val(Lsv.Items(Other).Tag)), Rsc.CurrentConfig)
            Assert.Equal(Color.LightSteelBlue, Lsv.Items(Other).BackColor)
            ' Selecting the item that is already checked does not uncheck it, so exactly one
            ' choice stays checked.
            Lsv.Items(Other).Selected = True
            Assert.Equal({Other}, Checked())
        Finally
            Main.Close()
        End Try
    End Sub

End Class
