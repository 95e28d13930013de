Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Partial Public Class clsRealTime

#Region "Feed Manager"
    ''' <summary>
    ''' Finds the GPS extension of the host and keeps its feed manager with the manager's display
    ''' properties, snap, log and feed, then listens to the feed and to the map's visible bounds.
    ''' Without a host application everything stays Nothing.
    ''' </summary>
    Private Sub GetRealTimeFeedManager()
        Try
            If (My.ArcMap.Application Is Nothing) Then Return

            ' FindExtensionByCLSID accepts a UID whose Value is a ProgID as well as a GUID. If no
            ' GPS extension is found, the next line throws, Error_Catch reports it, and every
            ' field set after that point stays Nothing.
            Dim pUID As IUID = New UIDClass
            pUID.Value = "esriArcMapUI.GpsExtension"
            Dim pGpsExtension As IGpsExtension = My.ArcMap.Application.FindExtensionByCLSID(pUID)
            m_realTimeFeedManager = pGpsExtension.RealTimeFeedManager
            ' The same manager object is stored again under its display-properties, snap and log
            ' interfaces, so all four fields act on one manager.
            m_gpsDisplayProperties = m_realTimeFeedManager
            m_realTimeFeedSnap = m_realTimeFeedManager
            m_realTimeLog = m_realTimeFeedManager
            m_realTimeFeed = m_realTimeFeedManager.RealTimeFeed

            m_WGS84 = New SpatialReferenceEnvironment().CreateGeographicCoordinateSystem(esriSRGeoCSType.esriSRGeoCS_WGS1984)

            ' Dispose removes exactly these three handlers, using the same AddressOf targets, so
            ' any handler added here needs a matching RemoveHandler there.
            AddHandler CType(m_realTimeFeed, IRealTimeFeedEvents_Event).PositionUpdated, AddressOf GPS_OnPositionUpdated
            AddHandler CType(m_realTimeFeed, IRealTimeFeedEvents_Event).ConnectionStatusUpdated, AddressOf GPS_OnConnectionStatusUpdated

            ' Only the display of the map that has focus at the time of this call is watched for
            ' visible-bounds changes.
            m_DisplayTransformation = CType(My.ArcMap.Document.FocusMap, IActiveView).ScreenDisplay.DisplayTransformation
            AddHandler CType(m_DisplayTransformation, ITransformEvents_Event).VisibleBoundsUpdated, AddressOf View_OnVisibleBoundsUpdated
        Catch ex As Exception
            Call Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Private Sub GPS_OnConnectionStatusUpdated(ByVal status As esriGpsConnectionStatus)
        Try
            m_ConnectionStatus = status
            ' Only an open serial connection counts as connected: it sets the pan window again and
            ' may start the log, while every other status stops the log.
            If (status = esriGpsConnectionStatus.esriGpsConnectionStatusSerialOpen) Then
                Call PanWindow_Set()
                If (CBool(m_autoStartLog)) Then
                    Call LogFile_Update()
                    Call LogFile_Start()
                End If
            Else
                Call LogFile_Stop()
            End If
        Catch ex As Exception
            Call Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub
#End Region

#Region "Dispose"
    ''' <summary>
    ''' disposedValue becomes True on every call, even when disposing is False, so the cleanup below
    ''' runs at most once.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                Try
                    ' An exception from LogFile_Stop jumps to the Catch and skips the handler
                    ' removals below.
                    Call LogFile_Stop()
                    ' Both fields are Nothing when GetRealTimeFeedManager returned early or failed
                    ' before setting them.
                    If (Not m_realTimeFeed Is Nothing) Then
                        RemoveHandler CType(m_realTimeFeed, IRealTimeFeedEvents_Event).PositionUpdated, AddressOf GPS_OnPositionUpdated
                        RemoveHandler CType(m_realTimeFeed, IRealTimeFeedEvents_Event).ConnectionStatusUpdated, AddressOf GPS_OnConnectionStatusUpdated
                    End If
                    If (Not m_DisplayTransformation Is Nothing) Then
                        RemoveHandler CType(m_DisplayTransformation, ITransformEvents_Event).VisibleBoundsUpdated, AddressOf View_OnVisibleBoundsUpdated
                    End If
                Catch ex As Exception
                    Call Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name, False)
                End Try
            End If
        End If
        disposedValue = True
    End Sub
#End Region

End Class
