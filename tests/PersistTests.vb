' The survey is saved in the map document and restored when the document opens.
Public Class PersistTests

    ''' <summary>Opens the saved document again and hands the extension its stream, as ArcMap does.</summary>
    Private Shared Sub Reopen()
        Dim id = FentaNor.My.ThisAddIn.IDs.PersistExtension
        ' Reads the saved document back from disk together with the streams that extensions stored
        ' in it.
        Dim saved As New HostDocument(App(), App().Document.Path)
        ' Clearing the survey and the toolbar flag ensures the assertions see only what loading
        ' restored.
        m_clsSurvey = Nothing
        m_UpdateToolbarCombobox = False
        Dim data As Byte() = Nothing
        ' When the document holds no stream for the extension, HostLoad is not called at all.
        If saved.Streams.TryGetValue(id, data) Then App().AddInExtensions(id).HostLoad(New MemoryStream(data))
    End Sub

    <Fact>
    Public Sub ASurveySavedWithTheDocumentComesBack()
        OnUi(Sub()
                 App()
                 Dim survey As New clsSurvey
                 Dim form = survey.Form_AddNew()
                 form.FeatureClassPath = "survey.gdb\observations"
                 form.RelativePath = True
                 form.Controls.Add(New clsCheckbox("Seen", 5, 5) With {.FieldName = "Notes"})
                 ' A second form gets the next default name, Form2.
                 survey.Form_AddNew()
                 ' A non-default width shows that real-time properties are saved too.
                 survey.RealTime.PanZoneWidth = "4"
                 m_clsSurvey = survey
                 App().Document.Save()

                 Reopen()
                 ' A restored survey marks the toolbar combo box for an update.
                 Assert.True(m_UpdateToolbarCombobox)
                 Assert.Equal({"Form1", "Form2"}, m_clsSurvey.Forms.Cast(Of clsForm).Select(Function(f) f.Text))
                 Assert.Equal("survey.gdb\observations", m_clsSurvey.Form("Form1").FeatureClassPath)
                 Assert.True(m_clsSurvey.Form("Form1").RelativePath)
                 Assert.Equal("Notes", m_clsSurvey.Form("Form1").Controls.OfType(Of clsCheckbox).Single().FieldName)
                 Assert.Equal("4", m_clsSurvey.RealTime.PanZoneWidth)
             End Sub)
    End Sub

    <Fact>
    Public Sub ADocumentWithoutASurveyLeavesNone()
        OnUi(Sub()
                 App()
                 m_clsSurvey = Nothing
                 App().Document.Save()
                 Reopen()
                 ' Saving with no survey must not bring back a survey from an earlier save.
                 Assert.Null(m_clsSurvey)
                 Assert.False(m_UpdateToolbarCombobox)
             End Sub)
    End Sub
End Class
