' Shared helpers for an ArcMap add-in that records survey observations as features. They cover
' layer and feature class lookup, edit sessions, toolbar buttons, a temporary highlight layer,
' logging and cursor confinement. Most routines act on m_clsSurvey.ActiveForm and the focus map,
' and send failures to Error_Catch, which shows the error and appends it to a log that
' File_CleanLog trims by age. A new feature goes through Feature_AddNew, which creates the row,
' fills generated and spatial-join fields, loads defaults and then feature values into the form,
' and finally stores or deletes the feature after Feature_PopulateAttributes writes the controls
' back; the voice-recording path ends in Feature_StopRecordingAndSave instead. Workspace_Set must
' run before Workspace_SetEditable, and Window_Lock and Window_UnLock set and release the cursor
' clip that Feature_AddNew suspends around its modal dialog.
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Xml.Linq

Module modArcMapCode
    Public m_UpdatedStatusBar As Boolean = False
    ''' <summary>
    ''' The survey whose ActiveForm nearly every routine here reads. Survey_Import creates it when
    ''' absent; the feature, layer and form routines that run while it is Nothing fail, and the
    ''' error is logged.
    ''' </summary>
    Public m_clsSurvey As clsSurvey = Nothing
    ''' <summary>
    ''' Created on first import; Survey_Import reloads its forms only while it is visible.
    ''' </summary>
    Public m_frmSurveyEditor As frmSurveyEditor = Nothing
    ''' <summary>
    ''' Raised by Survey_Import after a survey has been parsed, and lowered again by
    ''' Button_SetImage.
    ''' </summary>
    Public m_UpdateToolbarCombobox As Boolean = False
    ''' <summary>
    ''' Workspace cached by Workspace_Set from the active form's feature class.
    ''' Workspace_SetEditable starts and stops edit sessions on it, so Workspace_Set must run first.
    ''' </summary>
    Public m_WorkspaceEdit As ESRI.ArcGIS.Geodatabase.IWorkspaceEdit = Nothing
    ''' <summary>
    ''' Feature_AddNew compares this with 0, together with the active form having a recorder, to
    ''' choose the non-modal voice-recording path over the modal dialog.
    ''' </summary>
    Public m_ShapeDimension As Integer = 0
    ''' <summary>
    ''' Set by Window_Lock. LockWindow clips the cursor to the map area while it is True and to the
    ''' whole desktop while it is False.
    ''' </summary>
    Public LockTheWindow As Boolean = False

    ''' <summary>
    ''' Layout of the Win32 RECT: four 32-bit integers in screen pixels in the order Left, Top,
    ''' Right, Bottom, which the marshalled calls below depend on.
    ''' </summary>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure
    ''' <summary>
    ''' Confines the mouse cursor to the given screen rectangle; LockWindow passes either the map
    ''' area or the full desktop bounds.
    ''' </summary>
    Public Declare Function ClipCursor Lib "user32" (ByRef lpRect As RECT) As Integer
    Public Declare Function GetDesktopWindow Lib "user32" () As Long
    ''' <summary>
    ''' Fills the rectangle with a window's bounds in screen coordinates. It is used for the desktop
    ''' in LockWindow and for the map display in Document_GetActiveScreenCordinates.
    ''' </summary>
    Public Declare Function GetWindowRect Lib "user32" (ByVal hWnd As Long, ByRef lpRect As RECT) As Integer

#Region "Common Code"
    ''' <summary>
    ''' Reports an exception in a message box titled with the caller's method name, which isQuiet
    ''' suppresses, and then appends the same text to the log through File_WriteToLog. Any failure
    ''' while reporting is swallowed, so error handling never raises a further exception to its
    ''' caller.
    ''' </summary>
    Public Sub Error_Catch(ByVal ex As Exception, ByVal mName As String, Optional isQuiet As Boolean = False)
        Try
            'Display the error
            If Not isQuiet Then MessageBox.Show(ex.Source & " - " & ex.Message, mName)

            'Write to the logfile
            File_WriteToLog(mName & ":  " & ex.Source & " - " & ex.Message)

        Catch ex1 As Exception
            'It is real bad if we get here!
        End Try
    End Sub
    ''' <summary>
    ''' Appends one line to FENTANOR_LOG.TXT in the roaming application data folder, or in the temp
    ''' folder when that folder cannot be created. Timestamped lines have the form
    ''' "&lt;Now&gt;.&lt;milliseconds&gt; - &lt;entry&gt;", which File_CleanLog parses back. A new
    ''' file starts with a header line.
    ''' </summary>
    Public Sub File_WriteToLog(ByVal stringEntry As String, _
                        Optional ByVal timeStamp As Boolean = True, _
                        Optional ByVal precedingNewLine As Boolean = False)
        Dim aPath As String
        Dim appFile As StreamWriter

        Try
            aPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\MELDENIX\FentaNor"

            ' When the folder cannot be created, the log goes to the user's temp folder instead.
            ' File_CleanLog looks there too when the primary log file is absent.
            If Not System.IO.Directory.Exists(aPath) Then
                Try
                    System.IO.Directory.CreateDirectory(aPath)
                Catch ex As Exception
                    aPath = IO.Path.GetTempPath
                End Try
            End If

            aPath = aPath + "\FENTANOR_LOG.TXT"

            ' A new file gets the header line before any entry. An existing file is only appended
            ' to, so entries pile up until File_CleanLog trims them.
            If File.Exists(aPath) = False Then
                appFile = File.CreateText(aPath)
                If precedingNewLine Then appFile.WriteLine("")
                appFile.WriteLine("FentaNor LogFile Starting: " & Now() + Environment.NewLine)
            Else
                appFile = File.AppendText(aPath)
                If precedingNewLine Then appFile.WriteLine("")
            End If
            If timeStamp Then
                ' A line holds the date and time as Now() formats them, a dot and the millisecond
                ' count, then " - " and the entry. File_CleanLog cuts at the first " - " and the
                ' last dot to recover the date.
                appFile.WriteLine(Now() & "." & DateTime.Now().Millisecond() & " - " & stringEntry)
            Else
                appFile.WriteLine(stringEntry)
            End If

            ' Closing flushes the line to disk. Each call opens and closes the file, so no handle
            ' stays open between entries.
            appFile.Close()
        Catch ex As Exception
            'We need to make sure that we do not get into a loop from an error in this procedure
            MessageBox.Show(ex.Source & " - " & ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites the log, keeping only timestamped entries no older than retainDays. It copies the
    ''' wanted lines into a sibling ".temp" file and then puts that file in place of the log. aPath
    ''' overrides the default location. When that file does not exist the temp-folder log is tried,
    ''' and when neither exists nothing is done.
    ''' </summary>
    Public Sub File_CleanLog(Optional ByVal retainDays As Integer = 7, Optional ByVal aPath As String = "")
        Dim TextReader As TextReader = Nothing
        Dim TextWriter As TextWriter = Nothing
        Dim entryDate As Date
        Dim entryDateText As String
        Dim FileInfo As IO.FileInfo
        Dim aString As String
        Dim cutOffDate As Date
        Dim fileURL As String

        Try
            fileURL = aPath
            If String.IsNullOrEmpty(fileURL) Then fileURL = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\MELDENIX\FentaNor\FENTANOR_LOG.TXT"

            If Not File.Exists(fileURL) Then fileURL = IO.Path.GetTempPath & "\FENTANOR_LOG.TXT"

            If File.Exists(fileURL) = False Then Exit Sub
            TextReader = New StreamReader(fileURL)
            ' The rewritten file starts with a fresh header. The old header line is carried over
            ' only if it parses as a dated entry.
            TextWriter = New StreamWriter(fileURL & ".temp")
            TextWriter.WriteLine("FentaNor LogFile Starting: " & Now() + Environment.NewLine)

            aString = TextReader.ReadLine
            entryDateText = ""

            ' With retainDays = 7, an entry stamped three days ago is kept and one stamped ten
            ' days ago is dropped. With retainDays = 0, no entry written before this moment
            ' survives.
            cutOffDate = DateTime.Now.Subtract(TimeSpan.FromDays(retainDays))

            Do Until aString Is Nothing
                Try
                    ' The text before the first " - ", less its ".<milliseconds>" suffix, is
                    ' parsed as the date, matching the "<time>.<ms> - <entry>" lines written by
                    ' File_WriteToLog. Lines with no " - ", and lines whose prefix does not parse,
                    ' are dropped. This includes continuation lines of multi-line messages and
                    ' entries written without a timestamp.
                    If aString.Contains(" - ") Then
                        entryDateText = aString.Substring(0, aString.IndexOf(" - "))
                        entryDateText = entryDateText.Substring(0, entryDateText.LastIndexOf("."))
                        entryDate = Convert.ToDateTime(entryDateText)
                        ' CompareTo >= 0 keeps an entry stamped exactly at the cut-off.
                        If entryDate.CompareTo(cutOffDate) >= 0 Then TextWriter.WriteLine(aString)
                    End If
                Catch
                End Try
                aString = TextReader.ReadLine
            Loop

            ' Both files are closed before the replace, because the move cannot happen on files
            ' still held open.
            TextReader.Close()
            TextWriter.Close()

            'Move the new file on top of the old file
            FileInfo = New IO.FileInfo(fileURL & ".temp")
            ' Replace moves the temp file over the log; Nothing as the backup name means no copy
            ' of the old log is kept.
            FileInfo.Replace(fileURL, Nothing)
            ' FileInfo.Delete does nothing when the file is already gone, which is the case once
            ' Replace has moved it.
            FileInfo.Delete()
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
#End Region

#Region "Layer"
    ''' <summary>
    ''' Returns a non-recycling cursor over the selected rows of the map layer that shows the active
    ''' form's feature class, and sets aCount to the number selected. aCount is zeroed first, so on
    ''' any failure the caller gets Nothing with a count of 0 after the error is logged. No layer
    ''' showing that class is one such failure.
    ''' </summary>
    Public Function Layer_GetSelected(ByRef aCount As Integer) As ESRI.ArcGIS.Geodatabase.ICursor
        Dim pFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer2
        Dim pCursor As ESRI.ArcGIS.Geodatabase.ICursor = Nothing
        Dim pFeatureSelection As ESRI.ArcGIS.Carto.IFeatureSelection
        aCount = 0

        Try
            'Set FeatureLayer/Table
            pFeatureLayer = Layer_GetByFC(m_clsSurvey.ActiveForm.FeatureClass)
            pFeatureSelection = pFeatureLayer
            ' Nothing as the filter takes every selected row. False asks for a non-recycling
            ' cursor, so each row object stays valid after the next fetch.
            pFeatureSelection.SelectionSet.Search(Nothing, False, pCursor)
            aCount = pFeatureSelection.SelectionSet.Count
            Return pCursor
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            pFeatureSelection = Nothing
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Searches every feature layer of the focus map, including those inside group layers, for one
    ''' whose data source name equals aName, ignoring case. Other layer types and layers without a
    ''' data source name are skipped. Returns False when the map is empty, nothing matches or an
    ''' error occurs.
    ''' </summary>
    Public Function Layer_Exists(ByVal aName As String) As Boolean
        Dim pDataLayer As ESRI.ArcGIS.Carto.IDataLayer2
        Dim pDatasetName As ESRI.ArcGIS.Geodatabase.IDatasetName2
        Dim pDisplayLayers As ESRI.ArcGIS.Carto.IEnumLayer
        Dim pFocusMap As ESRI.ArcGIS.Carto.IMap
        Dim pLayer As ESRI.ArcGIS.Carto.ILayer = Nothing
        Dim aString As String

        pFocusMap = My.ArcMap.Document.FocusMap

        Try
            If (pFocusMap.LayerCount = 0) Then Return False

            ' Nothing as the layer-type filter with recursive True enumerates all layers and
            ' descends into group layers.
            pDisplayLayers = pFocusMap.Layers(Nothing, True)
            pDisplayLayers.Reset()
            pLayer = pDisplayLayers.Next

            Do Until pLayer Is Nothing
                If TypeOf pLayer Is ESRI.ArcGIS.Carto.IFeatureLayer Then
                    pDataLayer = pLayer
                    pDatasetName = pDataLayer.DataSourceName

                    If Not pDatasetName Is Nothing Then
                        aString = pDatasetName.Name
                        ' The comparison ignores case, so "Points" matches "POINTS".
                        If aString.ToUpper = aName.ToUpper Then Return True
                    End If
                End If

                pLayer = pDisplayLayers.Next
            Loop
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            pLayer = Nothing
            pFocusMap = Nothing
            pDisplayLayers = Nothing
            pDataLayer = Nothing
            pDatasetName = Nothing
        End Try

        Return False
    End Function
    ''' <summary>
    ''' Runs the same search as Layer_Exists but returns the matching layer. Exit Do leaves pLayer
    ''' on the match. When the enumerator runs out, pLayer ends as Nothing, which is then the result
    ''' for no match or an empty map.
    ''' </summary>
    Public Function Layer_Get(ByVal aName As String) As ESRI.ArcGIS.Carto.ILayer
        Dim pDataLayer As ESRI.ArcGIS.Carto.IDataLayer2
        Dim pDatasetName As ESRI.ArcGIS.Geodatabase.IDatasetName2
        Dim pDisplayLayers As ESRI.ArcGIS.Carto.IEnumLayer
        Dim pFocusMap As ESRI.ArcGIS.Carto.IMap
        Dim pLayer As ESRI.ArcGIS.Carto.ILayer = Nothing
        Dim aString As String

        pFocusMap = My.ArcMap.Document.FocusMap

        Try
            If (pFocusMap.LayerCount = 0) Then Return pLayer

            pDisplayLayers = pFocusMap.Layers(Nothing, True)
            pDisplayLayers.Reset()
            pLayer = pDisplayLayers.Next

            Do Until pLayer Is Nothing
                If TypeOf pLayer Is ESRI.ArcGIS.Carto.IFeatureLayer Then
                    pDataLayer = pLayer
                    pDatasetName = pDataLayer.DataSourceName

                    If Not pDatasetName Is Nothing Then
                        aString = pDatasetName.Name
                        If aString.ToUpper = aName.ToUpper Then Exit Do
                    End If
                End If

                pLayer = pDisplayLayers.Next
            Loop
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            pFocusMap = Nothing
            pDisplayLayers = Nothing
            pDataLayer = Nothing
            pDatasetName = Nothing
        End Try

        Return pLayer
    End Function
    ''' <summary>
    ''' Finds the first feature layer, group layers included, whose FeatureClass is the very same
    ''' object as pFeatureClass. Is compares references, so a separately opened instance of the same
    ''' data does not match. Returns Nothing when no layer qualifies or on error.
    ''' </summary>
    Public Function Layer_GetByFC(ByVal pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass) As ESRI.ArcGIS.Carto.ILayer
        Dim pDisplayLayers As ESRI.ArcGIS.Carto.IEnumLayer
        Dim pLayer As ESRI.ArcGIS.Carto.ILayer = Nothing

        Try
            If My.ArcMap.Document.FocusMap.LayerCount = 0 Then Return pLayer

            pDisplayLayers = My.ArcMap.Document.FocusMap.Layers(Nothing, True)
            pDisplayLayers.Reset()
            pLayer = pDisplayLayers.Next

            Do Until pLayer Is Nothing
                If TypeOf pLayer Is ESRI.ArcGIS.Carto.IFeatureLayer Then
                    If CType(pLayer, ESRI.ArcGIS.Carto.IFeatureLayer).FeatureClass Is pFeatureClass Then Exit Do
                End If

                pLayer = pDisplayLayers.Next
            Loop
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            pDisplayLayers = Nothing
        End Try

        Return pLayer
    End Function
    ''' <summary>
    ''' Replaces the layer's current selection with the features that match aQuery and returns a
    ''' search cursor over the same query. An empty aQuery leaves the where clause empty, which
    ''' selects and returns every feature. Returns Nothing on error.
    ''' </summary>
    Public Function Layer_SetSelection(ByVal aFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer2, Optional ByVal aQuery As String = "") As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim pFeatureSelection As ESRI.ArcGIS.Carto.IFeatureSelection
        Dim pQueryFilter As ESRI.ArcGIS.Geodatabase.IQueryFilter = New ESRI.ArcGIS.Geodatabase.QueryFilter

        Try
            pQueryFilter.WhereClause = aQuery
            pFeatureSelection = aFeatureLayer
            pFeatureSelection.SelectFeatures(pQueryFilter, ESRI.ArcGIS.Carto.esriSelectionResultEnum.esriSelectionResultNew, False)
            ' True asks for a recycling cursor: one feature object is reused on each NextFeature,
            ' so callers must copy values before fetching the next feature.
            Return aFeatureLayer.Search(pQueryFilter, True)
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
        End Try

        Return Nothing
    End Function
#End Region

#Region "FeatureClass"
    ''' <summary>
    ''' Returns the first feature of the active form's feature class whose shape intersects a square
    ''' around point. Returns Nothing when none is found or on any error, and the error is not
    ''' logged. The square's half-width is 6 screen pixels converted to map units at the current
    ''' scale, so the hit tolerance stays the same on screen at every zoom.
    ''' </summary>
    Public Function FeatureClass_GetFeatureByPoint(ByVal point As ESRI.ArcGIS.Geometry.IPoint) As ESRI.ArcGIS.Geodatabase.IFeature
        Dim pEnvelope As ESRI.ArcGIS.Geometry.IEnvelope
        Dim pSearchRadius As Double
        Dim pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim pSpatialFilter As ESRI.ArcGIS.Geodatabase.ISpatialFilter

        Try
            'Get the Search Tolerance
            pSearchRadius = Document_ConvertPixelsToMapUnits(My.ArcMap.Document.FocusMap, 6)

            'Create an enveloper from that radius to search for one feature
            pEnvelope = point.Envelope
            ' Expand with asRatio False grows each side by the given amount. At 0.5 map units per
            ' pixel the radius is 3, so a point at (100, 200) searches the box 97 to 103 by 197 to
            ' 203.
            pEnvelope.Expand(pSearchRadius, pSearchRadius, False)

            'Search for a feature at that location
            pSpatialFilter = New ESRI.ArcGIS.Geodatabase.SpatialFilter
            pSpatialFilter.Geometry = pEnvelope
            pSpatialFilter.SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects
            ' Returned shapes are delivered in the map's spatial reference rather than the class's
            ' own.
            pSpatialFilter.OutputSpatialReference(m_clsSurvey.ActiveForm.FeatureClass.ShapeFieldName) = My.ArcMap.Document.FocusMap.SpatialReference
            pSpatialFilter.GeometryField = m_clsSurvey.ActiveForm.FeatureClass.ShapeFieldName

            pFeatureCursor = m_clsSurvey.ActiveForm.FeatureClass.Search(pSpatialFilter, False)
            ' Only the first hit is returned. When several features fall in the box, the cursor
            ' decides which comes first, not the distance.
            Return pFeatureCursor.NextFeature
        Catch
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the object ID of the active form's feature nearest to pGeometry, or -1 when there is
    ''' no feature class or an error occurs. A feature index over the class's whole extent is built
    ''' anew on every call.
    ''' </summary>
    Public Function FeatureClass_GetClosestFeature(ByVal pGeometry As ESRI.ArcGIS.Geometry.IGeometry) As Integer
        Dim pIndexQuery As ESRI.ArcGIS.Carto.IIndexQuery2
        Dim fid As Integer = -1

        Try
            Dim pDistance As Double = 0.0
            Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
            pFeatureClass = m_clsSurvey.ActiveForm.FeatureClass
            If pFeatureClass Is Nothing Then Return -1

            Dim pGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
            Dim pFeatureIndex As ESRI.ArcGIS.Carto.IFeatureIndex2
            pGeoDataset = pFeatureClass

            pFeatureIndex = New ESRI.ArcGIS.Carto.FeatureIndex
            pFeatureIndex.FeatureClass = pFeatureClass
            ' No cancel tracker is passed. Indexing the full extent lets any location be queried.
            pFeatureIndex.Index(Nothing, pGeoDataset.Extent)
            ' Before the query, the input geometry is projected in place to the class's spatial
            ' reference, so this call changes the caller's geometry object.
            pIndexQuery = pFeatureIndex

            'Set the same coordinate system for both of our geometries
            pGeometry.Project(pGeoDataset.SpatialReference)

            'Function run, passing a point
            pIndexQuery.NearestFeature(pGeometry, fid, pDistance)

            'Return the ID of the closest feature to the input point.
            Return fid
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

        Return -1
    End Function
    ''' <summary>
    ''' Shows a modal catalog browse dialog owned by the ArcMap window and opens the single feature
    ''' class the user picks. By default only file geodatabase feature classes are offered; allowShp
    ''' widens the filter to feature classes of any source, shapefiles included. Returns Nothing
    ''' when the user cancels or on error.
    ''' </summary>
    Public Function FeatureClass_GetFromPrompt(Optional ByVal aFileName As String = "", Optional ByVal allowShp As Boolean = False) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pGxDialog As ESRI.ArcGIS.CatalogUI.IGxDialog = New ESRI.ArcGIS.CatalogUI.GxDialog
        Dim pGxDataFilter As ESRI.ArcGIS.Catalog.IGxObjectFilter = New ESRI.ArcGIS.Catalog.GxFilterFGDBFeatureClasses
        Dim pGXObject As ESRI.ArcGIS.Catalog.IGxObject
        Dim pEnumGxObject As ESRI.ArcGIS.Catalog.IEnumGxObject = Nothing

        If allowShp Then
            pGxDataFilter = New ESRI.ArcGIS.Catalog.GxFilterFeatureClasses
        End If

        Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing

        Try
            With pGxDialog
                .AllowMultiSelect = False
                .ObjectFilter = pGxDataFilter
            End With

            If pGxDialog.DoModalOpen(My.ArcMap.Application.hWnd, pEnumGxObject) Then
                pEnumGxObject.Reset()
                pGXObject = pEnumGxObject.Next()
                ' The chosen catalog item's name object is opened to get the live feature class.
                pFeatureClass = pGXObject.InternalObjectName.Open()
            End If
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            pGxDialog = Nothing
            pGxDataFilter = Nothing
            pEnumGxObject = Nothing
            pGXObject = Nothing
        End Try

        Return pFeatureClass
    End Function
    ''' <summary>
    ''' Writes the workspace path and the dataset name of pFeatureClass into the ByRef arguments;
    ''' for a file geodatabase the path is the .gdb folder. When pFeatureClass is Nothing, or on
    ''' error, the arguments keep what the caller passed in. Survey_Backup relies on that.
    ''' </summary>
    Public Sub FeatureClass_GetPath(ByVal pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByRef aPath As String, ByRef aName As String)
        Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset
        Dim pWorkspace As ESRI.ArcGIS.Geodatabase.IWorkspace
        If pFeatureClass Is Nothing Then Exit Sub

        Try
            pDataset = pFeatureClass
            pWorkspace = pDataset.Workspace

            aName = pDataset.Name
            aPath = pWorkspace.PathName
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Makes aPath relative to the folder of the last entry in ArcMap's template list by removing
    ''' that folder prefix. The entry "C:\Proj\map.mxd" gives the prefix "c:\proj\", so
    ''' "C:\Proj\voice\a.wav" becomes "voice\a.wav". FeatureClass_GetFullPath reverses this.
    ''' </summary>
    Public Function FeatureClass_GetRelativePath(ByVal aPath As String) As String
        Dim newPath As String = aPath
        Try
            Dim pTemplate As String = My.ArcMap.Application.Templates.Item(My.ArcMap.Application.Templates.Count - 1)
            If pTemplate.Contains("\") Then
                pTemplate = pTemplate.Substring(0, pTemplate.LastIndexOf("\") + 1).ToLower
                ' The whole result is lower-cased, even when the prefix does not occur. Replace
                ' removes the prefix wherever it appears, not only at the start.
                newPath = aPath.ToLower.Replace(pTemplate, "")
            End If

        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

        Return newPath
    End Function
    ''' <summary>
    ''' Turns a relative path back into a full one by prefixing the folder of the last template
    ''' entry. A path whose second character is a colon counts as absolute and passes through,
    ''' unless aRelativePath forces the prefix. "voice\a.wav" with the entry "C:\Proj\map.mxd" gives
    ''' "C:\Proj\voice\a.wav". A path shorter than two characters throws in Substring; the error is
    ''' logged and aPath is returned unchanged.
    ''' </summary>
    Public Function FeatureClass_GetFullPath(ByVal aPath As String, Optional ByVal aRelativePath As Boolean = False) As String
        Dim newPath As String = aPath

        Try
            If aRelativePath Or Not (aPath.Substring(1, 1) = ":") Then
                Dim pTemplate As String = My.ArcMap.Application.Templates.Item(My.ArcMap.Application.Templates.Count - 1)
                If pTemplate.Contains("\") Then
                    ' The folder is taken without its trailing backslash, which the concatenation
                    ' below adds back.
                    pTemplate = pTemplate.Substring(0, pTemplate.LastIndexOf("\"))
                    newPath = pTemplate & "\" & newPath
                End If
            End If
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

        Return newPath
    End Function
    ''' <summary>
    ''' Opens the class at aFeatureClassPath and returns, as text, the given field's value in the
    ''' last row the search yields, in whatever order the search returns rows. Returns an empty
    ''' string when the class or field is missing, the class has no rows, or on error. A null value
    ''' also comes back as an empty string.
    ''' </summary>
    Public Function FeatureClass_QueryLastFeature(ByVal aFeatureClassPath As String, ByVal aFieldname As String, ByVal aRelativePath As Boolean) As String
        Dim fieldValue As String = ""
        Dim pCursor As ESRI.ArcGIS.Geodatabase.ICursor
        Dim pFLastClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pFLastFeature As ESRI.ArcGIS.Geodatabase.IRow
        Dim i As Integer

        Try
            pFLastClass = FeatureClass_GetFromPath(aFeatureClassPath, aRelativePath)
            If pFLastClass Is Nothing Then Return fieldValue

            i = pFLastClass.FindField(aFieldname)
            If i = -1 Then Return fieldValue

            ' A recycling cursor is enough here, because each value is turned into a string before
            ' the next fetch.
            pCursor = pFLastClass.Search(Nothing, True)
            pFLastFeature = pCursor.NextRow
            Do Until pFLastFeature Is Nothing
                fieldValue = pFLastFeature.Value(i).ToString()
                pFLastFeature = pCursor.NextRow
            Loop
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            pFLastClass = Nothing
            pCursor = Nothing
            pFLastFeature = Nothing
        End Try

        Return fieldValue
    End Function
    ''' <summary>
    ''' Opens a feature class from a path whose last part is the class name and whose rest is the
    ''' workspace. The workspace is a file geodatabase folder, or a plain folder when the name ends
    ''' in .shp. Relative paths are resolved against the folder of the last template entry. Returns
    ''' Nothing when the folder is not a workspace of that kind, or on any error, and the error is
    ''' not logged.
    ''' </summary>
    Public Function FeatureClass_GetFromPath(ByVal aPath As String, Optional ByVal aRelativePath As Boolean = False) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim aFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim newPath As String = ""
        Dim newName As String = aPath
        Dim pFeatureWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace
        Dim pWorkspaceFactory As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory
        Dim pTemplate As String

        Try
            'Parse the input string
            If aPath.Contains("\") Then
                ' "data\survey.gdb\Points" splits into the workspace "data\survey.gdb" and the
                ' class "Points". A path without a backslash is all name, with an empty workspace.
                newPath = aPath.Substring(0, aPath.LastIndexOf("\"))
                newName = aPath.Substring(aPath.LastIndexOf("\") + 1)
            End If

            'Get the full path if specified (or directory is not specified)
            If aRelativePath Or Not (aPath.Substring(1, 1) = ":") Then
                pTemplate = My.ArcMap.Application.Templates.Item(My.ArcMap.Application.Templates.Count - 1)
                If pTemplate.Contains("\") Then
                    pTemplate = pTemplate.Substring(0, pTemplate.LastIndexOf("\"))
                    ' The template folder is prefixed only when the combined folder exists, so an
                    ' unresolvable relative path stays relative. With template folder C:\Proj,
                    ' "data\survey.gdb" becomes "C:\Proj\data\survey.gdb" if that folder exists.
                    If IO.Directory.Exists(pTemplate & "\" & newPath) Then newPath = pTemplate & "\" & newPath
                    ' The trim applies when newPath was empty and only the template folder plus a
                    ' separator remained, giving "C:\Proj".
                    If newPath.EndsWith("\") Then newPath = newPath.Substring(0, newPath.Length - 1)
                End If
            End If

            'Open the geodatabase if there is one
            pWorkspaceFactory = New ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactory
            ' For a shapefile, the workspace is its folder and the name keeps the .shp extension
            ' when the class is opened.
            If newName.ToLower.EndsWith(".shp") Then
                pWorkspaceFactory = New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory
            End If

            ' A negative IsWorkspace answer returns Nothing without raising an error.
            If Not pWorkspaceFactory.IsWorkspace(newPath) Then Return Nothing
            pFeatureWorkspace = pWorkspaceFactory.OpenFromFile(newPath, 0)

            'Open FeatureClass
            aFeatureClass = pFeatureWorkspace.OpenFeatureClass(newName)
        Catch
            aFeatureClass = Nothing
        End Try

        Return aFeatureClass
    End Function
    ''' <summary>
    ''' Returns the default value defined on the named field. Returns an empty string when the field
    ''' does not exist or reading it fails.
    ''' </summary>
    Public Function FeatureClass_GetFieldsDefaultValue(ByVal pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal fieldName As String) As Object
        Dim i As Integer, pField As ESRI.ArcGIS.Geodatabase.IField

        Try
            i = pFeatureClass.FindField(fieldName)
            If i <> -1 Then
                pField = pFeatureClass.Fields.Field(i)
                Return pField.DefaultValue
            End If
        Catch

        End Try

        Return ""
    End Function
    ''' <summary>
    ''' Wraps pFeatureClass in a new feature layer named after its alias, gives it the magenta
    ''' symbology of FeatureLayer_SetColor and adds it to the focus map. The layer is added even
    ''' when another layer already shows the same class.
    ''' </summary>
    Public Sub FeatureClass_AddToDataFrame(ByVal pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass)
        Dim pFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer = New ESRI.ArcGIS.Carto.FeatureLayer

        Try
            pFeatureLayer.FeatureClass = pFeatureClass
            pFeatureLayer.Name = pFeatureClass.AliasName

            FeatureLayer_SetColor(pFeatureLayer)
            My.ArcMap.Document.FocusMap.AddLayer(pFeatureLayer)
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            pFeatureLayer = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Magenta symbols: 4-point markers for points and 1-point lines for lines and polylines. Other
    ''' shape types get the renderer with no symbol set here.
    ''' </summary>
    Public Sub FeatureLayer_SetColor(ByRef layer As ESRI.ArcGIS.Carto.IFeatureLayer)
        Dim pLineSymbol As ESRI.ArcGIS.Display.SimpleLineSymbolClass
        Dim pGeoFeatureLayer As ESRI.ArcGIS.Carto.IGeoFeatureLayer
        Dim pMarkerSymbol As ESRI.ArcGIS.Display.SimpleMarkerSymbolClass
        Dim pColor As ESRI.ArcGIS.Display.IRgbColor
        Dim pRenderer As ESRI.ArcGIS.Carto.SimpleRendererClass

        Try
            pColor = New ESRI.ArcGIS.Display.RgbColor
            pColor.Red = 255
            pColor.Green = 0
            pColor.Blue = 255

            pLineSymbol = New ESRI.ArcGIS.Display.SimpleLineSymbolClass
            pLineSymbol.Color = pColor
            pLineSymbol.Width = 1

            pMarkerSymbol = New ESRI.ArcGIS.Display.SimpleMarkerSymbolClass
            pMarkerSymbol.Color = pColor
            pMarkerSymbol.Size = 4

            pRenderer = New ESRI.ArcGIS.Carto.SimpleRendererClass
            Select Case layer.FeatureClass.ShapeType
                Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint
                    pRenderer.Symbol = pMarkerSymbol
                Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryLine, ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
                    pRenderer.Symbol = pLineSymbol
            End Select

            ' The renderer is set through IGeoFeatureLayer, the interface that carries a feature
            ' layer's renderer.
            pGeoFeatureLayer = layer
            pGeoFeatureLayer.Renderer = pRenderer
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Maps the active form's feature class geometry type to a dimension: 0 for points and
    ''' multipoints, 1 for lines and polylines, 2 for polygons and multipatches. Any other type, a
    ''' missing class and errors all give 0, so 0 alone does not prove a point class.
    ''' </summary>
    Public Function FeatureClass_GetShapeDimension() As Integer
        Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pType As ESRI.ArcGIS.Geometry.esriGeometryType
        Dim result As Integer = 0

        Try
            pFeatureClass = m_clsSurvey.ActiveForm.FeatureClass
            ' Exit Function returns the function's default value, 0.
            If pFeatureClass Is Nothing Then Exit Function

            pType = pFeatureClass.ShapeType
            If pType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryMultipoint Or pType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint Then
                result = 0
            ElseIf pType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryLine Or pType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline Then
                result = 1
            ElseIf pType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon Or pType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryMultiPatch Then
                result = 2
            End If

            Return result
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

        Return 0
    End Function
    ''' <summary>
    ''' Returns True when any feature layer in the focus map, group layers included, references the
    ''' very same feature class object. Errors from one layer are swallowed so that layer does not
    ''' stop the scan. An empty map or no match gives False.
    ''' </summary>
    Friend Function FeatureClass_ExistsInDataFrame(ByVal pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass) As Boolean
        Dim pLayerClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pEnumLayer As ESRI.ArcGIS.Carto.IEnumLayer
        Dim pFocusMap As ESRI.ArcGIS.Carto.IMap
        Dim pLayer As ESRI.ArcGIS.Carto.ILayer = Nothing

        pFocusMap = My.ArcMap.Document.FocusMap

        Try
            If pFocusMap.LayerCount = 0 Then Return False

            pEnumLayer = pFocusMap.Layers(Nothing, True)
            pEnumLayer.Reset()
            pLayer = pEnumLayer.Next

            Do Until pLayer Is Nothing
                Try
                    If TypeOf pLayer Is ESRI.ArcGIS.Carto.IFeatureLayer Then
                        pLayerClass = CType(pLayer, ESRI.ArcGIS.Carto.IFeatureLayer).FeatureClass
                        If pLayerClass Is pFeatureClass Then Return True
                    End If
                Catch

                End Try
                pLayer = pEnumLayer.Next
            Loop
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            pFocusMap = Nothing
            pEnumLayer = Nothing
            pLayer = Nothing
            pLayerClass = Nothing
        End Try

        Return False
    End Function
    ''' <summary>
    ''' Creates a feature class named sNewFCName in the template's own workspace with the template's
    ''' fields. If a class of that name already exists, it is returned as is, without comparing
    ''' schemas. The template's object ID field is replaced by a fresh field named ObjectID, and
    ''' every other field is cloned. Returns Nothing on error.
    ''' </summary>
    Public Function FeatureClass_Copy(ByVal pTemplateFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal workspacePath As String, ByVal sNewFCName As String) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pNewFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset
        Dim pFieldChecker As ESRI.ArcGIS.Geodatabase.IFieldChecker
        Dim pEnumFieldError As ESRI.ArcGIS.Geodatabase.IEnumFieldError
        Dim pFWS As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace
        Dim pOldField As ESRI.ArcGIS.Geodatabase.IField
        Dim pNewField As ESRI.ArcGIS.Geodatabase.IField
        Dim pNewFields As ESRI.ArcGIS.Geodatabase.IFields
        Dim pFieldsEdit As ESRI.ArcGIS.Geodatabase.IFieldsEdit
        Dim pFieldEdit As ESRI.ArcGIS.Geodatabase.IFieldEdit
        Dim pFields As ESRI.ArcGIS.Geodatabase.IFields = Nothing
        pFieldChecker = New ESRI.ArcGIS.Geodatabase.FieldChecker
        pEnumFieldError = Nothing
        Dim pClassID As ESRI.ArcGIS.esriSystem.IUID, pClone As ESRI.ArcGIS.esriSystem.IClone

        Dim aShapeField As String = "Shape"
        Dim i As Integer

        Try
            'Set flag to check the fields against the template
            pDataset = pTemplateFC
            pFieldChecker.ValidateWorkspace = pDataset.Workspace

            'Check for the new feature class, if it already exists...then just return it
            pFWS = pDataset.Workspace
            Try
                ' OpenFeatureClass throws when the name does not exist; that is swallowed and
                ' creation goes ahead.
                pNewFeatureClass = pFWS.OpenFeatureClass(sNewFCName)
                If Not pNewFeatureClass Is Nothing Then Return pNewFeatureClass
            Catch
            End Try

            'Create the new fields collection
            pNewFields = New ESRI.ArcGIS.Geodatabase.Fields
            pFieldsEdit = pNewFields
            ' The collection is sized to the template's field count up front, so each field can be
            ' set by index.
            pFieldsEdit.FieldCount_2 = pTemplateFC.Fields.FieldCount

            'Loop through the template fields
            For i = 0 To pTemplateFC.Fields.FieldCount - 1
                pOldField = pTemplateFC.Fields.Field(i)

                'Check for OBJECTID field; can not copy this field
                If pOldField.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID Then
                    pNewField = New ESRI.ArcGIS.Geodatabase.Field
                    pFieldEdit = pNewField
                    pFieldEdit.Name_2 = "ObjectID"
                    pFieldEdit.Type_2 = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID
                    pFieldsEdit.Field(i) = pNewField
                Else
                    pClone = pTemplateFC.Fields.Field(i)
                    pNewField = pClone.Clone
                    pFieldsEdit.Field(i) = pNewField
                End If
            Next i

            'Validate the new fields
            pFieldChecker.Validate(pNewFields, pEnumFieldError, pFields)

            'Create the new feature class in the geodatabase
            pClassID = pTemplateFC.CLSID
            ' The class is created from pFields, the field set that the field checker adapted to
            ' the target workspace. It uses the template's CLSID, no extension class, the simple
            ' feature type, the shape field name Shape and no configuration keyword.
            pNewFeatureClass = pFWS.CreateFeatureClass(sNewFCName, pFields, pClassID, Nothing, ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTSimple, aShapeField, "")
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

        Return pNewFeatureClass
    End Function
#End Region

#Region "Workspace (Editable)"
    ''' <summary>
    ''' Caches the workspace of the active form's feature class in m_WorkspaceEdit, for
    ''' Workspace_SetEditable to start and stop editing on. Returns True once the workspace is
    ''' stored. Returns False when there is no active form or feature class, or on error, and the
    ''' previous workspace then stays in place.
    ''' </summary>
    Public Function Workspace_Set() As Boolean
        Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset

        Try
            ' Exit Try jumps past Return True to the final Return False.
            If m_clsSurvey.ActiveForm Is Nothing Then Exit Try
            If m_clsSurvey.ActiveForm.FeatureClass Is Nothing Then Exit Try

            pDataset = m_clsSurvey.ActiveForm.FeatureClass
            m_WorkspaceEdit = pDataset.Workspace

            Return True
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            pDataset = Nothing
        End Try

        Return False
    End Function
    ''' <summary>
    ''' With startSession True, it opens an edit session without undo/redo and starts an edit
    ''' operation, unless a session is already open. In that case it only sets alreadyEditing, so
    ''' the caller knows the session is not its own. With False, it ends any open operation and then
    ''' the session, saving edits. Returns False only on error, such as when m_WorkspaceEdit is
    ''' Nothing because Workspace_Set has not run.
    ''' </summary>
    Public Function Workspace_SetEditable(ByVal startSession As Boolean, Optional ByRef alreadyEditing As Boolean = False) As Boolean

        Try
            If startSession Then
                If Not m_WorkspaceEdit.IsBeingEdited Then
                    ' False means the session keeps no undo/redo stack.
                    m_WorkspaceEdit.StartEditing(False)
                    If Not m_WorkspaceEdit.IsInEditOperation Then m_WorkspaceEdit.StartEditOperation()
                Else
                    alreadyEditing = True
                End If
            Else
                ' The operation is stopped before the session is, and StopEditing(True) saves all
                ' edits made in the session.
                If m_WorkspaceEdit.IsInEditOperation Then m_WorkspaceEdit.StopEditOperation()
                If m_WorkspaceEdit.IsBeingEdited Then m_WorkspaceEdit.StopEditing(True)
            End If

            Return True
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return False
        End Try
    End Function
#End Region

#Region "ArcMap"
    ''' <summary>
    ''' Adapts a raw window handle to IWin32Window, so WinForms calls that take an owner window can
    ''' accept a handle such as ArcMap's main window.
    ''' </summary>
    Public Class Win32HWNDWrapper
        Implements System.Windows.Forms.IWin32Window
        Private _hwnd As IntPtr
        Public ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
            Get
                Return _hwnd
            End Get
        End Property
        Public Sub New(ByVal Handle As IntPtr)
            _hwnd = Handle
        End Sub
    End Class
    ''' <summary>
    ''' List and combo box item that pairs a stored value with the text shown. ToString returns the
    ''' description, which the controls display, while Value carries the data. The sort order is
    ''' read only by CompareTo.
    ''' </summary>
    Public Class ValueDescriptionPair
        Private m_Value As Object
        Private m_Description As String
        Private m_SortOrder As String
        Private m_ToolTip As String

        Public Sub New()

        End Sub
        Public Sub New(ByVal NewValue As Object, ByVal NewDescription As String, Optional ByVal sortOrder As String = "", Optional ByVal toolTip As String = "")
            m_Value = NewValue
            m_Description = NewDescription
            m_SortOrder = sortOrder
            m_ToolTip = toolTip
        End Sub

        ''' <summary>
        ''' Orders pairs by their sort-order strings with String.CompareTo, a text comparison, so
        ''' "10" sorts before "9". Returns 0 for objects that are not pairs or when the comparison
        ''' fails.
        ''' </summary>
        Public Overloads Function CompareTo(ByVal obj As Object) As Integer
            Try
                If TypeOf obj Is ValueDescriptionPair Then
                    Dim cp As ValueDescriptionPair = CType(obj, ValueDescriptionPair)
                    Return m_SortOrder.CompareTo(cp.m_SortOrder)
                End If
            Catch ex As Exception
                Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Try

            Return 0
        End Function
        Public Overrides Function ToString() As String
            Return m_Description
        End Function
        Public ReadOnly Property Description() As String
            Get
                Return m_Description
            End Get
        End Property
        Public ReadOnly Property Value() As Object
            Get
                Return m_Value
            End Get
        End Property
        Public ReadOnly Property Tooltip() As String
            Get
                Return m_ToolTip
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Selects the first ValueDescriptionPair in a ListBox or ComboBox whose value text equals
    ''' aValue exactly, case included; with byDescription True the description text is matched
    ''' instead. Other control types are ignored, and no match leaves the selection as it was. An
    ''' item that is not a ValueDescriptionPair makes the loop's cast throw, and that error is
    ''' logged.
    ''' </summary>
    Public Sub ValueDescriptionPair_Select(ByRef aControl As Object, ByVal aValue As String, Optional ByVal byDescription As Boolean = False)
        Try
            If TypeOf aControl Is ListBox Then
                Dim aListbox As ListBox = CType(aControl, ListBox)
                For Each aItem As ValueDescriptionPair In aListbox.Items
                    If byDescription Then
                        If aItem.Description.ToString = aValue Then
                            aListbox.SelectedItem = aItem
                            Exit Sub
                        End If
                    Else
                        ' The value is compared through ToString, so a numeric value 5 matches the
                        ' text "5".
                        If aItem.Value.ToString = aValue Then
                            aListbox.SelectedItem = aItem
                            Exit Sub
                        End If
                    End If
                Next
            ElseIf TypeOf aControl Is ComboBox Then
                Dim aCombobox As ComboBox = CType(aControl, ComboBox)
                For Each aItem As ValueDescriptionPair In aCombobox.Items
                    If byDescription Then
                        If aItem.Description.ToString = aValue Then
                            aCombobox.SelectedItem = aItem
                            Exit Sub
                        End If
                    Else
                        If aItem.Value.ToString = aValue Then
                            aCombobox.SelectedItem = aItem
                            Exit Sub
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Selects the item captioned formName in the add-in's active-survey combo box. Nothing is done
    ''' while the add-in toolbar cannot be found.
    ''' </summary>
    Public Sub Combobox_Select(ByVal formName As String)
        Dim pCBCombo As cboActiveSurvey = Nothing
        Dim pCommandBar As ESRI.ArcGIS.Framework.ICommandBar = Nothing

        Try
            pCommandBar = Toolbar_Find()
            If pCommandBar Is Nothing Then Exit Sub

            ' The combo instance is fetched from the add-in framework by its ID rather than
            ' created.
            pCBCombo = ESRI.ArcGIS.Desktop.AddIns.AddIn.FromID(Of cboActiveSurvey)(My.ThisAddIn.IDs.cboActiveSurvey)
            ' Selects the item whose caption is formName, if the list holds one.
            Dim pCBItem = pCBCombo.Items.FirstOrDefault(Function(i) i.Caption = formName)
            If pCBItem IsNot Nothing Then pCBCombo.Select(pCBItem.Cookie)

        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            pCBCombo = Nothing
            pCommandBar = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Adds the command with the given UID to the add-in toolbar at position index, or at the end
    ''' when index is below 0. The new item is tagged with formName and gets the given face image.
    ''' Button_DeleteByTag and Button_Rename later match on that tag. Nothing happens when the
    ''' toolbar is absent.
    ''' </summary>
    Public Sub Button_Create(ByVal formName As String, ByVal aGraphic As Image, ByVal uid As String, ByVal index As Integer)
        Dim pCBCommand As ESRI.ArcGIS.esriSystem.UID = Nothing
        Dim pCBItem As ESRI.ArcGIS.Framework.ICommandItem = Nothing
        Dim pCommandBar As ESRI.ArcGIS.Framework.ICommandBar = Nothing

        Try
            pCommandBar = Toolbar_Find()
            If pCommandBar Is Nothing Then Exit Sub

            pCBCommand = New ESRI.ArcGIS.esriSystem.UID
            pCBCommand.Value = uid
            If index > -1 Then
                pCBItem = pCommandBar.Add(pCBCommand, index)
            Else
                pCBItem = pCommandBar.Add(pCBCommand)
            End If

            pCBItem.Tag = formName
            ' Command faces take an OLE picture, so the .NET image is converted first.
            pCBItem.FaceID = ESRI.ArcGIS.ADF.COMSupport.OLE.GetIPictureDispFromBitmap(aGraphic)
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            pCommandBar = Nothing
            pCBCommand = Nothing
            pCBItem = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Lowers m_UpdateToolbarCombobox and then sets the face image of the collect-data tool on the
    ''' add-in toolbar. The flag is lowered before the toolbar lookup, so it is cleared even when
    ''' the toolbar is missing.
    ''' </summary>
    Public Sub Button_SetImage(ByVal tagName As String, ByVal aGraphic As Image, ByVal collType As String)
        Dim pCBCommand As ESRI.ArcGIS.esriSystem.UID = Nothing
        Dim pCBItem As ESRI.ArcGIS.Framework.ICommandItem = Nothing
        Dim pCommandBar As ESRI.ArcGIS.Framework.ICommandBar = Nothing
        Dim shapeDimension As String

        Try
            m_UpdateToolbarCombobox = False

            pCommandBar = Toolbar_Find()
            If pCommandBar Is Nothing Then Exit Sub

            pCBCommand = New ESRI.ArcGIS.esriSystem.UID
            pCBCommand.Value = My.ThisAddIn.IDs.toolCollectData
            ' False limits the search to this toolbar. If the tool is not on it, the next line
            ' throws and the error is logged.
            pCBItem = pCommandBar.Find(pCBCommand, False)
            pCBItem.FaceID = ESRI.ArcGIS.ADF.COMSupport.OLE.GetIPictureDispFromBitmap(aGraphic)

            shapeDimension = ""
            Select Case FeatureClass_GetShapeDimension()
                Case 0
                    shapeDimension = "Point"
                Case 1
                    shapeDimension = "Line"
                Case 2
                    shapeDimension = "Polygon"
            End Select

        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            pCommandBar = Nothing
            pCBCommand = Nothing
            pCBItem = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Runs the toolbar command with the given UID as if it had been clicked. Every failure,
    ''' including a missing item, is ignored without logging.
    ''' </summary>
    Public Sub Button_Execute(ByVal uIDName As String)
        Dim pCBCommand As ESRI.ArcGIS.esriSystem.UID = Nothing
        Dim pCBItem As ESRI.ArcGIS.Framework.ICommandItem = Nothing
        Dim pCommandBar As ESRI.ArcGIS.Framework.ICommandBar = Nothing

        Try
            pCommandBar = Toolbar_Find()
            If pCommandBar Is Nothing Then Exit Sub

            pCBCommand = New ESRI.ArcGIS.esriSystem.UID
            pCBCommand.Value = uIDName
            pCBItem = pCommandBar.Find(pCBCommand, False)

            pCBItem.Execute()
        Catch
        Finally
            pCommandBar = Nothing
            pCBCommand = Nothing
            pCBItem = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Removes the toolbar command with the given UID and returns the position it had, so
    ''' Button_Create can put it back in the same place. Returns -1 when the command is missing or
    ''' deletion fails.
    ''' </summary>
    Public Function Button_DeleteByUID(ByVal uIDName As String) As Integer
        Dim pCBCommand As ESRI.ArcGIS.esriSystem.UID = Nothing
        Dim pCBItem As ESRI.ArcGIS.Framework.ICommandItem = Nothing
        Dim pCommandBar As ESRI.ArcGIS.Framework.ICommandBar = Nothing

        Try
            pCommandBar = Toolbar_Find()
            If pCommandBar Is Nothing Then Return -1

            pCBCommand = New ESRI.ArcGIS.esriSystem.UID
            pCBCommand.Value = uIDName
            pCBItem = pCommandBar.Find(pCBCommand, False)

            Dim index As Integer = pCBItem.Index
            pCBItem.Delete()
            Return index
        Catch
            Return -1
        Finally
            pCommandBar = Nothing
            pCBCommand = Nothing
            pCBItem = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deletes every toolbar item whose tag equals tagName and returns the position of the lowest
    ''' one removed, or -1 when none matched.
    ''' </summary>
    Public Function Button_DeleteByTag(ByVal tagName As String) As Integer
        Dim pCBItem As ESRI.ArcGIS.Framework.ICommandItem = Nothing
        Dim pCommandBar As ESRI.ArcGIS.Framework.ICommandBar = Nothing
        Dim deletedIndex As Integer = -1

        Try
            pCommandBar = Toolbar_Find()
            If pCommandBar Is Nothing Then Exit Function

            ' Walking backwards keeps the remaining indices valid, since a Delete shifts later
            ' items left. Matches at 5 and 2 are removed in that order, and 2 is returned.
            For i As Integer = pCommandBar.Count - 1 To 0 Step -1
                pCBItem = pCommandBar.Item(i)
                If pCBItem.Tag = tagName Then
                    pCBItem.Delete()
                    deletedIndex = i
                End If
            Next i

        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            pCommandBar = Nothing
            pCBItem = Nothing
        End Try

        Return deletedIndex
    End Function
    ''' <summary>
    ''' Retags every toolbar item tagged oldName with newName, keeping the tag, which Button_Create
    ''' set to the form name, in step for Button_DeleteByTag.
    ''' </summary>
    Public Sub Button_Rename(ByVal oldName As String, ByVal newName As String)
        Dim pCBItem As ESRI.ArcGIS.Framework.ICommandItem = Nothing
        Dim pCommandBar As ESRI.ArcGIS.Framework.ICommandBar = Nothing

        Try
            pCommandBar = Toolbar_Find()
            If pCommandBar Is Nothing Then Exit Sub

            For i As Integer = 0 To pCommandBar.Count - 1
                pCBItem = pCommandBar.Item(i)
                If pCBItem.Tag = oldName Then
                    pCBItem.Tag = newName
                End If
            Next i

        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            pCommandBar = Nothing
            pCBItem = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Looks up the add-in's toolbar among the document's command bars by its fixed UID. It returns
    ''' the item only if it really is a toolbar, and Nothing otherwise or on error. Every toolbar
    ''' routine in this module starts here and does nothing when this returns Nothing.
    ''' </summary>
    Public Function Toolbar_Find() As ESRI.ArcGIS.Framework.ICommandBar
        Dim pCBCommand As ESRI.ArcGIS.esriSystem.UID
        Dim pCBTool As ESRI.ArcGIS.Framework.ICommandBars
        Dim pToolbar As ESRI.ArcGIS.Framework.ICommandItem

        Try
            pCBTool = My.ArcMap.Application.Document.CommandBars
            pCBCommand = New ESRI.ArcGIS.esriSystem.UID
            pCBCommand.Value = "MELDENIXSurvey_ZENRELOR_Survey"
            pToolbar = pCBTool.Find(pCBCommand, False, False)

            If Not pToolbar Is Nothing AndAlso pToolbar.Type = ESRI.ArcGIS.Framework.esriCommandTypes.esriCmdTypeToolbar Then
                Return pToolbar
            End If
        Catch
        Finally
            pCBTool = Nothing
            pCBCommand = Nothing
            pToolbar = Nothing
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Encodes an image as Base64 text, trying PNG, then GIF, BMP and JPEG, and keeping the first
    ''' format that saves without an exception; ConvertStringToImage reverses it. Nothing gives an
    ''' empty string, as does an error during encoding, which is logged.
    ''' </summary>
    Public Function ConvertImageToString(ByVal value As Image) As String
        If (value Is Nothing) Then Return ""

        Dim returnString As String = ""
        Try
            Using tempStream As MemoryStream = New MemoryStream()
                Try
                    ' Try the PNG encoding.
                    value.Save(tempStream, ImageFormat.Png)
                    ' GoTo skips the remaining formats once one succeeds.
                    GoTo ImageSaved
                Catch
                End Try

                Try
                    ' Try the GIF encoding.
                    value.Save(tempStream, ImageFormat.Gif)
                    GoTo ImageSaved
                Catch
                End Try

                Try
                    ' Try the BMP encoding.
                    value.Save(tempStream, ImageFormat.Bmp)
                    GoTo ImageSaved
                Catch
                End Try

                Try
                    ' Try the JPEG encoding.
                    value.Save(tempStream, ImageFormat.Jpeg)
                Catch
                End Try

ImageSaved:
                tempStream.Flush()
                tempStream.Position = 0

                ' ToArray copies the whole buffer, whatever the stream position is.
                Dim buffer As Byte() = tempStream.ToArray()
                returnString = Convert.ToBase64String(buffer, 0, buffer.Length)
            End Using

            Return returnString
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Decodes Base64 text made by ConvertImageToString into a Bitmap. Empty or Nothing input gives
    ''' Nothing. Text that is not valid Base64 or not an image is logged and also gives Nothing.
    ''' </summary>
    Public Function ConvertStringToImage(ByVal imageEncodedString As String) As Image
        Try
            If String.IsNullOrEmpty(imageEncodedString) Then Return Nothing

            Dim returnBitmap As Bitmap = Nothing

            ' Convert Base64 encoded string to Byte Array.
            Dim bytes As Byte() = Convert.FromBase64String(imageEncodedString)

            Using tempStream As MemoryStream = New MemoryStream(bytes)
                tempStream.Position = 0
                ' A copy, because an image read from a stream needs the stream for its lifetime.
                Using streamImage As Image = Image.FromStream(tempStream)
                    returnBitmap = New Bitmap(streamImage)
                End Using
            End Using

            Return returnBitmap
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return Nothing
        End Try
    End Function
#End Region

#Region "Document"
    ''' <summary>
    ''' Clips the mouse cursor to the part of the screen covered by the map while LockTheWindow is
    ''' True, and to the whole desktop otherwise. The map extent's lower-left corner and the display
    ''' clip envelope's upper-right corner are turned into device pixels within the map window, then
    ''' offset by the window's position on the screen.
    ''' </summary>
    Public Sub LockWindow()
        Dim aRectangle As RECT

        Try
            Dim pScreenDisplay As ESRI.ArcGIS.Display.IScreenDisplay
            pScreenDisplay = CType(My.ArcMap.Document.FocusMap, ESRI.ArcGIS.Carto.IActiveView).ScreenDisplay
            Dim pDisplayTransform As ESRI.ArcGIS.Display.IDisplayTransformation
            pDisplayTransform = pScreenDisplay.DisplayTransformation

            Dim x As Integer
            Dim y As Integer
            ' The pixels are counted from the map window's corner, which sits here on the screen.
            Dim aWindow As Drawing.Rectangle = Document_GetActiveScreenCordinates()
            pDisplayTransform.FromMapPoint(CType(My.ArcMap.Document.FocusMap, ESRI.ArcGIS.Carto.IActiveView).Extent.LowerLeft, x, y)

            ' With the window corner at (100, 50) and the lower-left corner at pixel (0, 600),
            ' Left is 100 and Bottom is 650. Device y grows downward, which is why the lower-left
            ' corner gives the bottom edge.
            aRectangle.Left = aWindow.Left + x
            aRectangle.Bottom = aWindow.Top + y

            pDisplayTransform.FromMapPoint(pScreenDisplay.ClipEnvelope.UpperRight, x, y)

            aRectangle.Right = aWindow.Left + x
            aRectangle.Top = aWindow.Top + y

            If LockTheWindow Then 'a flag used by my extension that can be set to False to unlock the window
                ClipCursor(aRectangle)
            Else
                Dim aHandle As Long
                aHandle = GetDesktopWindow()
                ' With the flag off, the rectangle is overwritten with the desktop bounds, which
                ' releases any earlier confinement.
                GetWindowRect(aHandle, aRectangle)
                ClipCursor(aRectangle)
            End If
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Re-applies LockWindow so the clip rectangle matches the current map extent and window
    ''' position.
    ''' </summary>
    Public Sub ActiveView_Refreshed()
        Try
            LockWindow()
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Converts a distance in screen pixels to map units at the view's current scale by dividing
    ''' the visible map width by the device frame width. 1000 map units across 800 pixels is 1.25
    ''' units per pixel, so 6 pixels are 7.5 units. Returns -1 for a missing view or a zero-width
    ''' frame, and 0 on error.
    ''' </summary>
    Public Function Document_ConvertPixelsToMapUnits(ByVal activeView As ESRI.ArcGIS.Carto.IActiveView, _
                                                     ByVal pixelUnits As Integer) As Double
        Dim pDisplayTrans As ESRI.ArcGIS.Display.IDisplayTransformation
        Dim pVisibleBounds As ESRI.ArcGIS.Geometry.IEnvelope
        Dim pMapWidth As Double
        Dim pDisplayWidth As Integer
        Dim pUnitsPerPixel As Double

        Try
            'Exit routine if we are passed nothing
            If activeView Is Nothing Then Return -1

            'Dim variables with the properties from the active view
            Dim pScreenDisplay As ESRI.ArcGIS.Display.IScreenDisplay
            pScreenDisplay = activeView.ScreenDisplay
            pDisplayTrans = pScreenDisplay.DisplayTransformation
            Dim pDevFrame As ESRI.ArcGIS.esriSystem.tagRECT
            pDevFrame = pDisplayTrans.DeviceFrame
            pDisplayWidth = pDevFrame.right - pDevFrame.left
            pVisibleBounds = pDisplayTrans.VisibleBounds
            pMapWidth = pVisibleBounds.Width

            'Set the number of pixels.
            If pDisplayWidth = 0 Then Return -1

            'Calculate how many map units are in a pixel.
            pUnitsPerPixel = pMapWidth / pDisplayWidth

            'Convert screen pixels to map units.
            Return pixelUnits * pUnitsPerPixel
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Marks the ArcMap document as modified, so closing it asks whether to save.
    ''' </summary>
    Public Sub Document_SetDirty()
        Dim pDocDirty As ESRI.ArcGIS.Framework.IDocumentDirty2

        Try
            pDocDirty = My.ArcMap.Document 'Set the dirty flag to True
            pDocDirty.SetDirty()

        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the map display window's bounds in screen pixels as a Rectangle, with left and top
    ''' as the origin and the absolute edge differences as the size. Left 100, right 900, top 50 and
    ''' bottom 650 give an 800 by 600 rectangle at (100, 50). An error gives Rectangle.Empty.
    ''' </summary>
    Public Function Document_GetActiveScreenCordinates() As System.Drawing.Rectangle
        Dim myActiveRectangle As RECT
        Dim aDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument

        Try
            aDocument = My.ArcMap.Document
            GetWindowRect(aDocument.ActiveView.ScreenDisplay.hWnd, myActiveRectangle)
            Return New Rectangle(myActiveRectangle.Left, myActiveRectangle.Top, Math.Abs(myActiveRectangle.Left - myActiveRectangle.Right), Math.Abs(myActiveRectangle.Top - myActiveRectangle.Bottom))
        Catch ex As Exception
            Return Drawing.Rectangle.Empty
        End Try
    End Function
#End Region

#Region "Survey"
    ''' <summary>
    ''' Lets the user pick a survey definition XML file and parses it into m_clsSurvey, creating the
    ''' survey object if needed. The editor's forms are refreshed when the editor is open.
    ''' m_UpdateToolbarCombobox is raised last, so only after a successful parse. Cancelling the
    ''' dialog does nothing.
    ''' </summary>
    Public Sub Survey_Import()
        Dim openDialog As OpenFileDialog
        Dim surveyElement As XElement

        Try
            openDialog = New OpenFileDialog
            openDialog.Filter = "Survey Definition (*.xml)|*.xml"
            If Not openDialog.ShowDialog() = DialogResult.OK Then Exit Sub
            If openDialog.FileName Is Nothing Or openDialog.FileName = String.Empty Then Exit Sub

            'Read the survey definition without resolving external entities
            Dim readerSettings As New System.Xml.XmlReaderSettings()
            readerSettings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
            readerSettings.XmlResolver = Nothing
            Using surveyReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(openDialog.FileName, readerSettings)
                surveyElement = XElement.Load(surveyReader)
            End Using

            If m_clsSurvey Is Nothing Then m_clsSurvey = New clsSurvey
            m_clsSurvey.ParseFromXML(surveyElement, False)

            If m_frmSurveyEditor Is Nothing Then m_frmSurveyEditor = New frmSurveyEditor
            ' A hidden editor is left alone, and its forms are not reloaded here.
            If m_frmSurveyEditor.Visible Then m_frmSurveyEditor.Forms_Load()

            m_UpdateToolbarCombobox = True
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Writes m_clsSurvey as XML to a file the user chooses, replacing any existing file, and
    ''' confirms with a message. Without a loaded survey the XMLElement call fails and the error is
    ''' logged.
    ''' </summary>
    Public Sub Survey_Export()
        Dim saveDialog As SaveFileDialog
        Dim surveyElement As XElement

        Try
            saveDialog = New SaveFileDialog
            saveDialog.Filter = "Survey Definition (*.xml)|*.xml"
            If Not saveDialog.ShowDialog() = DialogResult.OK Then Exit Sub
            If saveDialog.FileName Is Nothing Or saveDialog.FileName = String.Empty Then Exit Sub

            surveyElement = m_clsSurvey.XMLElement()
            ' The old file is deleted first, so the saved content replaces it completely.
            If File.Exists(saveDialog.FileName) Then File.Delete(saveDialog.FileName)
            surveyElement.Save(saveDialog.FileName)

            MessageBox.Show("Saved successfully to " & saveDialog.FileName)
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Copies each distinct workspace used by the survey's forms to a sibling whose name has a
    ''' timestamp suffix, along with any voice folder beside it. Every copy is listed in a message
    ''' box. Nothing is overwritten: CopyDirectory skips existing files, and an existing voice
    ''' backup is not copied again.
    ''' </summary>
    Public Sub Survey_Backup()
        Dim backupSuffix As String
        Dim aName As String
        Dim message As String
        Dim aPath As String
        Dim pathList As ArrayList
        Dim voicePath As String
        Dim aForm As clsForm
        Dim backupPath As String

        Try
            message = "Saved Survey Data To:" & vbCrLf
            pathList = New ArrayList
            aPath = ""
            aName = ""
            voicePath = ""
            ' The suffix has the form _yyyyMMdd_HHmmss, so backups taken in different seconds get
            ' different names.
            backupSuffix = Format(Now(), "_yyyyMMdd_HHmmss")

            'Collect the distinct workspaces of all forms
            For Each aForm In m_clsSurvey.Forms
                ' A form without a feature class leaves aPath as the previous form set it, or
                ' empty before the first workspace, which is not listed; the Contains check keeps
                ' each workspace only once. Each workspace is therefore backed up a single time.
                FeatureClass_GetPath(aForm.FeatureClass, aPath, aName)
                If aPath <> "" And Not pathList.Contains(aPath) Then pathList.Add(aPath)
            Next

            For Each aPath In pathList
                If Directory.Exists(aPath) Then
                    backupPath = aPath & backupSuffix
                    ' A file geodatabase keeps its .gdb ending after the suffix, so the copy is
                    ' still a geodatabase folder. C:\Data\survey.gdb becomes
                    ' C:\Data\survey<suffix>.gdb, while C:\Data\shapes becomes
                    ' C:\Data\shapes<suffix>.
                    If aPath.ToLower.EndsWith(".gdb") Then backupPath = aPath.Substring(0, aPath.LastIndexOf(".")) & backupSuffix & ".gdb"
                    CopyDirectory(aPath, backupPath)
                    message = message & vbTab & backupPath & vbCrLf
                End If

                'Copy the voice recordings beside the workspace
                voicePath = aPath.Substring(0, aPath.LastIndexOf("\")) & "\voice"
                ' The voice folder is the sibling named voice in the workspace's parent, so
                ' C:\Data\survey.gdb leads to C:\Data\voice. It is checked even when the workspace
                ' folder is missing. The existence check on its backup means workspaces that share
                ' a parent copy it only once.
                If Directory.Exists(voicePath) Then
                    If Not Directory.Exists(voicePath & backupSuffix) Then
                        CopyDirectory(voicePath, voicePath & backupSuffix)
                        message = message & vbTab & voicePath & backupSuffix & vbCrLf
                    End If
                End If
            Next

            MessageBox.Show(message)
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Recursive copy that never overwrites; lock files are left out. A failed file copy is
    ''' reported and ends the copy of that folder's files; errors while listing are swallowed. A
    ''' source folder that cannot be listed leaves an empty destination folder.
    ''' </summary>
    Private Sub CopyDirectory(ByVal sOriginal As String, ByVal sDestination As String)
        Dim sourceDirectory As New DirectoryInfo(sOriginal)
        Directory.CreateDirectory(sDestination)
        Dim aFile As FileInfo
        Dim sourceFiles As FileInfo()

        Try
            sourceFiles = sourceDirectory.GetFiles()
        Catch ex As UnauthorizedAccessException
            Exit Sub
        End Try

        Try
            For Each aFile In sourceFiles
                ' The test is a case-insensitive match on the end of the full path.
                If aFile.FullName.ToLower.EndsWith("lock") Then
                    'Skip lock files
                Else
                    ' The part of each file's path after the source folder is appended to the
                    ' destination, so the tree layout is mirrored, and a file already present
                    ' there is skipped.
                    If File.Exists(sDestination & "\" & aFile.FullName.Substring(sOriginal.Length)) Then Continue For
                    File.Copy(aFile.FullName, sDestination & "\" & aFile.FullName.Substring(sOriginal.Length))
                End If
            Next
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

        Try
            For Each aDirectory As DirectoryInfo In sourceDirectory.GetDirectories()
                ' Each subfolder is mirrored by recursion into the folder of the same name under
                ' the destination.
                CopyDirectory(aDirectory.FullName, sDestination & "\" & aDirectory.FullName.Substring(sOriginal.Length))
            Next
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Feature"
    ''' <summary>
    ''' Copies attribute values onto pFeature from the first feature of the active form's
    ''' spatial-join class that intersects pFeature's shape. Geometry, GlobalID and ObjectID fields
    ''' are not copied. Values go only into same-named fields of pFeature that are editable and
    ''' accept the value. The feature is not stored here; the caller stores it. Nothing happens when
    ''' there is no join class or no intersecting feature.
    ''' </summary>
    Public Sub Feature_PopulateSpatialJoin(ByRef pFeature As ESRI.ArcGIS.Geodatabase.IFeature)
        Dim pSpatialJoinFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim pSpatialFilter As ESRI.ArcGIS.Geodatabase.ISpatialFilter
        Dim pSpatialFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim pSpatialField As ESRI.ArcGIS.Geodatabase.IField
        Dim pFeatureField As ESRI.ArcGIS.Geodatabase.IField
        Dim i As Integer

        Try
            pSpatialJoinFC = m_clsSurvey.ActiveForm.FeatureClassSpatialJoin
            If pSpatialJoinFC Is Nothing Then Exit Sub

            'construct the spatial filter
            pSpatialFilter = New ESRI.ArcGIS.Geodatabase.SpatialFilter()
            ' ShapeCopy gives the filter its own geometry rather than the feature's.
            pSpatialFilter.Geometry = pFeature.ShapeCopy
            pSpatialFilter.GeometryField = pSpatialJoinFC.ShapeFieldName
            pSpatialFilter.SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects

            'instantiate the feature cursor
            pFeatureCursor = pSpatialJoinFC.Search(pSpatialFilter, True)
            ' With several intersecting features, only the first one the cursor returns is used.
            pSpatialFeature = pFeatureCursor.NextFeature()
            If pSpatialFeature Is Nothing Then Exit Sub

            For i = 0 To pSpatialFeature.Fields.FieldCount - 1
                pSpatialField = pSpatialFeature.Fields.Field(i)
                If pSpatialField.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry Or _
                    pSpatialField.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGlobalID Or _
                    pSpatialField.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID Then
                    'Do Nothing
                Else
                    ' A join field named ZONE fills pFeature's ZONE field, and join fields with no
                    ' same-named counterpart are ignored.
                    If Not pFeature.Fields.FindField(pSpatialField.Name) = -1 Then
                        'get reference to the corresponding field in the target feature
                        pFeatureField = pFeature.Fields.Field(pFeature.Fields.FindField(pSpatialField.Name))
                        'if the value is allowed and the field is editable, set it in the target feature
                        If pFeatureField.CheckValue(pSpatialFeature.Value(i)) And pFeatureField.Editable Then
                            ' CheckValue screens out values the field would reject, so such a
                            ' value leaves the target unchanged instead of raising an error.
                            pFeature.Value(pFeature.Fields.FindField(pSpatialField.Name)) = pSpatialFeature.Value(i)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Writes each bound control of the active form into the same-named field of pfeature. Controls
    ''' without a field name, or whose field is absent, are skipped, and labels are never written
    ''' back. Returns False when a voice recorder has no field name or its field is missing, and
    ''' True otherwise; Feature_StopRecordingAndSave beeps on False. The feature only changes in
    ''' memory, so the caller must Store it.
    ''' </summary>
    Public Function Feature_PopulateAttributes(ByRef pfeature As ESRI.ArcGIS.Geodatabase.IFeature) As Boolean
        Dim result As Boolean = True
        Dim aControl As Object
        Dim aItem As System.Windows.Forms.Control
        Dim i As Integer
        Dim fieldName As String
        Dim fieldValue As Object

        Try
            For Each aControl In m_clsSurvey.ActiveForm.Controls
                If TypeOf aControl Is clsTextbox Then
                    fieldName = CType(aControl, clsTextbox).FieldName
                    If fieldName = "" Then Continue For

                    i = pfeature.Fields.FindField(fieldName)
                    If i = -1 Then Continue For

                    fieldValue = CType(aControl, clsTextbox).Get_Value
                    pfeature.Value(i) = fieldValue
                ElseIf TypeOf aControl Is clsCheckbox Then
                    fieldName = CType(aControl, clsCheckbox).FieldName
                    If fieldName = "" Then Continue For

                    i = pfeature.Fields.FindField(fieldName)
                    If i = -1 Then Continue For

                    fieldValue = CType(aControl, clsCheckbox).Get_Value
                    pfeature.Value(i) = fieldValue
                ElseIf TypeOf aControl Is clsRadioButton Then
                    fieldName = CType(aControl, clsRadioButton).FieldName
                    If fieldName = "" Then Continue For

                    i = pfeature.Fields.FindField(fieldName)
                    If i = -1 Then Continue For

                    ' Only a checked radio button writes its text. Among buttons sharing a field,
                    ' the checked one decides and unchecked ones leave the value alone.
                    If CType(aControl, clsRadioButton).Checked Then
                        pfeature.Value(i) = CType(aControl, clsRadioButton).Text
                    End If
                ElseIf TypeOf aControl Is clsVoiceRecorder Then
                    fieldName = CType(aControl, clsVoiceRecorder).FieldName
                    If fieldName = "" Then
                        result = False
                        Continue For
                    End If

                    i = pfeature.Fields.FindField(fieldName)
                    If i = -1 Then
                        result = False
                        Continue For
                    End If

                    fieldValue = CType(aControl, clsVoiceRecorder).Get_Value
                    ' With the form's RelativePath set, the recording path is stored relative to
                    ' the template folder, for example voice\a.wav instead of C:\Proj\voice\a.wav.
                    If m_clsSurvey.ActiveForm.RelativePath Then fieldValue = FeatureClass_GetRelativePath(fieldValue.ToString)
                    pfeature.Value(i) = fieldValue
                ElseIf TypeOf aControl Is GroupBox Then
                    ' Radio buttons inside a GroupBox are written by the same rule as top-level
                    ' ones.
                    For Each aItem In CType(aControl, GroupBox).Controls
                        If TypeOf aItem Is clsRadioButton Then
                            fieldName = CType(aItem, clsRadioButton).FieldName
                            If fieldName = "" Then Continue For

                            i = pfeature.Fields.FindField(fieldName)
                            If i = -1 Then Continue For

                            If CType(aItem, clsRadioButton).Checked Then
                                pfeature.Value(i) = CType(aItem, clsRadioButton).Text
                            End If
                        End If
                    Next
                ElseIf TypeOf aControl Is clsListbox Then
                    fieldName = CType(aControl, clsListbox).FieldName
                    If fieldName = "" Then Continue For

                    i = pfeature.Fields.FindField(fieldName)
                    If i = -1 Then Continue For

                    fieldValue = CType(aControl, clsListbox).Get_Value
                    pfeature.Value(i) = fieldValue
                ElseIf TypeOf aControl Is clsCombobox Then
                    fieldName = CType(aControl, clsCombobox).FieldName
                    If fieldName = "" Then Continue For

                    i = pfeature.Fields.FindField(fieldName)
                    If i = -1 Then Continue For

                    fieldValue = CType(aControl, clsCombobox).Get_Value
                    pfeature.Value(i) = fieldValue
                End If
            Next

        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Finishes the non-modal recording path that Feature_AddNew starts. When the active form is
    ''' visible and has a recorder, it stops recording and then fills and stores the pending
    ''' feature, or deletes it when stopping fails. Whatever happens, the Finally block removes the
    ''' temporary graphics, detaches the feature from the form, hides the form and redraws the map
    ''' geography.
    ''' </summary>
    Public Sub Feature_StopRecordingAndSave()
        Try
            If Not m_clsSurvey.ActiveForm.Visible Then Exit Try
            If Not m_clsSurvey.ActiveForm.Recorder_Exists Then Exit Try

            'Stop playing if the window pops up
            If Not m_clsSurvey.ActiveForm.Recorder_Stop Then
                ' A failed stop discards the feature created in Feature_AddNew.
                m_clsSurvey.ActiveForm.Feature.Delete()
                Exit Try
            End If

            With m_clsSurvey.ActiveForm
                ' A beep warns that the voice recorder's field binding is missing; the feature is
                ' still stored.
                If Not Feature_PopulateAttributes(.Feature) Then My.Computer.Audio.Play(My.Resources.beepbeep, AudioPlayMode.Background)
            End With
            m_clsSurvey.ActiveForm.Feature.Store()
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            'Delete Graphics
            GraphicsContainer_Delete()

            'Refresh the Focus Map
            m_clsSurvey.ActiveForm.Feature = Nothing
            m_clsSurvey.ActiveForm.Visible = False
            CType(My.ArcMap.Document.FocusMap, ESRI.ArcGIS.Carto.IActiveView).PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewGeography, Nothing, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a feature from aShape in the active form's feature class and lets the user fill it
    ''' in. In order, it rejects empty shapes, numbers the feature, stamps the date, copies point
    ''' coordinates and spatial-join values, loads form defaults and overlays non-null feature
    ''' values. Then it either starts a voice recording in a non-modal form, or shows the form
    ''' modally and stores or deletes the feature by the answer. Errors are logged, and the
    ''' temporary graphics are always removed.
    ''' </summary>
    Public Sub Feature_AddNew(ByVal aShape As ESRI.ArcGIS.Geometry.IGeometry)
        Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim pCursor As ESRI.ArcGIS.Geodatabase.ICursor
        Dim pRow As ESRI.ArcGIS.Geodatabase.IRow
        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint
        Dim aFieldIndex As Integer
        Dim aTotal As Long
        Dim aResult As Windows.Forms.DialogResult
        Dim passesValidation As Boolean
        Dim aScreenRectangle As Drawing.Rectangle

        Try
            passesValidation = True
            If aShape Is Nothing Then
                passesValidation = False
            ElseIf aShape.IsEmpty Then
                passesValidation = False
            ElseIf aShape.Dimension = ESRI.ArcGIS.Geometry.esriGeometryDimension.esriGeometry0Dimension Then
                ' A point with X equal to 0 counts as invalid, which matches the message about an
                ' unconnected GPS.
                If CType(aShape, ESRI.ArcGIS.Geometry.IPoint).X = 0 Then
                    passesValidation = False
                End If
            End If

            If Not passesValidation Then
                If m_ShapeDimension = 0 And m_clsSurvey.ActiveForm.Recorder_Exists Then My.Computer.Audio.Play(My.Resources.beepbeep, AudioPlayMode.Background)
                Throw New Exception("Invalid Shape.  Please check to make sure your GPS is connected.")
            End If

            Dim pWidth As Double = aShape.Envelope.XMax
            Dim pSpatialRef As String = aShape.SpatialReference.Name

            'Hide the Delete Button
            m_clsSurvey.ActiveForm.Delete.Visible = False

            'Open feature class
            pFeatureClass = m_clsSurvey.ActiveForm.FeatureClass
            If pFeatureClass Is Nothing Then Throw New Exception("No Feature Class Specified for this Form")

            aTotal = 0
            ' The next number is one more than the largest non-null ID, or OBSID when there is no
            ' ID field. Values 3, 7 and a null give 8, and an empty class gives 1. Every row is
            ' scanned on each call.
            aFieldIndex = pFeatureClass.Fields.FindField("ID")
            If aFieldIndex = -1 Then aFieldIndex = pFeatureClass.Fields.FindField("OBSID")
            If Not aFieldIndex = -1 Then
                pCursor = pFeatureClass.Search(Nothing, True)
                pRow = pCursor.NextRow
                Do Until pRow Is Nothing
                    If Not IsDBNull(pRow.Value(aFieldIndex)) Then
                        ' CLng makes the comparison numeric.
                        If CLng(pRow.Value(aFieldIndex)) > aTotal Then aTotal = pRow.Value(aFieldIndex)
                    End If
                    pRow = pCursor.NextRow
                Loop
                aTotal = aTotal + 1
            End If

            'Instantiate feature and set properties
            pFeature = pFeatureClass.CreateFeature
            ' CreateFeature has already added the row with a new ObjectID, which is why a
            ' cancelled form later removes it with Delete.
            pFeature.Shape = aShape

            'Initialize default values indicated in the GDB
            CType(pFeature, ESRI.ArcGIS.Geodatabase.IRowSubtypes).InitDefaultValues()

            ' The number is set after InitDefaultValues, so a field default cannot overwrite it.
            If Not aFieldIndex = -1 Then pFeature.Value(aFieldIndex) = aTotal

            'Populate the ObsDate Field
            aFieldIndex = pFeature.Fields.FindField("Date")
            If aFieldIndex = -1 Then aFieldIndex = pFeature.Fields.FindField("ObsDate")
            If Not aFieldIndex = -1 Then
                If pFeature.Fields.Field(aFieldIndex).Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDate Then
                    pFeature.Value(aFieldIndex) = Now()
                ElseIf pFeature.Fields.Field(aFieldIndex).Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString Then
                    ' A text date field gets year/month/day followed by 24-hour time, which sorts
                    ' in time order as text.
                    pFeature.Value(aFieldIndex) = Format(Now(), "yyyy/MM/dd HH:mm:ss")
                End If
            End If

            ' For points, X_PROJ and Y_PROJ receive the coordinates only when they are double or
            ' single fields; other field types are left unset.
            If pFeature.Shape.Dimension = ESRI.ArcGIS.Geometry.esriGeometryDimension.esriGeometry0Dimension Then
                pPoint = CType(aShape, ESRI.ArcGIS.Geometry.IPoint)

                'Hidden Fields
                aFieldIndex = pFeature.Fields.FindField("X_PROJ")
                If Not aFieldIndex = -1 Then
                    If pFeature.Fields.Field(aFieldIndex).Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble Or pFeature.Fields.Field(aFieldIndex).Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSingle Then
                        pFeature.Value(aFieldIndex) = pPoint.X
                    End If
                End If

                aFieldIndex = pFeature.Fields.FindField("Y_PROJ")
                If Not aFieldIndex = -1 Then
                    If pFeature.Fields.Field(aFieldIndex).Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble Or pFeature.Fields.Field(aFieldIndex).Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSingle Then
                        pFeature.Value(aFieldIndex) = pPoint.Y
                    End If
                End If
            End If

            'Special Case 1
            'Spatial Joins between layers
            If Not m_clsSurvey.ActiveForm.FeatureClassSpatialJoin Is Nothing Then
                ' Join values are copied before the form is loaded, so they show in its controls.
                ' Defaults are then set and the feature's non-null values laid over them, because
                ' Form_LoadExisting with isNew True skips nulls.
                Call Feature_PopulateSpatialJoin(pFeature)
            End If

            'Initialize default values in the form
            Call Form_LoadDefaults()

            'Populate form values
            Call Form_LoadExisting(pFeature, True)

            'show the form
            If m_ShapeDimension = 0 And m_clsSurvey.ActiveForm.Recorder_Exists Then
                ' On the voice-recording path the form is shown without blocking and recording
                ' starts. Feature_StopRecordingAndSave later fills and stores the feature, or
                ' deletes it.
                m_clsSurvey.ActiveForm.Feature = pFeature
                m_clsSurvey.ActiveForm.Show()
                m_clsSurvey.ActiveForm.Recorder_Start()
            Else
                aScreenRectangle = Document_GetActiveScreenCordinates()
                ' Window_Lock shrinks the clip by 5 pixels on each side, so a clip exactly 10
                ' pixels smaller than the map window means the lock is on. An 800 by 600 window
                ' with a 790 by 590 clip counts as locked.
                Dim isLocked As Boolean = System.Windows.Forms.Cursor.Clip.Width = aScreenRectangle.Width - 10 And System.Windows.Forms.Cursor.Clip.Height = aScreenRectangle.Height - 10
                ' The cursor is released so the user can reach the modal dialog, and it is locked
                ' again afterwards without a prompt.
                Window_UnLock()

                aResult = m_clsSurvey.ActiveForm.ShowDialog()

                'Save the feature
                If aResult = Windows.Forms.DialogResult.OK Then
                    Feature_PopulateAttributes(pFeature)
                    pFeature.Store()
                Else
                    ' Any answer other than OK removes the newly created feature.
                    pFeature.Delete()
                End If

                'Restart the cursor listener
                If isLocked Then Window_Lock(False)
            End If

            'Refresh the Focus Map
            CType(My.ArcMap.Document.FocusMap, ESRI.ArcGIS.Carto.IActiveView).PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewGeography, pFeature, Nothing)

        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            'Delete Graphics
            GraphicsContainer_Delete()

            pFeatureClass = Nothing
            pFeature = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Shows the active form modally for an existing feature, with all its current values, nulls
    ''' included, and the Delete button visible. OK writes the form back and stores the feature. An
    ''' Abort result asks for confirmation and then deletes the feature. Any other answer leaves the
    ''' feature untouched.
    ''' </summary>
    Public Sub Feature_EditExisting(ByVal pFeature As ESRI.ArcGIS.Geodatabase.IFeature)
        Dim pGeometry As ESRI.ArcGIS.Geometry.IGeometry
        Dim aResult As Windows.Forms.DialogResult

        Try
            'Store original Geometry
            pGeometry = pFeature.ShapeCopy

            'Populate form values
            Call Form_LoadExisting(pFeature)

            'Make Delete Visible
            m_clsSurvey.ActiveForm.Delete.Visible = True

            'Show the form
            aResult = m_clsSurvey.ActiveForm.ShowDialog()

            'Save the feature
            If aResult = Windows.Forms.DialogResult.OK Then
                ' Store saves the attribute changes.
                Feature_PopulateAttributes(pFeature) 'Repopulate any updated fields
                pFeature.Store()
            ElseIf aResult = Windows.Forms.DialogResult.Abort Then
                'set the delete flag in the db
                If MsgBox("Are you SURE you want to delete this feature?", vbYesNo) = vbYes Then pFeature.Delete()
            Else
                'Do not rollback for now.  The feature already is moved and the attributes should be not modified
            End If

            'Refresh the Focus Map
            CType(My.ArcMap.Document.FocusMap, ESRI.ArcGIS.Carto.IActiveView).PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewAll, pFeature, Nothing)
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            pFeature = Nothing
            pGeometry = Nothing
        End Try
    End Sub
#End Region

#Region "Graphic"
    ''' <summary>
    ''' Replaces everything in the temporary graphics layer with one cyan highlight of geometry. A
    ''' point gets an 8-point X marker, a polyline a 5-point line, and a polygon a diagonal hatch
    ''' with a 5-point outline. Other geometry types clear the layer and add nothing. Errors while
    ''' adding the element are shown in a message box.
    ''' </summary>
    Public Sub Graphic_AddToMap(ByVal map As ESRI.ArcGIS.Carto.IMap, _
                                ByVal geometry As ESRI.ArcGIS.Geometry.IGeometry)
        Dim graphicsContainer As ESRI.ArcGIS.Carto.IGraphicsContainer = GraphicsContainer_Get()
        Dim newElement As ESRI.ArcGIS.Carto.IElement = Nothing

        Dim newColor As ESRI.ArcGIS.Display.IRgbColor = New ESRI.ArcGIS.Display.RgbColor
        newColor.Red = 0
        newColor.Green = 255
        newColor.Blue = 255

        ' Clearing first means only the latest geometry is ever highlighted.
        graphicsContainer.DeleteAllElements()

        If geometry.GeometryType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint Then
            Dim pMarkerElement As ESRI.ArcGIS.Carto.IMarkerElement
            Dim pSimpleMarker As ESRI.ArcGIS.Display.ISimpleMarkerSymbol
            pSimpleMarker = New ESRI.ArcGIS.Display.SimpleMarkerSymbolClass
            pSimpleMarker.Color = newColor
            pSimpleMarker.Outline = True
            pSimpleMarker.OutlineColor = newColor
            pSimpleMarker.Size = 8
            pSimpleMarker.Style = ESRI.ArcGIS.Display.esriSimpleMarkerStyle.esriSMSX
            pMarkerElement = New ESRI.ArcGIS.Carto.MarkerElement
            pMarkerElement.Symbol = pSimpleMarker
            newElement = pMarkerElement
        ElseIf geometry.GeometryType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline Then
            ' Create a line element for the graphic lines
            ' *************************
            Dim lnSymbol As ESRI.ArcGIS.Display.ISimpleLineSymbol
            lnSymbol = New ESRI.ArcGIS.Display.SimpleLineSymbol
            lnSymbol.Color = newColor
            lnSymbol.Style = ESRI.ArcGIS.Display.esriSimpleLineStyle.esriSLSSolid
            lnSymbol.Width = 5

            Dim lnElement As ESRI.ArcGIS.Carto.ILineElement
            lnElement = New ESRI.ArcGIS.Carto.LineElement
            lnElement.Symbol = lnSymbol
            newElement = lnElement
        ElseIf geometry.GeometryType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon Then
            ' Create a polygon element for the input boundary
            ' *************************************************

            ' Create the symbol
            Dim fillSymbol As ESRI.ArcGIS.Display.ISimpleFillSymbol
            fillSymbol = New ESRI.ArcGIS.Display.SimpleFillSymbol
            fillSymbol.Color = newColor
            fillSymbol.Style = ESRI.ArcGIS.Display.esriSimpleFillStyle.esriSFSForwardDiagonal

            Dim outlineSymbol As ESRI.ArcGIS.Display.ISimpleLineSymbol
            outlineSymbol = New ESRI.ArcGIS.Display.SimpleLineSymbol
            outlineSymbol.Color = newColor
            outlineSymbol.Style = ESRI.ArcGIS.Display.esriSimpleLineStyle.esriSLSSolid
            outlineSymbol.Width = 5

            ' Set the element symbol
            fillSymbol.Outline = outlineSymbol

            Dim polygonElement As ESRI.ArcGIS.Carto.IFillShapeElement
            polygonElement = New ESRI.ArcGIS.Carto.PolygonElement
            polygonElement.Symbol = fillSymbol
            newElement = polygonElement
        End If

        ' Add the new element to a graphicsContainer.
        If Not newElement Is Nothing Then
            Try
                newElement.Geometry = geometry
                ' The second argument is the element's z-order.
                graphicsContainer.AddElement(newElement, 0)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.ToString)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Returns the named sublayer of the map's basic graphics layer, creating it when FindLayer
    ''' throws. The default name is the same as GraphicsContainer_Delete's, so both act on the same
    ''' layer.
    ''' </summary>
    Public Function GraphicsContainer_Get(Optional ByVal aName As String = "fentanor_collect") As ESRI.ArcGIS.Carto.IGraphicsContainer
        Dim pGraphicsLayer As ESRI.ArcGIS.Carto.ICompositeGraphicsLayer

        Try
            pGraphicsLayer = My.ArcMap.Document.FocusMap.BasicGraphicsLayer
            Try
                Return pGraphicsLayer.FindLayer(aName)
            Catch ex As Exception
                Return pGraphicsLayer.AddLayer(aName, Nothing)
            End Try
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            pGraphicsLayer = Nothing
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Removes the named graphics sublayer and redraws the whole view. A failure here, such as a
    ''' missing layer, is swallowed and skips the redraw.
    ''' </summary>
    Public Sub GraphicsContainer_Delete(Optional ByVal aName As String = "fentanor_collect")
        Dim pGraphicsLayer As ESRI.ArcGIS.Carto.ICompositeGraphicsLayer
        Try
            pGraphicsLayer = My.ArcMap.Document.FocusMap.BasicGraphicsLayer
            Try
                pGraphicsLayer.DeleteLayer(aName)
                CType(My.ArcMap.Document.FocusMap, ESRI.ArcGIS.Carto.IActiveView).Refresh()
            Catch ex As Exception

            End Try
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            pGraphicsLayer = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Empties the default graphics sublayer but keeps it, unlike GraphicsContainer_Delete, then
    ''' redraws. Any error is ignored.
    ''' </summary>
    Public Sub GraphicsContainer_Clear()
        Try
            GraphicsContainer_Get().DeleteAllElements()
            CType(My.ArcMap.Document.FocusMap, ESRI.ArcGIS.Carto.IActiveView).Refresh()
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Form"
    ''' <summary>
    ''' Stamps the active form with the current time and resets every bound control to its default,
    ''' radio buttons inside group boxes included. Voice recorders also get an empty recording
    ''' loaded. Feature_AddNew calls this before Form_LoadExisting, so feature values can be laid
    ''' over the defaults.
    ''' </summary>
    Public Sub Form_LoadDefaults()
        Dim aItem As Object
        Dim aControl As Control

        Try
            m_clsSurvey.ActiveForm.TimeStamp = Now()

            For Each aItem In m_clsSurvey.ActiveForm.Controls
                If TypeOf aItem Is clsTextbox Then
                    CType(aItem, clsTextbox).Set_Default()
                ElseIf TypeOf aItem Is clsCheckbox Then
                    CType(aItem, clsCheckbox).Set_Default()
                ElseIf TypeOf aItem Is clsRadioButton Then
                    CType(aItem, clsRadioButton).Set_Default()
                ElseIf TypeOf aItem Is clsVoiceRecorder Then
                    CType(aItem, clsVoiceRecorder).Set_Default()
                    CType(aItem, clsVoiceRecorder).Audio_Load("", False)
                ElseIf TypeOf aItem Is GroupBox Then
                    For Each aControl In CType(aItem, GroupBox).Controls
                        If TypeOf aControl Is clsRadioButton Then
                            CType(aControl, clsRadioButton).Set_Default()
                        End If
                    Next
                ElseIf TypeOf aItem Is clsListbox Then
                    CType(aItem, clsListbox).Set_Default()
                ElseIf TypeOf aItem Is clsCombobox Then
                    CType(aItem, clsCombobox).Set_Default()
                End If
            Next
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Copies field values of pFeature into the active form's bound controls. With isNew True, null
    ''' values are skipped so the defaults from Form_LoadDefaults remain, but labels always receive
    ''' the value, nulls included. A voice recorder without a field name shows a warning text
    ''' instead, and its stored path is expanded to a full path before loading.
    ''' </summary>
    Public Sub Form_LoadExisting(ByRef pFeature As ESRI.ArcGIS.Geodatabase.IFeature, Optional ByVal isNew As Boolean = False)
        Dim aItem As Object
        Dim aControl As Object
        Dim fieldName As String
        Dim i As Integer
        Dim fieldValue As Object

        Try
            For Each aItem In m_clsSurvey.ActiveForm.Controls
                If TypeOf aItem Is clsTextbox Then
                    fieldName = CType(aItem, clsTextbox).FieldName
                    If fieldName = "" Then Continue For

                    i = pFeature.Fields.FindField(fieldName)
                    If i = -1 Then Continue For

                    fieldValue = pFeature.Value(i)
                    If isNew And IsDBNull(fieldValue) Then Continue For
                    CType(aItem, clsTextbox).Set_Value(fieldValue)
                ElseIf TypeOf aItem Is clsLabel Then
                    fieldName = CType(aItem, clsLabel).FieldName
                    If fieldName = "" Then Continue For

                    i = pFeature.Fields.FindField(fieldName)
                    If i = -1 Then Continue For

                    fieldValue = pFeature.Value(i)
                    CType(aItem, clsLabel).Set_Value(fieldValue)
                ElseIf TypeOf aItem Is clsCheckbox Then
                    fieldName = CType(aItem, clsCheckbox).FieldName
                    If fieldName = "" Then Continue For

                    i = pFeature.Fields.FindField(fieldName)
                    If i = -1 Then Continue For

                    fieldValue = pFeature.Value(i)
                    If isNew And IsDBNull(fieldValue) Then Continue For
                    CType(aItem, clsCheckbox).Set_Value(fieldValue)
                ElseIf TypeOf aItem Is clsRadioButton Then
                    fieldName = CType(aItem, clsRadioButton).FieldName
                    If fieldName = "" Then Continue For

                    i = pFeature.Fields.FindField(fieldName)
                    If i = -1 Then Continue For

                    fieldValue = pFeature.Value(i)
                    If isNew And IsDBNull(fieldValue) Then Continue For
                    CType(aItem, clsRadioButton).Set_Value(fieldValue)
                ElseIf TypeOf aItem Is clsVoiceRecorder Then
                    fieldName = CType(aItem, clsVoiceRecorder).FieldName
                    If fieldName = "" Then
                        CType(aItem, clsVoiceRecorder).Set_Value("NO VOICE RECORDER FIELD SET!!")
                        Continue For
                    End If

                    i = pFeature.Fields.FindField(fieldName)
                    If i = -1 Then Continue For

                    fieldValue = pFeature.Value(i)
                    If isNew And IsDBNull(fieldValue) Then Continue For
                    ' Only paths without a drive letter are expanded, since aRelativePath stays
                    ' False. voice\a.wav becomes C:\Proj\voice\a.wav when the last template is in
                    ' C:\Proj.
                    fieldValue = FeatureClass_GetFullPath(fieldValue.ToString)
                    CType(aItem, clsVoiceRecorder).Set_Value(fieldValue.ToString)
                    CType(aItem, clsVoiceRecorder).Audio_Load("", False)
                ElseIf TypeOf aItem Is GroupBox Then
                    For Each aControl In CType(aItem, GroupBox).Controls
                        If TypeOf aControl Is clsRadioButton Then
                            fieldName = CType(aControl, clsRadioButton).FieldName
                            If fieldName = "" Then Continue For

                            i = pFeature.Fields.FindField(fieldName)
                            If i = -1 Then Continue For

                            fieldValue = pFeature.Value(i)
                            If isNew And IsDBNull(fieldValue) Then Continue For
                            CType(aControl, clsRadioButton).Set_Value(fieldValue)
                        End If
                    Next
                ElseIf TypeOf aItem Is clsListbox Then
                    fieldName = CType(aItem, clsListbox).FieldName
                    If fieldName = "" Then Continue For

                    i = pFeature.Fields.FindField(fieldName)
                    If i = -1 Then Continue For

                    fieldValue = pFeature.Value(i)
                    If isNew And IsDBNull(fieldValue) Then Continue For
                    CType(aItem, clsListbox).Set_Value(fieldValue)
                ElseIf TypeOf aItem Is clsCombobox Then
                    fieldName = CType(aItem, clsCombobox).FieldName
                    If fieldName = "" Then Continue For

                    i = pFeature.Fields.FindField(fieldName)
                    If i = -1 Then Continue For

                    fieldValue = pFeature.Value(i)
                    If isNew And IsDBNull(fieldValue) Then Continue For
                    CType(aItem, clsCombobox).Set_Value(fieldValue)
                End If
            Next
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
#End Region

#Region "FTP"
    ''' <summary>
    ''' Asks an FTP server for the size of fileUri and treats the file as missing only when the
    ''' server answers that it is unavailable. Success, or any other web error such as a timeout or
    ''' a refused login, gives True.
    ''' </summary>
    Public Function CheckIfFtpFileExists(ByVal fileUri As String) As Boolean
        ' Create runs outside the Try, so an invalid URI throws to the caller.
        Dim request As System.Net.FtpWebRequest = System.Net.FtpWebRequest.Create(fileUri)
        request.Credentials = New System.Net.NetworkCredential("username", "password")
        request.Method = System.Net.WebRequestMethods.Ftp.GetFileSize
        Try
            Dim response As System.Net.FtpWebResponse = request.GetResponse()
            response.Close()
        Catch ex As System.Net.WebException
            Dim response As System.Net.FtpWebResponse = ex.Response
            If response IsNot Nothing AndAlso System.Net.FtpStatusCode.ActionNotTakenFileUnavailable = response.StatusCode Then Return False
        End Try
        Return True
    End Function
#End Region

#Region "Cursor"
    ''' <summary>
    ''' Confines the cursor to the map window shrunk by 5 pixels on each side, sets LockTheWindow
    ''' and makes the collect-data tool current. With promptUser, the user may cancel, which leaves
    ''' everything unchanged.
    ''' </summary>
    Public Sub Window_Lock(Optional ByVal promptUser As Boolean = True)
        Try
            Dim aMessage As String = "Lock Cursor to Map: Cursor is confined to the map window and all point observations are geo-referenced to the most recent GPS location. PRESS ALT-TAB TO RELEASE."
            If promptUser Then
                If MessageBox.Show(aMessage, "Lock Cursor to Map", MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.Cancel Then Exit Sub
            End If
            LockTheWindow = True 'screen refresh draws on map

            Dim pCBCommand As ESRI.ArcGIS.esriSystem.UID
            Dim pCBTool As ESRI.ArcGIS.Framework.ICommandBars
            Dim pToolbar As ESRI.ArcGIS.Framework.ICommandItem

            pCBTool = My.ArcMap.Application.Document.CommandBars
            pCBCommand = New ESRI.ArcGIS.esriSystem.UID
            pCBCommand.Value = My.ThisAddIn.IDs.toolCollectData
            pToolbar = pCBTool.Find(pCBCommand, False, False)
            ' Making the collect-data tool current sends clicks in the locked map to that tool.
            My.ArcMap.Application.CurrentTool = pToolbar

            Dim myRect As Drawing.Rectangle = Document_GetActiveScreenCordinates()
            ' An 800 by 600 window at (100, 50) gives a clip of 790 by 590 at (105, 55).
            ' Feature_AddNew detects the lock by that 10-pixel difference.
            myRect.Inflate(-5, -5)
            Cursor.Clip = myRect

        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Releases the cursor confinement. LockTheWindow keeps its value, so a later LockWindow call
    ''' with the flag still True clips the cursor again.
    ''' </summary>
    Public Sub Window_UnLock()
        Try
            Cursor.Clip = Nothing
        Catch ex As Exception
            Call Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
#End Region
End Module
