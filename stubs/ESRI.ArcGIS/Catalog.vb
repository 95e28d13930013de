' Stand-in for the Catalog and CatalogUI parts of the GIS object library the add-in was written
' for: the browse dialog is a file dialog that picks the XML file of a feature class inside a
' ".gdb" folder (or a ".shp" where the filter allows shapefiles) and opens that class.
Imports System.IO
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.Catalog
    Public Interface IGxObjectFilter
    End Interface

    Public Class GxFilterFGDBFeatureClasses
        Implements IGxObjectFilter
    End Class

    Public Class GxFilterFeatureClasses
        Implements IGxObjectFilter
    End Class

    Public Interface IGxObject
        ReadOnly Property InternalObjectName As IName
    End Interface

    Public Interface IEnumGxObject
        Sub Reset()
        Function [Next]() As IGxObject
    End Interface

    Friend Class GxObject
        Implements IGxObject
        Public Property InternalObjectName As IName Implements IGxObject.InternalObjectName
    End Class

    Friend Class EnumGxObject
        Implements IEnumGxObject
        Friend ReadOnly Items As New List(Of IGxObject)
        Private m_Index As Integer

        Public Sub Reset() Implements IEnumGxObject.Reset
            m_Index = 0
        End Sub

        Public Function [Next]() As IGxObject Implements IEnumGxObject.Next
            m_Index += 1
            Return If(m_Index <= Items.Count, Items(m_Index - 1), Nothing)
        End Function
    End Class
End Namespace

Namespace ESRI.ArcGIS.CatalogUI
    Public Interface IGxDialog
        Property AllowMultiSelect As Boolean
        Property ObjectFilter As IGxObjectFilter
        Function DoModalOpen(parentWindow As Integer, ByRef selection As IEnumGxObject) As Boolean
    End Interface

    Public Class GxDialog
        Implements IGxDialog
        Public Property AllowMultiSelect As Boolean Implements IGxDialog.AllowMultiSelect
        Public Property ObjectFilter As IGxObjectFilter Implements IGxDialog.ObjectFilter

        ' Asks again until every picked file is a feature class the filter allows, or the user cancels.
        Public Function DoModalOpen(parentWindow As Integer, ByRef selection As IEnumGxObject) As Boolean Implements IGxDialog.DoModalOpen
            ' Only the filter's type matters here. Any other filter, or none, limits the pick to
            ' file geodatabase classes, where the catalog dialog with no filter lists every kind
            ' of item.
            Dim allowShp = TypeOf ObjectFilter Is GxFilterFeatureClasses
            Using d As New OpenFileDialog With {.Title = "Add feature class", .Multiselect = AllowMultiSelect,
                .Filter = If(allowShp, "Feature classes (*.xml in a .gdb folder, *.shp)|*.xml;*.shp", "File geodatabase feature classes (*.xml in a .gdb folder)|*.xml")}
                Do
                    If d.ShowDialog() <> DialogResult.OK Then Return False
                    Dim result As New EnumGxObject
                    Try
                        For Each file In d.FileNames
                            Dim isShp = file.EndsWith(".shp", StringComparison.OrdinalIgnoreCase)
                            If isShp AndAlso Not allowShp Then Throw New IOException(file & " is not a file geodatabase feature class.")
                            Dim factory As IWorkspaceFactory = If(isShp, New DataSourcesFile.ShapefileWorkspaceFactory, CType(New DataSourcesGDB.FileGDBWorkspaceFactory, IWorkspaceFactory))
                            Dim folder = Path.GetDirectoryName(file)
                            If Not factory.IsWorkspace(folder) Then Throw New IOException(file & " is not inside a .gdb folder.")
                            Dim fc = CType(factory.OpenFromFile(folder, parentWindow), IFeatureWorkspace).OpenFeatureClass(Path.GetFileNameWithoutExtension(file))
                            result.Items.Add(New GxObject With {.InternalObjectName = CType(fc, IDataset).FullName})
                        Next
                        selection = result
                        Return True
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, d.Title)
                    End Try
                Loop
            End Using
        End Function
    End Class
End Namespace
