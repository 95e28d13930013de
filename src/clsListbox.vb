''' <summary>
''' Wraps a WinForms list box so its layout, colour, font, field name and default can be written to
''' and read from a "listbox" XML element, and so a record value can be selected and read back. The
''' XElement constructor fills the control through ParseFromXML, and XMLElement writes the same
''' attributes. Set_Default and Get_Value treat the entries as ValueDescriptionPair items, while
''' Set_Value goes through SelectedValue. Reset detaches the data source and clears the field
''' settings.
''' </summary>
Public Class clsListbox
    Inherits ListBox

    Private m_FieldName As String = ""
    Private m_DefaultValue As String = ""

    Public Sub New(Optional aLeft As Integer = 0, Optional aTop As Integer = 0, Optional aWidth As Integer = 50, Optional aHeight As Integer = 50, Optional aList() As String = Nothing)
        Try
            ' A Nothing list becomes an empty array, so the loop adds no items; otherwise each
            ' string is added as given, in order.
            If aList Is Nothing Then aList = New String() {}
            MyBase.Left = aLeft
            MyBase.Top = aTop
            MyBase.Width = aWidth
            MyBase.Height = aHeight
            For Each aString As String In aList
                MyBase.Items.Add(aString)
            Next
            MyBase.Tag = "Listbox"
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Public Sub New(e As XElement)
        ParseFromXML(e)
        MyBase.Tag = "Listbox"
    End Sub

    Property DefaultValue() As String
        Get
            DefaultValue = m_DefaultValue
        End Get
        Set(aVal As String)
            m_DefaultValue = aVal
        End Set
    End Property

    Property FieldName() As String
        Get
            FieldName = m_FieldName
        End Get
        Set(aVal As String)
            m_FieldName = aVal
        End Set
    End Property

    Public Function XMLElement() As XElement
        Try
            Dim aListbox As New XElement("listbox")
            aListbox.Add(New XAttribute("left", MyBase.Left))
            aListbox.Add(New XAttribute("top", MyBase.Top))
            aListbox.Add(New XAttribute("width", MyBase.Width))
            aListbox.Add(New XAttribute("height", MyBase.Height))
            aListbox.Add(New XAttribute("color", ColorTranslator.ToHtml(ForeColor)))
            Dim sc As System.ComponentModel.TypeConverter = System.ComponentModel.TypeDescriptor.GetConverter(GetType(System.Drawing.Font))
            aListbox.Add(New XAttribute("font", sc.ConvertToString(Font)))
            aListbox.Add(New XAttribute("fieldName", m_FieldName))
            ' The default value is saved here, so a rebuilt list box can still apply it in
            ' Set_Default.
            aListbox.Add(New XAttribute("defaultValue", m_DefaultValue))
            Return aListbox
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
        Return Nothing
    End Function

    Private Sub ParseFromXML(e As XElement)
        ' Attributes are applied in the order written. A non-numeric position or size throws, and
        ' the attributes after it, including the font and field name, are skipped.
        Try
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
                ForeColor = ColorTranslator.FromHtml(e.Attribute("color").Value)
            End If
            Dim sc As System.ComponentModel.TypeConverter = System.ComponentModel.TypeDescriptor.GetConverter(GetType(System.Drawing.Font))
            If e.Attribute("font") IsNot Nothing Then
                Font = CType(sc.ConvertFromString(e.Attribute("font").Value), Font)
            End If
            If e.Attribute("fieldName") IsNot Nothing Then
                m_FieldName = e.Attribute("fieldName").Value
            End If
            If e.Attribute("defaultValue") IsNot Nothing Then
                m_DefaultValue = e.Attribute("defaultValue").Value
            End If
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Public Sub Set_Default()
        ' An empty default leaves the current selection unchanged; otherwise
        ' ValueDescriptionPair_Select is given this list, the default and False.
        If m_DefaultValue = "" Then Exit Sub
        ValueDescriptionPair_Select(Me, m_DefaultValue, False)
    End Sub

    Public Sub Set_Value(aVal As Object)
        ' SelectedValue matches aVal against the ValueMember of bound items, so this relies on the
        ' list being bound through DataSource.
        SelectedValue = aVal
    End Sub

    Public Function Get_Value() As Object
        ' Needs a selected item that is a ValueDescriptionPair. With no selection, SelectedItem is
        ' Nothing and reading Value throws.
        Return DirectCast(MyBase.SelectedItem, ValueDescriptionPair).Value
    End Function

    Public Sub Reset()
        m_FieldName = ""
        m_DefaultValue = ""
        DataSource = Nothing
    End Sub

End Class
