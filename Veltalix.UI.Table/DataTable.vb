' Turns the inherited Table into an editable grid where one text box sits over the selected cell,
' and list, calendar or lookup-view pickers can be shown under it to fill it. Selecting a cell
' runs OnItemSelected, which first commits the previous cell through EditClose and then loads the
' new cell's value into the box. Enter, a double-click or a picker confirmation goes through
' PressEnter, which copies the open picker's value into the box and moves on to the next edit
' column. Committing writes the text back to the cell, raises ItemValueChanged and rebuilds the
' totals of statistics columns. _ColIndex and _RowIndex name the cell bound to the box and are
' shared by all these steps.
Imports System.Windows.Forms
Imports System.Drawing

Public Class DataTable
    Inherits Table


    Public Event ItemValueChanged(ByVal sender As Object, ByVal e As TableEventArgs)

    Public Event ItemEditBeginning(ByVal sender As Object, ByVal e As TableEventArgs)
    Public Event RowAdded(ByVal sender As Object, ByVal e As TableEventArgs)
    Public Event ItemEditTextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Set false by PressEnter before it writes picker values into the box, and true at the end of
    ''' OnItemSelected; while it is false, text changes don't raise ItemEditTextChanged.
    ''' </summary>
    Private _TextBoxActivity As Boolean
    Private _TextBox As DataTableEdit
    Private _ListBox As DataTableList
    Private _DateBox As DataTableDate
    Private _ViewBox As DataTableView

    ''' <summary>
    ''' Column of the cell bound to the edit box; it and _RowIndex change only in OnItemSelected,
    ''' and only when both incoming indices are non-negative.
    ''' </summary>
    Private _ColIndex As Integer
    Private _RowIndex As Integer

    ''' <summary>
    ''' Each overlay is created hidden at the origin and positioned later. The list and calendar
    ''' send their keys to TextBox_KeyDown like the edit box, so Enter and the arrows act the same
    ''' there, while the lookup view reacts only to Enter.
    ''' </summary>
    Public Sub New()
        [ReadOnly] = False
        _TextBoxActivity = False
        _TextBox = New DataTableEdit
        _TextBox.Location = New Point(0, 0)
        _TextBox.Visible = False
        AddHandler _TextBox.TextBox.KeyDown, AddressOf TextBox_KeyDown
        AddHandler _TextBox.TextBox.TextChanged, AddressOf TextBox1_TextChanged

        Me.Controls.Add(_TextBox)

        _ListBox = New DataTableList
        _ListBox.Location = New Point(0, 0)
        _ListBox.Visible = False
        AddHandler _ListBox.ListBox.MouseDoubleClick, AddressOf ListBox_MouseDoubleClick
        AddHandler _ListBox.ListBox.KeyDown, AddressOf TextBox_KeyDown

        Me.Controls.Add(_ListBox)

        _DateBox = New DataTableDate
        _DateBox.Location = New Point(0, 0)
        _DateBox.Visible = False
        AddHandler _DateBox.DateCalendar.DateChanged, AddressOf MonthCalendar_DateChanged
        AddHandler _DateBox.DateCalendar.DateSelected, AddressOf MonthCalendar1_DateSelected
        AddHandler _DateBox.DateCalendar.KeyDown, AddressOf TextBox_KeyDown
        Me.Controls.Add(_DateBox)

        _ViewBox = New DataTableView
        _ViewBox.Location = New Point(0, 0)
        _ViewBox.Visible = False
        AddHandler _ViewBox.View.KeyDown, AddressOf View_KeyDown
        AddHandler _ViewBox.View.SelectConfirm, AddressOf ViewTable1_SelectConfirm
        Me.Controls.Add(_ViewBox)

        ' The default layout sums columns 2 and 3 into the statistics row and locks column 1
        ' against editing.
        Statistics(0).Value = "合计"
        Me.Columns(2).IsStatistics = True
        Me.Columns(3).IsStatistics = True
        Me.Columns(1).ReadOnly = True
        
        UpdateColumns()

        ' The grid starts with two empty rows.
        Me.Rows.Add()
        Me.Rows.Add()
    End Sub

    Private Sub ViewTable1_SelectConfirm(ByVal sender As Object, ByVal e As TableEventArgs)
        PressEnter()
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If _TextBoxActivity Then
            RaiseEvent ItemEditTextChanged(sender, e)
        End If
    End Sub

    Private Sub MonthCalendar1_DateSelected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DateRangeEventArgs)

        PressEnter()

    End Sub

    Private Sub MonthCalendar_DateChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DateRangeEventArgs)

    End Sub

    Private Sub ListBox_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)


        PressEnter()

    End Sub

    Public ReadOnly Property ViewTable() As ViewTable
        Get
            Return _ViewBox.View
        End Get
    End Property

    Public ReadOnly Property SelectDate() As MonthCalendar
        Get
            Return _DateBox.DateCalendar
        End Get
    End Property


    Public ReadOnly Property SelectList() As ListBox
        Get
            Return _ListBox.ListBox
        End Get
    End Property

    Public ReadOnly Property EditBox() As TextBox
        Get
            Return _TextBox.TextBox
        End Get
    End Property

    ''' <summary>
    ''' Opens the list 2 pixels into the bottom of the edit box, or above the box if it would run
    ''' past the control's bottom. For example, with Bottom 222, Top 200, a list height of 150 and a
    ''' control height of 300, 220 + 150 &gt; 300, so y = 202 - 150 = 52. The list is 17 pixels
    ''' wider than the box.
    ''' </summary>
    Public Sub SelectListShow()

        _ListBox.BringToFront()
        Dim y As Integer = _TextBox.Bottom - 2
        If y + _ListBox.Height > Me.Height Then
            y = _TextBox.Top + 2 - _ListBox.Height
        End If

        _ListBox.SetBounds(_TextBox.Left, y, _TextBox.Width + 17, _ListBox.Height)
        _ListBox.Visible = True

    End Sub


    ''' <summary>
    ''' Uses the same vertical flip as the list. It also right-aligns the calendar to the box when
    ''' left alignment would pass the control's right edge. Its size stays unchanged.
    ''' </summary>
    Public Sub SelectDateShow()
        _DateBox.BringToFront()
        Dim y As Integer = _TextBox.Bottom - 2
        If y + _DateBox.Height > Me.Height Then
            y = _TextBox.Top + 2 - _DateBox.Height
        End If
        Dim x As Integer = _TextBox.Left

        If x + _DateBox.Width > Me.Width Then
            x = _TextBox.Right - _DateBox.Width
        End If

        _DateBox.Location = New Point(x, y)
        _DateBox.Visible = True
    End Sub

    ''' <summary>
    ''' Uses the same placement rules as SelectDateShow, applied to the lookup view.
    ''' </summary>
    Public Sub SelectViewShow()
        _ViewBox.BringToFront()
        Dim y As Integer = _TextBox.Bottom - 2
        If y + _ViewBox.Height > Me.Height Then
            y = _TextBox.Top + 2 - _ViewBox.Height
        End If
        Dim x As Integer = _TextBox.Left

        If x + _ViewBox.Width > Me.Width Then
            x = _TextBox.Right - _ViewBox.Width
        End If

        _ViewBox.Location = New Point(x, y)
        _ViewBox.Visible = True
    End Sub

    ''' <summary>
    ''' When true, no cell accepts edits, and PressEnter stays on the last row instead of appending
    ''' one.
    ''' </summary>
    Public Property [ReadOnly]() As Boolean
    ''' <summary>
    ''' The box is placed from the scroll offsets at selection time, so scrolling commits and closes
    ''' the edit.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseWheel(e)
        EditClose()
    End Sub

    ''' <summary>
    ''' The checks run in order list, calendar, view, so if more than one picker is visible the
    ''' later one's value wins. The chosen next cell is then passed to ItemSelect.
    ''' </summary>
    Private Sub PressEnter()

        _TextBoxActivity = False

        If _ListBox.Visible Then
            _TextBox.TextBox.Text = _ListBox.ListBox.Text
        End If

        If _DateBox.Visible Then
            ' Dates are stored as zero-padded year-month-day text.
            _TextBox.TextBox.Text = _DateBox.DateCalendar.SelectionRange.Start.ToString("yyyy-MM-dd")
        End If

        If _ViewBox.Visible Then
            If _ViewBox.ViewTable1.SelectedRowIndex >= 0 Then
                ' The cell receives the first column of the selected lookup row.
                _TextBox.TextBox.Text = _ViewBox.View.Rows(_ViewBox.View.SelectedRowIndex).Item(0).Value
            End If
        End If

        ' When the resolved column is not to the right of the current one, the move wraps to the
        ' next row. For example, from column 3 of row 4 with a next column of 0, the target is
        ' column 0 of row 5.
        Dim NextColumn As String = ColumnSubs(_ColIndex).Column.NextEditColumn
        Dim col As Integer = GetNextColumnIndex(_ColIndex, NextColumn)
        Dim r As Integer = IIf(col <= _ColIndex, _RowIndex + 1, _RowIndex)

        ' Past the last row, a read-only table clamps to the last row. Otherwise it appends a row,
        ' raises RowAdded with indices 0, 0 and repaints before selecting.
        If r >= Rows.Count Then
            If [ReadOnly] Then
                r = Rows.Count - 1
            Else
                Rows.Add()
                Dim e2 As New TableEventArgs(0, 0, TableEventArgs.EventFromType.None)
                RaiseEvent RowAdded(Me, e2)
                RePaint(CreateGraphics())
            End If
        End If

        ItemSelect(col, r, TableEventArgs.EventFromType.KeyPress)

    End Sub

    ''' <summary>
    ''' Up and Down move inside an open list or view first, and move between table rows only when
    ''' neither is open. The key is suppressed only when a move happened, so at either end it
    ''' reaches the focused control.
    ''' </summary>
    Private Sub TextBox_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Select Case e.KeyCode
            Case Keys.Enter
                PressEnter()
                e.SuppressKeyPress = True
            Case Keys.Up
                If _ListBox.Visible Then
                    If _ListBox.ListBox.SelectedIndex > 0 Then
                        _ListBox.ListBox.SelectedIndex -= 1
                        e.SuppressKeyPress = True
                    End If
                ElseIf _ViewBox.Visible Then
                    Dim r As Integer = _ViewBox.View.SelectedRowIndex
                    Dim c As Integer = _ViewBox.View.SelectedColumnIndex
                    If r > 0 Then
                        If c < 0 Then
                            c = 0
                        End If

                        r -= 1
                        _ViewBox.View.ItemSelect(c, r, TableEventArgs.EventFromType.KeyPress)
                        e.SuppressKeyPress = True
                    End If
                Else
                    If _RowIndex > 0 Then
                        ItemSelect(_ColIndex, _RowIndex - 1, TableEventArgs.EventFromType.KeyPress)
                        e.SuppressKeyPress = True
                    End If
                End If
            Case Keys.Down
                If _ListBox.Visible Then
                    If _ListBox.ListBox.SelectedIndex < _ListBox.ListBox.Items.Count - 1 Then
                        _ListBox.ListBox.SelectedIndex += 1
                        e.SuppressKeyPress = True
                    End If
                ElseIf _ViewBox.Visible Then
                    Dim r As Integer = _ViewBox.View.SelectedRowIndex
                    Dim c As Integer = _ViewBox.View.SelectedColumnIndex
                    If r < _ViewBox.View.Rows.Count - 1 Then
                        If c < 0 Then
                            c = 0
                        End If

                        r += 1
                        _ViewBox.View.ItemSelect(c, r, TableEventArgs.EventFromType.KeyPress)
                        e.SuppressKeyPress = True
                    End If
                Else
                    If _RowIndex < Rows.Count - 1 Then
                        ItemSelect(_ColIndex, _RowIndex + 1, TableEventArgs.EventFromType.KeyPress)
                        e.SuppressKeyPress = True
                    End If
                End If
            ' Left leaves the cell only with the caret at the start of the text, and Right only
            ' with it at the end, so the arrows still move within text; both also need a
            ' neighbouring column to exist.
            Case Keys.Left
                Dim index As Integer = GetBeforeColumnIndex(_ColIndex)
                If index < _ColIndex And _TextBox.TextBox.SelectionStart = 0 Then
                    ItemSelect(_ColIndex - 1, _RowIndex, TableEventArgs.EventFromType.KeyPress)
                    e.SuppressKeyPress = True
                End If

            Case Keys.Right
                Dim index As Integer = GetNextColumnIndex(_ColIndex)
                If index > _ColIndex And _TextBox.TextBox.SelectionStart = _TextBox.TextBox.Text.Length Then
                    ItemSelect(_ColIndex + 1, _RowIndex, TableEventArgs.EventFromType.KeyPress)
                    e.SuppressKeyPress = True
                End If
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Moving the pointer off the body commits and closes the edit.
    ''' </summary>
    Protected Overrides Sub OnMouseObjectChanged(ByVal e As Veltalix.UI.Table.Table.MouseOverObject)
        MyBase.OnMouseObjectChanged(e)
        If e <> MouseOverObject.Body Then
            EditClose()
        End If


    End Sub

    ''' <summary>
    ''' The box is written back only when no column, row or table read-only flag is set. The value
    ''' is stored before ItemValueChanged, so a handler setting Suppress only keeps the overlays
    ''' open and skips the total and repaint. Read-only cells just hide the box.
    ''' </summary>
    Private Sub EditClose()
        If _TextBox.Visible Then
            If Not (Columns(_ColIndex).ReadOnly Or Rows(_RowIndex).ReadOnly Or [ReadOnly]) Then
                Me(_ColIndex, _RowIndex).Value = _TextBox.TextBox.Text
                Dim Tea As New TableEventArgs(_ColIndex, _RowIndex, TableEventArgs.EventFromType.None)
                RaiseEvent ItemValueChanged(Me, Tea)

                If Not Tea.Suppress Then
                    If Columns(_ColIndex).IsStatistics Then
                        ' The total restarts from zero on every commit and is summed over all
                        ' rows; for example, 2.5 and 4 give 6.5.
                        Statistics(_ColIndex).ValueAsDouble = 0
                        Dim i As Integer
                        For i = 0 To Rows.Count - 1
                            Statistics(_ColIndex).ValueAsDouble += Rows(i)(_ColIndex).ValueAsDouble
                        Next
                    End If

                    RePaint(CreateGraphics())
                    _TextBox.Visible = False
                    _ListBox.Visible = False
                    _DateBox.Visible = False
                    _ViewBox.Visible = False

                    ' This processes pending window messages so the repaint and hidden overlays
                    ' take effect before the next selection continues.
                    Application.DoEvents()
                End If
            Else
                _TextBox.Visible = False
                Application.DoEvents()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A row index at or past Rows.Count is marked suppressed and gets no editing setup. Otherwise
    ''' the previous edit is committed first, and negative indices still commit but open no box.
    ''' </summary>
    Protected Overrides Sub OnItemSelected(ByVal sender As Object, ByVal e As TableEventArgs)
        If e.RowIndex >= Rows.Count Then
            e.Suppress = True
        Else

            EditClose()

            If (e.ColumnIndex >= 0) And (e.RowIndex >= 0) Then
                _ColIndex = e.ColumnIndex
                _RowIndex = e.RowIndex

                ' The whole text is preselected so typing replaces the value.
                _TextBox.TextBox.Text = Me(_ColIndex, _RowIndex).Value

                _TextBox.TextBox.SelectionStart = 0
                _TextBox.TextBox.SelectionLength = _TextBox.TextBox.TextLength

                _TextBox.TextBox.ReadOnly = Columns(_ColIndex).ReadOnly Or Rows(_RowIndex).ReadOnly Or [ReadOnly]

                ' The box is one pixel larger than the cell and placed by scroll offsets, with the
                ' vertical one counted in rows. For example, heads 20, unit 18, row 5 and
                ' VerticalScroll.Value 2 give a top of 20 + 3 * 18 = 74.
                _TextBox.SetBounds(ColumnSubs(e.ColumnIndex).Left - HorizontalScroll.Value, HeadsHeight + (e.RowIndex - VerticalScroll.Value) * UnitHeight, ColumnSubs(e.ColumnIndex).Width + 1, UnitHeight + 1)
                _TextBox.Visible = True

                Dim e2 As New TableEventArgs(_ColIndex, _RowIndex, TableEventArgs.EventFromType.None)
                RaiseEvent ItemEditBeginning(Me, e2)

                _TextBox.TextBox.Focus()
            End If
        End If


        MyBase.OnItemSelected(sender, e)
        ' Enabled only after the value has been loaded and the base handler has run.
        _TextBoxActivity = True

    End Sub

    Private Sub DataTable_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'DataTable
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.Name = "DataTable"
        Me.ResumeLayout(False)
    End Sub

    Private Sub DataTableList1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    ''' <summary>
    ''' The lookup view confirms on Enter; other keys are left to the view.
    ''' </summary>
    Private Sub View_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Enter
                PressEnter()
                e.SuppressKeyPress = True
        End Select
    End Sub
End Class
