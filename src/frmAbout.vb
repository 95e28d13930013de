''' <summary>
''' About box: the add-in's name, version, company, author, date and description from My.ThisAddIn.
''' </summary>
Public Class frmAbout
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblDetails As New Label
    Friend WithEvents txtDescription As New TextBox
    Friend WithEvents btnOK As New Button

    Public Sub New()
        Me.Text = "About " & My.ThisAddIn.Name
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        ' CenterParent takes effect when the form is shown with ShowDialog, and the fixed border
        ' with no maximize or minimize box keeps the size set here.
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(360, 230)

        lblDetails.SetBounds(12, 12, 336, 80)
        lblDetails.Text = My.ThisAddIn.Name & vbNewLine & _
                          "Version " & My.ThisAddIn.Version & vbNewLine & _
                          My.ThisAddIn.Company & vbNewLine & _
                          My.ThisAddIn.Author & vbNewLine & _
                          My.ThisAddIn.Date

        txtDescription.SetBounds(12, 98, 336, 90)
        txtDescription.Multiline = True
        ' The box is read-only but multiline, so a long description wraps and can still be
        ' selected and copied.
        txtDescription.ReadOnly = True
        txtDescription.Text = My.ThisAddIn.Description.Trim

        btnOK.SetBounds(273, 196, 75, 23)
        btnOK.Text = "OK"
        ' Clicking OK closes a modal dialog with DialogResult.OK, and Enter does the same through
        ' AcceptButton. With no CancelButton set, Esc does not close this form.
        btnOK.DialogResult = DialogResult.OK
        Me.AcceptButton = btnOK

        Me.Controls.AddRange(New Control() {lblDetails, txtDescription, btnOK})
    End Sub
End Class
