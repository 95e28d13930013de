''' <summary>
''' Lists the shared survey's forms in a toolbar combo box and makes the chosen one active. Picking
''' an entry makes that form active, updates the button image, reloads its last recorder state,
''' resets the workspace and caches the shape dimension, while a -1 cookie or empty caption is
''' ignored. The list is rebuilt only when m_UpdateToolbarCombobox is set, and Finally clears that
''' flag so one request gives one rebuild even on error. Names are sorted before the active one is
''' selected. With A, B and C and B active, the index moves from A to B; with no match, A stays
''' selected.
''' </summary>
Public Class cboActiveSurvey
    Inherits ESRI.ArcGIS.Desktop.AddIns.ComboBox

    Public Sub New()
    End Sub

    Protected Overrides Sub OnSelChange(cookie As Integer)
        MyBase.OnSelChange(cookie)

        Dim pCaption As String
        Try
            If cookie = -1 Then Exit Sub

            pCaption = Me.GetItem(cookie).Caption
            If pCaption = "" Then Exit Sub

            m_clsSurvey.ActiveForm = m_clsSurvey.Form(pCaption)
            Button_SetImage(pCaption, m_clsSurvey.ActiveForm.ToolGraphic, m_clsSurvey.ActiveForm.CollectionType)
            m_clsSurvey.ActiveForm.Recorder_LoadLast()
            Workspace_Set()
            m_ShapeDimension = FeatureClass_GetShapeDimension()
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodInfo.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Protected Overrides Sub OnUpdate()
        MyBase.OnUpdate()

        Try

            If Not m_UpdateToolbarCombobox Then Exit Sub

            Clear()

            'Test to see if the collection of Survey Forms is active
            If m_clsSurvey Is Nothing Then Exit Sub
            If m_clsSurvey.ActiveForm Is Nothing Then Exit Sub

            Dim pActiveFormText As String
            pActiveFormText = m_clsSurvey.ActiveForm.Text

            Dim pSelectIndex As Integer = -1
            Dim pFormNames As New ArrayList

            For Each lform As clsForm In m_clsSurvey.Forms
                pFormNames.Add(lform.Text)
            Next

            pFormNames.Sort()

            For Each pFormName In pFormNames
                If pFormName.ToString = pActiveFormText Or pSelectIndex = -1 Then
                    pSelectIndex = Add(pFormName.ToString)
                Else
                    Add(pFormName.ToString)
                End If
            Next pFormName

            If pSelectIndex > -1 Then Me.Select(pSelectIndex)

        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodInfo.GetCurrentMethod.Name, False)
        Finally
            m_UpdateToolbarCombobox = False
        End Try

    End Sub
End Class
