' Stand-in for the esriSystem part of the GIS object library the add-in was written for:
' only the types and members the add-in and the host stand-in call.
Namespace ESRI.ArcGIS.esriSystem
    Public Interface IUID
        Property Value As Object
    End Interface

    Public Class UID
        Implements IUID
        Public Property Value As Object Implements IUID.Value
    End Class

    Public Class UIDClass
        Inherits UID
    End Class

    Public Interface IClone
        Function Clone() As IClone
    End Interface

    Public Interface IName
        Function Open() As Object
    End Interface

    Public Structure tagRECT
        Public left, top, right, bottom As Integer
    End Structure
End Namespace
