''' <summary>
''' Each click runs Survey_Export, and the update handler leaves the button unchanged.
''' </summary>
Public Class btnSurveyExport
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button

    Public Sub New()
    End Sub

    Protected Overrides Sub OnClick()
        Survey_Export()
    End Sub

    Protected Overrides Sub OnUpdate()

    End Sub

End Class
