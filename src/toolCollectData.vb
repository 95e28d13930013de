''' <summary>
''' Collects a feature for the active form: a point where the map is clicked (the GPS position while
''' the map is locked), or a line or polygon sketched with clicks and ended with a double-click.
''' While a voice-note point waits on its recording, the next click stops and stores it.
''' </summary>
Public Class toolCollectData
    Inherits ESRI.ArcGIS.Desktop.AddIns.Tool

    Public Sub New()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal arg As ESRI.ArcGIS.Desktop.AddIns.Tool.MouseEventArgs)
        Dim pGeometry As ESRI.ArcGIS.Geometry.IGeometry
        Dim pRubberBand As ESRI.ArcGIS.Display.IRubberBand

        Try
            If m_clsSurvey Is Nothing OrElse m_clsSurvey.ActiveForm Is Nothing Then Exit Sub

            If m_clsSurvey.ActiveForm.Visible And Not m_clsSurvey.ActiveForm.Feature Is Nothing Then
                Feature_StopRecordingAndSave()
                Exit Sub
            End If

            Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView = My.ArcMap.Document.FocusMap
            If m_ShapeDimension = 0 Then
                If LockTheWindow Then
                    pGeometry = m_clsSurvey.RealTime.GPS_CurrentPosition_Get()
                Else
                    pGeometry = pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(arg.X, arg.Y)
                End If
            Else
                If m_ShapeDimension = 1 Then
                    pRubberBand = New ESRI.ArcGIS.Display.RubberLine
                Else
                    pRubberBand = New ESRI.ArcGIS.Display.RubberPolygon
                End If
                pGeometry = pRubberBand.TrackNew(pActiveView.ScreenDisplay, Nothing)
            End If

            If Not pGeometry Is Nothing Then
                Graphic_AddToMap(pActiveView.FocusMap, pGeometry)
                pActiveView.PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewGraphics, Nothing, Nothing)
            End If
            Feature_AddNew(pGeometry)
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodInfo.GetCurrentMethod.Name, False)
        End Try
    End Sub

End Class
