''' <summary>
''' Edits the real-time pan-zone settings of the shared survey, creating that survey first if none
''' exists. The stored values fill a modal property form, and the colour is kept as an ARGB integer
''' string, so "-65536" becomes opaque red. The edited values are written back as strings only when
''' the dialog returns OK. PanWindow_Set is then called with Nothing to apply them.
''' </summary>
Public Class btnRealTimeProperties
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button

    Public Sub New()
    End Sub

    Protected Overrides Sub OnClick()

        Try
            If m_clsSurvey Is Nothing Then m_clsSurvey = New clsSurvey

            Dim pRealTime As clsRealTime = m_clsSurvey.RealTime

            Dim pForm As New frmRealTimeProperties()

            pForm.Pen = New System.Drawing.Pen(System.Drawing.Color.FromArgb(CInt(pRealTime.PanZoneColor)))
            pForm.cboSize.Text = pRealTime.PanZonePct
            pForm.cboWidth.Text = pRealTime.PanZoneWidth
            pForm.cbxAutoStartLog.Checked = CBool(pRealTime.AutoStartLog)

            If (pForm.ShowDialog = DialogResult.OK) Then
                pRealTime.PanZoneColor = pForm.Pen.Color.ToArgb.ToString
                pRealTime.PanZonePct = pForm.cboSize.Text
                pRealTime.PanZoneWidth = pForm.cboWidth.Text
                pRealTime.AutoStartLog = pForm.cbxAutoStartLog.Checked.ToString
                pRealTime.PanWindow_Set(Nothing)
            End If
            pForm.Pen.Dispose()
            pForm.Dispose()
            pRealTime = Nothing

        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodInfo.GetCurrentMethod.Name, False)
        End Try

    End Sub

    Protected Overrides Sub OnUpdate()

    End Sub

End Class
