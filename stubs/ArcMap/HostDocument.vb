' Stands in for an ArcMap map document: its file (plain XML: the view's extent, the layers by
' paths relative to the document, each add-in extension's saved stream in base64), its map,
' the dirty flag and the lookup of command bars.
Imports System.Globalization
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB

Public Class HostDocument
    Implements IDocument, IMxDocument, IDocumentDirty2, ICommandBars, IDocumentEvents_Event
    Public ReadOnly Property Path As String
    Public ReadOnly Property Map As Map
    Public ReadOnly Property Streams As New Dictionary(Of String, Byte())
    Private ReadOnly m_App As HostApplication
    Private m_Dirty As Boolean

    Public Sub New(app As HostApplication, documentPath As String)
        m_App = app
        Path = documentPath
        Map = New Map(app.Window.Display)
        Dim root = If(File.Exists(Path), XElement.Load(Path), New XElement("MapDocument"))
        Dim extent As IEnvelope = New Envelope
        For Each l In root.Elements("Layer").Reverse()
            Try
                Dim fc = OpenClass(CStr(l.Attribute("path")))
                Map.AddLayer(New FeatureLayer With {.FeatureClass = fc, .Name = If(CStr(l.Attribute("name")), fc.AliasName)})
                extent.Union(CType(fc, IGeoDataset).Extent)
            Catch ex As Exception
                Console.Error.WriteLine("ArcMap: layer " & CStr(l.Attribute("path")) & " not opened: " & ex.Message)
            End Try
        Next
        If Map.SpatialReference Is Nothing Then Map.SpatialReference = New SpatialReferenceEnvironment().CreateGeographicCoordinateSystem(esriSRGeoCSType.esriSRGeoCS_WGS1984)
        Dim e = root.Element("Extent")
        If e IsNot Nothing Then
            extent.PutCoords(Number(e, "xmin"), Number(e, "ymin"), Number(e, "xmax"), Number(e, "ymax"))
        ElseIf extent.IsEmpty Then
            extent.PutCoords(-180, -90, 180, 90)
        Else
            extent.Expand(1.2, 1.2, True)
        End If
        Map.Extent = extent
        For Each s In root.Elements("Extension")
            Streams(CStr(s.Attribute("id"))) = Convert.FromBase64String(s.Value)
        Next
    End Sub

    Private Shared Function Number(e As XElement, name As String) As Double
        Return Double.Parse(CStr(e.Attribute(name)), CultureInfo.InvariantCulture)
    End Function

    Private ReadOnly Property Folder As String
        Get
            Return IO.Path.GetDirectoryName(Path)
        End Get
    End Property

    ' A feature class by its path below the document's folder: "folder.gdb\name" or "folder\name.shp".
    Private Function OpenClass(relative As String) As IFeatureClass
        Dim full = IO.Path.Combine(Folder, relative.Replace("\"c, "/"c))
        Dim name = IO.Path.GetFileName(full)
        Dim factory As IWorkspaceFactory = If(name.EndsWith(".shp", StringComparison.OrdinalIgnoreCase), New ShapefileWorkspaceFactory, CType(New FileGDBWorkspaceFactory, IWorkspaceFactory))
        Return CType(factory.OpenFromFile(IO.Path.GetDirectoryName(full), 0), IFeatureWorkspace).OpenFeatureClass(name)
    End Function

    ' Writes the document, with each add-in extension's stream saved anew.
    Public Sub Save()
        Dim b = Map.Extent
        Dim root As New XElement("MapDocument", New XElement("Extent",
            New XAttribute("xmin", b.XMin), New XAttribute("ymin", b.YMin), New XAttribute("xmax", b.XMax), New XAttribute("ymax", b.YMax)))
        For Each layer In Map.LayerList.OfType(Of IFeatureLayer)()
            Dim ds = CType(layer.FeatureClass, IDataset)
            Dim file = IO.Path.GetFullPath(ds.Workspace.PathName.Replace("\"c, "/"c)) & "/" & ds.Name
            If IO.File.Exists(file & ".shp") Then file &= ".shp"
            If file.StartsWith(Folder & "/") Then file = file.Substring(Folder.Length + 1)
            root.Add(New XElement("Layer", New XAttribute("name", layer.Name), New XAttribute("path", file.Replace("/"c, "\"c))))
        Next
        For Each x In m_App.AddInExtensions
            Using stream As New MemoryStream
                x.Value.HostSave(stream)
                Streams(x.Key) = stream.ToArray()
            End Using
        Next
        For Each s In Streams
            root.Add(New XElement("Extension", New XAttribute("id", s.Key), Convert.ToBase64String(s.Value)))
        Next
        root.Save(Path)
        m_Dirty = False
    End Sub

    Public ReadOnly Property CommandBars As ICommandBars Implements IDocument.CommandBars
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' noRecurse and noCreate are ignored. A toolbar id gives the bar, a declared command id gives
    ''' the item registered for that command, and any other id gives Nothing, whereas ArcMap can
    ''' create an item for a command not yet on a bar unless noCreate is set.
    ''' </summary>
    Public Function Find(id As IUID, Optional noRecurse As Boolean = False, Optional noCreate As Boolean = False) As ICommandItem Implements ICommandBars.Find
        Dim key = CStr(id.Value), item As HostItem = Nothing
        Dim bar = m_App.Toolbars.Find(Function(t) t.Id = key)
        If bar IsNot Nothing Then Return bar
        Return If(m_App.Commands.TryGetValue(key, item), item, Nothing)
    End Function

    Public ReadOnly Property FocusMap As IMap Implements IMxDocument.FocusMap
        Get
            Return Map
        End Get
    End Property

    Public ReadOnly Property ActiveView As IActiveView Implements IMxDocument.ActiveView
        Get
            Return Map
        End Get
    End Property

    Public Sub SetDirty() Implements IDocumentDirty.SetDirty
        m_Dirty = True
    End Sub

    Public Function IsDirty() As Boolean Implements IDocumentDirty.IsDirty
        Return m_Dirty
    End Function
End Class
