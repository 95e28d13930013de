Public Class btnAbout
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button

    Public Sub New()
    End Sub

    Protected Overrides Sub OnClick()
        ' A new about box is built and shown modally on every click, and disposed when it closes.
        Dim objfrmAbout As frmAbout = New frmAbout
        objfrmAbout.ShowDialog()
        objfrmAbout.Dispose()
    End Sub

    Protected Overrides Sub OnUpdate()

    End Sub

End Class
