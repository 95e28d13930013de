' The survey's XML, the editor's field binding, import, export and backup.
Public Class SurveyTests

    ''' <summary>
    ''' Besides its bound controls, the survey sets two real-time values away from their defaults
    ''' (90 and True). A round trip then shows they were read, not just defaulted again.
    ''' </summary>
    Private Shared Function NewSurvey() As clsSurvey
        Dim survey As New clsSurvey
        Dim form = survey.Form_AddNew()
        form.FeatureClassPath = "survey.gdb\observations"
        form.RelativePath = True
        form.Controls.Add(New clsTextbox With {.FieldName = "Notes", .DefaultValue = "none"})
        form.Controls.Add(New clsCombobox With {.FieldName = "Habitat", .DefaultValue = "W"})
        survey.RealTime.PanZonePct = "80"
        survey.RealTime.AutoStartLog = "False"
        Return survey
    End Function

    <Fact>
    Public Sub XmlRoundTripKeepsFormsControlsAndRealTime()
        OnUi(Sub()
                 App()
                 Dim copy As New clsSurvey(NewSurvey().XMLElement())
                 Dim form = copy.Form("Form1")
                 Assert.Equal("survey.gdb\observations", form.FeatureClassPath)
                 Assert.True(form.RelativePath)
                 Assert.Equal("Notes", form.Controls.OfType(Of clsTextbox).Single().FieldName)
                 Assert.Equal("none", form.Controls.OfType(Of clsTextbox).Single().DefaultValue)
                 Assert.Equal("Habitat", form.Controls.OfType(Of clsCombobox).Single().FieldName)
                 Assert.Equal("W", form.Controls.OfType(Of clsCombobox).Single().DefaultValue)
                 ' A form from Form_AddNew comes with these labels and two list boxes. Ordinal
                 ' sorting makes the check independent of control order.
                 Assert.Equal({"COUNT:", "ID:", "SPECIES:", "xxx"}, form.Controls.OfType(Of clsLabel).Select(Function(l) l.Text).OrderBy(Function(t) t, StringComparer.Ordinal))
                 Assert.Equal(2, form.Controls.OfType(Of clsListbox).Count)
                 Assert.Equal("80", copy.RealTime.PanZonePct)
                 Assert.Equal("False", copy.RealTime.AutoStartLog)

                 Dim other As New clsSurvey
                 other.Form_AddNew().Text = "Other"
                 ' After parsing, the active form must be the parsed one, not the form that was
                 ' active before.
                 copy.ParseFromXML(other.XMLElement())
                 Assert.Same(copy.Form("Other"), copy.ActiveForm)
             End Sub)
    End Sub

    <Fact>
    Public Sub BindingAControlToADomainFieldFillsAndLimitsIt()
        OnUi(Sub()
                 App()
                 Dim form = NewSurvey().Form("Form1")
                 Dim combo = form.Controls.OfType(Of clsCombobox).Single()
                 form.ActiveControl_Survey = combo
                 ' Passing Nothing binds the editor's active control. The field's domain
                 ' descriptions fill the combo box in this order.
                 form.LoadActiveControl("Habitat", Nothing, True)
                 Assert.Equal({"Forest", "Meadow", "Wetland", "Urban"}, combo.Items.Cast(Of ValueDescriptionPair).Select(Function(p) p.Description))

                 Dim box As New clsTextbox
                 form.Controls.Add(box)
                 ' A range domain of 0 to 100 with default 1 sets the box's limits and default.
                 form.LoadActiveControl("Count", box, True)
                 Assert.Equal(0.0, box.ValueRangeMin)
                 Assert.Equal(100.0, box.ValueRangeMax)
                 Assert.Equal("1", box.DefaultValue.ToString)

                 ' Replaces the selected part of the text with the key, the way a keystroke does.
                 ' It returns True when the box accepts the key.
                 Dim typed = Function(text As String, start As Integer, length As Integer, key As Char)
                                 box.Text = text
                                 box.Select(start, length)
                                 Dim press As New KeyPressEventArgs(key)
                                 Raise(box, "OnKeyPress", press)
                                 Return Not press.Handled
                             End Function
                 ' With the minimum at 10, the following entries are accepted: 5, a 7 replacing
                 ' all of 50, and 05. Typing 105 is rejected because it is above the maximum of
                 ' 100.
                 box.ValueRangeMin = 10
                 Assert.True(typed("", 0, 0, "5"c))
                 Assert.True(typed("50", 0, 2, "7"c))
                 Assert.True(typed("5", 0, 0, "0"c))
                 Assert.False(typed("10", 2, 0, "5"c))
                 box.ValueRangeMin = 5
                 ' With the minimum at 5, a 1 is accepted on its own.
                 Assert.True(typed("", 0, 0, "1"c))
                 box.ValueRangeMin = 50
                 ' With the minimum at 50, 20 is rejected: it is below 50, and any further digit
                 ' takes it past 100.
                 Assert.False(typed("2", 1, 0, "0"c))
             End Sub)
    End Sub

    <Fact>
    Public Sub AFormWhosePathDoesNotOpenHasNoFeatureClass()
        OnUi(Sub()
                 App()
                 ' A form with no path, with a missing class, or with a missing workspace reports
                 ' no feature class.
                 Dim form As New clsForm("Lost")
                 Assert.Null(form.FeatureClass)
                 form.FeatureClassPath = "survey.gdb\missing"
                 Assert.Null(form.FeatureClass)
                 form.FeatureClassPath = "nowhere.gdb\observations"
                 Assert.Null(form.FeatureClass)
                 form.FeatureClassPath = "survey.gdb\observations"
                 Assert.NotNull(form.FeatureClass)
             End Sub)
    End Sub

    <Fact>
    Public Sub ImportMergesThePickedFormsAndRenamesAClash()
        OnUi(Sub()
                 App()
                 Dim source = NewSurvey()
                 source.Form_AddNew()
                 Dim element = source.XMLElement()
                 Dim target As New clsSurvey
                 target.Form_AddNew()
                 ' Giving the target its own value shows whether the import overwrites it.
                 target.RealTime.PanZonePct = "60"
                 ' Passing False makes the parse show the import dialog, so that only the picked
                 ' items are taken.
                 Answering(Sub() target.ParseFromXML(element, False),
                           Sub(f)
                               Dim list = CType(f, frmImportSurvey).ListBox1
                               ' The dialog lists the real-time properties first, then each form
                               ' in order. The test picks the real-time properties and Form1.
                               Assert.Equal({"RealTime Properties", "Form1", "Form2"}, list.Items.Cast(Of String))
                               list.SetSelected(0, True)
                               list.SetSelected(1, True)
                               f.DialogResult = DialogResult.OK
                           End Sub)
                 ' The imported Form1 clashes with the target's own Form1, so it arrives as
                 ' Form11. Form2 was not picked, so it is not imported.
                 Assert.Equal({"Form1", "Form11"}, target.Forms.Cast(Of clsForm).Select(Function(f) f.Text))
                 Assert.Equal("survey.gdb\observations", target.Form("Form11").FeatureClassPath)
                 ' The real-time properties were picked, so 80 replaces 60.
                 Assert.Equal("80", target.RealTime.PanZonePct)
             End Sub)
    End Sub

    <Fact>
    Public Sub ACancelledImportChangesNothing()
        OnUi(Sub()
                 App()
                 Dim element = NewSurvey().XMLElement()
                 Dim target As New clsSurvey
                 Answering(Sub() target.ParseFromXML(element, False),
                           Sub(f)
                               CType(f, frmImportSurvey).ListBox1.SetSelected(1, True)
                               f.DialogResult = DialogResult.Cancel
                           End Sub)
                 Assert.Equal(0, target.Forms.Count)
                 ' After a cancelled import, the target still has no forms and keeps the default
                 ' of 90, even though an item was selected.
                 Assert.Equal("90", target.RealTime.PanZonePct)
             End Sub)
    End Sub

    <Fact>
    Public Sub TheEditorListFollowsARenameAndKeepsTheActiveFormWhenShownAgain()
        OnUi(Sub()
                 App()
                 m_clsSurvey = New clsSurvey
                 m_clsSurvey.Form_AddNew()
                 m_clsSurvey.Form_AddNew()
                 Dim editor As New frmSurveyEditor
                 ' The editor works on the survey and editor held in these module-level variables.
                 m_frmSurveyEditor = editor
                 editor.Show()
                 ' Selecting a name in the list makes that form the survey's active form.
                 editor.lbxForms.SelectedItem = "Form2"
                 ' As after the form's chosen control is deleted.
                 m_clsSurvey.ActiveForm.ActiveControl_Survey = Nothing
                 ' Leaving the control-text box must cope with there being no chosen control.
                 Raise(editor.tbxControlText, "OnLeave", EventArgs.Empty)
                 editor.tbxFrmName.Text = "A"
                 ' The rename is applied when the name box loses focus. The list then shows A,
                 ' Form1 and keeps A selected.
                 Raise(editor.tbxFrmName, "OnLeave", EventArgs.Empty)
                 Assert.Equal({"A", "Form1"}, editor.lbxForms.Items.Cast(Of String))
                 Assert.Equal("A", editor.lbxForms.SelectedItem)
                 editor.lbxForms.SelectedItem = "Form1"
                 editor.Close()
                 editor.Show()
                 ' When the editor is shown again, its selection comes from the survey's active
                 ' form, Form1.
                 Assert.Equal("Form1", editor.lbxForms.SelectedItem)
                 Assert.Same(m_clsSurvey.Form("Form1"), m_clsSurvey.ActiveForm)
                 editor.Close()
             End Sub)
    End Sub

    <Fact>
    Public Sub ARenameOntoATakenNameMovesTheFormsButtonToTheNameItGets()
        OnUi(Sub()
                 App()
                 Dim survey As New clsSurvey
                 survey.Form_AddNew()
                 survey.Form_AddNew()
                 ' Creates a collect button tagged with the form name, so the rename has a button
                 ' to move.
                 Button_Create("Form2", Nothing, FentaNor.My.ThisAddIn.IDs.btnCollectData, -1)
                 ' Form1 is taken, so the rename gives the form the returned name Form11 instead.
                 Assert.Equal("Form11", survey.Form_Rename("Form2", "Form1"))
                 ' Finding a button tagged Form11 shows that the button followed the name the form
                 ' actually got.
                 Assert.NotEqual(-1, Button_DeleteByTag("Form11"))
             End Sub)
    End Sub

    <Fact>
    Public Sub BackupCopiesEachWorkspaceAndItsVoiceFolder()
        OnUi(Sub()
                 App()
                 Directory.CreateDirectory(Path.Combine(Folder, "voice"))
                 ' An empty recording in the voice folder checks that this folder is copied along
                 ' with the workspaces.
                 File.WriteAllText(Path.Combine(Folder, "voice", "note.wav"), "")
                 Directory.CreateDirectory(Path.Combine(Folder, "shapes"))
                 ' A second, shapefile, workspace checks that each workspace used by a form is
                 ' copied.
                 Dim shapes = CType(New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory().OpenFromFile(Path.Combine(Folder, "shapes"), 0), IFeatureWorkspace)
                 shapes.CreateFeatureClass("points", FeatureClass_GetFromPath("survey.gdb\observations", True).Fields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
                 Dim survey As New clsSurvey
                 ' The first form has no path and so adds no workspace to the backup.
                 survey.Form_AddNew()
                 survey.Form_AddNew().FeatureClassPath = "survey.gdb\observations"
                 survey.Form_AddNew().FeatureClassPath = "shapes\points.shp"
                 m_clsSurvey = survey
                 Dim seen = Answering(AddressOf Survey_Backup)
                 ' The single message lists a heading, then the geodatabase copy, the voice copy
                 ' and the shapefile copy, one per line in that order.
                 Dim lines = seen.Single().Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                 Assert.Equal("Saved Survey Data To:", lines(0))
                 Dim gdbCopy = lines(1).Trim(), voiceCopy = lines(2).Trim(), shapesCopy = lines(3).Trim()
                 ' Each copy is named after its source, followed by an 8-digit and a 6-digit
                 ' stamp.
                 Assert.Matches("survey_\d{8}_\d{6}\.gdb$", gdbCopy)
                 Assert.True(File.Exists(gdbCopy.Replace("\", "/") & "/observations.xml"))
                 Assert.True(File.Exists(voiceCopy.Replace("\", "/") & "/note.wav"))
                 Assert.Matches("shapes_\d{8}_\d{6}$", shapesCopy)
                 Assert.True(File.Exists(shapesCopy.Replace("\", "/") & "/points.shp"))
             End Sub)
    End Sub
End Class
