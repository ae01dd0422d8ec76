<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmDbPassword
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TxtPassword = New System.Windows.Forms.TextBox()
        Me.LabRequired = New System.Windows.Forms.Label()
        Me.LabFile = New System.Windows.Forms.Label()
        Me.PanBottom = New System.Windows.Forms.Panel()
        Me.TableLayoutPanelMain = New System.Windows.Forms.TableLayoutPanel()
        Me.ButExCancel = New NorvoVex.ButtonEx()
        Me.ButExOk = New NorvoVex.ButtonEx()
        Me.PanBar = New System.Windows.Forms.Panel()
        Me.ChkRemove = New System.Windows.Forms.CheckBox()
        Me.PanBottom.SuspendLayout()
        Me.TableLayoutPanelMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'TxtPassword
        '
        Me.TxtPassword.Font = New System.Drawing.Font("Wingdings", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(2, Byte))
        Me.TxtPassword.Location = New System.Drawing.Point(3, 46)
        Me.TxtPassword.Name = "TxtPassword"
        Me.TxtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(108)
        Me.TxtPassword.Size = New System.Drawing.Size(210, 20)
        Me.TxtPassword.TabIndex = 0
        '
        'LabRequired
        '
        Me.LabRequired.AutoSize = True
        Me.LabRequired.Location = New System.Drawing.Point(3, 30)
        Me.LabRequired.Name = "LabRequired"
        Me.LabRequired.Size = New System.Drawing.Size(200, 13)
        Me.LabRequired.TabIndex = 17
        Me.LabRequired.Text = "A password is required to access this file:"
        '
        'LabFile
        '
        Me.LabFile.AutoSize = True
        Me.LabFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.LabFile.Location = New System.Drawing.Point(3, 9)
        Me.LabFile.Name = "LabFile"
        Me.LabFile.Size = New System.Drawing.Size(24, 13)
        Me.LabFile.TabIndex = 18
        Me.LabFile.Text = "file"
        '
        'PanBottom
        '
        Me.PanBottom.Controls.Add(Me.TableLayoutPanelMain)
        Me.PanBottom.Controls.Add(Me.PanBar)
        Me.PanBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanBottom.Location = New System.Drawing.Point(0, 95)
        Me.PanBottom.Name = "PanBottom"
        Me.PanBottom.Size = New System.Drawing.Size(217, 40)
        Me.PanBottom.TabIndex = 99
        '
        'TableLayoutPanelMain
        '
        Me.TableLayoutPanelMain.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanelMain.AutoSize = True
        Me.TableLayoutPanelMain.ColumnCount = 2
        Me.TableLayoutPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelMain.Controls.Add(Me.ButExCancel, 1, 0)
        Me.TableLayoutPanelMain.Controls.Add(Me.ButExOk, 0, 0)
        Me.TableLayoutPanelMain.Location = New System.Drawing.Point(51, 4)
        Me.TableLayoutPanelMain.Name = "TableLayoutPanelMain"
        Me.TableLayoutPanelMain.RowCount = 1
        Me.TableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelMain.Size = New System.Drawing.Size(162, 33)
        Me.TableLayoutPanelMain.TabIndex = 10
        '
        'ButExCancel
        '
        Me.ButExCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ButExCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButExCancel.Location = New System.Drawing.Point(84, 3)
        Me.ButExCancel.Name = "ButExCancel"
        Me.ButExCancel.Size = New System.Drawing.Size(75, 27)
        Me.ButExCancel.TabIndex = 1
        Me.ButExCancel.Text = "Cancel"
        '
        'ButExOk
        '
        Me.ButExOk.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ButExOk.Location = New System.Drawing.Point(3, 3)
        Me.ButExOk.Name = "ButExOk"
        Me.ButExOk.Size = New System.Drawing.Size(75, 27)
        Me.ButExOk.TabIndex = 0
        Me.ButExOk.Text = "OK"
        '
        'PanBar
        '
        Me.PanBar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanBar.Location = New System.Drawing.Point(0, 0)
        Me.PanBar.Name = "PanBar"
        Me.PanBar.Size = New System.Drawing.Size(100, 4)
        Me.PanBar.TabIndex = 9
        '
        'ChkRemove
        '
        Me.ChkRemove.AutoSize = True
        Me.ChkRemove.Location = New System.Drawing.Point(3, 72)
        Me.ChkRemove.Name = "ChkRemove"
        Me.ChkRemove.Size = New System.Drawing.Size(100, 17)
        Me.ChkRemove.TabIndex = 100
        Me.ChkRemove.Text = "Don't ask again"
        Me.ChkRemove.UseVisualStyleBackColor = True
        Me.ChkRemove.Visible = False
        '
        'FrmDbPassword
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(217, 135)
        Me.Controls.Add(Me.ChkRemove)
        Me.Controls.Add(Me.PanBottom)
        Me.Controls.Add(Me.LabFile)
        Me.Controls.Add(Me.TxtPassword)
        Me.Controls.Add(Me.LabRequired)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmDbPassword"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Locked"
        Me.PanBottom.ResumeLayout(False)
        Me.PanBottom.PerformLayout()
        Me.TableLayoutPanelMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TxtPassword As Windows.Forms.TextBox
    Friend WithEvents LabRequired As Windows.Forms.Label
    Friend WithEvents LabFile As Windows.Forms.Label
    Friend WithEvents PanBottom As Windows.Forms.Panel
    Friend WithEvents PanBar As Windows.Forms.Panel
    Friend WithEvents ChkRemove As Windows.Forms.CheckBox
    Friend WithEvents TableLayoutPanelMain As Windows.Forms.TableLayoutPanel
    Friend WithEvents ButExCancel As ButtonEx
    Friend WithEvents ButExOk As ButtonEx
End Class
