' Builds the main launcher window. On load it sets up the status bar, driver, database label and
' about panel, then creates one coloured tile for each printable resource, with the resource list
' chosen by the organisation code in ModInfo.Orgcodex. Clicking a tile either opens the Commentary
' PDF directly or slides in a CntOptions panel, configured by OptionsInit and held in _CntOptions,
' where the user picks a range and filters. Go gathers those choices, plus per-organisation SQL or
' word filters, into a StructResourceParams and passes it to ResourcePrint for preview, while
' Close only slides the panel away. The shared CurrentResource value is set on a tile click and
' drives both OptionsInit and the Go handler, so a tile click must come before either. Menu and
' link handlers hand off to helpers for settings, help, about, driver selection and
' question-database downloads.
Imports DevComponents.DotNetBar.Controls
Imports DevComponents.DotNetBar.Metro
Imports System.Drawing.Printing

Namespace NamespaceMain
Partial Public Class FrmMain
    ''' <summary>
    ''' The options panel for the tile clicked last. It is Nothing until the first non-Commentary
    ''' tile click and is replaced by a new instance on each such click; OptionsInit, ButXGo_Click
    ''' and OptionsClose all read it.
    ''' </summary>
    Private _CntOptions As CntOptions = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Connects the shared status-bar helpers to this form's strip controls before any later
        ' step reports messages or progress.
        StatusBarInit(ToolStripSplitButton1, ToolStripStatusLabelMessage, ToolStripProgressBar1, ToolStripStatusLabelProgress)
        StatusStrip1.BackColor = Color.SteelBlue

        'Desktop setup
        UpdateDriver()
        ' UpdateDriver has already set the window title and driver image. UpdateDatabase now
        ' refreshes the database label and, for BQF, starts a background version check.
        UpdateDatabase()
        UpdateAboutInfo(LabAbout, LnkWeb)
        ' The about picture depends on the organisation: BQF and JBQ share one image, the two UPC
        ' codes share another, and every other code gets a third.
        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.BQF, EnumOrgcodex.JBQ
                PicAbout.Image = My.Resources.About_BB

            Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                PicAbout.Image = My.Resources.About_UP

            Case Else
                PicAbout.Image = My.Resources.About_ZZ
        End Select

        'Configure special build
        Dim ThereConfigs As Rsc.EnumResource() = Nothing
        ' Picks the ordered list of resources that get tiles. This order is the tile order and
        ' also selects each tile's colour by position; for example, BBT yields eight tiles and JBQ
        ' four.
        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.BBT
                'All resources in coverages included
                ThereConfigs = {Rsc.EnumResource.Crosswords, Rsc.EnumResource.WordSearch, Rsc.EnumResource.BubbleTest, Rsc.EnumResource.Fitb, Rsc.EnumResource.Prompterizer, _
                    Rsc.EnumResource.SqTest, Rsc.EnumResource.KeywordTest, Rsc.EnumResource.Commentary}

            Case EnumOrgcodex.BBB
                'All resources in coverages included (with C-J with box order)
                ThereConfigs = {Rsc.EnumResource.Crosswords, Rsc.EnumResource.WordSearch, Rsc.EnumResource.BubbleTest, Rsc.EnumResource.Fitb, Rsc.EnumResource.Prompterizer, _
                    Rsc.EnumResource.SqTest}

            Case EnumOrgcodex.AG
                ThereConfigs = {Rsc.EnumResource.Crosswords, Rsc.EnumResource.WordSearch, Rsc.EnumResource.BubbleTest, _
                    Rsc.EnumResource.KeywordTest, Rsc.EnumResource.Fitb, Rsc.EnumResource.Prompterizer, Rsc.EnumResource.Jump}

            Case EnumOrgcodex.JBQ
                ThereConfigs = {Rsc.EnumResource.Crosswords, Rsc.EnumResource.WordSearch, Rsc.EnumResource.BubbleTest, _
                    Rsc.EnumResource.Fitb}

            Case EnumOrgcodex.PH
                ThereConfigs = {Rsc.EnumResource.Crosswords, Rsc.EnumResource.WordSearch, Rsc.EnumResource.BubbleTest, _
                    Rsc.EnumResource.Fitb, Rsc.EnumResource.FlashcardsBorder}

            Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                'Only the MATT and MARK+ series have more than 4 resources
                ThereConfigs = {Rsc.EnumResource.Crosswords, Rsc.EnumResource.WordSearch, Rsc.EnumResource.BubbleTest, _
                    Rsc.EnumResource.KeywordTest, Rsc.EnumResource.Fitb, Rsc.EnumResource.Prompterizer, Rsc.EnumResource.Jump}

            Case EnumOrgcodex.AACS
                ThereConfigs = {Rsc.EnumResource.Crosswords, Rsc.EnumResource.WordSearch, Rsc.EnumResource.BubbleTest, _
                    Rsc.EnumResource.KeywordTest, Rsc.EnumResource.Fitb, Rsc.EnumResource.Prompterizer, Rsc.EnumResource.Jump}

            Case EnumOrgcodex.MACSA
                ThereConfigs = {Rsc.EnumResource.Crosswords, Rsc.EnumResource.WordSearch, Rsc.EnumResource.BubbleTest, _
                    Rsc.EnumResource.KeywordTest, Rsc.EnumResource.Fitb, Rsc.EnumResource.Prompterizer, Rsc.EnumResource.Jump}

            Case EnumOrgcodex.OVBQ
                'Original resource configuration
                ThereConfigs = {Rsc.EnumResource.Crosswords, Rsc.EnumResource.WordSearch, Rsc.EnumResource.BubbleTest, _
                    Rsc.EnumResource.KeywordTest, Rsc.EnumResource.Fitb, Rsc.EnumResource.Prompterizer, Rsc.EnumResource.Jump}

            Case EnumOrgcodex.FM
                'Original resource configuration
                ThereConfigs = {Rsc.EnumResource.Crosswords, Rsc.EnumResource.WordSearch, Rsc.EnumResource.BubbleTest, _
                    Rsc.EnumResource.Fitb, Rsc.EnumResource.Prompterizer, Rsc.EnumResource.Jump}

            Case EnumOrgcodex.BQF
                'There will be more than 4 resources
                ThereConfigs = {Rsc.EnumResource.Crosswords, Rsc.EnumResource.WordSearch, Rsc.EnumResource.BubbleTest, _
                    Rsc.EnumResource.KeywordTest, Rsc.EnumResource.Fitb, Rsc.EnumResource.Prompterizer, Rsc.EnumResource.Jump, _
                    Rsc.EnumResource.FlashcardsBorder}

            Case EnumOrgcodex.CMA
                'Add JUMP to all series
                ThereConfigs = {Rsc.EnumResource.Crosswords, Rsc.EnumResource.WordSearch, Rsc.EnumResource.BubbleTest, Rsc.EnumResource.KeywordTest, Rsc.EnumResource.Fitb, Rsc.EnumResource.Prompterizer, Rsc.EnumResource.Jump}

            Case EnumOrgcodex.NAZ
                'Add JUMP to all series, Remove Keyword
                ThereConfigs = {Rsc.EnumResource.Crosswords, Rsc.EnumResource.WordSearch, Rsc.EnumResource.BubbleTest, Rsc.EnumResource.Fitb, Rsc.EnumResource.Prompterizer, Rsc.EnumResource.Jump}
        End Select
        ' One colour per tile position, applied as ThereColors(intIndex). Its ten entries cover
        ' the longest list above, which has eight resources.
        Dim ThereColors As eMetroTileColor() = {
            CType(0, eMetroTileColor),
            CType(1, eMetroTileColor),
            CType(7, eMetroTileColor),
            CType(2, eMetroTileColor),
            CType(8, eMetroTileColor),
            CType(3, eMetroTileColor),
            CType(20, eMetroTileColor),
            CType(4, eMetroTileColor),
            CType(9, eMetroTileColor),
            CType(21, eMetroTileColor)
            }
        'Add resource tiles and images
        For intIndex As Integer = 0 To ThereConfigs.Length - 1
            ' One MetroTileItem is built per configured resource, named Tile0, Tile1 and so on by
            ' position.
            Dim ResourceTile As New MetroTileItem
            With ResourceTile
                .Name = "Tile" & intIndex.ToString
                ' Selects the image by resource. A resource without a case here keeps the tile's
                ' default image.
                Select Case ThereConfigs(intIndex)
                    Case Rsc.EnumResource.BubbleTest
                        .Image = My.Resources.Resource_BubbleTest_64
                    Case Rsc.EnumResource.Crosswords
                        .Image = My.Resources.Resource_Crosswords_64
                    Case Rsc.EnumResource.WordSearch
                        .Image = My.Resources.Resource_WordSearch_64
                    Case Rsc.EnumResource.KeywordTest
                        .Image = My.Resources.Resource_KeywordTest_64
                    Case Rsc.EnumResource.SqTest
                        .Image = My.Resources.Resource_SqTest_64
                    Case Rsc.EnumResource.Sq
                        .Image = My.Resources.Resource_Sq_64
                    Case Rsc.EnumResource.Fitb
                        .Image = My.Resources.Resource_Fitb_64
                    Case Rsc.EnumResource.Prompterizer
                        .Image = My.Resources.Resource_Prompterizer_64
                    Case Rsc.EnumResource.Commentary
                        .Image = My.Resources.Resource_Commentary_64
                    Case Rsc.EnumResource.Discussion
                        .Image = My.Resources.Resource_Discussion_64
                    Case Rsc.EnumResource.Jump
                        .Image = My.Resources.Resource_Jump_64
                    Case Rsc.EnumResource.FlashcardsBorder
                        .Image = My.Resources.Resource_FlashcardsSmall_64
                End Select
                .TileSize = New Size(180, 90)
                .Stretch = False
                ' The caption is the resource description wrapped in a font tag with size +5,
                ' followed by a line break, and is rendered as the tile's markup text.
                .Text = HtmlTag("font", New String() {"size", "+5"}) & Rsc.ResourceDescrip(ThereConfigs(intIndex)) & "</font><br/>"
                .TileColor = ThereColors(intIndex)
                ' The enum is stored in Tag so Tile_Click can tell which resource the tile stands
                ' for without relying on its name or position.
                .Tag = ThereConfigs(intIndex)
            End With
            AddHandler ResourceTile.Click, AddressOf Tile_Click
            itemPanel1.Items.Add(ResourceTile)
        Next
        ' The version check runs only after the tiles exist, using a flag read from the local
        ' settings table; AdShow is the last step of loading.
        FtpVersionCheck(SettingsLocal(0, 0).Bool)

        AdShow()
    End Sub

    Private Sub FrmMain_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Keeps the tile panel horizontally centred and shifted 15 pixels right. For example, a
        ' form 1000 wide with a panel 600 wide gives 500 - 300 + 15 = 215. The divisions produce
        ' Doubles, which are converted to the Integer Left on assignment.
        itemPanel1.Left = Me.Width / 2 - itemPanel1.Width / 2 + 15 'Total kludge so I can get this 'ugly problem' resolved once and for all!!!!
    End Sub

#Region "Metro Helpers"
    Private Sub ButtonItemFileValidation_Click(sender As Object, e As EventArgs) Handles ButtonItemFileValidation.Click
        ' Opens the user-code change through UserCodeChange, passing the FrmUser form.
        UserCodeChange(FrmUser)
    End Sub

    Private Sub ButtonItemFileOptions_Click(sender As Object, e As EventArgs) Handles ButtonItemFileOptions.Click
        ' The three Public flags are set before ShowDialog so the dialog includes its colours,
        ' fonts and my-stuff sections. Disposing the default instance afterwards means the next
        ' use starts with a fresh form.
        With FrmSettings
            .PublicColors = True
            .PublicFonts = True
            .PublicMyStuff = True
            .ShowDialog()
            .Dispose()
        End With
    End Sub

    Private Sub ButtonItemFileExit_Click(sender As Object, e As EventArgs) Handles ButtonItemFileExit.Click
        Me.Close()
    End Sub

    Private Sub ButtonItemHelp_Click(sender As Object, e As EventArgs) Handles ButtonItemHelp.Click
        ' Clicking the Help button opens its drop-down instead of running a command of its own.
        Me.ButtonItemHelp.Expanded = True
    End Sub

    Private Sub ButtonItemHelpContents_Click(sender As Object, e As EventArgs) Handles ButtonItemHelpContents.Click
        HelpShow(Me)
    End Sub

    Private Sub ButtonItemHelpSupport_Click(sender As Object, e As EventArgs) Handles ButtonItemHelpSupport.Click
        HelpSupport()
    End Sub

    Private Sub ButtonItemInfoAbout_Click(sender As Object, e As EventArgs) Handles ButtonItemInfoAbout.Click
        SplashAbout()
    End Sub

    Private Sub ButtonItemInfoResources_Click(sender As Object, e As EventArgs) Handles ButtonItemInfoResources.Click
        InfoResources()
    End Sub

    Private Sub LnkWeb_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LnkWeb.LinkClicked
        ' Opens the shop page, with both string arguments passed empty.
        InternetBrowser("", "", EnumInternetPage.Shop)
    End Sub

    Private Sub LnkAbout_LinkClicked_1(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LnkAbout.LinkClicked
        SplashAbout()
    End Sub
#End Region

#Region "MetroAppForm Items"
    Private Sub Tile_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Only tiles are wired to this handler, so sender is a MetroTileItem. Val turns the boxed
        ' enum in Tag back into the resource number, which is stored in the shared
        ' CurrentResource.
        Dim CurrentButton As MetroTileItem = DirectCast(sender, MetroTileItem)
        CurrentResource = Val(CurrentButton.Tag)

        Select Case CurrentResource
            Case Rsc.EnumResource.Commentary
                ' Commentary skips the options panel and opens the PDF from the program folder.
                ' Backslashes are swapped for the platform separator so the path is built
                ' correctly where that separator differs.
                ShellOpen((PathProgFiles & "\Commentary.pdf").Replace("\"c, IO.Path.DirectorySeparatorChar))
                Exit Select

            Case Else
                ' A fresh panel is created on each click, so no checkbox, range or filter state
                ' carries over from an earlier resource. The Go and Close handlers are attached to
                ' the new instance's buttons.
                _CntOptions = New CntOptions
                _CntOptions.LabXDirections.Text = "Options for: " & Rsc.ResourceDescrip(CurrentResource)
                AddHandler _CntOptions.ButXGo.Click, AddressOf ButXGo_Click
                AddHandler _CntOptions.ButXClose.Click, AddressOf ButXClose_Click
                ' OptionsInit reads both CurrentResource and _CntOptions, so it must run after
                ' both are set and before the panel is shown.
                OptionsInit()
                ' After the panel slides in from the left, its config list is filled with the
                ' choices for CurrentResource, using the 16x16 resource image list and no
                ' division.
                Me.ShowModalPanel(_CntOptions, eSlideSide.Left)

                'Specal population
                Rsc.ResourceLsvExConfigPop(_CntOptions.LsvExConfig, FrmBitmaps.ImlResources16x16, CurrentResource, EnumDivision.None, False)
        End Select
    End Sub

    ''' <summary>
    ''' Collects the panel's choices into StructResourceParams and sends them to ResourcePrint.
    ''' Filters differ by organisation: JBQ builds an SQL filter from two list views, while the
    ''' others either ask for verses (SqTest) or gather word filters from the grid (Crosswords,
    ''' WordSearch, BubbleTest). If SqTest gets no verses, AllOkay becomes False, nothing is printed
    ''' and the panel stays open.
    ''' </summary>
    Private Sub ButXGo_Click(sender As Object, e As EventArgs)
        'Common
        Dim CurrentDestination As PrintAction = PrintAction.PrintToPreview
        Dim CurrentRange As New StructRange
        Dim FilterListids As New List(Of EnumListid)
        Dim FilterEntrys As New List(Of StructEntry)
        Dim SubtitleText As String = String.Empty 'Use of subtitle is meant to be for 'special' things in setting up printing
        CurrentRange = _CntOptions.RangeControl1.SelectedRange
        Dim CurrentRangeDescrip As String = RangeDescrip(_CntOptions.RangeControl1.SelectedRange, EnumRefStyle.Full, ModInfo.Orgcodex = EnumOrgcodex.JBQ, True)
        Dim AllOkay As Boolean = True

        Dim SqlFilter As String = String.Empty
        Dim UserSelectedFilters As String = String.Empty
        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.JBQ
                Select Case CurrentResource
                    Case Rsc.EnumResource.Crosswords, Rsc.EnumResource.WordSearch, Rsc.EnumResource.BubbleTest
                        Dim SqlPoints As String = SqlLsv(_CntOptions.LsvExFilter0)
                        Dim SqlCategory As String = SqlLsv(_CntOptions.LsvExFilter1)
                        ' Both list views must match. For example, a points clause P and a
                        ' category clause C give "(P) AND (C)", which later goes into the params'
                        ' Sql field.
                        SqlFilter = "(" & SqlPoints & ") AND (" & SqlCategory & ")"

                End Select
                'For tagging right section of output
                Dim PartKind As String = "Kind: "
                ' Builds a readable summary for the subtitle. For JBQ the Block part is blanked,
                ' so the result reads "Kind: ... | Category: ...".
                Dim PartCategory As String = " | Category: "
                Dim PartBlock As String = " | Block: "
                Select Case ModInfo.Orgcodex
                    Case EnumOrgcodex.JBQ
                        Dim JbqQuesPointsAG As EnumQuesPointsAG()
                        JbqQuesPointsAG = QuesLsvToPoints(_CntOptions.LsvExFilter0)
                        PartKind &= QuesListToDescripPoints(JbqQuesPointsAG)
                        Dim Categories As Integer() = QuesLsvToCategory(_CntOptions.LsvExFilter1)
                        PartCategory &= QuesListToDescripCategory(Categories, ModInfo.Orgcodex, -1, False)
                        PartBlock = ""

                End Select
                ' TrimStart strips any leading pipe and space characters from the joined summary.
                UserSelectedFilters = (PartKind & PartCategory & PartBlock).TrimStart("|", " ")

            Case Else
                Select Case CurrentResource
                    Case Rsc.EnumResource.SqTest
                        'Get question numbers 
                        Dim ThisChapter As Integer = Val(CurrentRange.Chapters)
                        Dim ThereRefxs As New List(Of Integer)
                        With FrmVerses
                            .PublicChapterx = ThisChapter
                            .ShowDialog()
                            ThereRefxs = .PublicRefxs
                            .Dispose()
                        End With
                        ' An empty selection shows a message and leaves the panel open. Otherwise
                        ' the range is switched to an explicit verse list, so printing uses those
                        ' references instead of the chapter range.
                        If ThereRefxs.Count = 0 Then
                            MessageBox.Show("No verses selected.", ProgTitle(), MessageBoxButtons.OK, MessageBoxIcon.Information)
                            AllOkay = False
                        Else
                            CurrentRange.Type = EnumRangeType.Refxs
                            CurrentRange.Refxs = ThereRefxs.ToArray
                        End If

                    Case Rsc.EnumResource.Crosswords, Rsc.EnumResource.WordSearch, Rsc.EnumResource.BubbleTest
                        'Get items selected from the Filter(s)
                        _CntOptions.GrdExFilter.EndEdit()
                        FilterListids = ListidFromLsv(_CntOptions.LsvExFilter0)
                        UserSelectedFilters = ListidToDescrip(FilterListids)
                        For Each CurrentRowDgv As DataGridViewRow In _CntOptions.GrdExFilter.Rows
                            ' A row counts only when its checkbox in column 0 is ticked and its
                            ' text in column 2 is not empty. The comparison binds tighter than
                            ' And, and the late-bound cell values are converted for the test.
                            If CurrentRowDgv.Cells(0).Value And CurrentRowDgv.Cells(2).Value <> "" Then
                                Dim CurrentEntry As New StructEntry
                                ' The row Tag holds the filter kind as a number and column 2 holds
                                ' the text to match. For example, a row whose column 1 reads
                                ' "words that start with" and whose column 2 is "ab" adds "start
                                ' with ab" to the summary, separated from earlier parts by a
                                ' comma.
                                CurrentEntry.Value = Val(CurrentRowDgv.Tag)
                                CurrentEntry.Text = CStr(CurrentRowDgv.Cells(2).Value)
                                FilterEntrys.Add(CurrentEntry)
                                If UserSelectedFilters <> "" Then UserSelectedFilters &= ", "
                                UserSelectedFilters &= (CurrentRowDgv.Cells(1).Value.ToString.Replace("words that ", "") & " ") & CurrentRowDgv.Cells(2).Value 'Tested by filtering for questions with letter substrings and their positions
                            End If
                        Next
                End Select
        End Select

        ' The panel is closed and printing proceeds only when every check above passed.
        If AllOkay Then
            OptionsClose()

            'Eval filter(s)
            If UserSelectedFilters <> "" Then SubtitleText &= vbLf & UserSelectedFilters

            'Determine possible division
            Dim CurrentDivision As EnumDivision = EnumDivision.None
            ' Only UPCJR, UPCSR and CMA derive a division, from the text FileDriver returns; all
            ' other codes print with EnumDivision.None.
            Select Case ModInfo.Orgcodex
                Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR, EnumOrgcodex.CMA
                    CurrentDivision = DivisionFromString(FileDriver("", False))
                Case Else
                    'Do nothing
            End Select

            'Firstime: Good starting standard
            Dim CurrentParams As New StructResourceParams
            ' Output always goes to print preview on Letter paper. CurrentConfig is the shared
            ' configuration value, and the three checkboxes map directly to UniqueAnswers,
            ' LargeBlanks and NewPage.
            With CurrentParams
                'Key values
                .PrintAction = CurrentDestination
                .TextInputs = Nothing
                .Division = CurrentDivision
                .Range = CurrentRange
                .Resource = CurrentResource
                .PaperSize = EnumPaperSize.Letter
                .Config = CurrentConfig
                .Listid = EnumListid.none
                .UniqueAnswers = _CntOptions.ChkOptionsUnique.Checked
                .LargeBlanks = _CntOptions.ChkOptionsLargeBlanks.Checked
                .NewPage = _CntOptions.ChkOptionsNewPage.Checked
                .Sql = SqlFilter
                .FilterListids = FilterListids
                .FilterEntrys = FilterEntrys
                .Subtitle = SubtitleText
                'Standard values
                .Fontsize = SettingsFonts(0, 5).Font.Size
                .PageOffset = 0
                .FooterFlag = True
                .SampleFlag = False
                .MissionFlag = False
                .SingleFlag = False
                .FlipShortFlag = False
                .UseBottomFlag = False
                .LayoutCreateFlag = False
                .LayoutNotesFlag = False
                .LayoutBookDividers = False
                .MakePageCountEvenFlag = False
            End With
            ' Printing uses the global PrintDocument PdocGlobal, with Nothing passed as the third
            ' argument.
            ResourcePrint(PdocGlobal, CurrentParams, Nothing)
        End If
    End Sub

    Private Sub ButXClose_Click(sender As Object, e As EventArgs)
        ' Close discards the choices; _CntOptions still refers to this panel until the next tile
        ' click replaces it.
        OptionsClose()
    End Sub

    Private Sub ButDriver_Click(sender As Object, e As EventArgs) Handles ButDriver.Click
        ProcessDriver()
    End Sub

    Private Sub LabDatabase_Click(sender As Object, e As EventArgs) Handles LabDatabase.Click
        ' The wait cursor covers the whole download dialog and is reset to the default only after
        ' the dialog is disposed.
        UpdateCursor(True, Cursors.WaitCursor)
        'Ask the user which files they want to download
        With FrmFtp
            .PublicConnectTo = EnumFtpConnectTo.BrideRexCom
            ' The remote folder is built from the season; for example, a SeasonAndSub of "X" gives
            ' "/Question-Pro/X". Files go to the app-data downloads folder, and version handling
            ' is on only for BQF.
            .PublicRoute = "/" & "Question-Pro" & "/" & ModInfo.SeasonAndSub
            .PublicPattern = String.Empty
            .PublicPathTo = PathAppDataDownloads
            .PublicUseVersions = OrgcodexIn({EnumOrgcodex.BQF})
            .PublicGetQuestions = True
            ' Only a confirmed dialog refreshes the database label; any other result leaves it
            ' unchanged.
            If .ShowDialog = DialogResult.OK Then
                UpdateDatabase()
            End If
            .Dispose()
        End With
        UpdateCursor(True, Cursors.Default)
    End Sub
#End Region

#Region "Helpers"
    ''' <summary>
    ''' The settings dialog offers driver selection only for UPCSR, UPCJR, FM, CMA and NAZ.
    ''' Afterwards UpdateDriver refreshes the title and button image whether or not anything
    ''' changed.
    ''' </summary>
    Private Sub ProcessDriver()
        'Ask which driver is allowed
        With FrmSettings
            .PublicDriver = OrgcodexIn({EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR, EnumOrgcodex.FM, EnumOrgcodex.CMA, EnumOrgcodex.NAZ})
            .ShowDialog()
            .Dispose()
        End With
        UpdateDriver()
    End Sub

    Public Sub UpdateDriver()
        ' The title combines the current user's code and validation status. This runs at load and
        ' again after the driver settings dialog closes.
        Me.Text = FrmGetTitleWithBible(UserCurrent.ValCode, UserCurrent.Validated)
        UpdateDriverImage(ButDriver, False)
    End Sub

    Private Sub OptionsInit()
        ' Demo mode turns off the breakdown, custom, string-filter and range-filter options;
        ' chapters stay available in every mode.
        Dim BreakdownEnabled As Boolean = DemoMode = False
        Dim ChaptersEnabled As Boolean = True
        Dim CustomEnabled As Boolean = DemoMode = False
        Dim StringFilterEnabled As Boolean = DemoMode = False
        Dim RangeFilterEnabled As Boolean = DemoMode = False

        Select Case CurrentResource
            ' Commentary also loses the string filter.
            Case Rsc.EnumResource.Commentary
                StringFilterEnabled = False
        End Select

        With _CntOptions.RangeControl1
            .EnableBreakdown = BreakdownEnabled
            .EnableChapters = ChaptersEnabled
            .EnableCustom = CustomEnabled
            ' JBQ leaves EnableRangeFilter at whatever value the control already has.
            Select Case ModInfo.Orgcodex
                Case EnumOrgcodex.JBQ
                    'JBQ does not use default filtered ranges
                Case Else
                    .EnableRangeFilter = RangeFilterEnabled
            End Select
            .AlternateFlag = True
        End With

        ' Under JBQ the filter group is hidden only for Fitb. For other codes it is enabled with a
        ' white grid for the three word-puzzle resources and hidden for all others.
        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.JBQ
                Select Case CurrentResource
                    Case Rsc.EnumResource.Fitb
                        _CntOptions.GbxFilter.Visible = False
                End Select
            Case Else
                Select Case CurrentResource
                    Case Rsc.EnumResource.Crosswords, Rsc.EnumResource.WordSearch, Rsc.EnumResource.BubbleTest
                        _CntOptions.GbxFilter.Enabled = True
                        _CntOptions.GrdExFilter.BackgroundColor = Color.White
                    Case Else
                        _CntOptions.GbxFilter.Visible = False
                End Select

        End Select
    End Sub

    Private Sub OptionsClose()
        ' Slides the panel out to the left, the side it came in from, and makes the main app
        ' button visible again.
        Me.CloseModalPanel(_CntOptions, eSlideSide.Left)
        Me.metroAppButton1.Visible = True
    End Sub

    Private Sub UpdateDatabase()
        ' QuesUpdateDatabase refreshes LabDatabase first, so the label is current before any
        ' background check starts.
        QuesUpdateDatabase(LabDatabase)

        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.BQF
                ' QuesVersionCheckLab is assigned before the worker starts, so it already holds
                ' this form's label when the DoWork and RunWorkerCompleted handlers run. The
                ' worker is started only for BQF.
                QuesVersionCheckLab = LabDatabase
                Dim bwQuesVersionCheck As New ComponentModel.BackgroundWorker 'This runs in the background because it might take a while
                With bwQuesVersionCheck
                    AddHandler .DoWork, AddressOf QuesVersionCheckDoWork
                    AddHandler .RunWorkerCompleted, AddressOf QuesVersionCheckRunWorkerCompleted
                    .RunWorkerAsync()
                End With
        End Select
    End Sub
#End Region

End Class
End Namespace
