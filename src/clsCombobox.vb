' A drop-down list tied by name to a data field whose items are ValueDescriptionPair objects, with
' a default value and XML persistence. XMLElement writes position, width, colour, font, field name
' and default value as a "combobox" element. The XElement constructor sets the list style first,
' then lets ParseFromXML read those attributes back. Get_Value returns the selected pair's Value,
' Set_Value selects through SelectedValue, and Set_Default hands the stored default to
' ValueDescriptionPair_Select.
Imports System.Xml
Imports System.Xml.Linq
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports System.Windows.Forms
Imports System.ComponentModel

Public Class clsCombobox
    Inherits ComboBox

    Private m_FieldName As String = ""
    ''' <summary>
    ''' Empty means there is no default, and Set_Default then leaves the selection unchanged.
    ''' </summary>
    Private m_DefaultValue As String = ""
    

    Public Sub New()
        MyBase.New()
        MyBase.Tag = "Combobox"
    End Sub

    ''' <summary>
    ''' Width defaults to 50 and position to 0,0. Any exception while setting these goes to
    ''' Error_Catch rather than to the caller.
    ''' </summary>
    Public Sub New(aText As String, Optional aLeft As Integer = 0, Optional aTop As Integer = 0, Optional aWidth As Integer = 50)
        Try
            MyBase.Text = aText
            MyBase.Left = aLeft
            MyBase.Top = aTop
            MyBase.Width = aWidth
            MyBase.DropDownStyle = ComboBoxStyle.DropDownList
            MyBase.Tag = "Combobox"
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Public Sub New(e As XElement)
        MyBase.New()
        MyBase.DropDownStyle = ComboBoxStyle.DropDownList
        ParseFromXML(e)
        MyBase.Tag = "Combobox"
    End Sub

    Public Shadows Property DefaultValue() As String
        Get
            Return m_DefaultValue
        End Get
        Set(ByVal Value As String)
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

    ''' <summary>
    ''' Text is not written. The shown choice comes from the items and the default value, not from
    ''' stored text.
    ''' </summary>
    Public Function XMLElement() As XElement  'Writes an XElement representing this object to be saved in the XML file
        Dim e As XElement
        Try
            e = New XElement("combobox")
            e.Add(New XAttribute("left", Me.Left))
            e.Add(New XAttribute("top", Me.Top))
            e.Add(New XAttribute("width", Me.Width))
            e.Add(New XAttribute("color", ColorTranslator.ToHtml(Me.ForeColor)))
            Dim tc As TypeConverter = TypeDescriptor.GetConverter(GetType(Font))
            e.Add(New XAttribute("font", tc.ConvertToString(Me.Font)))
            e.Add(New XAttribute("fieldName", m_FieldName))
            e.Add(New XAttribute("defaultValue", m_DefaultValue))
            Return e
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Missing attributes keep their current values. The first value that fails to convert skips
    ''' the rest, so a bad "width" leaves fieldName and defaultValue empty on a new box.
    ''' </summary>
    Private Sub ParseFromXML(e As XElement)
        Try
            If e.Attribute("left") IsNot Nothing Then Me.Left = e.Attribute("left").Value
            If e.Attribute("top") IsNot Nothing Then Me.Top = e.Attribute("top").Value
            If e.Attribute("width") IsNot Nothing Then Me.Width = e.Attribute("width").Value
            If e.Attribute("color") IsNot Nothing Then Me.ForeColor = ColorTranslator.FromHtml(e.Attribute("color").Value)
            Dim tc As TypeConverter = TypeDescriptor.GetConverter(GetType(Font))
            If e.Attribute("font") IsNot Nothing Then Me.Font = tc.ConvertFromString(e.Attribute("font").Value)
            If e.Attribute("fieldName") IsNot Nothing Then m_FieldName = e.Attribute("fieldName").Value
            If e.Attribute("defaultValue") IsNot Nothing Then m_DefaultValue = e.Attribute("defaultValue").Value
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Public Shadows Sub Set_Default()
        ' An empty default is the "none" case, so nothing is selected or cleared.
        If m_DefaultValue = "" Then Exit Sub

        ValueDescriptionPair_Select(Me, m_DefaultValue, False)
    End Sub

    Public Shadows Sub Set_Value(aVal As Object)
        ' Selection goes through the list's value binding, so the result depends on the DataSource
        ' and ValueMember the list has at that moment.
        Me.SelectedValue = aVal
    End Sub

    Public Shadows Function Get_Value() As Object
        ' An item must be selected and must be a ValueDescriptionPair. With no selection the cast
        ' yields Nothing and reading Value throws, and any other item type fails the cast.
        Return CType(Me.SelectedItem, ValueDescriptionPair).Value
    End Function

    ''' <summary>
    ''' Dropping the DataSource empties the bound items, so Set_Default and Get_Value have nothing
    ''' to work on until a new source is assigned.
    ''' </summary>
    Public Shadows Sub Reset()
        Me.m_FieldName = ""
        Me.m_DefaultValue = ""
        Me.DataSource = Nothing
    End Sub
End Class
