' Stand-in for the ADF helpers of the GIS object library the add-in was written for: a button
' picture from a bitmap and a colour conversion. BaseClasses and CATIDs are imported by the
' add-in but nothing in them is used.
Imports ESRI.ArcGIS.Display

Namespace ESRI.ArcGIS.ADF.COMSupport
    Public Class OLE
        ' The host shows the returned image on the toolbar item.
        Public Shared Function GetIPictureDispFromBitmap(bitmap As Image) As Object
            Return bitmap
        End Function
    End Class
End Namespace

Namespace ESRI.ArcGIS.ADF.Connection.Local
    Public Class Converter
        Public Shared Function ToRGBColor(color As Color) As IRgbColor
            Return New RgbColor With {.Red = color.R, .Green = color.G, .Blue = color.B, .Transparency = color.A}
        End Function
    End Class
End Namespace

Namespace ESRI.ArcGIS.ADF.BaseClasses
End Namespace

Namespace ESRI.ArcGIS.ADF.CATIDs
End Namespace
