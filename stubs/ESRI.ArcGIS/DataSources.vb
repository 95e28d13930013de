' Stand-in for the DataSourcesGDB and DataSourcesFile parts of the GIS object library the add-in
' was written for: workspace factories for ".gdb" folders and shapefile folders, and shapefile
' reading and writing through NetTopologySuite.IO.Esri.Shapefile.
Imports System.IO
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Dbf.Fields
Imports NetTopologySuite.IO.Esri.Shapefiles.Writers
Imports NTS = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.DataSourcesGDB
    Public Class FileGDBWorkspaceFactory
        Implements IWorkspaceFactory

        Public Function IsWorkspace(fileName As String) As Boolean Implements IWorkspaceFactory.IsWorkspace
            If String.IsNullOrEmpty(fileName) Then Return False
            Dim folder = Workspace.Normalise(fileName)
            Return folder.EndsWith(".gdb", StringComparison.OrdinalIgnoreCase) AndAlso Directory.Exists(folder)
        End Function

        Public Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            If Not IsWorkspace(fileName) Then Throw New COMException("Not a file geodatabase: " & fileName)
            Return Workspace.Open(fileName, False)
        End Function
    End Class
End Namespace

Namespace ESRI.ArcGIS.DataSourcesFile
    Public Class ShapefileWorkspaceFactory
        Implements IWorkspaceFactory

        Public Function IsWorkspace(fileName As String) As Boolean Implements IWorkspaceFactory.IsWorkspace
            Return Not String.IsNullOrEmpty(fileName) AndAlso Directory.Exists(Workspace.Normalise(fileName))
        End Function

        Public Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            If Not IsWorkspace(fileName) Then Throw New COMException("Not a folder: " & fileName)
            Return Workspace.Open(fileName, True)
        End Function
    End Class

    ' A shapefile is read whole into its class and written whole again after each change;
    ' FID numbers the records from 0.
    Friend Module ShapefileStore
        Friend Sub Load(fc As FeatureClass)
            Using r = Shapefile.OpenRead(fc.FilePath)
                Dim t = r.ShapeType.ToString()
                ' Any shape type other than polygon or polyline is read as point here, and ToShape
                ' then keeps only the first coordinate, so a multipoint shapefile loses its other
                ' points, where ArcGIS keeps such a class as multipoint.
                fc.ShapeType = If(t.StartsWith("Polygon"), esriGeometryType.esriGeometryPolygon, If(t.StartsWith("PolyLine"), esriGeometryType.esriGeometryPolyline, esriGeometryType.esriGeometryPoint))
                fc.Flds.Add(New Field With {.Name = "FID", .Type = esriFieldType.esriFieldTypeOID})
                fc.Flds.Add(New Field With {.Name = "Shape", .Type = esriFieldType.esriFieldTypeGeometry, .GeometryType = fc.ShapeType})
                For Each d In r.Fields
                    Dim type = esriFieldType.esriFieldTypeString
                    If d.FieldType = Dbf.DbfType.Date Then type = esriFieldType.esriFieldTypeDate
                    If d.FieldType = Dbf.DbfType.Float OrElse d.FieldType = Dbf.DbfType.Numeric Then type = If(d.NumericScale = 0 AndAlso d.Length <= 11, esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeDouble)
                    fc.Flds.Add(New Field With {.Name = d.Name, .Type = type, .Length = If(type = esriFieldType.esriFieldTypeString, d.Length, 0)})
                Next
                fc.NextOID = 0
                While r.Read()
                    Dim values = New Object(fc.Flds.FieldCount - 1) {}
                    values(0) = fc.NextOID
                    values(1) = ToShape(r.Geometry, fc.ShapeType)
                    For i = 0 To r.Fields.Count - 1
                        values(i + 2) = fc.Flds.Fld(i + 2).Convert(r.Fields(i).Value)
                    Next
                    fc.Records.Add(values)
                    fc.NextOID += 1
                End While
            End Using
        End Sub

        Friend Sub Save(fc As FeatureClass)
            Dim dbf As New List(Of DbfField), source As New List(Of Integer)
            For i = 0 To fc.Flds.FieldCount - 1
                Dim f = fc.Flds.Fld(i)
                Select Case f.Type
                    Case esriFieldType.esriFieldTypeString : dbf.AddCharacterField(f.Name, If(f.Length > 0, Math.Min(f.Length, 254), 254))
                    Case esriFieldType.esriFieldTypeSmallInteger, esriFieldType.esriFieldTypeInteger : dbf.AddNumericInt32Field(f.Name)
                    Case esriFieldType.esriFieldTypeSingle, esriFieldType.esriFieldTypeDouble : dbf.AddNumericDoubleField(f.Name)
                    Case esriFieldType.esriFieldTypeDate : dbf.AddDateField(f.Name)
                    Case Else : Continue For
                End Select
                source.Add(i)
            Next
            Dim shapeType = If(fc.ShapeType = esriGeometryType.esriGeometryPolygon, NetTopologySuite.IO.Esri.ShapeType.Polygon, If(fc.ShapeType = esriGeometryType.esriGeometryPolyline, NetTopologySuite.IO.Esri.ShapeType.PolyLine, NetTopologySuite.IO.Esri.ShapeType.Point))
            Using w = Shapefile.OpenWrite(fc.FilePath, New ShapefileWriterOptions(shapeType, dbf.ToArray()))
                For Each r In fc.Records
                    w.Geometry = ToNts(TryCast(r(fc.ShapeIndex), IGeometry))
                    For j = 0 To source.Count - 1
                        Dim v = r(source(j))
                        dbf(j).Value = If(IsDBNull(v), Nothing, If(TypeOf v Is Short, CInt(v), v))
                    Next
                    w.Write()
                Next
            End Using
        End Sub

        Private Function ToShape(g As NTS.Geometry, type As esriGeometryType) As Object
            If g Is Nothing OrElse g.IsEmpty Then Return DBNull.Value
            If type = esriGeometryType.esriGeometryPoint Then Return New Point(g.Coordinate.X, g.Coordinate.Y, WGS84.Instance)
            Dim c As PointCollectionBase = If(type = esriGeometryType.esriGeometryPolygon, New Polygon, CType(New Polyline, PointCollectionBase))
            ' Every shape read gets WGS84 here whatever projection file the shapefile has, unlike
            ' ArcGIS, which takes the spatial reference from that file.
            c.SpatialReference = WGS84.Instance
            ' Only the first part is kept, and of a polygon only its outer ring, so holes and
            ' further parts are dropped on read and gone after the next Save, where ArcGIS keeps
            ' every part and ring.
            Dim coords = If(TypeOf g.GetGeometryN(0) Is NTS.Polygon, CType(g.GetGeometryN(0), NTS.Polygon).ExteriorRing.Coordinates, g.GetGeometryN(0).Coordinates)
            For Each p In coords
                c.AddPoint(New Point(p.X, p.Y, Nothing))
            Next
            Return c
        End Function

        Private Function ToNts(g As IGeometry) As NTS.Geometry
            If g Is Nothing OrElse g.IsEmpty Then Return Nothing
            If TypeOf g Is IPoint Then Return New NTS.Point(CType(g, IPoint).X, CType(g, IPoint).Y)
            Dim pc = CType(g, IPointCollection)
            Dim coords = Enumerable.Range(0, pc.PointCount).Select(Function(i) New NTS.Coordinate(pc.Point(i).X, pc.Point(i).Y)).ToList()
            If TypeOf g Is IPolyline Then Return New NTS.MultiLineString({New NTS.LineString(coords.ToArray())})
            If Not coords(0).Equals2D(coords(coords.Count - 1)) Then coords.Add(coords(0))
            Return New NTS.MultiPolygon({New NTS.Polygon(New NTS.LinearRing(coords.ToArray()))})
        End Function
    End Module
End Namespace
