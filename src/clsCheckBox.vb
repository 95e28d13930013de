' A Windows Forms checkbox tied by name to a data field, with a Boolean default and XML
' persistence. Text, position, colour, font and field name go out through XMLElement as a
' "checkbox" element. They come back through the XElement constructor's call to ParseFromXML. Size
' is not stored because AutoSize sizes the box to its text. Set_Default, Set_Value, Get_Value and
' Reset are how callers load, read and clear the box's state.
Imports System.Xml
Imports System.Xml.Linq
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports System.Windows.Forms
Imports System.ComponentModel

Public Class clsCheckbox
    Inherits CheckBox

    ''' <summary>
    ''' Name of the data field this box stands for, empty until it is set through the property or
    ''' read from XML.
    ''' </summary>
    Private m_FieldName As String = ""
    ''' <summary>
    ''' This is the checked state that Set_Default applies. It is not part of the XML element, so a
    ''' box rebuilt from XML holds False here until the property is set.
    ''' </summary>
    Private m_DefaultValue As Boolean = False

    Public Sub New()
        MyBase.New()
        MyBase.AutoSize = True
        MyBase.Tag = "Checkbox"
    End Sub
    ''' <summary>
    ''' Position defaults to 0,0. Any exception while setting the base properties goes to
    ''' Error_Catch rather than to the caller.
    ''' </summary>
    Public Sub New(aText As String, Optional aLeft As Integer = 0, Optional aTop As Integer = 0)
        Try
            MyBase.Text = aText
            MyBase.Left = aLeft
            MyBase.Top = aTop
            MyBase.AutoSize = True
            MyBase.Tag = "Checkbox"
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub


    Public Sub New(e As XElement)
        MyBase.New()
        ParseFromXML(e)
        MyBase.AutoSize = True
        MyBase.Tag = "Checkbox"
    End Sub

    Public Shadows Property DefaultValue() As Boolean
        Get
            Return m_DefaultValue
        End Get
        Set(ByVal Value As Boolean)
            m_DefaultValue = Value
        End Set
    End Property

    Public Shadows Property FieldName() As String
        Get
            Return m_FieldName
        End Get
        Set(ByVal Value As String)
            m_FieldName = Value
        End Set
    End Property

    Public Function XMLElement() As XElement  'Writes an XElement representing this object to be saved in the XML file
        Dim e As XElement
        Try
            e = New XElement("checkbox")
            e.Add(New XAttribute("text", Me.Text))
            e.Add(New XAttribute("left", Me.Left))
            e.Add(New XAttribute("top", Me.Top))
            e.Add(New XAttribute("color", ColorTranslator.ToHtml(Me.ForeColor)))
            Dim tc As TypeConverter = TypeDescriptor.GetConverter(GetType(Font))
            e.Add(New XAttribute("font", tc.ConvertToString(Me.Font)))
            e.Add(New XAttribute("fieldName", m_FieldName))
            Return e
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' An absent attribute keeps the current value. A conversion failure part way through stops the
    ''' rest: a bad "top" value, for example, leaves colour, font and field name unread.
    ''' </summary>
    Private Sub ParseFromXML(e As XElement)
        Try
            If e.Attribute("text") IsNot Nothing Then Me.Text = e.Attribute("text").Value
            If e.Attribute("left") IsNot Nothing Then Me.Left = e.Attribute("left").Value
            If e.Attribute("top") IsNot Nothing Then Me.Top = e.Attribute("top").Value
            If e.Attribute("color") IsNot Nothing Then Me.ForeColor = ColorTranslator.FromHtml(e.Attribute("color").Value)
            Dim tc As TypeConverter = TypeDescriptor.GetConverter(GetType(Font))
            If e.Attribute("font") IsNot Nothing Then Me.Font = tc.ConvertFromString(e.Attribute("font").Value)
            If e.Attribute("fieldName") IsNot Nothing Then m_FieldName = e.Attribute("fieldName").Value

        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Public Shadows Sub Set_Default()
        Me.Checked = m_DefaultValue
    End Sub
    ''' <summary>
    ''' aVal goes through implicit Boolean conversion, so True, "True" or any nonzero number checks
    ''' the box, and a value that can't be converted throws.
    ''' </summary>
    Public Shadows Sub Set_Value(aVal As Object)
        Me.Checked = aVal
    End Sub
    ''' <summary>
    ''' Returns the text "True" or "False", not a Boolean, so passing it back to Set_Value relies on
    ''' string-to-Boolean conversion.
    ''' </summary>
    Public Shadows Function Get_Value() As Object
        Return Me.Checked.ToString
    End Function

    ''' <summary>
    ''' Clears the field binding as well as the state, so the box names no field until FieldName is
    ''' set again.
    ''' </summary>
    Public Shadows Sub Reset()
        Me.Checked = False
        Me.m_FieldName = ""
        Me.m_DefaultValue = False
    End Sub
End Class
