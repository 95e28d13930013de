' Stand-in for the Geodatabase part of the GIS object library the add-in was written for: a
' folder ending ".gdb" is a workspace holding each feature class as one XML file
' (<name>.xml: shape type, fields with domains, rows with their geometry); a folder of
' shapefiles is a workspace too (DataSources.vb reads and writes those). Opened workspaces and
' classes are cached, so opening one twice gives the same object. Store and Delete write at once.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase
    Friend Class Workspace
        Implements IWorkspace, IFeatureWorkspace, IWorkspaceEdit
        Private Shared ReadOnly Opened As New Dictionary(Of String, Workspace)
        Private ReadOnly m_Path As String
        Friend ReadOnly Folder As String
        Friend ReadOnly IsShapefile As Boolean
        Private ReadOnly m_Classes As New Dictionary(Of String, FeatureClass)(StringComparer.OrdinalIgnoreCase)
        Private m_Editing, m_InOperation As Boolean

        Private Sub New(path As String, folder As String, isShapefile As Boolean)
            m_Path = path
            Me.Folder = folder
            Me.IsShapefile = isShapefile
        End Sub

        ' The full path with '/' separators and no trailing separator.
        Friend Shared Function Normalise(path As String) As String
            Dim p = IO.Path.GetFullPath(path.Replace("\"c, "/"c))
            Return If(p.Length > 1, p.TrimEnd("/"c), p)
        End Function

        Friend Shared Function Open(path As String, isShapefile As Boolean) As Workspace
            Dim folder = Normalise(path), key = If(isShapefile, "shp:", "gdb:") & folder
            SyncLock Opened
                Dim ws As Workspace = Nothing
                If Not Opened.TryGetValue(key, ws) Then
                    ws = New Workspace(path, folder, isShapefile)
                    Opened(key) = ws
                End If
                Return ws
            End SyncLock
        End Function

        ' The path as opened, in the Windows form the add-in works with.
        Public ReadOnly Property PathName As String Implements IWorkspace.PathName
            Get
                Return m_Path.Replace("/"c, "\"c)
            End Get
        End Property

        Private ReadOnly Property Extension As String
            Get
                Return If(IsShapefile, ".shp", ".xml")
            End Get
        End Property

        Private Function ClassName(name As String) As String
            Return If(name.EndsWith(Extension, StringComparison.OrdinalIgnoreCase), name.Substring(0, name.Length - 4), name)
        End Function

        Public Function OpenFeatureClass(name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            name = ClassName(name)
            SyncLock m_Classes
                Dim fc As FeatureClass = Nothing
                If m_Classes.TryGetValue(name, fc) Then Return fc
                Dim file = Directory.GetFiles(Folder).FirstOrDefault(Function(f) String.Equals(Path.GetFileName(f), name & Extension, StringComparison.OrdinalIgnoreCase))
                If file Is Nothing Then Throw New COMException("The feature class " & name & " does not exist in " & m_Path)
                fc = New FeatureClass(Me, Path.GetFileNameWithoutExtension(file), file)
                fc.Load()
                m_Classes(name) = fc
                Return fc
            End SyncLock
        End Function

        Public Function CreateFeatureClass(name As String, fields As IFields, clsid As UID, extClsid As UID, featureType As esriFeatureType, shapeFieldName As String, configKeyword As String) As IFeatureClass Implements IFeatureWorkspace.CreateFeatureClass
            name = ClassName(name)
            SyncLock m_Classes
                Dim file = Path.Combine(Folder, name & Extension)
                If m_Classes.ContainsKey(name) OrElse IO.File.Exists(file) Then Throw New COMException("The feature class " & name & " already exists")
                Dim fc As New FeatureClass(Me, name, file) With {.Flds = CType(fields, Fields).Copy()}
                Dim shapeField = fc.Flds.FindField(shapeFieldName)
                If shapeField < 0 OrElse fc.Flds.FindType(esriFieldType.esriFieldTypeOID) < 0 Then Throw New COMException("The fields need an object id and the shape field " & shapeFieldName)
                fc.ShapeType = fc.Flds.Fld(shapeField).GeometryType
                fc.Save()
                m_Classes(name) = fc
                Return fc
            End SyncLock
        End Function

        ''' <summary>
        ''' Editing is only a flag in this stub. Nothing is buffered and withUndoRedo is ignored, so
        ''' Store and Delete write to disk at once and no undo history is kept. ArcObjects can keep
        ''' an undo/redo stack for the session.
        ''' </summary>
        Public Sub StartEditing(withUndoRedo As Boolean) Implements IWorkspaceEdit.StartEditing
            m_Editing = True
        End Sub

        ''' <summary>
        ''' Here saveEdits is ignored and only the flag is cleared, so everything already written by
        ''' Store or Delete stays on disk. ArcObjects discards the session's edits when saveEdits is
        ''' False.
        ''' </summary>
        Public Sub StopEditing(saveEdits As Boolean) Implements IWorkspaceEdit.StopEditing
            m_Editing = False
        End Sub

        Public Sub StartEditOperation() Implements IWorkspaceEdit.StartEditOperation
            m_InOperation = True
        End Sub

        Public Sub StopEditOperation() Implements IWorkspaceEdit.StopEditOperation
            m_InOperation = False
        End Sub

        Public Function IsBeingEdited() As Boolean Implements IWorkspaceEdit.IsBeingEdited
            Return m_Editing
        End Function

        Public ReadOnly Property IsInEditOperation As Boolean Implements IWorkspaceEdit.IsInEditOperation
            Get
                Return m_InOperation
            End Get
        End Property
    End Class

    Friend Class FeatureClass
        Implements IFeatureClass, IDataset, IGeoDataset, IName, IDatasetName2
        Private ReadOnly m_Workspace As Workspace
        Friend ReadOnly FilePath As String
        Friend Flds As New Fields
        Public Property ShapeType As esriGeometryType Implements IFeatureClass.ShapeType
        Public Property AliasName As String Implements IFeatureClass.AliasName
        ' One array of values per stored row, in field order; the shape slot holds an IGeometry.
        Friend ReadOnly Records As New List(Of Object())
        Friend NextOID As Integer = 1

        Friend Sub New(ws As Workspace, name As String, file As String)
            m_Workspace = ws
            Me.Name = name
            FilePath = file
            AliasName = name
        End Sub

        Public ReadOnly Property Name As String Implements IDataset.Name, IDatasetName2.Name

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return m_Workspace
            End Get
        End Property

        Public ReadOnly Property FullName As IName Implements IDataset.FullName
            Get
                Return Me
            End Get
        End Property

        Private Function Open() As Object Implements IName.Open
            Return Me
        End Function

        Public ReadOnly Property Fields As IFields Implements IFeatureClass.Fields
            Get
                Return Flds
            End Get
        End Property


        Public ReadOnly Property CLSID As UID Implements IFeatureClass.CLSID
            Get
                Return New UID With {.Value = "esriGeoDatabase.Feature"}
            End Get
        End Property


        Friend ReadOnly Property ShapeIndex As Integer
            Get
                Return Flds.FindType(esriFieldType.esriFieldTypeGeometry)
            End Get
        End Property

        Friend ReadOnly Property OIDIndex As Integer
            Get
                Return Flds.FindType(esriFieldType.esriFieldTypeOID)
            End Get
        End Property

        Public ReadOnly Property ShapeFieldName As String Implements IFeatureClass.ShapeFieldName
            Get
                Return Flds.Field(ShapeIndex).Name
            End Get
        End Property

        Public Function FindField(name As String) As Integer Implements IFeatureClass.FindField
            Return Flds.FindField(name)
        End Function

        ''' <summary>
        ''' This stub always gives WGS 1984, whatever the stored data holds. In ArcObjects this is
        ''' the spatial reference of the class's shape field.
        ''' </summary>
        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return WGS84.Instance
            End Get
        End Property

        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Dim e As New Envelope With {.SpatialReference = WGS84.Instance}
                SyncLock Records
                    For Each r In Records
                        If TypeOf r(ShapeIndex) Is IGeometry Then e.Union(CType(r(ShapeIndex), IGeometry).Envelope)
                    Next
                End SyncLock
                Return e
            End Get
        End Property

        ' The rows that pass the filter: "FIELD = value" terms joined by AND, and for a spatial
        ' filter a shape that intersects its geometry.
        Friend Function Query(filter As IQueryFilter) As List(Of Feature)
            Dim terms As New List(Of KeyValuePair(Of Integer, Object))
            Dim where = filter?.WhereClause
            If Not String.IsNullOrWhiteSpace(where) Then
                For Each term In Regex.Split(where, "\s+AND\s+", RegexOptions.IgnoreCase)
                    Dim m = Regex.Match(term, "^\s*[""\[]?(\w+)[""\]]?\s*=\s*(?:'((?:[^']|'')*)'|([-+.\w]+))\s*$")
                    Dim i = If(m.Success, FindField(m.Groups(1).Value), -1)
                    ' Any clause beyond "field = value" terms joined by AND throws here.
                    ' ArcObjects hands a full SQL where clause to the data source.
                    If i < 0 Then Throw New COMException("Unsupported where clause: " & where)
                    Dim v As Object = If(m.Groups(2).Success, m.Groups(2).Value.Replace("''", "'"), CObj(Double.Parse(m.Groups(3).Value, CultureInfo.InvariantCulture)))
                    terms.Add(New KeyValuePair(Of Integer, Object)(i, Flds.Fld(i).Convert(v)))
                Next
            End If
            Dim area = TryCast(filter, ISpatialFilter)?.Geometry
            Dim output = TryCast(filter, QueryFilter)?.OutputReference
            Dim result As New List(Of Feature)
            SyncLock Records
                For Each r In Records
                    If Not terms.All(Function(t) Equals(r(t.Key), t.Value)) Then Continue For
                    If area IsNot Nothing AndAlso Not (TypeOf r(ShapeIndex) Is IGeometry AndAlso GeometryBase.Intersects(area, CType(r(ShapeIndex), IGeometry))) Then Continue For
                    Dim f As New Feature(Me, CopyValues(r))
                    If output IsNot Nothing AndAlso TypeOf f.Shape Is IGeometry Then f.Shape.Project(output)
                    result.Add(f)
                Next
            End SyncLock
            Return result
        End Function

        Friend Shared Function CopyValues(values As Object()) As Object()
            Return values.Select(Function(v) If(TypeOf v Is IClone, CType(v, IClone).Clone(), v)).ToArray()
        End Function

        ''' <summary>
        ''' recycling is ignored here, so each NextFeature gives its own copy of the row. In
        ''' ArcObjects, with recycling True, one feature object is reused for every row.
        ''' </summary>
        Public Function Search(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            Return New Cursor(Query(filter))
        End Function

        ''' <summary>
        ''' The selection type, option and container are ignored. The set is a fixed list of the ids
        ''' that match at this moment, whereas in ArcObjects these arguments choose how the
        ''' selection is held.
        ''' </summary>
        Public Function [Select](filter As IQueryFilter, selType As esriSelectionType, selOption As esriSelectionOption, selectionContainer As IWorkspace) As ISelectionSet Implements IFeatureClass.Select
            Return New SelectionSet(Me, Query(filter).Select(Function(f) f.OID).ToList())
        End Function

        Public Function CreateFeature() As IFeature Implements IFeatureClass.CreateFeature
            Dim values = Enumerable.Repeat(Of Object)(DBNull.Value, Flds.FieldCount).ToArray()
            SyncLock Records
                values(OIDIndex) = NextOID
                NextOID += 1
            End SyncLock
            Return New Feature(Me, values)
        End Function

        Public Function GetFeature(id As Integer) As IFeature Implements IFeatureClass.GetFeature
            SyncLock Records
                Dim r = Records.Find(Function(x) CInt(x(OIDIndex)) = id)
                If r Is Nothing Then Throw New COMException("No feature with id " & id)
                Return New Feature(Me, CopyValues(r))
            End SyncLock
        End Function

        Friend Sub StoreRow(values As Object())
            SyncLock Records
                Dim id = CInt(values(OIDIndex))
                Dim i = Records.FindIndex(Function(x) CInt(x(OIDIndex)) = id)
                If i < 0 Then Records.Add(CopyValues(values)) Else Records(i) = CopyValues(values)
                Save()
            End SyncLock
        End Sub

        Friend Sub DeleteRow(id As Integer)
            SyncLock Records
                If Records.RemoveAll(Function(x) CInt(x(OIDIndex)) = id) > 0 Then Save()
            End SyncLock
        End Sub

        Friend Sub Load()
            If m_Workspace.IsShapefile Then
                DataSourcesFile.ShapefileStore.Load(Me)
                Return
            End If
            Dim root = XDocument.Load(FilePath).Root
            ShapeType = CType([Enum].Parse(GetType(esriGeometryType), "esriGeometry" & root.@shapeType), esriGeometryType)
            AliasName = If(root.@alias, Name)
            For Each e In root.<field>
                Dim f As New Field With {
                    .Name = e.@name,
                    .Type = CType([Enum].Parse(GetType(esriFieldType), "esriFieldType" & e.@type), esriFieldType),
                    .Length = CInt(If(e.@length, "0")),
                    .IsEditable = e.@editable <> "false",
                    .IsNullable = e.@nullable <> "false",
                    .GeometryType = ShapeType}
                If e.@default IsNot Nothing Then f.DefaultValue = FromText(f, e.@default)
                If e.<range>.Any() Then
                    f.Domain = New RangeDomain With {.MinValue = FromText(f, e.<range>.@min), .MaxValue = FromText(f, e.<range>.@max)}
                ElseIf e.<code>.Any() Then
                    Dim d As New CodedValueDomain
                    For Each c In e.<code>
                        d.Codes.Add(New KeyValuePair(Of Object, String)(FromText(f, c.@value), c.@name))
                    Next
                    f.Domain = d
                End If
                Flds.Add(f)
            Next
            For Each e In root.<row>
                Dim values = Enumerable.Repeat(Of Object)(DBNull.Value, Flds.FieldCount).ToArray()
                For Each v In e.Elements()
                    Dim i = Flds.FindField(v.Name.LocalName)
                    values(i) = FromText(Flds.Fld(i), v.Value)
                Next
                Records.Add(values)
                NextOID = Math.Max(NextOID, CInt(values(OIDIndex)) + 1)
            Next
        End Sub

        Friend Sub Save()
            If m_Workspace.IsShapefile Then
                DataSourcesFile.ShapefileStore.Save(Me)
                Return
            End If
            Dim fieldNodes = Enumerable.Range(0, Flds.FieldCount).Select(Function(i) FieldNode(Flds.Fld(i)))
            Dim rowNodes = Records.Select(Function(r) New XElement("row",
                Enumerable.Range(0, r.Length).Where(Function(i) Not IsDBNull(r(i))).Select(Function(i) New XElement(Flds.Field(i).Name, ToText(r(i))))))
            Dim doc = <?xml version="1.0" encoding="utf-8"?>
                      <featureClass shapeType=<%= ShapeType.ToString().Substring(12) %> alias=<%= AliasName %>>
                          <%= fieldNodes %>
                          <%= rowNodes %>
                      </featureClass>
            doc.Save(FilePath)
        End Sub

        Private Shared Function FieldNode(f As Field) As XElement
            Dim e = <field name=<%= f.Name %> type=<%= f.Type.ToString().Substring(13) %>
                        length=<%= If(f.Length > 0, CStr(f.Length), Nothing) %>
                        editable=<%= If(f.IsEditable, Nothing, "false") %>
                        nullable=<%= If(f.IsNullable, Nothing, "false") %>
                        default=<%= If(IsDBNull(f.DefaultValue), Nothing, ToText(f.DefaultValue)) %>/>
            If TypeOf f.Domain Is RangeDomain Then
                Dim d = CType(f.Domain, RangeDomain)
                e.Add(<range min=<%= ToText(d.MinValue) %> max=<%= ToText(d.MaxValue) %>/>)
            ElseIf TypeOf f.Domain Is CodedValueDomain Then
                For Each c In CType(f.Domain, CodedValueDomain).Codes
                    e.Add(<code value=<%= ToText(c.Key) %> name=<%= c.Value %>/>)
                Next
            End If
            Return e
        End Function

        ' Geometry as "x y" pairs joined by ", "; dates sortable; numbers invariant.
        Private Shared Function ToText(v As Object) As String
            If TypeOf v Is GeometryBase Then Return String.Join(", ", CType(v, GeometryBase).Vertices().Select(Function(p) ToText(p.X) & " " & ToText(p.Y)))
            If TypeOf v Is Date Then Return CDate(v).ToString("s", CultureInfo.InvariantCulture)
            If TypeOf v Is Double Then Return CDbl(v).ToString("R", CultureInfo.InvariantCulture)
            Return System.Convert.ToString(v, CultureInfo.InvariantCulture)
        End Function

        Private Function FromText(f As Field, s As String) As Object
            If f.Type = esriFieldType.esriFieldTypeGeometry Then
                Dim g As GeometryBase = If(ShapeType = esriGeometryType.esriGeometryPolygon, New Polygon, If(ShapeType = esriGeometryType.esriGeometryPolyline, CType(New Polyline, GeometryBase), New Point))
                g.SpatialReference = WGS84.Instance
                For Each pair In s.Split(","c)
                    Dim xy = pair.Trim().Split(" "c).Select(Function(t) Double.Parse(t, CultureInfo.InvariantCulture)).ToArray()
                    If TypeOf g Is Point Then CType(g, Point).PutCoords(xy(0), xy(1)) Else CType(g, PointCollectionBase).AddPoint(New Point(xy(0), xy(1), Nothing))
                Next
                Return g
            End If
            If f.Type = esriFieldType.esriFieldTypeDate Then Return Date.Parse(s, CultureInfo.InvariantCulture)
            If f.Type = esriFieldType.esriFieldTypeString Then Return s
            Return f.Convert(Double.Parse(s, CultureInfo.InvariantCulture))
        End Function
    End Class

    Friend Class Feature
        Implements IFeature, IRowSubtypes
        Private ReadOnly m_Class As FeatureClass
        Private ReadOnly m_Values As Object()

        Friend Sub New(fc As FeatureClass, values As Object())
            m_Class = fc
            m_Values = values
        End Sub

        Public Property Value(index As Integer) As Object Implements IRow.Value
            Get
                Return m_Values(index)
            End Get
            Set(v As Object)
                m_Values(index) = m_Class.Flds.Fld(index).Convert(v)
            End Set
        End Property

        Public ReadOnly Property Fields As IFields Implements IRow.Fields
            Get
                Return m_Class.Flds
            End Get
        End Property

        Public ReadOnly Property OID As Integer Implements IRow.OID
            Get
                Return CInt(m_Values(m_Class.OIDIndex))
            End Get
        End Property

        Public Property Shape As IGeometry Implements IFeature.Shape
            Get
                Return TryCast(m_Values(m_Class.ShapeIndex), IGeometry)
            End Get
            Set(g As IGeometry)
                If g IsNot Nothing Then
                    g = CType(CType(g, IClone).Clone(), IGeometry)
                    g.Project(WGS84.Instance)
                End If
                m_Values(m_Class.ShapeIndex) = If(g, CObj(DBNull.Value))
            End Set
        End Property

        Public ReadOnly Property ShapeCopy As IGeometry Implements IFeature.ShapeCopy
            Get
                Return If(Shape Is Nothing, Nothing, CType(CType(Shape, IClone).Clone(), IGeometry))
            End Get
        End Property

        Public Sub Store() Implements IRow.Store
            m_Class.StoreRow(m_Values)
        End Sub

        Public Sub Delete() Implements IRow.Delete
            m_Class.DeleteRow(OID)
        End Sub

        Public Sub InitDefaultValues() Implements IRowSubtypes.InitDefaultValues
            For i = 0 To m_Values.Length - 1
                If Not IsDBNull(m_Class.Flds.Fld(i).DefaultValue) Then m_Values(i) = m_Class.Flds.Fld(i).DefaultValue
            Next
        End Sub
    End Class

    Friend Class Cursor
        Implements ICursor, IFeatureCursor
        Private ReadOnly m_Rows As IEnumerator(Of Feature)

        Friend Sub New(rows As IEnumerable(Of Feature))
            m_Rows = rows.GetEnumerator()
        End Sub

        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            Return If(m_Rows.MoveNext(), m_Rows.Current, Nothing)
        End Function

        Public Function NextRow() As IRow Implements ICursor.NextRow
            Return NextFeature()
        End Function
    End Class

    Friend Class SelectionSet
        Implements ISelectionSet
        Private ReadOnly m_Class As FeatureClass
        Private ReadOnly m_IDs As List(Of Integer)

        Friend Sub New(fc As FeatureClass, ids As List(Of Integer))
            m_Class = fc
            m_IDs = ids
        End Sub

        Public ReadOnly Property Count As Integer Implements ISelectionSet.Count
            Get
                Return m_IDs.Count
            End Get
        End Property

        Public Sub Search(filter As IQueryFilter, recycling As Boolean, ByRef cursor As ICursor) Implements ISelectionSet.Search
            cursor = New Cursor(m_class.Query(filter).Where(Function(f) m_IDs.Contains(f.OID)))
        End Sub
    End Class
End Namespace
