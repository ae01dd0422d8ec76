Imports System.IO
Imports System.Reflection

''' <summary>
''' Dialog for picking a season and org code from a grid of cover images. Clicking a cell saves the
''' choice to settings and closes the form; closing then copies the saved choice into ModInfo.
''' </summary>
Friend Class FrmOrg

    ''' <summary>
    ''' Runs after closing succeeds, so the program uses the org selection for its modes, with admin
    ''' mode taken from the check box.
    ''' </summary>
    Private Sub FrmOrg_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        UseOrgForModes = True
        AdminModeFromOrg = ChkAdminMode.Checked
    End Sub

    ''' <summary>
    ''' Closing is refused until a season has been saved, which forces the user to pick a cell.
    ''' Otherwise ModInfo is filled from settings, and Val reads only the leading digits of the
    ''' season text, stopping at the first letter.
    ''' </summary>
    Private Sub FrmOrg_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If My.Settings.StartSeasonAndSub = "" Then
            MessageBox.Show("Select a text.")
            e.Cancel = True
        Else
            ModInfo.SeasonAndSub = My.Settings.StartSeasonAndSub
            ModInfo.Season = CInt(Val(My.Settings.StartSeasonAndSub))
            ModInfo.SeasonSub = SeasonSubFromSeasonAndSub(My.Settings.StartSeasonAndSub)
            ModInfo.Orgcodex = OrgcodeOrgcodex(My.Settings.StartOrgcode)
            ModInfo.Theme = ThemeFromProjects(My.Settings.StartSeasonAndSub, My.Settings.StartOrgcode)
        End If
    End Sub

    Private Sub FrmOrg_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        Select Case e.KeyChar
            ' Enter goes through the same FormClosing check as any other close.
            Case ChrW(Keys.Enter)
                Close()
        End Select
    End Sub

    Private Sub FrmOrg_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim Ico As Icon = Icon.ExtractAssociatedIcon(Assembly.GetExecutingAssembly().Location)
        PicProg.Image = Ico.ToBitmap
        Ico.Dispose()
        LabProg.Text = ProgInfo.Id.ToString
        Height = 600
        ' The list stretches from its top edge to 7 pixels above the form's bottom.
        LsvExOrg.Height = Height - LsvExOrg.Top - 7
        CenterToScreen()

        LsvExOrg.FullRowSelect = False
        ' The first column is zero-width and untitled, so only the Orgcode and season columns
        ' show.
        LsvColAdd(LsvExOrg, "", "", 0, HorizontalAlignment.Left, "", False)
        LsvColAdd(LsvExOrg, "Orgcode", "", 84, HorizontalAlignment.Left, "", False)
        Dim SeasonAndSubOrgs As New List(Of String)
        Dim Parent As String = String.Empty
        Dim ChildX As String = String.Empty
        ' Select Case True takes the first mode flag that is set. If neither is set, Parent and
        ' the pattern stay empty.
        Select Case True
            Case DevelopmentMode
                Parent = "C:\Users\Builder\Documents\GARVIRIO Projects\Development"
                ChildX = "2*"
            Case DebugMode
                Parent = SystemProgramFilesDirectory
                ' The pattern is the major version followed by the season sub and " *".
                ChildX = CStr(My.Application.Info.Version.Major) + ModInfo.SeasonSub + " *"
            Case Else
        End Select
        Dim DirInfo As New DirectoryInfo(Parent)
        ' Folder names are read as "<season> <orgcode> ...". Any name containing " COPY", in any
        ' case, is skipped. Only org codes listed between slashes in ProgInfo.Orgcodes are kept,
        ' stored as "season~orgcode".
        For Each DirSub In DirInfo.GetDirectories(ChildX)
            If Not DirSub.Name.ToUpper.Contains(" COPY") Then
                Dim Words() As String = DirSub.Name.Split(" ")
                Dim SeasonAndSub As String = Words(0)
                Dim Orgcode As String = Words(1)
                If ProgInfo.Orgcodes.Contains("/" + Orgcode + "/") Then
                    SeasonAndSubOrgs.Add(SeasonAndSub + "~" + Orgcode)
                End If
            End If
        Next
        Dim SeasonS As New List(Of String)
        Dim DirInfoX As New DirectoryInfo("C:\Users\Builder\Documents\GARVIRIO Projects\Graphics\Covers")
        ' Every covers subfolder whose name starts with "20" is passed as a season for the image
        ' list.
        For Each DirSub In DirInfoX.GetDirectories("20*")
            SeasonS.Add(DirSub.Name)
        Next
        Dim Il As ImageList = CoverArtPopImagelist(SeasonS, New Size(60, 80), 6, Nothing, My.Settings.StartSeasonAndSub, My.Settings.StartOrgcode)
        LsvExOrg.SmallImageList = Il

        ' Six season columns start from the first found season and alternate between a plain
        ' season and its "fall" variant. For example, "5" gives "5fall", then Val("5fall")+1 gives
        ' "6", then "6fall", and so on.
        Dim SeasonCntX As Integer = 6
        ' With no matching folders, only the two fixed columns remain.
        If SeasonAndSubOrgs.Count = 0 Then Exit Sub
        Dim WordsX() As String = SeasonAndSubOrgs(0).Split("~")
        Dim SeasonAndSubX As String = WordsX(0)
        Dim SeasonAndSubXs As New List(Of String)
        For SeasonCnt = 1 To SeasonCntX
            SeasonAndSubXs.Add(SeasonAndSubX)
            LsvColAdd(LsvExOrg, "Col" + SeasonAndSubX, SeasonAndSubX, Il.ImageSize.Width, HorizontalAlignment.Center, "", True)
            If SeasonAndSubX.Contains("fall") Then
                SeasonAndSubX = (Val(SeasonAndSubX) + 1).ToString
            Else
                SeasonAndSubX += "fall"
            End If
        Next

        ' A new row starts whenever the org code differs from OrgcodexHold. Every season cell in
        ' that row first gets the org name as its image key; cells that have a folder are then
        ' overwritten with their own key and tag.
        Dim OrgcodexHold As EnumOrgcodex
        For Each Orgcodex As EnumOrgcodex In [Enum].GetValues(GetType(EnumOrgcodex))
            Dim Lvi As New ListViewItem
            For Each Item In SeasonAndSubOrgs
                Dim Words() As String = Item.Split("~")
                Dim SeasonAndSub As String = Words(0)
                Dim Orgcode As String = Words(1)
                If SeasonAndSubXs.Contains(SeasonAndSub) Then
                    If Orgcode = Orgcodex.ToString Then
                        If Orgcodex <> OrgcodexHold Then
                            OrgcodexHold = Orgcodex
                            Lvi = LsvItemAdd(LsvExOrg, False, "")
                            Lvi.BackColor = OrgcodexColor(OrgcodeOrgcodex(Orgcode))
                            Lvi.ForeColor = Color.White
                            Lvi.Font = New Font(Lvi.Font.Name, 14, FontStyle.Bold)
                            LsvSubitem(Lvi, "Orgcode", Orgcodex.ToString, "")
                            For Each X In SeasonAndSubXs
                                LsvSubitem(Lvi, "Col" + X, "", Orgcodex.ToString())
                            Next
                        End If
                        ' The image key uses the lower-case org code. The tag "season~orgcode" is
                        ' what MouseDown reads back.
                        Dim TextX As String = SeasonAndSub + "_" + Orgcode.ToLower
                        LsvSubitem(Lvi, "Col" + SeasonAndSub, "", TextX)
                        Lvi.SubItems("Col" + SeasonAndSub).Tag = SeasonAndSub + "~" + Orgcode
                        ' Scrolls the row holding the saved selection into view.
                        If SeasonAndSub = My.Settings.StartSeasonAndSub And Orgcode = My.Settings.StartOrgcode Then
                            Lvi.EnsureVisible()
                        End If
                    End If
                End If
            Next
        Next
    End Sub

    Private Sub LsvExOrg_MouseDown(sender As Object, e As MouseEventArgs) Handles LsvExOrg.MouseDown
        Dim Ht As ListViewHitTestInfo = LsvExOrg.HitTest(e.X, e.Y)
        ' Untagged cells are ignored, because a Nothing tag compares equal to "" in VB.
        If Ht.SubItem IsNot Nothing AndAlso Ht.SubItem.Tag <> "" Then
            Dim Words() As String = Ht.SubItem.Tag.Split("~")
            My.Settings.StartSeasonAndSub = Words(0)
            My.Settings.StartOrgcode = Words(1)
            ' The choice is saved before Close, so FormClosing finds it in settings and loads it
            ' into ModInfo.
            My.Settings.Save()
            Close()
        End If
    End Sub

End Class
