' Stand-in for the desktop add-in framework the add-in was written for: the base classes of its
' startup object, buttons, tools, combo box and extension. The Host* members are the doors the
' host stand-in (stubs/ArcMap) calls to reach the protected members.
Namespace ESRI.ArcGIS.Desktop.AddIns
    <AttributeUsage(AttributeTargets.Class)>
    Public Class StartupObjectAttribute
        Inherits Attribute
    End Class

    Public MustInherit Class AddInEntryPoint
        Protected MustOverride Function Initialize(hook As Object) As Boolean
        Protected MustOverride Sub Shutdown()

        Public Function HostInitialize(hook As Object) As Boolean
            Return Initialize(hook)
        End Function

        Public Sub HostShutdown()
            Shutdown()
        End Sub
    End Class

    ' What a toolbar item shares: its state and the update the host calls on a timer.
    Public MustInherit Class ToolbarItem
        Public Property Enabled As Boolean = True
        Public Property Checked As Boolean

        Protected Overridable Sub OnUpdate()
        End Sub

        Public Sub HostUpdate()
            OnUpdate()
        End Sub
    End Class

    Public MustInherit Class Button
        Inherits ToolbarItem

        Protected Overridable Sub OnClick()
        End Sub

        Public Sub HostClick()
            OnClick()
        End Sub
    End Class

    Public MustInherit Class Tool
        Inherits ToolbarItem

        Public Class MouseEventArgs
            Public ReadOnly X, Y, Shift As Integer
            Public ReadOnly Button As MouseButtons

            Public Sub New(button As MouseButtons, x As Integer, y As Integer, shift As Integer)
                Me.Button = button
                Me.X = x
                Me.Y = y
                Me.Shift = shift
            End Sub
        End Class

        Public Class KeyEventArgs
            Public ReadOnly KeyCode As Keys
            Public ReadOnly Shift As Integer

            Public Sub New(keyCode As Keys, shift As Integer)
                Me.KeyCode = keyCode
                Me.Shift = shift
            End Sub
        End Class

        Public Property Cursor As Cursor

        Protected Overridable Sub OnMouseDown(arg As MouseEventArgs)
        End Sub
        Protected Overridable Sub OnMouseMove(arg As MouseEventArgs)
        End Sub
        Protected Overridable Sub OnMouseUp(arg As MouseEventArgs)
        End Sub
        Protected Overridable Sub OnDoubleClick()
        End Sub
        Protected Overridable Sub OnKeyDown(arg As KeyEventArgs)
        End Sub
        Protected Overridable Sub OnActivate()
        End Sub
        Protected Overridable Function OnDeactivate() As Boolean
            Return True
        End Function

        Public Sub HostMouseDown(arg As MouseEventArgs)
            OnMouseDown(arg)
        End Sub
        Public Sub HostMouseMove(arg As MouseEventArgs)
            OnMouseMove(arg)
        End Sub
        Public Sub HostMouseUp(arg As MouseEventArgs)
            OnMouseUp(arg)
        End Sub
        Public Sub HostDoubleClick()
            OnDoubleClick()
        End Sub
        Public Sub HostKeyDown(arg As KeyEventArgs)
            OnKeyDown(arg)
        End Sub
        Public Sub HostActivate()
            OnActivate()
        End Sub
        Public Function HostDeactivate() As Boolean
            Return OnDeactivate()
        End Function
    End Class

    Public MustInherit Class ComboBox
        Inherits ToolbarItem

        Public Class Item
            Public ReadOnly Property Caption As String
            Public ReadOnly Property Cookie As Integer
            Public ReadOnly Property Tag As Object

            Friend Sub New(caption As String, cookie As Integer, tag As Object)
                Me.Caption = caption
                Me.Cookie = cookie
                Me.Tag = tag
            End Sub
        End Class

        Private m_NextCookie As Integer
        ' The items in list order, and the selected cookie (-1 for none).
        Public ReadOnly Property Items As New List(Of Item)
        Public ReadOnly Property Selected As Integer = -1
        ' Raised when the list or its selection changes, so the host shows it again.
        Public Event Changed As EventHandler

        Public Function Add(caption As String, Optional tag As Object = Nothing) As Integer
            Items.Add(New Item(caption, m_NextCookie, tag))
            m_NextCookie += 1
            RaiseEvent Changed(Me, EventArgs.Empty)
            Return m_NextCookie - 1
        End Function

        Public Sub Clear()
            Items.Clear()
            _Selected = -1
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        ' A selection made in code is a selection change too.
        Public Sub [Select](cookie As Integer)
            _Selected = cookie
            RaiseEvent Changed(Me, EventArgs.Empty)
            OnSelChange(cookie)
        End Sub

        Public Function GetItem(cookie As Integer) As Item
            Return Items.Find(Function(i) i.Cookie = cookie)
        End Function

        Protected Overridable Sub OnSelChange(cookie As Integer)
        End Sub

        ' A choice the user made in the host's list.
        Public Sub HostSelChange(cookie As Integer)
            _Selected = cookie
            OnSelChange(cookie)
        End Sub
    End Class

    ' The add-in's commands that the host created, found by their ids in the manifest.
    Public NotInheritable Class AddIn
        Private Shared ReadOnly s_Created As New Dictionary(Of String, Object)

        ''' <summary>
        ''' An id the host has not registered gives Nothing in this stub; the add-in framework's
        ''' FromID loads the add-in on demand and returns that instance instead.
        ''' </summary>
        Public Shared Function FromID(Of T As Class)(addInID As String) As T
            Dim found As Object = Nothing
            s_Created.TryGetValue(addInID, found)
            Return TryCast(found, T)
        End Function

        Public Shared Sub HostCreated(addInID As String, instance As Object)
            s_Created(addInID) = instance
        End Sub
    End Class

    Public MustInherit Class Extension
        Protected Overridable Sub OnStartup()
        End Sub
        Protected Overridable Sub OnShutdown()
        End Sub
        Protected Overridable Sub OnSave(outStrm As IO.Stream)
        End Sub
        Protected Overridable Sub OnLoad(inStrm As IO.Stream)
        End Sub

        Public Sub HostStartup()
            OnStartup()
        End Sub
        Public Sub HostShutdown()
            OnShutdown()
        End Sub
        Public Sub HostSave(outStrm As IO.Stream)
            OnSave(outStrm)
        End Sub
        Public Sub HostLoad(inStrm As IO.Stream)
            OnLoad(inStrm)
        End Sub
    End Class
End Namespace
