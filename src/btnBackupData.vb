Public Class btnBackupData
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button

    Public Sub New()
    End Sub

    Protected Overrides Sub OnClick()

        Try
            ' If the backup throws, the error is reported and the current tool is still cleared
            ' below.
            Survey_Backup()
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodInfo.GetCurrentMethod.Name, False)
        End Try

        'Set tool back to non-active.
        ' This was coming up as enabled after this was run.
        My.ArcMap.Application.CurrentTool = Nothing
    End Sub

    Protected Overrides Sub OnUpdate()
        ' Only checks that the host application exists.
        Me.Enabled = My.ArcMap.Application IsNot Nothing
    End Sub

End Class
