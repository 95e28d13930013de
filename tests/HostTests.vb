' The add-in starts in the host, its toolbar runs commands, About, Help, the log.
Public Class HostTests

    <Fact>
    Public Sub StartupObjectInitialisesInTheHost()
        OnUi(Sub()
                 Dim host = App()
                 ' The add-in must see the very host object that loaded it, not a copy.
                 Assert.Same(host, FentaNor.My.ArcMap.Application)
                 Assert.Same(host.Document, FentaNor.My.ArcMap.Document)
                 Assert.NotNull(Toolbar_Find())
             End Sub)
    End Sub

    <Fact>
    Public Sub ButtonExecuteRunsHelpThroughTheToolbar()
        OnUi(Sub()
                 App()
                 ' The sample copy has no help file, so running Help through the toolbar produces
                 ' exactly one message box.
                 Dim seen = Answering(Sub() Button_Execute(FentaNor.My.ThisAddIn.IDs.btnHelp))
                 Assert.Single(seen)
                 Assert.StartsWith("No help file found at ", seen(0))
             End Sub)
    End Sub

    <Fact>
    Public Sub AboutBoxShowsTheAddInDetails()
        OnUi(Sub()
                 Using about As New frmAbout
                     ' The details are searched in the label and description together, because a
                     ' detail may appear in either.
                     Dim text = about.lblDetails.Text & about.txtDescription.Text
                     For Each detail In {"FentaNor", "2.30", "Example Agency", "Alex Sample", "7/6/2015", "create and execute custom surveys"}
                         Assert.Contains(detail, text)
                     Next
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub ErrorCatchWritesTheLog()
        OnUi(Sub()
                 Dim log = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "/MELDENIX/FentaNor/FENTANOR_LOG.TXT"
                 ' A fresh GUID makes sure the matched line was written by this run and not by an
                 ' earlier one.
                 Dim marker = "marker " & Guid.NewGuid().ToString("N")
                 Error_Catch(New Exception(marker), "LogTest", True)
                 ' The caught entry holds the procedure name followed by a colon and two spaces.
                 Assert.Contains("LogTest:  ", File.ReadAllLines(log).Last(Function(l) l.Contains(marker)))
             End Sub)
    End Sub

    <Fact>
    Public Sub CleanLogKeepsTheLastSevenDays()
        OnUi(Sub()
                 Dim culture = Threading.Thread.CurrentThread.CurrentCulture
                 Try
                     ' A 12-hour clock puts the milliseconds after AM/PM; Swedish dates use hyphens.
                     For Each name In {culture.Name, "en-US", "sv-SE"}
                         Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(name)
                         Dim log = Path.GetTempFileName()
                         ' The dates are written in the current culture's default format. Entries
                         ' dated 10 days and 1 day ago fall on either side of the 7-day limit. A
                         ' line with no date must be dropped even when it follows a kept entry.
                         File.WriteAllLines(log, {DateTime.Now.AddDays(-10) & ".5 - old entry",
                                                  DateTime.Now.AddDays(-1) & ".5 - new entry",
                                                  "continuation without a date"})
                         File_CleanLog(7, log)
                         Dim lines = File.ReadAllLines(log)
                         ' The cleaned log begins with a fresh header line.
                         Assert.StartsWith("FentaNor LogFile Starting: ", lines(0))
                         Assert.Contains(lines, Function(l) l.EndsWith("new entry"))
                         Assert.DoesNotContain(lines, Function(l) l.EndsWith("old entry") OrElse l.StartsWith("continuation"))
                     Next
                 Finally
                     ' The culture is per thread, and every test shares this one thread, so it
                     ' must be restored.
                     Threading.Thread.CurrentThread.CurrentCulture = culture
                 End Try
             End Sub)
    End Sub
End Class
