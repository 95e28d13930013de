''' <summary>
''' Holds a data-entry form whose controls are tied to fields of a geodatabase feature class, and
''' lets that form be saved as a "form" XML element, rebuilt from one, and laid out by dragging and
''' resizing in design mode. When the form is rebuilt, ParseFromXML creates each control and passes
''' it through LoadActiveControl. LoadActiveControl uses the FeatureClass path settings to fill
''' domain lists, value ranges, length limits and defaults. The constructor then groups radio
''' buttons that share a field name into GroupBoxes. Showing the form attaches event handlers that
''' depend on m_DesignMode, and hiding it removes them and clears that flag. So design mode has to
''' be set before the form is shown. The mouse handlers share m_ActiveControl, baseX/baseY and
''' mouseClicked to move the selected control and resize it with PictureBox1.
''' </summary>
Public Class clsForm
    ''' <summary>
    ''' Only read and written through the collectionType XML attribute and the CollectionType
    ''' property.
    ''' </summary>
    Private m_CollectionType As String = "PEN"
    ''' <summary>
    ''' Each path is paired with the relative flag after it; the pair is handed to
    ''' modArcMapCode.FeatureClass_GetFromPath to open the feature class, and stays "" until set by
    ''' XML or a property.
    ''' </summary>
    Private m_FeatureClassPath As String = ""
    Private m_RelativePath As Boolean = False
    Private m_FeatureClassPathSpatialJoin As String = ""
    Private m_RelativePathSpatialJoin As Boolean = False
    ''' <summary>
    ''' Saved to XML as a string through ConvertImageToString, and also the source for the form's
    ''' window icon.
    ''' </summary>
    Private m_ToolGraphic As System.Drawing.Image = Nothing
    ''' <summary>
    ''' True only between a MouseDown and MouseUp on PictureBox1, so PictureBox1_MouseMove resizes
    ''' only while the handle is held.
    ''' </summary>
    Private mouseClicked As Boolean = False
    ''' <summary>
    ''' Cursor position within the dragged control at MouseDown; Control_MouseMove subtracts it from
    ''' later positions to get the drag distance.
    ''' </summary>
    Private baseX As Integer
    Private baseY As Integer
    ''' <summary>
    ''' Selects which handlers Control_SetListeners and Control_RemoveListeners work with, and is
    ''' reset to False whenever the form is hidden.
    ''' </summary>
    Private m_DesignMode As Boolean = False
    ''' <summary>
    ''' The control selected in the designer: the target of deletion, of resizing through
    ''' PictureBox1, and the default for LoadActiveControl.
    ''' </summary>
    Private m_ActiveControl As System.Windows.Forms.Control = Nothing
    Private m_TimeStamp As Date
    Private m_Feature As ESRI.ArcGIS.Geodatabase.IFeature = Nothing

#Region "CONSTRUCTORS"
    ''' <summary>
    ''' Builds the fixed starting layout and default tool graphic rather than loading anything from
    ''' XML.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        LoadDefaultControls()
        m_UpdateToolbarCombobox = True
    End Sub

    Public Sub New(ByVal aName As String)
        InitializeComponent()
        Me.Text = aName
        LoadDefaultControls()
        m_UpdateToolbarCombobox = True
    End Sub

    ''' <summary>
    ''' No default controls here: parsing must come first so that the radio buttons exist with their
    ''' field names before Control_Groupboxes_CreateForForm moves them into group boxes.
    ''' </summary>
    Public Sub New(ByVal e As System.Xml.Linq.XElement)
        InitializeComponent()
        ParseFromXML(e)
        Control_Groupboxes_CreateForForm(Me)
    End Sub
#End Region

#Region "PROPERTIES"
    ''' <summary>
    ''' Writes each form setting as an attribute and each supported control as a child element. If
    ''' anything throws, the error is reported and the element built up to that point is still
    ''' returned.
    ''' </summary>
    Public Function XMLElement() As System.Xml.Linq.XElement
        Dim anElement As New System.Xml.Linq.XElement("form")
        Try
            anElement.Add(New System.Xml.Linq.XAttribute("name", Me.Text))
            anElement.Add(New System.Xml.Linq.XAttribute("collectionType", m_CollectionType))
            anElement.Add(New System.Xml.Linq.XAttribute("featureClassPath", m_FeatureClassPath))
            ' Boolean.ToString gives "True" or "False", which ParseFromXML turns back into a
            ' Boolean by implicit conversion.
            anElement.Add(New System.Xml.Linq.XAttribute("relativePath", m_RelativePath.ToString))
            anElement.Add(New System.Xml.Linq.XAttribute("featureClassPathSpatialJoin", m_FeatureClassPathSpatialJoin))
            anElement.Add(New System.Xml.Linq.XAttribute("relativePathSpatialJoin", m_RelativePathSpatialJoin.ToString))
            anElement.Add(New System.Xml.Linq.XAttribute("toolGraphic", modArcMapCode.ConvertImageToString(m_ToolGraphic)))

            ' Only direct children are visited. Radio buttons inside a group box are written as
            ' ordinary top-level radiobutton elements and the box itself is not saved; the XML
            ' constructor regroups them by field name. Controls of any other type, such as
            ' PictureBox1, fall into Case Else and are dropped.
            For Each aControl As System.Windows.Forms.Control In Me.Controls
                ' Select Case compares exact runtime types, so an instance of a class derived from
                ' one of these would match no Case and would not be written.
                Select Case aControl.GetType
                    ' Plain buttons keep only text, layout, colour and font, because ParseFromXML
                    ' never creates buttons and only repositions ones already on the form.
                    Case GetType(System.Windows.Forms.Button)
                        Dim aButton As New System.Xml.Linq.XElement("button")
                        aButton.Add(New System.Xml.Linq.XAttribute("text", aControl.Text))
                        aButton.Add(New System.Xml.Linq.XAttribute("left", aControl.Left))
                        aButton.Add(New System.Xml.Linq.XAttribute("top", aControl.Top))
                        aButton.Add(New System.Xml.Linq.XAttribute("width", aControl.Width))
                        aButton.Add(New System.Xml.Linq.XAttribute("height", aControl.Height))
                        ' The colour is saved as its HTML name or #RRGGBB value and read back
                        ' with ColorTranslator.
                        aButton.Add(New System.Xml.Linq.XAttribute("color", System.Drawing.ColorTranslator.ToHtml(aControl.ForeColor)))
                        ' The Font type converter turns the font into a single string that
                        ' ConvertFromString in ParseFromXML reads back.
                        Dim aConverter As System.ComponentModel.TypeConverter = System.ComponentModel.TypeDescriptor.GetConverter(GetType(System.Drawing.Font))
                        aButton.Add(New System.Xml.Linq.XAttribute("font", aConverter.ConvertToString(aControl.Font)))
                        anElement.Add(aButton)
                    Case GetType(clsCheckbox)
                        anElement.Add(CType(aControl, clsCheckbox).XMLElement)
                    Case GetType(clsCombobox)
                        anElement.Add(CType(aControl, clsCombobox).XMLElement)
                    Case GetType(clsLabel)
                        anElement.Add(CType(aControl, clsLabel).XMLElement)
                    Case GetType(clsListbox)
                        anElement.Add(CType(aControl, clsListbox).XMLElement)
                    Case GetType(clsRadioButton)
                        anElement.Add(CType(aControl, clsRadioButton).XMLElement)
                    Case GetType(clsTextbox)
                        anElement.Add(CType(aControl, clsTextbox).XMLElement)
                    Case GetType(clsVoiceRecorder)
                        anElement.Add(CType(aControl, clsVoiceRecorder).XMLElement)
                    Case GetType(System.Windows.Forms.GroupBox)
                        For Each aCtrl As System.Windows.Forms.Control In aControl.Controls
                            If TypeOf aCtrl Is clsRadioButton Then
                                anElement.Add(CType(aCtrl, clsRadioButton).XMLElement)
                            End If
                        Next
                    Case Else
                End Select
            Next

        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
        Return anElement
    End Function

    ''' <summary>
    ''' Every attribute is optional, and a missing one leaves the field at its current value. Form
    ''' attributes are read before the child loop because the voicerecorder constructor takes the
    ''' path pair and LoadActiveControl opens FeatureClass from it.
    ''' </summary>
    Private Sub ParseFromXML(ByVal e As System.Xml.Linq.XElement)
        Try
            If Not e.Attribute("name") Is Nothing Then Me.Text = e.Attribute("name").Value
            If Not e.Attribute("collectionType") Is Nothing Then m_CollectionType = e.Attribute("collectionType").Value
            If Not e.Attribute("featureClassPath") Is Nothing Then m_FeatureClassPath = e.Attribute("featureClassPath").Value
            ' Implicit String-to-Boolean conversion accepts "True" or "False". Any other text
            ' throws, and the outer Catch then ends the whole parse, so later attributes and all
            ' controls are left unloaded.
            If Not e.Attribute("relativePath") Is Nothing Then m_RelativePath = e.Attribute("relativePath").Value
            If Not e.Attribute("featureClassPathSpatialJoin") Is Nothing Then m_FeatureClassPathSpatialJoin = e.Attribute("featureClassPathSpatialJoin").Value
            If Not e.Attribute("relativePathSpatialJoin") Is Nothing Then m_RelativePathSpatialJoin = e.Attribute("relativePathSpatialJoin").Value
            ' Setting the icon right after decoding keeps the window icon in step with the stored
            ' graphic.
            If Not e.Attribute("toolGraphic") Is Nothing Then
                m_ToolGraphic = modArcMapCode.ConvertStringToImage(e.Attribute("toolGraphic").Value)
                Form_SetIconFromImage(m_ToolGraphic)
            End If

            ' Children are handled in document order. Unknown element names are skipped by
            ' Continue For, so the file can carry extra elements.
            For Each aElement As System.Xml.Linq.XElement In e.Elements
                Dim aControl As Windows.Forms.Control = Nothing
                Select Case aElement.Name
                    Case "button"
                        ' Controls.Find matches the saved text against control Names, searching
                        ' nested children too. When nothing matches, the element is ignored, since
                        ' buttons are not created from XML.
                        Dim aControls() As System.Windows.Forms.Control = Me.Controls.Find(aElement.Attribute("text").Value, True)
                        If aControls.Length > 0 Then
                            aControl = aControls(0)
                            ' The attribute strings are converted implicitly to Integer;
                            ' non-numeric text throws and ends the parse in the Catch below.
                            If Not aElement.Attribute("left") Is Nothing Then aControl.Left = aElement.Attribute("left").Value
                            If Not aElement.Attribute("top") Is Nothing Then aControl.Top = aElement.Attribute("top").Value
                            If Not aElement.Attribute("width") Is Nothing Then aControl.Width = aElement.Attribute("width").Value
                            If Not aElement.Attribute("height") Is Nothing Then aControl.Height = aElement.Attribute("height").Value
                            If Not aElement.Attribute("color") Is Nothing Then aControl.ForeColor = System.Drawing.ColorTranslator.FromHtml(aElement.Attribute("color").Value)
                            Dim aConverter As System.ComponentModel.TypeConverter = System.ComponentModel.TypeDescriptor.GetConverter(GetType(System.Drawing.Font))
                            If Not aElement.Attribute("font") Is Nothing Then aControl.Font = CType(aConverter.ConvertFromString(aElement.Attribute("font").Value), System.Drawing.Font)
                        End If
                        ' Skips the Add and the binding below, because the matched button is
                        ' already on the form.
                        Continue For
                    Case "checkbox"
                        aControl = New clsCheckbox(aElement)
                    Case "combobox"
                        aControl = New clsCombobox(aElement)
                    Case "label"
                        aControl = New clsLabel(aElement)
                    Case "listbox"
                        aControl = New clsListbox(aElement)
                    Case "radiobutton"
                        aControl = New clsRadioButton(aElement)
                    Case "textbox"
                        aControl = New clsTextbox(aElement)
                    Case "voicerecorder"
                        ' The recorder receives the form's path pair, which is why the path
                        ' attributes are read first.
                        aControl = New clsVoiceRecorder(aElement, m_FeatureClassPath, m_RelativePath)
                    Case Else
                        Continue For
                End Select
                ' An empty field name makes LoadActiveControl take the name from the new control
                ' and bind it to the feature class.
                Me.Controls.Add(aControl)
                LoadActiveControl("", aControl)
            Next
            ' Grows the form to fit the loaded controls but never shrinks a larger saved size.
            Form_AutoSize(True)
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' The icon is built from the stored m_ToolGraphic, which both callers set just before calling.
    ''' Any failure, including a Nothing graphic, is swallowed and leaves the previous icon in
    ''' place.
    ''' </summary>
    Public Sub Form_SetIconFromImage(ByVal anImage As System.Drawing.Image)
        Try
            Dim bmp As Bitmap = m_ToolGraphic.Clone
            ' GetHicon creates a native icon handle, and Icon.FromHandle wraps that handle for the
            ' form.
            Dim hicon As IntPtr = bmp.GetHicon()
            Me.Icon = System.Drawing.Icon.FromHandle(hicon)
        Catch ex As Exception

        End Try
    End Sub

    Public Property CollectionType() As String
        Get
            CollectionType = m_CollectionType
        End Get
        Set(ByVal Value As String)
            m_CollectionType = Value
        End Set
    End Property
    Public Property FeatureClassPath() As String
        Get
            FeatureClassPath = m_FeatureClassPath
        End Get
        Set(ByVal Value As String)
            m_FeatureClassPath = Value
        End Set
    End Property
    Public Property RelativePath() As Boolean
        Get
            RelativePath = m_RelativePath
        End Get
        Set(ByVal Value As Boolean)
            m_RelativePath = Value
        End Set
    End Property
    Public Property FeatureClassPathSpatialJoin() As String
        Get
            FeatureClassPathSpatialJoin = m_FeatureClassPathSpatialJoin
        End Get
        Set(ByVal Value As String)
            m_FeatureClassPathSpatialJoin = Value
        End Set
    End Property
    Public Property RelativePathSpatialJoin() As Boolean
        Get
            RelativePathSpatialJoin = m_RelativePathSpatialJoin
        End Get
        Set(ByVal Value As Boolean)
            m_RelativePathSpatialJoin = Value
        End Set
    End Property
    Public Property ToolGraphic() As Image
        Get
            Return m_ToolGraphic
        End Get
        Set(ByVal Value As Image)
            ' Setting the graphic also refreshes the window icon, so the two never differ.
            m_ToolGraphic = Value
            Form_SetIconFromImage(m_ToolGraphic)
        End Set
    End Property
    Public Property Design_Mode() As Boolean
        Get
            Design_Mode = m_DesignMode
        End Get
        Set(ByVal Value As Boolean)
            m_DesignMode = Value
        End Set
    End Property
    ''' <summary>
    ''' Reopened through FeatureClass_GetFromPath on every get; LoadActiveControl reads it once per
    ''' control.
    ''' </summary>
    Public ReadOnly Property FeatureClass() As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Get
            Return modArcMapCode.FeatureClass_GetFromPath(m_FeatureClassPath, m_RelativePath)
        End Get
    End Property
    Public ReadOnly Property FeatureClassSpatialJoin() As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Get
            ' Uses the second path pair in the same way as FeatureClass.
            Return modArcMapCode.FeatureClass_GetFromPath(m_FeatureClassPathSpatialJoin, m_RelativePathSpatialJoin)
        End Get
    End Property
    ''' <summary>
    ''' Kept apart from the built-in Form.ActiveControl: this is the control selected in the
    ''' designer, not the one with keyboard focus.
    ''' </summary>
    Public Property ActiveControl_Survey() As System.Windows.Forms.Control
        Get
            ActiveControl_Survey = m_ActiveControl
        End Get
        Set(ByVal Value As System.Windows.Forms.Control)
            m_ActiveControl = Value
        End Set
    End Property
    Public Property TimeStamp() As Date
        Get
            TimeStamp = m_TimeStamp
        End Get
        Set(ByVal Value As Date)
            m_TimeStamp = Value
        End Set
    End Property
    Public Property Feature() As ESRI.ArcGIS.Geodatabase.IFeature
        Get
            Return m_Feature
        End Get
        Set(ByVal Value As ESRI.ArcGIS.Geodatabase.IFeature)
            m_Feature = Value
        End Set
    End Property
#End Region

#Region "GENERIC SUBS"
    ''' <summary>
    ''' The recorder methods find the recorder by the Name key "voicerecorder" among the direct
    ''' children only. Each checks Recorder_Exists first, so with no such control they do nothing.
    ''' </summary>
    Public Sub Recorder_LoadLast()
        Dim aRecorder As clsVoiceRecorder
        Try
            If Recorder_Exists() = False Then Exit Sub
            aRecorder = Me.Controls.Item("voicerecorder")
            aRecorder.Audio_Load("", True)
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        Finally
            aRecorder = Nothing
        End Try
    End Sub

    Public Sub Recorder_Start()
        Dim aRecorder As clsVoiceRecorder
        Try
            If Recorder_Exists() = False Then Exit Sub
            aRecorder = Me.Controls.Item("voicerecorder")
            aRecorder.Audio_Record()
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        Finally
            aRecorder = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' ContainsKey looks up the Name key; any exception is treated as no recorder.
    ''' </summary>
    Public Function Recorder_Exists() As Boolean
        Try
            Return Me.Controls.ContainsKey("voicerecorder")
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False when there is no recorder. If Audio_Stop throws, the function ends with no
    ''' Return and yields the Boolean default, False.
    ''' </summary>
    Public Function Recorder_Stop() As Boolean
        Dim aRecorder As clsVoiceRecorder
        Try
            If Recorder_Exists() = False Then Return False
            aRecorder = Me.Controls.Item("voicerecorder")
            Return aRecorder.Audio_Stop
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        Finally
            aRecorder = Nothing
        End Try
    End Function

    Public Sub Recorder_PlayLast()
        Dim aRecorder As clsVoiceRecorder
        Try
            If Recorder_Exists() = False Then Exit Sub
            aRecorder = Me.Controls.Item("voicerecorder")
            aRecorder.Audio_Play(True)
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        Finally
            aRecorder = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Buttons cannot be deleted, since ParseFromXML can only reposition existing buttons and could
    ''' never recreate one. Confirmation is asked before anything is removed.
    ''' </summary>
    Private Sub Control_DeleteActive()
        Try
            If TypeOf m_ActiveControl Is Button Then Exit Sub
            If MessageBox.Show("Are you sure you want to delete the active control?", "Delete Control", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then Exit Sub

            ' A top-level control is removed directly; otherwise every group box on the form, one
            ' level deep, is searched for it.
            If Me.Controls.Contains(m_ActiveControl) Then
                Me.Controls.Remove(m_ActiveControl)
            Else
                For Each aControl As Windows.Forms.Control In Me.Controls
                    If TypeOf aControl Is System.Windows.Forms.GroupBox Then
                        If CType(aControl, Windows.Forms.GroupBox).Contains(m_ActiveControl) Then
                            CType(aControl, Windows.Forms.GroupBox).Controls.Remove(m_ActiveControl)
                        End If
                    End If
                Next
            End If
            ' Cleared so later design actions such as resizing cannot target the removed control.
            m_ActiveControl = Nothing
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Starting layout: two list boxes and four labels, none bound to a field yet.
    ''' </summary>
    Private Sub LoadDefaultControls()
        Try
            Me.Controls.Add(New clsListbox(5, 25, 120, 108, Nothing))
            Me.Controls.Add(New clsListbox(135, 25, 114, 160, Nothing))
            Me.Controls.Add(New clsLabel("SPECIES:", 5, 5))
            Me.Controls.Add(New clsLabel("ID:", 5, 145))
            Me.Controls.Add(New clsLabel("xxx", 30, 145))
            Me.Controls.Add(New clsLabel("COUNT:", 135, 5))
            ' The default tool graphic comes from the project resources.
            m_ToolGraphic = My.Resources.toolCollectData
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the control tree recursively and rebinds only leaf controls. A container, including
    ''' any control that has children of its own, is recursed into but not passed to
    ''' LoadActiveControl itself.
    ''' </summary>
    Public Sub Controls_Refresh(Optional ByRef ctl As System.Windows.Forms.Control = Nothing)
        Try
            If ctl Is Nothing Then ctl = Me
            If ctl.HasChildren Then
                For Each aSubControl In ctl.Controls
                    Controls_Refresh(CType(aSubControl, System.Windows.Forms.Control))
                Next
            Else
                LoadActiveControl("", ctl)
            End If
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Works in three modes. With no field name and emptyOK False, the name is read from the
    ''' control. With no field name and emptyOK True, the control is first reset. With a field name
    ''' given, that name is used directly. In every mode, when the field exists in FeatureClass, the
    ''' control's FieldName is overwritten with the field's stored name.
    ''' </summary>
    Public Sub LoadActiveControl(Optional ByVal fieldName As String = "", Optional ByVal aFormControl As System.Windows.Forms.Control = Nothing, Optional ByVal emptyOK As Boolean = False)
        Try
            If aFormControl Is Nothing Then aFormControl = m_ActiveControl
            If fieldName = "" And emptyOK = False Then
                'get the fieldname from the form control
                If TypeOf aFormControl Is System.Windows.Forms.CheckBox Then
                    fieldName = CType(aFormControl, clsCheckbox).FieldName
                ElseIf TypeOf aFormControl Is System.Windows.Forms.ComboBox Then
                    fieldName = CType(aFormControl, clsCombobox).FieldName
                ElseIf TypeOf aFormControl Is System.Windows.Forms.ListBox Then
                    fieldName = CType(aFormControl, clsListbox).FieldName
                ElseIf TypeOf aFormControl Is System.Windows.Forms.RadioButton Then
                    fieldName = CType(aFormControl, clsRadioButton).FieldName
                ElseIf TypeOf aFormControl Is System.Windows.Forms.TextBox Then
                    fieldName = CType(aFormControl, clsTextbox).FieldName
                ElseIf TypeOf aFormControl Is clsLabel Then
                    fieldName = CType(aFormControl, clsLabel).FieldName
                ElseIf TypeOf aFormControl Is clsVoiceRecorder Then
                    fieldName = CType(aFormControl, clsVoiceRecorder).FieldName
                End If
            ElseIf fieldName = "" And emptyOK = True Then
                'clear any form controls
                If TypeOf aFormControl Is System.Windows.Forms.CheckBox Then
                    DirectCast(aFormControl, clsCheckbox).Reset()
                ElseIf TypeOf aFormControl Is System.Windows.Forms.ComboBox Then
                    DirectCast(aFormControl, clsCombobox).Reset()
                ElseIf TypeOf aFormControl Is System.Windows.Forms.ListBox Then
                    DirectCast(aFormControl, clsListbox).Reset()
                ElseIf TypeOf aFormControl Is System.Windows.Forms.TextBox Then
                    DirectCast(aFormControl, clsTextbox).Reset()
                ElseIf TypeOf aFormControl Is System.Windows.Forms.Label Then
                    DirectCast(aFormControl, clsLabel).Reset()
                ElseIf TypeOf aFormControl Is clsVoiceRecorder Then
                    DirectCast(aFormControl, clsVoiceRecorder).Reset()
                ElseIf TypeOf aFormControl Is clsRadioButton Then
                    DirectCast(aFormControl, clsRadioButton).Reset()
                End If
            End If

            ' With no feature class the method stops here, so reset controls keep their cleared
            ' state and get no domain or default.
            Dim aFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass = Me.FeatureClass
            If aFeatureClass Is Nothing Then Exit Sub
            ' An unknown field also stops here, before FieldName is reassigned, so the control
            ' keeps the name it already had.
            If aFeatureClass.FindField(fieldName) = -1 Then Exit Sub
            Dim aField As ESRI.ArcGIS.Geodatabase.IField = aFeatureClass.Fields.Field(aFeatureClass.FindField(fieldName))
            If aField Is Nothing Then Exit Sub

            'populate any listboxes or comboboxes with the available domains
            If TypeOf aFormControl Is System.Windows.Forms.ListBox Or TypeOf aFormControl Is System.Windows.Forms.ComboBox Then
                If Not aField.Domain Is Nothing Then
                    If aField.Domain.Type = ESRI.ArcGIS.Geodatabase.esriDomainType.esriDTCodedValue Then
                        Dim myArrayList As New ArrayList
                        Dim aDomain As ESRI.ArcGIS.Geodatabase.ICodedValueDomain = aField.Domain
                        For i As Integer = 0 To aDomain.CodeCount - 1
                            ' ValueMember and DisplayMember below refer to the "Value" and
                            ' "Description" properties of these pairs.
                            myArrayList.Add(New ValueDescriptionPair(aDomain.Value(i), aDomain.Name(i), "", ""))
                        Next
                        Dim aListControl As ListControl = aFormControl
                        ' Clearing DataSource first drops the earlier binding, so the new list
                        ' fully replaces it before the members are set.
                        aListControl.DataSource() = Nothing
                        aListControl.DataSource() = myArrayList
                        aListControl.ValueMember = "Value"
                        aListControl.DisplayMember = "Description"
                    End If
                End If
            ElseIf TypeOf aFormControl Is System.Windows.Forms.TextBox Then
                If Not aField.Domain Is Nothing Then
                    ' A range domain passes its minimum and maximum to the text box; other domain
                    ' types add no limit.
                    If aField.Domain.Type = ESRI.ArcGIS.Geodatabase.esriDomainType.esriDTRange Then
                        Dim aDomain As ESRI.ArcGIS.Geodatabase.IRangeDomain = aField.Domain
                        CType(aFormControl, clsTextbox).ValueRangeMin = aDomain.MinValue
                        CType(aFormControl, clsTextbox).ValueRangeMax = aDomain.MaxValue
                    End If
                End If
                ' For string fields, the field length becomes the typing limit; a length of 50
                ' allows at most 50 characters.
                If aField.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString Then CType(aFormControl, clsTextbox).MaxLength = aField.Length
                CType(aFormControl, clsTextbox).FieldType = aField.Type
            End If

            'set default values
            Dim aDefaultValue As Object = aField.DefaultValue
            If TypeOf aFormControl Is System.Windows.Forms.CheckBox Then
                If Not IsDBNull(aDefaultValue) Then
                    CType(aFormControl, clsCheckbox).DefaultValue = aDefaultValue
                End If
                CType(aFormControl, clsCheckbox).FieldName = aField.Name
            ElseIf TypeOf aFormControl Is System.Windows.Forms.ComboBox Then
                If Not IsDBNull(aDefaultValue) Then
                    CType(aFormControl, clsCombobox).DefaultValue = aDefaultValue
                End If
                CType(aFormControl, clsCombobox).FieldName = aField.Name
            ElseIf TypeOf aFormControl Is System.Windows.Forms.ListBox Then
                If Not IsDBNull(aDefaultValue) Then
                    CType(aFormControl, clsListbox).DefaultValue = aDefaultValue
                End If
                CType(aFormControl, clsListbox).FieldName = aField.Name
            ElseIf TypeOf aFormControl Is System.Windows.Forms.TextBox Then
                If Not IsDBNull(aDefaultValue) Then
                    CType(aFormControl, clsTextbox).DefaultValue = aDefaultValue
                End If
                CType(aFormControl, clsTextbox).FieldName = aField.Name
            ElseIf TypeOf aFormControl Is System.Windows.Forms.Label Then
                If Not IsDBNull(aDefaultValue) Then
                    CType(aFormControl, clsLabel).DefaultValue = aDefaultValue
                End If
                CType(aFormControl, clsLabel).FieldName = aField.Name
            ElseIf TypeOf aFormControl Is clsVoiceRecorder Then
                CType(aFormControl, clsVoiceRecorder).FieldName = aField.Name
            ElseIf TypeOf aFormControl Is clsRadioButton Then
                CType(aFormControl, clsRadioButton).FieldName = aField.Name
                If Not IsDBNull(aDefaultValue) Then
                    CType(aFormControl, clsRadioButton).DefaultValue = aDefaultValue
                End If
            End If
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub
#End Region

#Region "DESIGN ONLY"
    ''' <summary>
    ''' Pressing the resize handle starts a resize that lasts until MouseUp.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        mouseClicked = True
    End Sub

    ''' <summary>
    ''' e.X and e.Y are measured within the handle. The handle and the control both grow by that
    ''' offset, and the control is held to at least 100 wide and 20 high. For example, a 150 by 30
    ''' control with a move to (5, -3) becomes 155 by 27. The handle is then put back 12 pixels
    ''' inside the bottom-right corner.
    ''' </summary>
    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        If m_ActiveControl Is Nothing Then Exit Sub
        If mouseClicked = False Then Exit Sub

        Try
            PictureBox1.Top = PictureBox1.Top + e.Y
            PictureBox1.Left = PictureBox1.Left + e.X
            m_ActiveControl.Height = m_ActiveControl.Height + e.Y
            m_ActiveControl.Width = m_ActiveControl.Width + e.X
            If m_ActiveControl.Height < 20 Then m_ActiveControl.Height = 20
            If m_ActiveControl.Width < 100 Then m_ActiveControl.Width = 100
            PictureBox1.Left = m_ActiveControl.Left + m_ActiveControl.Width - 12
            PictureBox1.Top = m_ActiveControl.Top + m_ActiveControl.Height - 12
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Ending a resize updates the editor's position boxes and fits the form exactly, shrinking it
    ''' if needed.
    ''' </summary>
    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        mouseClicked = False
        m_frmSurveyEditor.Control_UpdateLocationTextboxes()
        Form_AutoSize()
    End Sub

    ''' <summary>
    ''' Takes the furthest right and bottom edges of the direct children and adds margins of 20 and
    ''' 40. For example, edges at 249 and 185 give a form 269 wide and 225 high.
    ''' </summary>
    Public Sub Form_AutoSize(Optional ByVal onlyMinSize As Boolean = False)
        Try
            Dim newWidth As Integer = 0
            Dim newHeight As Integer = 0
            For Each aControl As Windows.Forms.Control In Me.Controls
                If aControl.Right > newWidth Then newWidth = aControl.Right
                If aControl.Bottom > newHeight Then newHeight = aControl.Bottom
            Next
            newWidth = newWidth + 20
            newHeight = newHeight + 40

            ' In grow-only mode, a form already larger than its content keeps its size.
            If onlyMinSize = True Then
                If Me.Width < newWidth Then Me.Width = newWidth
                If Me.Height < newHeight Then Me.Height = newHeight
            Else
                Me.Width = newWidth
                Me.Height = newHeight
            End If
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Stops a visible form from being shrunk below its content. Setting Width or Height here
    ''' raises Resize again, but that second pass changes nothing, so the calls stop.
    ''' </summary>
    Private Sub clsForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Me.Visible = False Then Exit Sub
        Form_AutoSize(True)
    End Sub

    ''' <summary>
    ''' In design mode or on a user close of a modeless form the close is cancelled. The form is
    ''' hidden in every case, so the same instance stays around for reuse. A modal form ends with its
    ''' dialog result, which Mono reports as a user close.
    ''' </summary>
    Private Sub clsForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If m_DesignMode = True Or (e.CloseReason = CloseReason.UserClosing And Not Me.Modal) Then e.Cancel = True
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The Delete key removes the selected control, but only while designing.
    ''' </summary>
    Private Sub clsForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.Delete And m_DesignMode = True Then
            Control_DeleteActive()
        End If
    End Sub

    ''' <summary>
    ''' Showing the form attaches the handler set that matches the current m_DesignMode. Hiding it
    ''' removes that set while the flag still holds its old value, so the same handlers are
    ''' detached, and only then clears design mode.
    ''' </summary>
    Private Sub clsForm_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Try
            If Me.Visible = True Then
                ' Mono's ShowDialog disables every open form, this one too once it has been shown.
                If Me.Modal Then Me.Enabled = True
                Form_SetListeners()
                If m_DesignMode = True Then
                    m_frmSurveyEditor.SplitContainer1.Panel2Collapsed = False
                    m_frmSurveyEditor.ToolStrip1.Enabled = True
                End If
            Else
                Form_RemoveListeners()
                If m_DesignMode = True Then
                    m_frmSurveyEditor.SplitContainer1.Panel2Collapsed = True
                    m_frmSurveyEditor.ToolStrip1.Enabled = False
                End If
                ' The Delete control is made visible again each time the form is hidden.
                Me.Delete.Visible = True
                m_DesignMode = False
            End If
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' In design mode, leaving the form marks the document as changed.
    ''' </summary>
    Private Sub clsForm_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        If m_DesignMode = True Then Document_SetDirty()
    End Sub

    Private Sub Form_KeyDown(ByVal KeyCode As Integer, ByVal Shift As Integer)
        If m_DesignMode = True Then

        End If
    End Sub

    Private Sub Form_QueryUnload(ByVal Cancel As Integer, ByVal UnloadMode As Integer)
        'instead of unloading, if a form is closed from the screen, it will just be hidden from view
        If UnloadMode = 0 Then
            Me.Hide()
            Cancel = 1
        End If
    End Sub


    ''' <summary>
    ''' Covers the top-level controls and the controls one level inside each group box, which is
    ''' where grouped radio buttons live.
    ''' </summary>
    Public Sub Form_SetListeners()
        Try
            For Each aControl As Windows.Forms.Control In Me.Controls
                Control_SetListeners(aControl)
                If TypeOf aControl Is System.Windows.Forms.GroupBox Then
                    For Each subControl As Windows.Forms.Control In aControl.Controls
                        Control_SetListeners(subControl)
                    Next
                End If
            Next
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Also restores back colours to that of m_clsSurvey.ActiveForm, which undoes the grey
    ''' highlight set by Control_Enter.
    ''' </summary>
    Public Sub Form_RemoveListeners()
        Try
            For Each aControl As Windows.Forms.Control In Me.Controls
                Control_RemoveListeners(aControl)
                aControl.BackColor = m_clsSurvey.ActiveForm.BackColor
                If TypeOf aControl Is System.Windows.Forms.GroupBox Then
                    For Each subControl As Windows.Forms.Control In aControl.Controls
                        Control_RemoveListeners(subControl)
                        subControl.BackColor = m_clsSurvey.ActiveForm.BackColor
                    Next
                End If
            Next
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Must mirror Control_SetListeners for the same m_DesignMode. Removing a handler that was
    ''' never attached has no effect, so calling this on group boxes is harmless.
    ''' </summary>
    Public Sub Control_RemoveListeners(ByVal aControl As Windows.Forms.Control)
        Try
            If m_DesignMode = True Then
                If TypeOf aControl Is System.Windows.Forms.PictureBox Then Exit Sub
                aControl.Cursor = Windows.Forms.Cursors.Arrow
                RemoveHandler aControl.Enter, AddressOf Control_Enter
                RemoveHandler aControl.Leave, AddressOf Control_Leave
                RemoveHandler aControl.MouseDown, AddressOf Control_MouseDown
                RemoveHandler aControl.MouseUp, AddressOf Control_MouseUp
                RemoveHandler aControl.MouseMove, AddressOf Control_MouseMove
                If TypeOf aControl Is clsLabel Or TypeOf aControl Is clsVoiceRecorder Then RemoveHandler aControl.Click, AddressOf Control_Click
            Else
                If TypeOf aControl Is clsTextbox Then RemoveHandler aControl.KeyPress, AddressOf Control_KeyPress
            End If
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' In design mode, controls get the drag cursor and the selection and drag handlers. Otherwise
    ''' the resize handle is hidden and text boxes get KeyPress. The recorder's own controls are
    ''' usable only outside design mode.
    ''' </summary>
    Public Sub Control_SetListeners(ByVal aControl As Windows.Forms.Control)
        Try
            If m_DesignMode = True Then
                If TypeOf aControl Is System.Windows.Forms.PictureBox Then Exit Sub
                ' A group box that is not a clsVoiceRecorder is not dragged itself; its radio
                ' buttons get handlers through Form_SetListeners' inner loop.
                If TypeOf aControl Is System.Windows.Forms.GroupBox And Not TypeOf aControl Is clsVoiceRecorder Then Exit Sub
                aControl.Cursor = Windows.Forms.Cursors.SizeAll
                AddHandler aControl.Enter, AddressOf Control_Enter
                AddHandler aControl.Leave, AddressOf Control_Leave
                AddHandler aControl.MouseDown, AddressOf Control_MouseDown
                AddHandler aControl.MouseUp, AddressOf Control_MouseUp
                AddHandler aControl.MouseMove, AddressOf Control_MouseMove
                ' Only labels and recorders also get Click, which logs the click and gives the
                ' control focus.
                If TypeOf aControl Is clsLabel Or TypeOf aControl Is clsVoiceRecorder Then AddHandler aControl.Click, AddressOf Control_Click
            Else
                If TypeOf aControl Is System.Windows.Forms.PictureBox Then aControl.Visible = False
                If TypeOf aControl Is clsTextbox Then AddHandler aControl.KeyPress, AddressOf Control_KeyPress
            End If
            If TypeOf aControl Is clsVoiceRecorder Then
                DirectCast(aControl, clsVoiceRecorder).Controls_SetEnabled(Not m_DesignMode)
            End If
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Private Sub Control_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim aControl As Windows.Forms.Control = CType(sender, Windows.Forms.Control)
            File_WriteToLog("Control_Click - " & aControl.Text, True, False)
            aControl.Focus()
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Simulates selecting a control: Enter, then MouseDown and MouseMove both at (0, 0). MouseDown
    ''' sets the base point to (0, 0), so the move offset is 0 and the control stays put while the
    ''' handle is placed.
    ''' </summary>
    Public Sub Control_Activate(ByVal aControl As Windows.Forms.Control)
        Try
            File_WriteToLog("Control_Activate - " & aControl.Text, True, False)
            Control_Enter(aControl, New System.EventArgs)
            Control_MouseDown(aControl, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
            Control_MouseMove(aControl, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
            aControl.Focus()
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Places the resize handle 12 pixels inside the bottom-right corner of the selected control,
    ''' but only when the handle is visible.
    ''' </summary>
    Public Sub Control_UpdatePictureBox(ByVal aControl As Windows.Forms.Control)
        Try
            If Me.ActiveControl_Survey Is Nothing Then Exit Sub
            If PictureBox1.Visible = True Then
                PictureBox1.Left = Me.ActiveControl_Survey.Left + Me.ActiveControl_Survey.Width - 12
                PictureBox1.Top = Me.ActiveControl_Survey.Top + Me.ActiveControl_Survey.Height - 12
            End If
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' An empty field name takes the button out of its group box onto m_clsSurvey.ActiveForm. A
    ''' field name puts it into the group box named after that field, creating the box if needed.
    ''' Buttons sharing a field therefore share one box and act as one choice.
    ''' </summary>
    Public Sub Control_AddToGroup(ByVal aRadioButton As clsRadioButton)
        Try
            Dim aGroupBox As System.Windows.Forms.GroupBox = Nothing
            Dim aLeft As Integer = 10000
            Dim aTop As Integer = 10000
            Dim iLeft As Integer = -1
            Dim iTop As Integer = -1
            Dim aFieldName As String = aRadioButton.FieldName
            If aFieldName = "" Then
                If Not TypeOf aRadioButton.Parent Is System.Windows.Forms.GroupBox Then Exit Sub
                aGroupBox = aRadioButton.Parent
                ' Converts from group to form coordinates: a button at (10, 20) in a box at (100,
                ' 50) lands at (110, 70).
                aLeft = aRadioButton.Left + aGroupBox.Left
                aTop = aRadioButton.Top + aGroupBox.Top
                aRadioButton.Parent = m_clsSurvey.ActiveForm
                aRadioButton.Left = aLeft
                aRadioButton.Top = aTop
                aRadioButton.BringToFront()
                aRadioButton.Focus()
            Else
                ' Controls.Item returns Nothing when no control has that Name, and then a new box
                ' is created under the field name.
                If Me.Controls.Item(aFieldName) Is Nothing Then
                    aGroupBox = New System.Windows.Forms.GroupBox
                    aGroupBox.Name = aFieldName
                    Me.Controls.Add(aGroupBox)
                Else
                    aGroupBox = Me.Controls.Item(aFieldName)
                End If

                If aGroupBox.Controls.Contains(aRadioButton) = False Then
                    ' Before the Add, Location is relative to the form, so subtracting the box
                    ' position gives the reverse of the conversion above.
                    aRadioButton.Left = aRadioButton.Location.X - aGroupBox.Location.X
                    aRadioButton.Top = aRadioButton.Location.Y - aGroupBox.Location.Y
                    aGroupBox.Controls.Add(aRadioButton)
                    ' Each newly grouped button starts unchecked.
                    aRadioButton.Checked = False
                    aRadioButton.Focus()
                End If
            End If
            Control_Groupbox_Resize(aGroupBox)
            ' Removes any box left empty, such as one whose last button was just taken out.
            Control_Groupboxes_Clean()
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Buttons are gathered first and moved afterwards, because moving a control into a group box
    ''' changes frm.Controls, which the For Each is enumerating. Only direct radio buttons with a
    ''' field name are grouped.
    ''' </summary>
    Public Sub Control_Groupboxes_CreateForForm(ByRef frm As clsForm)
        Try
            Dim colRadioButtons As New ArrayList
            For Each aControl As Windows.Forms.Control In frm.Controls
                If TypeOf aControl Is clsRadioButton Then
                    If Not CType(aControl, clsRadioButton).FieldName = "" Then colRadioButtons.Add(aControl)
                End If
            Next
            For Each aRadioButton As Windows.Forms.Control In colRadioButtons
                Control_AddToGroup(aRadioButton)
            Next
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same two passes, since removing boxes while enumerating Me.Controls would disturb
    ''' the loop.
    ''' </summary>
    Public Sub Control_Groupboxes_Clean()
        Try
            Dim colGroupboxes As New ArrayList
            For Each aControl As Windows.Forms.Control In Me.Controls
                If TypeOf aControl Is System.Windows.Forms.GroupBox Then
                    If DirectCast(aControl, System.Windows.Forms.GroupBox).Controls.Count = 0 Then colGroupboxes.Add(aControl)
                End If
            Next
            For Each aGroupbox As Windows.Forms.Control In colGroupboxes
                Me.Controls.Remove(aGroupbox)
            Next
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shifts the box so that its leftmost and topmost children sit at 5 and 10 inside it, moving
    ''' the children the opposite way so their place on the form does not change, then sizes the box
    ''' to its furthest child edges plus 10. For example, children at left 30 and top 25 in a box at
    ''' (100, 100) put the box at (125, 115) and those children at (5, 10). With no children, the
    ''' 10000 sentinels are applied unchanged; Control_AddToGroup then removes such an empty box.
    ''' </summary>
    Public Sub Control_Groupbox_Resize(ByVal gb As System.Windows.Forms.GroupBox)
        Try
            If gb Is Nothing Then Exit Sub
            Dim aLeft As Integer = 10000
            Dim aTop As Integer = 10000
            Dim iRight As Integer = -10000
            Dim iBottom As Integer = -10000
            Dim iSpace As Integer = 5
            For Each aControl As Windows.Forms.Control In gb.Controls
                If aControl.Left < aLeft Then aLeft = aControl.Left
                If aControl.Top < aTop Then aTop = aControl.Top
            Next
            gb.Left = gb.Left + aLeft - iSpace
            gb.Top = gb.Top + aTop - 2 * iSpace
            For Each aControl As Windows.Forms.Control In gb.Controls
                aControl.Left = aControl.Left - aLeft + iSpace
                aControl.Top = aControl.Top - aTop + 2 * iSpace
            Next
            For Each aControl As Windows.Forms.Control In gb.Controls
                If aControl.Right + iSpace > iRight Then iRight = aControl.Right + iSpace
                If aControl.Bottom + iSpace > iBottom Then iBottom = aControl.Bottom + iSpace
            Next
            gb.Width = iRight + iSpace
            gb.Height = iBottom + iSpace
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Private Sub Control_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Public so that Control_Activate can call it directly. Marks the control as selected with a
    ''' grey highlight and brings it to the front. For the four resizable types, the handle is
    ''' raised again so the control just raised does not hide it. The editor then loads the
    ''' control's properties.
    ''' </summary>
    Public Sub Control_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim aControl As System.Windows.Forms.Control = CType(sender, System.Windows.Forms.Control)
            Me.ActiveControl_Survey = aControl
            aControl.BackColor = Color.Gray
            aControl.BringToFront()
            If TypeOf sender Is Windows.Forms.Button Or _
                TypeOf sender Is Windows.Forms.ListBox Or _
                TypeOf sender Is Windows.Forms.TextBox Or _
                TypeOf sender Is Windows.Forms.ComboBox Then m_clsSurvey.ActiveForm.PictureBox1.BringToFront()

            m_frmSurveyEditor.Control_LoadProperties()
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Only in design mode does leaving a control clear the selection and remove its highlight.
    ''' </summary>
    Private Sub Control_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim aControl As System.Windows.Forms.Control = CType(sender, System.Windows.Forms.Control)
            If m_DesignMode = True Then
                m_clsSurvey.ActiveForm.ActiveControl_Survey = Nothing
                aControl.BackColor = m_clsSurvey.ActiveForm.BackColor
            Else
            End If
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' The resize handle is shown only for buttons, list boxes, text boxes and combo boxes, the
    ''' types PictureBox1 resizes. The grab point is stored for Control_MouseMove.
    ''' </summary>
    Public Sub Control_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            Dim aControl As Windows.Forms.Control = CType(sender, Windows.Forms.Control)
            m_clsSurvey.ActiveForm.PictureBox1.Visible = TypeOf sender Is Windows.Forms.Button Or _
                TypeOf sender Is Windows.Forms.ListBox Or _
                TypeOf sender Is Windows.Forms.TextBox Or _
                TypeOf sender Is Windows.Forms.ComboBox
            If TypeOf sender Is Windows.Forms.Button Or _
                TypeOf sender Is Windows.Forms.ListBox Or _
                TypeOf sender Is Windows.Forms.TextBox Or _
                TypeOf sender Is Windows.Forms.ComboBox Then m_clsSurvey.ActiveForm.PictureBox1.BringToFront()
            baseX = e.X
            baseY = e.Y
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' e is measured within the control, which moves along with the pointer, so e minus the grab
    ''' point is the step since the last event. For example, grabbed at (10, 5) with an event at
    ''' (14, 3), the control moves 4 right and 2 up. Left and top are held at 0; there is no right
    ''' or bottom limit here, and MouseUp fits the form afterwards.
    ''' </summary>
    Public Sub Control_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            Dim aControl As System.Windows.Forms.Control = CType(sender, System.Windows.Forms.Control)
            If e.Button = Windows.Forms.MouseButtons.Left Then
                With m_clsSurvey.ActiveForm
                    aControl.Left = aControl.Left + e.X - baseX
                    aControl.Top = aControl.Top + e.Y - baseY
                    If aControl.Top < 0 Then aControl.Top = 0
                    If aControl.Left < 0 Then aControl.Left = 0
                    If .PictureBox1.Visible = True Then
                        .PictureBox1.Left = aControl.Left + aControl.Width - 12
                        .PictureBox1.Top = aControl.Top + aControl.Height - 12
                    End If
                End With
            End If
        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Finishes a drag: refreshes the handle and the editor's position boxes, refits the group box
    ''' around a moved grouped radio button, and then sizes the form exactly to its content.
    ''' </summary>
    Public Sub Control_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            Dim aControl As System.Windows.Forms.Control = CType(sender, System.Windows.Forms.Control)
            'updates the adjusting button if it is visible
            With m_clsSurvey.ActiveForm
                If .PictureBox1.Visible = True Then
                    .PictureBox1.Left = aControl.Left + aControl.Width - 12
                    .PictureBox1.Top = aControl.Top + aControl.Height - 12
                End If
            End With
            m_frmSurveyEditor.Control_UpdateLocationTextboxes()

            If TypeOf aControl Is clsRadioButton Then
                If TypeOf aControl.Parent Is System.Windows.Forms.GroupBox Then Control_Groupbox_Resize(aControl.Parent)
            End If
            m_clsSurvey.ActiveForm.Form_AutoSize()

        Catch ex As Exception
            modArcMapCode.Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub
#End Region
End Class
