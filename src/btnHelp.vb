''' <summary>
''' Opens the user guide PDF with whatever program the shell associates with it. It tries the d:
''' drive path before the c: one and, if neither file exists, shows both paths in a message.
''' AddIn_Directory_Get turns the running assembly's CodeBase URI into a local folder, unescaping
''' sequences such as %20 into spaces. On failure it reports the error and returns the path built so
''' far, which may be empty.
''' </summary>
Public Class btnHelp
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button

    Public Sub New()
    End Sub

    Protected Overrides Sub OnClick()
        Try
            Dim sPath As String = "d:\FentaNor\FentaNor_UserGuide.pdf"
            Dim sPath2 As String = "c:\FentaNor\FentaNor_UserGuide.pdf"

            If System.IO.File.Exists(sPath) Then
                System.Diagnostics.Process.Start(sPath)
            ElseIf System.IO.File.Exists(sPath2) Then
                System.Diagnostics.Process.Start(sPath2)
            Else
                MessageBox.Show("No help file found at " & vbNewLine & vbTab & sPath & vbNewLine & vbTab & sPath2)
            End If

        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodInfo.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Public Function AddIn_Directory_Get() As String
        Dim tempPath As String = ""
        Try

            Dim uriString = System.Reflection.Assembly.GetExecutingAssembly().CodeBase
            Dim uriBuilder = New UriBuilder(uriString)
            tempPath = Uri.UnescapeDataString(uriBuilder.Path)

            Return System.IO.Path.GetDirectoryName(tempPath)

        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodInfo.GetCurrentMethod.Name, False)
            Return tempPath
        End Try

    End Function

    Protected Overrides Sub OnUpdate()

    End Sub

End Class
