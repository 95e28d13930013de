<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRealTimeProperties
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.cboWidth = New System.Windows.Forms.ComboBox
        Me.cboSize = New System.Windows.Forms.ComboBox
        Me.pbxPreview = New System.Windows.Forms.PictureBox
        Me.cbxShowPanWindow = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.cbxAutoStartLog = New System.Windows.Forms.CheckBox
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.pbxPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.cboWidth, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.cboSize, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.pbxPreview, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.cbxShowPanWindow, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.cbxAutoStartLog, 0, 5)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 7
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(334, 212)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FlowLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.FlowLayoutPanel1, 3)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnOK)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnCancel)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(86, 169)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(162, 29)
        Me.FlowLayoutPanel1.TabIndex = 0
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(3, 3)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(84, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(45, 55)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Size %"
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(5, 12)
        Me.Label2.Margin = New System.Windows.Forms.Padding(5, 12, 3, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(78, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Pan Window"
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(48, 85)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Width"
        '
        'cboWidth
        '
        Me.cboWidth.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboWidth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWidth.FormattingEnabled = True
        Me.cboWidth.Items.AddRange(New Object() {"0", "1", "1.5", "2", "3", "4", "5"})
        Me.cboWidth.Location = New System.Drawing.Point(89, 78)
        Me.cboWidth.Name = "cboWidth"
        Me.cboWidth.Size = New System.Drawing.Size(98, 21)
        Me.cboWidth.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.cboWidth, "Width of Pan Window Line")
        '
        'cboSize
        '
        Me.cboSize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSize.FormattingEnabled = True
        Me.cboSize.Items.AddRange(New Object() {"100", "95", "90", "85", "80", "75", "70", "65", "60", "55", "50"})
        Me.cboSize.Location = New System.Drawing.Point(89, 51)
        Me.cboSize.Name = "cboSize"
        Me.cboSize.Size = New System.Drawing.Size(98, 21)
        Me.cboSize.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cboSize, "Size of Pan Window as a Percent of the Visible Map Extent")
        '
        'pbxPreview
        '
        Me.pbxPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbxPreview.Location = New System.Drawing.Point(200, 53)
        Me.pbxPreview.Margin = New System.Windows.Forms.Padding(10, 5, 10, 5)
        Me.pbxPreview.Name = "pbxPreview"
        Me.TableLayoutPanel1.SetRowSpan(Me.pbxPreview, 2)
        Me.pbxPreview.Size = New System.Drawing.Size(124, 50)
        Me.pbxPreview.TabIndex = 9
        Me.pbxPreview.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pbxPreview, "Click to Change Color")
        '
        'cbxShowPanWindow
        '
        Me.cbxShowPanWindow.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cbxShowPanWindow.AutoSize = True
        Me.cbxShowPanWindow.Checked = True
        Me.cbxShowPanWindow.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TableLayoutPanel1.SetColumnSpan(Me.cbxShowPanWindow, 2)
        Me.cbxShowPanWindow.Location = New System.Drawing.Point(25, 28)
        Me.cbxShowPanWindow.Margin = New System.Windows.Forms.Padding(25, 3, 3, 3)
        Me.cbxShowPanWindow.Name = "cbxShowPanWindow"
        Me.cbxShowPanWindow.Size = New System.Drawing.Size(117, 17)
        Me.cbxShowPanWindow.TabIndex = 0
        Me.cbxShowPanWindow.Text = "Show Pan Window"
        Me.cbxShowPanWindow.UseVisualStyleBackColor = True
        Me.cbxShowPanWindow.Visible = False
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(5, 120)
        Me.Label4.Margin = New System.Windows.Forms.Padding(5, 12, 3, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(52, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Log File"
        '
        'cbxAutoStartLog
        '
        Me.cbxAutoStartLog.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cbxAutoStartLog.AutoSize = True
        Me.cbxAutoStartLog.Checked = True
        Me.cbxAutoStartLog.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TableLayoutPanel1.SetColumnSpan(Me.cbxAutoStartLog, 2)
        Me.cbxAutoStartLog.Location = New System.Drawing.Point(25, 136)
        Me.cbxAutoStartLog.Margin = New System.Windows.Forms.Padding(25, 3, 3, 3)
        Me.cbxAutoStartLog.Name = "cbxAutoStartLog"
        Me.cbxAutoStartLog.Size = New System.Drawing.Size(162, 17)
        Me.cbxAutoStartLog.TabIndex = 3
        Me.cbxAutoStartLog.Text = "Auto Start Log File Collection"
        Me.cbxAutoStartLog.UseVisualStyleBackColor = True
        '
        'frmRealTimeProperties
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(334, 212)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.MinimumSize = New System.Drawing.Size(350, 250)
        Me.Name = "frmRealTimeProperties"
        Me.Text = "Real Time Properties"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        CType(Me.pbxPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Public WithEvents cboWidth As System.Windows.Forms.ComboBox
    Public WithEvents cboSize As System.Windows.Forms.ComboBox
    Friend WithEvents pbxPreview As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cbxShowPanWindow As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents cbxAutoStartLog As System.Windows.Forms.CheckBox
End Class
