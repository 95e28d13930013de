''' <summary>
''' Keeps one survey editor window in the shared m_frmSurveyEditor and recreates it when it is
''' missing or disposed. A visible editor is brought forward. Otherwise it is shown modeless with
''' the ArcMap main window as owner, so it stays above that window.
''' </summary>
Public Class btnSurveyEditor
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button

    Public Sub New()
    End Sub

    Protected Overrides Sub OnClick()

        Try
            If m_frmSurveyEditor Is Nothing Then
                m_frmSurveyEditor = New frmSurveyEditor
            ElseIf m_frmSurveyEditor.IsDisposed Then
                m_frmSurveyEditor = New frmSurveyEditor
            End If

            If m_frmSurveyEditor.Visible Then
                m_frmSurveyEditor.Activate()
            Else
                m_frmSurveyEditor.Show(New Win32HWNDWrapper(CType(My.ArcMap.Application.hWnd, IntPtr)))
            End If
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodInfo.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Protected Overrides Sub OnUpdate()

    End Sub

End Class
