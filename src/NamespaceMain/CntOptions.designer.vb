Namespace NamespaceMain
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CntOptions
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanExOptions = New DevComponents.DotNetBar.PanelEx()
        Me.GbxOptions = New System.Windows.Forms.GroupBox()
        Me.FlwOptions = New System.Windows.Forms.FlowLayoutPanel()
        Me.ChkOptionsUnique = New System.Windows.Forms.CheckBox()
        Me.ChkOptionsNewPage = New System.Windows.Forms.CheckBox()
        Me.GbxFilter = New System.Windows.Forms.GroupBox()
        Me.LsvExFilter0 = New NorvoVex.ListViewEx()
        Me.LsvExFilter1 = New NorvoVex.ListViewEx()
        Me.GrdExFilter = New NorvoVex.DataGridViewExWordPattern()
        Me.GbxRange = New System.Windows.Forms.GroupBox()
        Me.RangeControl1 = New NorvoVex.NamespaceMain.Range()
        Me.GbxConfig = New System.Windows.Forms.GroupBox()
        Me.LsvExConfig = New NorvoVex.ListViewEx()
        Me.ButXClose = New DevComponents.DotNetBar.ButtonX()
        Me.ButXGo = New DevComponents.DotNetBar.ButtonX()
        Me.LabXDirections = New DevComponents.DotNetBar.LabelX()
        Me.GbxLevel = New System.Windows.Forms.GroupBox()
        Me.Highlighter1 = New DevComponents.DotNetBar.Validator.Highlighter()
        Me.ChkOptionsLargeBlanks = New System.Windows.Forms.CheckBox()
        Me.PanExOptions.SuspendLayout()
        Me.GbxOptions.SuspendLayout()
        Me.FlwOptions.SuspendLayout()
        Me.GbxFilter.SuspendLayout()
        CType(Me.GrdExFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GbxRange.SuspendLayout()
        Me.GbxConfig.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanExOptions
        '
        Me.PanExOptions.CanvasColor = System.Drawing.SystemColors.Control
        Me.PanExOptions.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.PanExOptions.Controls.Add(Me.GbxOptions)
        Me.PanExOptions.Controls.Add(Me.GbxFilter)
        Me.PanExOptions.Controls.Add(Me.GbxRange)
        Me.PanExOptions.Controls.Add(Me.GbxConfig)
        Me.PanExOptions.Controls.Add(Me.ButXClose)
        Me.PanExOptions.Controls.Add(Me.ButXGo)
        Me.PanExOptions.Controls.Add(Me.LabXDirections)
        Me.PanExOptions.Controls.Add(Me.GbxLevel)
        Me.PanExOptions.Location = New System.Drawing.Point(0, 0)
        Me.PanExOptions.Name = "PanExOptions"
        Me.PanExOptions.Size = New System.Drawing.Size(432, 460)
        Me.PanExOptions.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.PanExOptions.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.PanExOptions.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.PanExOptions.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.PanExOptions.Style.GradientAngle = 90
        Me.PanExOptions.TabIndex = 11
        '
        'GbxOptions
        '
        Me.GbxOptions.Controls.Add(Me.FlwOptions)
        Me.GbxOptions.Location = New System.Drawing.Point(11, 150)
        Me.GbxOptions.Name = "GbxOptions"
        Me.GbxOptions.Size = New System.Drawing.Size(187, 54)
        Me.GbxOptions.TabIndex = 17
        Me.GbxOptions.TabStop = False
        Me.GbxOptions.Text = "Options"
        '
        'FlwOptions
        '
        Me.FlwOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FlwOptions.BackColor = System.Drawing.Color.Transparent
        Me.FlwOptions.Controls.Add(Me.ChkOptionsUnique)
        Me.FlwOptions.Controls.Add(Me.ChkOptionsNewPage)
        Me.FlwOptions.Controls.Add(Me.ChkOptionsLargeBlanks)
        Me.FlwOptions.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlwOptions.Location = New System.Drawing.Point(6, 14)
        Me.FlwOptions.Name = "FlwOptions"
        Me.FlwOptions.Size = New System.Drawing.Size(175, 34)
        Me.FlwOptions.TabIndex = 4
        '
        'ChkOptionsUnique
        '
        Me.ChkOptionsUnique.AutoSize = True
        Me.ChkOptionsUnique.Location = New System.Drawing.Point(0, 0)
        Me.ChkOptionsUnique.Margin = New System.Windows.Forms.Padding(0)
        Me.ChkOptionsUnique.Name = "ChkOptionsUnique"
        Me.ChkOptionsUnique.Size = New System.Drawing.Size(109, 17)
        Me.ChkOptionsUnique.TabIndex = 8
        Me.ChkOptionsUnique.Text = "Unique answers"
        Me.ChkOptionsUnique.UseVisualStyleBackColor = True
        Me.ChkOptionsUnique.Visible = False
        '
        'ChkOptionsNewPage
        '
        Me.ChkOptionsNewPage.AutoSize = True
        Me.ChkOptionsNewPage.Location = New System.Drawing.Point(0, 17)
        Me.ChkOptionsNewPage.Margin = New System.Windows.Forms.Padding(0)
        Me.ChkOptionsNewPage.Name = "ChkOptionsNewPage"
        Me.ChkOptionsNewPage.Size = New System.Drawing.Size(165, 17)
        Me.ChkOptionsNewPage.TabIndex = 9
        Me.ChkOptionsNewPage.Text = "New page for each chapter"
        Me.ChkOptionsNewPage.UseVisualStyleBackColor = True
        Me.ChkOptionsNewPage.Visible = False
        '
        'GbxFilter
        '
        Me.GbxFilter.Controls.Add(Me.LsvExFilter0)
        Me.GbxFilter.Controls.Add(Me.LsvExFilter1)
        Me.GbxFilter.Controls.Add(Me.GrdExFilter)
        Me.GbxFilter.Location = New System.Drawing.Point(11, 210)
        Me.GbxFilter.Name = "GbxFilter"
        Me.GbxFilter.Size = New System.Drawing.Size(410, 206)
        Me.GbxFilter.TabIndex = 28
        Me.GbxFilter.TabStop = False
        Me.GbxFilter.Text = "Answer Filter"
        '
        'LsvExFilter0
        '
        Me.LsvExFilter0.CheckboxFromSelected = True
        Me.LsvExFilter0.CheckboxStyle = NorvoVex.ListViewEx.EnumCheckboxStyle.AllClears
        Me.LsvExFilter0.FullRowSelect = True
        Me.LsvExFilter0.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.LsvExFilter0.HideSelection = False
        Me.Highlighter1.SetHighlightOnFocus(Me.LsvExFilter0, True)
        Me.LsvExFilter0.Initialized = False
        Me.LsvExFilter0.LabelWrap = False
        Me.LsvExFilter0.Location = New System.Drawing.Point(6, 19)
        Me.LsvExFilter0.MultiSelect = False
        Me.LsvExFilter0.Name = "LsvExFilter0"
        Me.LsvExFilter0.ReportEndOfPage = False
        Me.LsvExFilter0.ReportFromContent = False
        Me.LsvExFilter0.Size = New System.Drawing.Size(188, 181)
        Me.LsvExFilter0.TabIndex = 16
        Me.LsvExFilter0.Text = "ListViewEx"
        Me.LsvExFilter0.UseCompatibleStateImageBehavior = False
        Me.LsvExFilter0.View = System.Windows.Forms.View.Details
        '
        'LsvExFilter1
        '
        Me.LsvExFilter1.CheckboxFromSelected = True
        Me.LsvExFilter1.CheckboxStyle = NorvoVex.ListViewEx.EnumCheckboxStyle.AllClears
        Me.LsvExFilter1.FullRowSelect = True
        Me.LsvExFilter1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.LsvExFilter1.HideSelection = False
        Me.Highlighter1.SetHighlightOnFocus(Me.LsvExFilter1, True)
        Me.LsvExFilter1.Initialized = False
        Me.LsvExFilter1.LabelWrap = False
        Me.LsvExFilter1.Location = New System.Drawing.Point(200, 19)
        Me.LsvExFilter1.MultiSelect = False
        Me.LsvExFilter1.Name = "LsvExFilter1"
        Me.LsvExFilter1.ReportEndOfPage = False
        Me.LsvExFilter1.ReportFromContent = False
        Me.LsvExFilter1.Size = New System.Drawing.Size(204, 181)
        Me.LsvExFilter1.TabIndex = 15
        Me.LsvExFilter1.Text = "ListViewEx"
        Me.LsvExFilter1.UseCompatibleStateImageBehavior = False
        Me.LsvExFilter1.View = System.Windows.Forms.View.Details
        Me.LsvExFilter1.Visible = False
        '
        'GrdExFilter
        '
        Me.GrdExFilter.AllowUserToAddRows = False
        Me.GrdExFilter.AllowUserToDeleteRows = False
        Me.GrdExFilter.AllowUserToResizeColumns = False
        Me.GrdExFilter.AllowUserToResizeRows = False
        Me.GrdExFilter.BackgroundColor = System.Drawing.Color.White
        Me.GrdExFilter.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.GrdExFilter.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GrdExFilter.ColumnHeadersVisible = False
        Me.GrdExFilter.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.GrdExFilter.EnableHeadersVisualStyles = False
        Me.GrdExFilter.GridColor = System.Drawing.Color.White
        Me.Highlighter1.SetHighlightOnFocus(Me.GrdExFilter, True)
        Me.GrdExFilter.Location = New System.Drawing.Point(200, 20)
        Me.GrdExFilter.Name = "GrdExFilter"
        Me.GrdExFilter.RowHeadersVisible = False
        Me.GrdExFilter.RowTemplate.Height = 19
        Me.GrdExFilter.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.GrdExFilter.Size = New System.Drawing.Size(204, 181)
        Me.GrdExFilter.TabIndex = 1
        Me.GrdExFilter.Visible = False
        '
        'GbxRange
        '
        Me.GbxRange.Controls.Add(Me.RangeControl1)
        Me.GbxRange.Location = New System.Drawing.Point(204, 41)
        Me.GbxRange.Name = "GbxRange"
        Me.GbxRange.Size = New System.Drawing.Size(217, 163)
        Me.GbxRange.TabIndex = 27
        Me.GbxRange.TabStop = False
        Me.GbxRange.Text = "Range"
        '
        'RangeControl1
        '
        Me.RangeControl1.BackColor = System.Drawing.Color.Transparent
        Me.RangeControl1.EnableBreakdown = True
        Me.RangeControl1.EnableChapters = True
        Me.RangeControl1.EnableCustom = True
        Me.RangeControl1.EnableRangeFilter = True
        Me.RangeControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.Highlighter1.SetHighlightOnFocus(Me.RangeControl1, True)
        Me.RangeControl1.Location = New System.Drawing.Point(6, 20)
        Me.RangeControl1.Name = "RangeControl1"
        Me.RangeControl1.RangeFilter = 0
        Me.RangeControl1.ShowBreakdown = True
        Me.RangeControl1.ShowBreakdownFromTo = True
        Me.RangeControl1.ShowBreakdownUnits = False
        Me.RangeControl1.ShowChapters = True
        Me.RangeControl1.ShowChaptersMulti = False
        Me.RangeControl1.ShowCustom = True
        Me.RangeControl1.ShowCustomVerses = False
        Me.RangeControl1.ShowXP5 = False
        Me.RangeControl1.ShowRangeFilter = True
        Me.RangeControl1.Size = New System.Drawing.Size(205, 134)
        Me.RangeControl1.TabIndex = 0
        '
        'GbxConfig
        '
        Me.GbxConfig.Controls.Add(Me.LsvExConfig)
        Me.GbxConfig.Location = New System.Drawing.Point(11, 41)
        Me.GbxConfig.Name = "GbxConfig"
        Me.GbxConfig.Size = New System.Drawing.Size(187, 108)
        Me.GbxConfig.TabIndex = 12
        Me.GbxConfig.TabStop = False
        Me.GbxConfig.Text = "Configuration"
        '
        'LsvExConfig
        '
        Me.LsvExConfig.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LsvExConfig.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LsvExConfig.CheckBoxes = True
        Me.LsvExConfig.CheckboxFromSelected = True
        Me.LsvExConfig.CheckboxStyle = NorvoVex.ListViewEx.EnumCheckboxStyle.Radio
        Me.LsvExConfig.FullRowSelect = True
        Me.LsvExConfig.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.LsvExConfig.HideSelection = False
        Me.Highlighter1.SetHighlightOnFocus(Me.LsvExConfig, True)
        Me.LsvExConfig.Initialized = False
        Me.LsvExConfig.LabelWrap = False
        Me.LsvExConfig.Location = New System.Drawing.Point(6, 20)
        Me.LsvExConfig.MultiSelect = False
        Me.LsvExConfig.Name = "LsvExConfig"
        Me.LsvExConfig.ReportEndOfPage = False
        Me.LsvExConfig.ReportFromContent = False
        Me.LsvExConfig.Size = New System.Drawing.Size(175, 83)
        Me.LsvExConfig.TabIndex = 1
        Me.LsvExConfig.Text = "ListViewEx"
        Me.LsvExConfig.UseCompatibleStateImageBehavior = False
        Me.LsvExConfig.View = System.Windows.Forms.View.Details
        '
        'ButXClose
        '
        Me.ButXClose.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.ButXClose.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        Me.ButXClose.Location = New System.Drawing.Point(333, 422)
        Me.ButXClose.Name = "ButXClose"
        Me.ButXClose.Size = New System.Drawing.Size(88, 29)
        Me.ButXClose.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.ButXClose.TabIndex = 21
        Me.ButXClose.Text = "Close"
        '
        'ButXGo
        '
        Me.ButXGo.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.ButXGo.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        Me.ButXGo.Location = New System.Drawing.Point(239, 422)
        Me.ButXGo.Name = "ButXGo"
        Me.ButXGo.Size = New System.Drawing.Size(88, 29)
        Me.ButXGo.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.ButXGo.TabIndex = 20
        Me.ButXGo.Text = "Go"
        '
        'LabXDirections
        '
        Me.LabXDirections.AutoSize = True
        '
        '
        '
        Me.LabXDirections.BackgroundStyle.Class = ""
        Me.LabXDirections.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabXDirections.Font = New System.Drawing.Font("Segoe UI", 21.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.LabXDirections.Location = New System.Drawing.Point(11, 3)
        Me.LabXDirections.Name = "LabXDirections"
        Me.LabXDirections.Size = New System.Drawing.Size(152, 32)
        Me.LabXDirections.TabIndex = 19
        Me.LabXDirections.Text = "Choose options:"
        '
        'GbxLevel
        '
        Me.GbxLevel.Location = New System.Drawing.Point(0, 0)
        Me.GbxLevel.Name = "GbxLevel"
        Me.GbxLevel.Size = New System.Drawing.Size(200, 100)
        Me.GbxLevel.TabIndex = 29
        Me.GbxLevel.TabStop = False
        '
        'Highlighter1
        '
        Me.Highlighter1.ContainerControl = Me
        Me.Highlighter1.LicenseKey = "YOUR-LICENSE-KEY"
        '
        'ChkOptionsLargeBlanks
        '
        Me.ChkOptionsLargeBlanks.AutoSize = True
        Me.ChkOptionsLargeBlanks.Location = New System.Drawing.Point(165, 0)
        Me.ChkOptionsLargeBlanks.Margin = New System.Windows.Forms.Padding(0)
        Me.ChkOptionsLargeBlanks.Name = "ChkOptionsLargeBlanks"
        Me.ChkOptionsLargeBlanks.Size = New System.Drawing.Size(91, 17)
        Me.ChkOptionsLargeBlanks.TabIndex = 10
        Me.ChkOptionsLargeBlanks.Text = "Large blanks"
        Me.ChkOptionsLargeBlanks.UseVisualStyleBackColor = True
        Me.ChkOptionsLargeBlanks.Visible = False
        '
        'CntOptions
        '
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.PanExOptions)
        Me.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.Name = "CntOptions"
        Me.Size = New System.Drawing.Size(430, 458)
        Me.PanExOptions.ResumeLayout(False)
        Me.PanExOptions.PerformLayout()
        Me.GbxOptions.ResumeLayout(False)
        Me.FlwOptions.ResumeLayout(False)
        Me.FlwOptions.PerformLayout()
        Me.GbxFilter.ResumeLayout(False)
        CType(Me.GrdExFilter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GbxRange.ResumeLayout(False)
        Me.GbxConfig.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private PanExOptions As DevComponents.DotNetBar.PanelEx
    Friend LabXDirections As DevComponents.DotNetBar.LabelX
    Friend WithEvents GbxConfig As System.Windows.Forms.GroupBox
    Friend WithEvents Highlighter1 As DevComponents.DotNetBar.Validator.Highlighter
    Friend WithEvents GbxRange As System.Windows.Forms.GroupBox
    Friend WithEvents RangeControl1 As NorvoVex.NamespaceMain.Range
    Friend WithEvents GbxFilter As System.Windows.Forms.GroupBox
    Friend WithEvents GbxLevel As System.Windows.Forms.GroupBox
    Friend WithEvents GrdExFilter As DataGridViewExWordPattern
    Friend WithEvents LsvExFilter1 As ListViewEx
    Friend WithEvents LsvExConfig As ListViewEx
    Public WithEvents ButXClose As DevComponents.DotNetBar.ButtonX
    Public WithEvents ButXGo As DevComponents.DotNetBar.ButtonX
    Friend WithEvents GbxOptions As System.Windows.Forms.GroupBox
    Friend WithEvents FlwOptions As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents ChkOptionsUnique As System.Windows.Forms.CheckBox
    Friend WithEvents ChkOptionsNewPage As System.Windows.Forms.CheckBox
    Friend WithEvents LsvExFilter0 As ListViewEx
    Friend WithEvents ChkOptionsLargeBlanks As CheckBox
End Class
End Namespace
