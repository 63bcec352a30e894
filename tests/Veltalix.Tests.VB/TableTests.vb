' Builds two-level and flat column layouts on the grid controls and drives them without a message
' loop: keys are delivered by invoking the protected OnKeyDown handler, and painting by invoking
' OnPaint on a bitmap's Graphics. Each test creates its own grid through NewGrid, which clears the
' columns and calls UpdateColumns so that ColumnSubs, widths and offsets are computed before any
' assertion. The tests then check layout, keyboard navigation, editing with statistics, row
' appending, printing and sheet export against those computed values.
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Veltalix.UI.Table

Public Class TableTests

    ''' <summary>Sends a key to a control as the user's keyboard would.</summary>
    Friend Shared Sub PressKey(ByVal c As Control, ByVal key As Keys)
        ' Reflection reaches the protected handler directly, so the control needs no window handle
        ' or focus for the key to be processed.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, New Object() {New KeyEventArgs(key)})
    End Sub

    ''' <summary>
    ''' The generic parameter lets callers keep the concrete grid type. By default it builds No, a
    ''' "Goods" group of Name and Unit, then Amount and Total; passing False gives four flat columns
    ''' with no Amount.
    ''' </summary>
    Private Shared Function NewGrid(Of T As Table)(ByVal grid As T, Optional ByVal grouped As Boolean = True) As T
        grid.Size = New Size(600, 300)
        grid.Columns.clear()
        If Not grouped Then
            grid.Columns.Add("No", "序号", 40)
            grid.Columns.Add("Name", "名称", 120)
            grid.Columns.Add("Unit", "单位", 60)
            ' The trailing True is what makes ColumnSubs("Total").IsMoney hold in the layout test.
            grid.Columns.Add("Total", "金额", 100, True)
            grid.UpdateColumns()
            Return grid
        End If
        Dim g As New Column With {.Name = "Goods", .Text = "商品"}
        g.Items.Add("Name", "名称", 120)
        g.Items.Add("Unit", "单位", 60)
        grid.Columns.Add("No", "序号", 40)
        grid.Columns.Add(g)
        grid.Columns.Add("Amount", "数量", 80)
        grid.Columns.Add("Total", "金额", 100, True)
        ' Without this call ColumnSubs and the Left offsets are not rebuilt for the columns just
        ' added.
        grid.UpdateColumns()
        Return grid
    End Function

    <Fact>
    Public Sub GroupedAndMoneyColumnsLayOutTheirSubColumns()
        Dim t = NewGrid(New ViewTable)
        Assert.Equal(New String() {"No", "Name", "Unit", "Amount", "Total"}, Enumerable.Range(0, t.ColumnSubs.Count).Select(Function(i) t.ColumnSubs(i).Name).ToArray())
        ' Offsets accumulate the declared widths 40, 120, 60 and 80, so Name starts at 40, Unit at
        ' 160, Amount at 220 and Total at 300.
        Assert.Equal(New Integer() {0, 40, 160, 220, 300}, Enumerable.Range(0, t.ColumnSubs.Count).Select(Function(i) t.ColumnSubs(i).Left).ToArray())
        Assert.Equal(180, t.Columns("Goods").Width)
        ' The money column is laid out at 165 rather than its declared 100, so ColumnsWidth
        ' becomes 300 + 165 = 465.
        Assert.Equal(165, t.ColumnSubs("Total").Width)
        Assert.True(t.ColumnSubs("Total").IsMoney)
        t.Refresh()
        Assert.Equal(465, t.ColumnsWidth)
        ' The group adds a second header row above its sub-columns.
        Assert.Equal(t.HeadUnitHeight * 2, t.HeadsHeight)
        t.Columns("Total").Visible = False
        t.UpdateColumns()
        Assert.Equal(0, t.ColumnSubs("Total").Width)
    End Sub

    <Fact>
    Public Sub SelectionMovesWithTheKeysAndIsReported()
        Dim t = NewGrid(New ViewTable)
        Dim seen As New List(Of Point)
        AddHandler t.ItemSelected, Sub(s, e) seen.Add(New Point(e.ColumnIndex, e.RowIndex))
        t.ItemSelect(1, 0)
        Dim box As Control = t.Controls.OfType(Of System.Windows.Forms.TextBox)().First()
        PressKey(box, Keys.Down)
        PressKey(box, Keys.Right)
        ' Row 1 is the last of the grid's two rows, so this Down moves nothing and raises no third
        ' event.
        PressKey(box, Keys.Down)
        Assert.Equal(2, t.SelectedColumnIndex)
        Assert.Equal(1, t.SelectedRowIndex)
        Assert.Equal(New Point() {New Point(1, 0), New Point(1, 1), New Point(2, 1)}, seen.ToArray())
        ' A hidden column is stepped over both ways.
        t.Columns("Amount").Visible = False
        ' With Amount (index 3) hidden, Right from column 2 lands on Total at 4.
        PressKey(box, Keys.Right)
        Assert.Equal(4, t.SelectedColumnIndex)
        PressKey(box, Keys.Left)
        Assert.Equal(2, t.SelectedColumnIndex)
    End Sub

    <Fact>
    Public Sub ScrollBarsTakeTheValueTheyAreSetTo()
        Dim h As New HorizontalScroll With {.Size = New Size(47, 17), .Min = 0, .Max = 100}
        h.SetScroll(34)
        Assert.Equal(34, h.Value)
        Dim v As New VerticalScroll With {.Size = New Size(17, 200), .Min = 0, .Max = 100}
        ' The slider is sized from DHTBackgroundHeight first, and SetScroll must still leave
        ' exactly the requested value.
        v.Slider = v.DHTBackgroundHeight
        v.SetScroll(50)
        Assert.Equal(50, v.Value)
    End Sub

    <Fact>
    Public Sub ThePopupListFramesTheWholeControlOnAPartialRepaint()
        Dim list As New DataTableList With {.Size = New Size(120, 80)}
        Using bmp As New Bitmap(120, 80), g As Graphics = Graphics.FromImage(bmp)
            ' The clip rectangle covers only the top-left 20×20, yet the border must still reach
            ' the right edge (x 119) and the bottom edge (y 79).
            GetType(Control).GetMethod("OnPaint", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(list, New Object() {New PaintEventArgs(g, New Rectangle(0, 0, 20, 20))})
            Assert.Equal(Color.Orange.ToArgb(), bmp.GetPixel(119, 40).ToArgb())
            Assert.Equal(Color.Orange.ToArgb(), bmp.GetPixel(60, 79).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub AnEditRaisesItemValueChangedAndUpdatesTheStatistics()
        Dim t = NewGrid(New DataTable, False)
        t.Columns(2).IsStatistics = True
        Dim changed As New List(Of Integer)
        AddHandler t.ItemValueChanged, Sub(s, e) changed.Add(e.RowIndex)
        ' A value assigned directly raises no ItemValueChanged, which is why only row 0 is
        ' reported below.
        t.Rows(1)("Unit").Value = "2.5"
        t.ItemSelect(2, 0)
        t.EditBox.Text = "4"
        PressKey(t.EditBox, Keys.Enter)
        Assert.Equal("4", t(2, 0).Value)
        Assert.Equal(3, t.SelectedColumnIndex)
        Assert.Equal(New Integer() {0}, changed.ToArray())
        ' The Unit column's statistic sums 2.5 from row 1 and the edited 4 from row 0, giving 6.5.
        Assert.Equal(6.5, t.Statistics(2).ValueAsDouble)
    End Sub

    <Fact>
    Public Sub EnterPastTheLastRowAddsARow()
        Dim t = NewGrid(New DataTable, False)
        Dim added As Integer = 0
        AddHandler t.RowAdded, Sub(s, e) added += 1
        ' Total is the last column and row 1 the last row, so Enter has nowhere to go but a new
        ' row, and selection wraps to column 0 of row 2.
        t.ItemSelect("Total", 1)
        PressKey(t.EditBox, Keys.Enter)
        Assert.Equal(3, t.Rows.Count)
        Assert.Equal(1, added)
        Assert.Equal(2, t.SelectedRowIndex)
        Assert.Equal(0, t.SelectedColumnIndex)
    End Sub

    <Fact>
    Public Sub PrintOutputDrawsOntoABitmapAndReturnsTheHeightUsed()
        Dim t = NewGrid(New ViewTable)
        t.Rows(0)("Name").Value = "Tea"
        t.Rows(0)("Total").Value = "12.5"
        t.Size = New Size(150, 300)   ' Amount and Total lie off the screen; they print all the same
        Using bmp As New Bitmap(800, 400), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            ' Printing covers two rows at the full ColumnsWidth, so the returned height is the
            ' header height plus 2 × UnitHeight.
            Dim h As Integer = t.PrintOutput(g, New Point(10, 10), 0, 2, t.ColumnsWidth, True)
            Assert.Equal(t.HeadsHeight + 2 * t.UnitHeight, h)
            Dim inked As Integer = 0
            For y As Integer = 10 To 10 + h
                For x As Integer = 10 To 10 + t.ColumnsWidth
                    If bmp.GetPixel(x, y).R < 128 Then inked += 1
                Next
            Next
            Assert.True(inked > 500)
            Dim total As Integer = 0
            ' These bounds stay 2 pixels inside the first data row and inside Total's span (300 to
            ' 465 from the origin), so grid lines are excluded and only the printed "12.5" counts
            ' as ink.
            For y As Integer = 10 + t.HeadsHeight + 2 To 10 + t.HeadsHeight + t.UnitHeight - 2
                For x As Integer = 10 + 302 To 10 + 463
                    If bmp.GetPixel(x, y).R < 128 Then total += 1
                Next
            Next
            Assert.True(total > 10)
            ' The group's own header ends where its sub-columns' begin, measured from the location.
            Assert.True(bmp.GetPixel(60, 10 + t.HeadUnitHeight).R < 128)
        End Using
    End Sub

    <Fact>
    Public Sub SendToExcelWritesTheSheetThroughTheStandIn()
        Dim t = NewGrid(New ViewTable)
        t.Rows(0)("Name").Value = "Tea"
        t.Rows(0)("Total").Value = "12.5"
        Dim out As New StringWriter
        Dim old As TextWriter = Console.Out
        ' The export writes the file path it produced to the console, and the path is read back
        ' from the captured text.
        Console.SetOut(out)
        Try
            t.SendToExcel()
        Finally
            ' Restoring the writer in Finally keeps a failed export from leaving Console
            ' redirected for later tests.
            Console.SetOut(old)
        End Try
        Dim lines() As String = File.ReadAllLines(out.ToString().Trim())
        Assert.Equal("序号" & vbTab & "名称" & vbTab & "单位" & vbTab & "数量" & vbTab & "金额", lines(0))
        ' Only sub-column headers are exported, not the group's; empty No, Unit and Amount cells
        ' become empty fields between tabs.
        Assert.Equal(vbTab & "Tea" & vbTab & vbTab & vbTab & "12.5", lines(1))
    End Sub

End Class
