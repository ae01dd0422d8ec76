Namespace NamespaceMain
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmMain
    Inherits DevComponents.DotNetBar.Metro.MetroAppForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.styleManager1 = New DevComponents.DotNetBar.StyleManager(Me.components)
        Me.metroShell1 = New DevComponents.DotNetBar.Metro.MetroShell()
        Me.metroAppButton1 = New DevComponents.DotNetBar.Metro.MetroAppButton()
        Me.ButtonItemFileValidation = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItemFileOptions = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItemFileExit = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItemHelp = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItemHelpContents = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItemHelpSupport = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItemInfoAbout = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItemInfoResources = New DevComponents.DotNetBar.ButtonItem()
        Me.labelItem1 = New DevComponents.DotNetBar.LabelItem()
        Me.PanMain = New System.Windows.Forms.Panel()
        Me.ButDriver = New System.Windows.Forms.Button()
        Me.itemPanel1 = New DevComponents.DotNetBar.ItemPanel()
        Me.FlowPanAbout = New System.Windows.Forms.FlowLayoutPanel()
        Me.PicAbout = New System.Windows.Forms.PictureBox()
        Me.PanAbout = New System.Windows.Forms.Panel()
        Me.LabAbout = New System.Windows.Forms.Label()
        Me.LnkWeb = New System.Windows.Forms.LinkLabel()
        Me.LnkAbout = New System.Windows.Forms.LinkLabel()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripSplitButton1 = New System.Windows.Forms.ToolStripSplitButton()
        Me.ToolStripStatusLabelMessage = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.ToolStripStatusLabelProgress = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LabDatabase = New System.Windows.Forms.Label()
        Me.PanMain.SuspendLayout()
        Me.FlowPanAbout.SuspendLayout()
        CType(Me.PicAbout, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanAbout.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'styleManager1
        '
        Me.styleManager1.ManagerColorTint = System.Drawing.Color.White
        Me.styleManager1.ManagerStyle = DevComponents.DotNetBar.eStyle.Metro
        Me.styleManager1.MetroColorParameters = New DevComponents.DotNetBar.Metro.ColorTables.MetroColorGeneratorParameters(System.Drawing.Color.White, System.Drawing.Color.SteelBlue)
        '
        'metroShell1
        '
        Me.metroShell1.BackColor = System.Drawing.Color.White
        '
        '
        '
        Me.metroShell1.BackgroundStyle.Class = ""
        Me.metroShell1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.metroShell1.CaptionVisible = True
        Me.metroShell1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.metroShell1.ForeColor = System.Drawing.Color.Black
        Me.metroShell1.HelpButtonText = Nothing
        Me.metroShell1.HelpButtonVisible = False
        Me.metroShell1.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.metroAppButton1, Me.ButtonItemHelp})
        Me.metroShell1.KeyTipsFont = New System.Drawing.Font("Tahoma", 7.0!)
        Me.metroShell1.Location = New System.Drawing.Point(0, 1)
        Me.metroShell1.Name = "metroShell1"
        Me.metroShell1.SettingsButtonVisible = False
        Me.metroShell1.Size = New System.Drawing.Size(737, 539)
        '
        '
        '
        Me.metroShell1.SystemText.MaximizeRibbonText = "&Maximize the Ribbon"
        Me.metroShell1.SystemText.MinimizeRibbonText = "Mi&nimize the Ribbon"
        Me.metroShell1.SystemText.QatAddItemText = "&Add to Quick Access Toolbar"
        Me.metroShell1.SystemText.QatCustomizeMenuLabel = "<b>Customize Quick Access Toolbar</b>"
        Me.metroShell1.SystemText.QatCustomizeText = "&Customize Quick Access Toolbar..."
        Me.metroShell1.SystemText.QatDialogAddButton = "&Add >>"
        Me.metroShell1.SystemText.QatDialogCancelButton = "Cancel"
        Me.metroShell1.SystemText.QatDialogCaption = "Customize Quick Access Toolbar"
        Me.metroShell1.SystemText.QatDialogCategoriesLabel = "&Choose commands from:"
        Me.metroShell1.SystemText.QatDialogOkButton = "OK"
        Me.metroShell1.SystemText.QatDialogPlacementCheckbox = "&Place Quick Access Toolbar below the Ribbon"
        Me.metroShell1.SystemText.QatDialogRemoveButton = "&Remove"
        Me.metroShell1.SystemText.QatPlaceAboveRibbonText = "&Place Quick Access Toolbar above the Ribbon"
        Me.metroShell1.SystemText.QatPlaceBelowRibbonText = "&Place Quick Access Toolbar below the Ribbon"
        Me.metroShell1.SystemText.QatRemoveItemText = "&Remove from Quick Access Toolbar"
        Me.metroShell1.TabIndex = 2
        Me.metroShell1.TabStripFont = New System.Drawing.Font("Segoe UI", 13.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.metroShell1.Text = "metroShell1"
        '
        'metroAppButton1
        '
        Me.metroAppButton1.AutoExpandOnClick = True
        Me.metroAppButton1.CanCustomize = False
        Me.metroAppButton1.ImagePaddingHorizontal = 0
        Me.metroAppButton1.ImagePaddingVertical = 0
        Me.metroAppButton1.Name = "metroAppButton1"
        Me.metroAppButton1.ShowSubItems = False
        Me.metroAppButton1.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItemFileValidation, Me.ButtonItemFileOptions, Me.ButtonItemFileExit})
        Me.metroAppButton1.Text = "&File"
        '
        'ButtonItemFileValidation
        '
        Me.ButtonItemFileValidation.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ButtonItemFileValidation.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.ButtonItemFileValidation.Image = Global.NorvoVex.My.Resources.Resources.User_16
        Me.ButtonItemFileValidation.ImagePaddingHorizontal = 18
        Me.ButtonItemFileValidation.ImagePaddingVertical = 10
        Me.ButtonItemFileValidation.KeyTips = "T"
        Me.ButtonItemFileValidation.Name = "ButtonItemFileValidation"
        Me.ButtonItemFileValidation.Stretch = True
        Me.ButtonItemFileValidation.Text = "Validation..."
        '
        'ButtonItemFileOptions
        '
        Me.ButtonItemFileOptions.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ButtonItemFileOptions.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.ButtonItemFileOptions.Image = Global.NorvoVex.My.Resources.Resources.FileOptions_16
        Me.ButtonItemFileOptions.ImagePaddingHorizontal = 18
        Me.ButtonItemFileOptions.ImagePaddingVertical = 10
        Me.ButtonItemFileOptions.KeyTips = "T"
        Me.ButtonItemFileOptions.Name = "ButtonItemFileOptions"
        Me.ButtonItemFileOptions.Stretch = True
        Me.ButtonItemFileOptions.Text = "&Options"
        '
        'ButtonItemFileExit
        '
        Me.ButtonItemFileExit.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ButtonItemFileExit.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.ButtonItemFileExit.Image = CType(resources.GetObject("ButtonItemFileExit.Image"), System.Drawing.Image)
        Me.ButtonItemFileExit.ImagePaddingHorizontal = 18
        Me.ButtonItemFileExit.ImagePaddingVertical = 10
        Me.ButtonItemFileExit.KeyTips = "X"
        Me.ButtonItemFileExit.Name = "ButtonItemFileExit"
        Me.ButtonItemFileExit.Stretch = True
        Me.ButtonItemFileExit.Text = "E&xit"
        '
        'ButtonItemHelp
        '
        Me.ButtonItemHelp.Image = Global.NorvoVex.My.Resources.Resources.HelpContents_32
        Me.ButtonItemHelp.ImagePaddingHorizontal = 4
        Me.ButtonItemHelp.ImagePosition = DevComponents.DotNetBar.eImagePosition.Right
        Me.ButtonItemHelp.Name = "ButtonItemHelp"
        Me.ButtonItemHelp.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItemHelpContents, Me.ButtonItemHelpSupport, Me.ButtonItemInfoAbout, Me.ButtonItemInfoResources})
        Me.ButtonItemHelp.Text = "&Help"
        '
        'ButtonItemHelpContents
        '
        Me.ButtonItemHelpContents.Image = Global.NorvoVex.My.Resources.Resources.HelpContents_32
        Me.ButtonItemHelpContents.Name = "ButtonItemHelpContents"
        Me.ButtonItemHelpContents.Text = "&Help Contents"
        Me.ButtonItemHelpContents.Visible = False
        '
        'ButtonItemHelpSupport
        '
        Me.ButtonItemHelpSupport.Image = Global.NorvoVex.My.Resources.Resources.HelpSupport_32
        Me.ButtonItemHelpSupport.Name = "ButtonItemHelpSupport"
        Me.ButtonItemHelpSupport.Text = "&Support Center"
        '
        'ButtonItemInfoAbout
        '
        Me.ButtonItemInfoAbout.Image = Global.NorvoVex.My.Resources.Resources.InfoAbout_32
        Me.ButtonItemInfoAbout.Name = "ButtonItemInfoAbout"
        Me.ButtonItemInfoAbout.Text = "&About..."
        '
        'ButtonItemInfoResources
        '
        Me.ButtonItemInfoResources.Image = Global.NorvoVex.My.Resources.Resources.InfoResources_32
        Me.ButtonItemInfoResources.Name = "ButtonItemInfoResources"
        Me.ButtonItemInfoResources.Text = "More &Resources"
        '
        'labelItem1
        '
        Me.labelItem1.Name = "labelItem1"
        Me.labelItem1.Text = "READY"
        '
        'PanMain
        '
        Me.PanMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.PanMain.BackColor = System.Drawing.Color.Transparent
        Me.PanMain.Controls.Add(Me.ButDriver)
        Me.PanMain.Controls.Add(Me.itemPanel1)
        Me.PanMain.Controls.Add(Me.FlowPanAbout)
        Me.PanMain.ForeColor = System.Drawing.Color.Black
        Me.PanMain.Location = New System.Drawing.Point(0, 66)
        Me.PanMain.Name = "PanMain"
        Me.PanMain.Size = New System.Drawing.Size(737, 449)
        Me.PanMain.TabIndex = 1
        '
        'ButDriver
        '
        Me.ButDriver.AutoSize = True
        Me.ButDriver.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ButDriver.BackColor = System.Drawing.Color.White
        Me.ButDriver.FlatAppearance.BorderSize = 0
        Me.ButDriver.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButDriver.Font = New System.Drawing.Font("Segoe UI", 21.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.ButDriver.ForeColor = System.Drawing.Color.Black
        Me.ButDriver.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButDriver.Location = New System.Drawing.Point(3, 3)
        Me.ButDriver.Name = "ButDriver"
        Me.ButDriver.Size = New System.Drawing.Size(78, 40)
        Me.ButDriver.TabIndex = 38
        Me.ButDriver.Text = "Driver"
        Me.ButDriver.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ButDriver.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.ButDriver.UseVisualStyleBackColor = False
        '
        'itemPanel1
        '
        Me.itemPanel1.AutoScroll = True
        '
        '
        '
        Me.itemPanel1.BackgroundStyle.Class = ""
        Me.itemPanel1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.itemPanel1.ContainerControlProcessDialogKey = True
        Me.itemPanel1.ForeColor = System.Drawing.Color.Black
        Me.itemPanel1.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.itemPanel1.Location = New System.Drawing.Point(85, 143)
        Me.itemPanel1.MultiLine = True
        Me.itemPanel1.Name = "itemPanel1"
        Me.itemPanel1.Size = New System.Drawing.Size(572, 272)
        Me.itemPanel1.TabIndex = 14
        Me.itemPanel1.Text = "itemPanel1"
        '
        'FlowPanAbout
        '
        Me.FlowPanAbout.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowPanAbout.BackColor = System.Drawing.Color.Transparent
        Me.FlowPanAbout.Controls.Add(Me.PicAbout)
        Me.FlowPanAbout.Controls.Add(Me.PanAbout)
        Me.FlowPanAbout.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowPanAbout.ForeColor = System.Drawing.Color.Black
        Me.FlowPanAbout.Location = New System.Drawing.Point(453, 11)
        Me.FlowPanAbout.Name = "FlowPanAbout"
        Me.FlowPanAbout.Size = New System.Drawing.Size(281, 76)
        Me.FlowPanAbout.TabIndex = 16
        '
        'PicAbout
        '
        Me.PicAbout.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PicAbout.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PicAbout.ForeColor = System.Drawing.Color.Black
        Me.PicAbout.Location = New System.Drawing.Point(214, 3)
        Me.PicAbout.Name = "PicAbout"
        Me.PicAbout.Size = New System.Drawing.Size(64, 64)
        Me.PicAbout.TabIndex = 5
        Me.PicAbout.TabStop = False
        '
        'PanAbout
        '
        Me.PanAbout.Controls.Add(Me.LabAbout)
        Me.PanAbout.Controls.Add(Me.LnkWeb)
        Me.PanAbout.Controls.Add(Me.LnkAbout)
        Me.PanAbout.ForeColor = System.Drawing.Color.Black
        Me.PanAbout.Location = New System.Drawing.Point(5, 3)
        Me.PanAbout.Name = "PanAbout"
        Me.PanAbout.Size = New System.Drawing.Size(203, 64)
        Me.PanAbout.TabIndex = 7
        '
        'LabAbout
        '
        Me.LabAbout.Font = New System.Drawing.Font("Segoe UI", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.LabAbout.ForeColor = System.Drawing.Color.Black
        Me.LabAbout.Location = New System.Drawing.Point(8, 7)
        Me.LabAbout.Margin = New System.Windows.Forms.Padding(0)
        Me.LabAbout.Name = "LabAbout"
        Me.LabAbout.Size = New System.Drawing.Size(196, 22)
        Me.LabAbout.TabIndex = 8
        Me.LabAbout.Text = "BrideRex"
        Me.LabAbout.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LnkWeb
        '
        Me.LnkWeb.ForeColor = System.Drawing.Color.Black
        Me.LnkWeb.Location = New System.Drawing.Point(7, 32)
        Me.LnkWeb.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.LnkWeb.Name = "LnkWeb"
        Me.LnkWeb.Size = New System.Drawing.Size(196, 13)
        Me.LnkWeb.TabIndex = 7
        Me.LnkWeb.TabStop = True
        Me.LnkWeb.Text = "www.BrideRex.com"
        Me.LnkWeb.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LnkAbout
        '
        Me.LnkAbout.AutoSize = True
        Me.LnkAbout.ForeColor = System.Drawing.Color.Black
        Me.LnkAbout.Location = New System.Drawing.Point(95, 48)
        Me.LnkAbout.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.LnkAbout.Name = "LnkAbout"
        Me.LnkAbout.Size = New System.Drawing.Size(109, 13)
        Me.LnkAbout.TabIndex = 6
        Me.LnkAbout.TabStop = True
        Me.LnkAbout.Text = "About this software"
        Me.LnkAbout.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'StatusStrip1
        '
        Me.StatusStrip1.AutoSize = False
        Me.StatusStrip1.BackColor = System.Drawing.Color.White
        Me.StatusStrip1.ForeColor = System.Drawing.Color.Black
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSplitButton1, Me.ToolStripStatusLabelMessage, Me.ToolStripProgressBar1, Me.ToolStripStatusLabelProgress})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 515)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(737, 25)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 35
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripSplitButton1
        '
        Me.ToolStripSplitButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripSplitButton1.DropDownButtonWidth = 0
        Me.ToolStripSplitButton1.Image = CType(resources.GetObject("ToolStripSplitButton1.Image"), System.Drawing.Image)
        Me.ToolStripSplitButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSplitButton1.Name = "ToolStripSplitButton1"
        Me.ToolStripSplitButton1.Size = New System.Drawing.Size(25, 23)
        Me.ToolStripSplitButton1.Text = "ToolStripSplitButton1"
        '
        'ToolStripStatusLabelMessage
        '
        Me.ToolStripStatusLabelMessage.ForeColor = System.Drawing.Color.White
        Me.ToolStripStatusLabelMessage.Name = "ToolStripStatusLabelMessage"
        Me.ToolStripStatusLabelMessage.Size = New System.Drawing.Size(53, 20)
        Me.ToolStripStatusLabelMessage.Text = "Message"
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.BackColor = System.Drawing.Color.White
        Me.ToolStripProgressBar1.ForeColor = System.Drawing.Color.Black
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(100, 19)
        Me.ToolStripProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'ToolStripStatusLabelProgress
        '
        Me.ToolStripStatusLabelProgress.ForeColor = System.Drawing.Color.White
        Me.ToolStripStatusLabelProgress.Name = "ToolStripStatusLabelProgress"
        Me.ToolStripStatusLabelProgress.Size = New System.Drawing.Size(52, 20)
        Me.ToolStripStatusLabelProgress.Text = "Progress"
        '
        'LabDatabase
        '
        Me.LabDatabase.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabDatabase.AutoSize = True
        Me.LabDatabase.BackColor = System.Drawing.Color.Transparent
        Me.LabDatabase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabDatabase.ForeColor = System.Drawing.Color.Black
        Me.LabDatabase.Location = New System.Drawing.Point(676, 518)
        Me.LabDatabase.Name = "LabDatabase"
        Me.LabDatabase.Padding = New System.Windows.Forms.Padding(2)
        Me.LabDatabase.Size = New System.Drawing.Size(61, 19)
        Me.LabDatabase.TabIndex = 38
        Me.LabDatabase.Text = "Database"
        '
        'FrmMain
        '
        Me.BorderThickness = New DevComponents.DotNetBar.Metro.Thickness(1.0R, 1.0R, 1.0R, 1.0R)
        Me.ClientSize = New System.Drawing.Size(738, 541)
        Me.Controls.Add(Me.LabDatabase)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.PanMain)
        Me.Controls.Add(Me.metroShell1)
        Me.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(600, 400)
        Me.Name = "FrmMain"
        Me.Sizable = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NorvoVex"
        Me.PanMain.ResumeLayout(False)
        Me.PanMain.PerformLayout()
        Me.FlowPanAbout.ResumeLayout(False)
        CType(Me.PicAbout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanAbout.ResumeLayout(False)
        Me.PanAbout.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private styleManager1 As DevComponents.DotNetBar.StyleManager
    Private WithEvents metroShell1 As DevComponents.DotNetBar.Metro.MetroShell
    Private WithEvents metroAppButton1 As DevComponents.DotNetBar.Metro.MetroAppButton
    Private WithEvents labelItem1 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents PanMain As System.Windows.Forms.Panel
    Private WithEvents itemPanel1 As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents FlowPanAbout As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents PicAbout As System.Windows.Forms.PictureBox
    Friend WithEvents PanAbout As System.Windows.Forms.Panel
    Friend WithEvents LnkAbout As System.Windows.Forms.LinkLabel
    Friend WithEvents ButtonItemHelp As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItemHelpContents As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItemHelpSupport As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItemInfoAbout As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItemInfoResources As DevComponents.DotNetBar.ButtonItem
    Private WithEvents ButtonItemFileOptions As DevComponents.DotNetBar.ButtonItem
    Private WithEvents ButtonItemFileExit As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripSplitButton1 As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ToolStripStatusLabelMessage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ToolStripStatusLabelProgress As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents LabDatabase As System.Windows.Forms.Label
    Friend WithEvents ButDriver As System.Windows.Forms.Button
    Friend WithEvents LabAbout As System.Windows.Forms.Label
    Friend WithEvents LnkWeb As System.Windows.Forms.LinkLabel
    Private WithEvents ButtonItemFileValidation As DevComponents.DotNetBar.ButtonItem
End Class
End Namespace
