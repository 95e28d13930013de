' Collecting at the GPS position, locking the map, the real-time properties,
' the pan window and the position log.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display

Public Class GpsTests
    ''' <summary>
    ''' Reads the screen rectangle the cursor is currently confined to, so the lock test can compare
    ''' it with the map window.
    ''' </summary>
    Private Declare Function GetClipCursor Lib "user32" (ByRef lpRect As RECT) As Integer

    ''' <summary>
    ''' Builds a one-form survey on the observations class, then rebuilds it from its own XML so the
    ''' test gets a survey made the way a loaded one is. If realTime is given, it replaces the
    ''' generated realTime element before that rebuild, which lets a test set the log path or
    ''' auto-start. This relies on XMLElement() always emitting a realTime child, since ReplaceWith
    ''' is called on it directly.
    ''' </summary>
    Private Shared Function PointSurvey(Optional realTime As XElement = Nothing) As clsSurvey
        Dim survey As New clsSurvey
        Dim form = survey.Form_AddNew()
        form.Text = "Points"
        form.FeatureClassPath = "survey.gdb\observations"
        form.RelativePath = True
        Dim element = survey.XMLElement()
        If realTime IsNot Nothing Then element.Element("realTime").ReplaceWith(realTime)
        Return New clsSurvey(element)
    End Function

    ''' <summary>
    ''' Finds the graphics group that holds the pan window and returns its first element.
    ''' </summary>
    Private Shared Function PanWindow() As IElement
        Dim container = FentaNor.My.ArcMap.Document.FocusMap.BasicGraphicsLayer.FindLayer("FentaNor Pan Window")
        ' Reset rewinds the enumeration, so every call returns the first element and not the one
        ' after the previous call's.
        container.Reset()
        Return container.Next()
    End Function

    ''' <summary>
    ''' The focus map seen as an active view, so tests can read and set its extent.
    ''' </summary>
    Private Shared ReadOnly Property View As IActiveView
        Get
            Return CType(FentaNor.My.ArcMap.Document.FocusMap, IActiveView)
        End Get
    End Property

    <Fact>
    Public Sub CollectingAtTheGpsStoresThePositionOrSaysThereIsNone()
        OnUi(Sub()
                 App()
                 ' The command is cast to an add-in Button so HostClick can stand in for a user's
                 ' click.
                 Dim collect = CType(App().Commands(FentaNor.My.ThisAddIn.IDs.btnCollectData).Command, ESRI.ArcGIS.Desktop.AddIns.Button)
                 Choose(PointSurvey(), "Points")
                 Dim observations = FeatureClass_GetFromPath("survey.gdb\observations", True)
                 Dim count = Rows(observations).Count
                 ' Right after the survey is made current, no position has reached it yet, so the
                 ' click yields one message box, which Answering closes with OK.
                 Dim seen = Answering(AddressOf collect.HostClick)
                 Assert.Contains("Unable to find a valid GPS coordinate.  Check your GPS connections.", seen.Single())

                 ' Lets the replayed position (10.735, 59.92, written when the host was loaded)
                 ' arrive.
                 Pump(2200)
                 ' The Points form now opens modally, and answering it with OK stores a new
                 ' feature.
                 seen = Answering(AddressOf collect.HostClick, Sub(f) f.DialogResult = DialogResult.OK)
                 Assert.Equal({"Points"}, seen)
                 Dim added = Rows(observations).Last()
                 Assert.Equal(count + 1, Rows(observations).Count)
                 ' The stored coordinates must equal the replayed position to six decimal places.
                 Assert.Equal(10.735, CDbl(added.Value(added.Fields.FindField("X_PROJ"))), 6)
                 Assert.Equal(59.92, CDbl(added.Value(added.Fields.FindField("Y_PROJ"))), 6)
             End Sub)
    End Sub

    <Fact>
    Public Sub ThePanWindowFollowsTheExtentAndAPositionOutsideItPans()
        OnUi(Sub()
                 App()
                 ' Making the survey current directly, without the toolbar, is enough for its
                 ' real-time object to drive the pan window.
                 m_clsSurvey = PointSurvey()
                 Pump(1200)
                 Dim realTime = m_clsSurvey.RealTime
                 Dim home = View.Extent
                 Dim inside As New ESRI.ArcGIS.Carto.esriGpsPositionInfo With {.longitude = 10.735, .latitude = 59.92}
                 realTime.PanWindow_RefreshDisplay(inside)
                 ' The pan zone is the extent shrunk about its centre to the default 90 percent.
                 ' For an extent 10 units wide, the zone is 9 wide and its XMin lies 0.5 inside.
                 Dim zone = home.Envelope
                 zone.Expand(0.9, 0.9, True)
                 Assert.Equal(zone.XMin, PanWindow().Geometry.Envelope.XMin, 6)
                 Assert.Equal(zone.YMax, PanWindow().Geometry.Envelope.YMax, 6)

                 ' This position lies outside the zone, so the view must recentre on it and keep
                 ' its width, which means the same scale.
                 Dim outside As New ESRI.ArcGIS.Carto.esriGpsPositionInfo With {.longitude = 10.9, .latitude = 60.0}
                 realTime.PanWindow_RefreshDisplay(outside)
                 Dim moved = View.Extent
                 Assert.Equal(10.9, (moved.XMin + moved.XMax) / 2, 6)
                 Assert.Equal(60.0, (moved.YMin + moved.YMax) / 2, 6)
                 Assert.Equal(home.Width, moved.Width, 3)
                 ' A second refresh draws the window for the moved extent. Its XMin sits at (1 -
                 ' 0.9) / 2 = 5 percent of the width inside the view.
                 realTime.PanWindow_RefreshDisplay(outside)
                 Assert.Equal(moved.XMin + moved.Width * 0.05, PanWindow().Geometry.Envelope.XMin, 6)
                 ' The host is shared by all tests, so the original extent is restored.
                 View.Extent = home
             End Sub)
    End Sub

    <Fact>
    Public Sub TheLogIsADatedCopyAddedToTheMapAndFilled()
        OnUi(Sub()
                 App()
                 Dim observations = FeatureClass_GetFromPath("survey.gdb\observations", True)
                 Dim today = Format(DateTime.Now, "yyyyMMdd")
                 ' The three names cover an undated name, a name with an old date and a name
                 ' already dated today. In all three cases the log must end up at the base name
                 ' followed by today's date.
                 Dim logs = {"track", "walk20240101", "hike" & today}
                 Dim expected = {"track" & today, "walk" & today, "hike" & today}
                 For i = 0 To 2
                     ' The log's target class must exist first, so the observations class is
                     ' copied under the given name.
                     FeatureClass_Copy(observations, "", logs(i))
                     ' The literal sets the log path and auto-start, so building the survey starts
                     ' logging with no button press.
                     Dim survey = PointSurvey(<realTime><logFilePath>survey.gdb\<%= logs(i) %></logFilePath><autoStartLog>True</autoStartLog></realTime>)
                     Pump(2200)
                     Dim log = FeatureClass_GetFromPath("survey.gdb\" & expected(i), True)
                     Assert.NotNull(log)
                     Assert.True(Layer_Exists(expected(i)))
                     Assert.NotEmpty(Rows(log))
                     ' Disposing the survey stops its logging before the next case begins.
                     survey.Dispose()
                 Next
                 ' The undated copy stays empty, which shows the positions went only into the
                 ' dated class.
                 Assert.Empty(Rows(FeatureClass_GetFromPath("survey.gdb\track", True)))
             End Sub)
    End Sub

    <Fact>
    Public Sub RealTimePropertiesAreStoredOnOkAndKeptOnCancel()
        OnUi(Sub()
                 App()
                 Dim properties = CType(App().Commands(FentaNor.My.ThisAddIn.IDs.btnRealTimeProperties).Command, ESRI.ArcGIS.Desktop.AddIns.Button)
                 m_clsSurvey = PointSurvey()
                 Pump(2200)
                 ' Changes every field the test checks, then closes the dialog with the given
                 ' result.
                 Dim choose = Sub(f As Form, result As DialogResult)
                                  Dim dialog = CType(f, frmRealTimeProperties)
                                  dialog.cboSize.Text = "70"
                                  dialog.cboWidth.Text = "5"
                                  dialog.cbxAutoStartLog.Checked = False
                                  dialog.Pen.Color = Drawing.Color.Blue
                                  f.DialogResult = result
                              End Sub
                 Answering(AddressOf properties.HostClick, Sub(f) choose(f, DialogResult.Cancel))
                 ' After Cancel, every value must still be the default.
                 Assert.Equal({"90", "2", "-4144960", "True"}, {m_clsSurvey.RealTime.PanZonePct, m_clsSurvey.RealTime.PanZoneWidth, m_clsSurvey.RealTime.PanZoneColor, m_clsSurvey.RealTime.AutoStartLog})

                 Answering(AddressOf properties.HostClick, Sub(f) choose(f, DialogResult.OK))
                 ' OK stores each value as text, with the colour as its ARGB integer.
                 Assert.Equal({"70", "5", Drawing.Color.Blue.ToArgb.ToString, "False"}, {m_clsSurvey.RealTime.PanZonePct, m_clsSurvey.RealTime.PanZoneWidth, m_clsSurvey.RealTime.PanZoneColor, m_clsSurvey.RealTime.AutoStartLog})
                 Dim outline = CType(CType(PanWindow(), IFillShapeElement).Symbol, ISimpleFillSymbol).Outline
                 ' The pan window's outline is redrawn at once with the new width.
                 Assert.Equal(5.0, outline.Width)
                 Dim zone = View.Extent
                 ' The zone now follows the new 70 percent size.
                 zone.Expand(0.7, 0.7, True)
                 Assert.Equal(zone.XMin, PanWindow().Geometry.Envelope.XMin, 6)
             End Sub)
    End Sub

    <Fact>
    Public Sub LockingTheMapMakesTheCollectToolCurrentUnlessCancelled()
        OnUi(Sub()
                 Dim lock = CType(App().Commands(FentaNor.My.ThisAddIn.IDs.btnLockMap).Command, ESRI.ArcGIS.Desktop.AddIns.Button)
                 ' Clearing the tool first makes it visible whether Cancel left the tool
                 ' unchanged.
                 App().CurrentTool = Nothing
                 Try
                     ' The button asks for confirmation. With Cancel, both the current tool and
                     ' the lock flag must stay unchanged.
                     Dim seen = Answering(AddressOf lock.HostClick, Sub(f) f.DialogResult = DialogResult.Cancel)
                     Assert.StartsWith("Lock Cursor to Map", seen.Single())
                     Assert.Null(App().CurrentTool)
                     Assert.False(LockTheWindow)
                     Answering(AddressOf lock.HostClick, Sub(f) f.DialogResult = DialogResult.OK)
                     Assert.Same(App().Commands(FentaNor.My.ThisAddIn.IDs.toolCollectData), App().CurrentTool)

                     ' A refresh of the locked map clips the cursor to the map window.
                     ActiveView_Refreshed()
                     Dim clip As RECT
                     GetClipCursor(clip)
                     ' The clip must match the active window's screen rectangle, allowing one
                     ' pixel on each side.
                     Dim window = Document_GetActiveScreenCordinates()
                     Assert.InRange(clip.Left, window.Left - 1, window.Left + 1)
                     Assert.InRange(clip.Top, window.Top - 1, window.Top + 1)
                     Assert.InRange(clip.Right, window.Right - 1, window.Right + 1)
                     Assert.InRange(clip.Bottom, window.Bottom - 1, window.Bottom + 1)
                 Finally
                     ' Runs even when an assertion fails, so the cursor is not left confined for
                     ' later tests.
                     LockTheWindow = False
                     Window_UnLock()
                     App().CurrentTool = Nothing
                 End Try
             End Sub)
    End Sub
End Class
