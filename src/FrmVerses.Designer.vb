<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmVerses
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ClbVerses = New System.Windows.Forms.CheckedListBox()
        Me.ButClear = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ClbVerses
        '
        Me.ClbVerses.CheckOnClick = True
        Me.ClbVerses.ColumnWidth = 55
        Me.ClbVerses.FormattingEnabled = True
        Me.ClbVerses.Location = New System.Drawing.Point(3, 3)
        Me.ClbVerses.MultiColumn = True
        Me.ClbVerses.Name = "ClbVerses"
        Me.ClbVerses.Size = New System.Drawing.Size(308, 229)
        Me.ClbVerses.TabIndex = 1
        '
        'ButClear
        '
        Me.ButClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButClear.BackColor = System.Drawing.Color.Transparent
        Me.ButClear.ImageKey = "(none)"
        Me.ButClear.Location = New System.Drawing.Point(314, 3)
        Me.ButClear.Margin = New System.Windows.Forms.Padding(0)
        Me.ButClear.Name = "ButClear"
        Me.ButClear.Size = New System.Drawing.Size(16, 18)
        Me.ButClear.TabIndex = 3
        Me.ButClear.UseVisualStyleBackColor = False
        '
        'FrmVerses
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(333, 235)
        Me.Controls.Add(Me.ButClear)
        Me.Controls.Add(Me.ClbVerses)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmVerses"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Choose verses:"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ClbVerses As System.Windows.Forms.CheckedListBox
    Friend WithEvents ButClear As System.Windows.Forms.Button
End Class
