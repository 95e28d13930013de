''' <summary>
''' Declares an add-in button whose click and update handlers are empty.
''' </summary>
Public Class btnActiveSurveyLabel
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button

    Public Sub New()
    End Sub

    Protected Overrides Sub OnClick()

    End Sub

    Protected Overrides Sub OnUpdate()

    End Sub

End Class
