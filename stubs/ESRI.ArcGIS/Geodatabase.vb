' Stand-in for the Geodatabase part of the GIS object library the add-in was written for: the
' interfaces and the field, filter and checker classes. Workspaces, feature classes and rows are
' in GeodatabaseData.vb.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase
    Public Enum esriFieldType
        esriFieldTypeSmallInteger = 0
        esriFieldTypeInteger = 1
        esriFieldTypeSingle = 2
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
        esriFieldTypeBlob = 8
        esriFieldTypeRaster = 9
        esriFieldTypeGlobalID = 11
    End Enum

    Public Enum esriDomainType
        esriDTRange = 1
        esriDTCodedValue = 2
    End Enum

    Public Enum esriSpatialRelEnum
        esriSpatialRelIntersects = 1
    End Enum

    Public Enum esriFeatureType
        esriFTSimple = 1
    End Enum

    Public Enum esriSelectionType
        esriSelectionTypeHybrid = 3
    End Enum

    Public Enum esriSelectionOption
        esriSelectionOptionNormal = 1
    End Enum

    Public Interface IWorkspace
        ReadOnly Property PathName As String
    End Interface

    Public Interface IFeatureWorkspace
        Function OpenFeatureClass(name As String) As IFeatureClass
        Function CreateFeatureClass(name As String, fields As IFields, clsid As UID, extClsid As UID, featureType As esriFeatureType, shapeFieldName As String, configKeyword As String) As IFeatureClass
    End Interface

    Public Interface IWorkspaceEdit
        Sub StartEditing(withUndoRedo As Boolean)
        Sub StopEditing(saveEdits As Boolean)
        Sub StartEditOperation()
        Sub StopEditOperation()
        Function IsBeingEdited() As Boolean
        ReadOnly Property IsInEditOperation As Boolean
    End Interface

    Public Interface IWorkspaceFactory
        Function IsWorkspace(fileName As String) As Boolean
        Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace
    End Interface

    Public Interface IDataset
        ReadOnly Property Name As String
        ReadOnly Property Workspace As IWorkspace
        ReadOnly Property FullName As IName
    End Interface

    Public Interface IDatasetName2
        ReadOnly Property Name As String
    End Interface

    Public Interface IGeoDataset
        ReadOnly Property Extent As IEnvelope
        ReadOnly Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IFields
        ReadOnly Property FieldCount As Integer
        ReadOnly Property Field(index As Integer) As IField
        Function FindField(name As String) As Integer
    End Interface

    Public Interface IFieldsEdit
        WriteOnly Property FieldCount_2 As Integer
        WriteOnly Property Field(index As Integer) As IField
    End Interface

    Public Interface IField
        ReadOnly Property Name As String
        ReadOnly Property Type As esriFieldType
        ReadOnly Property Length As Integer
        ReadOnly Property Editable As Boolean
        ReadOnly Property DefaultValue As Object
        ReadOnly Property Domain As IDomain
        Function CheckValue(value As Object) As Boolean
    End Interface

    Public Interface IFieldEdit
        WriteOnly Property Name_2 As String
        WriteOnly Property Type_2 As esriFieldType
    End Interface

    Public Interface IDomain
        ReadOnly Property Type As esriDomainType
    End Interface

    Public Interface ICodedValueDomain
        ReadOnly Property CodeCount As Integer
        ReadOnly Property Name(index As Integer) As String
        ReadOnly Property Value(index As Integer) As Object
    End Interface

    Public Interface IRangeDomain
        ReadOnly Property MinValue As Object
        ReadOnly Property MaxValue As Object
    End Interface

    Public Interface IRow
        Property Value(index As Integer) As Object
        ReadOnly Property Fields As IFields
        ReadOnly Property OID As Integer
        Sub Store()
        Sub Delete()
    End Interface

    Public Interface IRowSubtypes
        Sub InitDefaultValues()
    End Interface

    Public Interface IFeature
        Inherits IRow
        Property Shape As IGeometry
        ReadOnly Property ShapeCopy As IGeometry
    End Interface

    Public Interface ICursor
        Function NextRow() As IRow
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
    End Interface

    Public Interface IQueryFilter
        Property WhereClause As String
        Property OutputSpatialReference(fieldName As String) As ISpatialReference
    End Interface

    Public Interface ISpatialFilter
        Inherits IQueryFilter
        Property Geometry As IGeometry
        Property GeometryField As String
        Property SpatialRel As esriSpatialRelEnum
    End Interface

    Public Interface ISelectionSet
        ReadOnly Property Count As Integer
        Sub Search(filter As IQueryFilter, recycling As Boolean, ByRef cursor As ICursor)
    End Interface

    Public Interface IFeatureClass
        ReadOnly Property ShapeType As esriGeometryType
        ReadOnly Property ShapeFieldName As String
        ReadOnly Property Fields As IFields
        ReadOnly Property AliasName As String
        ReadOnly Property CLSID As UID
        Function FindField(name As String) As Integer
        Function Search(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor
        Function [Select](filter As IQueryFilter, selType As esriSelectionType, selOption As esriSelectionOption, selectionContainer As IWorkspace) As ISelectionSet
        Function CreateFeature() As IFeature
        Function GetFeature(id As Integer) As IFeature
    End Interface

    Public Interface IEnumFieldError
    End Interface

    Public Interface IFieldChecker
        WriteOnly Property ValidateWorkspace As IWorkspace
        Sub Validate(fields As IFields, ByRef errors As IEnumFieldError, ByRef fixedFields As IFields)
    End Interface

    Public Class QueryFilter
        Implements IQueryFilter
        Friend OutputReference As ISpatialReference

        Public Property WhereClause As String Implements IQueryFilter.WhereClause

        ''' <summary>
        ''' The field name is ignored, so one reference serves every field, where ArcGIS keeps an
        ''' output spatial reference for each named field.
        ''' </summary>
        Public Property OutputSpatialReference(fieldName As String) As ISpatialReference Implements IQueryFilter.OutputSpatialReference
            Get
                Return OutputReference
            End Get
            Set(value As ISpatialReference)
                OutputReference = value
            End Set
        End Property
    End Class

    Public Class SpatialFilter
        Inherits QueryFilter
        Implements ISpatialFilter
        Public Property Geometry As IGeometry Implements ISpatialFilter.Geometry
        Public Property GeometryField As String Implements ISpatialFilter.GeometryField
        Public Property SpatialRel As esriSpatialRelEnum Implements ISpatialFilter.SpatialRel
    End Class

    Public Class Fields
        Implements IFields, IFieldsEdit
        Private ReadOnly m_List As New List(Of IField)

        Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
            Get
                Return m_List.Count
            End Get
        End Property

        Public ReadOnly Property Field(index As Integer) As IField Implements IFields.Field
            Get
                Return m_List(index)
            End Get
        End Property

        Friend Function Fld(index As Integer) As Field
            Return CType(m_List(index), Field)
        End Function

        Friend Sub Add(f As IField)
            m_List.Add(f)
        End Sub

        Public Function FindField(name As String) As Integer Implements IFields.FindField
            If String.IsNullOrEmpty(name) Then Return -1
            Return m_List.FindIndex(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Function FindType(type As esriFieldType) As Integer
            Return m_List.FindIndex(Function(f) f.Type = type)
        End Function

        Private WriteOnly Property FieldCount_2 As Integer Implements IFieldsEdit.FieldCount_2
            Set(value As Integer)
                While m_List.Count < value
                    m_List.Add(Nothing)
                End While
                m_List.RemoveRange(value, m_List.Count - value)
            End Set
        End Property

        Private WriteOnly Property SetField(index As Integer) As IField Implements IFieldsEdit.Field
            Set(value As IField)
                m_List(index) = value
            End Set
        End Property

        ' A copy with every field cloned.
        Friend Function Copy() As Fields
            Dim c As New Fields
            For Each f In m_List
                c.Add(CType(CType(f, IClone).Clone(), IField))
            Next
            Return c
        End Function
    End Class

    Public Class Field
        Implements IField, IFieldEdit, IClone
        Public Property Name As String = "" Implements IField.Name
        Public Property Type As esriFieldType = esriFieldType.esriFieldTypeString Implements IField.Type
        Public Property Length As Integer Implements IField.Length
        Public Property DefaultValue As Object = DBNull.Value Implements IField.DefaultValue
        Public Property Domain As IDomain Implements IField.Domain
        Friend IsEditable As Boolean = True
        Friend IsNullable As Boolean = True
        Friend GeometryType As esriGeometryType

        Public ReadOnly Property Editable As Boolean Implements IField.Editable
            Get
                Return IsEditable AndAlso Type <> esriFieldType.esriFieldTypeOID
            End Get
        End Property

        Private WriteOnly Property Name_2 As String Implements IFieldEdit.Name_2
            Set(value As String)
                Name = value
            End Set
        End Property

        Private WriteOnly Property Type_2 As esriFieldType Implements IFieldEdit.Type_2
            Set(value As esriFieldType)
                Type = value
            End Set
        End Property

        Public Function Clone() As IClone Implements IClone.Clone
            Return CType(MemberwiseClone(), IClone)
        End Function

        ' The value in this field's type; Nothing and DBNull give DBNull. Throws when it will not convert.
        Friend Function Convert(value As Object) As Object
            If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
            Select Case Type
                Case esriFieldType.esriFieldTypeSmallInteger : Return CShort(value)
                Case esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeOID : Return CInt(value)
                Case esriFieldType.esriFieldTypeSingle : Return CSng(value)
                Case esriFieldType.esriFieldTypeDouble : Return CDbl(value)
                Case esriFieldType.esriFieldTypeString : Return CStr(value)
                Case esriFieldType.esriFieldTypeDate : Return CDate(value)
            End Select
            Return value
        End Function

        Public Function CheckValue(value As Object) As Boolean Implements IField.CheckValue
            Try
                Dim v = Convert(value)
                If IsDBNull(v) Then Return IsNullable
                Return Not (Type = esriFieldType.esriFieldTypeString AndAlso Length > 0 AndAlso CStr(v).Length > Length)
            Catch
                Return False
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Friend here, so code outside this library cannot create coded value domains as it can with
    ''' ArcGIS's public class.
    ''' </summary>
    Friend Class CodedValueDomain
        Implements IDomain, ICodedValueDomain
        Friend ReadOnly Codes As New List(Of KeyValuePair(Of Object, String))

        Public ReadOnly Property Type As esriDomainType = esriDomainType.esriDTCodedValue Implements IDomain.Type

        Public ReadOnly Property CodeCount As Integer Implements ICodedValueDomain.CodeCount
            Get
                Return Codes.Count
            End Get
        End Property

        Public ReadOnly Property Name(index As Integer) As String Implements ICodedValueDomain.Name
            Get
                Return Codes(index).Value
            End Get
        End Property

        Public ReadOnly Property Value(index As Integer) As Object Implements ICodedValueDomain.Value
            Get
                Return Codes(index).Key
            End Get
        End Property
    End Class

    Friend Class RangeDomain
        Implements IDomain, IRangeDomain
        Public Property MinValue As Object Implements IRangeDomain.MinValue
        Public Property MaxValue As Object Implements IRangeDomain.MaxValue

        Public ReadOnly Property Type As esriDomainType = esriDomainType.esriDTRange Implements IDomain.Type
    End Class

    Public Class FieldChecker
        Implements IFieldChecker
        Private m_Workspace As IWorkspace

        Public WriteOnly Property ValidateWorkspace As IWorkspace Implements IFieldChecker.ValidateWorkspace
            Set(value As IWorkspace)
                m_Workspace = value
            End Set
        End Property

        ' Shapefile field names are cut to the 10 characters a dBASE table holds.
        Public Sub Validate(fields As IFields, ByRef errors As IEnumFieldError, ByRef fixedFields As IFields) Implements IFieldChecker.Validate
            ' Only shapefile names over ten characters are changed here and nothing else is
            ' checked, where ArcGIS's checker also renames reserved words, bad characters and
            ' duplicate names and reports field errors; errors is always Nothing here.
            Dim c = CType(fields, Fields).Copy()
            Dim ws = TryCast(m_Workspace, Workspace)
            For i = 0 To c.FieldCount - 1
                If ws IsNot Nothing AndAlso ws.IsShapefile AndAlso c.Fld(i).Name.Length > 10 Then c.Fld(i).Name = c.Fld(i).Name.Substring(0, 10)
            Next
            errors = Nothing
            fixedFields = c
        End Sub
    End Class
End Namespace
