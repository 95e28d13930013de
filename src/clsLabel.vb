''' <summary>
''' Wraps a WinForms label so it can be saved to and rebuilt from a "label" XML element and tied to
''' a named field. XMLElement writes the label's text, position, size, colour, font and field name
''' as attributes. The XElement constructor reads them back through ParseFromXML, then sets AutoSize
''' and the "Label" tag. Set_Value, Get_Value and Set_Default move data only through the Text
''' property.
''' </summary>
Public Class clsLabel
    Inherits Label

    Private m_FieldName As String = ""
    Private m_DefaultValue As String = ""

    Public Sub New()
        MyBase.AutoSize = True
        MyBase.Tag = "Label"
    End Sub

    ''' <summary>
    ''' An exception from setting the properties is passed to Error_Catch with this method's name,
    ''' so the constructor can return a partly set up label instead of failing.
    ''' </summary>
    Public Sub New(aText As String, Optional aLeft As Integer = 0, Optional aTop As Integer = 0)
        Try
            MyBase.Text = aText
            MyBase.Left = aLeft
            MyBase.Top = aTop
            MyBase.AutoSize = True
            MyBase.Tag = "Label"
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Public Sub New(e As XElement)
        ParseFromXML(e)
        MyBase.AutoSize = True
        ' The tag is set after parsing, so it holds "Label" whatever the element contained.
        MyBase.Tag = "Label"
    End Sub

    Public Function XMLElement() As XElement
        Try
            Dim aLabel As New XElement("label")
            aLabel.Add(New XAttribute("text", MyBase.Text))
            aLabel.Add(New XAttribute("left", MyBase.Left))
            aLabel.Add(New XAttribute("top", MyBase.Top))
            aLabel.Add(New XAttribute("width", MyBase.Width))
            aLabel.Add(New XAttribute("height", MyBase.Height))
            ' The colour is stored as its HTML name or #RRGGBB value. ParseFromXML turns it back
            ' into a colour with ColorTranslator.
            aLabel.Add(New XAttribute("color", ColorTranslator.ToHtml(MyBase.ForeColor)))
            ' The Font type converter turns the font into one string, such as family, size and
            ' style, and ParseFromXML reads it back with the same converter.
            Dim sc As System.ComponentModel.TypeConverter = System.ComponentModel.TypeDescriptor.GetConverter(GetType(System.Drawing.Font))
            aLabel.Add(New XAttribute("font", sc.ConvertToString(MyBase.Font)))
            aLabel.Add(New XAttribute("fieldName", m_FieldName))
            Return aLabel
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
        ' Reached only when an exception was caught above, so callers get Nothing instead of an
        ' element.
        Return Nothing
    End Function

    Private Sub ParseFromXML(e As XElement)
        ' Every attribute is optional, and a missing one leaves that property unchanged. A value
        ' CInt cannot convert, such as "abc", throws and jumps to the handler, so the attributes
        ' after it are not applied. A decimal such as "12.6" is rounded to 13.
        Try
            If e.Attribute("text") IsNot Nothing Then
                MyBase.Text = e.Attribute("text").Value
            End If
            If e.Attribute("left") IsNot Nothing Then
                MyBase.Left = CInt(e.Attribute("left").Value)
            End If
            If e.Attribute("top") IsNot Nothing Then
                MyBase.Top = CInt(e.Attribute("top").Value)
            End If
            If e.Attribute("width") IsNot Nothing Then
                MyBase.Width = CInt(e.Attribute("width").Value)
            End If
            If e.Attribute("height") IsNot Nothing Then
                MyBase.Height = CInt(e.Attribute("height").Value)
            End If
            If e.Attribute("color") IsNot Nothing Then
                MyBase.ForeColor = ColorTranslator.FromHtml(e.Attribute("color").Value)
            End If
            Dim sc As System.ComponentModel.TypeConverter = System.ComponentModel.TypeDescriptor.GetConverter(GetType(System.Drawing.Font))
            If e.Attribute("font") IsNot Nothing Then
                MyBase.Font = CType(sc.ConvertFromString(e.Attribute("font").Value), Font)
            End If
            If e.Attribute("fieldName") IsNot Nothing Then
                m_FieldName = e.Attribute("fieldName").Value
            End If
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Property FieldName() As String
        Get
            FieldName = m_FieldName
        End Get
        Set(aVal As String)
            m_FieldName = aVal
        End Set
    End Property

    Property DefaultValue() As String
        Get
            DefaultValue = m_DefaultValue
        End Get
        Set(aVal As String)
            m_DefaultValue = aVal
        End Set
    End Property

    Public Sub Set_Default()
        MyBase.Text = m_DefaultValue
    End Sub

    Public Sub Set_Value(aVal As Object)
        ' aVal must not be Nothing; any other object is shown through its ToString.
        MyBase.Text = aVal.ToString
    End Sub

    Public Function Get_Value() As Object
        Return MyBase.Text
    End Function

    ''' <summary>
    ''' Clears only the field name and default; the text and layout stay as they are.
    ''' </summary>
    Public Sub Reset()
        m_FieldName = ""
        m_DefaultValue = ""
    End Sub

End Class
