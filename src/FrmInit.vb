Public Module ModFrmInit
    ''' <summary>
    ''' Sets up a dialog form: its icon from Img, its title (kept when Title is ""), the bar across
    ''' the top of the button panel, Esc for the button that cancels and OK for the others.
    ''' </summary>
    Public Sub FrmInit(Frm As Form, Img As Image, Title As String, PanBar As Panel, Buttons As Button())
        If Img IsNot Nothing Then Frm.Icon = Icon.FromHandle(New Bitmap(Img).GetHicon())
        If Title <> "" Then Frm.Text = Title
        PanBar.Dock = DockStyle.Top
        For Each But As Button In Buttons
            If But.DialogResult = DialogResult.Cancel Then Frm.CancelButton = But Else If But.DialogResult = DialogResult.None Then But.DialogResult = DialogResult.OK
        Next
    End Sub
End Module
