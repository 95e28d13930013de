''' <summary>
''' Keeps the survey in the map document: saved into the document's stream, read back into a new
''' survey when the document opens. The log is trimmed when the extension starts.
''' </summary>
Public Class PersistExtension
    Inherits ESRI.ArcGIS.Desktop.AddIns.Extension

    Public Sub New()
    End Sub

    Protected Overrides Sub OnStartup()
        File_CleanLog()
    End Sub

    Protected Overrides Sub OnSave(ByVal outStrm As IO.Stream)
        Try
            If m_clsSurvey Is Nothing Then Exit Sub
            Dim aWriter As New IO.StreamWriter(outStrm)
            aWriter.Write(m_clsSurvey.XMLElement().ToString(SaveOptions.DisableFormatting))
            aWriter.Flush()
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodInfo.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Protected Overrides Sub OnLoad(ByVal inStrm As IO.Stream)
        Try
            Dim aText As String = New IO.StreamReader(inStrm).ReadToEnd()
            If aText = "" Then Exit Sub
            m_clsSurvey = New clsSurvey(XElement.Parse(aText))
            m_UpdateToolbarCombobox = True
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodInfo.GetCurrentMethod.Name, False)
        End Try
    End Sub

End Class
