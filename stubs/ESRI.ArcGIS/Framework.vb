' Stand-in for the Framework and ArcMapUI parts of the GIS object library the add-in was written
' for: the interfaces of the host application, its document and its command bars. The host
' stand-in (stubs/ArcMap) implements them.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Framework
    Public Enum esriCommandTypes
        esriCmdTypeCommand = 0
        esriCmdTypeToolbar = 2
    End Enum

    Public Interface ICommandItem
        Property Tag As String
        Property FaceID As Object
        ReadOnly Property Index As Integer
        ReadOnly Property Type As esriCommandTypes
        ReadOnly Property Caption As String
        Sub Delete()
        Sub Execute()
    End Interface

    Public Interface ICommandBar
        Function Find(id As IUID, Optional recursive As Boolean = False) As ICommandItem
        Function Add(id As IUID, Optional index As Integer = -1) As ICommandItem
        ReadOnly Property Count As Integer
        ReadOnly Property Item(index As Integer) As ICommandItem
    End Interface

    Public Interface ICommandBars
        Function Find(id As IUID, Optional noRecurse As Boolean = False, Optional noCreate As Boolean = False) As ICommandItem
    End Interface

    Public Interface IStatusBar
        Property Visible As Boolean
        Property Message(index As Integer) As String
    End Interface

    Public Interface ITemplates
        ReadOnly Property Count As Integer
        ReadOnly Property Item(index As Integer) As String
    End Interface

    Public Interface IDocument
        ReadOnly Property CommandBars As ICommandBars
    End Interface

    Public Interface IApplication
        ReadOnly Property Document As IDocument
        Property CurrentTool As ICommandItem
        ReadOnly Property StatusBar As IStatusBar
        ReadOnly Property hWnd As Integer
        ReadOnly Property Templates As ITemplates
        Function FindExtensionByName(extensionName As String) As IExtension
        Function FindExtensionByCLSID(extensionCLSID As IUID) As IExtension
    End Interface

    Public Interface IDocumentDirty
        Sub SetDirty()
        Function IsDirty() As Boolean
    End Interface

    Public Interface IDocumentDirty2
        Inherits IDocumentDirty
    End Interface

    Public Interface IDocumentEvents_Event
    End Interface

    Public Interface IDockableWindowManager
    End Interface
End Namespace

Namespace ESRI.ArcGIS.esriSystem
    ' An application extension; the host starts every one this library holds, as the host it
    ' stands in for starts the registered ones.
    Public Interface IExtension
        ReadOnly Property Name As String
    End Interface
End Namespace

Namespace ESRI.ArcGIS.ArcMapUI
    Public Interface IMxApplication
    End Interface

    Public Interface IMxDocument
        ReadOnly Property FocusMap As IMap
        ReadOnly Property ActiveView As IActiveView
    End Interface
End Namespace
