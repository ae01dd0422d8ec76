''' <summary>
''' File > Validation: shows the user's name and validation code and checks a new one with the
''' validation server.
''' </summary>
Public Class FrmUser
    Inherits Form

    ''' <summary>
    ''' Load fills both boxes from UserCurrent; Validate sends whatever is typed at that moment.
    ''' </summary>
    Private TxtName As New TextBox With {.Location = New Point(120, 12), .Width = 200}
    Private TxtValCode As New TextBox With {.Location = New Point(120, 42), .Width = 200}
    Private LabStatus As New Label With {.Location = New Point(12, 76), .Size = New Size(308, 36)}
    Private WithEvents ButValidate As New Button With {.Text = "Validate", .Location = New Point(164, 120), .Size = New Size(75, 27)}
    ''' <summary>
    ''' ButClose is both a Cancel button and the CancelButton, so Close and Esc both end the dialog;
    ''' no button returns OK.
    ''' </summary>
    Private ButClose As New Button With {.Text = "Close", .Location = New Point(245, 120), .Size = New Size(75, 27), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Validation"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(332, 158)
        Controls.AddRange(New Control() {New Label With {.Text = "Name:", .Location = New Point(12, 15), .AutoSize = True},
                          New Label With {.Text = "Validation code:", .Location = New Point(12, 45), .AutoSize = True},
                          TxtName, TxtValCode, LabStatus, ButValidate, ButClose})
        ' Enter runs validation; ButValidate has no DialogResult, so the form stays open to show
        ' the result.
        AcceptButton = ButValidate
        CancelButton = ButClose
    End Sub

    Private Sub FrmUser_Load(sender As Object, e As EventArgs) Handles Me.Load
        TxtName.Text = UserCurrent.Name
        TxtValCode.Text = UserCurrent.ValCode
        LabStatus.Text = If(UserCurrent.Validated, "Validated.", "Not validated: the program runs in demo mode.")
    End Sub

    Private Sub ButValidate_Click(sender As Object, e As EventArgs) Handles ButValidate.Click
        ' The label shows only UserValidate's Boolean result; this form itself changes neither
        ' UserCurrent nor DemoMode.
        If UserValidate(TxtName.Text, TxtValCode.Text) Then
            LabStatus.Text = "Validated."
        Else
            LabStatus.Text = "The validation server refused this code. Not validated: the program runs in demo mode."
        End If
    End Sub
End Class
