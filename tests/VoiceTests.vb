' The voice note of a point form is recorded while the form waits, and stored with it.
Public Class VoiceTests

    <Fact>
    Public Sub ARecordingIsSavedAndItsRelativePathStored()
        OnUi(Sub()
                 App()
                 Dim survey As New clsSurvey
                 Dim form = survey.Form_AddNew()
                 form.Text = "Voice"
                 form.FeatureClassPath = "survey.gdb\observations"
                 form.RelativePath = True
                 form.Controls.Clear()
                 ' Clearing the form's default controls leaves the voice recorder, bound to
                 ' VoicePath, as its only control.
                 form.Controls.Add(New clsVoiceRecorder With {.FieldName = "VoicePath"})
                 Choose(New clsSurvey(survey.XMLElement()), "Voice")
                 Dim observations = FeatureClass_GetFromPath("survey.gdb\observations", True)
                 Dim count = Rows(observations).Count
                 Dim collect = FentaNor.My.ThisAddIn.IDs.toolCollectData

                 ' The first click opens the form and starts recording, with no dialog and no new
                 ' row yet.
                 Assert.Empty(Answering(Sub() ClickTool(collect, Pixel(10.74, 59.93))))
                 Assert.True(m_clsSurvey.ActiveForm.Visible)
                 Assert.Equal(count, Rows(observations).Count)
                 Pump(1300)
                 ' The second click stores the feature and hides the form, with no dialog either.
                 Assert.Empty(Answering(Sub() ClickTool(collect, Pixel(10.75, 59.93))))

                 Assert.False(m_clsSurvey.ActiveForm.Visible)
                 Dim added = Rows(observations).Last()
                 Assert.Equal(count + 1, Rows(observations).Count)
                 Dim voice = CStr(added.Value(added.Fields.FindField("VoicePath")))
                 ' The stored path is relative to the document folder.
                 Assert.Matches("^voice\\voice\d{8}_\d{6}\.wav$", voice)
                 Dim wav = Path.Combine(Folder, voice.Replace("\", "/"))
                 ' The file length less the 44-byte WAV header, divided by a byte rate of 11025,
                 ' gives the recording's length in seconds.
                 Dim seconds = (New FileInfo(wav).Length - 44) / 11025
                 Assert.InRange(seconds, 2.0, 4.0)
                 ' Resolving the stored relative path must give the file that was written.
                 Assert.Equal(wav, FeatureClass_GetFullPath(voice).Replace("\", "/"))
             End Sub)
    End Sub

    <Fact>
    Public Sub StoppingFailsWithoutADeviceOrWhenTheRecordingIsNotSaved()
        OnUi(Sub()
                 Using recorder As New clsVoiceRecorder
                     ' Stopping a recorder that never recorded reports failure.
                     Assert.False(recorder.Audio_Stop())
                 End Using
                 Using recorder As New clsVoiceRecorder
                     ' The folder in this path does not exist, so saving the recording cannot
                     ' succeed and Stop must report failure.
                     Dim unsaved = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "note.wav")
                     recorder.Audio_Load(unsaved)
                     recorder.Text = unsaved
                     recorder.Audio_Record()
                     Pump(1200)
                     Assert.False(recorder.Audio_Stop())
                     Assert.False(File.Exists(unsaved))
                 End Using
                 Call New clsWAV().WAVClose()
             End Sub)
    End Sub
End Class
