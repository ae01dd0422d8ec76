' Small stand-in for the DevComponents.DotNetBar library, written for NorvoVex from the program's
' call sites: only the members the program calls, built on Windows Forms. Menu items, their
' collections, the style object and the enums the designers set.
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace DevComponents.DotNetBar

    Public Enum eButtonColor : OrangeWithBackground : Flat : End Enum
    Public Enum eDotNetBarStyle : Office2007 : End Enum
    Public Enum eCornerType : Square : End Enum
    Public Enum eColorSchemePart : None : PanelBackground : PanelText : End Enum
    Public Enum eBorderType : None : SingleLine : End Enum
    Public Enum eButtonStyle : ImageAndText : End Enum
    Public Enum eImagePosition : Left : Right : End Enum
    Public Enum eStyle : Metro : End Enum

    ''' <summary>An item shown as a menu entry (its MenuItem); Click is raised when it is clicked.</summary>
    Public Class BaseItem
        Public Event Click As EventHandler
        Public Property Name As String
        Public Property Tag As Object
        Public ReadOnly SubItems As SubItemsCollection
        Friend ReadOnly MenuItem As New ToolStripMenuItem
        Private _Text As String, _Image As Image, _Visible As Boolean = True

        Public Sub New()
            SubItems = New SubItemsCollection(Sub(Index, Item) MenuItem.DropDownItems.Insert(Index, Item.MenuItem))
            AddHandler MenuItem.Click, Sub(s, e) OnClick()
        End Sub

        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                _Text = value : Changed()
            End Set
        End Property

        Public Property Image As Image
            Get
                Return _Image
            End Get
            Set(value As Image)
                _Image = value : Changed()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _Visible
            End Get
            Set(value As Boolean)
                _Visible = value : Changed()
            End Set
        End Property

        ' Shows the current Text, Image and Visible.
        Protected Overridable Sub Changed()
            MenuItem.Text = _Text
            MenuItem.Image = _Image
            MenuItem.Available = _Visible
        End Sub

        Protected Sub OnClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ButtonItem
        Inherits BaseItem
        Public Property ButtonStyle As eButtonStyle
        Public Property ColorTable As eButtonColor
        Public Property ImagePaddingHorizontal As Integer
        Public Property ImagePaddingVertical As Integer
        Public Property KeyTips As String
        Public Property Stretch As Boolean

        Public Property ImagePosition As eImagePosition
            Get
                Return If(MenuItem.TextImageRelation = TextImageRelation.TextBeforeImage, eImagePosition.Right, eImagePosition.Left)
            End Get
            Set(value As eImagePosition)
                MenuItem.TextImageRelation = If(value = eImagePosition.Right, TextImageRelation.TextBeforeImage, TextImageRelation.ImageBeforeText)
            End Set
        End Property

        ''' <summary>True opens the item's submenu, False closes it.</summary>
        Public Property Expanded As Boolean
            Get
                Return MenuItem.DropDown.Visible
            End Get
            Set(value As Boolean)
                If value Then MenuItem.ShowDropDown() Else MenuItem.HideDropDown()
            End Set
        End Property
    End Class

    Public Class LabelItem
        Inherits BaseItem
    End Class

    ''' <summary>Items of a menu, shell or panel; each added item is handed to the owner to show.</summary>
    Public Class SubItemsCollection
        Inherits Collection(Of BaseItem)
        Private ReadOnly Added As Action(Of Integer, BaseItem)

        Friend Sub New(Added As Action(Of Integer, BaseItem))
            Me.Added = Added
        End Sub

        Protected Overrides Sub InsertItem(Index As Integer, Item As BaseItem)
            MyBase.InsertItem(Index, Item)
            Added(Index, Item)
        End Sub

        Public Sub AddRange(Items As BaseItem())
            For Each NewItem In Items
                Add(NewItem)
            Next
        End Sub
    End Class

    ''' <summary>Look of a control's background or panel (set by the designers).</summary>
    Public Class ElementStyle
        Public Property [Class] As String
        Public Property CornerType As eCornerType
        Public Property Alignment As StringAlignment
        Public Property Border As eBorderType
        Public Property GradientAngle As Integer
        Public ReadOnly BackColor1 As New ElementColor
        Public ReadOnly ForeColor As New ElementColor
    End Class

    Public Class ElementColor
        Public Property ColorSchemePart As eColorSchemePart
    End Class

End Namespace
