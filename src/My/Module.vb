' Supplies the add-in's fixed identity strings, which are per-component IDs and descriptive
' metadata, along with an ArcMap module that reaches the host application through the hook kept by
' AddInStartupObject. Application looks up and caches that hook, and Document, ThisApplication,
' DockableWindowManager and Events are all derived from it by casting. Each of these therefore
' returns Nothing whenever Application does, and Document and Events also return Nothing when the
' document is not of the expected type.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem

Namespace My
Module ThisAddIn
    ''' <summary>
    ''' Each property returns a constant ID built from a common prefix, the add-in name and the
    ''' component name, for example the prefix, then FentaNor, then btnHelp.
    ''' </summary>
    Friend Class IDs
        Friend Shared ReadOnly Property PersistExtension() As String
            Get
                Return "MELDENIX_FentaNor_PersistExtension"
            End Get
        End Property
        Friend Shared ReadOnly Property btnBackupData() As String
            Get
                Return "MELDENIX_FentaNor_btnBackupData"
            End Get
        End Property
        Friend Shared ReadOnly Property btnSurveyEditor() As String
            Get
                Return "MELDENIX_FentaNor_btnSurveyEditor"
            End Get
        End Property
        Friend Shared ReadOnly Property btnCollectData() As String
            Get
                Return "MELDENIX_FentaNor_btnCollectData"
            End Get
        End Property
        ''' <summary>
        ''' This string differs from toolCollectData below, so code must use whichever ID matches
        ''' the component it means.
        ''' </summary>
        Friend Shared ReadOnly Property toolCollectData_old() As String
            Get
                Return "MELDENIX_FentaNor_toolCollectData_old"
            End Get
        End Property
        Friend Shared ReadOnly Property btnRealTimeProperties() As String
            Get
                Return "MELDENIX_FentaNor_btnRealTimeProperties"
            End Get
        End Property
        Friend Shared ReadOnly Property btnLockMap() As String
            Get
                Return "MELDENIX_FentaNor_btnLockMap"
            End Get
        End Property
        Friend Shared ReadOnly Property btnSurveyImport() As String
            Get
                Return "MELDENIX_FentaNor_btnSurveyImport"
            End Get
        End Property
        Friend Shared ReadOnly Property btnSurveyExport() As String
            Get
                Return "MELDENIX_FentaNor_btnSurveyExport"
            End Get
        End Property
        Friend Shared ReadOnly Property cboActiveSurvey() As String
            Get
                Return "MELDENIX_FentaNor_cboActiveSurvey"
            End Get
        End Property
        Friend Shared ReadOnly Property toolEditData() As String
            Get
                Return "MELDENIX_FentaNor_toolEditData"
            End Get
        End Property
        Friend Shared ReadOnly Property toolCollectData() As String
            Get
                Return "MELDENIX_FentaNor_toolCollectData"
            End Get
        End Property
        Friend Shared ReadOnly Property btnAbout() As String
            Get
                Return "MELDENIX_FentaNor_btnAbout"
            End Get
        End Property
        Friend Shared ReadOnly Property btnHelp() As String
            Get
                Return "MELDENIX_FentaNor_btnHelp"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This value matches the middle segment of every ID in the IDs class.
    ''' </summary>
    Friend ReadOnly Property Name() As String
        Get
            Return "FentaNor"
        End Get
    End Property
    Friend ReadOnly Property AddInID() As String
        Get
            ' The GUID is returned as a braced string, not as a Guid value.
            Return "{1ff843f1-3c1c-4701-96e5-fe74bd7a88e4}"
        End Get
    End Property
    Friend ReadOnly Property Company() As String
        Get
            Return "Example Agency"
        End Get
    End Property
    Friend ReadOnly Property Version() As String
        Get
            Return "2.30"
        End Get
    End Property
    Friend ReadOnly Property Description() As String
        Get
            ' The text begins and ends with a line feed and padding spaces, so a caller that
            ' displays it may need to trim it.
            Return vbLf & "    This toolbar allows users to create and execute custom surveys. " & vbLf & "  "
        End Get
    End Property
    Friend ReadOnly Property Author() As String
        Get
            Return "Alex Sample"
        End Get
    End Property
    ''' <summary>
    ''' The name is bracketed because Date is a Visual Basic keyword.
    ''' </summary>
    Friend ReadOnly Property [Date]() As String
        Get
            Return "7/6/2015"
        End Get
    End Property

End Module
Module ArcMap
  ''' <summary>
  ''' The reference is cached only once it is found, so a Nothing result is looked up again on the
  ''' next access.
  ''' </summary>
  Private s_app As IApplication
  Private s_docEvent As IDocumentEvents_Event

  Public ReadOnly Property Application() As IApplication
    Get
      If s_app Is Nothing Then
        ' Asks for the hook that implements IMxApplication and casts it to IApplication; the
        ' result is Nothing when no such hook was registered.
        s_app = TryCast(Internal.AddInStartupObject.GetHook(Of IMxApplication)(), IApplication)
      End If
      Return s_app
    End Get
  End Property

  Public ReadOnly Property Document() As IMxDocument
    Get
      If (Not Application Is Nothing) Then
        ' TryCast yields Nothing rather than throwing if the current document is not an
        ' IMxDocument.
        Return TryCast(Application.Document, IMxDocument)
      Else
        Return Nothing
      End If
    End Get
  End Property

  Public ReadOnly Property ThisApplication() As IMxApplication
    Get
      Return TryCast(Application, IMxApplication)
    End Get
  End Property

  Public ReadOnly Property DockableWindowManager() As IDockableWindowManager
    Get
      ' DockableWindowManager is the same application object viewed through another interface, so
      ' it is Nothing if that object does not implement it.
      Return TryCast(Application, IDockableWindowManager)
    End Get
  End Property

  Public ReadOnly Property Events() As IDocumentEvents_Event
    Get
      ' The document is re-read on every access, so the result follows whichever document is
      ' current, and the field is overwritten each time.
      s_docEvent = TryCast(Document, IDocumentEvents_Event)
      Return s_docEvent
    End Get
  End Property

End Module
End Namespace
