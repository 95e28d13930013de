' Stands in for ArcMap's main window: the File menu, the add-in toolbars, the map view (layers,
' graphics and whatever else is painted on its display) and the status bar. Mouse and keys on
' the map go to the current tool, in pixels.
Imports System.Drawing.Drawing2D
Imports AI = ESRI.ArcGIS.Desktop.AddIns

Public Class MainForm
    Inherits Form
    Public ReadOnly Property MapView As New MapControl
    Public ReadOnly Property Display As ScreenDisplay
    Public ReadOnly Property Status As New StatusStrip
    Public ReadOnly Property StatusLabel As New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}
    Private ReadOnly m_App As HostApplication
    Private ReadOnly m_Timer As New Timer With {.Interval = 250}
    Private Shared ReadOnly LayerColors As Color() = {Color.SeaGreen, Color.SteelBlue, Color.Sienna, Color.Purple}

    Public Sub New(app As HostApplication)
        m_App = app
        ClientSize = New Size(900, 650)
        MapView.Dock = DockStyle.Fill
        Controls.Add(MapView)
        Status.Items.Add(StatusLabel)
        Status.MinimumSize = New Size(0, 22)
        Controls.Add(Status)
        Dim file As New ToolStripMenuItem("&File")
        file.DropDownItems.Add("&Save", Nothing, Sub() m_App.Document.Save())
        file.DropDownItems.Add("E&xit", Nothing, Sub() Close())
        Dim menu As New MenuStrip
        menu.Items.Add(file)
        Controls.Add(menu)
        MainMenuStrip = menu
        Display = New ScreenDisplay(MapView)
        Display.Painters.Add(AddressOf DrawMap)
        AddHandler m_Timer.Tick, Sub() m_App.UpdateItems()
        AddHandler Shown, Sub() m_Timer.Start()
        AddHandler MapView.MouseDown, Sub(s, e)
                                          MapView.Focus()
                                          CurrentTool()?.HostMouseDown(Args(e))
                                      End Sub
        AddHandler MapView.MouseMove, Sub(s, e) CurrentTool()?.HostMouseMove(Args(e))
        AddHandler MapView.MouseUp, Sub(s, e) CurrentTool()?.HostMouseUp(Args(e))
        AddHandler MapView.DoubleClick, Sub() CurrentTool()?.HostDoubleClick()
        AddHandler MapView.KeyDown, Sub(s, e) CurrentTool()?.HostKeyDown(New AI.Tool.KeyEventArgs(e.KeyCode, Shift()))
    End Sub

    ' Toolbars sit under the menu and earlier toolbars, above the map.
    Public Sub AddToolbar(strip As ToolStrip)
        Controls.Add(strip)
        Controls.SetChildIndex(strip, 1)
    End Sub

    Private Function CurrentTool() As AI.Tool
        Return If(Display.Tracking, Nothing, TryCast(TryCast(m_App.CurrentTool, HostItem)?.Command, AI.Tool))
    End Function

    Private Shared Function Shift() As Integer
        Return If((ModifierKeys And Keys.Shift) <> 0, 1, 0) Or If((ModifierKeys And Keys.Control) <> 0, 2, 0) Or If((ModifierKeys And Keys.Alt) <> 0, 4, 0)
    End Function

    Private Shared Function Args(e As MouseEventArgs) As AI.Tool.MouseEventArgs
        Return New AI.Tool.MouseEventArgs(e.Button, e.X, e.Y, Shift())
    End Function

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If m_App.Document.IsDirty() Then
            Select Case MessageBox.Show("Save changes to " & Path.GetFileName(m_App.Document.Path) & "?", "ArcMap", MessageBoxButtons.YesNoCancel)
                Case DialogResult.Yes : m_App.Document.Save()
                Case DialogResult.Cancel : e.Cancel = True
            End Select
        End If
        MyBase.OnFormClosing(e)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        m_Timer.Stop()
        For Each x In m_App.AddInExtensions.Values
            x.HostShutdown()
        Next
        m_App.StartupObject?.HostShutdown()
        MyBase.OnFormClosed(e)
    End Sub

    ' The feature layers, bottom first, then the graphics layers' elements.
    Private Sub DrawMap(g As Graphics)
        Dim map = m_App.Document?.Map
        If map Is Nothing Then Return
        g.SmoothingMode = SmoothingMode.AntiAlias
        Dim layers = map.LayerList.OfType(Of IFeatureLayer)().Reverse().ToList()
        For i = 0 To layers.Count - 1
            Dim symbol = TryCast(TryCast(layers(i), IGeoFeatureLayer)?.Renderer, SimpleRendererClass)?.Symbol
            Dim c = If(TryCast(symbol, ISimpleMarkerSymbol)?.Color, TryCast(symbol, ISimpleLineSymbol)?.Color)
            ' Only a simple renderer's marker or line colour is read; any other renderer or
            ' symbol, fill symbols included, falls back to a palette colour picked by the layer's
            ' place from the bottom, and polygons get an outline only, where ArcMap draws each
            ' layer with its own renderer.
            Using pen As New Pen(If(c Is Nothing, LayerColors(i Mod LayerColors.Length), ToColor(c)), 1.5F)
                Dim cursor = layers(i).FeatureClass.Search(Nothing, True), f = cursor.NextFeature()
                Do Until f Is Nothing
                    Draw(g, f.Shape, pen, Nothing, 6, False)
                    f = cursor.NextFeature()
                Loop
            End Using
        Next
        For Each e In map.Graphics.Layers.SelectMany(Function(l) l.Elements)
            DrawElement(g, e)
        Next
    End Sub

    Private Sub DrawElement(g As Graphics, e As IElement)
        If TypeOf e Is IMarkerElement Then
            Dim s = CType(e, IMarkerElement).Symbol
            Using pen As New Pen(ToColor(s.Color), 2)
                ' Every marker style but the cross is drawn as a filled square, where ArcMap draws
                ' circles, diamonds and the other styles in their own shapes.
                Draw(g, e.Geometry, pen, Nothing, Pixels(s.Size), s.Style = esriSimpleMarkerStyle.esriSMSX)
            End Using
        ElseIf TypeOf e Is ILineElement Then
            Dim s = CType(e, ILineElement).Symbol
            Using pen As New Pen(ToColor(s.Color), Pixels(s.Width))
                Draw(g, e.Geometry, pen, Nothing, 0, False)
            End Using
        ElseIf TypeOf e Is IFillShapeElement Then
            Dim s = CType(e, IFillShapeElement).Symbol, outline = If(s.Outline, New SimpleLineSymbol)
            ' Every fill style but the forward diagonal hatch is painted solid, where ArcMap
            ' leaves a hollow fill empty and draws its other hatches.
            Using pen As New Pen(ToColor(outline.Color), Pixels(outline.Width)),
                  fill As Brush = If(s.Style = esriSimpleFillStyle.esriSFSForwardDiagonal, New HatchBrush(HatchStyle.ForwardDiagonal, ToColor(s.Color), Color.Transparent), New SolidBrush(ToColor(s.Color)))
                Draw(g, e.Geometry, pen, fill, 0, False)
            End Using
        End If
    End Sub

    ' A point as a square (or a cross) of the given size, a line, or a polygon outline and fill.
    Private Sub Draw(g As Graphics, shape As IGeometry, pen As Pen, fill As Brush, size As Single, cross As Boolean)
        If shape Is Nothing OrElse shape.IsEmpty Then Return
        Dim t = Display.DisplayTransformation
        Dim px = Function(p As IPoint)
                     Dim x, y As Integer
                     t.FromMapPoint(p, x, y)
                     Return New PointF(x, y)
                 End Function
        If TypeOf shape Is IPoint Then
            Dim c = px(CType(shape, IPoint)), r = size / 2
            If cross Then
                g.DrawLine(pen, c.X - r, c.Y - r, c.X + r, c.Y + r)
                g.DrawLine(pen, c.X - r, c.Y + r, c.X + r, c.Y - r)
            Else
                Using b As New SolidBrush(pen.Color)
                    g.FillRectangle(b, c.X - r, c.Y - r, size, size)
                End Using
            End If
            Return
        End If
        Dim pc = CType(shape, IPointCollection)
        Dim pts = Enumerable.Range(0, pc.PointCount).Select(Function(i) px(pc.Point(i))).ToArray()
        If pts.Length < 2 Then Return
        If TypeOf shape Is IPolygon Then
            If fill IsNot Nothing Then g.FillPolygon(fill, pts)
            g.DrawPolygon(pen, pts)
        Else
            g.DrawLines(pen, pts)
        End If
    End Sub

    Private Shared Function Pixels(points As Double) As Single
        ' Converts points at a fixed 96 dpi, where ArcMap uses the display's actual resolution.
        Return CSng(points * 96 / 72)
    End Function

    Private Shared Function ToColor(c As IColor) As Color
        If c Is Nothing Then Return Color.Black
        Return Color.FromArgb(c.Transparency, c.RGB And 255, (c.RGB >> 8) And 255, (c.RGB >> 16) And 255)
    End Function
End Class

' The map view: double-buffered, focusable for the current tool's keys.
Public Class MapControl
    Inherits Control

    Public Sub New()
        DoubleBuffered = True
        ResizeRedraw = True
        BackColor = Color.White
        SetStyle(ControlStyles.Selectable, True)
    End Sub
End Class
