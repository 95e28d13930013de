''' <summary>
''' Records a survey point from the live GPS position when clicked. The position is read from the
''' shared survey's real-time object, drawn as a graphic on the focus map, and then passed to
''' Feature_AddNew. A missing position becomes an exception, so nothing is drawn or saved, and each
''' failure is reported through Error_Catch. Refreshing only the graphics phase redraws the new
''' marker without redrawing layers.
''' </summary>
Public Class btnCollectData
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button

    Dim m_Geometry As ESRI.ArcGIS.Geometry.IGeometry5 = Nothing
    Dim m_FormName As String = ""
    Dim m_ShapeDimension As Integer = 0

    Public Property FormName As String
        Get
            Return m_FormName
        End Get
        Set(value As String)
            m_FormName = value
        End Set
    End Property

    Public Property ShapeDimension As Integer
        Get
            Return m_ShapeDimension
        End Get
        Set(value As Integer)
            m_ShapeDimension = value
        End Set
    End Property

    Public Sub New()
    End Sub

    Protected Overrides Sub OnClick()
        Try
            m_Geometry = m_clsSurvey.RealTime.GPS_CurrentPosition_Get()
            If m_Geometry Is Nothing Then Throw New Exception("Unable to find a valid GPS coordinate.  Check your GPS connections.")
            Graphic_AddToMap(My.ArcMap.Document.ActiveView.FocusMap, m_Geometry)
            CType(My.ArcMap.Document.FocusMap, ESRI.ArcGIS.Carto.IActiveView).PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewGraphics, Nothing, Nothing)
            Feature_AddNew(m_Geometry)
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodInfo.GetCurrentMethod.Name, False)
        End Try

    End Sub

    Protected Overrides Sub OnUpdate()

    End Sub

End Class
