' Keeps one shared instance of the add-in entry point, together with the list of hook objects the
' host passes to Initialize, so that other code can find a host object by type. The first
' Initialize call registers its instance and hook. Later calls only add their hook to that first
' instance's list. GetHook and GetThis read this shared state, and Shutdown clears it.
Option Strict Off
Option Explicit On
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcMapUI
Imports System.ComponentModel
Imports ESRI.ArcGIS.Desktop.AddIns

Namespace My.Internal
  <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), StartupObject()> _
  Public Class AddInStartupObject
    Inherits AddInEntryPoint

    Private m_addinHooks As List(Of Object)
    ''' <summary>
    ''' Holds the first instance to initialize; it is shared so that GetHook and GetThis can reach
    ''' the hook list without an instance.
    ''' </summary>
    Private Shared _sAddInHostManager As AddInStartupObject = Nothing

    Public Sub New()
    End Sub

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Protected Overrides Function Initialize(ByVal hook As Object) As Boolean
        ' Returns True only when no instance is registered yet; a later call returns False but
        ' still records a new hook on the registered instance.
        Initialize = (_sAddInHostManager Is Nothing)

        If Initialize Then
            _sAddInHostManager = Me
            m_addinHooks = New List(Of Object)
            m_addinHooks.Add(hook)
        ElseIf Not _sAddInHostManager.m_addinHooks.Contains(hook) Then
            _sAddInHostManager.m_addinHooks.Add(hook)
        End If

    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Protected Overrides Sub Shutdown()
        ' Once this runs, GetHook and GetThis return Nothing until another Initialize call
        ' registers an instance.
        _sAddInHostManager = Nothing
        m_addinHooks = Nothing
    End Sub

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Friend Shared Function GetHook(Of T As Class)() As T
        If Not _sAddInHostManager Is Nothing Then
            For Each [Object] As Object In _sAddInHostManager.m_addinHooks
                If TypeOf [Object] Is T Then
                    Return CType([Object], T)
                End If
            Next
        End If

        Return Nothing
    End Function

    Public Shared Function GetThis() As AddInStartupObject
        Return _sAddInHostManager
    End Function

  End Class
End Namespace
