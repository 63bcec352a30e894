' Hosts one list box inside a control that is four pixels taller than the list and has a two-pixel
' orange frame. The inner list is exposed through the ListBox property.
Imports System.Drawing
Public Class DataTableList
    Public ReadOnly Property ListBox() As ListBox
        Get
            Return ListBox1
        End Get
    End Property
    Private Sub ListBox1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDoubleClick

    End Sub
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged

    End Sub

    Private Sub DataTableList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The four extra pixels leave two above and two below the list for the frame. The height
        ' is set only at load, so a later change to the list's height is not followed.
        Height = ListBox1.Height + 4
    End Sub
    Private Sub DataTableList_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' The frame is drawn round the whole control, whatever part of it is repainted.
        Using newbmp As New Bitmap(Width, Height)
            Using g As Graphics = Graphics.FromImage(newbmp)
                g.Clear(BackColor)
                g.DrawRectangle(Pens.Orange, 0, 0, Width - 1, Height - 1)
                g.DrawRectangle(Pens.Orange, 1, 1, Width - 3, Height - 3)
            End Using
            e.Graphics.DrawImageUnscaled(newbmp, 0, 0)
        End Using
    End Sub

    Private Sub DataTableList_RegionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.RegionChanged

    End Sub
End Class
