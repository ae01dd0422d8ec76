<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFtp
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabRoute = New System.Windows.Forms.Label()
        Me.ClbFiles = New System.Windows.Forms.CheckedListBox()
        Me.LabStatus = New System.Windows.Forms.Label()
        Me.ButOk = New System.Windows.Forms.Button()
        Me.ButCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabRoute
        '
        Me.LabRoute.AutoSize = True
        Me.LabRoute.Location = New System.Drawing.Point(9, 9)
        Me.LabRoute.Name = "LabRoute"
        Me.LabRoute.Size = New System.Drawing.Size(0, 13)
        Me.LabRoute.TabIndex = 0
        '
        'ClbFiles
        '
        Me.ClbFiles.CheckOnClick = True
        Me.ClbFiles.FormattingEnabled = True
        Me.ClbFiles.Location = New System.Drawing.Point(12, 28)
        Me.ClbFiles.Name = "ClbFiles"
        Me.ClbFiles.Size = New System.Drawing.Size(320, 154)
        Me.ClbFiles.TabIndex = 1
        '
        'LabStatus
        '
        Me.LabStatus.Location = New System.Drawing.Point(9, 190)
        Me.LabStatus.Name = "LabStatus"
        Me.LabStatus.Size = New System.Drawing.Size(323, 30)
        Me.LabStatus.TabIndex = 2
        '
        'ButOk
        '
        Me.ButOk.Location = New System.Drawing.Point(176, 226)
        Me.ButOk.Name = "ButOk"
        Me.ButOk.Size = New System.Drawing.Size(75, 23)
        Me.ButOk.TabIndex = 3
        Me.ButOk.Text = "Download"
        Me.ButOk.UseVisualStyleBackColor = True
        '
        'ButCancel
        '
        Me.ButCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButCancel.Location = New System.Drawing.Point(257, 226)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButCancel.TabIndex = 4
        Me.ButCancel.Text = "Cancel"
        Me.ButCancel.UseVisualStyleBackColor = True
        '
        'FrmFtp
        '
        Me.AcceptButton = Me.ButOk
        Me.CancelButton = Me.ButCancel
        Me.ClientSize = New System.Drawing.Size(344, 261)
        Me.Controls.Add(Me.LabRoute)
        Me.Controls.Add(Me.ClbFiles)
        Me.Controls.Add(Me.LabStatus)
        Me.Controls.Add(Me.ButOk)
        Me.Controls.Add(Me.ButCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmFtp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Download"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabRoute As System.Windows.Forms.Label
    Friend WithEvents ClbFiles As System.Windows.Forms.CheckedListBox
    Friend WithEvents LabStatus As System.Windows.Forms.Label
    Friend WithEvents ButOk As System.Windows.Forms.Button
    Friend WithEvents ButCancel As System.Windows.Forms.Button
End Class
