''' <summary>
''' Lets the user pick verses from one chapter. The caller sets PublicChapterx before the form is
''' shown. Load lists that chapter's verse numbers, and each item carries its verse index. Closing
''' appends the indices of the checked items to PublicRefxs. A click can only add a check. The
''' ChangingChecks flag lets code change checks without the click handler getting in the way.
''' </summary>
Public Class FrmVerses

    Private Sub FrmVerses_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'PublicRefxs has list of refx, must match the item of clb
        Dim I As Integer
        Dim Refx As Integer
        For I = 0 To ClbVerses.Items.Count - 1
            If ClbVerses.GetItemChecked(I) = True Then
                Dim MyClbItem As MyListBoxItem = CType(ClbVerses.Items(I), MyListBoxItem)
                Refx = MyClbItem.ItemData
                ' PublicRefxs is appended to, not reset, so any entries it held before closing
                ' remain.
                PublicRefxs.Add(Refx)
            End If
        Next
    End Sub

    Public PublicChapterx As Integer
    Public PublicRefxs As New List(Of Integer)
    Dim Loaded As Boolean = True

    Private Sub FrmVerses_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Text = "Verses from " & TextData.Chapters(PublicChapterx).Full
        Dim Rng As New NamespaceMain.Range
        ButClear.Image = ImageListGetImage(Rng.Iml10x10, "Clear")
        Dim RefxLow As Integer = TextData.Chapters(PublicChapterx).RefxLow
        Dim RefxHigh As Integer = TextData.Chapters(PublicChapterx).RefxHigh
        Dim I As Integer
        ' RefxLow and RefxHigh are inclusive, so RefxLow 10 and RefxHigh 12 give three items.
        For I = RefxLow To RefxHigh
            ClbVerses.Items.Add(New MyListBoxItem(TextData.Verses(I).Nbr.ToString, I, ""))
        Next
        Loaded = True
    End Sub

    Dim ChangingChecks As Boolean
    Private Sub ClbVerses_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ClbVerses.ItemCheck
        If Loaded = True Then
            ' Skips the handler while the code itself is changing checks.
            If ChangingChecks = True Then Exit Sub
            ChangingChecks = True
            If e.NewValue = CheckState.Checked Then
                ClbCheckbox(e, ClbVerses, ClbVerses.SelectedIndices(0))
            Else
                ' An attempt to uncheck is turned back into a check, so clicks can never remove a
                ' check.
                e.NewValue = CheckState.Checked
            End If
            ChangingChecks = False
        End If
    End Sub

    Private Sub ButClear_Click(sender As Object, e As EventArgs) Handles ButClear.Click
        Dim I As Integer
        ' With this flag set, each SetItemChecked below skips ItemCheck, so it is not forced back
        ' to checked.
        ChangingChecks = True
        For I = 0 To ClbVerses.Items.Count - 1
            If ClbVerses.GetItemChecked(I) = True Then
                ClbVerses.SetItemChecked(I, False)
            End If
        Next
        ChangingChecks = False
    End Sub
End Class

''' <summary>
''' A typed list of images with no members of its own.
''' </summary>
Class PageImageList : Inherits List(Of Image)
End Class
