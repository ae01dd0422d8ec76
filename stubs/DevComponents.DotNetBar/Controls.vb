' Small stand-in for the DevComponents.DotNetBar library, written for NorvoVex from the program's
' call sites: only the members the program calls, built on Windows Forms. Controls and components
' the designers place (tile panel, button, label, panel, style manager, focus highlighter).
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace DevComponents.DotNetBar

    ''' <summary>A scrolling panel that shows its items (MetroTileItems) as clickable tiles.</summary>
    Public Class ItemPanel
        Inherits FlowLayoutPanel
        Public Property ContainerControlProcessDialogKey As Boolean
        Public Property LicenseKey As String
        Public ReadOnly BackgroundStyle As New ElementStyle
        Public ReadOnly Items As SubItemsCollection

        Public Sub New()
            Items = New SubItemsCollection(Sub(Index, Item)
                                               Dim Tile = DirectCast(Item, Metro.MetroTileItem).Tile
                                               Controls.Add(Tile)
                                               Controls.SetChildIndex(Tile, Index)
                                           End Sub)
        End Sub

        ''' <summary>True wraps the tiles onto several rows.</summary>
        Public Property MultiLine As Boolean
            Get
                Return WrapContents
            End Get
            Set(value As Boolean)
                WrapContents = value
            End Set
        End Property
    End Class

    Public Class ButtonX
        Inherits Button
        Public Property Style As eDotNetBarStyle

        ''' <summary>
        ''' Only Flat maps to a flat button in this stub, and every other value reads back as
        ''' OrangeWithBackground. DotNetBar keeps the value that was set and paints the button with
        ''' that colour table.
        ''' </summary>
        Public Property ColorTable As eButtonColor
            Get
                Return If(FlatStyle = FlatStyle.Flat, eButtonColor.Flat, eButtonColor.OrangeWithBackground)
            End Get
            Set(value As eButtonColor)
                FlatStyle = If(value = eButtonColor.Flat, FlatStyle.Flat, FlatStyle.Standard)
            End Set
        End Property
    End Class

    Public Class LabelX
        Inherits Label
        Public ReadOnly BackgroundStyle As New ElementStyle
    End Class

    ''' <summary>A panel on the canvas colour with the border its Style names.</summary>
    Public Class PanelEx
        Inherits Panel
        Public Property ColorSchemeStyle As eDotNetBarStyle
        Public ReadOnly Style As New ElementStyle

        Public Property CanvasColor As Color
            Get
                Return BackColor
            End Get
            Set(value As Color)
                BackColor = value
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Style.Border = eBorderType.SingleLine Then ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        End Sub
    End Class

    ''' <summary>Holds the application-wide style the main form's designer sets.</summary>
    Public Class StyleManager
        Inherits Component
        ''' <summary>
        ''' In this stub, setting these properties only stores the values and nothing is restyled,
        ''' whereas the DotNetBar style manager applies the chosen style, tint and colour parameters
        ''' to the application's controls.
        ''' </summary>
        Public Property ManagerColorTint As Color
        Public Property ManagerStyle As eStyle
        Public Property MetroColorParameters As Metro.ColorTables.MetroColorGeneratorParameters

        Public Sub New(Container As IContainer)
            Container.Add(Me)
        End Sub
    End Class

End Namespace

Namespace DevComponents.DotNetBar.Controls
    Public Enum eSlideSide : Left : End Enum
End Namespace

Namespace DevComponents.DotNetBar.Validator

    ''' <summary>Draws a frame around a control, on its parent, while the control has the focus.</summary>
    Public Class Highlighter
        Inherits Component
        Public Property ContainerControl As Control
        Public Property LicenseKey As String
        Private Current As Control

        Public Sub SetHighlightOnFocus(Control As Control, Highlight As Boolean)
            If Highlight Then
                AddHandler Control.Enter, AddressOf ControlEnter
                AddHandler Control.Leave, AddressOf ControlLeave
            Else
                RemoveHandler Control.Enter, AddressOf ControlEnter
                RemoveHandler Control.Leave, AddressOf ControlLeave
            End If
        End Sub

        Private Sub ControlEnter(sender As Object, e As EventArgs)
            Current = DirectCast(sender, Control)
            If Current.Parent Is Nothing Then Return
            AddHandler Current.Parent.Paint, AddressOf ParentPaint
            Current.Parent.Invalidate()
        End Sub

        Private Sub ControlLeave(sender As Object, e As EventArgs)
            If Current?.Parent IsNot Nothing Then
                RemoveHandler Current.Parent.Paint, AddressOf ParentPaint
                Current.Parent.Invalidate()
            End If
            Current = Nothing
        End Sub

        Private Sub ParentPaint(sender As Object, e As PaintEventArgs)
            If Current Is Nothing Then Return
            Dim Frame = Current.Bounds
            Frame.Inflate(2, 2)
            Using FramePen As New Pen(SystemColors.Highlight, 2)
                e.Graphics.DrawRectangle(FramePen, Frame)
            End Using
        End Sub
    End Class

End Namespace
