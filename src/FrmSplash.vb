''' <summary>
''' The splash shown during start-up and as the About box: the program's name, version and
''' organization. As the About box (PublicStartup False) a click closes it.
''' </summary>
Public Class FrmSplash
    Inherits Form

    Public PublicStartup As Boolean
    ' Blank placeholder for the logo
    Private WithEvents PicLogo As New PictureBox With {.Location = New Point(12, 12), .Size = New Size(96, 96), .BorderStyle = BorderStyle.FixedSingle, .Image = New Bitmap(96, 96)}
    Private WithEvents LabInfo As New Label With {.Location = New Point(120, 12), .Size = New Size(268, 96), .Font = New Font("Arial", 11)}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedSingle
        ControlBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        BackColor = Color.White
        ClientSize = New Size(400, 120)
        Controls.AddRange(New Control() {PicLogo, LabInfo})
    End Sub

    Private Sub FrmSplash_Load(sender As Object, e As EventArgs) Handles Me.Load
        LabInfo.Text = My.Application.Info.Title & vbCrLf & "Version " & My.Application.Info.Version.ToString & vbCrLf &
                       ModInfo.SeasonAndSub & " " & ModInfo.Orgcode & vbCrLf & ModInfo.Theme
        If Not PublicStartup Then Text = "About " & My.Application.Info.Title
    End Sub

    Private Sub FrmSplash_Click(sender As Object, e As EventArgs) Handles Me.Click, PicLogo.Click, LabInfo.Click
        If Not PublicStartup Then Close()
    End Sub
End Class
