''' <summary>
''' Passes True to Window_Lock on each click, with no update override.
''' </summary>
Public Class btnLockMap
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button

    Public Sub New()
    End Sub

    Protected Overrides Sub OnClick()
        Window_Lock(True)
    End Sub

End Class
