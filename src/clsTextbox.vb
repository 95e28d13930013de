''' <summary>
''' A text box bound to a data field. Every constructor sets Tag to "Textbox".
''' </summary>
Public Class clsTextbox : Inherits TextBox
    Private m_FieldName As String = ""
    Private m_DefaultValue As String = ""
    Private m_FieldType As ESRI.ArcGIS.Geodatabase.esriFieldType
    ''' <summary>
    ''' When min equals max (0 and 0 by default), KeyPress does no numeric or range filtering.
    ''' </summary>
    Private m_ValueRangeMin As Double = 0
    Private m_ValueRangeMax As Double = 0

    Public Sub New()
        Multiline = True
        Tag = "Textbox"
    End Sub
    Public Sub New(ByVal aLeft As Integer, ByVal aTop As Integer, ByVal aWidth As Integer, ByVal aHeight As Integer)
        Try
            Me.Left = aLeft
            Me.Top = aTop
            Me.Width = aWidth
            Me.Height = aHeight
            Multiline = True
            Tag = "Textbox"
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub
    Public Sub New(ByVal e As XElement)
        ParseFromXML(e)
        Multiline = True
        Tag = "Textbox"
    End Sub
    Public Property DefaultValue() As String
        Get
            Return m_DefaultValue
        End Get
        Set(ByVal Value As String)
            m_DefaultValue = Value
        End Set
    End Property
    Public Property FieldName() As String
        Get
            Return m_FieldName
        End Get
        Set(ByVal Value As String)
            m_FieldName = Value
        End Set
    End Property
    Public Property FieldType() As ESRI.ArcGIS.Geodatabase.esriFieldType
        Get
            Return m_FieldType
        End Get
        Set(ByVal Value As ESRI.ArcGIS.Geodatabase.esriFieldType)
            m_FieldType = Value
        End Set
    End Property
    Public Property ValueRangeMin() As Double
        Get
            Return m_ValueRangeMin
        End Get
        Set(ByVal Value As Double)
            m_ValueRangeMin = Value
        End Set
    End Property
    Public Property ValueRangeMax() As Double
        Get
            Return m_ValueRangeMax
        End Get
        Set(ByVal Value As Double)
            m_ValueRangeMax = Value
        End Set
    End Property
    ''' <summary>
    ''' Field type and range are not written, so a reloaded box starts with range 0 to 0 and no
    ''' filtering.
    ''' </summary>
    Public Function XMLElement() As XElement
        Try
            'Persist the location information to the XML Node
            Dim thisElement As New XElement("textbox")
            thisElement.Add(New XAttribute("text", Text))

            thisElement.Add(New XAttribute("left", Left))
            thisElement.Add(New XAttribute("top", Top))
            thisElement.Add(New XAttribute("width", Width))
            thisElement.Add(New XAttribute("height", Height))

            ' The colour is stored by its HTML name or #RRGGBB value so that ColorTranslator can read
            ' it back.
            thisElement.Add(New XAttribute("color", ColorTranslator.ToHtml(ForeColor)))

            ' The font is written as a converter string that ParseFromXML reads back with the same
            ' converter.
            Dim converter As System.ComponentModel.TypeConverter = System.ComponentModel.TypeDescriptor.GetConverter(GetType(System.Drawing.Font))
            thisElement.Add(New XAttribute("font", converter.ConvertToString(Font)))

            thisElement.Add(New XAttribute("fieldName", m_FieldName))
            thisElement.Add(New XAttribute("defaultValue", m_DefaultValue))

            Return thisElement
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
        Return Nothing
    End Function
    Private Sub ParseFromXML(ByVal e As XElement)
        Try
            'Get the location information from the project xml file
            If Not e.Attribute("text") Is Nothing Then Text = e.Attribute("text").Value

            ' If a value is not a whole number, CInt throws and the remaining attributes are
            ' skipped.
            If Not e.Attribute("left") Is Nothing Then Left = CInt(e.Attribute("left").Value)
            If Not e.Attribute("top") Is Nothing Then Top = CInt(e.Attribute("top").Value)
            If Not e.Attribute("width") Is Nothing Then Width = CInt(e.Attribute("width").Value)
            If Not e.Attribute("height") Is Nothing Then Height = CInt(e.Attribute("height").Value)

            If Not e.Attribute("color") Is Nothing Then ForeColor = ColorTranslator.FromHtml(e.Attribute("color").Value)

            Dim converter As System.ComponentModel.TypeConverter = System.ComponentModel.TypeDescriptor.GetConverter(GetType(System.Drawing.Font))
            If Not e.Attribute("font") Is Nothing Then Font = converter.ConvertFromString(e.Attribute("font").Value)

            If Not e.Attribute("fieldName") Is Nothing Then m_FieldName = e.Attribute("fieldName").Value
            If Not e.Attribute("defaultValue") Is Nothing Then m_DefaultValue = e.Attribute("defaultValue").Value
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub
    Sub Set_Default()
        Text = m_DefaultValue
    End Sub
    ''' <summary>
    ''' aVal must not be Nothing.
    ''' </summary>
    Sub Set_Value(ByVal aVal As Object)
        Text = aVal.ToString
    End Sub
    ''' <summary>
    ''' Converts the text according to FieldType. Text that will not convert, including empty text,
    ''' gives Nothing. CInt rounds half to even, so "2.5" gives 2.
    ''' </summary>
    Function Get_Value() As Object
        Try
            If m_FieldType = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble Then Return CDbl(Text)
            If m_FieldType = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger Or m_FieldType = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSmallInteger Then Return CInt(Text)
            Return Text
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The check is made on the text as it would be with the new character typed over the selection.
    ''' For example, with a range of 0 to 100 and text "10", typing "5" at the end gives "105", which
    ''' is rejected. A value below the minimum is rejected only when a further digit, which makes it at
    ''' least ten times larger, would pass the maximum, so with a range of 5 to 60 the "1" of "12" can
    ''' be typed, but with a range of 50 to 100 the "0" of "20" cannot.
    ''' </summary>
    Private Sub clsTextbox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Try
            'Exit if keys is backspace or the min and max is the same
            If e.KeyChar = Chr(Keys.Back) Then Exit Sub
            If m_ValueRangeMax = m_ValueRangeMin Then Exit Sub

            Dim aVal As String = Text.Remove(SelectionStart, SelectionLength).Insert(SelectionStart, e.KeyChar.ToString) 'Text with the new character

            'Verify it is numeric
            If Not IsNumeric(aVal) Then
                e.Handled = True
                Exit Sub
            End If

            'Verify that it is within its range
            If CDbl(aVal) > m_ValueRangeMax Or (CDbl(aVal) < m_ValueRangeMin And CDbl(aVal) * 10 > m_ValueRangeMax) Then e.Handled = True
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub
    ''' <summary>
    ''' Nothing assigned to a Double is 0, so the range becomes 0 to 0 and filtering is switched
    ''' off. FieldType is left unchanged.
    ''' </summary>
    Sub Reset()
        m_FieldName = ""
        m_DefaultValue = ""
        m_ValueRangeMax = Nothing
        m_ValueRangeMin = Nothing
        Text = ""
    End Sub
End Class
