''' <summary>
''' Wraps a WinForms radio button that stands for one choice of a named field and can be saved to
''' and rebuilt from a "radiobutton" XML element. A button is checked when its own Text matches a
''' value, ignoring case, so buttons with different Text can each test the same field value.
''' Get_Value returns the Text that names the choice. Every constructor and Reset leave the button
''' unchecked with AutoSize and AutoCheck on.
''' </summary>
Public Class clsRadioButton
    Inherits RadioButton

    Private m_FieldName As String = ""
    Private m_DefaultValue As String = ""

    Public Sub New()
        MyBase.AutoSize = True
        ' With AutoCheck on, checking this button clears the other radio buttons in the same
        ' container.
        AutoCheck = True
        Checked = False
        MyBase.Tag = "RadioButton"
    End Sub

    Public Sub New(aText As String, Optional aLeft As Integer = 0, Optional aTop As Integer = 0)
        Try
            MyBase.Text = aText
            MyBase.Left = aLeft
            MyBase.Top = aTop
            MyBase.AutoSize = True
            AutoCheck = True
            Checked = False
            MyBase.Tag = "RadioButton"
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Public Sub New(e As XElement)
        ParseFromXML(e)
        MyBase.AutoSize = True
        AutoCheck = True
        ' Checked is forced to False after parsing, so a rebuilt button starts unchecked until
        ' Set_Default or Set_Value runs.
        Checked = False
        MyBase.Tag = "RadioButton"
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
            Dim aRadioButton As New XElement("radiobutton")
            aRadioButton.Add(New XAttribute("text", Text))
            ' Coordinates inside a GroupBox are relative to the box, so the box's offset is added
            ' to save a position on the box's parent. A button at Left 10 in a box at Left 100 is
            ' saved as 110.
            If TypeOf (Parent) Is GroupBox Then
                aRadioButton.Add(New XAttribute("left", Left + Parent.Left))
                aRadioButton.Add(New XAttribute("top", Top + Parent.Top))
            Else
                aRadioButton.Add(New XAttribute("left", Left))
                aRadioButton.Add(New XAttribute("top", Top))
            End If
            ' Width and height are not saved, because AutoSize sizes the button to its text.
            ' The colour is stored as its HTML name or #RRGGBB value.
            aRadioButton.Add(New XAttribute("color", ColorTranslator.ToHtml(ForeColor)))
            Dim sc As System.ComponentModel.TypeConverter = System.ComponentModel.TypeDescriptor.GetConverter(GetType(System.Drawing.Font))
            aRadioButton.Add(New XAttribute("font", sc.ConvertToString(Font)))
            aRadioButton.Add(New XAttribute("fieldName", m_FieldName))
            aRadioButton.Add(New XAttribute("defaultValue", m_DefaultValue))
            Return aRadioButton
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Only text, position, colour, font, field name and default are read, because AutoSize sets
    ''' the size. A non-numeric left or top throws, and the attributes after it are skipped.
    ''' </summary>
    Private Sub ParseFromXML(e As XElement)
        Try
            If e.Attribute("text") IsNot Nothing Then
                Text = e.Attribute("text").Value
            End If
            If e.Attribute("left") IsNot Nothing Then
                Left = CInt(e.Attribute("left").Value)
            End If
            If e.Attribute("top") IsNot Nothing Then
                Top = CInt(e.Attribute("top").Value)
            End If
            If e.Attribute("color") IsNot Nothing Then
                ForeColor = ColorTranslator.FromHtml(e.Attribute("color").Value)
            End If
            Dim sc As System.ComponentModel.TypeConverter = System.ComponentModel.TypeDescriptor.GetConverter(GetType(System.Drawing.Font))
            If e.Attribute("font") IsNot Nothing Then
                Me.Font = CType(sc.ConvertFromString(e.Attribute("font").Value), Font)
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
        ' Case is ignored: a default of "yes" checks a button whose Text is "Yes", and any other
        ' default unchecks it.
        Checked = CBool(m_DefaultValue.ToString.ToLower = Me.Text.ToLower)
    End Sub

    Public Sub Set_Value(aVal As Object)
        ' aVal must not be Nothing. Checking the button here also clears the other buttons in its
        ' container, because AutoCheck is on.
        Checked = CBool(aVal.ToString.ToLower = Me.Text.ToLower)
    End Sub

    Public Function Get_Value() As Object
        ' Returns the choice this button stands for whether or not it is checked; the checked
        ' state is read from Checked.
        Return Me.Text
    End Function

    Public Sub Reset()
        m_FieldName = ""
        m_DefaultValue = ""
        AutoSize = True
        AutoCheck = True
        Checked = False
    End Sub

End Class
