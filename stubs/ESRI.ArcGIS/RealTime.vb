' Stand-in for the GPS extension and the GPS receiver behind its real-time feed manager. The
' receiver is a replay: with GPS_REPLAY naming a text file of "longitude latitude" lines, the
' connection opens at start and one position a line is reported each second on the UI thread;
' without it there is no device. While logging, each position is stored as a point feature.
Imports System.Globalization
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto
    Public Enum esriGpsConnectionStatus
        esriGpsConnectionStatusNoDevice
        esriGpsConnectionStatusSerialOpen
    End Enum

    ''' <summary>
    ''' Only latitude and longitude are carried here; the library's position structure also holds
    ''' further fix data, such as altitude and speed.
    ''' </summary>
    Public Structure esriGpsPositionInfo
        Public latitude As Double
        Public longitude As Double
    End Structure

    Public Delegate Sub IRealTimeFeedEvents_PositionUpdatedEventHandler(ByRef position As esriGpsPositionInfo, estimate As Boolean)
    Public Delegate Sub IRealTimeFeedEvents_ConnectionStatusUpdatedEventHandler(status As esriGpsConnectionStatus)

    Public Interface IRealTimeFeedEvents_Event
        Event PositionUpdated As IRealTimeFeedEvents_PositionUpdatedEventHandler
        Event ConnectionStatusUpdated As IRealTimeFeedEvents_ConnectionStatusUpdatedEventHandler
    End Interface

    Public Interface IRealTimeFeed
        ReadOnly Property CurrentPosition As esriGpsPositionInfo
        ReadOnly Property Status As esriGpsConnectionStatus
    End Interface

    Public Interface IRealTimeFeedManager
        ReadOnly Property RealTimeFeed As IRealTimeFeed
        Property Map As IMap
    End Interface

    Public Interface IGpsDisplayProperties
        Property ShowCurrentPosition As Boolean
        Property ShowEstimatedPosition As Boolean
        Property AutoPan As Boolean
        Property MinimumDisplayRate As Double
        Sub RefreshGpsDisplay()
        Sub ClearGpsDisplay()
    End Interface

    Public Interface IRealTimeFeedSnap
    End Interface

    Public Interface IRealTimeLog
        Property LogFile As IFeatureClass
        ReadOnly Property IsLogging As Boolean
        Sub StartLogging()
        Sub StopLogging()
    End Interface

    ' The receiver, replaying GPS_REPLAY from a WinForms timer so events come on the UI thread.
    Public Class GpsFeed
        Implements IRealTimeFeed, IRealTimeFeedEvents_Event
        Private ReadOnly m_Lines As New Queue(Of String)
        Private WithEvents m_Timer As New System.Windows.Forms.Timer With {.Interval = 1000}
        Private m_Position As esriGpsPositionInfo
        Private m_Status As esriGpsConnectionStatus = esriGpsConnectionStatus.esriGpsConnectionStatusNoDevice

        Public Event PositionUpdated As IRealTimeFeedEvents_PositionUpdatedEventHandler Implements IRealTimeFeedEvents_Event.PositionUpdated
        Private ReadOnly m_StatusHandlers As New List(Of IRealTimeFeedEvents_ConnectionStatusUpdatedEventHandler)
        Private ReadOnly m_Untold As New List(Of IRealTimeFeedEvents_ConnectionStatusUpdatedEventHandler)

        ' A listener that joins while the connection is open is told so on the next tick.
        Public Custom Event ConnectionStatusUpdated As IRealTimeFeedEvents_ConnectionStatusUpdatedEventHandler Implements IRealTimeFeedEvents_Event.ConnectionStatusUpdated
            AddHandler(value As IRealTimeFeedEvents_ConnectionStatusUpdatedEventHandler)
                m_StatusHandlers.Add(value)
                m_Untold.Add(value)
            End AddHandler
            RemoveHandler(value As IRealTimeFeedEvents_ConnectionStatusUpdatedEventHandler)
                m_StatusHandlers.Remove(value)
                m_Untold.Remove(value)
            End RemoveHandler
            RaiseEvent(status As esriGpsConnectionStatus)
                m_Untold.Clear()
                m_StatusHandlers.ToList().ForEach(Sub(h) h(status))
            End RaiseEvent
        End Event

        Friend Sub New()
            Dim replay = Environment.GetEnvironmentVariable("GPS_REPLAY")
            If String.IsNullOrEmpty(replay) Then Return
            For Each line In IO.File.ReadAllLines(replay)
                If line.Trim() <> "" Then m_Lines.Enqueue(line)
            Next
            m_Timer.Start()
        End Sub

        Public ReadOnly Property CurrentPosition As esriGpsPositionInfo Implements IRealTimeFeed.CurrentPosition
            Get
                Return m_Position
            End Get
        End Property

        Public ReadOnly Property Status As esriGpsConnectionStatus Implements IRealTimeFeed.Status
            Get
                Return m_Status
            End Get
        End Property

        ' The first tick opens the connection; each tick reports the next line; the last position
        ' stays current when the file ends, and the connection stays open.
        Private Sub m_Timer_Tick(sender As Object, e As EventArgs) Handles m_Timer.Tick
            If m_Status <> esriGpsConnectionStatus.esriGpsConnectionStatusSerialOpen Then
                m_Status = esriGpsConnectionStatus.esriGpsConnectionStatusSerialOpen
                RaiseEvent ConnectionStatusUpdated(m_Status)
            End If
            For Each h In m_Untold.ToList()
                m_Untold.Remove(h)
                h(m_Status)
            Next
            If m_Lines.Count = 0 Then Return
            Dim xy = m_Lines.Dequeue().Split(New Char() {" "c, ControlChars.Tab, ","c}, StringSplitOptions.RemoveEmptyEntries)
            m_Position.longitude = Double.Parse(xy(0), CultureInfo.InvariantCulture)
            m_Position.latitude = Double.Parse(xy(1), CultureInfo.InvariantCulture)
            RaiseEvent PositionUpdated(m_Position, False)
        End Sub
    End Class

    Public Class RealTimeFeedManager
        Implements IRealTimeFeedManager, IGpsDisplayProperties, IRealTimeFeedSnap, IRealTimeLog
        Private WithEvents m_Feed As New GpsFeed
        Private m_Logging As Boolean

        Public ReadOnly Property RealTimeFeed As IRealTimeFeed Implements IRealTimeFeedManager.RealTimeFeed
            Get
                Return m_Feed
            End Get
        End Property

        ' The map the current position is shown on; the host sets it.
        Public Property Map As IMap Implements IRealTimeFeedManager.Map
        Public Property ShowCurrentPosition As Boolean = True Implements IGpsDisplayProperties.ShowCurrentPosition
        Public Property ShowEstimatedPosition As Boolean = True Implements IGpsDisplayProperties.ShowEstimatedPosition
        ''' <summary>
        ''' AutoPan is only stored in this stub, and nothing pans the map as the position moves,
        ''' unlike the GPS display, which keeps the current position in view while AutoPan is set.
        ''' </summary>
        Public Property AutoPan As Boolean Implements IGpsDisplayProperties.AutoPan
        Public Property MinimumDisplayRate As Double = 1 Implements IGpsDisplayProperties.MinimumDisplayRate
        Public Property LogFile As IFeatureClass Implements IRealTimeLog.LogFile

        Public ReadOnly Property IsLogging As Boolean Implements IRealTimeLog.IsLogging
            Get
                Return m_Logging
            End Get
        End Property

        Public Sub StartLogging() Implements IRealTimeLog.StartLogging
            m_Logging = True
        End Sub

        Public Sub StopLogging() Implements IRealTimeLog.StopLogging
            m_Logging = False
        End Sub

        ' The host draws the current position whenever the map is drawn, so both repaint it.
        Public Sub RefreshGpsDisplay() Implements IGpsDisplayProperties.RefreshGpsDisplay
            If Map IsNot Nothing Then CType(Map, IActiveView).PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' The marker does not go away here: the repaint draws it again while the connection is
        ''' open and ShowCurrentPosition is set, whereas the GPS display's ClearGpsDisplay removes
        ''' what it has drawn.
        ''' </summary>
        Public Sub ClearGpsDisplay() Implements IGpsDisplayProperties.ClearGpsDisplay
            RefreshGpsDisplay()
        End Sub

        Private Sub m_Feed_PositionUpdated(ByRef position As esriGpsPositionInfo, estimate As Boolean) Handles m_Feed.PositionUpdated
            If Not m_Logging OrElse LogFile Is Nothing Then Return
            Dim location As IPoint = New Point
            location.PutCoords(position.longitude, position.latitude)
            location.SpatialReference = New SpatialReferenceEnvironment().CreateGeographicCoordinateSystem(esriSRGeoCSType.esriSRGeoCS_WGS1984)
            Dim feature = LogFile.CreateFeature()
            feature.Shape = location
            feature.Store()
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.ArcMapUI
    Public Interface IGpsExtension
        ReadOnly Property RealTimeFeedManager As IRealTimeFeedManager
    End Interface

    ' Created by the host at start and found through the application's extension lookup.
    <Runtime.InteropServices.ProgId("esriArcMapUI.GpsExtension")>
    Public Class GpsExtension
        Implements IExtension, IGpsExtension
        Public ReadOnly Property RealTimeFeedManager As IRealTimeFeedManager = New RealTimeFeedManager Implements IGpsExtension.RealTimeFeedManager

        Public ReadOnly Property Name As String Implements IExtension.Name
            Get
                Return "GPS Extension"
            End Get
        End Property
    End Class
End Namespace
