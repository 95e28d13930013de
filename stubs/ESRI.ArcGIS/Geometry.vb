' Stand-in for the Geometry part of the GIS object library the add-in was written for: points,
' envelopes, polylines and polygons in one spatial reference (WGS 1984 degrees), so projecting
' only sets the reference.
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Geometry
    Public Enum esriGeometryType
        esriGeometryPoint = 1
        esriGeometryMultipoint = 2
        esriGeometryPolyline = 3
        esriGeometryPolygon = 4
        esriGeometryEnvelope = 5
        esriGeometryMultiPatch = 9
        esriGeometryLine = 13
    End Enum

    Public Enum esriGeometryDimension
        esriGeometry0Dimension = 1
        esriGeometry1Dimension = 2
        esriGeometry2Dimension = 4
    End Enum

    Public Enum esriSRGeoCSType
        esriSRGeoCS_WGS1984 = 4326
    End Enum

    Public Interface ISpatialReference
        ReadOnly Property Name As String
    End Interface

    Public Interface IGeometry
        ReadOnly Property GeometryType As esriGeometryType
        ReadOnly Property Dimension As esriGeometryDimension
        ReadOnly Property IsEmpty As Boolean
        ReadOnly Property Envelope As IEnvelope
        Property SpatialReference As ISpatialReference
        Sub Project(newReferenceSystem As ISpatialReference)
    End Interface

    Public Interface IGeometry5
        Inherits IGeometry
    End Interface

    Public Interface IPoint
        Inherits IGeometry5
        Property X As Double
        Property Y As Double
        Sub PutCoords(x As Double, y As Double)
    End Interface

    Public Interface IEnvelope
        Inherits IGeometry5
        Property XMin As Double
        Property YMin As Double
        Property XMax As Double
        Property YMax As Double
        ReadOnly Property Width As Double
        ReadOnly Property Height As Double
        ReadOnly Property LowerLeft As IPoint
        ReadOnly Property UpperLeft As IPoint
        ReadOnly Property LowerRight As IPoint
        ReadOnly Property UpperRight As IPoint
        Sub PutCoords(xMin As Double, yMin As Double, xMax As Double, yMax As Double)
        Sub Expand(dx As Double, dy As Double, asRatio As Boolean)
        Sub CenterAt(p As IPoint)
        Sub Union(other As IEnvelope)
    End Interface

    Public Interface IPolyline
        Inherits IGeometry5
    End Interface

    Public Interface IPolygon
        Inherits IGeometry5
    End Interface

    Public Interface IPointCollection
        ReadOnly Property PointCount As Integer
        ReadOnly Property Point(index As Integer) As IPoint
        Sub AddPoint(p As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
    End Interface

    Public Interface ISegmentCollection
        Sub SetRectangle(envelope As IEnvelope)
    End Interface

    Public Interface IRelationalOperator
        Function Within(other As IGeometry) As Boolean
    End Interface

    Public Interface IProximityOperator
        Function ReturnDistance(other As IGeometry) As Double
    End Interface

    Public Class SpatialReferenceEnvironment
        Public Function CreateGeographicCoordinateSystem(gcsType As Integer) As ISpatialReference
            ' Here any code but WGS 1984 throws ArgumentException, while ArcObjects builds the
            ' geographic system for any valid factory code.
            If gcsType <> esriSRGeoCSType.esriSRGeoCS_WGS1984 Then Throw New ArgumentException("Only WGS 1984 is known here.")
            Return WGS84.Instance
        End Function
    End Class

    Friend Class WGS84
        Implements ISpatialReference
        Friend Shared ReadOnly Instance As New WGS84
        Public ReadOnly Property Name As String = "GCS_WGS_1984" Implements ISpatialReference.Name
    End Class

    Public MustInherit Class GeometryBase
        Implements IGeometry5, IRelationalOperator, IProximityOperator, IClone

        Public Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference
        Public ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
        Public ReadOnly Property Dimension As esriGeometryDimension Implements IGeometry.Dimension

        Protected Sub New(type As esriGeometryType, dimension As esriGeometryDimension)
            GeometryType = type
            Me.Dimension = dimension
        End Sub

        ' The vertices; a ring is closed implicitly.
        Friend MustOverride Function Vertices() As List(Of IPoint)

        Public ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
            Get
                Return Vertices().Count = 0
            End Get
        End Property

        Public Overridable ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
            Get
                Dim e As New Envelope With {.SpatialReference = SpatialReference}
                For Each p In Vertices()
                    e.Add(p.X, p.Y)
                Next
                Return e
            End Get
        End Property

        ''' <summary>
        ''' Only the reference is replaced and a null one is ignored. Coordinates are never
        ''' transformed, unlike ArcObjects, which reprojects the vertices into the new system.
        ''' </summary>
        Public Sub Project(newReferenceSystem As ISpatialReference) Implements IGeometry.Project
            If newReferenceSystem IsNot Nothing Then SpatialReference = newReferenceSystem
        End Sub

        Public Overridable Function Clone() As IClone Implements IClone.Clone
            Return MemberwiseClone()
        End Function

        ''' <summary>
        ''' This checks vertices only, each of which must lie strictly inside an envelope or
        ''' polygon. Edges between vertices are not tested, so a concave shape can pass with an edge
        ''' outside, and any other kind of area gives False. ArcObjects relates the full shapes.
        ''' </summary>
        Public Function Within(other As IGeometry) As Boolean Implements IRelationalOperator.Within
            Dim v = Vertices()
            Return v.Count > 0 AndAlso v.All(Function(p) Inside(other, p.X, p.Y))
        End Function

        ''' <summary>
        ''' This gives 0 only when a point lies strictly inside an envelope or polygon. Shapes that
        ''' cross or overlap otherwise get a vertex-to-edge distance above 0, whereas ArcObjects
        ''' returns 0 for any geometries that touch or intersect.
        ''' </summary>
        Public Function ReturnDistance(other As IGeometry) As Double Implements IProximityOperator.ReturnDistance
            Dim o = CType(other, GeometryBase)
            Dim p = TryCast(If(TypeOf Me Is Point, Me, o), Point), area = If(p Is Me, o, Me)
            If p IsNot Nothing AndAlso Not p.IsEmpty AndAlso Inside(area, p.X, p.Y) Then Return 0
            Return Math.Min(VertexDistance(Me, o), VertexDistance(o, Me))
        End Function

        ' Nearest distance from a's vertices to b's outline.
        Private Shared Function VertexDistance(a As GeometryBase, b As GeometryBase) As Double
            Dim d = Double.MaxValue, w = b.Vertices(), closed = b.Dimension = esriGeometryDimension.esriGeometry2Dimension
            For Each p In a.Vertices()
                For i = 0 To w.Count - 1
                    If i = w.Count - 1 AndAlso Not closed AndAlso w.Count > 1 Then Exit For
                    Dim q1 = w(i), q2 = w((i + 1) Mod w.Count)
                    Dim dx = q2.X - q1.X, dy = q2.Y - q1.Y, len = dx * dx + dy * dy
                    Dim t = If(len = 0, 0, Math.Max(0, Math.Min(1, ((p.X - q1.X) * dx + (p.Y - q1.Y) * dy) / len)))
                    d = Math.Min(d, Math.Sqrt((p.X - q1.X - t * dx) ^ 2 + (p.Y - q1.Y - t * dy) ^ 2))
                Next
            Next
            Return d
        End Function

        ' True when (x, y) lies inside an envelope or polygon.
        Friend Shared Function Inside(area As IGeometry, x As Double, y As Double) As Boolean
            If TypeOf area Is IEnvelope Then
                Dim e = CType(area, IEnvelope)
                Return x > e.XMin AndAlso x < e.XMax AndAlso y > e.YMin AndAlso y < e.YMax
            End If
            If Not TypeOf area Is Polygon Then Return False
            Dim r = CType(area, Polygon).Vertices(), result = False
            For i = 0 To r.Count - 1
                Dim a = r(i), b = r((i + 1) Mod r.Count)
                If (a.Y > y) <> (b.Y > y) AndAlso x < a.X + (y - a.Y) * (b.X - a.X) / (b.Y - a.Y) Then result = Not result
            Next
            Return result
        End Function

        ' The shapes meet: a vertex of one lies inside or on the other, or two edges cross.
        Friend Shared Function Intersects(a As IGeometry, b As IGeometry) As Boolean
            Dim ea = a.Envelope, eb = b.Envelope
            If ea.IsEmpty OrElse eb.IsEmpty Then Return False
            If ea.XMin > eb.XMax OrElse eb.XMin > ea.XMax OrElse ea.YMin > eb.YMax OrElse eb.YMin > ea.YMax Then Return False
            Dim ga = CType(a, GeometryBase), gb = CType(b, GeometryBase)
            If ga.Vertices().Any(Function(p) Inside(b, p.X, p.Y)) OrElse gb.Vertices().Any(Function(p) Inside(a, p.X, p.Y)) Then Return True
            If VertexDistance(ga, gb) < 0.000000000001 OrElse VertexDistance(gb, ga) < 0.000000000001 Then Return True
            Dim side = Function(p As IPoint, q As IPoint, r As IPoint) Math.Sign((q.X - p.X) * (r.Y - p.Y) - (q.Y - p.Y) * (r.X - p.X))
            Return Edges(ga).Any(Function(s) Edges(gb).Any(Function(t) side(s(0), s(1), t(0)) * side(s(0), s(1), t(1)) < 0 AndAlso side(t(0), t(1), s(0)) * side(t(0), t(1), s(1)) < 0))
        End Function

        ' The outline's edges, a ring closed.
        Private Shared Function Edges(g As GeometryBase) As List(Of IPoint())
            Dim v = g.Vertices(), n = If(g.Dimension = esriGeometryDimension.esriGeometry2Dimension AndAlso v.Count > 2, v.Count, v.Count - 1)
            Return Enumerable.Range(0, Math.Max(0, n)).Select(Function(i) New IPoint() {v(i), v((i + 1) Mod v.Count)}).ToList()
        End Function
    End Class

    Public Class Point
        Inherits GeometryBase
        Implements IPoint

        Public Property X As Double = Double.NaN Implements IPoint.X
        Public Property Y As Double = Double.NaN Implements IPoint.Y

        Public Sub New()
            MyBase.New(esriGeometryType.esriGeometryPoint, esriGeometryDimension.esriGeometry0Dimension)
        End Sub

        Friend Sub New(x As Double, y As Double, sr As ISpatialReference)
            Me.New()
            Me.X = x
            Me.Y = y
            SpatialReference = sr
        End Sub

        Public Sub PutCoords(x As Double, y As Double) Implements IPoint.PutCoords
            Me.X = x
            Me.Y = y
        End Sub

        Friend Overrides Function Vertices() As List(Of IPoint)
            Return If(Double.IsNaN(X) OrElse Double.IsNaN(Y), New List(Of IPoint), New List(Of IPoint) From {Me})
        End Function
    End Class

    Public Class Envelope
        Inherits GeometryBase
        Implements IEnvelope

        Public Property XMin As Double = Double.NaN Implements IEnvelope.XMin
        Public Property YMin As Double = Double.NaN Implements IEnvelope.YMin
        Public Property XMax As Double = Double.NaN Implements IEnvelope.XMax
        Public Property YMax As Double = Double.NaN Implements IEnvelope.YMax

        Public Sub New()
            MyBase.New(esriGeometryType.esriGeometryEnvelope, esriGeometryDimension.esriGeometry2Dimension)
        End Sub

        Friend Overrides Function Vertices() As List(Of IPoint)
            If Double.IsNaN(XMin) Then Return New List(Of IPoint)
            Return New List(Of IPoint) From {LowerLeft, LowerRight, Corner(XMax, YMax), UpperLeft}
        End Function

        Public Overrides ReadOnly Property Envelope As IEnvelope
            Get
                Return CType(Clone(), IEnvelope)
            End Get
        End Property

        Public ReadOnly Property Width As Double Implements IEnvelope.Width
            Get
                Return XMax - XMin
            End Get
        End Property

        Public ReadOnly Property Height As Double Implements IEnvelope.Height
            Get
                Return YMax - YMin
            End Get
        End Property

        Private Function Corner(x As Double, y As Double) As IPoint
            Return New Point(x, y, SpatialReference)
        End Function

        Public ReadOnly Property LowerLeft As IPoint Implements IEnvelope.LowerLeft
            Get
                Return Corner(XMin, YMin)
            End Get
        End Property

        Public ReadOnly Property UpperLeft As IPoint Implements IEnvelope.UpperLeft
            Get
                Return Corner(XMin, YMax)
            End Get
        End Property

        Public ReadOnly Property LowerRight As IPoint Implements IEnvelope.LowerRight
            Get
                Return Corner(XMax, YMin)
            End Get
        End Property

        Public ReadOnly Property UpperRight As IPoint Implements IEnvelope.UpperRight
            Get
                Return Corner(XMax, YMax)
            End Get
        End Property

        Public Sub PutCoords(xMin As Double, yMin As Double, xMax As Double, yMax As Double) Implements IEnvelope.PutCoords
            Me.XMin = Math.Min(xMin, xMax)
            Me.XMax = Math.Max(xMin, xMax)
            Me.YMin = Math.Min(yMin, yMax)
            Me.YMax = Math.Max(yMin, yMax)
        End Sub

        Friend Sub Add(x As Double, y As Double)
            If Double.IsNaN(XMin) Then
                PutCoords(x, y, x, y)
            Else
                PutCoords(Math.Min(XMin, x), Math.Min(YMin, y), Math.Max(XMax, x), Math.Max(YMax, y))
            End If
        End Sub

        Public Sub Expand(dx As Double, dy As Double, asRatio As Boolean) Implements IEnvelope.Expand
            If asRatio Then
                dx = Width * (dx - 1) / 2
                dy = Height * (dy - 1) / 2
            End If
            PutCoords(XMin - dx, YMin - dy, XMax + dx, YMax + dy)
        End Sub

        Public Sub CenterAt(p As IPoint) Implements IEnvelope.CenterAt
            Dim w = Width / 2, h = Height / 2
            PutCoords(p.X - w, p.Y - h, p.X + w, p.Y + h)
        End Sub

        Public Sub Union(other As IEnvelope) Implements IEnvelope.Union
            If other.IsEmpty Then Return
            Add(other.XMin, other.YMin)
            Add(other.XMax, other.YMax)
        End Sub
    End Class

    Public MustInherit Class PointCollectionBase
        Inherits GeometryBase
        Implements IPointCollection

        Private m_Points As New List(Of IPoint)

        Protected Sub New(type As esriGeometryType, dimension As esriGeometryDimension)
            MyBase.New(type, dimension)
        End Sub

        Friend Overrides Function Vertices() As List(Of IPoint)
            Return m_Points
        End Function

        Public ReadOnly Property PointCount As Integer Implements IPointCollection.PointCount
            Get
                Return m_Points.Count
            End Get
        End Property

        Public ReadOnly Property Point(index As Integer) As IPoint Implements IPointCollection.Point
            Get
                Return m_Points(index)
            End Get
        End Property

        ''' <summary>
        ''' before and after are ignored, so the point always goes to the end as a new Point in this
        ''' collection's reference. ArcObjects inserts it before or after the given index.
        ''' </summary>
        Public Sub AddPoint(p As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IPointCollection.AddPoint
            m_Points.Add(New Point(p.X, p.Y, SpatialReference))
        End Sub

        Public Overrides Function Clone() As IClone
            Dim c = CType(MemberwiseClone(), PointCollectionBase)
            c.m_Points = m_Points.Select(Function(p) CType(New Point(p.X, p.Y, SpatialReference), IPoint)).ToList()
            Return c
        End Function
    End Class

    Public Class Polyline
        Inherits PointCollectionBase
        Implements IPolyline

        Public Sub New()
            MyBase.New(esriGeometryType.esriGeometryPolyline, esriGeometryDimension.esriGeometry1Dimension)
        End Sub
    End Class

    Public Class Polygon
        Inherits PointCollectionBase
        Implements IPolygon, ISegmentCollection

        Public Sub New()
            MyBase.New(esriGeometryType.esriGeometryPolygon, esriGeometryDimension.esriGeometry2Dimension)
        End Sub

        Public Sub SetRectangle(envelope As IEnvelope) Implements ISegmentCollection.SetRectangle
            Vertices().Clear()
            SpatialReference = envelope.SpatialReference
            For Each p In CType(envelope, Envelope).Vertices()
                AddPoint(p)
            Next
        End Sub
    End Class
End Namespace
