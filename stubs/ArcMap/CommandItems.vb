' Stands in for ArcMap's command items and toolbars: each add-in command shown as a toolbar
' button (a tool is a checkable one) or a drop-down list, found by its id.
Imports AI = ESRI.ArcGIS.Desktop.AddIns

Public Class HostItem
    Implements ICommandItem
    Public ReadOnly Property Id As String
    Public ReadOnly Property Command As Object
    Public ReadOnly Property Control As ToolStripItem
    Public Property Bar As HostToolbar
    Public Property Tag As String Implements ICommandItem.Tag
    Private ReadOnly m_App As HostApplication
    Private ReadOnly m_Caption, m_Tip As String
    Private ReadOnly m_Image As Image
    Private m_Face As Object

    Public Sub New(app As HostApplication, id As String, command As Object, caption As String, tip As String, image As Image)
        m_App = app
        Me.Id = id
        Me.Command = command
        m_Caption = caption
        m_Tip = tip
        m_Image = image
        Dim combo = TryCast(command, AI.ComboBox)
        If combo Is Nothing Then
            Control = New ToolStripButton(caption, image, Sub() Execute()) With {.ToolTipText = tip, .DisplayStyle = If(image Is Nothing, ToolStripItemDisplayStyle.Text, ToolStripItemDisplayStyle.Image)}
            Return
        End If
        Dim box As New ToolStripComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .ToolTipText = tip, .AutoSize = False, .Width = 160}
        AddHandler box.ComboBox.SelectionChangeCommitted, Sub()
                                                               If box.SelectedIndex >= 0 Then combo.HostSelChange(combo.Items(box.SelectedIndex).Cookie)
                                                           End Sub
        AddHandler combo.Changed, Sub()
                                      box.Items.Clear()
                                      box.Items.AddRange(combo.Items.Select(Function(i) i.Caption).ToArray())
                                      box.SelectedIndex = combo.Items.FindIndex(Function(i) i.Cookie = combo.Selected)
                                  End Sub
        Control = box
    End Sub

    ' Another item for the same command.
    Public Function Copy() As HostItem
        Return New HostItem(m_App, Id, Command, m_Caption, m_Tip, m_Image)
    End Function

    Public Sub ShowState(currentTool As HostItem)
        Dim c = CType(Command, AI.ToolbarItem)
        Control.Enabled = c.Enabled
        If TypeOf Control Is ToolStripButton Then CType(Control, ToolStripButton).Checked = c.Checked OrElse currentTool?.Command Is Command
    End Sub

    ''' <summary>
    ''' ArcMap's FaceID also takes a built-in face index or an OLE picture. Here a value that is not
    ''' an Image is kept for the getter but changes nothing on the button.
    ''' </summary>
    Public Property FaceID As Object Implements ICommandItem.FaceID
        Get
            Return m_Face
        End Get
        Set(value As Object)
            m_Face = value
            ' The caption stays beside the picture: the add-in's missing art is blank here.
            If TypeOf value Is Image Then
                Control.Image = CType(value, Image)
                Control.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            End If
        End Set
    End Property

    Public ReadOnly Property Index As Integer Implements ICommandItem.Index
        Get
            Return If(Bar Is Nothing, -1, Bar.Items.IndexOf(Me))
        End Get
    End Property

    Public ReadOnly Property Type As esriCommandTypes Implements ICommandItem.Type
        Get
            Return esriCommandTypes.esriCmdTypeCommand
        End Get
    End Property

    Public ReadOnly Property Caption As String Implements ICommandItem.Caption
        Get
            Return m_Caption
        End Get
    End Property

    Public Sub Delete() Implements ICommandItem.Delete
        Bar?.Remove(Me)
    End Sub

    ' A button is clicked; a tool becomes the current tool.
    Public Sub Execute() Implements ICommandItem.Execute
        If TypeOf Command Is AI.Tool Then m_App.CurrentTool = Me
        If TypeOf Command Is AI.Button Then CType(Command, AI.Button).HostClick()
    End Sub
End Class

Public Class HostToolbar
    Implements ICommandBar, ICommandItem
    Public ReadOnly Property Id As String
    Public ReadOnly Property Strip As New ToolStrip
    Public ReadOnly Property Items As New List(Of HostItem)
    Public Property Tag As String Implements ICommandItem.Tag
    Public Property FaceID As Object Implements ICommandItem.FaceID
    Private ReadOnly m_App As HostApplication

    Public Sub New(app As HostApplication, id As String, caption As String)
        m_App = app
        Me.Id = id
        Strip.Text = caption
        Strip.LayoutStyle = ToolStripLayoutStyle.Flow
    End Sub

    Public Sub Insert(item As HostItem, index As Integer)
        If index < 0 OrElse index > Items.Count Then index = Items.Count
        Items.Insert(index, item)
        Strip.Items.Insert(index, item.Control)
        item.Bar = Me
    End Sub

    Public Sub Remove(item As HostItem)
        Items.Remove(item)
        Strip.Items.Remove(item.Control)
        item.Bar = Nothing
    End Sub

    ''' <summary>
    ''' The recursive flag is ignored and only this bar's own items are searched, whereas ArcMap's
    ''' Find with recursive set also searches the menus within the bar.
    ''' </summary>
    Public Function Find(id As IUID, Optional recursive As Boolean = False) As ICommandItem Implements ICommandBar.Find
        Return Items.Find(Function(i) i.Id = CStr(id.Value))
    End Function

    ' Adds an item for a command the add-in declares.
    Public Function Add(id As IUID, Optional index As Integer = -1) As ICommandItem Implements ICommandBar.Add
        Dim item = m_App.Commands(CStr(id.Value)).Copy()
        Insert(item, index)
        Return item
    End Function

    Public ReadOnly Property Count As Integer Implements ICommandBar.Count
        Get
            Return Items.Count
        End Get
    End Property

    Public ReadOnly Property Item(index As Integer) As ICommandItem Implements ICommandBar.Item
        Get
            Return Items(index)
        End Get
    End Property

    Public ReadOnly Property Index As Integer Implements ICommandItem.Index
        Get
            Return m_App.Toolbars.IndexOf(Me)
        End Get
    End Property

    Public ReadOnly Property Type As esriCommandTypes Implements ICommandItem.Type
        Get
            Return esriCommandTypes.esriCmdTypeToolbar
        End Get
    End Property

    Public ReadOnly Property Caption As String Implements ICommandItem.Caption
        Get
            Return Strip.Text
        End Get
    End Property

    Public Sub Delete() Implements ICommandItem.Delete
        m_App.Toolbars.Remove(Me)
        Strip.Dispose()
    End Sub

    ' Shows the toolbar.
    Public Sub Execute() Implements ICommandItem.Execute
        Strip.Visible = True
    End Sub
End Class
