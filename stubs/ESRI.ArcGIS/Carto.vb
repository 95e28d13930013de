' Stand-in for the Carto part of the GIS object library the add-in was written for: the map and
' its view on the host's screen display, feature layers, graphics layers and their elements, the
' simple renderer and the feature index.
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto
    Public Enum esriViewDrawPhase
        esriViewGeography = 2
        esriViewGraphics = 8
        esriViewAll = 255
    End Enum

    Public Enum esriSelectionResultEnum
        esriSelectionResultNew = 0
    End Enum

    Public Interface ILayer
        Property Name As String
    End Interface

    Public Interface IEnumLayer
        Sub Reset()
        Function [Next]() As ILayer
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass As IFeatureClass
        Function Search(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor
    End Interface

    Public Interface IFeatureLayer2
        Inherits IFeatureLayer
    End Interface

    Public Interface IFeatureRenderer
    End Interface

    Public Interface IGeoFeatureLayer
        Inherits IFeatureLayer
        Property Renderer As IFeatureRenderer
    End Interface

    Public Interface IDataLayer2
        ReadOnly Property DataSourceName As IName
    End Interface

    Public Interface IFeatureSelection
        ReadOnly Property SelectionSet As ISelectionSet
        Sub SelectFeatures(filter As IQueryFilter, method As esriSelectionResultEnum, justOne As Boolean)
    End Interface

    Public Class SimpleRendererClass
        Implements IFeatureRenderer
        Public Property Symbol As ISymbol
    End Class

    Public Class FeatureLayer
        Implements IFeatureLayer2, IGeoFeatureLayer, IDataLayer2, IFeatureSelection
        Public Property Name As String Implements ILayer.Name
        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass
        Public Property Renderer As IFeatureRenderer Implements IGeoFeatureLayer.Renderer
        Public ReadOnly Property SelectionSet As ISelectionSet Implements IFeatureSelection.SelectionSet

        Public ReadOnly Property DataSourceName As IName Implements IDataLayer2.DataSourceName
            Get
                Return TryCast(FeatureClass, IDataset)?.FullName
            End Get
        End Property

        Public Function Search(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor Implements IFeatureLayer.Search
            Return FeatureClass.Search(filter, recycling)
        End Function

        ''' <summary>
        ''' Both method and justOne are ignored, so every match replaces the old selection, where
        ''' ArcMap combines it with the old selection by method and, with justOne, selects a single
        ''' feature.
        ''' </summary>
        Public Sub SelectFeatures(filter As IQueryFilter, method As esriSelectionResultEnum, justOne As Boolean) Implements IFeatureSelection.SelectFeatures
            _SelectionSet = FeatureClass.Select(filter, esriSelectionType.esriSelectionTypeHybrid, esriSelectionOption.esriSelectionOptionNormal, Nothing)
        End Sub
    End Class

    Friend Class EnumLayer
        Implements IEnumLayer
        Private ReadOnly m_Layers As List(Of ILayer)
        Private m_Index As Integer

        Friend Sub New(layers As List(Of ILayer))
            m_Layers = layers
        End Sub

        Public Sub Reset() Implements IEnumLayer.Reset
            m_Index = 0
        End Sub

        Public Function [Next]() As ILayer Implements IEnumLayer.Next
            m_Index += 1
            Return If(m_Index <= m_Layers.Count, m_Layers(m_Index - 1), Nothing)
        End Function
    End Class

    Public Interface IElement
        Property Geometry As IGeometry
    End Interface

    Public Interface IMarkerElement
        Property Symbol As ISimpleMarkerSymbol
    End Interface

    Public Interface ILineElement
        Property Symbol As ISimpleLineSymbol
    End Interface

    Public Interface IFillShapeElement
        Property Symbol As ISimpleFillSymbol
    End Interface

    Public MustInherit Class Element
        Implements IElement
        Public Property Geometry As IGeometry Implements IElement.Geometry
    End Class

    Public Class MarkerElement
        Inherits Element
        Implements IMarkerElement
        Public Property Symbol As ISimpleMarkerSymbol = New SimpleMarkerSymbolClass Implements IMarkerElement.Symbol
    End Class

    Public Class LineElement
        Inherits Element
        Implements ILineElement
        Public Property Symbol As ISimpleLineSymbol = New SimpleLineSymbol Implements ILineElement.Symbol
    End Class

    Public Class PolygonElement
        Inherits Element
        Implements IFillShapeElement
        Public Property Symbol As ISimpleFillSymbol = New SimpleFillSymbol Implements IFillShapeElement.Symbol
    End Class

    Public Class RectangleElement
        Inherits PolygonElement
    End Class

    Public Interface IGraphicsContainer
        Sub AddElement(element As IElement, zorder As Integer)
        Sub DeleteAllElements()
        Sub Reset()
        Function [Next]() As IElement
        Sub UpdateElement(element As IElement)
    End Interface

    Public Interface IBarrierProperties2
        Property Weight As Integer
    End Interface

    ' Elements are kept by reference, so an update needs only the redraw the caller asks for.
    Public Class GraphicsLayer
        Implements IGraphicsContainer, IBarrierProperties2
        Public ReadOnly Property Name As String
        Public ReadOnly Property Elements As New List(Of IElement)
        Public Property Weight As Integer Implements IBarrierProperties2.Weight
        Private m_Index As Integer

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public Sub AddElement(element As IElement, zorder As Integer) Implements IGraphicsContainer.AddElement
            Elements.Add(element)
        End Sub

        Public Sub DeleteAllElements() Implements IGraphicsContainer.DeleteAllElements
            Elements.Clear()
        End Sub

        Public Sub Reset() Implements IGraphicsContainer.Reset
            m_Index = 0
        End Sub

        Public Function [Next]() As IElement Implements IGraphicsContainer.Next
            m_Index += 1
            Return If(m_Index <= Elements.Count, Elements(m_Index - 1), Nothing)
        End Function

        Public Sub UpdateElement(element As IElement) Implements IGraphicsContainer.UpdateElement
        End Sub
    End Class

    Public Interface ICompositeGraphicsLayer
        Function AddLayer(name As String, ext As Object) As IGraphicsContainer
        Function FindLayer(name As String) As IGraphicsContainer
        Sub DeleteLayer(name As String)
    End Interface

    Public Interface ICompositeGraphicsLayer2
        Inherits ICompositeGraphicsLayer
    End Interface

    Public Class CompositeGraphicsLayer
        Implements ICompositeGraphicsLayer2
        Public ReadOnly Property Layers As New List(Of GraphicsLayer)

        Public Function AddLayer(name As String, ext As Object) As IGraphicsContainer Implements ICompositeGraphicsLayer.AddLayer
            Dim l As New GraphicsLayer(name)
            Layers.Add(l)
            Return l
        End Function

        Public Function FindLayer(name As String) As IGraphicsContainer Implements ICompositeGraphicsLayer.FindLayer
            Dim l = Layers.Find(Function(g) g.Name = name)
            If l Is Nothing Then Throw New ArgumentException("No graphics layer " & name)
            Return l
        End Function

        Public Sub DeleteLayer(name As String) Implements ICompositeGraphicsLayer.DeleteLayer
            If Layers.RemoveAll(Function(g) g.Name = name) = 0 Then Throw New ArgumentException("No graphics layer " & name)
        End Sub
    End Class

    Public Interface IMap
        ReadOnly Property Layers(uid As IUID, recursive As Boolean) As IEnumLayer
        ReadOnly Property LayerCount As Integer
        Sub AddLayer(layer As ILayer)
        ReadOnly Property BasicGraphicsLayer As ICompositeGraphicsLayer
        Property SpatialReference As ISpatialReference
        ReadOnly Property MapScale As Double
        Property Name As String
    End Interface

    Public Interface IActiveView
        Property Extent As IEnvelope
        ReadOnly Property ScreenDisplay As IScreenDisplay
        Sub Refresh()
        Sub PartialRefresh(phase As esriViewDrawPhase, data As Object, envelope As IEnvelope)
        Property ShowScrollBars As Boolean
        ReadOnly Property FocusMap As IMap
    End Interface

    ' The map and its data view, drawn on the host's screen display; the top layer is first.
    Public Class Map
        Implements IMap, IActiveView
        Public ReadOnly Property LayerList As New List(Of ILayer)
        Public ReadOnly Property Graphics As New CompositeGraphicsLayer
        Public ReadOnly Property Display As ScreenDisplay
        Public Property Name As String = "Layers" Implements IMap.Name
        ''' <summary>
        ''' Only stored here, since the host view shows no scroll bars whatever the value, unlike
        ''' ArcMap's data view.
        ''' </summary>
        Public Property ShowScrollBars As Boolean Implements IActiveView.ShowScrollBars

        Public Sub New(display As ScreenDisplay)
            Me.Display = display
        End Sub

        Public ReadOnly Property Layers(uid As IUID, recursive As Boolean) As IEnumLayer Implements IMap.Layers
            Get
                ' Both uid and recursive are ignored, so every layer comes back, top first, where
                ' ArcMap gives only layers of the asked type and can reach into group layers. The
                ' list is copied, so layers added during enumeration are not seen.
                Return New EnumLayer(LayerList.ToList())
            End Get
        End Property

        Public ReadOnly Property LayerCount As Integer Implements IMap.LayerCount
            Get
                Return LayerList.Count
            End Get
        End Property

        ' The first layer with a spatial reference gives the map its reference.
        Public Sub AddLayer(layer As ILayer) Implements IMap.AddLayer
            LayerList.Insert(0, layer)
            Dim ds = TryCast(TryCast(layer, IFeatureLayer)?.FeatureClass, IGeoDataset)
            If SpatialReference Is Nothing AndAlso ds IsNot Nothing Then SpatialReference = ds.SpatialReference
            Refresh()
        End Sub

        Public ReadOnly Property BasicGraphicsLayer As ICompositeGraphicsLayer Implements IMap.BasicGraphicsLayer
            Get
                Return Graphics
            End Get
        End Property

        Public Property SpatialReference As ISpatialReference Implements IMap.SpatialReference
            Get
                Return Display.DisplayTransformation.SpatialReference
            End Get
            Set(value As ISpatialReference)
                Display.DisplayTransformation.SpatialReference = value
            End Set
        End Property

        ' Degrees across the view in metres on the ground, over the view's width on a 96 dpi screen.
        Public ReadOnly Property MapScale As Double Implements IMap.MapScale
            Get
                Dim b = Extent, f = Display.DisplayTransformation.DeviceFrame
                ' ArcMap works from the map units of the spatial reference and the screen's real
                ' resolution, but this treats the extent as degrees at 96 dpi. For example, a view
                ' 1 degree wide at the equator across 900 pixels gives 111319.49 / (900 × 0.0254 /
                ' 96) ≈ 467,483. Math.Max keeps a zero-width frame from dividing by zero.
                Return b.Width * 111319.49 * Math.Cos((b.YMin + b.YMax) / 2 * Math.PI / 180) / (Math.Max(1, f.right - f.left) * 0.0254 / 96)
            End Get
        End Property

        Public Property Extent As IEnvelope Implements IActiveView.Extent
            Get
                Return Display.DisplayTransformation.VisibleBounds
            End Get
            Set(value As IEnvelope)
                Display.DisplayTransformation.VisibleBounds = value
            End Set
        End Property

        Public ReadOnly Property ScreenDisplay As IScreenDisplay Implements IActiveView.ScreenDisplay
            Get
                Return Display
            End Get
        End Property

        Public ReadOnly Property FocusMap As IMap Implements IActiveView.FocusMap
            Get
                Return Me
            End Get
        End Property

        Public Sub Refresh() Implements IActiveView.Refresh
            Display.Invalidate()
        End Sub

        ''' <summary>
        ''' The phase, data and envelope are ignored and the whole display is invalidated, where
        ''' ArcMap redraws only that phase within the envelope.
        ''' </summary>
        Public Sub PartialRefresh(phase As esriViewDrawPhase, data As Object, envelope As IEnvelope) Implements IActiveView.PartialRefresh
            Display.Invalidate()
        End Sub
    End Class

    Public Interface IFeatureIndex2
        Property FeatureClass As IFeatureClass
        Sub Index(trackCancel As Object, envelope As IEnvelope)
    End Interface

    Public Interface IIndexQuery2
        Sub NearestFeature(location As IGeometry, ByRef featureID As Integer, ByRef distance As Double)
    End Interface

    ' The shapes of the class within the indexed envelope, searched one by one.
    Public Class FeatureIndex
        Implements IFeatureIndex2, IIndexQuery2
        Public Property FeatureClass As IFeatureClass Implements IFeatureIndex2.FeatureClass
        Private ReadOnly m_Shapes As New List(Of KeyValuePair(Of Integer, IGeometry))

        Public Sub Index(trackCancel As Object, envelope As IEnvelope) Implements IFeatureIndex2.Index
            m_Shapes.Clear()
            Dim filter As ISpatialFilter = New SpatialFilter With {.Geometry = envelope, .GeometryField = FeatureClass.ShapeFieldName, .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects}
            Dim cursor = FeatureClass.Search(If(envelope Is Nothing OrElse envelope.IsEmpty, Nothing, filter), False)
            Dim f = cursor.NextFeature()
            Do Until f Is Nothing
                If f.Shape IsNot Nothing Then m_Shapes.Add(New KeyValuePair(Of Integer, IGeometry)(f.OID, f.Shape))
                f = cursor.NextFeature()
            Loop
        End Sub

        Public Sub NearestFeature(location As IGeometry, ByRef featureID As Integer, ByRef distance As Double) Implements IIndexQuery2.NearestFeature
            featureID = -1
            distance = Double.MaxValue
            For Each s In m_Shapes
                Dim d = CType(location, IProximityOperator).ReturnDistance(s.Value)
                If d < distance Then featureID = s.Key : distance = d
            Next
        End Sub
    End Class
End Namespace
