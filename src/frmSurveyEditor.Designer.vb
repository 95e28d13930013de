<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSurveyEditor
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSurveyEditor))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.btnLabel = New System.Windows.Forms.ToolStripButton
        Me.btnCheckbox = New System.Windows.Forms.ToolStripButton
        Me.btnCombobox = New System.Windows.Forms.ToolStripButton
        Me.btnListbox = New System.Windows.Forms.ToolStripButton
        Me.btnTextbox = New System.Windows.Forms.ToolStripButton
        Me.btnRadioButton = New System.Windows.Forms.ToolStripButton
        Me.btnVoiceRecorder = New System.Windows.Forms.ToolStripButton
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportSurveyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ImportSurveyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SurveyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NewFormToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteFormToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DuplicateFormToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.Label6 = New System.Windows.Forms.Label
        Me.lbxForms = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.tbxFrmName = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cboCollectionType = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.tbxFeatureClass = New System.Windows.Forms.TextBox
        Me.btnLoadFeatureClass = New System.Windows.Forms.Button
        Me.btnLoadGraphic = New System.Windows.Forms.Button
        Me.pbxGraphic = New System.Windows.Forms.PictureBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.chkRelativePath = New System.Windows.Forms.CheckBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.tbxFeatureClassSpatialJoin = New System.Windows.Forms.TextBox
        Me.btnLoadFeatureClassSpatialJoin = New System.Windows.Forms.Button
        Me.chkRelativePathSpatialJoin = New System.Windows.Forms.CheckBox
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel
        Me.Label9 = New System.Windows.Forms.Label
        Me.lblText = New System.Windows.Forms.Label
        Me.tbxControlText = New System.Windows.Forms.TextBox
        Me.lblColor = New System.Windows.Forms.Label
        Me.lblFieldName = New System.Windows.Forms.Label
        Me.cboControlFieldName = New System.Windows.Forms.ComboBox
        Me.btnFont = New System.Windows.Forms.Button
        Me.lblFontSample = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.tbxLeft = New System.Windows.Forms.TextBox
        Me.tbxHeight = New System.Windows.Forms.TextBox
        Me.tbxWidth = New System.Windows.Forms.TextBox
        Me.tbxTop = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.lblType = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.pbxGraphic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnLabel, Me.btnCheckbox, Me.btnCombobox, Me.btnListbox, Me.btnTextbox, Me.btnRadioButton, Me.btnVoiceRecorder})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(498, 25)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnLabel
        '
        Me.btnLabel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnLabel.Image = CType(resources.GetObject("btnLabel.Image"), System.Drawing.Image)
        Me.btnLabel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLabel.Name = "btnLabel"
        Me.btnLabel.Size = New System.Drawing.Size(23, 22)
        Me.btnLabel.Text = "ToolStripButton1"
        Me.btnLabel.ToolTipText = "Add Label Control"
        '
        'btnCheckbox
        '
        Me.btnCheckbox.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCheckbox.Image = CType(resources.GetObject("btnCheckbox.Image"), System.Drawing.Image)
        Me.btnCheckbox.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCheckbox.Name = "btnCheckbox"
        Me.btnCheckbox.Size = New System.Drawing.Size(23, 22)
        Me.btnCheckbox.Text = "ToolStripButton1"
        Me.btnCheckbox.ToolTipText = "Add Checkbox Control"
        '
        'btnCombobox
        '
        Me.btnCombobox.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCombobox.Image = CType(resources.GetObject("btnCombobox.Image"), System.Drawing.Image)
        Me.btnCombobox.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCombobox.Name = "btnCombobox"
        Me.btnCombobox.Size = New System.Drawing.Size(23, 22)
        Me.btnCombobox.Text = "ToolStripButton1"
        Me.btnCombobox.ToolTipText = "Add Combobox Control"
        '
        'btnListbox
        '
        Me.btnListbox.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnListbox.Image = CType(resources.GetObject("btnListbox.Image"), System.Drawing.Image)
        Me.btnListbox.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnListbox.Name = "btnListbox"
        Me.btnListbox.Size = New System.Drawing.Size(23, 22)
        Me.btnListbox.Text = "ToolStripButton1"
        Me.btnListbox.ToolTipText = "Add Listbox Control"
        '
        'btnTextbox
        '
        Me.btnTextbox.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTextbox.Image = CType(resources.GetObject("btnTextbox.Image"), System.Drawing.Image)
        Me.btnTextbox.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTextbox.Name = "btnTextbox"
        Me.btnTextbox.Size = New System.Drawing.Size(23, 22)
        Me.btnTextbox.Text = "ToolStripButton1"
        Me.btnTextbox.ToolTipText = "Add Textbox Control"
        '
        'btnRadioButton
        '
        Me.btnRadioButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRadioButton.Image = CType(resources.GetObject("btnRadioButton.Image"), System.Drawing.Image)
        Me.btnRadioButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRadioButton.Name = "btnRadioButton"
        Me.btnRadioButton.Size = New System.Drawing.Size(23, 22)
        Me.btnRadioButton.Text = "ToolStripButton3"
        Me.btnRadioButton.ToolTipText = "Add Radio Button Control"
        '
        'btnVoiceRecorder
        '
        Me.btnVoiceRecorder.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnVoiceRecorder.Image = CType(resources.GetObject("btnVoiceRecorder.Image"), System.Drawing.Image)
        Me.btnVoiceRecorder.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnVoiceRecorder.Name = "btnVoiceRecorder"
        Me.btnVoiceRecorder.Size = New System.Drawing.Size(23, 22)
        Me.btnVoiceRecorder.ToolTipText = "Add Voice Recorder Control"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.SurveyToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(498, 24)
        Me.MenuStrip1.TabIndex = 2
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportSurveyToolStripMenuItem, Me.ImportSurveyToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'ExportSurveyToolStripMenuItem
        '
        Me.ExportSurveyToolStripMenuItem.Name = "ExportSurveyToolStripMenuItem"
        Me.ExportSurveyToolStripMenuItem.Size = New System.Drawing.Size(148, 22)
        Me.ExportSurveyToolStripMenuItem.Text = "Export Survey"
        '
        'ImportSurveyToolStripMenuItem
        '
        Me.ImportSurveyToolStripMenuItem.Name = "ImportSurveyToolStripMenuItem"
        Me.ImportSurveyToolStripMenuItem.Size = New System.Drawing.Size(148, 22)
        Me.ImportSurveyToolStripMenuItem.Text = "Import Survey"
        '
        'SurveyToolStripMenuItem
        '
        Me.SurveyToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewFormToolStripMenuItem, Me.DeleteFormToolStripMenuItem, Me.DuplicateFormToolStripMenuItem})
        Me.SurveyToolStripMenuItem.Name = "SurveyToolStripMenuItem"
        Me.SurveyToolStripMenuItem.Size = New System.Drawing.Size(54, 20)
        Me.SurveyToolStripMenuItem.Text = "Survey"
        '
        'NewFormToolStripMenuItem
        '
        Me.NewFormToolStripMenuItem.Name = "NewFormToolStripMenuItem"
        Me.NewFormToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.NewFormToolStripMenuItem.Text = "New Form"
        '
        'DeleteFormToolStripMenuItem
        '
        Me.DeleteFormToolStripMenuItem.Name = "DeleteFormToolStripMenuItem"
        Me.DeleteFormToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.DeleteFormToolStripMenuItem.Text = "Delete Form"
        '
        'DuplicateFormToolStripMenuItem
        '
        Me.DuplicateFormToolStripMenuItem.Name = "DuplicateFormToolStripMenuItem"
        Me.DuplicateFormToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.DuplicateFormToolStripMenuItem.Text = "Duplicate Form"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 49)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.AutoScroll = True
        Me.SplitContainer1.Panel1.Controls.Add(Me.TableLayoutPanel1)
        Me.SplitContainer1.Panel1MinSize = 100
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TableLayoutPanel4)
        Me.SplitContainer1.Panel2MinSize = 100
        Me.SplitContainer1.Size = New System.Drawing.Size(498, 295)
        Me.SplitContainer1.SplitterDistance = 336
        Me.SplitContainer1.TabIndex = 3
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lbxForms, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.tbxFrmName, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.cboCollectionType, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.tbxFeatureClass, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.btnLoadFeatureClass, 2, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.btnLoadGraphic, 2, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.pbxGraphic, 1, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.Label8, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.chkRelativePath, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.tbxFeatureClassSpatialJoin, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.btnLoadFeatureClassSpatialJoin, 2, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.chkRelativePathSpatialJoin, 1, 8)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 10
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(334, 293)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(3, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.Label6.Size = New System.Drawing.Size(40, 23)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Forms"
        '
        'lbxForms
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.lbxForms, 3)
        Me.lbxForms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbxForms.FormattingEnabled = True
        Me.lbxForms.Location = New System.Drawing.Point(3, 26)
        Me.lbxForms.Name = "lbxForms"
        Me.lbxForms.Size = New System.Drawing.Size(328, 76)
        Me.lbxForms.Sorted = True
        Me.lbxForms.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 124)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Name:"
        '
        'tbxFrmName
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.tbxFrmName, 2)
        Me.tbxFrmName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbxFrmName.Enabled = False
        Me.tbxFrmName.Location = New System.Drawing.Point(92, 121)
        Me.tbxFrmName.Name = "tbxFrmName"
        Me.tbxFrmName.Size = New System.Drawing.Size(239, 20)
        Me.tbxFrmName.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 151)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(83, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Collection Type:"
        Me.Label2.Visible = False
        '
        'cboCollectionType
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.cboCollectionType, 2)
        Me.cboCollectionType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboCollectionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCollectionType.Enabled = False
        Me.cboCollectionType.FormattingEnabled = True
        Me.cboCollectionType.Items.AddRange(New Object() {"PEN"})
        Me.cboCollectionType.Location = New System.Drawing.Point(92, 147)
        Me.cboCollectionType.Name = "cboCollectionType"
        Me.cboCollectionType.Size = New System.Drawing.Size(239, 21)
        Me.cboCollectionType.TabIndex = 2
        Me.cboCollectionType.Visible = False
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 177)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(74, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Feature Class:"
        '
        'Label4
        '
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 275)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(71, 13)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Tool Graphic:"
        '
        'tbxFeatureClass
        '
        Me.tbxFeatureClass.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbxFeatureClass.Enabled = False
        Me.tbxFeatureClass.Location = New System.Drawing.Point(92, 174)
        Me.tbxFeatureClass.Name = "tbxFeatureClass"
        Me.tbxFeatureClass.Size = New System.Drawing.Size(208, 20)
        Me.tbxFeatureClass.TabIndex = 3
        '
        'btnLoadFeatureClass
        '
        Me.btnLoadFeatureClass.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnLoadFeatureClass.AutoSize = True
        Me.btnLoadFeatureClass.BackColor = System.Drawing.SystemColors.Control
        Me.btnLoadFeatureClass.BackgroundImage = CType(resources.GetObject("btnLoadFeatureClass.BackgroundImage"), System.Drawing.Image)
        Me.btnLoadFeatureClass.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnLoadFeatureClass.Enabled = False
        Me.btnLoadFeatureClass.Location = New System.Drawing.Point(306, 173)
        Me.btnLoadFeatureClass.Margin = New System.Windows.Forms.Padding(0)
        Me.btnLoadFeatureClass.Name = "btnLoadFeatureClass"
        Me.btnLoadFeatureClass.Size = New System.Drawing.Size(25, 22)
        Me.btnLoadFeatureClass.TabIndex = 4
        Me.btnLoadFeatureClass.UseVisualStyleBackColor = False
        '
        'btnLoadGraphic
        '
        Me.btnLoadGraphic.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnLoadGraphic.AutoSize = True
        Me.btnLoadGraphic.Enabled = False
        Me.btnLoadGraphic.Image = CType(resources.GetObject("btnLoadGraphic.Image"), System.Drawing.Image)
        Me.btnLoadGraphic.Location = New System.Drawing.Point(306, 271)
        Me.btnLoadGraphic.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.btnLoadGraphic.Name = "btnLoadGraphic"
        Me.btnLoadGraphic.Size = New System.Drawing.Size(25, 22)
        Me.btnLoadGraphic.TabIndex = 9
        Me.btnLoadGraphic.UseVisualStyleBackColor = True
        '
        'pbxGraphic
        '
        Me.pbxGraphic.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbxGraphic.BackgroundImage = CType(resources.GetObject("pbxGraphic.BackgroundImage"), System.Drawing.Image)
        Me.pbxGraphic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.pbxGraphic.Location = New System.Drawing.Point(188, 274)
        Me.pbxGraphic.Margin = New System.Windows.Forms.Padding(0)
        Me.pbxGraphic.Name = "pbxGraphic"
        Me.pbxGraphic.Size = New System.Drawing.Size(16, 16)
        Me.pbxGraphic.TabIndex = 9
        Me.pbxGraphic.TabStop = False
        '
        'Label8
        '
        Me.Label8.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label8.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.Label8, 3)
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(3, 105)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(95, 13)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "Form Properties"
        '
        'chkRelativePath
        '
        Me.chkRelativePath.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.chkRelativePath, 2)
        Me.chkRelativePath.Enabled = False
        Me.chkRelativePath.Location = New System.Drawing.Point(92, 200)
        Me.chkRelativePath.Name = "chkRelativePath"
        Me.chkRelativePath.Size = New System.Drawing.Size(118, 17)
        Me.chkRelativePath.TabIndex = 5
        Me.chkRelativePath.Text = "Store Relative Path"
        Me.ToolTip1.SetToolTip(Me.chkRelativePath, "Store path relative to the current MXD project")
        Me.chkRelativePath.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(3, 227)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(64, 13)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "Spatial Join:"
        '
        'tbxFeatureClassSpatialJoin
        '
        Me.tbxFeatureClassSpatialJoin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbxFeatureClassSpatialJoin.Enabled = False
        Me.tbxFeatureClassSpatialJoin.Location = New System.Drawing.Point(92, 223)
        Me.tbxFeatureClassSpatialJoin.Name = "tbxFeatureClassSpatialJoin"
        Me.tbxFeatureClassSpatialJoin.Size = New System.Drawing.Size(208, 20)
        Me.tbxFeatureClassSpatialJoin.TabIndex = 6
        '
        'btnLoadFeatureClassSpatialJoin
        '
        Me.btnLoadFeatureClassSpatialJoin.BackgroundImage = CType(resources.GetObject("btnLoadFeatureClassSpatialJoin.BackgroundImage"), System.Drawing.Image)
        Me.btnLoadFeatureClassSpatialJoin.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnLoadFeatureClassSpatialJoin.Enabled = False
        Me.btnLoadFeatureClassSpatialJoin.Location = New System.Drawing.Point(306, 223)
        Me.btnLoadFeatureClassSpatialJoin.Name = "btnLoadFeatureClassSpatialJoin"
        Me.btnLoadFeatureClassSpatialJoin.Size = New System.Drawing.Size(25, 22)
        Me.btnLoadFeatureClassSpatialJoin.TabIndex = 7
        Me.btnLoadFeatureClassSpatialJoin.UseVisualStyleBackColor = True
        '
        'chkRelativePathSpatialJoin
        '
        Me.chkRelativePathSpatialJoin.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.chkRelativePathSpatialJoin, 2)
        Me.chkRelativePathSpatialJoin.Enabled = False
        Me.chkRelativePathSpatialJoin.Location = New System.Drawing.Point(92, 251)
        Me.chkRelativePathSpatialJoin.Name = "chkRelativePathSpatialJoin"
        Me.chkRelativePathSpatialJoin.Size = New System.Drawing.Size(118, 17)
        Me.chkRelativePathSpatialJoin.TabIndex = 8
        Me.chkRelativePathSpatialJoin.Text = "Store Relative Path"
        Me.chkRelativePathSpatialJoin.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 3
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.Controls.Add(Me.Label9, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.lblText, 0, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.tbxControlText, 1, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.lblColor, 0, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.lblFieldName, 0, 4)
        Me.TableLayoutPanel4.Controls.Add(Me.cboControlFieldName, 1, 4)
        Me.TableLayoutPanel4.Controls.Add(Me.btnFont, 2, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.lblFontSample, 1, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.Label7, 0, 6)
        Me.TableLayoutPanel4.Controls.Add(Me.Label12, 0, 9)
        Me.TableLayoutPanel4.Controls.Add(Me.Label10, 0, 7)
        Me.TableLayoutPanel4.Controls.Add(Me.Label11, 0, 8)
        Me.TableLayoutPanel4.Controls.Add(Me.tbxLeft, 1, 6)
        Me.TableLayoutPanel4.Controls.Add(Me.tbxHeight, 1, 9)
        Me.TableLayoutPanel4.Controls.Add(Me.tbxWidth, 1, 8)
        Me.TableLayoutPanel4.Controls.Add(Me.tbxTop, 1, 7)
        Me.TableLayoutPanel4.Controls.Add(Me.Label13, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.lblType, 1, 1)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 11
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(156, 293)
        Me.TableLayoutPanel4.TabIndex = 0
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.TableLayoutPanel4.SetColumnSpan(Me.Label9, 3)
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(3, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.Label9.Size = New System.Drawing.Size(108, 23)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Control Properties"
        '
        'lblText
        '
        Me.lblText.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblText.AutoSize = True
        Me.lblText.Location = New System.Drawing.Point(35, 29)
        Me.lblText.Name = "lblText"
        Me.lblText.Size = New System.Drawing.Size(31, 13)
        Me.lblText.TabIndex = 1
        Me.lblText.Text = "Text:"
        '
        'tbxControlText
        '
        Me.tbxControlText.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel4.SetColumnSpan(Me.tbxControlText, 2)
        Me.tbxControlText.Location = New System.Drawing.Point(72, 26)
        Me.tbxControlText.Name = "tbxControlText"
        Me.tbxControlText.Size = New System.Drawing.Size(81, 20)
        Me.tbxControlText.TabIndex = 10
        '
        'lblColor
        '
        Me.lblColor.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblColor.AutoSize = True
        Me.lblColor.Location = New System.Drawing.Point(6, 56)
        Me.lblColor.Name = "lblColor"
        Me.lblColor.Size = New System.Drawing.Size(60, 13)
        Me.lblColor.TabIndex = 3
        Me.lblColor.Text = "Color/Font:"
        '
        'lblFieldName
        '
        Me.lblFieldName.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblFieldName.AutoSize = True
        Me.lblFieldName.Location = New System.Drawing.Point(3, 84)
        Me.lblFieldName.Name = "lblFieldName"
        Me.lblFieldName.Size = New System.Drawing.Size(63, 13)
        Me.lblFieldName.TabIndex = 5
        Me.lblFieldName.Text = "Field Name:"
        '
        'cboControlFieldName
        '
        Me.cboControlFieldName.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel4.SetColumnSpan(Me.cboControlFieldName, 2)
        Me.cboControlFieldName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboControlFieldName.FormattingEnabled = True
        Me.cboControlFieldName.Location = New System.Drawing.Point(72, 80)
        Me.cboControlFieldName.Name = "cboControlFieldName"
        Me.cboControlFieldName.Size = New System.Drawing.Size(81, 21)
        Me.cboControlFieldName.TabIndex = 12
        '
        'btnFont
        '
        Me.btnFont.BackgroundImage = CType(resources.GetObject("btnFont.BackgroundImage"), System.Drawing.Image)
        Me.btnFont.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnFont.Location = New System.Drawing.Point(128, 52)
        Me.btnFont.Name = "btnFont"
        Me.btnFont.Size = New System.Drawing.Size(25, 22)
        Me.btnFont.TabIndex = 11
        Me.btnFont.UseVisualStyleBackColor = True
        '
        'lblFontSample
        '
        Me.lblFontSample.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblFontSample.AutoSize = True
        Me.lblFontSample.Location = New System.Drawing.Point(76, 56)
        Me.lblFontSample.Name = "lblFontSample"
        Me.lblFontSample.Size = New System.Drawing.Size(42, 13)
        Me.lblFontSample.TabIndex = 13
        Me.lblFontSample.Text = "Sample"
        '
        'Label7
        '
        Me.Label7.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(38, 130)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(28, 13)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Left:"
        '
        'Label12
        '
        Me.Label12.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(25, 208)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(41, 13)
        Me.Label12.TabIndex = 17
        Me.Label12.Text = "Height:"
        '
        'Label10
        '
        Me.Label10.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(37, 156)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(29, 13)
        Me.Label10.TabIndex = 15
        Me.Label10.Text = "Top:"
        '
        'Label11
        '
        Me.Label11.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(28, 182)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(38, 13)
        Me.Label11.TabIndex = 16
        Me.Label11.Text = "Width:"
        '
        'tbxLeft
        '
        Me.tbxLeft.Location = New System.Drawing.Point(72, 127)
        Me.tbxLeft.Name = "tbxLeft"
        Me.tbxLeft.Size = New System.Drawing.Size(50, 20)
        Me.tbxLeft.TabIndex = 13
        '
        'tbxHeight
        '
        Me.tbxHeight.Location = New System.Drawing.Point(72, 205)
        Me.tbxHeight.Name = "tbxHeight"
        Me.tbxHeight.Size = New System.Drawing.Size(50, 20)
        Me.tbxHeight.TabIndex = 16
        '
        'tbxWidth
        '
        Me.tbxWidth.Location = New System.Drawing.Point(72, 179)
        Me.tbxWidth.Name = "tbxWidth"
        Me.tbxWidth.Size = New System.Drawing.Size(50, 20)
        Me.tbxWidth.TabIndex = 15
        '
        'tbxTop
        '
        Me.tbxTop.Location = New System.Drawing.Point(72, 153)
        Me.tbxTop.Name = "tbxTop"
        Me.tbxTop.Size = New System.Drawing.Size(50, 20)
        Me.tbxTop.TabIndex = 14
        '
        'Label13
        '
        Me.Label13.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(32, 23)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(34, 1)
        Me.Label13.TabIndex = 18
        Me.Label13.Text = "Type:"
        '
        'lblType
        '
        Me.lblType.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblType.AutoSize = True
        Me.TableLayoutPanel4.SetColumnSpan(Me.lblType, 2)
        Me.lblType.Location = New System.Drawing.Point(72, 23)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(19, 1)
        Me.lblType.TabIndex = 19
        Me.lblType.Text = "***"
        '
        'frmSurveyEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(498, 344)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(350, 350)
        Me.Name = "frmSurveyEditor"
        Me.Text = "Survey Editor"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.pbxGraphic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnLabel As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnTextbox As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnCheckbox As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRadioButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnCombobox As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnListbox As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnVoiceRecorder As System.Windows.Forms.ToolStripButton
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportSurveyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportSurveyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SurveyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewFormToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteFormToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents lbxForms As System.Windows.Forms.ListBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbxFrmName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboCollectionType As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbxFeatureClass As System.Windows.Forms.TextBox
    Friend WithEvents btnLoadFeatureClass As System.Windows.Forms.Button
    Friend WithEvents btnLoadGraphic As System.Windows.Forms.Button
    Friend WithEvents pbxGraphic As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents tbxControlText As System.Windows.Forms.TextBox
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents btnFont As System.Windows.Forms.Button
    Friend WithEvents lblFontSample As System.Windows.Forms.Label
    Friend WithEvents lblFieldName As System.Windows.Forms.Label
    Friend WithEvents cboControlFieldName As System.Windows.Forms.ComboBox
    Friend WithEvents chkRelativePath As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tbxFeatureClassSpatialJoin As System.Windows.Forms.TextBox
    Friend WithEvents btnLoadFeatureClassSpatialJoin As System.Windows.Forms.Button
    Friend WithEvents chkRelativePathSpatialJoin As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents tbxLeft As System.Windows.Forms.TextBox
    Friend WithEvents tbxHeight As System.Windows.Forms.TextBox
    Friend WithEvents tbxWidth As System.Windows.Forms.TextBox
    Friend WithEvents tbxTop As System.Windows.Forms.TextBox
    Friend WithEvents DuplicateFormToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents lblType As System.Windows.Forms.Label
End Class
