Imports System.Collections.ObjectModel
Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices
Imports DevComponents.DotNetBar.Metro

''' <summary>The program's start, as My.MyApplication runs it, up to the main window.</summary>
Public Class StartTests

    ''' <summary>Runs the Startup handler of My.MyApplication for the organization saved in My.Settings, then loads FrmMain.</summary>
    Friend Shared Function StartAs(Orgcode As String) As NamespaceMain.FrmMain
        ' The Startup handler reads the organization and season from these settings.
        Global.NorvoVex.My.MySettings.Default.StartOrgcode = Orgcode
        Global.NorvoVex.My.MySettings.Default.StartSeasonAndSub = "2026"
        Dim App As New Global.NorvoVex.My.MyApplication
        ' The Startup handler is private, so it is found by reflection and called with the
        ' application as sender and an empty command line.
        Dim Startup As MethodInfo = GetType(Global.NorvoVex.My.MyApplication).GetMethod("MyapplicationStartup", BindingFlags.NonPublic Or BindingFlags.Instance)
        Startup.Invoke(App, New Object() {App, New StartupEventArgs(New ReadOnlyCollection(Of String)(New String() {}))})
        ' The main form is made only after Startup, which has already loaded the organization's
        ' data.
        Dim Main As New NamespaceMain.FrmMain
        Main.Show()
        ' DoEvents lets the form's load and shown handlers finish before the tests read it.
        Application.DoEvents()
        Return Main
    End Function

    Private Shared Function TileTexts(Main As NamespaceMain.FrmMain) As List(Of String)
        ' Each tile's Tag is its Rsc.EnumResource, and each one is mapped to its description.
        Return Tiles(Main).Items.Cast(Of MetroTileItem).Select(Function(T) Rsc.ResourceDescrip(CType(T.Tag, Rsc.EnumResource))).ToList
    End Function

    <Fact>
    Public Sub StartShowsTheOrganizationsTilesUnvalidated()
        Dim Main = StartAs("BBT")
        Try
            Assert.Equal(EnumOrgcodex.BBT, ModInfo.Orgcodex)
            Assert.Equal(8, Tiles(Main).Items.Count)
            Assert.Contains(Rsc.ResourceDescrip(Rsc.EnumResource.SqTest), TileTexts(Main))
            ' The title shows "(DEMO)", which the test name calls unvalidated.
            Assert.Contains("(DEMO)", Main.Text)
            Assert.True(ModSt.TextData.Verses.Length > 1)
            Assert.NotEqual("", Main.LabDatabase.Text)
        Finally
            Main.Close()
        End Try
        ' The same process starts again as another organization, and the tiles are rebuilt for
        ' BQF.
        Main = StartAs("BQF")
        Try
            Assert.Equal(EnumOrgcodex.BQF, ModInfo.Orgcodex)
            Dim Texts = TileTexts(Main)
            Assert.Equal(8, Texts.Count)
            Assert.Contains(Rsc.ResourceDescrip(Rsc.EnumResource.Jump), Texts)
            Assert.Contains(Rsc.ResourceDescrip(Rsc.EnumResource.FlashcardsBorder), Texts)
        Finally
            Main.Close()
        End Try
    End Sub

End Class
