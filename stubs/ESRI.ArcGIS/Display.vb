' Stand-in for the Display part of the GIS object library the add-in was written for: colours,
' simple symbols, the screen display of the host's map view with its transformation between
' pixels and map units, and the rubber bands that sketch lines and polygons on it.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Display
    Public Enum esriSimpleLineStyle
        esriSLSSolid = 0
    End Enum

    Public Enum esriSimpleMarkerStyle
        esriSMSX = 3
    End Enum

    Public Enum esriSimpleFillStyle
        esriSFSForwardDiagonal = 4
    End Enum

    Public Interface IColor
        Property RGB As Integer
        Property Transparency As Byte
    End Interface

    Public Interface IRgbColor
        Inherits IColor
        Property Red As Integer
        Property Green As Integer
        Property Blue As Integer
    End Interface

    Public Class RgbColor
        Implements IRgbColor
        Public Property Red As Integer Implements IRgbColor.Red
        Public Property Green As Integer Implements IRgbColor.Green
        Public Property Blue As Integer Implements IRgbColor.Blue
        Public Property Transparency As Byte = 255 Implements IColor.Transparency

        Public Property RGB As Integer Implements IColor.RGB
            Get
                Return Red Or (Green << 8) Or (Blue << 16)
            End Get
            Set(value As Integer)
                Red = value And 255
                Green = (value >> 8) And 255
                Blue = (value >> 16) And 255
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Only an RGB colour here, with none of the grey level that ArcGIS's GrayColor has.
    ''' </summary>
    Public Class GrayColor
        Inherits RgbColor
    End Class

    Public Interface ISymbol
    End Interface

    Public Interface ISimpleLineSymbol
        Inherits ISymbol
        Property Color As IColor
        Property Width As Double
        Property Style As esriSimpleLineStyle
    End Interface

    Public Interface ISimpleMarkerSymbol
        Inherits ISymbol
        Property Color As IColor
        Property Size As Double
        Property Style As esriSimpleMarkerStyle
        Property Outline As Boolean
        Property OutlineColor As IColor
    End Interface

    Public Interface ISimpleFillSymbol
        Inherits ISymbol
        Property Color As IColor
        Property Style As esriSimpleFillStyle
        Property Outline As ISimpleLineSymbol
    End Interface

    Public Class SimpleLineSymbolClass
        Implements ISimpleLineSymbol
        Public Property Color As IColor = New RgbColor Implements ISimpleLineSymbol.Color
        Public Property Width As Double = 1 Implements ISimpleLineSymbol.Width
        Public Property Style As esriSimpleLineStyle Implements ISimpleLineSymbol.Style
    End Class

    Public Class SimpleLineSymbol
        Inherits SimpleLineSymbolClass
    End Class

    Public Class SimpleMarkerSymbolClass
        Implements ISimpleMarkerSymbol
        Public Property Color As IColor = New RgbColor Implements ISimpleMarkerSymbol.Color
        Public Property Size As Double = 8 Implements ISimpleMarkerSymbol.Size
        Public Property Style As esriSimpleMarkerStyle Implements ISimpleMarkerSymbol.Style
        Public Property Outline As Boolean Implements ISimpleMarkerSymbol.Outline
        Public Property OutlineColor As IColor Implements ISimpleMarkerSymbol.OutlineColor
    End Class

    Public Class SimpleFillSymbol
        Implements ISimpleFillSymbol
        Public Property Color As IColor = New RgbColor Implements ISimpleFillSymbol.Color
        Public Property Style As esriSimpleFillStyle Implements ISimpleFillSymbol.Style
        Public Property Outline As ISimpleLineSymbol = New SimpleLineSymbol Implements ISimpleFillSymbol.Outline
    End Class

    Public Delegate Sub ITransformEvents_VisibleBoundsUpdatedEventHandler(sender As IDisplayTransformation, sizeChanged As Boolean)

    Public Interface ITransformEvents_Event
        Event VisibleBoundsUpdated As ITransformEvents_VisibleBoundsUpdatedEventHandler
    End Interface

    Public Interface IDisplayTransformation
        Sub FromMapPoint(mapPoint As IPoint, ByRef x As Integer, ByRef y As Integer)
        Function ToMapPoint(x As Integer, y As Integer) As IPoint
        Property DeviceFrame As tagRECT
        Property VisibleBounds As IEnvelope
        Property SpatialReference As ISpatialReference
    End Interface

    ' The requested bounds are kept; the visible bounds are them widened about their centre to
    ' the shape of the device frame.
    Public Class DisplayTransformation
        Implements IDisplayTransformation, ITransformEvents_Event
        Private m_Frame As tagRECT
        Private m_Bounds As IEnvelope
        Public Event VisibleBoundsUpdated As ITransformEvents_VisibleBoundsUpdatedEventHandler Implements ITransformEvents_Event.VisibleBoundsUpdated
        Public Property SpatialReference As ISpatialReference Implements IDisplayTransformation.SpatialReference

        Public Property DeviceFrame As tagRECT Implements IDisplayTransformation.DeviceFrame
            Get
                Return m_Frame
            End Get
            Set(value As tagRECT)
                Dim changed = value.right - value.left <> m_Frame.right - m_Frame.left OrElse value.bottom - value.top <> m_Frame.bottom - m_Frame.top
                m_Frame = value
                If changed Then RaiseEvent VisibleBoundsUpdated(Me, True)
            End Set
        End Property

        Public Property VisibleBounds As IEnvelope Implements IDisplayTransformation.VisibleBounds
            Get
                Dim e As IEnvelope = New Envelope With {.SpatialReference = SpatialReference}
                If m_Bounds Is Nothing Then Return e
                Dim w = Math.Max(1, m_Frame.right - m_Frame.left), h = Math.Max(1, m_Frame.bottom - m_Frame.top)
                Dim s = Math.Max(m_Bounds.Width / w, m_Bounds.Height / h) / 2
                Dim cx = (m_Bounds.XMin + m_Bounds.XMax) / 2, cy = (m_Bounds.YMin + m_Bounds.YMax) / 2
                e.PutCoords(cx - w * s, cy - h * s, cx + w * s, cy + h * s)
                Return e
            End Get
            Set(value As IEnvelope)
                m_Bounds = value.Envelope
                RaiseEvent VisibleBoundsUpdated(Me, False)
            End Set
        End Property

        ' Map units per pixel.
        Private Function Scale(b As IEnvelope) As Double
            Return b.Width / Math.Max(1, m_Frame.right - m_Frame.left)
        End Function

        Public Sub FromMapPoint(mapPoint As IPoint, ByRef x As Integer, ByRef y As Integer) Implements IDisplayTransformation.FromMapPoint
            Dim b = VisibleBounds, s = Scale(b)
            x = m_Frame.left + CInt(Math.Round((mapPoint.X - b.XMin) / s))
            y = m_Frame.top + CInt(Math.Round((b.YMax - mapPoint.Y) / s))
        End Sub

        Public Function ToMapPoint(x As Integer, y As Integer) As IPoint Implements IDisplayTransformation.ToMapPoint
            Dim b = VisibleBounds, s = Scale(b)
            Dim p As IPoint = New Geometry.Point With {.SpatialReference = SpatialReference}
            p.PutCoords(b.XMin + (x - m_Frame.left) * s, b.YMax - (y - m_Frame.top) * s)
            Return p
        End Function
    End Class

    Public Interface IScreenDisplay
        ReadOnly Property DisplayTransformation As IDisplayTransformation
        ReadOnly Property ClipEnvelope As IEnvelope
        ReadOnly Property hWnd As Integer
    End Interface

    ' The display of one host control: its frame follows the control's size, and painting it
    ' runs the painters in order (the host's map drawing first, then whatever is added).
    Public Class ScreenDisplay
        Implements IScreenDisplay
        Public ReadOnly Property Control As Control
        Public ReadOnly Property Painters As New List(Of Action(Of Graphics))
        ' While a rubber band tracks, the host keeps mouse events from the current tool.
        Public Property Tracking As Boolean
        Private ReadOnly m_Transformation As New DisplayTransformation

        Public Sub New(control As Control)
            Me.Control = control
            AddHandler control.Resize, Sub() m_Transformation.DeviceFrame = New tagRECT With {.right = control.ClientSize.Width, .bottom = control.ClientSize.Height}
            AddHandler control.Paint, Sub(s, e) Painters.ToList().ForEach(Sub(p) p(e.Graphics))
            m_Transformation.DeviceFrame = New tagRECT With {.right = control.ClientSize.Width, .bottom = control.ClientSize.Height}
        End Sub

        Public ReadOnly Property DisplayTransformation As IDisplayTransformation Implements IScreenDisplay.DisplayTransformation
            Get
                Return m_Transformation
            End Get
        End Property

        Public ReadOnly Property ClipEnvelope As IEnvelope Implements IScreenDisplay.ClipEnvelope
            Get
                ' Always the whole visible bounds here, where in ArcGIS the clip envelope is the
                ' area being drawn, which can be smaller.
                Return m_Transformation.VisibleBounds
            End Get
        End Property

        Public ReadOnly Property hWnd As Integer Implements IScreenDisplay.hWnd
            Get
                Return CInt(Control.Handle.ToInt64())
            End Get
        End Property

        Public Sub Invalidate()
            Control.Invalidate()
        End Sub
    End Class

    Public Interface IRubberBand
        Function TrackNew(screenDisplay As IScreenDisplay, symbol As ISymbol) As IGeometry
    End Interface

    ' Vertices start at the cursor and are added by clicks, with a line following the mouse; a
    ' double-click ends. Escape gives Nothing, too few vertices an empty shape.
    Public MustInherit Class RubberBandBase
        Implements IRubberBand
        Protected MustOverride Function NewShape() As PointCollectionBase
        Protected MustOverride ReadOnly Property MinimumPoints As Integer

        Public Function TrackNew(screenDisplay As IScreenDisplay, symbol As ISymbol) As IGeometry Implements IRubberBand.TrackNew
            Dim sd = CType(screenDisplay, ScreenDisplay), c = sd.Control, f = c.FindForm()
            Dim pts As New List(Of Drawing.Point) From {c.PointToClient(Control.MousePosition)}
            Dim mouse = pts(0), done = False, cancelled = False
            Dim down As MouseEventHandler = Sub(s, e)
                                                If e.Button = MouseButtons.Left AndAlso e.Location <> pts.Last() Then pts.Add(e.Location)
                                            End Sub
            Dim move As MouseEventHandler = Sub(s, e)
                                                mouse = e.Location
                                                c.Invalidate()
                                            End Sub
            Dim dbl As EventHandler = Sub(s, e) done = True
            Dim key As KeyEventHandler = Sub(s, e)
                                             If e.KeyCode = Keys.Escape Then cancelled = True : done = True
                                         End Sub
            ' The symbol passed to TrackNew is never used: the band is always drawn as a thin
            ' black line through the vertices to the mouse, where ArcGIS draws it with the given
            ' symbol.
            Dim paint As Action(Of Graphics) = Sub(g) g.DrawLines(Pens.Black, pts.Concat({mouse}).ToArray())
            Dim preview = f IsNot Nothing AndAlso f.KeyPreview
            AddHandler c.MouseDown, down
            AddHandler c.MouseMove, move
            AddHandler c.DoubleClick, dbl
            If f IsNot Nothing Then AddHandler f.KeyDown, key : f.KeyPreview = True
            sd.Painters.Add(paint)
            sd.Tracking = True
            Try
                Do Until done OrElse c.IsDisposed
                    Application.DoEvents()
                    Threading.Thread.Sleep(10)
                Loop
            Finally
                sd.Tracking = False
                sd.Painters.Remove(paint)
                RemoveHandler c.MouseDown, down
                RemoveHandler c.MouseMove, move
                RemoveHandler c.DoubleClick, dbl
                If f IsNot Nothing Then RemoveHandler f.KeyDown, key : f.KeyPreview = preview
                c.Invalidate()
            End Try
            If cancelled Then Return Nothing
            Dim t = screenDisplay.DisplayTransformation, shape = NewShape()
            shape.SpatialReference = t.SpatialReference
            If pts.Count >= MinimumPoints Then pts.ForEach(Sub(p) shape.AddPoint(t.ToMapPoint(p.X, p.Y)))
            Return shape
        End Function
    End Class

    Public Class RubberLine
        Inherits RubberBandBase

        Protected Overrides Function NewShape() As PointCollectionBase
            Return New Polyline
        End Function

        Protected Overrides ReadOnly Property MinimumPoints As Integer = 2
    End Class

    Public Class RubberPolygon
        Inherits RubberBandBase

        Protected Overrides Function NewShape() As PointCollectionBase
            Return New Polygon
        End Function

        Protected Overrides ReadOnly Property MinimumPoints As Integer = 3
    End Class
End Namespace
