''' <summary>
''' Opens the active form's feature under the clicked point for editing.
''' </summary>
Public Class toolEditData
    Inherits ESRI.ArcGIS.Desktop.AddIns.Tool

    Public Sub New()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal arg As ESRI.ArcGIS.Desktop.AddIns.Tool.MouseEventArgs)
        Try
            ' Without a survey or an active form, the click does nothing.
            If m_clsSurvey Is Nothing OrElse m_clsSurvey.ActiveForm Is Nothing Then Exit Sub

            Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView = My.ArcMap.Document.FocusMap
            ' The click's pixel position becomes a point in the focus map's units.
            Dim pPoint As ESRI.ArcGIS.Geometry.IPoint = pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(arg.X, arg.Y)
            Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature = FeatureClass_GetFeatureByPoint(pPoint)
            ' A click where no feature is found leaves nothing opened.
            If Not pFeature Is Nothing Then Feature_EditExisting(pFeature)
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodInfo.GetCurrentMethod.Name, False)
        End Try
    End Sub

End Class
