' Connects a GPS real-time feed to the ArcMap focus map. It saves and restores display, log-file
' and pan-zone settings as a realTime XML element, and it rolls the position log file over to a
' daily copy. It also draws a rectangular pan window inside the map extent. Position updates enter
' through GPS_OnPositionUpdated, which throttles them and passes them to PanWindow_RefreshDisplay.
' That method either recenters the map, redraws the pan window through PanWindow_Set, or refreshes
' the GPS display, using m_PanZoneEnvelope to tell whether the extent moved. Pan_Resume restores
' the AutoPan value that Pan_Pause saved, so Pause must run first.
Imports System.Xml.Linq
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.Connection
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display

Partial Public Class clsRealTime
    Implements IDisposable

#Region "Class Variables"

    Private m_realTimeFeedManager As IRealTimeFeedManager = Nothing
    Private m_gpsDisplayProperties As IGpsDisplayProperties = Nothing
    Private m_realTimeFeedSnap As IRealTimeFeedSnap = Nothing
    Private m_realTimeLog As IRealTimeLog = Nothing
    Private m_realTimeFeed As IRealTimeFeed = Nothing

    Private m_DisplayTransformation As ESRI.ArcGIS.Display.IDisplayTransformation

    Private m_PanZoneEnvelope As IEnvelope = Nothing
    ''' <summary>
    ''' Starts at NoDevice; GPS_OnPositionUpdated and GPS_CurrentPosition_Get ignore every position
    ''' unless this equals SerialOpen.
    ''' </summary>
    Private m_ConnectionStatus As esriGpsConnectionStatus = esriGpsConnectionStatus.esriGpsConnectionStatusNoDevice
    ''' <summary>
    ''' Raw feed coordinates are longitude/latitude, so points get this spatial reference before
    ''' being projected into the focus map's reference.
    ''' </summary>
    Private m_WGS84 As ISpatialReference = Nothing

    ''' <summary>
    ''' Name of the graphics sublayer that holds the pan window rectangle; PanWindow_Set looks it up
    ''' or creates it by this name and PanWindow_Delete removes it by the same name.
    ''' </summary>
    Private m_PanWindowName As String = "FentaNor Pan Window"
    Private m_GraphicsContainer As IGraphicsContainer = Nothing
    Private m_TempPanDisplay As Boolean = True
    Private m_tempPWDisplay As Boolean = True

    ''' <summary>
    ''' Pan zone settings are kept as strings so they round-trip through XML unchanged; they are
    ''' converted with CType only when drawing, so a non-numeric width or percentage fails inside
    ''' PanWindow_Set and is reported there.
    ''' </summary>
    Private m_panZoneWidth As String = "2"
    Private m_panZonePct As String = "90"
    ''' <summary>
    ''' A signed ARGB integer in text form, later passed to Color.FromArgb.
    ''' </summary>
    Private m_panZoneColor As String = "-4144960"
    Private m_autoStartLog As String = "True"

    'Timers for GPS Auto commands
    Private lastPanTime As DateTime = DateTime.Now
    ''' <summary>
    ''' Two separate throttles: lastPanTime limits how often positions are processed,
    ''' lastRefreshTime limits GPS display refreshes while the extent stays unchanged.
    ''' </summary>
    Private lastRefreshTime As DateTime = DateTime.Now

    Private GPSHasBeenOpened As Boolean = False
    Private RecordingPoint As Boolean = False
#End Region

#Region "New"
    Public Sub New()
        GetRealTimeFeedManager()
    End Sub
    ''' <summary>
    ''' Builds the feed objects first so that ParseFromXML can apply saved display and log settings
    ''' to them; ParseFromXML skips those settings if the objects are Nothing.
    ''' </summary>
    Public Sub New(ByVal e As XElement)
        'On creation, we won't have a valid GPS yet, but we will have access to the properties
        GetRealTimeFeedManager()

        ParseFromXML(e)
    End Sub
#End Region

#Region "XML Element"
    ''' <summary>
    ''' If anything throws, the error is reported and the element is returned with whatever children
    ''' were added before the failure.
    ''' </summary>
    Public Function XMLElement() As XElement
        Dim results As XElement = New XElement("realTime")
        Dim sPath As String = "", sFile As String = ""

        Try
            results.Add(New XElement("showCurrentPosition", m_gpsDisplayProperties.ShowCurrentPosition.ToString))
            results.Add(New XElement("showEstimatedPosition", m_gpsDisplayProperties.ShowEstimatedPosition.ToString))

            Dim pLogFile As IFeatureClass = m_realTimeLog.LogFile
            If (Not pLogFile Is Nothing) Then
                ' The path gets a trailing backslash, and ".shp" is appended when such a shapefile
                ' exists on disk, so the saved relative path names the real file rather than a
                ' bare dataset name.
                Call FeatureClass_GetPath(pLogFile, sPath, sFile)
                If (Not sPath.EndsWith("\")) Then sPath = sPath & "\"
                If (System.IO.File.Exists(sPath & sFile & ".shp")) Then sFile = sFile & ".shp"
                results.Add(New XElement("logFilePath", FeatureClass_GetRelativePath(sPath & sFile)))
            End If

            results.Add(New XElement("panZoneWidth", m_panZoneWidth))
            results.Add(New XElement("panZonePct", m_panZonePct))
            results.Add(New XElement("panZoneColor", m_panZoneColor))
            results.Add(New XElement("autoStartLog", m_autoStartLog))

        Catch ex As Exception
            Call Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try

        Return results
    End Function
#End Region

#Region "Parse From XML"
    ''' <summary>
    ''' Missing child elements leave the current value untouched; a boolean element whose text CType
    ''' cannot convert throws and skips every setting after it, including the pan zone values.
    ''' </summary>
    Private Sub ParseFromXML(ByVal e As XElement)
        Try
            If e Is Nothing Then Return

            'Parse the map properties
            If (Not IsNothing(m_gpsDisplayProperties)) Then
                'If false, these will both be disabled which is what we want
                If (Not e.Element("showCurrentPosition") Is Nothing) Then _
                m_gpsDisplayProperties.ShowCurrentPosition = CType(e.Element("showCurrentPosition").Value, Boolean)
                ' Both flags are applied only when the display properties object exists, and the
                ' log file only when the log object exists too.
                If (Not e.Element("showEstimatedPosition") Is Nothing) Then _
                m_gpsDisplayProperties.ShowEstimatedPosition = CType(e.Element("showEstimatedPosition").Value, Boolean)
                If (Not IsNothing(m_realTimeLog)) Then
                    If (Not e.Element("logFilePath") Is Nothing) Then _
                    m_realTimeLog.LogFile = FeatureClass_GetFromPath(e.Element("logFilePath").Value, False)
                End If
            End If

            'This piece does not depend on the gpsDisplayProperties
            If (Not e.Element("panZoneWidth") Is Nothing) Then _
            m_panZoneWidth = e.Element("panZoneWidth").Value
            If (Not e.Element("panZonePct") Is Nothing) Then _
            m_panZonePct = e.Element("panZonePct").Value
            If (Not e.Element("panZoneColor") Is Nothing) Then _
            m_panZoneColor = e.Element("panZoneColor").Value
            ' Only the colour is validated: "abc" is replaced by the default, while a non-numeric
            ' width or percentage is kept as read.
            If (Not IsNumeric(m_panZoneColor)) Then m_panZoneColor = "-4144960"
            If (Not e.Element("autoStartLog") Is Nothing) Then _
                m_autoStartLog = e.Element("autoStartLog").Value
        Catch ex As Exception
            Call Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub
#End Region

#Region "Properties"
    Public Property PanZoneWidth() As String
        Get
            Return m_panZoneWidth
        End Get
        Set(ByVal value As String)
            m_panZoneWidth = value
        End Set
    End Property
    Public Property PanZonePct() As String
        Get
            Return m_panZonePct
        End Get
        Set(ByVal value As String)
            m_panZonePct = value
        End Set
    End Property

    Public Property PanZoneColor() As String
        Get
            Return m_panZoneColor
        End Get
        Set(ByVal value As String)
            m_panZoneColor = value
        End Set
    End Property

    Public Property AutoStartLog() As String
        Get
            Return m_autoStartLog
        End Get
        Set(ByVal value As String)
            m_autoStartLog = value
        End Set
    End Property

#End Region

#Region "Events"

    Private Sub View_OnVisibleBoundsUpdated(ByVal sender As ESRI.ArcGIS.Display.IDisplayTransformation, ByVal sizechanged As Boolean)
        Call PanWindow_Set(sender.VisibleBounds)
    End Sub

    ''' <summary>
    ''' Positions are handled at most once per 500 ms; with accepted updates at 0 ms, 200 ms and 600
    ''' ms, the one at 200 ms is dropped and the one at 600 ms passes. lastPanTime starts at
    ''' construction, so updates in the first 500 ms are also dropped.
    ''' </summary>
    Private Sub GPS_OnPositionUpdated(ByRef position As esriGpsPositionInfo, ByVal estimate As Boolean)
        If (m_ConnectionStatus <> esriGpsConnectionStatus.esriGpsConnectionStatusSerialOpen) Then
            Return
        End If


        'check if we want to pan to the current point
        Dim refTime As DateTime = DateTime.Now
        Dim spanRefreshTime As TimeSpan = refTime.Subtract(lastPanTime)
        If (spanRefreshTime.TotalMilliseconds < 500) Then Return ' We don't want to pan multiple times in a short period as it will cause the eventhandler to consume the processor and we don't want to consume the processor as it could be logging
        lastPanTime = refTime

        Call PanWindow_RefreshDisplay(position)

    End Sub
#End Region

#Region "GPS Functions"

    ''' <summary>
    ''' Returns Nothing when either coordinate is exactly zero, when the connection is not
    ''' SerialOpen, or when any call throws; otherwise returns the point projected into the focus
    ''' map's spatial reference.
    ''' </summary>
    Public Function GPS_CurrentPosition_Get() As IGeometry5
        Dim pPoint As IPoint = New ESRI.ArcGIS.Geometry.Point
        Try
            If m_realTimeFeed.CurrentPosition.longitude = 0 Or m_realTimeFeed.CurrentPosition.latitude = 0 Then Return Nothing
            If m_ConnectionStatus <> esriGpsConnectionStatus.esriGpsConnectionStatusSerialOpen Then Return Nothing
            pPoint.PutCoords(m_realTimeFeed.CurrentPosition.longitude, m_realTimeFeed.CurrentPosition.latitude)
            pPoint.SpatialReference = m_WGS84
            pPoint.Project(My.ArcMap.Document.FocusMap.SpatialReference)
            Return pPoint
        Catch
            Return Nothing
        End Try
    End Function

#Region "Logging"
    ''' <summary>
    ''' Starts logging only when not already logging and a log file is set, so repeated calls are
    ''' harmless; if m_realTimeLog is Nothing, the exception is reported through Error_Catch.
    ''' </summary>
    Private Sub LogFile_Start()
        Try
            With m_realTimeLog
                If (.IsLogging = False) Then
                    If (Not .LogFile Is Nothing) Then
                        .StartLogging()
                    End If
                End If
            End With

        Catch ex As Exception
            Call Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when there is no log object or logging is already stopped.
    ''' </summary>
    Private Sub LogFile_Stop()
        Try
            If (m_realTimeLog Is Nothing) Then Return
            If (m_realTimeLog.IsLogging = True) Then m_realTimeLog.StopLogging()
        Catch ex As Exception
            Call Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Points the log at a feature class whose name ends in today's yyyyMMdd. Names shorter than 8
    ''' characters, or whose last 8 characters are not a date, get today's date appended. A name
    ''' already ending in today's date is reused without copying. A name ending in another date has
    ''' that date replaced by today's.
    ''' </summary>
    Private Sub LogFile_Update()
        Dim sPath As String = ""
        Dim sFile As String = ""
        Dim sDate As String = Format(DateTime.Now, "yyyyMMdd")
        Dim fc As IFeatureClass

        Try
            fc = m_realTimeLog.LogFile
            If (fc Is Nothing) Then Return
            FeatureClass_GetPath(fc, sPath, sFile)

            If (sFile.Length < 8) Then
                'Whatever file they selected is not in the correct format so add the date to the file name
                sFile = sFile & sDate
            Else
                ' TryParseExact with "yyyyMMdd" accepts only a real calendar date, so eight digits
                ' that form an invalid month or day are treated as "no date" and today's date is
                ' appended.
                Dim sCurDate As String = sFile.Substring(sFile.Length - 8)
                If DateTime.TryParseExact(sCurDate, "yyyyMMdd", Nothing, Globalization.DateTimeStyles.None, Nothing) = False Then
                    'The last 8 characters of the file name are not a date so just save them to the end of the file name
                    sFile = sFile & sDate
                Else
                    'At this point, the file is ending in 8 characters and they are a date
                    If (sDate = sCurDate) Then
                        'A feature class with this name already exists
                        GoTo AddLayer
                    Else
                        'Prefix is already a date so update it
                        sFile = sFile.Replace(sCurDate, sDate)
                    End If
                End If
            End If
            ' Copies the current log feature class into the same folder under the new name; if the
            ' copy yields Nothing, the log keeps its old file.
            fc = FeatureClass_Copy(fc, sPath, sFile)
            If (fc Is Nothing) Then Return

' Both the reuse branch and the copy branch arrive here, so fc is either the existing file or the
' new copy.
AddLayer:
            ' Adds the class to the map only when no layer with that name exists, avoiding
            ' duplicate layers on repeated calls.
            If (Not Layer_Exists(sFile)) Then
                FeatureClass_AddToDataFrame(fc)
            End If

            m_realTimeLog.LogFile = fc
        Catch ex As Exception
            Call Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name, False)
        Finally
            fc = Nothing
        End Try
    End Sub

#End Region

#End Region

#Region "GUI"
    ''' <summary>
    ''' The status bar's visibility is set to the opposite of statusBar. The scroll bar command is a
    ''' toggle, so it runs only when the current state differs from the request. With scrollBar True
    ''' and bars showing it hides them, and with scrollBar False and bars hidden it shows them.
    ''' Errors are ignored.
    ''' </summary>
    Public Sub GUI_HideBars(Optional ByVal scrollBar As Boolean = True, Optional ByVal statusBar As Boolean = True)
        Try
            My.ArcMap.Application.StatusBar.Visible = Not statusBar

            Dim cmd As ICommandBars = My.ArcMap.Application.Document.CommandBars
            Dim uid As IUID = New UIDClass
            Dim bitem As ICommandItem

            If (scrollBar And CType(My.ArcMap.Document.FocusMap, IActiveView).ShowScrollBars) Or (Not scrollBar And Not CType(My.ArcMap.Document.FocusMap, IActiveView).ShowScrollBars) Then
                uid.Value = "esriArcMapUI.HideShowScrollbarsCommand"
                bitem = cmd.Find(uid, False, False)

                If (Not bitem Is Nothing) Then
                    bitem.Execute()
                End If
            End If
        Catch
        End Try
    End Sub
#End Region

#Region "Graphic Layer"


    ''' <summary>
    ''' Only clears RecordingPoint; the position argument is not used.
    ''' </summary>
    Public Sub Graphic_CollectPoint(ByVal position As esriGpsPositionInfo)
        Try
            RecordingPoint = False
        Catch ex As Exception
            Call Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Public Sub Graphic_CollectLine(ByVal position As esriGpsPositionInfo)

    End Sub


    Public Sub Graphic_CollectPolygon(ByVal position As esriGpsPositionInfo)

    End Sub

#End Region

#Region "Pan Window Functions"

    ''' <summary>
    ''' Positions with a zero latitude or longitude are ignored. The zone is the current extent
    ''' scaled around its center by panZone; with "90" a 1000 m wide view gives a 900 m zone with a
    ''' 50 m margin on each side. Points leaving the zone recenter the map.
    ''' </summary>
    Public Sub PanWindow_RefreshDisplay(ByVal position As esriGpsPositionInfo)
        If (position.latitude = 0) Or (position.longitude = 0) Then Return
        Dim location As IPoint = New ESRI.ArcGIS.Geometry.Point
        Dim pActiveView As IActiveView = Nothing
        Dim pCurrentExtent As IEnvelope = Nothing

        Try
            Call location.PutCoords(position.longitude, position.latitude)
            location.SpatialReference = m_WGS84
            Dim extentWGS84 As IEnvelope = location.Envelope
            Call extentWGS84.Expand(0.0001, 0.0001, False)

            Call location.Project(My.ArcMap.Document.FocusMap.SpatialReference)
            Call extentWGS84.Project(My.ArcMap.Document.FocusMap.SpatialReference)

            'Create the pan zone
            Dim panZone As Double = CType(m_panZonePct, Double) / 100
            pActiveView = My.ArcMap.Document.FocusMap
            pCurrentExtent = pActiveView.Extent
            ' Expand with asRatio True scales the envelope about its center, so the zone shrinks
            ' or grows without moving.
            Call pCurrentExtent.Expand(panZone, panZone, True)

            If (CType(location, IRelationalOperator).Within(pCurrentExtent) = True) Then
                'This is in the pan zone so see if the pan window needs to be updated
                If (m_PanZoneEnvelope Is Nothing) Then
                    ' No pan window has been drawn yet, so draw it and stop; the GPS display
                    ' refresh waits for a later update.
                    Call PanWindow_Set()
                    Return
                End If

                ' Exact coordinate comparison with the envelope saved by PanWindow_Set; any pan or
                ' zoom, however small, triggers a redraw instead of a marker refresh.
                If (m_PanZoneEnvelope.UpperLeft.X <> pCurrentExtent.UpperLeft.X) Or (m_PanZoneEnvelope.UpperLeft.Y <> pCurrentExtent.UpperLeft.Y) Or (m_PanZoneEnvelope.LowerRight.X <> pCurrentExtent.LowerRight.X) Or (m_PanZoneEnvelope.LowerRight.Y <> pCurrentExtent.LowerRight.Y) Then
                    'The extent has changed so the pan window should be redrawn
                    Call PanWindow_Set()
                    Return
                Else
                    'The pan zone has not changed so just see if we can refresh the pan marker
                    Dim refreshTime As DateTime = DateTime.Now
                    Dim spanRefreshTime As TimeSpan = refreshTime.Subtract(lastRefreshTime)
                    ' MinimumDisplayRate is in seconds; with a rate of 2, the display refreshes
                    ' only after more than 2000 ms have passed since the last refresh.
                    If (spanRefreshTime.TotalMilliseconds > (m_gpsDisplayProperties.MinimumDisplayRate * 1000)) Then
                        'We can refresh the GPS display
                        lastRefreshTime = refreshTime
                        m_gpsDisplayProperties.RefreshGpsDisplay()
                    End If
                End If

            Else
                'The current position is outside the pan zone so pan to the current location
                My.ArcMap.Application.StatusBar.Message(0) = pActiveView.FocusMap.MapScale.ToString
                ' The extent is read again after the zone's Expand, so the map is recentered on
                ' the position at its unchanged scale.
                pCurrentExtent = pActiveView.Extent
                pCurrentExtent.CenterAt(location)
                pActiveView.Extent = pCurrentExtent

                Call pActiveView.Refresh()
            End If

        Catch
        Finally
            location = Nothing
            pCurrentExtent = Nothing
            pActiveView = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Removes the pan window when the feed reports no device. Otherwise it finds or creates the
    ''' pan window sublayer and makes sure it holds an element. It then sets that element to the
    ''' scaled map extent with the configured outline and refreshes the view. Finally it records the
    ''' envelope for PanWindow_RefreshDisplay.
    ''' </summary>
    Public Sub PanWindow_Set(Optional ByVal pEnvelope As IEnvelope = Nothing)
        Try
            If (m_realTimeFeed.Status = esriGpsConnectionStatus.esriGpsConnectionStatusNoDevice) Then
                Call PanWindow_Delete()
                Return
            End If
        Catch ex As Exception
            'No errors normally but just in case
            Call Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try


        If (m_GraphicsContainer Is Nothing) Then
            Dim pCompositeGraphicsLayer As ICompositeGraphicsLayer = Nothing
            Try
                pCompositeGraphicsLayer = My.ArcMap.Document.FocusMap.BasicGraphicsLayer
                Try
                    ' FindLayer throwing is treated as "layer not found", and a new sublayer with
                    ' one rectangle element is created under the same name.
                    m_GraphicsContainer = pCompositeGraphicsLayer.FindLayer(m_PanWindowName)
                Catch
                    m_GraphicsContainer = pCompositeGraphicsLayer.AddLayer(m_PanWindowName, Nothing)
                    Call m_GraphicsContainer.AddElement(New RectangleElement, 0)
                End Try

                Dim pBarrierProperties As IBarrierProperties2 = m_GraphicsContainer
                ' A barrier weight of zero keeps the rectangle from pushing labels away during
                ' label placement.
                pBarrierProperties.Weight = 0
            Catch ex As Exception
                Call Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name, False)
                ' The container is cleared on failure so the next call tries the lookup again.
                m_GraphicsContainer = Nothing
                Return
            Finally
                pCompositeGraphicsLayer = Nothing
            End Try
        End If

        Dim pElement As IElement = Nothing
        Dim polygon As ISegmentCollection = Nothing
        Try
            'Update the gpsDisplayProperties
            m_GraphicsContainer.Reset()
            pElement = m_GraphicsContainer.Next
            ' The sublayer can exist with no elements, for example after being emptied, so a
            ' rectangle is added and the enumeration restarted to fetch it.
            If pElement Is Nothing Then
                Call m_GraphicsContainer.AddElement(New RectangleElement, 0)
                m_GraphicsContainer.Reset()
                pElement = m_GraphicsContainer.Next
            End If

            Dim panZone As Double = CType(m_panZonePct, Double) / 100

            ' The rectangle always follows the current map extent scaled by the same pan
            ' percentage used in PanWindow_RefreshDisplay, so the drawn box and the pan test
            ' match.
            pEnvelope = CType(My.ArcMap.Document.FocusMap, IActiveView).Extent.Envelope
            Call pEnvelope.Expand(panZone, panZone, True)
            polygon = New Polygon
            Call polygon.SetRectangle(pEnvelope)
            pElement.Geometry = polygon

            'Add the attributes
            Dim pLineSymbol As ISimpleLineSymbol = New SimpleLineSymbol
            ' The stored integer is read as ARGB and converted to an ArcObjects RGB colour for the
            ' outline.
            Dim panColor As System.Drawing.Color = System.Drawing.Color.FromArgb(CType(m_panZoneColor, Integer))
            Dim pRgbColor As ESRI.ArcGIS.Display.IRgbColor = ESRI.ArcGIS.ADF.Connection.Local.Converter.ToRGBColor(panColor)
            pLineSymbol.Color = pRgbColor
            pLineSymbol.Width = CType(m_panZoneWidth, Double)
            Dim pFillSymbol As ISimpleFillSymbol = New SimpleFillSymbol
            pFillSymbol.Outline = pLineSymbol

            Dim pFillColor As IColor = New GrayColor
            ' A fully transparent fill leaves only the outline visible, so the map under the zone
            ' stays readable.
            pFillColor.Transparency = 0
            pFillSymbol.Color = pFillColor

            CType(pElement, ESRI.ArcGIS.Carto.IFillShapeElement).Symbol = pFillSymbol

            Call m_GraphicsContainer.UpdateElement(pElement)
            Call CType(My.ArcMap.Document.FocusMap, IActiveView).Refresh()
            ' Saved last so a failure earlier in drawing leaves the old envelope, and the next
            ' position update tries to redraw.
            m_PanZoneEnvelope = pEnvelope.Envelope
        Catch ex As Exception
            Call Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name, False)
        Finally
            pEnvelope = Nothing
            pElement = Nothing
            polygon = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the pan window sublayer and clears the GPS display if the layer exists; all errors
    ''' are ignored, and the cached container and envelope are always reset so the next
    ''' PanWindow_Set rebuilds from scratch.
    ''' </summary>
    Private Sub PanWindow_Delete()
        Dim pCompositeGraphicsLayer As ICompositeGraphicsLayer2 = Nothing
        Try
            pCompositeGraphicsLayer = My.ArcMap.Document.FocusMap.BasicGraphicsLayer
            Try
                If (pCompositeGraphicsLayer.FindLayer(m_PanWindowName) Is Nothing = False) Then
                    pCompositeGraphicsLayer.DeleteLayer(m_PanWindowName)
                    m_gpsDisplayProperties.ClearGpsDisplay()
                End If
            Catch

            End Try

        Catch ex As Exception
        Finally
            pCompositeGraphicsLayer = Nothing
            m_GraphicsContainer = Nothing
            m_PanZoneEnvelope = Nothing
        End Try
    End Sub

#End Region

#Region "Toolbar"
    ''' <summary>
    ''' Saves the current AutoPan setting before turning it off, so Pan_Resume can restore it.
    ''' </summary>
    Public Sub Pan_Pause()
        Try
            m_TempPanDisplay = m_gpsDisplayProperties.AutoPan
            m_gpsDisplayProperties.AutoPan = False

            m_tempPWDisplay = True
        Catch ex As Exception
            Call Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the saved AutoPan value; without an earlier Pan_Pause, the field's initial True is
    ''' applied.
    ''' </summary>
    Public Sub Pan_Resume()
        Try
            m_gpsDisplayProperties.AutoPan = m_TempPanDisplay
        Catch ex As Exception
            Call Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

#End Region


#Region "IDisposable Support"
    Private disposedValue As Boolean

    ''' <summary>
    ''' Standard dispose pattern: run managed cleanup through Dispose(True), then suppress
    ''' finalization because cleanup has already happened.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
