' Small stand-in for the DevComponents.DotNetBar library, written for NorvoVex from the program's
' call sites: only the members the program calls, built on Windows Forms. The main form, its menu
' shell and tiles.
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports DevComponents.DotNetBar.Controls

Namespace DevComponents.DotNetBar.Metro

    ''' <summary>Tile colours, each named after the System.Drawing colour it shows.</summary>
    Public Enum eMetroTileColor
        SteelBlue
        SeaGreen
        DarkOrange
        Crimson
        MediumPurple
        Teal
        OliveDrab
        RoyalBlue
        Chocolate
        DarkCyan
        IndianRed
        SlateBlue
        DarkGoldenrod
        CadetBlue
        Firebrick
        ForestGreen
        DarkSlateGray
        Orchid
        Peru
        DodgerBlue
        MediumVioletRed
        DarkSeaGreen
    End Enum

    Public Structure Thickness
        Public Left, Top, Right, Bottom As Double

        Public Sub New(Left As Double, Top As Double, Right As Double, Bottom As Double)
            Me.Left = Left : Me.Top = Top : Me.Right = Right : Me.Bottom = Bottom
        End Sub
    End Structure

    ''' <summary>A form that can lay a panel over its whole client area (ShowModalPanel) and take it away again.</summary>
    Public Class MetroAppForm
        Inherits Form
        Public Property BorderThickness As Thickness

        Public Property Sizable As Boolean
            Get
                Return FormBorderStyle = FormBorderStyle.Sizable
            End Get
            Set(value As Boolean)
                FormBorderStyle = If(value, FormBorderStyle.Sizable, FormBorderStyle.FixedSingle)
            End Set
        End Property

        Public Sub ShowModalPanel(Panel As Control, Side As eSlideSide)
            Panel.Bounds = ClientRectangle
            Panel.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            Controls.Add(Panel)
            Panel.BringToFront()
        End Sub

        Public Sub CloseModalPanel(Panel As Control, Side As eSlideSide)
            Controls.Remove(Panel)
        End Sub
    End Class

    ''' <summary>The form's top area: shows its Items as a menu strip.</summary>
    Public Class MetroShell
        Inherits Control
        Public Property CaptionVisible As Boolean
        Public Property HelpButtonText As String
        Public Property HelpButtonVisible As Boolean
        Public Property SettingsButtonVisible As Boolean
        Public Property KeyTipsFont As Font
        Public ReadOnly BackgroundStyle As New ElementStyle
        Public ReadOnly SystemText As New ShellSystemText
        Public ReadOnly Items As SubItemsCollection
        Private ReadOnly Menu As New MenuStrip With {.Dock = DockStyle.Top}

        Public Sub New()
            Controls.Add(Menu)
            Items = New SubItemsCollection(Sub(Index, Item) Menu.Items.Insert(Index, Item.MenuItem))
        End Sub

        Public Property TabStripFont As Font
            Get
                Return Menu.Font
            End Get
            Set(value As Font)
                Menu.Font = value
            End Set
        End Property
    End Class

    ''' <summary>Texts of the shell's own commands (set by the designer).</summary>
    Public Class ShellSystemText
        Public Property MaximizeRibbonText As String
        Public Property MinimizeRibbonText As String
        Public Property QatAddItemText As String
        Public Property QatCustomizeMenuLabel As String
        Public Property QatCustomizeText As String
        Public Property QatDialogAddButton As String
        Public Property QatDialogCancelButton As String
        Public Property QatDialogCaption As String
        Public Property QatDialogCategoriesLabel As String
        Public Property QatDialogOkButton As String
        Public Property QatDialogPlacementCheckbox As String
        Public Property QatDialogRemoveButton As String
        Public Property QatPlaceAboveRibbonText As String
        Public Property QatPlaceBelowRibbonText As String
        Public Property QatRemoveItemText As String
    End Class

    ''' <summary>The shell's first menu: its SubItems drop down when it is clicked.</summary>
    Public Class MetroAppButton
        Inherits ButtonItem
        Public Property AutoExpandOnClick As Boolean
        Public Property CanCustomize As Boolean
        Public Property ShowSubItems As Boolean
    End Class

    ''' <summary>A tile (a flat button in TileColor showing Image and Text without its HTML tags).</summary>
    Public Class MetroTileItem
        Inherits BaseItem
        Public Property Stretch As Boolean
        Friend ReadOnly Tile As New Button With {.FlatStyle = FlatStyle.Flat, .ForeColor = Color.White, .Size = New Size(180, 90), .Margin = New Padding(1),
            .TextImageRelation = TextImageRelation.ImageBeforeText, .Font = New Font(FontFamily.GenericSansSerif, 13, GraphicsUnit.Pixel)}

        Public Sub New()
            TileColor = eMetroTileColor.SteelBlue
            AddHandler Tile.Click, Sub(s, e) OnClick()
        End Sub

        Public Property TileSize As Size
            Get
                Return Tile.Size
            End Get
            Set(value As Size)
                Tile.Size = value
            End Set
        End Property

        Private _TileColor As eMetroTileColor
        Public Property TileColor As eMetroTileColor
            Get
                Return _TileColor
            End Get
            Set(value As eMetroTileColor)
                _TileColor = value
                Tile.BackColor = Color.FromName(value.ToString)
            End Set
        End Property

        Protected Overrides Sub Changed()
            MyBase.Changed()
            Tile.Text = Regex.Replace(If(Text, ""), "<[^>]*>", "")
            Tile.Image = Image
            Tile.Visible = Visible
        End Sub
    End Class

End Namespace

Namespace DevComponents.DotNetBar.Metro.ColorTables
    ''' <summary>The two colours a metro colour scheme is made from.</summary>
    Public Class MetroColorGeneratorParameters
        Public ReadOnly CanvasColor, BaseColor As Color

        Public Sub New(CanvasColor As Color, BaseColor As Color)
            Me.CanvasColor = CanvasColor : Me.BaseColor = BaseColor
        End Sub
    End Class
End Namespace
