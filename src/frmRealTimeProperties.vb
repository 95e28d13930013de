' Lets the user choose a colour and width for a shared pen and previews it as a rectangle outline.
' Repainting the form, changing the width and choosing a colour all go through Graphic_Refresh.
' Graphic_Refresh copies the width from cboWidth into m_Pen and then redraws the preview bitmap.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports System.Windows.Forms
Partial Public Class frmRealTimeProperties
    ''' <summary>
    ''' The Pen property returns this same object. The colour dialog and Graphic_Refresh both change
    ''' it in place rather than replacing it.
    ''' </summary>
    Private m_Pen As New Pen(Color.BlueViolet, 2)
    Public Property Pen() As Pen
        Get
            Return m_Pen
        End Get
        Set(ByVal Value As Pen)
            m_Pen = Value
        End Set
    End Property
    Private Sub frmRealTimeProperties_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Graphic_Refresh()
    End Sub

    Private Sub cboWidth_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboWidth.SelectedIndexChanged
        Graphic_Refresh()
    End Sub

    Private Sub pbxPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbxPreview.Click
        Try
            ' The dialog starts at the current colour. Cancelling keeps that colour, but the
            ' preview is still redrawn.
            ColorDialog1.Color = m_Pen.Color
            If (ColorDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                m_Pen.Color = ColorDialog1.Color
            End If
            Graphic_Refresh()
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub

    Private Sub frmRealTimeProperties_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' Any exception is ignored, so showing or hiding the form never raises an error.
        Try
            Document_SetDirty()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Draws the pan-zone outline preview in pbxPreview with the pen's colour at the width chosen in
    ''' cboWidth.
    ''' </summary>
    Public Sub Graphic_Refresh()
        Try
            ' Text that is not numeric keeps the previous width. For example, "3" sets the width
            ' to 3.
            If IsNumeric(cboWidth.Text) Then m_Pen.Width = CSng(cboWidth.Text)
            ' Math.Max keeps both sides at least 1, because Bitmap cannot be created with a zero
            ' size.
            Dim aBitmap As New Bitmap(Math.Max(pbxPreview.Width, 1), Math.Max(pbxPreview.Height, 1))
            Using g As Graphics = Graphics.FromImage(aBitmap)
                g.Clear(Color.White)
                ' The rectangle is inset 8 pixels on each side. A 100x60 preview draws an 84x44
                ' outline, and a width of 0 leaves the preview blank.
                If m_Pen.Width > 0 Then g.DrawRectangle(m_Pen, 8, 8, aBitmap.Width - 16, aBitmap.Height - 16)
            End Using
            pbxPreview.Image = aBitmap
        Catch ex As Exception
            Error_Catch(ex, System.Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

    End Sub
End Class
