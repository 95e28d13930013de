' Choosing the active form, collecting features with the tool, editing them.
Public Class CollectTests

    ''' <summary>
    ''' Builds a two-form survey in which "Points" writes to observations and is spatially joined to
    ''' zones, and "Zones" writes to zones. Each control list is cleared first, so a form holds only
    ''' the fields added here.
    ''' </summary>
    Private Shared Function Survey() As clsSurvey
        Dim result As New clsSurvey
        Dim points = result.Form_AddNew()
        points.Text = "Points"
        points.FeatureClassPath = "survey.gdb\observations"
        points.RelativePath = True
        points.FeatureClassPathSpatialJoin = "survey.gdb\zones"
        points.RelativePathSpatialJoin = True
        points.Controls.Clear()
        points.Controls.Add(New clsTextbox With {.FieldName = "Notes"})
        points.Controls.Add(New clsCombobox With {.FieldName = "Habitat"})
        points.Controls_Refresh()
        Dim zones = result.Form_AddNew()
        zones.Text = "Zones"
        zones.FeatureClassPath = "survey.gdb\zones"
        zones.RelativePath = True
        zones.Controls.Clear()
        zones.Controls.Add(New clsTextbox With {.FieldName = "Zone"})
        ' The survey is rebuilt from its own XML, so every test runs on what the XML keeps rather
        ' than on the objects set above.
        Return New clsSurvey(result.XMLElement())
    End Function

    ''' <summary>
    ''' Reads the observations feature class again from its path on each call, so row counts taken
    ''' before and after an action are not tied to one object.
    ''' </summary>
    Private Shared Function Observations() As IFeatureClass
        Return FeatureClass_GetFromPath("survey.gdb\observations", True)
    End Function

    <Fact>
    Public Sub ChoosingAFormSetsTheToolImageWorkspaceAndShapeDimension()
        OnUi(Sub()
                 App()
                 Dim survey = CollectTests.Survey()
                 ' The zones form gives shape dimension 2 and the points form gives 0. The test
                 ' checks that this value, the edit workspace and the tool's face all follow each
                 ' choice.
                 Choose(survey, "Zones")
                 Assert.Same(survey.Form("Zones"), survey.ActiveForm)
                 Assert.Equal(2, m_ShapeDimension)
                 Assert.Same(CType(survey.ActiveForm.FeatureClass, IDataset).Workspace, m_WorkspaceEdit)
                 Assert.Same(survey.ActiveForm.ToolGraphic, App().Commands(FentaNor.My.ThisAddIn.IDs.toolCollectData).FaceID)
                 Choose(survey, "Points")
                 Assert.Equal(0, m_ShapeDimension)
                 Dim editor As New frmSurveyEditor
                 ' The editor is stored in the shared field before it is shown, so the code that
                 ' reacts to its list selection can find it.
                 m_frmSurveyEditor = editor
                 editor.Show()
                 editor.lbxForms.SelectedItem = "Zones"
                 editor.Close()
                 ' The switch to Zones is asserted only after the combo box command's HostUpdate
                 ' has run, so the test does not claim that the editor alone switches the form.
                 App().Commands(FentaNor.My.ThisAddIn.IDs.cboActiveSurvey).Command.HostUpdate()
                 Assert.Equal(2, m_ShapeDimension)
                 Combobox_Select("Points")
                 Assert.Same(survey.Form("Points"), survey.ActiveForm)
                 Assert.Equal(0, m_ShapeDimension)
             End Sub)
    End Sub

    <Fact>
    Public Sub AClickCollectsAPointWithItsComputedAndFormValues()
        OnUi(Sub()
                 App()
                 Choose(Survey(), "Points")
                 Dim before = Rows(Observations())
                 ' Answering runs the first action and answers each window it opens with the
                 ' handlers in order. It returns one string per window, which here is the form's
                 ' title.
                 Dim seen = Answering(Sub() ClickTool(FentaNor.My.ThisAddIn.IDs.toolCollectData, Pixel(10.73, 59.94)),
                                      Sub(f)
                                          f.Controls.OfType(Of clsTextbox).Single().Text = "heron"
                                          f.Controls.OfType(Of clsCombobox).Single().SelectedValue = "M"
                                          f.DialogResult = DialogResult.OK
                                      End Sub)
                 Assert.Equal({"Points"}, seen)
                 ' The new row is the one whose OID was not present before, so this does not
                 ' depend on row order.
                 Dim added = Rows(Observations()).Single(Function(r) Not before.Any(Function(b) b.OID = r.OID))
                 Dim value = Function(name As String) added.Value(added.Fields.FindField(name))
                 ' A new ID is one more than the largest existing ID, so an existing maximum of 5
                 ' gives 6. Max throws if the layer was empty, so this relies on seeded rows.
                 Assert.Equal(before.Max(Function(b) CInt(b.Value(b.Fields.FindField("ID")))) + 1, CInt(value("ID")))
                 Assert.Equal(DateTime.Today, CDate(value("Date")).Date)
                 ' Both values are rounded to three decimals before comparing, so the pixel round
                 ' trip of the click must land within half a thousandth.
                 Assert.Equal(10.73, CDbl(value("X_PROJ")), 3)
                 Assert.Equal(59.94, CDbl(value("Y_PROJ")), 3)
                 ' "North" is not entered on the form; it comes from the spatial join with the
                 ' zone under the clicked point.
                 Assert.Equal("North", value("Zone"))
                 Assert.Equal("heron", value("Notes"))
                 Assert.Equal("M", value("Habitat"))
             End Sub)
    End Sub

    <Fact>
    Public Sub ACancelledFormStoresNothing()
        OnUi(Sub()
                 App()
                 Choose(Survey(), "Points")
                 Dim count = Rows(Observations()).Count
                 Answering(Sub() ClickTool(FentaNor.My.ThisAddIn.IDs.toolCollectData, Pixel(10.73, 59.9)),
                           Sub(f) f.DialogResult = DialogResult.Cancel)
                 Assert.Equal(count, Rows(Observations()).Count)
             End Sub)
    End Sub

    <Fact>
    Public Sub APolygonIsSketchedWithClicksAndADoubleClick()
        OnUi(Sub()
                 Dim view = App().Window.MapView
                 Choose(Survey(), "Zones")
                 Dim zones = FeatureClass_GetFromPath("survey.gdb\zones", True)
                 Dim count = Rows(zones).Count
                 ' The cursor is placed on the first vertex and messages are pumped so the view
                 ' sees the pointer there before the sketch starts.
                 Cursor.Position = view.PointToScreen(Pixel(10.71, 59.93))
                 Pump(100)
                 ' Answering does not return until the form closes, and that form appears only
                 ' after the double-click. The remaining clicks are therefore queued and fed from
                 ' a timer that keeps firing during that wait, one step per 100 ms tick.
                 Dim steps As New Queue(Of Action)({
                     Sub() Raise(view, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, Pixel(10.75, 59.93).X, Pixel(10.75, 59.93).Y, 0)),
                     Sub() Raise(view, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, Pixel(10.75, 59.94).X, Pixel(10.75, 59.94).Y, 0)),
                     Sub() Raise(view, "OnDoubleClick", EventArgs.Empty)})
                 ' Disposing the timer at the end of the Using block stops any ticks left over
                 ' once the form has been answered.
                 Using clicks As New System.Windows.Forms.Timer With {.Interval = 100}
                     AddHandler clicks.Tick, Sub()
                                                 If steps.Count > 0 Then steps.Dequeue()()
                                             End Sub
                     clicks.Start()
                     Answering(Sub() ClickTool(FentaNor.My.ThisAddIn.IDs.toolCollectData, Pixel(10.71, 59.93)),
                               Sub(f)
                                   f.Controls.OfType(Of clsTextbox).Single().Text = "Pond"
                                   f.DialogResult = DialogResult.OK
                               End Sub)
                 End Using
                 Dim added = Rows(zones).Last()
                 Assert.Equal(count + 1, Rows(zones).Count)
                 Assert.Equal("Pond", added.Value(added.Fields.FindField("Zone")))
                 ' Three vertices come from the tool click at 10.71 and the two mouse-downs at
                 ' 10.75, which is why the largest X is 10.75.
                 Assert.Equal(3, CType(added.Shape, IPointCollection).PointCount)
                 Assert.Equal(10.75, added.Shape.Envelope.XMax, 3)
             End Sub)
    End Sub

    <Fact>
    Public Sub AFormShownBeforeOpensEnabled()
        OnUi(Sub()
                 App()
                 Choose(Survey(), "Points")
                 ' Showing and hiding the form first leaves it in a used state. The tool must
                 ' still open it enabled, and the value is read inside the handler while the form
                 ' is on screen.
                 m_clsSurvey.ActiveForm.Show()
                 m_clsSurvey.ActiveForm.Hide()
                 Dim enabled As Boolean
                 Dim seen = Answering(Sub() ClickTool(FentaNor.My.ThisAddIn.IDs.toolCollectData, Pixel(10.73, 59.9)),
                           Sub(f)
                               enabled = f.Enabled
                               f.DialogResult = DialogResult.Cancel
                           End Sub)
                 Assert.Equal({"Points"}, seen)
                 Assert.True(enabled)
             End Sub)
    End Sub

    <Fact>
    Public Sub TheEditToolMissesAShapeWhenOnlyItsBoxIsClicked()
        OnUi(Sub()
                 App()
                 Choose(Survey(), "Zones")
                 Dim triangle As IPointCollection = New ESRI.ArcGIS.Geometry.Polygon With {.SpatialReference = FentaNor.My.ArcMap.Document.FocusMap.SpatialReference}
                 ' The triangle's box spans 10.78–10.79 by 59.93–59.94, and its slanted side runs
                 ' along y = 59.93 + (x − 10.78).
                 For Each c In {(10.78, 59.93), (10.79, 59.93), (10.79, 59.94)}
                     Dim p As IPoint = New ESRI.ArcGIS.Geometry.Point
                     p.PutCoords(c.Item1, c.Item2)
                     triangle.AddPoint(p)
                 Next
                 ' Adding the shape directly opens the Zones form, and OK stores the triangle.
                 Assert.Equal({"Zones"}, Answering(Sub() Feature_AddNew(CType(triangle, IGeometry)), Sub(f) f.DialogResult = DialogResult.OK))
                 Dim edit = FentaNor.My.ThisAddIn.IDs.toolEditData
                 ' At (10.782, 59.938) the slanted side lies at 59.932, so the point is inside the
                 ' box but above the triangle. No window opens, and Answering returns nothing.
                 Assert.Empty(Answering(Sub() ClickTool(edit, Pixel(10.782, 59.938))))
                 ' At (10.788, 59.932) the slanted side lies at 59.938, so the point is inside the
                 ' triangle and the form opens.
                 Assert.Equal({"Zones"}, Answering(Sub() ClickTool(edit, Pixel(10.788, 59.932)), Sub(f) f.DialogResult = DialogResult.Cancel))
             End Sub)
    End Sub

    <Fact>
    Public Sub AnEmptyShapeIsRefused()
        OnUi(Sub()
                 App()
                 Choose(Survey(), "Points")
                 Dim count = Rows(Observations()).Count
                 ' A point built without coordinates is empty. It is refused with a message, and
                 ' no row is added.
                 Dim seen = Answering(Sub() Feature_AddNew(New ESRI.ArcGIS.Geometry.Point))
                 Assert.Contains("Invalid Shape.  Please check to make sure your GPS is connected.", seen.Single())
                 Assert.Equal(count, Rows(Observations()).Count)
             End Sub)
    End Sub

    <Fact>
    Public Sub AFormWithoutAFeatureClassIsRefused()
        OnUi(Sub()
                 App()
                 ' The form has no feature class path, and the survey is set as current directly
                 ' rather than through Choose, so no form is made active.
                 Dim survey As New clsSurvey
                 survey.Form_AddNew()
                 m_clsSurvey = survey
                 Dim shape As IPoint = New ESRI.ArcGIS.Geometry.Point
                 shape.PutCoords(10.73, 59.94)
                 shape.SpatialReference = FentaNor.My.ArcMap.Document.FocusMap.SpatialReference
                 Dim seen = Answering(Sub() Feature_AddNew(shape))
                 Assert.Contains("No Feature Class Specified for this Form", seen.Single())
             End Sub)
    End Sub

    <Fact>
    Public Sub TheEditToolStoresChangesAndDeletesAfterAsking()
        OnUi(Sub()
                 App()
                 Choose(Survey(), "Points")
                 Dim edit = FentaNor.My.ThisAddIn.IDs.toolEditData
                 ' This point hits the seeded observation with ID 2, whose Habitat is "W". The
                 ' edit form shows its Delete button, and OK stores the changed Notes.
                 Answering(Sub() ClickTool(edit, Pixel(10.745, 59.905)),
                           Sub(f)
                               Assert.True(CType(f, clsForm).Delete.Visible)
                               Assert.Equal("W", f.Controls.OfType(Of clsCombobox).Single().SelectedValue)
                               f.Controls.OfType(Of clsTextbox).Single().Text = "edited"
                               f.DialogResult = DialogResult.OK
                           End Sub)
                 Dim row = Rows(Observations()).Single(Function(r) CInt(r.Value(r.Fields.FindField("ID"))) = 2)
                 Assert.Equal("edited", row.Value(row.Fields.FindField("Notes")))

                 ' Abort from the form asks for deletion and opens a confirmation, which is
                 ' seen(1). Answering No keeps the row.
                 Dim seen = Answering(Sub() ClickTool(edit, Pixel(10.745, 59.905)),
                                      Sub(f) f.DialogResult = DialogResult.Abort,
                                      Sub(f) f.DialogResult = DialogResult.No)
                 Assert.Equal("Are you SURE you want to delete this feature?", seen(1))
                 Assert.Contains(Rows(Observations()), Function(r) CInt(r.Value(r.Fields.FindField("ID"))) = 2)
                 ' Answering Yes deletes the row, after which a click at the same spot finds
                 ' nothing and opens no window.
                 Answering(Sub() ClickTool(edit, Pixel(10.745, 59.905)),
                           Sub(f) f.DialogResult = DialogResult.Abort,
                           Sub(f) f.DialogResult = DialogResult.Yes)
                 Assert.DoesNotContain(Rows(Observations()), Function(r) CInt(r.Value(r.Fields.FindField("ID"))) = 2)
                 Assert.Empty(Answering(Sub() ClickTool(edit, Pixel(10.745, 59.905))))
             End Sub)
    End Sub
End Class
