' Frames a ViewTable in a two-pixel orange border and sizes itself to stay four pixels larger than
' the table in each direction. Key presses and selection confirmations from the table are raised
' again as this control's own events, with the table as sender. Callers can therefore subscribe
' here instead of on the inner table.
Imports System.Drawing
Public Class DataTableView
    ''' <summary>
    ''' Handlers bound through a DataTableView reference get this event, raised from the table's
    ''' keys, instead of the inherited KeyDown.
    ''' </summary>
    Public Shadows Event KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
    Public Event SelectConfirm(ByVal sender As Object, ByVal e As TableEventArgs)
    Public ReadOnly Property View() As ViewTable
        Get
            Return ViewTable1
        End Get
    End Property
    Private Sub ViewTable1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewTable1.Load

    End Sub
    Private Sub DataTableView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' These three values replace the designer's values (StatisticsVisible True,
        ' HeadUnitHeight 0, UnitHeight 22) at run time.
        ViewTable1.StatisticsVisible = False
        ViewTable1.HeadUnitHeight = 21
        ViewTable1.UnitHeight = 20
        ' Sizing runs after the three settings above, so the frame is measured against the table
        ' as they leave it. ViewTable1_Resize keeps the size in step after that.
        Size = New Size(ViewTable1.Width + 4, ViewTable1.Height + 4)
    End Sub
    Private Sub DataTableView_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Using newbmp As New Bitmap(Width, Height)
            Using g As Graphics = Graphics.FromImage(newbmp)
                g.Clear(BackColor)
                g.DrawRectangle(Pens.Orange, 0, 0, Width - 1, Height - 1)
                g.DrawRectangle(Pens.Orange, 1, 1, Width - 3, Height - 3)
            End Using
            e.Graphics.DrawImageUnscaled(newbmp, 0, 0)
        End Using
    End Sub
    Private Sub ViewTable1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ViewTable1.MouseDoubleClick

    End Sub
    Private Sub ViewTable1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewTable1.Resize
        Size = New Size(ViewTable1.Width + 4, ViewTable1.Height + 4)
    End Sub
    Private Sub ViewTable1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ViewTable1.KeyDown
        RaiseEvent KeyDown(sender, e)
    End Sub
    Private Sub ViewTable1_SelectConfirm(ByVal sender As Object, ByVal e As TableEventArgs) Handles ViewTable1.SelectConfirm
        RaiseEvent SelectConfirm(sender, e)
    End Sub
End Class
