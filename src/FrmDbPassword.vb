''' <summary>
''' Modal dialog that asks for a database file's password and closes with OK only when the check
''' passes. The caller sets the three public fields first; a failed check marks DialogResult as
''' Abort, which FormClosing uses to keep the dialog open for another try.
''' </summary>
Public Class FrmDbPassword
    Public PublicShowRemove As Boolean
    Public PublicFile As String
    Public PublicPassword As String

    Private Sub FrmDbPassword_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Abort is the failed-check marker set by ButExOk_Click, so cancelling here lets the user
        ' retype.
        If DialogResult = DialogResult.Abort Then e.Cancel = True
    End Sub

    Private Sub FrmDbPassword_Load(sender As Object, e As EventArgs) Handles Me.Load
        FrmInit(Me, ImageListGetImage(FrmBitmaps.Iml16x16, "Lock1"), "", PanBar, New Button() {ButExOk, ButExCancel})

        ChkRemove.Visible = PublicShowRemove
        If PublicFile <> "" Then
            Dim FileInfo As New IO.FileInfo(PublicFile)
            ' Only the file name is shown, e.g. C:\Data\Shop.mdb displays as Shop.mdb.
            LabFile.Text = FileInfo.Name
        Else
            LabFile.Text = ""
        End If
    End Sub

    Private Sub TxtPassword_GotFocus(sender As Object, e As EventArgs) Handles TxtPassword.GotFocus
        TxtSelect(TxtPassword)
    End Sub

    Private Sub TxtPassword_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtPassword.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            ' Cleared first so only an Abort set by the check counts; any other outcome becomes OK
            ' and closes the dialog.
            DialogResult = DialogResult.None
            ButExOk_Click(ButExOk, EventArgs.Empty)
            If DialogResult <> DialogResult.Abort Then DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub ButExOk_Click(sender As Object, e As EventArgs) Handles ButExOk.Click
        ' Case-insensitive match; And binds tighter than Or, so the fixed text is accepted only in
        ' admin mode or for the two listed users.
        Dim Ok = (PublicPassword.ToUpper = TxtPassword.Text.ToUpper) Or
                 (AdminMode Or
                         UserIsWho(EnumUserIs.Belvabex) Or
                         UserIsWho(EnumUserIs.Talsalio)) _
                 And TxtPassword.Text.ToUpper = "ADMIN_PASSWORD_PLACEHOLDER"
        If Not Ok Then
            MessageBox.Show("Invalid password.", ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            TxtSelect(TxtPassword)
            TxtPassword.Focus()
            DialogResult = DialogResult.Abort
        End If
    End Sub
End Class
