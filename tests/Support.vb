' Test support: every test body runs on one thread, where the host and the add-in's forms live;
' the host is loaded once on a copy of the sample; modal dialogs are answered and recorded.
Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading

Public Module Support
    Private ReadOnly s_Work As New BlockingCollection(Of Action)
    Private s_Thread As Thread
    Private s_App As HostApplication

    ''' <summary>The folder of the loaded map document, a copy of sample/.</summary>
    Public Property Folder As String

    ''' <summary>Runs body on the test thread and rethrows what it throws.</summary>
    Public Sub OnUi(body As Action)
        If s_Thread Is Nothing Then
            s_Thread = New Thread(Sub()
                                      For Each w In s_Work.GetConsumingEnumerable()
                                          w()
                                      Next
                                  End Sub) With {.IsBackground = True}
            s_Thread.SetApartmentState(ApartmentState.STA)
            s_Thread.Start()
        End If
        Dim failure As System.Runtime.ExceptionServices.ExceptionDispatchInfo = Nothing
        Using done As New ManualResetEventSlim
            s_Work.Add(Sub()
                           Try
                               body()
                           Catch ex As Exception
                               failure = System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex)
                           End Try
                           done.Set()
                       End Sub)
            done.Wait()
        End Using
        failure?.Throw()
    End Sub

    ''' <summary>The host with the add-in, loaded once on a fresh copy of sample/.</summary>
    Public Function App() As HostApplication
        If s_App Is Nothing Then
            Dim root = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(Support).Assembly.Location), ".."))
            Folder = Path.Combine(Path.GetTempPath(), "fentanor-" & Guid.NewGuid().ToString("N"))
            CopyFolder(Path.Combine(root, "sample"), Folder)
            ' The GPS replays one position in the middle of the sample's view for ten minutes.
            Dim track = Path.Combine(Folder, "track.txt")
            File.WriteAllLines(track, Enumerable.Repeat("10.735 59.92", 600))
            Environment.SetEnvironmentVariable("GPS_REPLAY", track)
            s_App = Host.Load(Path.Combine(Folder, "survey.mxd"))
            s_App.Window.Show()
            Pump(300)
        End If
        Return s_App
    End Function

    Public Sub CopyFolder(source As String, target As String)
        Directory.CreateDirectory(target)
        For Each f In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)), True)
        Next
        For Each d In Directory.GetDirectories(source)
            CopyFolder(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>
    ''' Runs action; each modal dialog it opens is answered by the next of answers (a message box
    ''' with no answer left gets OK). Returns the text of every dialog seen: a message box's message,
    ''' another form's caption.
    ''' </summary>
    Public Function Answering(action As Action, ParamArray answers As Action(Of Form)()) As List(Of String)
        Dim seen As New List(Of String)
        Dim handled As New HashSet(Of Form)
        Dim next_ As Integer = 0
        Using timer As New System.Windows.Forms.Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                           If Not f.Visible OrElse Not f.Modal OrElse handled.Contains(f) Then Continue For
                                           handled.Add(f)
                                           Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f)
                                           seen.Add(If(text, f.Text))
                                           If next_ < answers.Length Then
                                               next_ += 1
                                               answers(next_ - 1)(f)
                                           Else
                                               f.DialogResult = DialogResult.OK
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return seen
    End Function

    ''' <summary>Pumps the message loop for the given time.</summary>
    Public Sub Pump(milliseconds As Integer)
        Dim until = DateTime.Now.AddMilliseconds(milliseconds)
        Do While DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Makes the survey current and chooses formName in the toolbar's combo box, as a user does.
    ''' </summary>
    Public Sub Choose(survey As clsSurvey, formName As String)
        m_clsSurvey = survey
        m_UpdateToolbarCombobox = True
        Dim combo = CType(App().Commands(FentaNor.My.ThisAddIn.IDs.cboActiveSurvey).Command, cboActiveSurvey)
        combo.HostUpdate()
        combo.HostSelChange(combo.Items.First(Function(i) i.Caption = formName).Cookie)
    End Sub

    ''' <summary>The map view's pixel of a map location.</summary>
    Public Function Pixel(x As Double, y As Double) As Drawing.Point
        Dim p As IPoint = New ESRI.ArcGIS.Geometry.Point
        p.PutCoords(x, y)
        Dim px, py As Integer
        CType(FentaNor.My.ArcMap.Document.FocusMap, ESRI.ArcGIS.Carto.IActiveView).ScreenDisplay.DisplayTransformation.FromMapPoint(p, px, py)
        Return New Drawing.Point(px, py)
    End Function

    ''' <summary>Presses the mouse on the map view with the tool of the given id.</summary>
    Public Sub ClickTool(toolId As String, at As Drawing.Point)
        CType(App().Commands(toolId).Command, ESRI.ArcGIS.Desktop.AddIns.Tool).HostMouseDown(New ESRI.ArcGIS.Desktop.AddIns.Tool.MouseEventArgs(MouseButtons.Left, at.X, at.Y, 0))
    End Sub

    ''' <summary>Raises a protected event method of a control, as the window system would.</summary>
    Public Sub Raise(control As Control, method As String, args As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {args})
    End Sub

    Public Function Rows(featureClass As IFeatureClass) As List(Of IFeature)
        Dim result As New List(Of IFeature)
        Dim cursor = featureClass.Search(Nothing, False)
        Dim f = cursor.NextFeature()
        Do Until f Is Nothing
            result.Add(f)
            f = cursor.NextFeature()
        Loop
        Return result
    End Function
End Module
