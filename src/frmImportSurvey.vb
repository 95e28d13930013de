''' <summary>
''' Lets the user pick the forms and the real-time properties to merge from an imported survey.
''' </summary>
Public Class frmImportSurvey
    Inherits System.Windows.Forms.Form

    Friend WithEvents ListBox1 As New ListBox
    Friend WithEvents btnOK As New Button
    Friend WithEvents btnCancel As New Button

    Public Sub New()
        Me.Text = "Import Survey"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(260, 280)

        ListBox1.SetBounds(12, 12, 236, 225)
        ' Several entries can be chosen with Shift and Ctrl, and the list starts empty here.
        ListBox1.SelectionMode = SelectionMode.MultiExtended

        btnOK.SetBounds(92, 245, 75, 23)
        btnOK.Text = "OK"
        ' Each button's DialogResult closes a modal dialog with that result, and Enter and Esc map
        ' to OK and Cancel through AcceptButton and CancelButton.
        btnOK.DialogResult = DialogResult.OK
        btnCancel.SetBounds(173, 245, 75, 23)
        btnCancel.Text = "Cancel"
        btnCancel.DialogResult = DialogResult.Cancel
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel

        Me.Controls.AddRange(New Control() {ListBox1, btnOK, btnCancel})
    End Sub
End Class
