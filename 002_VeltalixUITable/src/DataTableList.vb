Imports System.Drawing
''' <summary>
''' List box inside a two-pixel orange frame. The list sits at (2,2).
''' </summary>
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
        ' Height follows the list box plus 2 pixels of frame above and below, e.g. 100 gives 104.
        ' This is set only on Load.
        Height = ListBox1.Height + 4
    End Sub
    Private Sub DataTableList_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' The frame is sized from the clip rectangle, not the whole control.
        Using newbmp As New Bitmap(e.ClipRectangle.Width, e.ClipRectangle.Height)
            Using g As Graphics = Graphics.FromImage(newbmp)
                g.Clear(BackColor)
                g.DrawRectangle(Pens.Orange, 0, 0, e.ClipRectangle.Width - 1, e.ClipRectangle.Height - 1)
                g.DrawRectangle(Pens.Orange, 1, 1, e.ClipRectangle.Width - 3, e.ClipRectangle.Height - 3)
            End Using
            e.Graphics.DrawImageUnscaled(newbmp, 0, 0)
        End Using
    End Sub

    Private Sub DataTableList_RegionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.RegionChanged

    End Sub
End Class
