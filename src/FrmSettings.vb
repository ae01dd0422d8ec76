''' <summary>
''' File > Options and the driver button: the colour and font settings, the user's own settings
''' and the text driver, each shown when its Public flag says so. OK saves them.
''' </summary>
Public Class FrmSettings
    Inherits Form

    ''' <summary>
    ''' PublicColors, PublicFonts and PublicMyStuff each decide in Load whether their tab is built
    ''' and in ButOk_Click whether their values are written back, so set them before the form is
    ''' shown.
    ''' </summary>
    Public PublicColors As Boolean
    Public PublicFonts As Boolean
    Public PublicMyStuff As Boolean
    ''' <summary>The driver may be changed; without it (and no other flag) the driver is only shown.</summary>
    Public PublicDriver As Boolean

    ''' <summary>
    ''' Tabs starts empty; Load adds pages in the order Colors, Fonts, My Stuff, Driver, so the
    ''' Driver page also appears when no other flag added a page.
    ''' </summary>
    Private Tabs As New TabControl With {.Dock = DockStyle.Fill}
    ''' <summary>
    ''' The SelectedIndex of LstColors, and of LstFonts, indexes the Colors and Fonts arrays, which
    ''' Load fills in the same order as the list items.
    ''' </summary>
    Private WithEvents LstColors As New ListBox With {.Location = New Point(8, 8), .Size = New Size(240, 250)}
    Private PanColor As New Panel With {.Location = New Point(260, 8), .Size = New Size(90, 40), .BorderStyle = BorderStyle.FixedSingle}
    Private WithEvents ButColor As New Button With {.Text = "Change...", .Location = New Point(260, 56), .Size = New Size(90, 27)}
    Private WithEvents LstFonts As New ListBox With {.Location = New Point(8, 8), .Size = New Size(240, 250)}
    Private LabFont As New Label With {.Location = New Point(260, 8), .Size = New Size(180, 80), .Text = "AaBbYyZz"}
    Private WithEvents ButFont As New Button With {.Text = "Change...", .Location = New Point(260, 96), .Size = New Size(90, 27)}
    Private ChkMyStuff As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
    Private LstDriver As New ListBox With {.Dock = DockStyle.Fill}
    Private WithEvents ButOk As New Button With {.Text = "OK", .Size = New Size(75, 27)}
    ''' <summary>
    ''' ButCancel's DialogResult closes the form without touching any setting; ButOk has none, so
    ''' ButOk_Click sets OK itself after saving.
    ''' </summary>
    Private ButCancel As New Button With {.Text = "Cancel", .Size = New Size(75, 27), .DialogResult = DialogResult.Cancel}
    ' The values being edited; they replace the settings on OK
    Private Colors() As Color
    Private Fonts() As Font

    Public Sub New()
        Text = "Options"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(470, 340)
        Dim PanBottom As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 40, .FlowDirection = FlowDirection.RightToLeft}
        ' With RightToLeft flow the first control added sits at the right edge: Cancel rightmost,
        ' OK to its left.
        PanBottom.Controls.AddRange(New Control() {ButCancel, ButOk})
        ' Tabs comes first in the collection, so it is docked last and fills only the room
        ' PanBottom leaves.
        Controls.AddRange(New Control() {Tabs, PanBottom})
        AcceptButton = ButOk
        CancelButton = ButCancel
    End Sub

    Private Sub TabAdd(Title As String, ParamArray Items() As Control)
        Dim Page As New TabPage(Title)
        Page.Controls.AddRange(Items)
        Tabs.TabPages.Add(Page)
    End Sub

    Private Sub FrmSettings_Load(sender As Object, e As EventArgs) Handles Me.Load
        If PublicColors Then
            ' Column 1 of SettingsColors indexes the settings and row 0 holds them; an upper bound
            ' of 5 gives six slots.
            ReDim Colors(SettingsColors.GetUpperBound(1))
            For Index As Integer = 0 To Colors.Length - 1
                ' Edits go into Colors, and ButOk_Click copies them back, so Cancel leaves
                ' SettingsColors unchanged.
                Colors(Index) = SettingsColors(0, Index).Color
                LstColors.Items.Add(SettingsColors(0, Index).Name)
            Next
            TabAdd("Colors", LstColors, PanColor, ButColor)
            ' Setting the index raises SelectedIndexChanged, which shows the first colour in
            ' PanColor.
            LstColors.SelectedIndex = 0
        End If
        If PublicFonts Then
            ReDim Fonts(SettingsFonts.GetUpperBound(1))
            For Index As Integer = 0 To Fonts.Length - 1
                Fonts(Index) = SettingsFonts(0, Index).Font
                LstFonts.Items.Add(SettingsFonts(0, Index).Name)
            Next
            TabAdd("Fonts", LstFonts, LabFont, ButFont)
            LstFonts.SelectedIndex = 0
        End If
        If PublicMyStuff Then
            For Index As Integer = 0 To SettingsLocal.GetUpperBound(1)
                ' Items follow SettingsLocal order, so item index equals setting index when
                ' ButOk_Click reads the checks back.
                ChkMyStuff.Items.Add(SettingsLocal(0, Index).Name, SettingsLocal(0, Index).Bool)
            Next
            TabAdd("My Stuff", ChkMyStuff)
        End If
        ' The driver page shows when the driver may change, or read-only when no other page was
        ' added, so the dialog never opens empty.
        If PublicDriver OrElse Tabs.TabPages.Count = 0 Then
            ' The text, and for an organization with divisions each division's text (the text and the division's name)
            Dim Driver As String = ModSt.FileDriver("", False)
            Dim Division As EnumDivision = DivisionFromString(Driver)
            ' Base is the driver text without its division's description: a driver "Text D", where
            ' D is its division's DivisionDescrip, gives "Text"; with no division it is the whole
            ' driver.
            Dim Base As String = If(Division = EnumDivision.None, Driver, Driver.Replace(" " & DivisionDescrip(Division), ""))
            LstDriver.Items.Add(Base)
            For Each D As EnumDivision In [Enum].GetValues(GetType(EnumDivision))
                ' Only divisions whose names start with the current Orgcode and "_" are offered,
                ' so for "UPCSR" the three UPCSR_ values; None never matches.
                If D.ToString.StartsWith(ModInfo.Orgcode & "_") Then LstDriver.Items.Add(Base & " " & DivisionDescrip(D))
            Next
            ' Selects by text, so the current driver is selected only when it equals Base or one
            ' of the names built above.
            LstDriver.SelectedItem = Driver
            ' Disabled rather than hidden; ButOk_Click then leaves the driver as it is.
            LstDriver.Enabled = PublicDriver
            TabAdd("Driver", LstDriver)
        End If
    End Sub

    Private Sub LstColors_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstColors.SelectedIndexChanged
        If LstColors.SelectedIndex >= 0 Then PanColor.BackColor = Colors(LstColors.SelectedIndex)
    End Sub

    Private Sub ButColor_Click(sender As Object, e As EventArgs) Handles ButColor.Click
        If LstColors.SelectedIndex < 0 Then Return
        ' FullOpen shows the custom colour section straight away.
        Using Dlg As New ColorDialog With {.Color = Colors(LstColors.SelectedIndex), .FullOpen = True}
            If Dlg.ShowDialog(Me) = DialogResult.OK Then
                ' Only the edit array and the preview change here; the setting itself changes on
                ' OK.
                Colors(LstColors.SelectedIndex) = Dlg.Color
                PanColor.BackColor = Dlg.Color
            End If
        End Using
    End Sub

    Private Sub LstFonts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstFonts.SelectedIndexChanged
        If LstFonts.SelectedIndex >= 0 Then LabFont.Font = Fonts(LstFonts.SelectedIndex)
    End Sub

    Private Sub ButFont_Click(sender As Object, e As EventArgs) Handles ButFont.Click
        If LstFonts.SelectedIndex < 0 Then Return
        Using Dlg As New FontDialog With {.Font = Fonts(LstFonts.SelectedIndex)}
            If Dlg.ShowDialog(Me) = DialogResult.OK Then
                ' Same as for colours: LabFont previews the font, and SettingsFonts changes only
                ' on OK.
                Fonts(LstFonts.SelectedIndex) = Dlg.Font
                LabFont.Font = Dlg.Font
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Copies the edit arrays back, saves the display settings, then the local settings, then the
    ''' driver, and finally sets OK, which closes the modal form.
    ''' </summary>
    Private Sub ButOk_Click(sender As Object, e As EventArgs) Handles ButOk.Click
        If PublicColors Then
            For Index As Integer = 0 To Colors.Length - 1
                SettingsColors(0, Index).Color = Colors(Index)
            Next
        End If
        If PublicFonts Then
            For Index As Integer = 0 To Fonts.Length - 1
                SettingsFonts(0, Index).Font = Fonts(Index)
            Next
        End If
        ' A single SettingsDisplaySave covers both colours and fonts.
        If PublicColors OrElse PublicFonts Then SettingsDisplaySave()
        If PublicMyStuff Then
            For Index As Integer = 0 To SettingsLocal.GetUpperBound(1)
                SettingsLocal(0, Index).Bool = ChkMyStuff.GetItemChecked(Index)
            Next
            SettingsSave(0, SettingsLocalFile, SettingsLocal)
        End If
        ' Passes the chosen text with True, where Load called FileDriver with "" and False to get
        ' the current driver.
        If PublicDriver Then ModSt.FileDriver(CStr(LstDriver.SelectedItem), True)
        DialogResult = DialogResult.OK
    End Sub
End Class
