' Wraps one text box in a control that paints its own two-pixel frame and keeps the box vertically
' centred. The frame is gray while the box is read-only and orange while it is editable, on a
' background matching the box. Callers reach the box through the TextBox property.
Imports System.Drawing
Public Class DataTableEdit
    Public ReadOnly Property TextBox() As TextBox
        Get
            Return TextBox1
        End Get
    End Property
    Private Sub TextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.GotFocus
        ' The input method is set to half-width katakana each time the box gains focus.
        TextBox1.ImeMode = Windows.Forms.ImeMode.KatakanaHalf
    End Sub
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown

    End Sub
    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus

    End Sub
    Private Sub TextBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox1.MouseDown

    End Sub
    Private Sub TextBox1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox1.MouseWheel

    End Sub
    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub
    Private Sub DataTableEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub DataTableEdit_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' The frame is drawn off-screen and then copied in one call. With Width 100 the two
        ' rectangles cover columns 0 to 99 and 1 to 98, so the frame is two pixels thick.
        Using newbmp As New Bitmap(Width, Height)
            Using g1 As Graphics = Graphics.FromImage(newbmp)
                g1.Clear(TextBox1.BackColor)
                If TextBox.ReadOnly = True Then
                    g1.DrawRectangle(Pens.Gray, 0, 0, Width - 1, Height - 1)
                    g1.DrawRectangle(Pens.Gray, 1, 1, Width - 3, Height - 3)
                Else
                    g1.DrawRectangle(Pens.Orange, 0, 0, Width - 1, Height - 1)
                    g1.DrawRectangle(Pens.Orange, 1, 1, Width - 3, Height - 3)
                End If
            End Using
            e.Graphics.DrawImageUnscaled(newbmp, 0, 0)
        End Using
    End Sub

    Private Sub DataTableEdit_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Integer division rounds down, so Height 25 and a box 20 high give Top 2.
        TextBox1.Top = (Height - TextBox1.Height) \ 2
    End Sub
End Class
