Imports ESRI.ArcGIS.Geodatabase

''' <summary>
''' One editor window for the whole survey. It is hidden, not closed, so the same instance is
''' reused.
''' </summary>
Public Class frmSurveyEditor

    'Default constructor
    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Loading Functions"
    ''' <summary>
    ''' Rebuilds the form list from the survey, creating an empty survey if there is none, and
    ''' reselects the active form.
    ''' </summary>
    Public Sub Forms_Load()
        Dim frm As clsForm
        Dim intSelectedIndex As Integer = 0

        Try
            lbxForms.Items.Clear()

            If m_clsSurvey Is Nothing Then m_clsSurvey = New clsSurvey

            'Add any new forms to the listbox
            For Each frm In m_clsSurvey.Forms
                lbxForms.Items.Add(frm.Text)
            Next
            ' The list is sorted, so a form added after the active one can move it: it is found by name.
            If Not m_clsSurvey.ActiveForm Is Nothing Then intSelectedIndex = Math.Max(0, lbxForms.Items.IndexOf(m_clsSurvey.ActiveForm.Text))

            ' After Clear nothing is selected, so this always raises SelectedIndexChanged, which
            ' shows the form.
            If lbxForms.Items.Count > 0 Then lbxForms.SelectedIndex = intSelectedIndex
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

#End Region

#Region "Form Functions"
    Private Sub Form_Delete()
        Try
            If lbxForms.SelectedIndex = -1 Then
                MessageBox.Show("You must first select a form to delete.", "Select Form", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' ActiveForm follows the selected list item through Form_ShowSelected, so the name in
            ' the prompt is the one deleted below.
            If MessageBox.Show("Are you sure you want to delete " & m_clsSurvey.ActiveForm.Text & "?", "Delete Form", MessageBoxButtons.YesNo) = DialogResult.No Then Exit Sub

            'Hide the active form
            m_clsSurvey.ActiveForm.Visible = False

            'Remove the form from the survey
            If m_clsSurvey.Form_Delete(lbxForms.SelectedItem.ToString) = True Then
                ' Removing the selected item clears the selection. When forms remain, the first
                ' one is then selected and shown. When none remain, nothing is selected.
                lbxForms.Items.Remove(lbxForms.SelectedItem)

                If lbxForms.Items.Count > 0 Then lbxForms.SelectedIndex = 0
            End If
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Private Sub Form_Duplicate()
        Try
            ' The copy is built from the active form's XML, so it carries only what XMLElement
            ' writes out.
            Dim frm As New clsForm(m_clsSurvey.ActiveForm.XMLElement())

            m_clsSurvey.Form_AddExisting(frm)

            lbxForms.Items.Add(frm.Text)
            ' The list is sorted, so the new entry is selected by its text, not by the index Add
            ' returned.
            lbxForms.SelectedItem = frm.Text

            Form_ShowSelected()
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Private Sub Form_CreateNew()
        Try
            Dim frm As clsForm = m_clsSurvey.Form_AddNew
            lbxForms.Items.Add(frm.Text)
            ' The list is sorted, so the new entry is selected by its text, not by its position.
            lbxForms.SelectedItem = frm.Text

            Form_ShowSelected()
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the current design form, shows the selected one at the same screen position in design
    ''' mode, and activates its first survey control.
    ''' </summary>
    Private Sub Form_ShowSelected()
        Try
            If lbxForms.SelectedItem Is Nothing Then Exit Sub

            Dim intTop As Integer = 0
            Dim intLeft As Integer = 0

            With m_clsSurvey
                'Clean up the active form if it exists
                If Not .ActiveForm Is Nothing Then
                    'Save the top and left positions
                    intTop = .ActiveForm.Top
                    intLeft = .ActiveForm.Left

                    .ActiveForm.Visible = False
                End If

                'Set the new form as active
                .ActiveForm = .Form(lbxForms.SelectedItem.ToString)

                'Set the top and left positions (if they were previously set)
                If intTop <> 0 Then
                    .ActiveForm.Top = intTop
                    .ActiveForm.Left = intLeft

                    ' Top and Left set before Show are ignored unless StartPosition is Manual.
                    .ActiveForm.StartPosition = FormStartPosition.Manual
                End If

                ' Properties are loaded before Show, so the panel is filled before the design form
                ' appears.
                Form_LoadProperties()

                ' With the editor as owner, the design form stays above it and minimizes with it.
                .ActiveForm.Owner = Me
                .ActiveForm.Design_Mode = True
                .ActiveForm.Show()

                'Activate the first survey control on the selected form
                For Each ctl As Control In m_clsSurvey.ActiveForm.Controls
                    ' Controls is kept front-most first, so this activates the front-most survey
                    ' control. Form_AddControl brings each new control to the front.
                    If TypeOf ctl Is clsButton Or _
                        TypeOf ctl Is clsCheckbox Or _
                        TypeOf ctl Is clsCombobox Or _
                        TypeOf ctl Is clsLabel Or _
                        TypeOf ctl Is clsListbox Or _
                        TypeOf ctl Is clsTextbox Or _
                        TypeOf ctl Is clsVoiceRecorder Then

                        .ActiveForm.ActiveControl_Survey = ctl
                        .ActiveForm.Control_Activate(ctl)
                        Exit For
                    End If
                Next ctl
            End With

            ' Show activates the design form, so focus is handed back to the editor.
            Me.Focus()
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Private Sub Form_AddControl(ByVal ctl As Control)

        Try
            'Reposition the control so that it's visible
            ctl.ForeColor = Color.Black
            ' This centres the control. For example, a form 300 wide and a control 100 wide give
            ' Left = 150 - 50 = 100.
            ctl.Left = CInt((m_clsSurvey.ActiveForm.Width / 2) - (ctl.Width / 2))
            ctl.Top = CInt((m_clsSurvey.ActiveForm.Height / 2) - (ctl.Height / 2))

            'Add the control to the form
            m_clsSurvey.ActiveForm.Controls.Add(ctl)

            'Bring it to the front
            ctl.BringToFront()

            'Set the event listeners on the control so that the form knows when it is changed
            m_clsSurvey.ActiveForm.Control_SetListeners(ctl)
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the active form's settings into the form property boxes.
    ''' </summary>
    Private Sub Form_LoadProperties()
        Try
            tbxFrmName.Text = m_clsSurvey.ActiveForm.Text
            cboCollectionType.Text = m_clsSurvey.ActiveForm.CollectionType
            tbxFeatureClass.Text = m_clsSurvey.ActiveForm.FeatureClassPath
            ' Colours the feature class path to show whether it opens.
            FeatureClass_Verify(True)
            pbxGraphic.BackgroundImage = m_clsSurvey.ActiveForm.ToolGraphic

            chkRelativePath.Checked = m_clsSurvey.ActiveForm.RelativePath

            'Spatial Join
            tbxFeatureClassSpatialJoin.Text = m_clsSurvey.ActiveForm.FeatureClassPathSpatialJoin
            chkRelativePathSpatialJoin.Checked = m_clsSurvey.ActiveForm.RelativePathSpatialJoin

        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Private Sub Form_Properties_SetEnabled()
        Try
            ' The form property boxes are enabled only while a form is selected.
            Dim blnIsTrue As Boolean = (lbxForms.SelectedIndex > -1)

            tbxFrmName.Enabled = blnIsTrue
            cboCollectionType.Enabled = blnIsTrue
            tbxFeatureClass.Enabled = blnIsTrue
            btnLoadFeatureClass.Enabled = blnIsTrue
            chkRelativePath.Enabled = blnIsTrue
            tbxFeatureClassSpatialJoin.Enabled = blnIsTrue
            btnLoadFeatureClassSpatialJoin.Enabled = blnIsTrue
            chkRelativePathSpatialJoin.Enabled = blnIsTrue
            btnLoadGraphic.Enabled = blnIsTrue
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub
#End Region

#Region "Control Functions"
    ''' <summary>
    ''' Fills the field list with the active feature class fields that suit the given control, and
    ''' selects the one the control is bound to.
    ''' </summary>
    Public Sub Control_LoadFields(ByVal aFormControl As Control)
        Try
            Dim arrList As New ArrayList
            Dim intSelectedIndex As Integer

            ' The blank entry at index 0 lets a control be left unbound. It is also the fallback
            ' selection when the control's field is not in the list, so the list is never empty.
            arrList.Add(New ValueDescriptionPair(-1, "", "", ""))

            Dim featCls As IFeatureClass = m_clsSurvey.ActiveForm.FeatureClass
            If Not featCls Is Nothing Then

                Dim featClsFieldName As String = ""
                If TypeOf aFormControl Is ComboBox Then
                    featClsFieldName = CType(aFormControl, clsCombobox).FieldName
                ElseIf TypeOf aFormControl Is clsListbox Then
                    featClsFieldName = CType(aFormControl, clsListbox).FieldName
                ElseIf TypeOf aFormControl Is clsRadioButton Then
                    featClsFieldName = CType(aFormControl, clsRadioButton).FieldName
                ElseIf TypeOf aFormControl Is clsCheckbox Then
                    featClsFieldName = CType(aFormControl, clsCheckbox).FieldName
                ElseIf TypeOf aFormControl Is clsTextbox Then
                    featClsFieldName = CType(aFormControl, clsTextbox).FieldName
                ElseIf TypeOf aFormControl Is clsVoiceRecorder Then
                    featClsFieldName = CType(aFormControl, clsVoiceRecorder).FieldName
                ElseIf TypeOf aFormControl Is clsLabel Then
                    featClsFieldName = CType(aFormControl, clsLabel).FieldName
                End If

                ' If no field matches the control's FieldName, the selection stays on the blank
                ' entry.
                intSelectedIndex = 0

                'Loop through all the attributes in the feature class and add any that
                'match the types for the control selected
                For i As Integer = 0 To featCls.Fields.FieldCount - 1
                    Dim fld As IField = featCls.Fields.Field(i)

                    ' Each control type accepts only some fields. Combobox and listbox need a
                    ' coded-value domain. Checkbox needs a string field with no domain. Textbox
                    ' and radio button take numeric or string fields without a coded-value domain.
                    ' Label takes anything but blob, geometry and raster. Voice recorder takes
                    ' strings only.
                    If TypeOf aFormControl Is clsCombobox Or TypeOf aFormControl Is clsListbox Then
                        If fld.Domain Is Nothing Then
                            Continue For
                        ElseIf fld.Domain.Type <> esriDomainType.esriDTCodedValue Then
                            Continue For
                        End If
                    ElseIf TypeOf aFormControl Is clsCheckbox Then
                        If fld.Type <> esriFieldType.esriFieldTypeString Then
                            Continue For
                        ElseIf Not fld.Domain Is Nothing Then
                            Continue For
                        End If
                    ElseIf TypeOf aFormControl Is clsTextbox Or TypeOf aFormControl Is clsRadioButton Then
                        If Not fld.Domain Is Nothing Then
                            If fld.Domain.Type = esriDomainType.esriDTCodedValue Then Continue For
                        End If

                        If fld.Type <> esriFieldType.esriFieldTypeDouble And _
                            fld.Type <> esriFieldType.esriFieldTypeInteger And _
                            fld.Type <> esriFieldType.esriFieldTypeSingle And _
                            fld.Type <> esriFieldType.esriFieldTypeSmallInteger And _
                            fld.Type <> esriFieldType.esriFieldTypeString Then Continue For
                    ElseIf TypeOf aFormControl Is clsLabel Then
                        If fld.Type = esriFieldType.esriFieldTypeBlob Or _
                        fld.Type = esriFieldType.esriFieldTypeGeometry Or _
                        fld.Type = esriFieldType.esriFieldTypeRaster Then Continue For
                    ElseIf TypeOf aFormControl Is clsVoiceRecorder Then
                        If fld.Type <> esriFieldType.esriFieldTypeString Then Continue For
                    End If

                    'If it gets to this point, it's good to be added to the combobox
                    arrList.Add(New ValueDescriptionPair(i, fld.Name, fld.Name, ""))

                    ' The match ignores case, so "NAME" on the control selects the field "Name".
                    If featClsFieldName.ToLower = fld.Name.ToLower Then intSelectedIndex = arrList.Count - 1
                Next
            End If

            ' DataSource is cleared before Items is touched, because Windows Forms refuses to
            ' change Items while a DataSource is bound.
            cboControlFieldName.DataSource = Nothing
            cboControlFieldName.Items.Clear()
            cboControlFieldName.Items.AddRange(arrList.ToArray)

            If arrList.Count > 0 Then cboControlFieldName.SelectedIndex = intSelectedIndex
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows only the property boxes that apply to the active control's type, then loads its fields
    ''' and position.
    ''' </summary>
    Public Sub Control_LoadProperties()
        Try

            Dim ctl As Control = m_clsSurvey.ActiveForm.ActiveControl_Survey
            If ctl Is Nothing Then Exit Sub

            ' The first matching type wins. A survey control deriving from one of these base types
            ' takes that branch, not a later one.
            If TypeOf (ctl) Is Button Then
                lblText.Visible = False
                tbxControlText.Visible = False
                lblFieldName.Visible = False
                cboControlFieldName.Visible = False
                tbxWidth.Enabled = True
                tbxHeight.Enabled = True
            ElseIf TypeOf (ctl) Is Label Then
                lblText.Visible = True
                tbxControlText.Visible = True
                lblFieldName.Visible = True
                cboControlFieldName.Visible = True
                tbxWidth.Enabled = False
                tbxHeight.Enabled = False
            ElseIf TypeOf (ctl) Is CheckBox Then
                lblText.Visible = True
                tbxControlText.Visible = True
                lblFieldName.Visible = True
                cboControlFieldName.Visible = True
                tbxWidth.Enabled = False
                tbxHeight.Enabled = False
            ElseIf TypeOf (ctl) Is ComboBox Then
                lblText.Visible = False
                tbxControlText.Visible = False
                lblFieldName.Visible = True
                cboControlFieldName.Visible = True
                tbxWidth.Enabled = True
                tbxHeight.Enabled = False
            ElseIf TypeOf (ctl) Is ListBox Then
                lblText.Visible = False
                tbxControlText.Visible = False
                lblFieldName.Visible = True
                cboControlFieldName.Visible = True
                tbxWidth.Enabled = True
                tbxHeight.Enabled = True
            ElseIf TypeOf (ctl) Is RadioButton Then
                lblText.Visible = True
                tbxControlText.Visible = True
                lblFieldName.Visible = True
                cboControlFieldName.Visible = True
                tbxWidth.Enabled = False
                tbxHeight.Enabled = False
            ElseIf TypeOf (ctl) Is TextBox Then
                lblText.Visible = False
                tbxControlText.Visible = False
                lblFieldName.Visible = True
                cboControlFieldName.Visible = True
                tbxWidth.Enabled = True
                tbxHeight.Enabled = True
            ElseIf TypeOf (ctl) Is clsVoiceRecorder Then
                lblText.Visible = False
                tbxControlText.Visible = False
                lblFieldName.Visible = True
                cboControlFieldName.Visible = True
                tbxWidth.Enabled = False
                tbxHeight.Enabled = False
            End If

            If tbxControlText.Visible = True Then tbxControlText.Text = ctl.Text

            lblFontSample.Font = ctl.Font
            lblFontSample.ForeColor = ctl.ForeColor
            ' Tag must be set. A Nothing Tag throws here, and then neither the field list nor the
            ' location boxes are refreshed.
            lblFontSample.Text = ctl.Tag.ToString

            Control_LoadFields(ctl)

            Control_UpdateLocationTextboxes()
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the active control's bounds into the four location boxes.
    ''' </summary>
    Public Sub Control_UpdateLocationTextboxes()
        Dim ctl As Control

        Try
            ctl = m_clsSurvey.ActiveForm.ActiveControl_Survey

            If ctl Is Nothing Then Exit Sub

            tbxLeft.Text = ctl.Left.ToString
            tbxTop.Text = ctl.Top.ToString
            tbxWidth.Text = ctl.Width.ToString
            tbxHeight.Text = ctl.Height.ToString
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the four location boxes to the active control.
    ''' </summary>
    Public Sub Control_UpdateLocationControl()
        Dim ctl As Control

        Try
            ctl = m_clsSurvey.ActiveForm.ActiveControl_Survey
            If ctl Is Nothing Then Exit Sub

            ' Each box must hold an integer string. A non-numeric box throws and leaves the
            ' earlier properties already applied. CInt rounds halves to even, so "12.5" becomes
            ' 12.
            ctl.Left = CInt(tbxLeft.Text)
            ctl.Top = CInt(tbxTop.Text)
            ctl.Width = CInt(tbxWidth.Text)
            ctl.Height = CInt(tbxHeight.Text)

            ' The picture box and the radio group are updated after the new bounds are set, and
            ' the form is auto-sized last so it fits the final size.
            m_clsSurvey.ActiveForm.Control_UpdatePictureBox(ctl)

            If TypeOf ctl Is clsRadioButton Then
                If TypeOf ctl.Parent Is GroupBox Then
                    m_clsSurvey.ActiveForm.Control_Groupbox_Resize(CType(ctl.Parent, GroupBox))
                End If
            End If

            m_clsSurvey.ActiveForm.Form_AutoSize(False)
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub
#End Region

#Region "Form Events"
    Private Sub frmSurveyEditor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Both windows are hidden before the close is cancelled. Otherwise the design form
            ' would stay on screen while the editor is gone.
            Me.Hide()
            If Not m_clsSurvey Is Nothing Then
                If Not m_clsSurvey.ActiveForm Is Nothing Then
                    m_clsSurvey.ActiveForm.Hide()
                End If
            End If

            ' Closing is always cancelled, so this window and its survey state outlive the close
            ' button. It is only hidden, and showing it again goes through VisibleChanged, which
            ' rebuilds the form list.
            e.Cancel = True
        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmSurveyEditor_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Try
            ' The form list is rebuilt only on show, but the document is marked dirty on both show
            ' and hide.
            If Me.Visible = True Then Forms_Load()

            'Set the document as dirty if any changes are made in the interface
            Document_SetDirty()
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Menu Strip Events"
    Private Sub ExportSurveyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportSurveyToolStripMenuItem.Click
        Survey_Export()
    End Sub

    Private Sub ImportSurveyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportSurveyToolStripMenuItem.Click
        Survey_Import()
    End Sub

    Private Sub NewFormToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewFormToolStripMenuItem.Click
        Form_CreateNew()
    End Sub

    Private Sub DeleteFormToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteFormToolStripMenuItem.Click
        Form_Delete()
    End Sub

    Private Sub DuplicateFormToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DuplicateFormToolStripMenuItem.Click
        Form_Duplicate()
    End Sub
#End Region

#Region "Toolstrip Events"
    Private Sub ToolStrip1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ToolStrip1.Paint

    End Sub

    Private Sub btnLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLabel.Click
        ' The position given here is overwritten by the centring in Form_AddControl.
        Form_AddControl(New clsLabel("Label", 0, 0))
    End Sub

    Private Sub btnTextbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTextbox.Click
        Form_AddControl(New clsTextbox)
    End Sub

    Private Sub btnCheckbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheckbox.Click
        Form_AddControl(New clsCheckbox("Checkbox", 0, 0))
    End Sub

    Private Sub btnRadioButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRadioButton.Click
        Form_AddControl(New clsRadioButton("RadioButton", 0, 0))
    End Sub

    Private Sub btnCombobox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCombobox.Click
        Form_AddControl(New clsCombobox("Combobox", 0, 0, 50))
    End Sub

    Private Sub btnListbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnListbox.Click
        Form_AddControl(New clsListbox(0, 0, 50, 50, Nothing))
    End Sub

    Private Sub btnVoiceRecorder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVoiceRecorder.Click
        Form_AddControl(New clsVoiceRecorder)
    End Sub
#End Region

#Region "Control Form Events"
    Private Sub tbxControlText_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxControlText.Leave
        ' With no survey, form or control chosen there is nothing to name.
        If m_clsSurvey Is Nothing OrElse m_clsSurvey.ActiveForm Is Nothing OrElse m_clsSurvey.ActiveForm.ActiveControl_Survey Is Nothing Then Exit Sub
        ' Buttons have no editable text in this panel.
        If TypeOf (m_clsSurvey.ActiveForm.ActiveControl_Survey) Is Button Then Exit Sub

        ' Empty text is replaced with "***", so a control never ends up with no visible text.
        If tbxControlText.Text = "" Then tbxControlText.Text = "***"

        m_clsSurvey.ActiveForm.ActiveControl_Survey.Text = tbxControlText.Text
    End Sub

    Private Sub btnFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFont.Click
        Try
            Dim fontdialog1 As New System.Windows.Forms.FontDialog

            fontdialog1.ShowColor = True

            fontdialog1.Font = m_clsSurvey.ActiveForm.ActiveControl_Survey.Font
            fontdialog1.Color = m_clsSurvey.ActiveForm.ActiveControl_Survey.ForeColor

            If fontdialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                lblFontSample.Font = fontdialog1.Font
                lblFontSample.ForeColor = fontdialog1.Color

                m_clsSurvey.ActiveForm.ActiveControl_Survey.Font = fontdialog1.Font
                m_clsSurvey.ActiveForm.ActiveControl_Survey.ForeColor = fontdialog1.Color
            End If

            ' This runs even when the dialog is cancelled. It writes the four location boxes back
            ' onto the control and re-runs the form auto-size.
            Control_UpdateLocationControl()
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub
#End Region

#Region "Form Controls"

    Private Sub lbxForms_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lbxForms.KeyUp
        If e.KeyCode = Keys.Delete Then Form_Delete()
    End Sub

    Private Sub lbxForms_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbxForms.SelectedIndexChanged
        Form_Properties_SetEnabled()
        Form_ShowSelected()

        ' This runs on every selection change, including those caused by Forms_Load, New,
        ' Duplicate and Delete.
        m_UpdateToolbarCombobox = True
    End Sub

    Private Sub tbxFrmName_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxFrmName.Leave
        Try
            ' An unchanged name is skipped, so simply leaving the box never triggers a rename.
            If m_clsSurvey.ActiveForm.Text = tbxFrmName.Text Then Exit Sub

            ' The list shows the name Form_Rename returns, not the raw typed text.
            Dim str As String = m_clsSurvey.Form_Rename(m_clsSurvey.ActiveForm.Text, tbxFrmName.Text)

            'Update the name in the listbox
            lbxForms.Items.Item(lbxForms.SelectedIndex) = str
            ' Mono re-sorts the list here but keeps the selected index, so the name is selected again.
            lbxForms.SelectedItem = str
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Private Sub cboCollectionType_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCollectionType.Leave
        m_clsSurvey.ActiveForm.CollectionType = cboCollectionType.Text
    End Sub

    ''' <summary>
    ''' Colours the path box red when its feature class does not open and green when it does. The
    ''' same result is returned as a Boolean, and False also comes back if an exception is caught.
    ''' </summary>
    Private Function FeatureClass_Verify(Optional ByVal isMainFeatureClass As Boolean = True) As Boolean
        Try
            If isMainFeatureClass = True Then
                If m_clsSurvey.ActiveForm.FeatureClass Is Nothing Then
                    tbxFeatureClass.ForeColor = Color.Red
                    Return False
                Else
                    tbxFeatureClass.ForeColor = Color.Green
                    Return True
                End If
            Else
                If m_clsSurvey.ActiveForm.FeatureClassSpatialJoin Is Nothing Then
                    tbxFeatureClassSpatialJoin.ForeColor = Color.Red
                    Return False
                Else
                    tbxFeatureClassSpatialJoin.ForeColor = Color.Green
                    Return True
                End If
            End If
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Function

    Private Sub btnLoadGraphic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadGraphic.Click
        Try
            Dim openFD As New OpenFileDialog

            If openFD.ShowDialog <> System.Windows.Forms.DialogResult.OK Then Exit Sub
            If openFD.FileName Is Nothing Or openFD.FileName = System.String.Empty Then Exit Sub

            ' Read from memory, so the image file is not held open while the image is in use.
            pbxGraphic.BackgroundImage = Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(openFD.FileName)))

            m_clsSurvey.ActiveForm.ToolGraphic = pbxGraphic.BackgroundImage

            'Update the image in ArcMap
            Button_SetImage(m_clsSurvey.ActiveForm.Text, m_clsSurvey.ActiveForm.ToolGraphic, m_clsSurvey.ActiveForm.CollectionType)
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Private Sub btnLoadFeatureClass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadFeatureClass.Click
        Try
            Dim fc As IFeatureClass = FeatureClass_GetFromPrompt("", False)
            If fc Is Nothing Then Exit Sub

            Dim path As String = ""
            Dim fileName As String = ""

            FeatureClass_GetPath(fc, path, fileName)

            If chkRelativePath.Checked Then path = FeatureClass_GetRelativePath(path)
            ' An empty folder leaves the stored path unchanged. A folder "C:\data\a.gdb" and the
            ' name "roads" store "C:\data\a.gdb\roads".
            If path <> "" Then m_clsSurvey.ActiveForm.FeatureClassPath = path & "\" & fileName
            tbxFeatureClass.Text = m_clsSurvey.ActiveForm.FeatureClassPath

            FeatureClass_Verify(True)

            ' Controls are refreshed only when the new path opens a feature class.
            If Not m_clsSurvey.ActiveForm.FeatureClass Is Nothing Then
                m_clsSurvey.ActiveForm.Controls_Refresh(Nothing)
                m_frmSurveyEditor.Control_LoadProperties()
            End If

        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Private Sub btnLoadFeatureClassSpatialJoin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadFeatureClassSpatialJoin.Click
        Try
            Dim fc As IFeatureClass = FeatureClass_GetFromPrompt("", True)
            If fc Is Nothing Then Exit Sub

            Dim path As String = ""
            Dim fileName As String = ""

            FeatureClass_GetPath(fc, path, fileName)

            'Since shapefiles are not included in feature class paths, add it to the filename
            If IO.File.Exists(path & "\" & fileName & ".shp") Then fileName &= ".shp"

            If chkRelativePathSpatialJoin.Checked Then path = FeatureClass_GetRelativePath(path)
            If path <> "" Then m_clsSurvey.ActiveForm.FeatureClassPathSpatialJoin = path & "\" & fileName

            tbxFeatureClassSpatialJoin.Text = m_clsSurvey.ActiveForm.FeatureClassPathSpatialJoin

            FeatureClass_Verify(False)
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Private Sub chkRelativePath_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRelativePath.CheckedChanged
        Try
            m_clsSurvey.ActiveForm.RelativePath = chkRelativePath.Checked

            Dim strFilePath As String = m_clsSurvey.ActiveForm.FeatureClassPath
            Dim strFileName As String = ""

            'Update the filepath & filename
            If chkRelativePath.Checked Then
                ' Here the whole stored path, file name included, is made relative. The load
                ' buttons convert only the folder and then append the file name.
                strFilePath = FeatureClass_GetRelativePath(strFilePath)
            Else
                FeatureClass_GetPath(m_clsSurvey.ActiveForm.FeatureClass, strFilePath, strFileName)
                If strFilePath <> "" Then strFilePath &= "\" & strFileName
            End If

            tbxFeatureClass.Text = strFilePath

            m_clsSurvey.ActiveForm.FeatureClassPath = strFilePath

            FeatureClass_Verify(True)

            If Not m_clsSurvey.ActiveForm.FeatureClass Is Nothing Then
                m_clsSurvey.ActiveForm.Controls_Refresh(Nothing)
            End If
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Private Sub chkRelativePathSpatialJoin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRelativePathSpatialJoin.CheckedChanged
        Try
            m_clsSurvey.ActiveForm.RelativePathSpatialJoin = chkRelativePathSpatialJoin.Checked

            Dim strFilePath As String = m_clsSurvey.ActiveForm.FeatureClassPathSpatialJoin
            Dim strFileName As String = ""

            ' This is read before the path is rebuilt, because FeatureClass_GetPath returns the
            ' shapefile name without ".shp". The extension has to be put back afterwards.
            Dim isShape As Boolean = strFilePath.ToLower.EndsWith(".shp")

            'Update the filepath & filename
            If chkRelativePathSpatialJoin.Checked Then
                strFilePath = FeatureClass_GetRelativePath(strFilePath)
            Else
                FeatureClass_GetPath(m_clsSurvey.ActiveForm.FeatureClassSpatialJoin, strFilePath, strFileName)
                If strFilePath <> "" Then
                    ' The separator is added only when missing, so "C:\data\" and "C:\data" both
                    ' give "C:\data\roads".
                    If Not strFilePath.EndsWith("\") Then strFilePath &= "\"
                    strFilePath &= strFileName
                End If

                If isShape Then strFilePath &= ".shp"
            End If

            tbxFeatureClassSpatialJoin.Text = strFilePath

            m_clsSurvey.ActiveForm.FeatureClassPathSpatialJoin = strFilePath

            FeatureClass_Verify(False)
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Private Sub tbxFeatureClass_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbxFeatureClass.Leave
        ' The typed path is stored even when it does not open. The text is then shown in red.
        m_clsSurvey.ActiveForm.FeatureClassPath = tbxFeatureClass.Text
        FeatureClass_Verify(True)

        If Not m_clsSurvey.ActiveForm.FeatureClass Is Nothing Then
            m_clsSurvey.ActiveForm.Controls_Refresh(Nothing)
        End If

        m_frmSurveyEditor.Control_LoadProperties()
    End Sub

    Private Sub tbxFeatureClassSpatialJoin_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbxFeatureClassSpatialJoin.Leave
        Try
            m_clsSurvey.ActiveForm.FeatureClassPathSpatialJoin = tbxFeatureClassSpatialJoin.Text
            FeatureClass_Verify(False)
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub
    Private Sub cboControlFieldName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboControlFieldName.SelectedIndexChanged
        Try
            ' SelectedItem is Nothing while the list is being cleared and refilled.
            If cboControlFieldName.SelectedItem Is Nothing Then Exit Sub

            'Add the radiogroup to the active radio button
            If TypeOf m_clsSurvey.ActiveForm.ActiveControl_Survey Is clsRadioButton Then
                ' The field name is assigned before the button is passed to Control_AddToGroup.
                CType(m_clsSurvey.ActiveForm.ActiveControl_Survey, clsRadioButton).FieldName = cboControlFieldName.SelectedItem.ToString

                m_clsSurvey.ActiveForm.Control_AddToGroup(CType(m_clsSurvey.ActiveForm.ActiveControl_Survey, clsRadioButton))
            End If

            m_clsSurvey.ActiveForm.LoadActiveControl(CType(cboControlFieldName.SelectedItem, modArcMapCode.ValueDescriptionPair).Description, Nothing, True)
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

#End Region

#Region "Control Location Events"
    ''' <summary>
    ''' One handler serves all four boxes. Leaving any one of them reapplies all four values.
    ''' </summary>
    Private Sub LocationTextbox_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbxLeft.Leave, tbxTop.Leave, tbxWidth.Leave, tbxHeight.Leave
        Control_UpdateLocationControl()
    End Sub
#End Region

    ''' <summary>
    ''' Both this handler and the Leave handler write CollectionType.
    ''' </summary>
    Private Sub cboCollectionType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCollectionType.SelectedIndexChanged
        Try
            m_clsSurvey.ActiveForm.CollectionType = cboCollectionType.Text
            m_UpdateToolbarCombobox = True
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub
End Class
