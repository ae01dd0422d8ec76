Namespace NamespaceMain
    ''' <summary>
    ''' The range the user picks: chapters (one, or from-to with ShowChaptersMulti), a breakdown
    ''' (blocks or units, from-to with ShowBreakdownFromTo), custom verses (from-to references) and
    ''' the range filter. Set SelectedRange and the Show* properties, then Initialize; SelectedRange
    ''' then gives the choice, saved for RangeFromSettings(Main) when Save is set.
    ''' </summary>
    Public Class Range
        Inherits UserControl

        ''' <summary>
        ''' The Show flags are read when Initialize, RowsLayout, RowsEnable and RangeChosen run, and
        ''' setting one does not relay the rows by itself. ShowChapters, ShowBreakdown, ShowCustom
        ''' and ShowRangeFilter decide which of the four rows are visible.
        ''' </summary>
        Public Property ShowChapters As Boolean = True
        ''' <summary>
        ''' When set, the second chapter box is shown and gives the upper chapter. Otherwise a
        ''' chapter range is the single From chapter.
        ''' </summary>
        Public Property ShowChaptersMulti As Boolean
        Public Property ShowBreakdown As Boolean = True
        Public Property ShowBreakdownChapters As Boolean = True
        ''' <summary>
        ''' When set, the second breakdown box is shown, and two different breakdowns become one
        ''' Custom verse range.
        ''' </summary>
        Public Property ShowBreakdownFromTo As Boolean
        ''' <summary>
        ''' Changes the row label to "Unit" and lists every breakdown instead of only the first
        ''' breakdown of each block.
        ''' </summary>
        Public Property ShowBreakdownUnits As Boolean
        Public Property ShowCustom As Boolean = True
        ''' <summary>
        ''' When set, the text boxes take verse references. Otherwise they take chapter names, and a
        ''' custom range runs from the first verse of the From chapter to the last verse of the To
        ''' chapter.
        ''' </summary>
        Public Property ShowCustomVerses As Boolean
        ''' <summary>
        ''' When set, the breakdown list starts at breakdown 0 instead of 1.
        ''' </summary>
        Public Property ShowXP5 As Boolean
        Public Property ShowRangeFilter As Boolean = True
        ''' <summary>Saves the range whenever it is read or the control is left.</summary>
        Public Property Save As Boolean
        ''' <summary>10x10 images of the range screens ("Clear").</summary>
        Public ReadOnly Property Iml10x10 As New ImageList With {.ImageSize = New Size(10, 10)}

        ''' <summary>
        ''' Holds the range that was set. Reading SelectedRange after Initialize replaces it with
        ''' what the rows show.
        ''' </summary>
        Private Range As New StructRange With {.Chapters = "1"}
        ''' <summary>
        ''' Initialized is False while Initialize fills the boxes, so those changes do not count as
        ''' user changes. Changed decides whether Current rebuilds the range from the rows or
        ''' returns Range as it was set.
        ''' </summary>
        Private Initialized, Changed As Boolean
        ''' <summary>
        ''' Row index 0 is chapters, 1 is breakdown, 2 is custom and 3 is the filter. The same index
        ''' selects the radio button, the Enables entry and the range type.
        ''' </summary>
        Private ReadOnly Rows(3) As Panel
        Private ReadOnly Rads(2) As RadioButton
        Private ReadOnly CboChapterFrom As New ComboBox, CboChapterTo As New ComboBox, CboBreakFrom As New ComboBox, CboBreakTo As New ComboBox, CboFilter As New ComboBox
        Private ReadOnly TxtFrom As New TextBox, TxtTo As New TextBox
        ''' <summary>
        ''' One flag per row, in row order, all on until an Enable property changes one.
        ''' </summary>
        Private ReadOnly Enables() As Boolean = {True, True, True, True}
        Private AlternateValue As Boolean
        ''' <summary>
        ''' Holds the filter until Initialize selects it in CboFilter. After that it is used only as
        ''' the initial selection.
        ''' </summary>
        Private FilterValue As EnumRangeFilterSelect

        Public Sub New()
            ' Adds a blank 10x10 bitmap under the key "Clear".
            Iml10x10.Images.Add("Clear", New Bitmap(10, 10))
            For Row As Integer = 0 To 3
                Rows(Row) = New Panel With {.Height = 24}
                If Row < 3 Then
                    ' Row 1's caption is replaced in Initialize according to ShowBreakdownUnits.
                    Rads(Row) = New RadioButton With {.Location = New Point(0, 2), .Width = 66, .Text = {"Chapter", "Block", "Custom"}(Row)}
                    AddHandler Rads(Row).CheckedChanged, AddressOf Changed_Event
                    Rows(Row).Controls.Add(Rads(Row))
                End If
            Next
            Rows(3).Controls.Add(New Label With {.Text = "Filter", .Location = New Point(2, 5), .AutoSize = True})
            For Each Box As ComboBox In {CboChapterFrom, CboChapterTo, CboBreakFrom, CboBreakTo, CboFilter}
                Box.DropDownStyle = ComboBoxStyle.DropDownList
                Box.DropDownWidth = 220
                AddHandler Box.SelectedIndexChanged, AddressOf Changed_Event
            Next
            For Each Box As TextBox In {TxtFrom, TxtTo}
                AddHandler Box.TextChanged, AddressOf Changed_Event
            Next
            Rows(0).Controls.AddRange({CboChapterFrom, CboChapterTo})
            Rows(1).Controls.AddRange({CboBreakFrom, CboBreakTo})
            Rows(2).Controls.AddRange({TxtFrom, TxtTo})
            Rows(3).Controls.Add(CboFilter)
            Controls.AddRange(Rows)
            ' Setting Size raises OnResize, which lays out the rows now that every panel and input
            ' exists.
            Size = New Size(205, 134)
        End Sub

        ''' <summary>
        ''' Each Enable setter calls RowsEnable. After Initialize, this can move the checked range
        ''' type away from a row that was just disabled.
        ''' </summary>
        Public Property EnableChapters As Boolean
            Get
                Return Enables(0)
            End Get
            Set(Value As Boolean)
                Enables(0) = Value : RowsEnable()
            End Set
        End Property

        Public Property EnableBreakdown As Boolean
            Get
                Return Enables(1)
            End Get
            Set(Value As Boolean)
                Enables(1) = Value : RowsEnable()
            End Set
        End Property

        Public Property EnableCustom As Boolean
            Get
                Return Enables(2)
            End Get
            Set(Value As Boolean)
                Enables(2) = Value : RowsEnable()
            End Set
        End Property

        Public Property EnableRangeFilter As Boolean
            Get
                Return Enables(3)
            End Get
            Set(Value As Boolean)
                Enables(3) = Value : RowsEnable()
            End Set
        End Property

        ''' <summary>Rows in alternating colours (ListAlternatePrimary).</summary>
        Public Property AlternateFlag As Boolean
            Get
                Return AlternateValue
            End Get
            Set(Value As Boolean)
                AlternateValue = Value : RowsLayout()
            End Set
        End Property

        ''' <summary>The memory verse filter of the range.</summary>
        Public Property RangeFilter As EnumRangeFilterSelect
            Get
                ' Before Initialize this returns the stored value. After Initialize it returns the
                ' combo index cast to the enum, in the order Initialize added the values, with no
                ' selection (-1) read as 0. When the filter row is disabled or hidden, it returns
                ' AllVerses.
                Return If(Initialized, If(Enables(3) And ShowRangeFilter, CType(Math.Max(CboFilter.SelectedIndex, 0), EnumRangeFilterSelect), EnumRangeFilterSelect.AllVerses), FilterValue)
            End Get
            Set(Value As EnumRangeFilterSelect)
                FilterValue = Value
                ' A filter change never sets Changed, because Current always reads the filter from
                ' the combo.
                If Initialized Then CboFilter.SelectedIndex = CInt(Value)
            End Set
        End Property

        ''' <summary>The range: set it before Initialize; read it for the user's choice (saved when Save is set).</summary>
        Public Property SelectedRange As StructRange
            Get
                ' After Initialize, each read rebuilds Range from the rows. When Save is set, each
                ' read also writes it to the Main range settings.
                If Initialized Then Range = Current()
                If Save Then RangeToSettings(EnumSettingsRangeFileType.Main, Range)
                Return Range
            End Get
            Set(Value As StructRange)
                Range = Value
                FilterValue = Value.FilterSelect
                ' After Initialize, setting a range re-runs Initialize, so the rows show the new
                ' range and Changed is reset.
                If Initialized Then Initialize()
            End Set
        End Property

        ''' <summary>Builds the rows the Show* properties ask for and shows SelectedRange in them.</summary>
        Public Sub Initialize()
            ' Cleared first so the selections made below neither mark Changed nor trigger the
            ' fallback in RowsEnable.
            Initialized = False
            Rads(1).Text = If(ShowBreakdownUnits, "Unit", "Block")
            Dim Chapters As New List(Of MyListBoxItem)
            ' Chapter index 0 is skipped. Each item's ItemData is its chapter index.
            For Chapterx As Integer = 1 To TextData.Chapters.GetUpperBound(0)
                Chapters.Add(New MyListBoxItem(TextData.Chapters(Chapterx).Full, Chapterx))
            Next
            Dim Breaks As New List(Of MyListBoxItem)
            For Breakdownx As Integer = If(ShowXP5, 0, 1) To TextData.Breakdowns.GetUpperBound(0)
                With TextData.Breakdowns(Breakdownx)
                    ' Blocks: the first breakdown of each block; units: every breakdown.
                    If ShowBreakdownUnits OrElse Not Breaks.Exists(Function(Item) TextData.Breakdowns(Item.ItemData).Blockx = .Blockx) Then
                        Breaks.Add(New MyListBoxItem(If(ShowBreakdownChapters, .Description, .Description.Truncate("(").Trim), Breakdownx))
                    End If
                End With
            Next
            For Each Box As ComboBox In {CboChapterFrom, CboChapterTo, CboBreakFrom, CboBreakTo}
                Box.Items.Clear()
                Box.Items.AddRange(If(Box Is CboChapterFrom Or Box Is CboChapterTo, Chapters, Breaks).ToArray)
            Next
            CboFilter.Items.Clear()
            For Each FilterSelect As EnumRangeFilterSelect In [Enum].GetValues(GetType(EnumRangeFilterSelect))
                CboFilter.Items.Add(RangeFilterSelectDescrip(ModInfo.Orgcodex, FilterSelect))
            Next
            CboFilter.SelectedIndex = Math.Min(CInt(FilterValue), CboFilter.Items.Count - 1)

            ' Show the range
            Dim Chapterxs() As Integer = RangeChapterxs(Range)
            ' An empty chapter list falls back to chapter 1, so both chapter boxes always get a
            ' selection.
            If Chapterxs.Length = 0 Then Chapterxs = {1}
            ' The boxes show the lowest and highest chapters, so a chapter list "2,5" appears as 2
            ' to 5.
            ItemSelect(CboChapterFrom, Chapterxs.Min) : ItemSelect(CboChapterTo, Chapterxs.Max)
            ' A Breakdown range starts at its own breakdown. Any other range starts at the
            ' breakdown of its first chapter's first verse, and never below 1. If that breakdown
            ' is not listed, for example because it is not the first breakdown of its block,
            ' ItemSelect picks the first item.
            Dim Startx As Integer = If(Range.Type = EnumRangeType.Breakdown, Range.Breakdownx, Math.Max(RefxBreakdownx(TextData.Chapters(Chapterxs(0)).RefxLow), 1))
            ItemSelect(CboBreakFrom, Startx) : ItemSelect(CboBreakTo, Startx)
            Dim RefxLow, RefxHigh As Integer
            RangeRefxLowHigh(Range, RefxLow, RefxHigh)
            ' Math.Max keeps the verse index at least 1 when RangeRefxLowHigh gives 0.
            TxtFrom.Text = If(ShowCustomVerses, RefxFormat(RefxLow), ChapterxFormat(TextData.Verses(Math.Max(RefxLow, 1)).ChapterKey, 0, EnumRefStyle.Full))
            TxtTo.Text = If(ShowCustomVerses, RefxFormat(RefxHigh), ChapterxFormat(TextData.Verses(Math.Max(RefxHigh, 1)).ChapterKey, 0, EnumRefStyle.Full))
            Dim Types() As Boolean = {ShowChapters, ShowBreakdown, ShowCustom}
            ' Types above 2 map to the custom row. A hidden type moves to the first shown row, and
            ' when no row is shown no radio button is checked.
            Dim Typex As Integer = Math.Min(CInt(Range.Type), 2)
            If Not Types(Typex) Then Typex = Array.IndexOf(Types, True)
            If Typex >= 0 Then TypeSelect(Typex)
            RowsLayout()
            Initialized = True
            ' A range the rows cannot show (its type is hidden) gives way to what they show.
            Changed = Typex <> Math.Min(CInt(Range.Type), 2)
            ' Runs after Initialized is set, so a checked row that is disabled gives way to the
            ' first enabled row that is shown.
            RowsEnable()
        End Sub

        ''' <summary>
        ''' Selects the first item whose ItemData matches, or else the first item. An empty box
        ''' keeps no selection, and ItemData then reads 0.
        ''' </summary>
        Private Sub ItemSelect(Box As ComboBox, ItemData As Integer)
            For Index As Integer = 0 To Box.Items.Count - 1
                If CType(Box.Items(Index), MyListBoxItem).ItemData = ItemData Then Box.SelectedIndex = Index : Return
            Next
            If Box.Items.Count > 0 Then Box.SelectedIndex = 0
        End Sub

        Private Function ItemData(Box As ComboBox) As Integer
            Return If(Box.SelectedItem Is Nothing, 0, CType(Box.SelectedItem, MyListBoxItem).ItemData)
        End Function

        ''' <summary>The range the rows show with the filter (the range set, while the user changed nothing).</summary>
        Private Function Current() As StructRange
            ' Until the user changes something, the range comes back exactly as it was set. For
            ' example, chapters "2,5" stay "2,5" instead of becoming "2,3,4,5" from the boxes.
            Dim Chosen As StructRange = If(Changed, RangeChosen(), Range)
            Chosen.FilterSelect = RangeFilter
            Return Chosen
        End Function

        Private Function RangeChosen() As StructRange
            ' The first checked radio button wins. With none checked, the Case Else builds a
            ' Chapters range.
            Select Case True
                Case Rads(1).Checked
                    ' Without ShowBreakdownFromTo, High equals Low, so the result is always a
                    ' single Breakdown range.
                    Dim Low As Integer = ItemData(CboBreakFrom), High As Integer = If(ShowBreakdownFromTo, ItemData(CboBreakTo), Low)
                    If High = Low Then Return New StructRange With {.Type = EnumRangeType.Breakdown, .Breakdownx = Low}
                    ' Several breakdowns: the verses from the first to the last of them.
                    Dim Refxs As IEnumerable(Of Integer) = Enumerable.Range(Math.Min(Low, High), Math.Abs(High - Low) + 1).SelectMany(Function(B) RangeRefxs(New StructRange With {.Type = EnumRangeType.Breakdown, .Breakdownx = B}))
                    ' From 5 and To 3 give Enumerable.Range(3, 3), which is breakdowns 3, 4 and 5.
                    ' The Custom range runs from the lowest to the highest verse found in them.
                    Return New StructRange With {.Type = EnumRangeType.Custom, .CustomRefxLow = Refxs.Min, .CustomRefxHigh = Refxs.Max}
                Case Rads(2).Checked
                    Dim Low As Integer, High As Integer
                    If ShowCustomVerses Then
                        ' An empty To box makes the range the single From verse.
                        Low = RefRefx(TxtFrom.Text) : High = If(TxtTo.Text.Trim = "", Low, RefRefx(TxtTo.Text))
                    Else
                        Dim ChapterLow As Integer = ChapterChapterx(TxtFrom.Text), ChapterHigh As Integer = If(TxtTo.Text.Trim = "", ChapterLow, ChapterChapterx(TxtTo.Text))
                        ' Each end is 0 when its chapter name is not found.
                        Low = If(ChapterLow > 0, TextData.Chapters(ChapterLow).RefxLow, 0)
                        High = If(ChapterHigh > 0, TextData.Chapters(ChapterHigh).RefxHigh, 0)
                    End If
                    ' A reference not found gives no verses, so the caller's "no valid verses" message follows.
                    If Low = 0 Or High = 0 Then Low = 0 : High = 0
                    Return New StructRange With {.Type = EnumRangeType.Custom, .CustomRefxLow = Low, .CustomRefxHigh = High}
                Case Else
                    Dim Low As Integer = ItemData(CboChapterFrom), High As Integer = If(ShowChaptersMulti, ItemData(CboChapterTo), Low)
                    ' A reversed pick also works. From 7 and To 4 give Chapters "4,5,6,7".
                    Return New StructRange With {.Type = EnumRangeType.Chapters, .Chapters = String.Join(",", Enumerable.Range(Math.Min(Low, High), Math.Abs(High - Low) + 1))}
            End Select
        End Function

        Private Sub Changed_Event(sender As Object, e As EventArgs)
            ' The radio buttons sit in separate rows, so one checked clears the others here.
            Dim Row As Integer = Array.IndexOf(Rows, CType(sender, Control).Parent)
            If TypeOf sender Is RadioButton AndAlso CType(sender, RadioButton).Checked Then TypeSelect(Row)
            If Not Initialized Or sender Is CboFilter Then Return
            Changed = True
            ' Choosing in a row picks that row's range type.
            If Row >= 0 And Row < 3 And Not TypeOf sender Is RadioButton Then TypeSelect(Row)
        End Sub

        ''' <summary>Checks the range type's radio button and clears the others.</summary>
        Private Sub TypeSelect(Typex As Integer)
            For Row As Integer = 0 To 2
                ' Writes only when the state differs, which avoids extra CheckedChanged events.
                ' Unchecking still raises one, which marks Changed after Initialize but does not
                ' call TypeSelect.
                If Rads(Row).Checked <> (Row = Typex) Then Rads(Row).Checked = (Row = Typex)
            Next
        End Sub

        ''' <summary>Places the rows that are shown, one under another, across the control's width.</summary>
        Private Sub RowsLayout()
            Dim Shows() As Boolean = {ShowChapters, ShowBreakdown, ShowCustom, ShowRangeFilter}
            Dim Y As Integer = 0, Shown As Integer = 0
            ' Half is half the input area to the right of the 68-wide label column. With Width
            ' 205, Half is 67, so From sits at 68 and To at 135, each 65 wide.
            Dim Half As Integer = (Width - 70) \ 2
            ' These are the rows with two inputs. The custom row always has two, and the filter
            ' row is handled separately below.
            Dim Pairs() As Boolean = {ShowChaptersMulti, ShowBreakdownFromTo, True}
            For Row As Integer = 0 To 3
                Rows(Row).Visible = Shows(Row)
                ' A hidden row still gets bounds at the current Y, but Y does not advance, so the
                ' next shown row takes its place.
                Rows(Row).SetBounds(0, Y, Width, 24)
                ' Shown counts only visible rows, so the second and fourth visible rows are
                ' coloured, whichever rows are hidden.
                Rows(Row).BackColor = If(AlternateValue And Shown Mod 2 = 1, SettingsColors(0, EnumSettingsColors.ListAlternatePrimary).Color, Color.Transparent)
                If Shows(Row) Then Y += 24 : Shown += 1
                Dim Inputs() As Control = If(Row = 0, {CboChapterFrom, CboChapterTo}, If(Row = 1, {CboBreakFrom, CboBreakTo}, If(Row = 2, {TxtFrom, TxtTo}, {CboFilter})))
                ' The filter row and any row without a pair use one input across the full width,
                ' and the second input is hidden.
                If Row = 3 Or Not Pairs(Math.Min(Row, 2)) Then
                    Inputs(0).SetBounds(68, 2, Width - 70, 21)
                    If Inputs.Length > 1 Then Inputs(1).Visible = False
                Else
                    Inputs(0).SetBounds(68, 2, Half - 2, 21)
                    Inputs(1).SetBounds(68 + Half, 2, Half - 2, 21)
                    Inputs(1).Visible = True
                End If
            Next
        End Sub

        ''' <summary>Enables the rows; a range type whose row is off gives way to the first one on.</summary>
        Private Sub RowsEnable()
            For Row As Integer = 0 To 3
                Rows(Row).Enabled = Enables(Row)
            Next
            ' Before Initialize, only the panels' Enabled state is updated.
            If Not Initialized Then Return
            Dim Shows() As Boolean = {ShowChapters, ShowBreakdown, ShowCustom}
            For Row As Integer = 0 To 2
                ' A checked type whose row is disabled moves to the first row that is both enabled
                ' and shown, and marks Changed. If no such row exists, the check stays where it
                ' is.
                If Rads(Row).Checked And Not Enables(Row) Then
                    For Other As Integer = 0 To 2
                        If Enables(Other) And Shows(Other) Then TypeSelect(Other) : Changed = True : Exit For
                    Next
                End If
            Next
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            ' OnResize can run before the constructor has created the panels, while Rows or its
            ' first panel is still Nothing.
            If Rows IsNot Nothing AndAlso Rows(0) IsNot Nothing Then RowsLayout()
        End Sub

        Protected Overrides Sub OnLeave(e As EventArgs)
            MyBase.OnLeave(e)
            ' Saves what Current gives, as reading SelectedRange would, but leaves the stored
            ' Range unchanged.
            If Save And Initialized Then RangeToSettings(EnumSettingsRangeFileType.Main, Current())
        End Sub
    End Class
End Namespace
