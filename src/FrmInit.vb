Public Module ModFrmInit
    ''' <summary>
    ''' Sets up a dialog form: its icon from Img, its title (kept when Title is ""), the bar across
    ''' the top of the button panel, Esc for the button that cancels and OK for the others.
    ''' Mono closes a modal form as soon as its DialogResult is set, and a close that FormClosing
    ''' refuses turns DialogResult back to None. So OK is given after the form's own Click handlers,
    ''' only when they left DialogResult unset, and a close refused with DialogResult.Abort (a
    ''' rejected entry) also refuses the OK given in the same call.
    ''' </summary>
    Public Sub FrmInit(Frm As Form, Img As Image, Title As String, PanBar As Panel, Buttons As Button())
        If Img IsNot Nothing Then Frm.Icon = Icon.FromHandle(New Bitmap(Img).GetHicon())
        If Title <> "" Then Frm.Text = Title
        PanBar.Dock = DockStyle.Top
        Dim Rejected As Boolean
        AddHandler Frm.FormClosing, Sub(sender As Object, e As FormClosingEventArgs)
                                        If e.Cancel AndAlso Frm.DialogResult = DialogResult.Abort Then
                                            Rejected = True
                                            Frm.BeginInvoke(Sub() Rejected = False)
                                        ElseIf Rejected Then
                                            e.Cancel = True
                                        End If
                                    End Sub
        For Each But As Button In Buttons
            If But.DialogResult = DialogResult.Cancel Then Frm.CancelButton = But Else If But.DialogResult = DialogResult.None Then AddHandler But.Click, Sub() If Frm.DialogResult = DialogResult.None Then Frm.DialogResult = DialogResult.OK
        Next
    End Sub
End Module
