<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmOrg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LabProg = New System.Windows.Forms.Label()
        Me.PicProg = New System.Windows.Forms.PictureBox()
        Me.ChkAdminMode = New System.Windows.Forms.CheckBox()
        Me.LsvExOrg = New ListViewEx()
        CType(Me.PicProg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabProg
        '
        Me.LabProg.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabProg.Location = New System.Drawing.Point(40, 1)
        Me.LabProg.Name = "LabProg"
        Me.LabProg.Size = New System.Drawing.Size(297, 31)
        Me.LabProg.TabIndex = 1
        Me.LabProg.Text = "Label1"
        Me.LabProg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PicProg
        '
        Me.PicProg.Location = New System.Drawing.Point(2, 1)
        Me.PicProg.Name = "PicProg"
        Me.PicProg.Size = New System.Drawing.Size(32, 32)
        Me.PicProg.TabIndex = 2
        Me.PicProg.TabStop = False
        '
        'ChkAdminMode
        '
        Me.ChkAdminMode.Checked = True
        Me.ChkAdminMode.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkAdminMode.Location = New System.Drawing.Point(413, 12)
        Me.ChkAdminMode.Name = "ChkAdminMode"
        Me.ChkAdminMode.Size = New System.Drawing.Size(55, 19)
        Me.ChkAdminMode.TabIndex = 4
        Me.ChkAdminMode.Text = "Admin"
        Me.ChkAdminMode.UseVisualStyleBackColor = True
        '
        'LsvExOrg
        '
        Me.LsvExOrg.CheckboxFromSelected = True
        Me.LsvExOrg.CheckboxStyle = ListViewEx.EnumCheckboxStyle.Radio
        Me.LsvExOrg.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LsvExOrg.FullRowSelect = True
        Me.LsvExOrg.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.LsvExOrg.HideSelection = False
        Me.LsvExOrg.Initialized = False
        Me.LsvExOrg.LabelWrap = False
        Me.LsvExOrg.Location = New System.Drawing.Point(2, 37)
        Me.LsvExOrg.MultiSelect = False
        Me.LsvExOrg.Name = "LsvExOrg"
        Me.LsvExOrg.ReportEndOfPage = False
        Me.LsvExOrg.ReportFromContent = False
        Me.LsvExOrg.Size = New System.Drawing.Size(466, 166)
        Me.LsvExOrg.TabIndex = 0
        Me.LsvExOrg.Text = "ListViewEx"
        Me.LsvExOrg.UseCompatibleStateImageBehavior = False
        Me.LsvExOrg.View = System.Windows.Forms.View.Details
        '
        'FrmOrg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(471, 205)
        Me.ControlBox = False
        Me.Controls.Add(Me.ChkAdminMode)
        Me.Controls.Add(Me.PicProg)
        Me.Controls.Add(Me.LabProg)
        Me.Controls.Add(Me.LsvExOrg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmOrg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.PicProg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LsvExOrg As ListViewEx
    Friend WithEvents LabProg As Label
    Friend WithEvents PicProg As PictureBox
    Friend WithEvents ChkAdminMode As CheckBox
End Class
