' A Windows Forms button that can be saved to and rebuilt from an XML element. XMLElement writes
' text, position, size, foreground colour and font as attributes of a "button" element. The
' XElement constructor passes such an element to ParseFromXML, which reads the same attribute
' names back. Every constructor ends by setting Tag to the string "Button".
Imports System.Xml
Imports System.Xml.Linq
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports System.Windows.Forms
Imports System.ComponentModel

Public Class clsButton
    Inherits Button

    Private m_isActive As Boolean = False

    Public Sub New()
        MyBase.New()
        MyBase.Tag = "Button"
    End Sub
    Public Sub New(aText As String, aLeft As Integer, aTop As Integer, aWidth As Integer, aHeight As Integer)
        MyBase.New()
        MyBase.Text = aText
        MyBase.Left = aLeft
        MyBase.Top = aTop
        MyBase.Width = aWidth
        MyBase.Height = aHeight
        MyBase.Tag = "Button"
    End Sub


    Public Sub New(e As XElement)
        MyBase.New()
        ParseFromXML(e)
        MyBase.Tag = "Button"
    End Sub

    ''' <summary>
    ''' The font goes through the Font TypeConverter, so one attribute string holds family, size and
    ''' style together. If anything throws, the exception and method name go to Error_Catch and
    ''' Nothing is returned, so callers must allow for a missing element.
    ''' </summary>
    Public Function XMLElement() As XElement  'Writes an XElement representing this object to be saved in the XML file
        Dim e As New XElement("button")
        Try
            e.Add(New XAttribute("text", Me.Text))
            e.Add(New XAttribute("left", Me.Left))
            e.Add(New XAttribute("top", Me.Top))
            e.Add(New XAttribute("width", Me.Width))
            e.Add(New XAttribute("height", Me.Height))
            ' The HTML name or #RRGGBB value is stored, and ParseFromXML reads it back with
            ' ColorTranslator.
            e.Add(New XAttribute("color", ColorTranslator.ToHtml(Me.ForeColor)))
            Dim tc As TypeConverter = TypeDescriptor.GetConverter(GetType(Font))
            e.Add(New XAttribute("font", tc.ConvertToString(Me.Font)))
            Return e
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Each attribute is optional, and an absent one keeps the current value. Numbers arrive as
    ''' strings and are converted implicitly, so "12" sets Left to 12 and "12.6" sets it to 13. A
    ''' value that won't convert throws, and every attribute after it in this order is left
    ''' unapplied.
    ''' </summary>
    Private Sub ParseFromXML(e As XElement)
        Try
            If e.Attribute("text") IsNot Nothing Then Me.Text = e.Attribute("text").Value
            If e.Attribute("left") IsNot Nothing Then Me.Left = e.Attribute("left").Value
            If e.Attribute("top") IsNot Nothing Then Me.Top = e.Attribute("top").Value
            If e.Attribute("width") IsNot Nothing Then Me.Width = e.Attribute("width").Value
            If e.Attribute("height") IsNot Nothing Then Me.Height = e.Attribute("height").Value
            If e.Attribute("color") IsNot Nothing Then Me.ForeColor = ColorTranslator.FromHtml(e.Attribute("color").Value)

            Dim tc As TypeConverter = TypeDescriptor.GetConverter(GetType(Font))
            If e.Attribute("font") IsNot Nothing Then Me.Font = tc.ConvertFromString(e.Attribute("font").Value)
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    ''' <summary>
    ''' The getter reads only m_isActive, and formName plays no part in the result.
    ''' </summary>
    Public ReadOnly Property [Active](formName As String) As Boolean
        Get
            Return Me.m_isActive
        End Get
    End Property
End Class
