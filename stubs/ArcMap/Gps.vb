' Stands in for ArcMap's GPS display: the GPS extension's feed manager is given the map, and the
' map view draws the feed's current position as a marker while the connection is open and the
' display properties show it.
Imports ESRI.ArcGIS.ArcMapUI

Friend Module Gps
    Friend Sub Start(app As HostApplication)
        Dim manager = CType(app.FindExtensionByCLSID(New UID With {.Value = "esriArcMapUI.GpsExtension"}), IGpsExtension).RealTimeFeedManager
        manager.Map = app.Document.Map
        app.Window.Display.Painters.Add(Sub(g) Draw(g, manager, app.Document.Map))
    End Sub

    Private Sub Draw(g As Graphics, manager As IRealTimeFeedManager, map As Map)
        Dim feed = manager.RealTimeFeed
        If Not CType(manager, IGpsDisplayProperties).ShowCurrentPosition OrElse feed.Status <> esriGpsConnectionStatus.esriGpsConnectionStatusSerialOpen Then Return
        Dim p As IPoint = New ESRI.ArcGIS.Geometry.Point
        p.PutCoords(feed.CurrentPosition.longitude, feed.CurrentPosition.latitude)
        p.SpatialReference = New SpatialReferenceEnvironment().CreateGeographicCoordinateSystem(esriSRGeoCSType.esriSRGeoCS_WGS1984)
        p.Project(map.SpatialReference)
        Dim x, y As Integer
        map.ScreenDisplay.DisplayTransformation.FromMapPoint(p, x, y)
        g.FillEllipse(Brushes.Gold, x - 7, y - 7, 14, 14)
        g.DrawEllipse(Pens.Black, x - 7, y - 7, 14, 14)
        g.DrawLine(Pens.Black, x - 11, y, x + 11, y)
        g.DrawLine(Pens.Black, x, y - 11, x, y + 11)
    End Sub
End Module
