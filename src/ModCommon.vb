Imports System.IO
Imports System.Xml
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

''' <summary>Shared program state (organization, folders, modes) and small helpers used everywhere.</summary>
Public Module ModCommon

#Region "Types"
    ''' <summary>Organizations. Values start at 1 so that 0 means "none chosen" (FrmOrg's row grouping relies on it).</summary>
    Public Enum EnumOrgcodex
        AACS = 1
        AF
        AG
        AG_Michigan
        AHF
        AL
        ASV
        AUW
        BB
        BBB
        BBT
        BQF
        CHORAL
        CMA
        CST
        ECC
        FBV
        FBVS
        FENVAVO
        FenvavoTeen
        FM
        FOG
        FOURUP_SHAPE
        GO
        HB
        HhG
        HMNI
        JBQ
        LST
        MACSA
        NASA
        NAZ
        OJT
        OJTFD
        OVBQ
        OVBT
        OW
        PATH
        PH
        PRO
        PSA
        RUN
        SA
        SB
        SIM
        SOH
        SOU
        STT
        TBQ
        TORTARIA
        UPC2
        UPCIJR
        UPCJR
        UPCSR
        WBB
    End Enum

    Public Enum EnumDivision
        None
        AG_ECC
        AG_TBQ
        AG_XP5
        UPCJR_Beginner
        UPCJR_Junior
        UPCSR_Experienced
        UPCSR_Intermediate
        UPCSR_Muscovite_I
        UPCSR_Muscovite_II
    End Enum

    Public Enum EnumProgId
        NorvoVex
        Georg
        Pririlor
    End Enum

    Public Enum EnumSortOrder
        Alpha
        AlphaBySection
        Alt
        Chrono
        ChronoHigh
        FenvavoCrossVerses
        FenvavoUniqueBeginnings
        Key
        Locator
        LocatorHigh
        Number
        Random
        SetNbr
        Value
        WordxByLocator
    End Enum

    Public Enum EnumAlign
        Left
        Center
        Right
        Indent
        Column
        Bullet
        Enumeration
    End Enum

    Public Enum EnumExt
        txt
        rtf
        datadb
    End Enum

    Public Enum EnumVerbiage
        BlockMonth
        MemoryVerse
    End Enum

    Public Enum EnumCase
        Lower
        Upper
        Proper
    End Enum

    Public Enum EnumInternetPage
        Home
        Shop
        Support
    End Enum

    ''' <summary>List view layouts; the value is the column that LsvColWidth sizes.</summary>
    Public Enum EnumLsvStyle
        Flat1Col = 0
    End Enum

    Public Structure StructModInfo
        Public Orgcode As String
        Public Orgcodex As EnumOrgcodex
        Public Season As Integer
        Public SeasonAndSub As String
        Public SeasonSub As String
        Public Theme As String
    End Structure

    Public Structure StructProgInfo
        Public Id As EnumProgId
        Public Orgcodes As String
    End Structure

    ''' <summary>One word of a parsed text with the text before and after it; Bef &amp; Word &amp; Aft over all words rebuilds the text.</summary>
    Public Structure StructParse
        Public Word As String
        Public Bef As String
        Public Aft As String
        Public Common As Boolean
        Public WordxKey As Integer
    End Structure
#End Region

#Region "State"
    Public ModInfo As StructModInfo
    Public ProgInfo As StructProgInfo
    Public DebugMode As Boolean
    Public DevelopmentMode As Boolean
    Public AdminMode As Boolean
    Public AdminModeFromOrg As Boolean
    Public UseOrgForModes As Boolean
    ''' <summary>True until the user is validated (ModUser clears it).</summary>
    Public DemoMode As Boolean = True
    ''' <summary>The Y (from the top margin) where a page's content starts.</summary>
    Public TopOfPageY As Single
    Public SystemProgramFilesDirectory As String
    Public PathProgFilesCommonInstallFiles As String
    Public PathProgFiles As String
    Public PathAppData As String
    Public PathAppDataDownloads As String

    Public Const CharSmartQuoteLeft As String = ChrW(&H201C)
    Public Const CharSmartQuoteRight As String = ChrW(&H201D)
    Public Const NBSP As String = ChrW(160)
    ''' <summary>Colour table entries as used by "├cf…┤".</summary>
    Public Const CfUsed0 As String = "0"
    Public Const CfLightGray As String = "13"
    Private Const WebSite As String = "https://www.BrideRex.com"

    Private ReadOnly Rand As New Random
    Private ReadOnly MeasureGraphics As Graphics = Graphics.FromImage(New Bitmap(1, 1))
    Private StatusButton As ToolStripSplitButton
    Private StatusMessage As ToolStripStatusLabel
    Private StatusProgress As ToolStripProgressBar
    Private StatusProgressLabel As ToolStripStatusLabel
    Private AdForm As Form
    Private ReadOnly SubitemImages As New Dictionary(Of ListViewItem.ListViewSubItem, Object)
#End Region

#Region "Start"
    ''' <summary>Sets modes and folders and the organization/season (ModInfo). Non-empty arguments override the saved start choice.</summary>
    Public Sub CommonStart(DevelopmentFlag As Boolean, Season As Integer, SeasonSub As String, Orgcode As String, Theme As String)
#If DEBUG Then
        DebugMode = True
#End If
        DevelopmentMode = DevelopmentFlag
        SystemProgramFilesDirectory = Path.GetDirectoryName(GetType(ModCommon).Assembly.Location) & "\ProgFiles"
        PathProgFilesCommonInstallFiles = SystemProgramFilesDirectory & "\Common Install Files"
        PathAppData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & ProgInfo.Id.ToString
        PathAppDataDownloads = PathAppData & "\Downloads"
        Directory.CreateDirectory(PathAppData)
        Directory.CreateDirectory(PathAppDataDownloads)
        ModInfoFromSettings(Season, SeasonSub, Orgcode, Theme)
        ' Debug and development starts let the user pick the text; FrmOrg saves the choice to the settings.
        If (DebugMode Or DevelopmentMode) And Not UseOrgForModes Then
            My.Forms.FrmOrg.ShowDialog()
            My.Forms.FrmOrg.Dispose()
            ModInfoFromSettings(Season, SeasonSub, Orgcode, Theme)
        End If
        If UseOrgForModes Then AdminMode = AdminModeFromOrg
        PathProgFiles = SystemProgramFilesDirectory & "\" & ModInfo.SeasonAndSub & " " & ModInfo.Orgcode
        Rsc.PathProgFilesInput = PathProgFiles & "\Input"
        Rsc.PathProgFilesOutput = PathProgFiles & "\Output"
        Rsc.PathProgFilesLogs = PathProgFiles & "\Logs"
    End Sub

    Private Sub ModInfoFromSettings(Season As Integer, SeasonSub As String, Orgcode As String, Theme As String)
        Dim SeasonAndSub As String = If(Season <> 0, Season.ToString & SeasonSub, My.Settings.StartSeasonAndSub)
        If SeasonAndSub = "" Then SeasonAndSub = "2026"
        If Orgcode = "" Then Orgcode = If(My.Settings.StartOrgcode = "", "BBT", My.Settings.StartOrgcode)
        ModInfo.SeasonAndSub = SeasonAndSub
        ModInfo.Season = CInt(Val(SeasonAndSub))
        ModInfo.SeasonSub = SeasonSubFromSeasonAndSub(SeasonAndSub)
        ModInfo.Orgcode = Orgcode
        ModInfo.Orgcodex = OrgcodeOrgcodex(Orgcode)
        ModInfo.Theme = If(Theme <> "", Theme, ThemeFromProjects(SeasonAndSub, Orgcode))
    End Sub

    ''' <summary>"2026fall" gives "fall", "2026" gives "".</summary>
    Public Function SeasonSubFromSeasonAndSub(SeasonAndSub As String) As String
        Return SeasonAndSub.TrimStart("0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c)
    End Function

    ''' <summary>First line of Input\Theme.txt in the season/organization folder, or "".</summary>
    Public Function ThemeFromProjects(SeasonAndSub As String, Orgcode As String) As String
        Dim Fi As New FileInfo(SystemProgramFilesDirectory & "\" & SeasonAndSub & " " & Orgcode & "\Input\Theme.txt")
        If Not Fi.Exists Then Return ""
        Dim Lines() As String = File.ReadAllLines(Fi.FullName)
        Return If(Lines.Length > 0, Lines(0).Trim, "")
    End Function

    Public Function ProgTitle() As String
        Return (ProgInfo.Id.ToString & " " & ModInfo.Orgcode).Trim
    End Function

    ''' <summary>File name carrying the organization code, e.g. "Sq" gives "SqBBT".</summary>
    Public Function FileWithOrgcode(Name As String) As String
        Return Name & ModInfo.Orgcode
    End Function

    Public Function ExtWithDot(Ext As EnumExt) As String
        Return "." & Ext.ToString
    End Function
#End Region

#Region "Organization"
    Public Function OrgcodeOrgcodex(Orgcode As String) As EnumOrgcodex
        Dim Result As EnumOrgcodex
        If [Enum].TryParse(Orgcode, True, Result) Then Return Result
        Return CType(0, EnumOrgcodex)
    End Function

    Public Function OrgcodexIn(ParamArray Orgcodexs() As EnumOrgcodex) As Boolean
        Return Array.IndexOf(Orgcodexs, ModInfo.Orgcodex) >= 0
    End Function

    Public Function OrgcodexNotIn(ParamArray Orgcodexs() As EnumOrgcodex) As Boolean
        Return Not OrgcodexIn(Orgcodexs)
    End Function

    ''' <summary>Display name from the code ("AG_Michigan" gives "AG Michigan"), optionally after the season.</summary>
    Public Function OrgcodexName(Orgcodex As EnumOrgcodex, WithSeason As Boolean) As String
        Dim Name As String = Orgcodex.ToString.Replace("_", " ")
        Return If(WithSeason, ModInfo.SeasonAndSub & " " & Name, Name)
    End Function

    ''' <summary>The organization's word for a thing.</summary>
    Public Function OrgcodexVerbiage(Verbiage As EnumVerbiage) As String
        Select Case Verbiage
            Case EnumVerbiage.BlockMonth
                Return If(OrgcodexIn(EnumOrgcodex.BBB, EnumOrgcodex.BBT), "Block", "Month")
            Case Else
                Return "Memory Verse"
        End Select
    End Function

    ''' <summary>Division used when none is chosen.</summary>
    Public ReadOnly Property OrgcodexDefaultDivision As EnumDivision
        Get
            Select Case ModInfo.Orgcodex
                Case EnumOrgcodex.AG : Return EnumDivision.AG_TBQ
                Case EnumOrgcodex.UPCJR : Return EnumDivision.UPCJR_Junior
                Case EnumOrgcodex.UPCSR : Return EnumDivision.UPCSR_Experienced
                Case Else : Return EnumDivision.None
            End Select
        End Get
    End Property

    Public Function OrgcodexColor(Orgcodex As EnumOrgcodex) As Color
        Dim Colors() As Color = {Color.SteelBlue, Color.SeaGreen, Color.Firebrick, Color.DarkOrange, Color.Purple, Color.Teal,
            Color.DarkGoldenrod, Color.SlateGray, Color.Crimson, Color.DarkCyan, Color.OliveDrab, Color.IndianRed}
        Return Colors(CInt(Orgcodex) Mod Colors.Length)
    End Function

    ''' <summary>Images keyed "season_orgcode" (a Cover.* file in the season/organization folder, else a blank in the
    ''' organization's colour; the current choice framed) and keyed "ORGCODE" (blank), for the latest Count seasons.</summary>
    Public Function CoverArtPopImagelist(Seasons As List(Of String), ImageSize As Size, Count As Integer, Il As ImageList, CurrentSeasonAndSub As String, CurrentOrgcode As String) As ImageList
        If Il Is Nothing Then Il = New ImageList With {.ImageSize = ImageSize, .ColorDepth = ColorDepth.Depth32Bit}
        Dim SeasonList As New List(Of String)(Seasons)
        SeasonList.Sort()
        If SeasonList.Count > Count Then SeasonList.RemoveRange(0, SeasonList.Count - Count)
        For Each Orgcodex As EnumOrgcodex In [Enum].GetValues(GetType(EnumOrgcodex))
            Il.Images.Add(Orgcodex.ToString, CoverBlank(ImageSize, ControlPaint.LightLight(OrgcodexColor(Orgcodex))))
            For Each Season In SeasonList
                Dim Img As Image = CoverBlank(ImageSize, OrgcodexColor(Orgcodex))
                Dim Dir As New DirectoryInfo(SystemProgramFilesDirectory & "\" & Season & " " & Orgcodex.ToString)
                Using G As Graphics = Graphics.FromImage(Img)
                    If Dir.Exists Then
                        For Each Fi In Dir.GetFiles("Cover.*")
                            Using Fs As FileStream = Fi.OpenRead, Cover As Image = Image.FromStream(Fs)
                                G.DrawImage(Cover, New Rectangle(Point.Empty, ImageSize))
                            End Using
                            Exit For
                        Next
                    End If
                    If Season = CurrentSeasonAndSub And Orgcodex.ToString = CurrentOrgcode Then G.DrawRectangle(New Pen(Color.Gold, 4), 2, 2, ImageSize.Width - 4, ImageSize.Height - 4)
                End Using
                Il.Images.Add(Season & "_" & Orgcodex.ToString.ToLower, Img)
            Next
        Next
        Return Il
    End Function

    Private Function CoverBlank(ImageSize As Size, Back As Color) As Image
        Dim Bmp As New Bitmap(ImageSize.Width, ImageSize.Height)
        Using G As Graphics = Graphics.FromImage(Bmp)
            G.Clear(Back)
        End Using
        Return Bmp
    End Function
#End Region

#Region "Main form"
    ''' <summary>Window title: program, season, organization, text driver and, while unvalidated, the demo marker.</summary>
    Public Function FrmGetTitleWithBible(ValCode As String, Validated As Boolean) As String
        Dim Title As String = ProgInfo.Id.ToString & " " & ModInfo.SeasonAndSub & " " & ModInfo.Orgcode
        Dim Driver As String = ModSt.FileDriver("", False)
        If Driver <> "" Then Title &= " – " & Driver
        If ValCode <> "" Then Title &= " [" & ValCode & "]"
        If DemoMode Or Not Validated Then Title &= " (DEMO)"
        Return Title
    End Function

    Public Sub UpdateAboutInfo(LabAbout As Label, LnkWeb As LinkLabel)
        LabAbout.Text = OrgcodexName(ModInfo.Orgcodex, True)
        LnkWeb.Text = WebSite.Replace("https://", "")
        ' Mono draws a right-aligned link only in a box of its own size: size it, keeping its right edge
        Dim Right As Integer = LnkWeb.Right
        LnkWeb.AutoSize = True
        LnkWeb.Left = Right - LnkWeb.Width
    End Sub

    ''' <summary>Shows the text driver on its button.</summary>
    Public Sub UpdateDriverImage(But As ButtonBase, Flag As Boolean)
        Dim Driver As String = ModSt.FileDriver("", Flag)
        But.Text = If(Driver = "", "Driver", Driver)
        But.Image = My.Resources.Device
    End Sub

    Public Sub HelpShow(Owner As Form)
        Dim Path As String = PathProgFilesCommonInstallFiles & "\" & ProgInfo.Id.ToString & " Help.html"
        If File.Exists(Path) Then
            ShellOpen(Path.Replace("\"c, IO.Path.DirectorySeparatorChar))
        Else
            MessageBox.Show(Owner, "Help file not found: " & Path, ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Public Sub HelpSupport()
        InternetBrowser("", "", EnumInternetPage.Support)
    End Sub

    ''' <summary>Opens Url, or the program's own page, in the system's browser; Args is added as the query.</summary>
    Public Sub InternetBrowser(Url As String, Args As String, Page As EnumInternetPage)
        If Url = "" Then Url = WebSite & If(Page = EnumInternetPage.Home, "", "/" & Page.ToString.ToLower)
        If Args <> "" Then Url &= "?" & Args
        ShellOpen(Url)
    End Sub

    ''' <summary>Opens a file or web address with the system's launcher; Mono's shell start cannot on Linux, so there xdg-open is started.</summary>
    Public Sub ShellOpen(Target As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then Process.Start("xdg-open", Quotes(Target)) Else Process.Start(Target)
    End Sub

    Public Sub InfoResources()
        If MessageBox.Show("More study resources for " & OrgcodexName(ModInfo.Orgcodex, True) & " are available from " & WebSite & "." & vbLf & vbLf &
                           "Open the page now?", ProgTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
            InternetBrowser("", "", EnumInternetPage.Shop)
        End If
    End Sub

    ''' <summary>Shows the announcements (the program's ad panel) in one small window, refreshed on each call.</summary>
    Public Sub AdShow()
        If AdForm Is Nothing OrElse AdForm.IsDisposed Then
            AdForm = New Form With {.Text = ProgTitle() & " Announcements", .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink,
                .FormBorderStyle = FormBorderStyle.FixedToolWindow, .StartPosition = FormStartPosition.CenterScreen, .ShowInTaskbar = False}
            AdForm.Controls.Add(New Announcements) ' it reads them when first shown
        Else
            DirectCast(AdForm.Controls(0), Announcements).UpdateAnnouncements("", ProgInfo.Id.ToString, ModInfo.Orgcode)
        End If
        AdForm.Show()
        AdForm.BringToFront()
    End Sub

    Public Function XmlGetDoc(PathOrUrl As String) As XmlDocument
        Try
            Dim Doc As New XmlDocument
            Doc.Load(PathOrUrl)
            Return Doc
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function HtmlTag(Tag As String, Attributes() As String) As String
        Dim Result As String = "<" & Tag
        For I As Integer = 0 To Attributes.Length - 2 Step 2
            Result &= " " & Attributes(I) & "=" & Quotes(Attributes(I + 1))
        Next
        Return Result & ">"
    End Function
#End Region

#Region "Status bar"
    Public Sub StatusBarInit(SplitButton As ToolStripSplitButton, MessageLabel As ToolStripStatusLabel, ProgressBar As ToolStripProgressBar, ProgressLabel As ToolStripStatusLabel)
        StatusButton = SplitButton
        StatusMessage = MessageLabel
        StatusProgress = ProgressBar
        StatusProgressLabel = ProgressLabel
        UpdateMessage(True, 0)
        UpdateProgress(True, 0, 0)
    End Sub

    ''' <summary>Shows a message; a number is a message code (0 clears the message).</summary>
    Public Sub UpdateMessage(ShowFlag As Boolean, Message As String, Optional Append As Boolean = False)
        If Not ShowFlag OrElse StatusMessage Is Nothing Then Exit Sub
        If IsNumeric(Message) Then Message = If(Val(Message) = 0, "", "Please wait...")
        StatusMessage.Text = If(Append And StatusMessage.Text <> "", StatusMessage.Text & " " & Message, Message)
        StatusButton.ToolTipText = StatusMessage.Text
        StatusMessage.GetCurrentParent()?.Refresh()
    End Sub

    ''' <summary>Shows Value of Max in the progress bar (with Text, or "Value of Max"); Max 0 hides it.</summary>
    Public Sub UpdateProgress(ShowFlag As Boolean, Value As Integer, Max As Integer, Optional Text As String = "")
        If Not ShowFlag OrElse StatusProgress Is Nothing Then Exit Sub
        Dim Percent As Integer = If(Max > 0, CInt(100L * Math.Min(Math.Max(Value, 0), Max) \ Max), -1)
        Dim Label As String = If(Max <= 0, "", If(Text <> "", Text, Value.ToString & " of " & Max.ToString))
        If Percent = StatusProgress.Value And Label = StatusProgressLabel.Text And StatusProgress.Available = (Max > 0) Then Exit Sub
        StatusProgress.Visible = Max > 0 ' (Mono's Available would leave the bar drawn)
        StatusProgress.Maximum = 100
        StatusProgress.Value = Math.Max(Percent, 0)
        StatusProgressLabel.Text = Label
        StatusProgress.GetCurrentParent()?.Refresh()
    End Sub

    Public Sub UpdateCursor(ShowFlag As Boolean, NewCursor As Cursor)
        If Not ShowFlag Then Exit Sub
        Application.UseWaitCursor = NewCursor Is Cursors.WaitCursor
        Cursor.Current = NewCursor
    End Sub
#End Region

#Region "Measure and draw"
    Public Function MeasureTextWidth(G As Graphics, Text As String, Font As Font) As Single
        Return G.MeasureString(If(Text, ""), Font).Width
    End Function

    Public Function MeasureTextHeight(G As Graphics, Text As String, Font As Font) As Single
        Return G.MeasureString(If(Text, ""), Font).Height
    End Function

    Public Function MeasureWidth(Text As String, Font As Font) As Single
        Return MeasureTextWidth(MeasureGraphics, Text, Font)
    End Function

    Public Function MeasureHeight(Text As String, Font As Font) As Single
        Return MeasureTextHeight(MeasureGraphics, Text, Font)
    End Function

    Public Function FontSet(FontName As String, Size As Single, Bold As Boolean, Italic As Boolean, Underline As Boolean) As Font
        Dim Style As FontStyle = If(Bold, FontStyle.Bold, FontStyle.Regular) Or If(Italic, FontStyle.Italic, FontStyle.Regular) Or If(Underline, FontStyle.Underline, FontStyle.Regular)
        Return New Font(FontName, Size, Style)
    End Function

    ''' <summary>Rounds a font size to the nearest half point.</summary>
    Public Function FontsizeRound(Size As Single) As Single
        Return CSng(Math.Round(Size * 2) / 2)
    End Function

    ''' <summary>Draws a rounded white frame with a grey shadow over the whole Width x Height.</summary>
    Public Sub DrawRoundedRectangle(G As Graphics, Width As Integer, Height As Integer, Border As Integer, Rounded As Integer)
        Dim Radius As Integer = Math.Max(Rounded * 2, 1)
        Dim Shift As Integer = Rounded
        Using Shadow As GraphicsPath = RoundedPath(New Rectangle(Shift, Shift, Width - 1 - Shift, Height - 1 - Shift), Radius),
              Frame As GraphicsPath = RoundedPath(New Rectangle(0, 0, Width - 1 - Shift, Height - 1 - Shift), Radius)
            G.FillPath(Brushes.Silver, Shadow)
            G.FillPath(Brushes.White, Frame)
            G.DrawPath(New Pen(Color.Gray, Math.Max(Border, 1)), Frame)
        End Using
    End Sub

    ''' <summary>R with its corners rounded by arcs of Diameter; a plain rectangle for 0.</summary>
    Friend Function RoundedPath(R As RectangleF, Diameter As Single) As GraphicsPath
        Dim Path As New GraphicsPath
        If Diameter <= 0 Then
            Path.AddRectangle(R)
            Return Path
        End If
        Path.AddArc(R.X, R.Y, Diameter, Diameter, 180, 90)
        Path.AddArc(R.Right - Diameter, R.Y, Diameter, Diameter, 270, 90)
        Path.AddArc(R.Right - Diameter, R.Bottom - Diameter, Diameter, Diameter, 0, 90)
        Path.AddArc(R.X, R.Bottom - Diameter, Diameter, Diameter, 90, 90)
        Path.CloseFigure()
        Return Path
    End Function
#End Region

#Region "Printing"
    ''' <summary>A change of Value (e.g. chapter) after the first item on the page ends the page there: the next page starts at Index.</summary>
    Public Function ControlBreak(Value As Integer, Index As Integer, ByRef IStart As Integer, ByRef Previous As Integer, e As PrintPageEventArgs) As Boolean
        If Index = IStart Then
            Previous = Value
            Return False
        End If
        If Value = Previous Then Return False
        Previous = Value
        IStart = Index
        e.HasMorePages = True
        Return True
    End Function

    ''' <summary>In demo mode, pages after the first PagesFree carry a SAMPLE watermark.</summary>
    Public Sub SampleCheck(e As PrintPageEventArgs, PageCount As Integer, Optional PagesFree As Integer = 1)
        If Not DemoMode OrElse PageCount <= PagesFree Then Exit Sub
        Dim State As Drawing2D.GraphicsState = e.Graphics.Save()
        Using Font As New Font("Arial", 96, FontStyle.Bold), Brush As New SolidBrush(Color.FromArgb(60, Color.Gray))
            Dim Size As SizeF = e.Graphics.MeasureString("SAMPLE", Font)
            e.Graphics.TranslateTransform(e.PageBounds.Width / 2.0F, e.PageBounds.Height / 2.0F)
            e.Graphics.RotateTransform(-45)
            e.Graphics.DrawString("SAMPLE", Font, Brush, -Size.Width / 2, -Size.Height / 2)
        End Using
        e.Graphics.Restore(State)
    End Sub
#End Region

#Region "Numbers and random"
    Public Function IsEven(Value As Integer) As Boolean
        Return Value Mod 2 = 0
    End Function

    Public Function IsOdd(Value As Integer) As Boolean
        Return Value Mod 2 <> 0
    End Function

    ''' <summary>The next free index of an array (its length; 0 for Nothing).</summary>
    Public Function ArrayMax(Values As Array) As Integer
        Return If(Values Is Nothing, 0, Values.Length)
    End Function

    ''' <summary>Array 0..UpperBound filled with Value; Value -99 fills each element with its index.</summary>
    Public Function IntegerInit(UpperBound As Integer, Value As Integer) As Integer()
        Dim Result(UpperBound) As Integer
        For I As Integer = 0 To UpperBound
            Result(I) = If(Value = -99, I, Value)
        Next
        Return Result
    End Function

    ''' <summary>Array 0..UpperBound of random keys (for shuffling with Array.Sort).</summary>
    Public Function IntegerRandom(UpperBound As Integer) As Integer()
        Dim Result(UpperBound) As Integer
        For I As Integer = 0 To UpperBound
            Result(I) = Rand.Next()
        Next
        Return Result
    End Function

    ''' <summary>Random integer Low..High inclusive; High below Low gives any non-negative integer.</summary>
    Public Function RandomGet(Low As Integer, High As Integer) As Integer
        Return If(High < Low, Rand.Next(), Rand.Next(Low, High + 1))
    End Function

    ''' <summary>Random index Low..High not yet flagged in Used, then flagged; NoneLeft when all are used.</summary>
    Public Function RandomGetUsed(Low As Integer, High As Integer, Used() As Boolean, Optional NoneLeft As Integer = -1) As Integer
        Dim Free As New List(Of Integer)
        For I As Integer = Low To High
            If Not Used(I) Then Free.Add(I)
        Next
        If Free.Count = 0 Then Return NoneLeft
        Dim Pick As Integer = Free(Rand.Next(Free.Count))
        Used(Pick) = True
        Return Pick
    End Function
#End Region

#Region "Strings"
    ''' <summary>Text before Delim (the whole text when Delim is absent); Truncated gets the cut text, or "" when nothing was cut.</summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function Truncate(Text As String, Delim As String, Optional ByRef Truncated As String = "") As String
        Dim Pos As Integer = Text.IndexOf(Delim)
        Truncated = If(Pos < 0, "", Text.Substring(0, Pos))
        Return If(Pos < 0, Text, Truncated)
    End Function

    Public Function Quotes(Text As String) As String
        Return Chr(34) & Text & Chr(34)
    End Function

    Public Function Brackets(Text As String) As String
        Return "[" & Text & "]"
    End Function

    ''' <summary>Removes the parts enclosed by the two characters of Pair (from StartIndex, at most MaxCount parts, -1 all);
    ''' Extract gets the removed parts with their brackets. KeepText removes only the bracket characters.</summary>
    Public Function BracketsDelete(Pair As String, Text As String, ByRef Extract As String, Optional StartIndex As Integer = 0, Optional MaxCount As Integer = -1, Optional KeepText As Boolean = False) As String
        Extract = ""
        Dim Count As Integer = 0
        Dim Pos As Integer = If(Text Is Nothing, -1, Text.IndexOf(Pair(0), Math.Min(StartIndex, Text.Length)))
        Do While Pos >= 0 And (MaxCount < 0 Or Count < MaxCount)
            Dim PosEnd As Integer = Text.IndexOf(Pair(1), Pos + 1)
            If PosEnd < 0 Then Exit Do
            Dim Part As String = Text.Substring(Pos, PosEnd - Pos + 1)
            Extract &= Part
            Dim Kept As String = If(KeepText, Part.Substring(1, Part.Length - 2), "")
            Text = Text.Remove(Pos, Part.Length).Insert(Pos, Kept)
            Count += 1
            Pos = Text.IndexOf(Pair(0), Pos + Kept.Length)
        Loop
        Return Text
    End Function

    Public Function IndexOfCount(Text As String, Find As String) As Integer
        If String.IsNullOrEmpty(Text) Or String.IsNullOrEmpty(Find) Then Return 0
        Dim Count As Integer = 0
        Dim Pos As Integer = Text.IndexOf(Find)
        Do While Pos >= 0
            Count += 1
            Pos = Text.IndexOf(Find, Pos + Find.Length)
        Loop
        Return Count
    End Function

    ''' <summary>Adds Delim to a non-empty Text, so the next item can be appended.</summary>
    Public Sub StringAddDelim(ByRef Text As String, Delim As String)
        If Text <> "" Then Text &= Delim
    End Sub

    ''' <summary>Every piece of Text between StartTag and EndTag.</summary>
    Public Function StringGetSub(Text As String, StartTag As String, EndTag As String) As List(Of String)
        Dim Result As New List(Of String)
        Dim Pos As Integer = Text.IndexOf(StartTag)
        Do While Pos >= 0
            Dim PosEnd As Integer = Text.IndexOf(EndTag, Pos + StartTag.Length)
            If PosEnd < 0 Then Exit Do
            Result.Add(Text.Substring(Pos + StartTag.Length, PosEnd - Pos - StartTag.Length))
            Pos = Text.IndexOf(StartTag, PosEnd + EndTag.Length)
        Loop
        Return Result
    End Function

    Public Function StringWordCount(Text As String) As Integer
        Return ParseGeneric(Text).Length - 1
    End Function

    Public Function StringCreate(Text As String, Count As Integer) As String
        Return String.Concat(Enumerable.Repeat(Text, Count))
    End Function

    ''' <summary>Replaces until no Find is left (",,," with "," gives ",").</summary>
    Public Function StringReplaceAll(Text As String, Find As String, Replacement As String) As String
        Do While Text.Contains(Find) And Not Replacement.Contains(Find)
            Text = Text.Replace(Find, Replacement)
        Loop
        Return Text
    End Function

    Public Function StringCase(Text As String, Style As EnumCase) As String
        Select Case Style
            Case EnumCase.Lower : Return Text.ToLower
            Case EnumCase.Upper : Return Text.ToUpper
            Case Else : Return Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase(Text.ToLower)
        End Select
    End Function

    ''' <summary>Replaces Length characters at the 0-based Start with Replacement.</summary>
    Public Function MidEquals(Text As String, Start As Integer, Length As Integer, Replacement As String) As String
        Return Text.Substring(0, Start) & Replacement & Text.Substring(Math.Min(Start + Length, Text.Length))
    End Function

    Public Function IsCommonWord(Word As String) As Boolean
        Dim Commons() As String = {"A", "AN", "AND", "ARE", "AS", "AT", "BE", "BUT", "BY", "FOR", "FROM", "HAD", "HAS", "HAVE", "HE", "HER", "HIM",
            "HIS", "I", "IN", "IS", "IT", "ITS", "ME", "MY", "NOT", "OF", "ON", "OR", "SHE", "SO", "THAT", "THE", "THEM", "THEN", "THEY", "THIS",
            "TO", "UP", "US", "WAS", "WE", "WERE", "WHO", "WITH", "YE", "YOU", "YOUR"}
        Return Array.IndexOf(Commons, Word.Trim.ToUpper) >= 0
    End Function

    ''' <summary>Words of Text (element 0 unused, words from 1). A word is letters, digits, inner ' and - and WordChars;
    ''' markup "├…┤" and "»…«" counts as separator. Separators up to the last space go to Aft, the rest to the next Bef.
    ''' WordMax limits the words (0 all); CommonFlag marks common words.</summary>
    Public Function ParseGeneric(Text As String, Optional WordMax As Integer = 0, Optional CommonFlag As Boolean = False, Optional WordChars As String = "") As StructParse()
        Dim Result As New List(Of StructParse) From {New StructParse With {.Word = "", .Bef = "", .Aft = ""}}
        Text = If(Text, "")
        Dim Pos As Integer = 0
        Dim Sep As String = ""
        Do While Pos < Text.Length
            Dim C As Char = Text(Pos)
            Dim Close As Integer = If(C = "├"c, Text.IndexOf("┤"c, Pos), If(C = "»"c, Text.IndexOf("«"c, Pos), -1))
            If Close > 0 Then
                Sep &= Text.Substring(Pos, Close - Pos + 1) : Pos = Close + 1
            ElseIf Not (Char.IsLetterOrDigit(C) Or WordChars.Contains(C)) Or (WordMax > 0 And Result.Count > WordMax) Then
                Sep &= C : Pos += 1
            Else
                Dim PosEnd As Integer = Pos
                Do While PosEnd < Text.Length AndAlso (Char.IsLetterOrDigit(Text(PosEnd)) Or WordChars.Contains(Text(PosEnd)) Or
                    ("'’-".Contains(Text(PosEnd)) And PosEnd + 1 < Text.Length AndAlso Char.IsLetter(Text(PosEnd + 1))))
                    PosEnd += 1
                Loop
                Dim Cut As Integer = If(Result.Count = 1, 0, Sep.LastIndexOfAny({" "c, ControlChars.Tab, ControlChars.Lf, ControlChars.Cr}) + 1)
                Dim Prev As StructParse = Result(Result.Count - 1)
                Prev.Aft &= Sep.Substring(0, Cut)
                Result(Result.Count - 1) = Prev
                Dim Word As String = Text.Substring(Pos, PosEnd - Pos)
                Result.Add(New StructParse With {.Word = Word, .Bef = Sep.Substring(Cut), .Aft = "", .Common = CommonFlag AndAlso IsCommonWord(Word)})
                Sep = ""
                Pos = PosEnd
            End If
        Loop
        Dim Last As StructParse = Result(Result.Count - 1)
        Last.Aft &= Sep
        Result(Result.Count - 1) = Last
        Return Result.ToArray
    End Function

    ''' <summary>Joins words From..To (-1 all) back into text. InnerOnly leaves out the Bef of the first and the Aft of
    ''' the last word; WordsOnly joins the bare words with single spaces.</summary>
    Public Function ParsesJoin(Parses() As StructParse, WordFrom As Integer, WordTo As Integer, InnerOnly As Boolean, WordsOnly As Boolean) As String
        Dim Ubound As Integer = Parses.GetUpperBound(0)
        If WordFrom < 1 Then WordFrom = 1
        If WordTo < 0 Or WordTo > Ubound Then WordTo = Ubound
        Dim Result As String = ""
        For I As Integer = WordFrom To WordTo
            If WordsOnly Then
                Result &= If(I > WordFrom, " ", "") & Parses(I).Word
            Else
                Result &= If(InnerOnly And I = WordFrom, "", Parses(I).Bef) & Parses(I).Word & If(InnerOnly And I = WordTo, "", Parses(I).Aft)
            End If
        Next
        Return Result
    End Function
#End Region

#Region "Files"
    ''' <summary>Rows of a CSV file (quoted fields allowed; blank lines give one empty field); none when the file is missing.</summary>
    Public Function FileReadCSV(Path As String, SkipHeader As Boolean) As List(Of String())
        Dim Rows As New List(Of String())
        If Not File.Exists(Path) Then Return Rows
        For Each Line In File.ReadAllLines(Path)
            Dim Fields As New List(Of String)
            Dim Field As New Text.StringBuilder
            Dim InQuotes As Boolean = False
            For I As Integer = 0 To Line.Length - 1
                Dim C As Char = Line(I)
                If C = """"c And InQuotes And I + 1 < Line.Length AndAlso Line(I + 1) = """"c Then
                    Field.Append(C) : I += 1
                ElseIf C = """"c Then
                    InQuotes = Not InQuotes
                ElseIf C = ","c And Not InQuotes Then
                    Fields.Add(Field.ToString) : Field.Clear()
                Else
                    Field.Append(C)
                End If
            Next
            Fields.Add(Field.ToString)
            Rows.Add(Fields.ToArray)
        Next
        If SkipHeader And Rows.Count > 0 Then Rows.RemoveAt(0)
        Return Rows
    End Function

    Public Sub FileWriteAllText(Path As String, Text As String, CreateFolder As Boolean)
        If CreateFolder Then Directory.CreateDirectory(IO.Path.GetDirectoryName(Path))
        File.WriteAllText(Path, Text)
    End Sub
#End Region

#Region "Controls"
    Public Sub TxtSelect(Txt As TextBoxBase)
        Txt.SelectAll()
    End Sub

    Public Function ImageListGetImage(Il As ImageList, Key As String) As Image
        If Il Is Nothing OrElse Not Il.Images.ContainsKey(Key) Then Return Nothing
        Return Il.Images(Key)
    End Function

    Public Function ImageListGetIndex(Il As ImageList, Key As String) As Integer
        Return If(Il Is Nothing, -1, Il.Images.IndexOfKey(Key))
    End Function

    ''' <summary>Checking an item with Shift held also checks the items back to the previous checked one.</summary>
    Public Sub ClbCheckbox(e As ItemCheckEventArgs, Clb As CheckedListBox, Index As Integer)
        e.NewValue = CheckState.Checked
        If (Control.ModifierKeys And Keys.Shift) <> Keys.Shift Then Exit Sub
        Dim I As Integer = Index - 1
        Do While I >= 0 AndAlso Not Clb.GetItemChecked(I)
            I -= 1
        Loop
        If I < 0 Then Exit Sub
        For J As Integer = I + 1 To Index - 1
            Clb.SetItemChecked(J, True)
        Next
    End Sub

    ''' <summary>Adds a column. ImageColumn cells show the image set with LsvSubitem (the list is then owner drawn).</summary>
    Public Sub LsvColAdd(Lsv As ListView, Name As String, Text As String, Width As Integer, Align As HorizontalAlignment, Tag As String, ImageColumn As Boolean)
        Dim Col As ColumnHeader = Lsv.Columns.Add(Name, Text, Width, Align, "")
        Col.Tag = Tag
        If ImageColumn And Not Lsv.OwnerDraw Then
            Lsv.OwnerDraw = True
            AddHandler Lsv.DrawColumnHeader, Sub(s, ev) ev.DrawDefault = True
            AddHandler Lsv.DrawSubItem, AddressOf LsvDrawSubItem
        End If
    End Sub

    Private Sub LsvDrawSubItem(sender As Object, e As DrawListViewSubItemEventArgs)
        Dim Il As ImageList = DirectCast(sender, ListView).SmallImageList
        Dim Img As Object = Nothing
        If e.ColumnIndex = 0 OrElse Il Is Nothing OrElse Not SubitemImages.TryGetValue(e.SubItem, Img) Then
            e.DrawDefault = True
            Exit Sub
        End If
        e.DrawBackground()
        Dim Image As Image = If(TypeOf Img Is String, ImageListGetImage(Il, CStr(Img)), If(CInt(Img) >= 0 And CInt(Img) < Il.Images.Count, Il.Images(CInt(Img)), Nothing))
        If Image IsNot Nothing Then e.Graphics.DrawImage(Image, e.Bounds.X + (e.Bounds.Width - Image.Width) \ 2, e.Bounds.Y)
    End Sub

    ''' <summary>Sets the column's width; Fill makes it take the room the other columns leave, else it fits its contents.</summary>
    Public Sub LsvColWidth(Lsv As ListView, Column As Integer, Fill As Boolean)
        If Lsv.Columns.Count <= Column Then Exit Sub
        If Not Fill Then
            Lsv.Columns(Column).Width = -2
            Exit Sub
        End If
        Dim Others As Integer = 0
        For Each Col As ColumnHeader In Lsv.Columns
            If Col.Index <> Column Then Others += Col.Width
        Next
        Lsv.Columns(Column).Width = Math.Max(Lsv.ClientSize.Width - Others, 20)
    End Sub

    ''' <summary>Adds an item with one named sub-item per column.</summary>
    Public Function LsvItemAdd(Lsv As ListView, Checked As Boolean, Text As String) As ListViewItem
        Dim Lvi As New ListViewItem(Text)
        For Each Col As ColumnHeader In Lsv.Columns
            If Col.Index = 0 Then Lvi.SubItems(0).Name = Col.Name Else Lvi.SubItems.Add(New ListViewItem.ListViewSubItem(Lvi, "") With {.Name = Col.Name})
        Next
        Lvi.Checked = Checked
        Return Lsv.Items.Add(Lvi)
    End Function

    ''' <summary>Sets the text and image (key; "" none) of the sub-item of the named column.</summary>
    Public Sub LsvSubitem(Lvi As ListViewItem, Column As String, Text As String, ImageKey As String)
        Dim Subitem As ListViewItem.ListViewSubItem = Lvi.SubItems(Column)
        If Subitem Is Nothing Then Subitem = Lvi.SubItems.Add(New ListViewItem.ListViewSubItem(Lvi, "") With {.Name = Column})
        LsvSubitemSet(Lvi, Lvi.SubItems.IndexOf(Subitem), Text, ImageKey, ImageKey <> "")
    End Sub

    ''' <summary>Sets the text and image (index; -1 none) of the sub-item at Column.</summary>
    Public Sub LsvSubitem(Lvi As ListViewItem, Column As Integer, Text As String, ImageIndex As Integer)
        Do While Lvi.SubItems.Count <= Column
            Lvi.SubItems.Add("")
        Loop
        LsvSubitemSet(Lvi, Column, Text, ImageIndex, ImageIndex >= 0)
    End Sub

    Private Sub LsvSubitemSet(Lvi As ListViewItem, Column As Integer, Text As String, Image As Object, HasImage As Boolean)
        Lvi.SubItems(Column).Text = Text
        If Column = 0 Then
            If TypeOf Image Is String Then Lvi.ImageKey = CStr(Image) Else Lvi.ImageIndex = CInt(Image)
        ElseIf HasImage Then
            SubitemImages(Lvi.SubItems(Column)) = Image
        Else
            SubitemImages.Remove(Lvi.SubItems(Column))
        End If
    End Sub

    ''' <summary>Checks the item at Index, or every item for -1.</summary>
    Public Sub LsvCheck(Lsv As ListView, Index As Integer)
        For Each Item As ListViewItem In Lsv.Items
            If Index = -1 Or Item.Index = Index Then Item.Checked = True
        Next
    End Sub

    ''' <summary>Unchecks every item except the one at Index.</summary>
    Public Sub LsvCheckboxClear(Lsv As ListView, Index As Integer)
        For Each Item As ListViewItem In Lsv.CheckedItems.Cast(Of ListViewItem).ToList
            If Item.Index <> Index Then Item.Checked = False
        Next
    End Sub
#End Region

End Module
