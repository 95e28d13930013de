''' <summary>
''' The three GUIDs identify this class, its interface and its events to COM, so changing any of
''' them breaks existing COM registrations.
''' </summary>
<ComClass(clsSurvey.ClassId, clsSurvey.InterfaceId, clsSurvey.EventsId)> _
Public Class clsSurvey
    Implements IDisposable
#Region "COM GUIDs"
    Public Const ClassId As String = "a0a96650-9f2f-4d6c-bcbd-cce6be37c43a"
    Public Const InterfaceId As String = "9db24aa4-be3a-4479-ae22-c902ebbbea00"
    Public Const EventsId As String = "194e7bdc-5088-46e1-aa6b-d31d4fdb427b"
#End Region
#Region "class members"
    Private m_Name As String = "New Survey"
    Private m_clsRealTime As New clsRealTime
    Private m_FormCollection As New Collection
    Private m_ActiveForm As clsForm = Nothing
    Private m_ScrollBars As Boolean = True
    Private m_StatusBar As Boolean = True
#End Region
    Public Sub New()
        m_UpdateToolbarCombobox = True
    End Sub
    Public Sub New(ByVal e As XElement)
        ParseFromXML(e)
    End Sub

#Region "Survey Properties"
    ''' <summary>
    ''' Builds the saved form of the survey: the name, then the realTime element, then every form
    ''' inside a "forms" element. On error the problem is reported and the element built so far is
    ''' still returned.
    ''' </summary>
    Public Function XMLElement() As XElement
        Dim thisElement As New XElement("fentaNor")
        Try
            m_UpdateToolbarCombobox = True
            thisElement.Add(New XAttribute("name", m_Name)) 'write the name

            thisElement.Add(m_clsRealTime.XMLElement) 'write the realTime properties

            Dim formElement As New XElement("forms")
            For Each frmSettings As clsForm In m_FormCollection
                formElement.Add(frmSettings.XMLElement)
            Next
            thisElement.Add(formElement)
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
        Return thisElement
    End Function

    ''' <summary>
    ''' With isNew True this replaces the whole survey from the XML. With isNew False it asks which
    ''' items to import and merges only those into the current survey.
    ''' </summary>
    Public Sub ParseFromXML(ByVal e As XElement, Optional ByVal isNew As Boolean = True)
        Try
            'Get the name
            If Not e.Attribute("name") Is Nothing Then m_Name = e.Attribute("name").Value
            ' The flag is read back from the application's status bar, so m_StatusBar holds what
            ' is actually shown.
            If Not e.Element("statusBarVisible") Is Nothing Then My.ArcMap.Application.StatusBar.Visible = CBool(e.Element("statusBarVisible").Value) : m_StatusBar = My.ArcMap.Application.StatusBar.Visible
            If Not isNew Then 'is it importing a templated?
                Dim frm As New frmImportSurvey
                frm.ListBox1.Items.Clear()
                ' This label is compared by text below, so both strings must stay the same.
                frm.ListBox1.Items.Add("RealTime Properties")

                For Each forms As XElement In e.Elements
                    For Each form As XElement In forms.Elements
                        If Not form.Attribute("name") Is Nothing Then frm.ListBox1.Items.Add(form.Attribute("name").Value)
                    Next
                Next
                ' Cancelling returns before anything is changed.
                If frm.ShowDialog = Windows.Forms.DialogResult.Cancel Then frm.Dispose() : Exit Sub

                For Each itm In frm.ListBox1.SelectedItems
                    If itm.ToString = "RealTime Properties" Then
                        ' The old realTime object is disposed before it is replaced.
                        m_clsRealTime.Dispose() : m_clsRealTime = Nothing
                        m_clsRealTime = New clsRealTime(e.Element("realTime"))
                    End If
                Next

                For Each form As XElement In e.Elements("forms").Elements("form")
                    If Not form.Attribute("name") Is Nothing Then
                        For Each itm In frm.ListBox1.SelectedItems
                            ' Form_AddExisting renames on a name clash, so an imported form never
                            ' replaces an existing one.
                            If itm.ToString = form.Attribute("name").Value Then Form_AddExisting(New clsForm(form))
                        Next
                    End If
                Next
                frm.Dispose()
            Else 'Or input a survey
                ' Existing forms are dropped when a survey is loaded, and the first loaded form
                ' becomes the active one.
                m_FormCollection = New Collection
                m_ActiveForm = Nothing

                'Get realTime object
                m_clsRealTime.Dispose() : m_clsRealTime = Nothing
                m_clsRealTime = New clsRealTime(e.Element("realTime"))

                For Each form As XElement In e.Elements("forms").Elements("form")
                    Form_AddExisting(New clsForm(form))
                Next
            End If
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub
#End Region

#Region "RealTime Properties"
    Public ReadOnly Property RealTime() As clsRealTime
        Get
            Return m_clsRealTime
        End Get
    End Property
#End Region

#Region "Form Collection"
    ''' <summary>
    ''' Returns Nothing for an unknown name. Collection keys are compared without regard to case.
    ''' </summary>
    ReadOnly Property Form(ByVal formName As String) As clsForm
        Get
            If m_FormCollection.Contains(formName) Then
                Return m_FormCollection.Item(formName)
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' This is the live collection, not a copy.
    ''' </summary>
    ReadOnly Property Forms() As Collection
        Get
            Return m_FormCollection
        End Get
    End Property

    Property ActiveForm() As clsForm
        Get
            Return m_ActiveForm
        End Get
        Set(ByVal aForm As clsForm)
            m_ActiveForm = aForm
        End Set
    End Property

    ''' <summary>
    ''' Clashing names get a counter appended to the original name. For example, if "Form1" and
    ''' "Form11" already exist, the new form becomes "Form12".
    ''' </summary>
    Sub Form_AddExisting(ByVal aForm As clsForm)
        'This is used when importing a survey
        Dim originalName As String = aForm.Text
        Dim count As Integer = 1
        Do While m_FormCollection.Contains(aForm.Text)
            aForm.Text = originalName & count
            count += 1
        Loop
        m_FormCollection.Add(aForm, aForm.Text)

        ' The first form added becomes the active form.
        If m_ActiveForm Is Nothing Then m_ActiveForm = aForm
    End Sub

    Function Form_AddNew() As clsForm
        Try
            'Create a new name
            Dim NewName As String = "Form"
            ' With n forms, at most n of the n+2 candidate names can be taken, so a free name is
            ' always found. For example, if Form1 and Form2 exist, the new form is Form3.
            For id As Integer = 1 To m_FormCollection.Count + 2
                If Not m_FormCollection.Contains(NewName & id.ToString) Then
                    NewName &= id.ToString
                    Exit For
                End If
            Next
            Dim ThisForm As New clsForm(NewName)

            'Add the Template to the collection
            m_FormCollection.Add(ThisForm, NewName)
            'Activate the item; Updated the toolbar
            If m_ActiveForm Is Nothing Then m_ActiveForm = ThisForm
            m_UpdateToolbarCombobox = True
            Return ThisForm
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Collection keys cannot be changed in place, so the form is removed and added again under its
    ''' new name. The returned name can differ from newName if that name is already taken. An empty
    ''' string means the rename failed.
    ''' </summary>
    Function Form_Rename(ByVal oldName As String, ByVal newName As String) As String
        'MODIFY THIS FUNCTION IF ADDING ANOTHER PROPERTY TO THIS CLASS THAT HAS A KEY (Like a template)
        Try
            Dim ThisForm As clsForm = m_FormCollection.Item(oldName) 'get form with the old name
            ThisForm.Text = newName 'rename the object
            ' Text is set first, and the delete uses oldName, so the key being removed is the old
            ' one.
            Form_Delete(oldName) 'delete the object
            Form_AddExisting(ThisForm) 'add the object with the new name

            'Update buttons that reference this Survey
            Button_Rename(oldName, ThisForm.Text)
            m_UpdateToolbarCombobox = True
            Return ThisForm.Text
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns True even when no form has that name.
    ''' </summary>
    Function Form_Delete(ByVal formName As String) As Boolean
        Try
            If m_FormCollection.Contains(formName) Then
                m_FormCollection.Remove(formName)
            End If
            m_UpdateToolbarCombobox = True 'Update Toolbar
            Return True  'Success
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Dispose Objects"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

            End If

            ' The realTime object is disposed on the first call only.
            m_clsRealTime.Dispose()
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region
End Class
