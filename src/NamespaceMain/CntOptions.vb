' Sets up a configuration panel for the current resource and organization. The constructor shows
' the one option checkbox that fits the resource and loads its state from SettingsLocal. It then
' sets which parts of the range picker appear and builds the filter list and pattern grid before
' calling TestStart. The checkbox handlers write back to the same SettingsLocal slots and save at
' once. Config list checks set CurrentConfig, and the filter list's first item toggles every item.
Option Explicit On
Option Infer Off

Imports System.Windows.Forms
Imports NorvoVex.NamespaceMain

Namespace NamespaceMain
Partial Public Class CntOptions
    Inherits UserControl

#Region "Constructor and Destructor"

    Public Sub New()
        InitializeComponent()

        ' Each resource shows at most one option checkbox, read from SettingsLocal row 0: slot 2
        ' for large blanks, slot 1 for unique answers. Setting Checked here can raise the matching
        ' CheckedChanged handler, which saves the same value back.
        Select Case CurrentResource
            Case Rsc.EnumResource.Fitb
                ChkOptionsLargeBlanks.Visible = True
                ChkOptionsLargeBlanks.Checked = SettingsLocal(0, 2).Bool
    
            Case Rsc.EnumResource.Crosswords, Rsc.EnumResource.WordSearch, Rsc.EnumResource.BubbleTest
                ChkOptionsUnique.Visible = True
                ChkOptionsUnique.Checked = SettingsLocal(0, 1).Bool
    
            Case Rsc.EnumResource.Prompterizer
                ChkOptionsNewPage.Visible = True

            ' With no option checkbox, the options group is hidden and the config group is shrunk
            ' to the range group's height.
            Case Else
                GbxOptions.Visible = False
                GbxConfig.Height = GbxRange.Height
        End Select

        With RangeControl1
            Select Case CurrentResource
                ' SqTest offers only breakdown by chapters and units, with no custom ranges or
                ' range filter. ForceBreakdownMode swaps the chapter list for from/to breakdown.
                Case Rsc.EnumResource.SqTest
                    .ShowBreakdown = False
                    .ShowBreakdownChapters = True
                    .ShowBreakdownUnits = True
                    .ShowBreakdownFromTo = ForceBreakdownMode
                    .ShowChapters = Not ForceBreakdownMode
                    .ShowChaptersMulti = False
                    .ShowCustom = False
                    .ShowRangeFilter = False
    
                Case Else
                    .ShowBreakdown = True
                    .ShowBreakdownChapters = True
                    .ShowBreakdownUnits = False
                    .ShowBreakdownFromTo = ForceBreakdownMode Or OrgcodexIn(EnumOrgcodex.BBB)
                    ' This later assignment replaces the one above, so units appear only for the
                    ' BBB organization.
                    .ShowBreakdownUnits = OrgcodexIn(EnumOrgcodex.BBB)
                    .ShowChapters = Not ForceBreakdownMode
                    .ShowChaptersMulti = True
                    .ShowCustom = True
                    .ShowCustomVerses = True
                    .ShowRangeFilter = True
            End Select
    
            'Save and initialize
            .Save = True
            ' Save and the stored main range are set before Initialize so the control starts from
            ' them.
            .SelectedRange = RangeFromSettings(EnumSettingsRangeFileType.Main)
            .Initialize()
        End With

        ' Filters
        GrdExFilter.Visible = True
        ' For PH the whole filter group is hidden; otherwise only the second list is hidden and
        ' the first gets checkboxes and the pattern grid.
        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.PH
                GbxFilter.Visible = False
            Case Else
                LsvExFilter1.Visible = False

                LsvExFilter0.CheckBoxes = True
                LsvExFilter0.CheckboxStyle = ListViewEx.EnumCheckboxStyle.None
                Dim Listids As List(Of EnumListid) =
                    ListidsForOrgcodex(ModInfo.Orgcodex, False, True, True, True, True, False, False, False)
                ListidSellist(LsvExFilter0, Listids, -1, True)

                ' The first list entry becomes a master toggle, tagged "-1" to set it apart from
                ' the list ids in the other items.
                LsvExFilter0.Items(0).Text = "Toggle All On/Off"
                LsvExFilter0.Items(0).Tag = "-1"
                LsvCheck(LsvExFilter0, -1)

                ' add the columns
                ' set properties of columns
                Dim ColCheckbox As New DataGridViewExWordPatternCheckBoxColumn
                With ColCheckbox
                    .Name = "Checkbox"
                    .Width = 20
                End With
                GrdExFilter.Columns.Add(ColCheckbox)

                Dim ColText As New DataGridViewExWordPatternTextBoxColumn
                With ColText
                    .Name = "Title"
                    .ReadOnly = True
                    .Width = 128
                End With
                GrdExFilter.Columns.Add(ColText)

                ColText = New DataGridViewExWordPatternTextBoxColumn
                With ColText
                    .Name = "Data"
                    .Width = 50
                    ' The data column takes at most three characters per pattern.
                    .MaxInputLength = 3
                    .CellTemplate = New DataGridViewExWordPatternCellBorder
                End With
                GrdExFilter.Columns.Add(ColText)

                ' set properties of rows
                GrdExFilter.Rows.Add(3)
                For i As Integer = 0 To 2
                    With GrdExFilter.Rows(i)
                        ' Row i is tagged with list id WordsStartWith + i, so rows 0 to 2 map to
                        ' WordsStartWith, WordsEndWith and WordsContain.
                        .Tag = CType(EnumListid.WordsStartWith + i, EnumListid)
                        .Cells(1).Value = ListidDescrip(CType(EnumListid.WordsStartWith + i, EnumListid), False)
                    End With
                Next
        End Select

        ' Runs only after every control above is configured.
        TestStart()
    End Sub

#End Region ' Constructor and Destructor


#Region "Config"

    Private Sub LsvExConfig_ItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) _
    Handles LsvExConfig.ItemChecked
        ' The Initialized guard ignores check events raised while the list is being filled. Only
        ' the first checked item's Tag is used, and Val turns a non-numeric tag into 0.
        If LsvExConfig.Initialized AndAlso LsvExConfig.CheckedItems.Count > 0 Then
            CurrentConfig = CInt(Val(LsvExConfig.CheckedItems(index:=0).Tag))
        End If
    End Sub

#End Region ' Config


#Region "Options"

    ' find unique answers
    Private Sub ChkOptionsUnique_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) _
    Handles ChkOptionsUnique.CheckedChanged
        ' The whole settings table is saved on every toggle, not only this slot.
        SettingsLocal(0, 1).Bool = ChkOptionsUnique.Checked
        SettingsSave(0, SettingsLocalFile, SettingsLocal)
    End Sub

    Private Sub ChkOptionsLargeBlanks_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) _
    Handles ChkOptionsLargeBlanks.CheckedChanged
        SettingsLocal(0, 2).Bool = ChkOptionsLargeBlanks.Checked
        SettingsSave(0, SettingsLocalFile, SettingsLocal)
    End Sub

#End Region ' Options


#Region "Filters"

    Private Sub LsvExFilter0_ItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) _
    Handles LsvExFilter0.ItemChecked
        ' if the top is checked toggle all below
        If e.Item.Index = 0 Then
            ' The loop also covers item 0 itself; the events raised by the other items do nothing,
            ' since only index 0 triggers the loop.
            For Each lvi As ListViewItem In LsvExFilter0.Items
                lvi.Checked = e.Item.Checked
            Next
        End If
    End Sub

#End Region ' Filters

End Class
End Namespace
