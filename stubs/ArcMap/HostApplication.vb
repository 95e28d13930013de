' Stands in for ArcMap's application object: the document, the current tool, the status bar,
' the templates (ending with the document's path, written the Windows way) and the extensions.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports AI = ESRI.ArcGIS.Desktop.AddIns

Public Class HostApplication
    Implements IApplication, IMxApplication, IStatusBar, ITemplates
    Public ReadOnly Property Window As MainForm
    Public ReadOnly Property Document As HostDocument
    Public ReadOnly Property Commands As New Dictionary(Of String, HostItem)
    Public ReadOnly Property Toolbars As New List(Of HostToolbar)
    Public ReadOnly Property Extensions As New List(Of IExtension)
    Public ReadOnly Property AddInExtensions As New Dictionary(Of String, AI.Extension)
    Public Property StartupObject As AI.AddInEntryPoint
    Private m_Tool As HostItem
    Private m_StatusVisible As Boolean = True

    Public Sub New(documentPath As String)
        Window = New MainForm(Me)
        Document = New HostDocument(Me, documentPath)
        Window.Text = Path.GetFileName(documentPath) & " - ArcMap"
    End Sub

    Private ReadOnly Property IApplication_Document As IDocument Implements IApplication.Document
        Get
            Return Document
        End Get
    End Property

    ' Only tools become current; the old tool may refuse to let go.
    Public Property CurrentTool As ICommandItem Implements IApplication.CurrentTool
        Get
            Return m_Tool
        End Get
        Set(value As ICommandItem)
            Dim item = TryCast(value, HostItem)
            If value IsNot Nothing AndAlso Not TypeOf item?.Command Is AI.Tool Then Return
            If m_Tool IsNot Nothing AndAlso Not CType(m_Tool.Command, AI.Tool).HostDeactivate() Then Return
            m_Tool = item
            Window.MapView.Cursor = If(CType(item?.Command, AI.Tool)?.Cursor, Cursors.Default)
            If item IsNot Nothing Then CType(item.Command, AI.Tool).HostActivate()
            UpdateItems()
        End Set
    End Property

    ' Runs every command's update and shows its state, as the host's idle time does.
    Public Sub UpdateItems()
        For Each c In Commands.Values
            Try
                CType(c.Command, AI.ToolbarItem).HostUpdate()
            Catch ex As Exception
                Console.Error.WriteLine("ArcMap: " & c.Id & " update: " & ex.Message)
            End Try
        Next
        For Each b In Toolbars
            b.Items.ForEach(Sub(i) i.ShowState(m_Tool))
        Next
    End Sub

    Public ReadOnly Property StatusBar As IStatusBar Implements IApplication.StatusBar
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property hWnd As Integer Implements IApplication.hWnd
        Get
            Return CInt(Window.Handle.ToInt64())
        End Get
    End Property

    Public ReadOnly Property Templates As ITemplates Implements IApplication.Templates
        Get
            Return Me
        End Get
    End Property

    Public Function FindExtensionByName(extensionName As String) As IExtension Implements IApplication.FindExtensionByName
        Return Extensions.Find(Function(e) e.Name = extensionName)
    End Function

    ' Matches the ProgID an extension class declares.
    Public Function FindExtensionByCLSID(extensionCLSID As IUID) As IExtension Implements IApplication.FindExtensionByCLSID
        ' A UID whose Value is a GUID string finds nothing here, and neither does an extension
        ' class without a ProgId attribute, whereas ArcMap accepts either form of UID.
        Return Extensions.Find(Function(e) CType(Attribute.GetCustomAttribute(e.GetType(), GetType(ProgIdAttribute)), ProgIdAttribute)?.Value = CStr(extensionCLSID.Value))
    End Function

    Private Property Visible As Boolean Implements IStatusBar.Visible
        Get
            Return m_StatusVisible
        End Get
        Set(value As Boolean)
            m_StatusVisible = value
            Window.Status.Visible = value
        End Set
    End Property

    ' One pane shows the message of any index.
    Private Property Message(index As Integer) As String Implements IStatusBar.Message
        Get
            Return Window.StatusLabel.Text
        End Get
        Set(value As String)
            Window.StatusLabel.Text = value
        End Set
    End Property

    ''' <summary>
    ''' ArcMap lists the Normal template first and the document last. Here the document is the only
    ''' entry, and Item ignores its index.
    ''' </summary>
    Private ReadOnly Property Count As Integer Implements ITemplates.Count
        Get
            Return 1
        End Get
    End Property

    Private ReadOnly Property Item(index As Integer) As String Implements ITemplates.Item
        Get
            Return Document.Path.Replace("/"c, "\"c)
        End Get
    End Property
End Class
