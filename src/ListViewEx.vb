' Extends a details-view ListView whose checkbox, selection, sorting and printing behaviour lives
' in event handlers inside the class. Check changes run through NewItemChecked, which applies one
' EnumCheckboxStyle rule and moves rows between their own color (from a "Backcolor" subitem) and
' ListViewSelColor. The Blocked flag stops the Checked changes that NewItemChecked makes itself
' from re-running the rules. The check and selection handlers stay idle until Initialized is True,
' so items loaded before that are not recolored. The selection logic and one column-click handler
' share SelectedIndexLast. Column clicks sort through ListViewItemComparer, and printing goes to
' ModListViewExReport.ReportPrint.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices

Partial Public Class ListViewEx
    Inherits ListView

    ''' <summary>
    ''' A VB Structure has sequential layout by default, which lets it be passed ByRef to the second
    ''' SendMessage overload as the native item record. Keep the field order exactly as written.
    ''' </summary>
    Public Structure ListViewExItem
        Dim Mask As UInteger
        Dim Iitem As Integer
        Dim Isubitem As Integer
        Dim State As UInteger
        Dim Statemask As UInteger
        Dim pszText As String
        Dim cchTextMax As Integer
        Dim Iimage As Integer
        Dim Lparam As IntPtr
    End Structure
    ''' <summary>
    ''' Selects the rule NewItemChecked applies. Radio keeps one item checked, OneOrNone allows one
    ''' or none, and both AllClears styles treat item 0 as an "all" entry. Only AllClears re-checks
    ''' item 0 when everything is unchecked.
    ''' </summary>
    Public Enum EnumCheckboxStyle
        None
        Radio
        OneOrNone
        AllClears
        AllClearsNoneAllowed
    End Enum

    ''' <summary>
    ''' Copies the groups out first because Groups.Clear empties the collection being read. It then
    ''' sorts the copy and re-adds it, with BeginUpdate/EndUpdate holding off repainting between the
    ''' clear and the re-add.
    ''' </summary>
    Public Sub SortGroups(ByVal RequiredOrder As SortOrder)
        Dim SortedGroups As List(Of ListViewGroup) = New List(Of ListViewGroup)

        For Each GRP As ListViewGroup In MyBase.Groups
            SortedGroups.Add(GRP)
        Next

        MyBase.BeginUpdate()
        MyBase.Groups.Clear()

        SortedGroups.Sort(New ListViewGroupHeaderSorter(RequiredOrder))
        MyBase.Groups.AddRange(SortedGroups.ToArray())

        MyBase.EndUpdate()
    End Sub

    Class ListViewGroupHeaderSorter
        Implements IComparer(Of ListViewGroup)
        Private RequiredSortOrder As SortOrder

        Public Sub New(ByRef RequiredOrder As SortOrder)
            ' Keep track of the desired sort order.
            RequiredSortOrder = RequiredOrder
        End Sub

        ' Compare the header text in two groups.
        Public Function Compare(ByVal FirstHeader As ListViewGroup, ByVal SecondHeader As ListViewGroup) As Integer _
            Implements IComparer(Of ListViewGroup).Compare
            ' Compares the groups' Tag values as strings, not their header text, so a group with a
            ' Nothing tag sorts first when ascending. Descending just swaps the arguments.
            If RequiredSortOrder = SortOrder.Ascending Then
                Return String.Compare(FirstHeader.Tag, SecondHeader.Tag)
            Else
                Return String.Compare(SecondHeader.Tag, FirstHeader.Tag)
            End If
        End Function
    End Class

    ''' <summary>
    ''' The second overload passes ListViewExItem by reference, so the native side reads the record
    ''' and can write back into it.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SendMessage")>
    Public Shared Function SendMessage(ByVal Hwnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="SendMessage")>
    Public Shared Function SendMessage(ByVal Hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByRef Lparam As ListViewExItem) As Boolean
    End Function

    Public Event LnkLabClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)

    ''' <summary>
    ''' Fill color for checked or selected rows. It is also the TestColor by which
    ''' ListViewExItemBackcolor recognises subitems that are currently highlighted.
    ''' </summary>
    Private ListViewSelColor As Color = Color.LightSteelBlue

    Public Const LVM_FIRST = &H1000
    Public Const LVM_GETITEM = LVM_FIRST + 5
    Public Const LVM_SETITEM = LVM_FIRST + 6
    Public Const LVIF_TEXT = &H1
    Public Const LVIF_IMAGE = &H2

    Public Const LVM_SETEXTENDEDLISTVIEWSTYLE = LVM_FIRST + 54
    Public Const LVS_EX_GRIDLINES = &H1
    Public Const LVS_EX_SUBITEMIMAGES = &H2
    Public Const LVS_EX_CHECKBOXES = &H4
    Public Const LVS_EX_TRACKSELECT = &H8
    Public Const LVS_EX_HEADERDRAGDROP = &H10
    Public Const LVS_EX_FULLROWSELECT = &H20
    Public Const LVS_EX_ONECLICKACTIVATE = &H40

    Private HoldInitialized As Boolean
    Private HoldCheckboxFromSelected As Boolean
    Private HoldReportFromContent As Boolean
    Private HoldReportEndOfPage As Boolean

    Private HoldSortIndex As Integer
    Private HoldCheckboxStyle As EnumCheckboxStyle
    Private HoldImageLists As ImageList()

    ''' <summary>
    ''' Row index last recorded by the selection logic, or -1 for none. It can go stale when items
    ''' are removed.
    ''' </summary>
    Private SelectedIndexLast As Integer = -1

    Sub New()
        ' AllPaintingInWmPaint with OptimizedDoubleBuffer paints off screen. EnableNotifyMessage
        ' is what makes OnNotifyMessage get called at all.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.EnableNotifyMessage, True)

        Text = "ListViewEx"
        FullRowSelect = True
        HeaderStyle = ColumnHeaderStyle.Clickable
        HideSelection = False
        MultiSelect = False
        View = View.Details
        LabelWrap = False
        CheckBoxes = False
        CheckboxFromSelected = False
        CheckboxStyle = EnumCheckboxStyle.None
    End Sub

    Public Property ImageLists As ImageList()
        Get
            ImageLists = HoldImageLists
        End Get
        Set(value As ImageList())
            HoldImageLists = value
        End Set
    End Property

    Public Property Initialized As Boolean
        Get
            Initialized = HoldInitialized
        End Get
        Set(value As Boolean)
            HoldInitialized = value
        End Set
    End Property

    Public Property CheckboxStyle As EnumCheckboxStyle
        Get
            CheckboxStyle = HoldCheckboxStyle
        End Get
        Set(value As EnumCheckboxStyle)
            HoldCheckboxStyle = value
        End Set
    End Property

    Public Property CheckboxFromSelected As Boolean
        Get
            CheckboxFromSelected = HoldCheckboxFromSelected
        End Get
        Set(value As Boolean)
            HoldCheckboxFromSelected = value
        End Set
    End Property

    ''' <summary>
    ''' Column the list was last sorted by, set by NewColumnClick. It may be a hidden SortX column
    ''' rather than the column that was clicked.
    ''' </summary>
    Public ReadOnly Property SortIndex As Integer
        Get
            SortIndex = HoldSortIndex
        End Get
    End Property

    ''' <summary>
    ''' When True, a right click on the list opens a print preview.
    ''' </summary>
    Public Property ReportFromContent As Boolean
        Get
            ReportFromContent = HoldReportFromContent
        End Get
        Set(value As Boolean)
            HoldReportFromContent = value
        End Set
    End Property

    Public Property ReportEndOfPage As Boolean
        Get
            ReportEndOfPage = HoldReportEndOfPage
        End Get

        Set(value As Boolean)
            HoldReportEndOfPage = value
        End Set
    End Property

    Protected Overrides Sub OnNotifyMessage(m As Message)
        ' Every notified message except number 20 reaches the base handler; message 20 is dropped.
        If m.Msg <> 20 Then
            MyBase.OnNotifyMessage(m)
        End If
    End Sub
    ''' <summary>
    ''' Runs each time a window handle is created, so the extended style survives handle recreation.
    ''' lParam 47 (&amp;H2F) is GRIDLINES + SUBITEMIMAGES + CHECKBOXES + TRACKSELECT + FULLROWSELECT
    ''' from the constants above. The zero wParam mask lets lParam set all style bits. The message
    ''' goes through this control's own WndProc, not SendMessage.
    ''' </summary>
    Private Sub NewHandleCreated(ByVal o As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
        Dim m As New Message()
        m.HWnd = Handle
        m.Msg = LVM_SETEXTENDEDLISTVIEWSTYLE
        m.LParam = New IntPtr(47)
        m.WParam = IntPtr.Zero
        WndProc(m)
    End Sub
    Private Sub NewColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles MyBase.ColumnClick
        Dim ColumnX As Integer = e.Column
        Dim Exists As Boolean
        ' The last column has no right neighbour, so clicking it sorts by that column and skips
        ' both the SortX and the checkbox checks.
        If ColumnX < Columns.Count - 1 Then
            ' When the right neighbour's name ends in "SortX", the sort uses that neighbour
            ' instead. For example, clicking column 2 sorts by column 3 when column 3 is named
            ' "DateSortX".
            Exists = True = Columns(ColumnX + 1).Name.EndsWith("SortX")
            If Exists Then
                ColumnX = ColumnX + 1
            Else
                ' A column with "checkbox" anywhere in its name, in any case, flips every item to
                ' the opposite of item 0's state. Each flip raises ItemChecked, so the style rules
                ' run per item, and the list is still sorted by that column afterwards.
                Exists = True = Columns(ColumnX).Name.ToLower.Contains("checkbox")
                If Exists Then
                    With DirectCast(sender, ListView)
                        If .Items.Count > 0 Then
                            Dim NewCheck = Not .Items(0).Checked
                            For Each Item As ListViewItem In .Items
                                Item.Checked = NewCheck
                            Next
                        End If
                    End With
                End If
            End If
        End If
        ' Assigning a new comparer re-sorts at once. The comparer has no direction, so repeated
        ' clicks on one column give the same ascending order.
        ListViewItemSorter = New ListViewItemComparer(ColumnX)
        HoldSortIndex = ColumnX
        If SelectedItems.Count > 0 Then EnsureVisible(SelectedItems.Item(0).Index)
    End Sub

    ''' <summary>
    ''' Re-entry guard for NewItemChecked. Checked changes made inside it raise ItemChecked again
    ''' synchronously, and while Blocked is True those nested calls skip the rules.
    ''' </summary>
    Dim Blocked As Boolean

    Private Sub NewItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles Me.ItemChecked

        If HoldInitialized Then
            If Not Blocked Then
                Blocked = True
                ' TestColor is the highlight and InColor the row's own color.
                ' ListViewExItemBackcolor(item, White, TestColor) highlights a row, and (item,
                ' TestColor, InColor) restores it.
                Dim TestColor As Color = ListViewSelColor
                Dim InColor As Color = ListViewExItemOwnColor(e.Item)
                Dim ColorX As Integer = e.Item.SubItems.IndexOfKey("Backcolor")

                Select Case HoldCheckboxStyle

                    Case EnumCheckboxStyle.None
                        If e.Item.Checked Then
                            ListViewExItemBackcolor(e.Item, Color.White, TestColor)
                        Else
                            ListViewExItemBackcolor(e.Item, TestColor, InColor)
                        End If

                    Case EnumCheckboxStyle.Radio
                        ' Every other checked item is unchecked and restored to its own color. If
                        ' the user unchecked the only checked item, it is checked again, so one
                        ' item always stays checked.
                        If CheckedItems.Count > 0 Then
                            For Each Item As ListViewItem In CheckedItems
                                If Item.Index = e.Item.Index Then
                                    Item.EnsureVisible()
                                    ListViewExItemBackcolor(Item, Color.White, TestColor)
                                Else
                                    If Item.Checked Then Item.Checked = False
                                    InColor = Color.White
                                    If ColorX >= 0 Then
                                        If Item.SubItems.Item("Backcolor").Text <> "" Then
                                            InColor = Color.FromArgb(Item.SubItems.Item("Backcolor").Text)
                                        End If
                                    End If
                                    ListViewExItemBackcolor(Item, TestColor, InColor)
                                End If
                            Next
                        Else
                            e.Item.Checked = True
                        End If

                    Case EnumCheckboxStyle.OneOrNone
                        If Not e.Item.Checked Then
                            ListViewExItemBackcolor(e.Item, TestColor, InColor)
                        Else
                            ' Checking an item unchecks every other one. Unchecking only restores
                            ' the color, so zero checked items is allowed.
                            For Each Item As ListViewItem In CheckedItems
                                If Item.Index = e.Item.Index Then
                                    Item.EnsureVisible()
                                    ListViewExItemBackcolor(Item, Color.White, TestColor)
                                Else
                                    Item.Checked = False
                                    InColor = Color.White
                                    If ColorX >= 0 Then
                                        If Item.SubItems.Item("Backcolor").Text <> "" Then
                                            InColor = Color.FromArgb(Item.SubItems.Item("Backcolor").Text)
                                        End If
                                    End If
                                    ListViewExItemBackcolor(Item, TestColor, InColor)
                                End If
                            Next
                        End If

                    Case EnumCheckboxStyle.AllClears, EnumCheckboxStyle.AllClearsNoneAllowed
                        If e.Item.Checked Then
                            ListViewExItemBackcolor(e.Item, Color.White, TestColor)
                            ' Checking item 0, the "all" entry, hands off to LsvCheckboxClear with
                            ' index 0.
                            If e.Item.Index = 0 Then
                                LsvCheckboxClear(Me, e.Item.Index)
                            Else
                                Dim CountX As Integer
                                For Each Item As ListViewItem In CheckedItems
                                    If Item.Index <> 0 And Item.Checked Then CountX += 1
                                Next
                                ' When every other item is checked, item 0 gets checked too. With
                                ' 4 items and items 1, 2 and 3 checked, CountX is 3, which equals
                                ' 4 - 1. Otherwise item 0 is unchecked and restored.
                                If CountX = Items.Count - 1 Then
                                    Items(0).Checked = True
                                    ListViewExItemBackcolor(Items(0), Color.White, TestColor)
                                    LsvCheckboxClear(Me, 0)
                                Else
                                    Items.Item(0).Checked = False
                                    ListViewExItemBackcolor(Items(0), TestColor, ListViewExItemOwnColor(Items(0)))
                                End If
                            End If
                        Else
                            ListViewExItemBackcolor(e.Item, TestColor, InColor)
                            ' Only AllClears falls back to checking item 0 when nothing is
                            ' checked. Blocked is still set, so that re-check does not highlight
                            ' item 0.
                            If HoldCheckboxStyle = EnumCheckboxStyle.AllClears Then
                                If CheckedItems.Count = 0 Then
                                    Items(0).Checked = True
                                End If

                            End If
                        End If

                End Select
                Blocked = False
            End If
        End If
        ' Runs on every ItemChecked, blocked or not, so the item loses focus.
        ' NewSelectedIndexChanged sets focus back after its own toggle.
        e.Item.Focused = False
    End Sub

    Private Sub NewSelectedIndexChanged(sender As Object, e As EventArgs) Handles Me.SelectedIndexChanged
        If HoldInitialized = False Then Exit Sub
        ' Select Case True takes the first True case, so CheckboxFromSelected takes priority over
        ' HideSelection.
        Select Case True
            Case HoldCheckboxFromSelected
                If SelectedItems.Count > 0 Then
                    Select Case True
                        ' A single selection becomes a check toggle and is cleared at once.
                        ' Clearing raises this event again with no selection, which does nothing.
                        ' Reselecting the recorded row only resets the record, so selecting row 3
                        ' three times toggles, skips, then toggles.
                        Case SelectedItems.Count = 1
                            Dim ItemX As Integer = SelectedItems.Item(0).Index
                            SelectedItems.Clear()
                            If ItemX = SelectedIndexLast Then
                                SelectedIndexLast = -1
                            Else
                                SelectedIndexLast = ItemX
                                Items(ItemX).Checked = Not Items(ItemX).Checked
                                Items(ItemX).Focused = True
                            End If
                    End Select
                End If

            ' Reached only when CheckboxFromSelected is False and HideSelection is True (the
            ' constructor sets it False). The selection is then drawn by hand: the previous row
            ' gets back its "Backcolor" color or white, and the new row is painted with
            ' ListViewSelColor.
            Case HideSelection
                Dim Index As Integer = -1
                If SelectedItems.Count > 0 Then Index = SelectedItems(0).Index
                If SelectedIndexLast <> -1 Then
                    ' SelectedIndexLast can point past the end after items are removed, so it is
                    ' range-checked before use.
                    If SelectedIndexLast <= Items.Count - 1 Then
                        Dim ColorX As Integer = Items(SelectedIndexLast).SubItems.IndexOfKey("Backcolor")
                        If ColorX >= 0 Then
                            If Items(SelectedIndexLast).SubItems.Item("Backcolor").Text <> "" Then
                                Items(SelectedIndexLast).BackColor = Color.FromArgb(Items(SelectedIndexLast).SubItems.Item("Backcolor").Text)
                            Else
                                Items(SelectedIndexLast).BackColor = Color.White
                            End If
                        Else
                            Items(SelectedIndexLast).BackColor = Color.White
                        End If
                    End If
                End If

                If Index >= 0 Then
                    Items(Index).BackColor = ListViewSelColor
                    SelectedIndexLast = Index
                Else
                    SelectedIndexLast = -1
                End If

        End Select
    End Sub
    Private Sub NewMouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseClick
        If HoldReportFromContent Then
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim LsvX As ListViewEx = DirectCast(sender, ListViewEx)
                Dim PrintDx As New PrintDocument
                ' Uses default report settings and casts the sender to ListViewEx.
                ModListViewExReport.ReportPrint(LsvX, PrintDx, PrintAction.PrintToPreview, New ModListViewExReport.StructReport)
            End If
        End If
    End Sub

    Private Sub NewLsvExIndex_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles Me.ColumnClick
        If SelectedItems.Count = 1 Then
            ' Records the single selected row when a column is clicked, in the same field the
            ' selection logic uses.
            SelectedIndexLast = SelectedItems(0).Index
        End If
    End Sub
    ''' <summary>
    ''' The row's own color: its "Backcolor" subitem holds it as ARGB integer text, for example
    ''' "-1" for opaque white. Empty or missing means white, and non-numeric text throws.
    ''' </summary>
    Private Function ListViewExItemOwnColor(ByVal Item As ListViewItem) As Color
        If Item.SubItems.IndexOfKey("Backcolor") >= 0 AndAlso Item.SubItems.Item("Backcolor").Text <> "" Then Return Color.FromArgb(Item.SubItems.Item("Backcolor").Text)
        Return Color.White
    End Function
    ''' <summary>
    ''' When the item style covers its subitems, the whole row simply gets InColor. Otherwise only
    ''' subitems currently showing TestColor change to InColor, so subitems with their own colors
    ''' keep them.
    ''' </summary>
    Private Sub ListViewExItemBackcolor(ByVal Item As ListViewItem, ByVal TestColor As Color, ByVal InColor As Color)
        If Item.UseItemStyleForSubItems() Then
            Item.BackColor = InColor
        Else
            For IndexX As Integer = 0 To Item.SubItems.Count - 1
                If Item.SubItems(IndexX).BackColor = TestColor Then
                    Item.SubItems(IndexX).BackColor = InColor
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds settings with the Report layout and, when Tag is set, its text as the only title,
    ''' then hands off to ReportPrint. The PrintAction decides between preview and printing.
    ''' </summary>
    Public Sub Print(ByRef Pdoc As PrintDocument, PrintAction As PrintAction, Landscape As Boolean, HorizontalGridlines As Boolean)
        Dim Settings As New ModListViewExReport.StructReport
        Settings.Landscape = Landscape
        Settings.HorizontalGridlines = HorizontalGridlines
        Settings.Layout = ModListViewExReport.EnumReportHeading.Report
        Settings.Titles = New List(Of String)
        If Tag IsNot Nothing Then Settings.Titles.Add(Tag.ToString)
        ModListViewExReport.ReportPrint(Me, Pdoc, PrintAction, Settings)
    End Sub
End Class
''' <summary>
''' Sorts items by the text of one subitem using a culture-aware, case-sensitive String.Compare,
''' always ascending. Numbers compare as text, so "10" comes before "9". An item with fewer than Col
''' + 1 subitems makes SubItems(Col) throw.
''' </summary>
Public Class ListViewItemComparer
    Implements IComparer

    Private Col As Integer
    Public Sub New()
        Col = 0
    End Sub

    Public Sub New(ByVal ColTemp As Integer)
        Col = ColTemp
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Compare = [String].Compare(CType(x, ListViewItem).SubItems(Col).Text, CType(y, ListViewItem).SubItems(Col).Text)
    End Function

End Class
