' Wraps a MonthCalendar as a pop-up picker. On load it sizes itself to the calendar plus 2 pixels
' per side, and it paints a double orange border in that margin. Its own calendar handlers are
' empty; an owner reaches the calendar through DateCalendar.
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.ComponentModel

Partial Public Class DataTableDate
    Inherits UserControl

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public ReadOnly Property DateCalendar() As MonthCalendar
        Get
            Return MonthCalendar1
        End Get

    End Property

    ''' <summary>
    ''' The extra 4 pixels leave a 2-pixel margin on each side for the two 1-pixel border
    ''' rectangles.
    ''' </summary>
    Private Sub DataTableDate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Height = MonthCalendar1.Height + 4
        Me.Width = MonthCalendar1.Width + 4

    End Sub

    ''' <summary>
    ''' The border is drawn on an off-screen bitmap and copied in one step; the inner rectangle is
    ''' inset by one pixel so both lines fit the margin.
    ''' </summary>
    Private Sub DataTableDate_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Using bm As New Bitmap(Width, Height)
            Using g As Graphics = Graphics.FromImage(bm)
                g.Clear(Me.BackColor)
                g.DrawRectangle(Pens.Orange, 0, 0, Width - 1, Height - 1)
                g.DrawRectangle(Pens.Orange, 1, 1, Width - 3, Height - 3)
                 
            End Using

            e.Graphics.DrawImageUnscaled(bm, 0, 0)
        End Using

    End Sub

    Private Sub MonthCalendar1_DateChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar1.DateChanged

    End Sub

    Private Sub MonthCalendar1_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar1.DateSelected
    End Sub


End Class
