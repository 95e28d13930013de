' Stands in for ArcMap's start: the application with its map document, the extensions of the
' stand-in library, and the add-in that the manifest beside it names.
Imports System.Reflection
Imports AI = ESRI.ArcGIS.Desktop.AddIns

Public NotInheritable Class Host
    <STAThread>
    Public Shared Sub Main(args As String())
        Dim app = Load(If(args.Length > 0, args(0), "Untitled.mxd"))
        Application.Run(app.Window)
    End Sub

    ' Builds the application, document, window and add-in without running a message loop.
    Public Shared Function Load(documentPath As String) As HostApplication
        Dim app As New HostApplication(Path.GetFullPath(documentPath))
        ' Unlike ArcMap, which loads the extensions registered in its component categories, this
        ' creates one instance of every concrete IExtension class in the library that defines
        ' IExtension.
        For Each t In GetType(IExtension).Assembly.GetTypes()
            If t.IsClass AndAlso Not t.IsAbstract AndAlso GetType(IExtension).IsAssignableFrom(t) Then app.Extensions.Add(CType(Activator.CreateInstance(t), IExtension))
        Next
        Gps.Start(app)
        LoadAddIn(app, Path.GetDirectoryName(GetType(Host).Assembly.Location))
        app.UpdateItems()
        Return app
    End Function

    Private Shared Sub LoadAddIn(app As HostApplication, folder As String)
        Dim manifest = Path.Combine(folder, "Config.esriaddinx")
        If Not File.Exists(manifest) Then
            Console.Error.WriteLine("ArcMap: no add-in manifest at " & manifest)
            Return
        End If
        Dim root = XElement.Load(manifest), ns = root.Name.Namespace
        Dim addIn = root.Element(ns + "AddIn"), arcMap = addIn.Element(ns + "ArcMap")
        Dim asm = Assembly.LoadFrom(Path.Combine(folder, CStr(addIn.Attribute("library"))))
        Dim prefix = CStr(addIn.Attribute("namespace"))

        Dim startup = asm.GetTypes().FirstOrDefault(Function(t) t.IsDefined(GetType(AI.StartupObjectAttribute), False))
        If startup IsNot Nothing Then
            app.StartupObject = CType(Activator.CreateInstance(startup), AI.AddInEntryPoint)
            app.StartupObject.HostInitialize(app)
        End If

        For Each e In arcMap.Elements(ns + "Extensions").Elements()
            Dim ext = TryCast(Create(asm, prefix, e), AI.Extension), id = CStr(e.Attribute("id"))
            If ext Is Nothing OrElse CStr(e.Attribute("autoLoad")) = "false" Then Continue For
            app.AddInExtensions(id) = ext
            ext.HostStartup()
            Dim data As Byte() = Nothing
            If app.Document.Streams.TryGetValue(id, data) Then ext.HostLoad(New MemoryStream(data))
        Next

        For Each e In arcMap.Elements(ns + "Commands").Elements()
            Dim command = Create(asm, prefix, e), id = CStr(e.Attribute("id")), picture = CStr(e.Attribute("image"))
            picture = If(picture Is Nothing, Nothing, Path.Combine(folder, picture.Replace("\"c, "/"c)))
            AI.AddIn.HostCreated(id, command)
            If command IsNot Nothing Then app.Commands(id) = New HostItem(app, id, command, CStr(e.Attribute("caption")), CStr(e.Attribute("tip")), If(File.Exists(picture), Image.FromFile(picture), Nothing))
        Next

        For Each e In arcMap.Elements(ns + "Toolbars").Elements()
            Dim bar As New HostToolbar(app, CStr(e.Attribute("id")), CStr(e.Attribute("caption")))
            For Each i In e.Element(ns + "Items").Elements()
                Dim item As HostItem = Nothing
                If app.Commands.TryGetValue(CStr(i.Attribute("refID")), item) Then bar.Insert(If(item.Bar Is Nothing, item, item.Copy()), -1)
            Next
            app.Toolbars.Add(bar)
            app.Window.AddToolbar(bar.Strip)
        Next
    End Sub

    ' The instance of the class an element names, or Nothing with a line on stderr.
    Private Shared Function Create(asm As Assembly, prefix As String, e As XElement) As Object
        Dim name = CStr(e.Attribute("class"))
        Dim t = If(asm.GetType(prefix & "." & name), asm.GetType(name))
        Try
            If t IsNot Nothing Then Return Activator.CreateInstance(t)
            Console.Error.WriteLine("ArcMap: class " & name & " not found; " & CStr(e.Attribute("id")) & " skipped")
        Catch ex As Exception
            Console.Error.WriteLine("ArcMap: " & name & " not created: " & ex.GetBaseException().Message)
        End Try
        Return Nothing
    End Function
End Class
