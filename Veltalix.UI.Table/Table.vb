' Draws and drives a scrollable grid with nested column headers, money columns split into
' per-digit cells, and an optional statistics row, all painted by hand. UpdateColumns flattens the
' column tree into ColumnSubs with pixel offsets. UpdateObjectSize then derives the header height
' and the body and scroll bar rectangles, and RePaint draws everything off screen before calling
' RePaintScroll. Mouse handlers sort the pointer into MouseOverObject regions, then scroll, resize
' a column or call ItemSelect, which scrolls the cell into view, raises ItemSelected and lets the
' handler veto the change. PrintOutput and SendToExcel send the same data to a Graphics page or a
' late-bound Excel sheet.
Partial Public Class Table

#Region "属性 表格的外观"

    ''' <summary>
    ''' Raised only from Table_MouseUp, once at the end of a header-divider drag, with column and
    ''' row both set to 0 in the arguments.
    ''' </summary>
    Public Event ColumnWidthChanged(ByVal sender As Object, ByVal e As TableEventArgs)
    ''' <summary>
    ''' Raised through OnItemSelected by ItemSelect and ItemSelectClear. In ItemSelect it fires
    ''' before the new indexes are stored, so a handler can still set Suppress to refuse the change.
    ''' </summary>
    Public Event ItemSelected(ByVal sender As Object, ByVal e As TableEventArgs)

    ''' <summary>
    ''' Hit-test regions, kept both for hovering (MyMouseOver) and for pressing (MyMouseDown). The
    ''' mouse handlers test header, body, horizontal bar and vertical bar in that order, and each
    ''' later match overwrites an earlier one, so a scroll bar match wins over Body on a shared
    ''' edge.
    ''' </summary>
    Protected Enum MouseOverObject
        None = 0
        ScrollLeftButton = 1
        ScrollRightButton = 2
        ScrollUpButton = 3
        ScrollDownButton = 4
        ScrollHorizontal = 5
        ScrollVertical = 6
        HeadLine = 17
        Body = 33
    End Enum

    ''' <summary>
    ''' Number of header rows, copied from MyColumns.MaxDepth on every UpdateObjectSize and used to
    ''' size each header caption.
    ''' </summary>
    Private MyMaxDepth As Integer

    Private MyColumns As ColumnCollection       '用于记录管理所有列,第一级
    ''' <summary>
    ''' Row cells are addressed by position in this list (MyRows(i)(j) with j a sub-column index).
    ''' After any change to MyColumns, UpdateColumns must run before cells are read, drawn or
    ''' selected by index.
    ''' </summary>
    Private MyColumnSubs As ColumnSubCollection '将Columns打开,用于记录管理所有列,(=所有子列的加起来)
    Private MyRows As RowCollection '行的集合
    ''' <summary>
    ''' Sum of the Width of the visible top-level columns. UpdateObjectSize sets it and RePaint sets
    ''' it again; RePaintScroll turns the overflow past MyTableRect.Width into the horizontal scroll
    ''' Max, and PrintOutput divides by it to get its print scale.
    ''' </summary>
    Private MyColumnsWidth As Integer '所有列的宽度之和
    ''' <summary>
    ''' HeadUnitHeight times MyMaxDepth, raised to HeadUnitHeight + 15 when any top-level column is
    ''' a money column. For example, 21 with one level, or 36 once a money column is present.
    ''' </summary>
    Private MyHeadsHeight As Integer '表头的高度

    ''' <summary>
    ''' Drawing colours. They are given their defaults in New and are read only by RePaint and
    ''' RePaintScroll.
    ''' </summary>
    Private MyBorderColor As Color
    Private MyHeadLineColor As Color
    Private MyGridLineColor As Color
    Private MyHeadTopColor As Color
    Private MyHeadBottomColor As Color
    Private MyScrollLightColor As Color
    Private MyScrollDarkColor As Color
    Private MyScrollButtonLightColor As Color
    Private MyScrollButtonDarkColor As Color
    Private MyScrollOverDarkColor As Color
    Private MyScrollOverLightColor As Color
    Private MyFont As Font

    ''' <summary>
    ''' Row slot count from the last RePaint; it is written here but only LineCount is passed on to
    ''' the scroll bar.
    ''' </summary>
    Private MyDrawLines As Integer '表中最后一次画的行数
    ''' <summary>
    ''' The vertical Value is a row index (the first row shown, stepped 1 at a time), while the
    ''' horizontal Value is a pixel offset subtracted from column lefts (stepped 20). Mixing the two
    ''' units breaks hit-testing and culling.
    ''' </summary>
    Private MyVScroll As VerticalScroll
    Private MyHScroll As HorizontalScroll

    Private _StatisticsBarColors As Colors
    ''' <summary>
    ''' Shares the table's column positions: Statistics(j) is drawn under sub-column j, just like a
    ''' data row.
    ''' </summary>
    Private _StatisticsRow As Row
    Private _SelectRowColors As Colors
    Private _SelectCellColors As Colors
    '类的内部使用变量
    Private MyColWidth() As Integer '每一列的宽度
    '数据到控件的坐标转换
    '因为有滚动条,坐标就不能和列号、行号(数据坐标)建立简单的对应
    '主要是需要获得当前的滚动值用于查找正确的行号列号等
    '坐标转换就是将(鼠标或焦点移动的)控件坐标转换为数据坐标(从零开始)
    Private MyGLeft As Integer

    ''' <summary>
    ''' Region under the pointer while no button is held; used to pick hover colours for scroll
    ''' arrows and thumbs.
    ''' </summary>
    Private MyMouseOver As MouseOverObject
    ''' <summary>
    ''' Region where the last press started; MouseMove, MouseUp and Timer1_Tick act on it while
    ''' MyMouseIsDown is set.
    ''' </summary>
    Private MyMouseDown As MouseOverObject
    Private MyMouseIsDown As Boolean
    ''' <summary>
    ''' Drag anchor for thumb and header-divider drags. It moves only when a drag actually changes
    ''' something, so a clamped drag keeps measuring from the old point.
    ''' </summary>
    Private MyX As Integer
    Private MyY As Integer
    ''' <summary>
    ''' Set only by the hover pass in MouseMove; a header-divider drag resizes the column found
    ''' here, not one found at press time.
    ''' </summary>
    Private MyMouseCol As Integer '鼠标位于的列编号(子列号)
    ''' <summary>
    ''' Auto-repeat delay: reset to 0 on every scroll-button press, and Timer1_Tick waits until it
    ''' reaches 10 before repeating.
    ''' </summary>
    Private MyTickCnt As Integer
    ''' <summary>
    ''' -1 means no row is selected; SelectedRow and SelectedItem return Nothing in that case.
    ''' </summary>
    Private MyRowIndex As Integer '选择的行号(或修改的行号)
    Private MyColumnIndex As Integer '选择的列号(一个子列,不考虑分组列)
    ''' <summary>
    ''' The data area: below the header, left of the vertical bar, and above the horizontal bar and
    ''' the statistics row. Body clicks and ItemSelect's scroll-into-view both measure against it.
    ''' </summary>
    Private MyTableRect As Rectangle '实际用于绘制表格的区域

#End Region


#Region "JU类:表格"

    ''' <summary>
    ''' The order matters: collections and columns first, then scroll objects, colours and unit
    ''' heights, and UpdateColumns last, because UpdateObjectSize reads HeadUnitHeight, UnitHeight
    ''' and StatisticsVisible.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        MyColumns = New ColumnCollection
        MyColumnSubs = New ColumnSubCollection
        ' The row collection is given the table itself, as is the statistics row below.
        MyRows = New RowCollection(Me)
        _StatisticsRow = New Row(Me)
        ' A new table starts with four columns: DataTable and ViewTable set up columns 1 to 3 and
        ' the caption in Statistics(0) before any caller replaces them.
        For i As Integer = 1 To 4
            MyColumns.Add("Column" & i, "Column" & i, 100)
        Next
        MyVScroll = New VerticalScroll
        ' One wheel or arrow step moves the vertical bar by Change; here that is one row.
        MyVScroll.Change = 1
        MyHScroll = New HorizontalScroll
        ' Horizontal steps are in pixels, 20 at a time.
        MyHScroll.Change = 20

        MyBorderColor = Color.SteelBlue
        MyHeadLineColor = Color.SteelBlue
        MyGridLineColor = Color.LightSteelBlue
        MyHeadTopColor = Color.White
        MyHeadBottomColor = Color.LightSteelBlue
        MyScrollLightColor = Color.White
        MyScrollDarkColor = Color.Gainsboro
        MyScrollButtonLightColor = Color.WhiteSmoke
        MyScrollButtonDarkColor = Color.Silver
        MyScrollOverDarkColor = Color.SteelBlue
        MyScrollOverLightColor = Color.LightSkyBlue
        _StatisticsBarColors = New Colors With {.BackgroundColor = Color.LemonChiffon, .TextColor = Color.Black}
        _SelectRowColors = New Colors With {.BackgroundColor = Color.AliceBlue, .TextColor = Color.Black}
        _SelectCellColors = New Colors With {.BackgroundColor = Color.LightSkyBlue, .TextColor = Color.Black}
        MyFont = New Font("宋体", 9)

        ' Start with nothing selected, so the first ItemSelect always counts as a change.
        MyRowIndex = -1
        MyColumnIndex = -1
        ' UnitHeight is the body row height and HeadUnitHeight one header level; both must be set
        ' before UpdateColumns below.
        UnitHeight = 22
        HeadUnitHeight = 21
        StatisticsVisible = True
        ' Builds ColumnSubs from the four default columns and lays out the regions.
        UpdateColumns()
    End Sub

    ''' <summary>
    ''' Lays out the header band, the body under it and the two scroll bars from the control's size.
    ''' </summary>
    Private Sub UpdateObjectSize()
        ' Worked case for Width 400, Height 300, one header level, HeadUnitHeight 21, UnitHeight
        ' 22, statistics shown: the horizontal bar sits at (0,283) sized 383x17, the vertical bar
        ' at (383,21) sized 17x262, the body height is 300-21-17-22 = 240, and MyTableRect is
        ' (0,21,383,240).
        Const ScrollSize As Integer = 17
        ' Header height follows the column tree, so this runs on every paint and print.
        MyMaxDepth = MyColumns.MaxDepth
        MyHeadsHeight = HeadUnitHeight * MyMaxDepth
        MyColumnsWidth = 0
        For i As Integer = 0 To MyColumns.Count - 1
            ' Hidden columns take no width, matching UpdateFromColumns, which does not advance the
            ' left offset for them.
            If MyColumns(i).Visible Then MyColumnsWidth += MyColumns(i).Width
            ' A money header keeps a 15 px strip of place labels under its caption.
            If MyColumns(i).IsMoney AndAlso MyHeadsHeight < HeadUnitHeight + 15 Then MyHeadsHeight = HeadUnitHeight + 15
        Next
        ' Both bars are placed from the control's current size; Math.Max below keeps their sizes
        ' at least 1 on a tiny control.
        MyHScroll.Loaction = New Point(0, Me.Height - ScrollSize)
        MyHScroll.Size = New Size(Math.Max(Me.Width - ScrollSize, 1), ScrollSize)
        MyVScroll.Loaction = New Point(Me.Width - ScrollSize, MyHeadsHeight)
        MyVScroll.Size = New Size(ScrollSize, Math.Max(Me.Height - ScrollSize - MyHeadsHeight, 1))
        Dim BodyHeight As Integer = Me.Height - MyHeadsHeight - ScrollSize
        If StatisticsVisible Then BodyHeight -= UnitHeight
        ' The body height is clamped to 0, so a control shorter than header, bar and statistics
        ' row gets an empty body instead of a negative rectangle.
        MyTableRect = New Rectangle(0, MyHeadsHeight, Me.Width - ScrollSize, Math.Max(BodyHeight, 0))
    End Sub

    ''' <summary>
    ''' Height of one header level in pixels; multiplied by MyMaxDepth for the whole header.
    ''' </summary>
    Public Property HeadUnitHeight() As Integer '每个表头单元的高度

    '栏目集合
    Public ReadOnly Property Columns() As ColumnCollection
        Get
            Return MyColumns
        End Get
    End Property

    '所有列的宽度和，m_columns是列的集合，列可以是组合列(组合列也有宽度)
    Public ReadOnly Property ColumnsWidth() As Integer
        Get
            Return MyColumnsWidth
        End Get
    End Property

    '表格的子列集合
    Public ReadOnly Property ColumnSubs() As ColumnSubCollection
        Get
            Return MyColumnSubs
        End Get
    End Property

    '表格的行集合
    Public ReadOnly Property Rows() As RowCollection
        Get
            Return MyRows
        End Get
    End Property

    '选择行(如果未选择则返回NULL)
    Public ReadOnly Property SelectedRow() As Row
        Get
            ' Indexes MyRows directly, so a stored index that is past the end of the rows is not
            ' checked here.
            If MyRowIndex < 0 Then
                Return Nothing
            Else
                Return MyRows(MyRowIndex)
            End If
        End Get
    End Property

    '选择单元(如果未选择则返回NULL), myRowIndex表示行号, myColumnIndex是子列号(不考虑Columns继承列)
    Public ReadOnly Property SelectedItem() As Cell
        Get
            ' Both indexes must be set; either one being -1 gives Nothing.
            If MyRowIndex < 0 Or MyColumnIndex < 0 Then
                Return Nothing
            Else
                Return MyRows(MyRowIndex)(MyColumnIndex)
            End If
        End Get
    End Property

    '表格的单元格
    Default Public ReadOnly Property Cell(ByVal ColIndex As Integer, ByVal RowIndex As Integer) As Cell
        Get
            ' Column comes first here, while the rows are indexed row first; j is a sub-column
            ' index.
            Return MyRows(RowIndex)(ColIndex)
        End Get
    End Property

    '表格的单元格
    Default Public ReadOnly Property Cell(ByVal ColName As String, ByVal RowIndex As Integer) As Cell
        Get
            ' Maps the name to a sub-column position first, so it depends on ColumnSubs being
            ' current.
            Return MyRows(RowIndex)(MyColumnSubs.GetIndex(ColName))
        End Get
    End Property

    '每个单元的高度
    Public Property UnitHeight() As Integer

    '表头的高度
    Public ReadOnly Property HeadsHeight() As Integer
        Get
            Return MyHeadsHeight
        End Get
    End Property

    '最后选择的单元的行号
    Public ReadOnly Property SelectedRowIndex() As Integer
        Get
            Return MyRowIndex
        End Get
    End Property

    '最后选择的单元的列号(子列号不考虑分组列)
    Public ReadOnly Property SelectedColumnIndex() As Integer
        Get
            Return MyColumnIndex
        End Get
    End Property

    '选择单元格颜色
    Public ReadOnly Property SelectCellColors() As Colors
        Get
            Return _SelectCellColors
        End Get
    End Property

    '选择行颜色
    Public ReadOnly Property SelectRowColors() As Colors
        Get
            Return _SelectRowColors
        End Get
    End Property

    '统计行的显示是否可见
    Public Property StatisticsVisible() As Boolean

    '统计行，用于存放某些数据的合计，平均值等统计值
    Public ReadOnly Property Statistics() As Row
        Get
            Return _StatisticsRow
        End Get
    End Property

    '统计行的颜色
    Public ReadOnly Property StatisticsBarColors() As Colors
        Get
            Return _StatisticsBarColors
        End Get
    End Property

    '发送数据到EXCEL
    Public Sub SendToExcel()
        Dim pa() As System.Reflection.PropertyInfo
        Try
            ' Loads the interop assembly from the folder of the running assembly and finds
            ' ApplicationClass by full name. Every later Excel call is late-bound through Object
            ' variables, which needs Option Strict Off. Any failure, such as a missing file or no
            ' Excel, lands in the Catch and is shown as a message box.
            Dim path As String = _
                System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
            If Not path.EndsWith("\") Then
                path &= "\"
            End If
            path &= "Microsoft.Office.Interop.Excel.dll"
            Dim excel As System.Reflection.Assembly = System.Reflection.Assembly.LoadFile(path)
            Dim ts() As Type = excel.GetTypes
            Dim tsExcel As System.Type = Nothing

            Dim oExcel As Object = Nothing
            Dim oBooks As Object = Nothing
            Dim oBook As Object = Nothing
            Dim oSheet As Object = Nothing
            Dim oRows As Object = Nothing
            Dim m As Object = Nothing
            Dim c As Object = Nothing
            Dim i As Integer
            ' If no type matches, tsExcel stays Nothing and CreateInstance throws, which the Catch
            ' reports.
            For i = 0 To ts.Length - 1
                Select Case ts(i).FullName
                    Case "Microsoft.Office.Interop.Excel.ApplicationClass"
                        tsExcel = ts(i)
                End Select
            Next
            oExcel = Activator.CreateInstance(tsExcel)

            pa = tsExcel.GetProperties

            oExcel.Visible = True
            oBooks = oExcel.Workbooks
            oBook = oBooks.Add
            oSheet = oBook.Worksheets(1) '//取得sheet1

            oRows = oExcel.Rows
            ' Sheet rows are sized from the grid's row height, for example 22 gives 17.6 points.
            oRows.RowHeight = UnitHeight * 0.8

            m = oSheet
            ' First pass: header texts go to sheet row 1. Sheet column i is sub-column i-1, so a
            ' hidden column leaves an empty sheet column. PrintWidth is divided by 7, so a
            ' PrintWidth of 140 becomes a column width of 20.
            For i = 1 To MyColumnSubs.Count
                If MyColumnSubs(i - 1).Column.Visible Then
                    c = oExcel.Columns(i)
                    c.ColumnWidth = MyColumnSubs(i - 1).Column.PrintWidth / 7
                    ' A leading apostrophe makes Excel store the cell as literal text instead of
                    ' parsing it.
                    m.Cells(1, i) = "'" & MyColumnSubs(i - 1).Column.Text
                End If
            Next
            ' Second pass: data starts at sheet row 2. Money columns are written as numbers
            ' through ValueAsDouble; everything else is written as apostrophe-prefixed text. The
            ' statistics row is not exported.
            For i = 1 To MyColumnSubs.Count
                If MyColumnSubs(i - 1).Column.Visible Then
                    If MyColumnSubs(i - 1).IsMoney Then
                        Dim j As Integer
                        For j = 1 To MyRows.Count
                            m.Cells(j + 1, i) = Cell(i - 1, j - 1).ValueAsDouble
                        Next
                    Else
                        Dim j As Integer
                        For j = 1 To MyRows.Count
                            m.Cells(j + 1, i) = "'" & Cell(i - 1, j - 1).Value
                        Next
                    End If
                End If
            Next
            m = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Public Function PrintOutput(ByVal g As Graphics, ByVal location As Point, ByVal start As Integer, _
        ByVal lines As Integer, ByVal width As Integer, Optional ByVal StatisticsPrint As Boolean = True) As Integer
        '表格输出：表格加入打印功能
        Dim i As Integer
        Dim j As Integer
        ' Print scale: the visible widths are stretched to the given width. For width 700 and
        ' MyColumnsWidth 1000, r is 0.7 and a column with PrintWidth 200 prints 140 wide.
        Dim r As Double = width / MyColumnsWidth
        Dim c As Integer
        Dim x As Integer
        Dim y As Integer
        Dim nWidth As Integer
        Dim nLeft As Integer
        Dim f As Font
        Dim nTop As Integer
        Dim newtop As Integer

        Dim TotalHeight As Integer

        Dim px As Integer = 0
        Dim BaseLeft As Integer

        ' Refreshes MyHeadsHeight and MyMaxDepth, which the header drawing below reads.
        UpdateObjectSize()

        BaseLeft = location.X '基点
        Dim sf As New Font("宋体", 9.5)
        Dim sh As Integer
        Dim Fh As Integer

        Dim NewWord As String

        ' Vertical padding that centres text in a row. UnitHeight 22 with a 12 px font height
        ' gives (22-12)\2 = 5.
        Dim LnHW As Integer = Me.UnitHeight - GetWordHeight(MyFont)
        LnHW = LnHW \ 2

        c = lines
        If StatisticsPrint Then
            If start + lines < MyRows.Count Then c = c + 1
        End If

        ' The returned height, header plus c slots, lets the caller place the next item on the
        ' page.
        TotalHeight = MyHeadsHeight + c * UnitHeight
        g.DrawLine(Pens.Black, location.X, location.Y, location.X, location.Y + MyHeadsHeight + c * UnitHeight)

        '画头
        For j = 0 To MyColumns.Count - 1
            If MyColumns(j).Visible Then '可见
                nLeft = BaseLeft
                nWidth = GetWordWidth(MyColumns(j).Text, sf) '表头文字的宽度
                Fh = GetWordHeight(sf) '高度
                x = CInt(Me.MyColumns(j).PrintWidth * r) '文字表格宽度
                y = Me.HeadUnitHeight * (Me.MyMaxDepth - Me.MyColumns(j).Depth + 1) '一个单元的高度
                '画头
                g.DrawLine(Pens.Black, nLeft + x, location.Y, nLeft + x, location.Y + MyHeadsHeight)
                ' Money columns are never descended into here. A group gets its children drawn; a
                ' leaf gets its divider drawn through the whole body instead.
                If MyColumns(j).Items.Count > 0 And MyColumns(j).IsMoney = False Then
                    '画多重头(递归）,2为该列表的深度，表头的深度-1
                    ColumnsPrint(g, Me.MyColumns(j).Items, nLeft, location.Y + y, MyColumns(j).Depth - 1, r)
                Else
                    y = MyHeadsHeight
                    '最后一列与表头之间的线，盖住了表头，Y是需要修改的地方
                    g.DrawLine(Pens.Black, nLeft + x, location.Y + MyHeadsHeight, nLeft + x, location.Y + MyHeadsHeight + c * UnitHeight)
                End If
                '头写上名字
                g.DrawString(Me.MyColumns(j).Text, Me.MyFont, Brushes.Black, nLeft + ((x - nWidth) \ 2), location.Y + ((y - Fh) \ 2))
                ' BaseLeft moves only for visible columns, so hidden ones take no space; px
                ' collects the total printed width for the rules below.
                BaseLeft += x
                px += x
            End If
        Next

        ' Top rule, then c+1 horizontal rules from the header bottom, one under each slot.
        g.DrawLine(New Pen(Me.MyGridLineColor), location.X, location.Y, location.X + px, location.Y)
        nTop = location.Y + MyHeadsHeight
        For i = 0 To c
            g.DrawLine(New Pen(Me.MyGridLineColor), location.X, nTop + i * UnitHeight, location.X + px, nTop + i * UnitHeight)
        Next

        '输出参数调整为打印时的值，不影响当前显示的值，类变量的不变
        BaseLeft = location.X

        ' Body pass by sub-column, with x positions rebuilt from BaseLeft instead of
        ' ColumnSubs.Left, so the print layout ignores the screen's horizontal scroll.
        For j = 0 To MyColumnSubs.Count - 1 '列
            If MyColumnSubs(j).Column.Visible Then
                x = CInt(MyColumnSubs(j).Column.PrintWidth * r)
                ' Every visible column is printed, wherever the grid is scrolled on screen.
                nLeft = BaseLeft
                newtop = location.Y + MyHeadsHeight
                For i = start To start + lines - 1
                    ' Rows past the end are skipped without moving newtop, so the statistics text
                    ' lands directly under the last real row.
                    If i < MyRows.Count Then '还有行要画吗？
                        If MyColumnSubs(j).IsMoney Then
                            '保证有两位小数
                            NewWord = Format(MyRows(i)(j).ValueAsDouble, "0.00")
                            g.DrawString(NewWord, sf, Brushes.Black, nLeft + x - GetWordWidth(NewWord, sf) - 3, newtop + LnHW)
                        Else
                            ' Other text is drawn in the font that GetSmallFont returns for this
                            ' text, base font and cell width.
                            f = GetSmallFont(MyRows(i)(j).Value, sf, x)
                            NewWord = MyRows(i)(j).Value
                            '使用自己的
                            Select Case MyColumnSubs(j).Column.Align - 1
                                Case HorizontalAlignment.Center - 1
                                    g.DrawString(NewWord, f, Brushes.Black, nLeft + (x - GetWordWidth(NewWord, f)) \ 2, newtop + LnHW)
                                Case HorizontalAlignment.Right - 1
                                    g.DrawString(NewWord, f, Brushes.Black, nLeft + x - GetWordWidth(NewWord, f) - 3, newtop + LnHW)
                                Case Else
                                    g.DrawString(NewWord, f, Brushes.Black, nLeft + 3, newtop + LnHW)
                            End Select
                        End If
                        newtop = newtop + UnitHeight
                    End If
                Next i
                '画统计行
                If StatisticsPrint Then
                    '此处没有对齐方式
                    If MyColumnSubs(j).IsMoney Then
                        '保证有两位小数
                        NewWord = IIf(_StatisticsRow(j).Value = "", "", Format(_StatisticsRow(j).ValueAsDouble, "0.00"))
                        g.DrawString(NewWord, sf, Brushes.Black, nLeft + x - GetWordWidth(NewWord, sf) - 3, newtop + LnHW)
                    Else
                        ' Non-money statistics follow the column alignment like the body. For
                        ' money statistics above, an empty Value prints blank instead of 0.00; IIf
                        ' evaluates both branches, so ValueAsDouble is still called.
                        f = GetSmallFont(_StatisticsRow(j).Value, sf, x)
                        NewWord = _StatisticsRow(j).Value
                        '使用自己的
                        Select Case MyColumnSubs(j).Column.Align - 1
                            Case HorizontalAlignment.Center - 1
                                g.DrawString(NewWord, f, Brushes.Black, nLeft + (x - GetWordWidth(NewWord, f)) \ 2, newtop + LnHW)
                            Case HorizontalAlignment.Right - 1
                                g.DrawString(NewWord, f, Brushes.Black, nLeft + x - GetWordWidth(NewWord, f) - 3, newtop + LnHW)
                            Case Else
                                g.DrawString(NewWord, f, Brushes.Black, nLeft + 3, newtop + LnHW)
                        End Select
                    End If
                End If
                ' Only visible columns advance the left edge, matching the header pass.
                BaseLeft += x
            End If
        Next j
        Return TotalHeight
    End Function

    ''' <summary>
    ''' Returns a sub-column position, the index used by cells and ItemSelect, not a top-level
    ''' column index.
    ''' </summary>
    Public Function GetIndex(ByVal Name As String) As Integer
        '通过名称，得到内部的列次序
        Return MyColumnSubs.GetIndex(Name)
    End Function

    Public Function GetName(ByVal Index As Integer) As String
        '通过内部列次序，得到名称
        Return MyColumnSubs(Index).Name
    End Function

    ''' <summary>
    ''' Rebuilds the flat sub-column list with left offsets from 0, then relayouts. Call it after
    ''' changing any column's width, visibility or children; the header-drag code in MouseMove does
    ''' this.
    ''' </summary>
    Public Sub UpdateColumns()
        Dim n As Integer = MyColumnSubs.Count
        MyColumnSubs.clear()
        UpdateFromColumns(MyColumns, 0)
        UpdateObjectSize()
    End Sub

    ''' <summary>
    ''' Clears the selection before raising ItemSelected with -1,-1, so unlike ItemSelect a handler
    ''' cannot refuse the change; it then repaints.
    ''' </summary>
    Public Sub ItemSelectClear()
        Dim mTE As TableEventArgs

        MyRowIndex = -1 '清除焦点
        MyColumnIndex = -1
        mTE = New TableEventArgs(MyColumnIndex, MyRowIndex, TableEventArgs.EventFromType.Other)
        OnItemSelected(Me, mTE)
        RePaint(Me.CreateGraphics)
    End Sub

    ''' <summary>
    ''' Scrolls the target into view, raises ItemSelected, stores the new indexes unless the handler
    ''' set Suppress, and repaints.
    ''' </summary>
    Public Sub ItemSelect(ByVal ColIndex As Integer, ByVal RowIndex As Integer, Optional ByVal EventType As TableEventArgs.EventFromType = TableEventArgs.EventFromType.None)
        '选择一个单元
        Dim mTE As TableEventArgs
        mTE = New TableEventArgs(ColIndex, RowIndex, EventType)
        ' Indexes past the end return quietly with no event and no repaint; negative values are
        ' not checked here.
        If ColIndex >= MyColumnSubs.Count Or RowIndex >= MyRows.Count Then Exit Sub
        '如果行O在可视的范围，否则调整滚动条
        If RowIndex < MyVScroll.Value Then
            MyVScroll.SetScroll(RowIndex)
        ElseIf (RowIndex - MyVScroll.Value + 1) * UnitHeight > MyTableRect.Height Then
            MyVScroll.SetScroll(RowIndex + 1 - MyTableRect.Height \ UnitHeight)
        End If
        ' Horizontal, in pixels. A sub-column at Left 500 and Width 100 with Value 0 and a body
        ' width of 383 ends at 600 > 383, so the scroll is set to 600-383 = 217 and its right edge
        ' lines up with the body's.
        With MyColumnSubs(ColIndex)
            If .Left < MyHScroll.Value Then
                MyHScroll.SetScroll(.Left)
            ElseIf .Left + .Width - MyHScroll.Value > MyTableRect.Width Then
                MyHScroll.SetScroll(.Left + .Width - MyTableRect.Width)
            End If
        End With
        ' The event fires after scrolling but before the indexes change, so handlers still see the
        ' old selection through SelectedRowIndex and SelectedColumnIndex.
        OnItemSelected(Me, mTE) '通知用户处理---应该在调整后通知
        '判断是建立的粗略判断，细节逻辑由应用者处理，缓和，控件恢复原状态处理起来更简单
        If MyRowIndex <> RowIndex Or MyColumnIndex <> ColIndex Then
            If Not mTE.Suppress Then
                '未拒绝改变时才修改
                MyRowIndex = RowIndex
                MyColumnIndex = ColIndex
            End If
        End If
        ' Repaints even when nothing changed, since scrolling may have moved.
        RePaint(Me.CreateGraphics)
    End Sub

    ''' <summary>
    ''' Routes through the sub-column name lookup; an unknown name gives whatever GetIndex returns.
    ''' </summary>
    Public Sub ItemSelect(ByVal ColName As String, ByVal RowIndex As Integer, Optional ByVal EventType As TableEventArgs.EventFromType = TableEventArgs.EventFromType.None)
        '选择一个单元
        ItemSelect(MyColumnSubs.GetIndex(ColName), RowIndex, EventType)
    End Sub

    ''' <summary>
    ''' Draws at once through a new Graphics from CreateGraphics rather than going through the base
    ''' Refresh.
    ''' </summary>
    Public Shadows Sub Refresh()
        RePaint(Me.CreateGraphics)
    End Sub

    '鼠标进入表格的区域：头，表，滚动条的区域
    Protected ReadOnly Property MouseObject() As MouseOverObject
        Get
            Return MyMouseOver
        End Get
    End Property

    '通知用户，鼠标进入表格的区域：头，表，滚动条的区域
    Protected Overridable Sub OnMouseObjectChanged(ByVal e As MouseOverObject)
    End Sub

    '鼠标位置确定的单元被选择，通知用户单元被选择
    Protected Overridable Sub OnItemSelected(ByVal sender As Object, ByVal e As TableEventArgs)
        ' An override that does not call this base method stops the ItemSelected event.
        RaiseEvent ItemSelected(Me, e)
    End Sub

    '用户可以访问的滚动条和单元格上的滚动条
    Protected ReadOnly Property HorizontalScroll() As HorizontalScroll
        Get
            ' The same object RePaint reads; changing its Value shifts the columns on the next
            ' paint.
            Return MyHScroll
        End Get
    End Property

    '用户可以访问的滚动条和单元格上的滚动条
    Protected ReadOnly Property VerticalScroll() As VerticalScroll
        Get
            Return MyVScroll
        End Get
    End Property

    '下一个可以选择的栏目，在当前栏目的后面
    Protected Function GetNextColumnIndex(ByVal ColIndex As Integer, ByVal ColumnName As String) As Integer
        ' If ColumnName is given and some sub-column's Column has that name, that index is
        ' returned at once, whatever ColIndex is. Otherwise it steps right, wrapping to 0, and
        ' recurses past hidden columns: with four columns and column 2 hidden, starting from 1
        ' gives 3.
        Dim n As Integer
        Dim i As Integer
        If Not ColumnName = "" Then
            '只在指定的列名称的范围内移动
            For i = 0 To MyColumnSubs.Count - 1
                If MyColumnSubs(i).Column.Name = ColumnName Then
                    Return i
                End If
            Next
        End If
        n = ColIndex + 1
        If n >= MyColumnSubs.Count Then n = 0
        If Not MyColumnSubs(n).Column.Visible Then n = GetNextColumnIndex(n, ColumnName)
        Return n
    End Function

    ''' <summary>
    ''' Next visible sub-column to the right, wrapping from the last to 0.
    ''' </summary>
    Protected Function GetNextColumnIndex(ByVal ColIndex As Integer) As Integer
        Dim n As Integer
        n = ColIndex + 1
        If n >= MyColumnSubs.Count Then n = 0
        If Not MyColumnSubs(n).Column.Visible Then n = GetNextColumnIndex(n)
        Return n
    End Function

    '上一个可以选择的栏目，在当前栏目的前面
    Protected Function GetBeforeColumnIndex(ByVal ColIndex As Integer) As Integer
        ' Previous visible sub-column, wrapping from 0 to Count-1.
        Dim n As Integer
        n = ColIndex - 1
        If n < 0 Then n = MyColumnSubs.Count - 1
        If Not MyColumnSubs(n).Column.Visible Then n = GetBeforeColumnIndex(n)
        Return n
    End Function

    '绘制表格，所有的操作围绕这个过程
    Protected Sub RePaint(ByVal eg As Graphics)
        '在指定的对象上绘制表格（对象可以是屏幕、打印对象）

        Dim LnHW As Integer

        Dim i As Integer
        Dim j As Integer
        Dim x As Integer
        Dim y As Integer
        Dim nWidth As Integer
        Dim nLeft As Integer
        Dim drillheight As Integer '画钻探时画的表头高度
        Dim f As Font
        Dim StartRow As Integer
        Dim ThisRowCount As Integer
        Dim p As String
        Dim TotalWidth As Integer
        Dim k As Integer
        Dim Fh As Integer
        Dim newleft As Integer
        Dim newtop As Integer

        Dim NewWord As String
        Dim A As Integer
        Dim S As String

        Dim C1 As Integer
        Dim C2 As Integer

        Dim C3 As Integer
        Dim C4 As Integer

        Dim CX As Integer
        Dim GHW As String
        Dim WS As String

        ' Nothing is drawn for a zero-size control or before the columns exist.
        If (Me.Width <= 0) Or (Me.Height <= 0) Then Exit Sub
        If MyColumns Is Nothing Then Exit Sub

        LnHW = Me.UnitHeight - GetWordHeight(MyFont)
        LnHW = LnHW \ 2


        ' The whole frame is built in a bitmap the size of the control and copied to eg in one
        ' call at the end. eg may come from Paint or from CreateGraphics.
        Using MyMySelf As New Bitmap(Me.Width, Me.Height, eg)
            Using G As System.Drawing.Graphics = Graphics.FromImage(MyMySelf)

                G.Clear(Color.White)
                ' Layout is recomputed on every paint, so resizes and column changes take effect
                ' here without further calls.
                UpdateObjectSize()

                '画表头的背景
                If MyHeadsHeight > 0 Then
                    Using Br As New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(0, MyHeadsHeight), MyHeadTopColor, MyHeadBottomColor)
                        Br.WrapMode = Drawing2D.WrapMode.Tile
                        G.FillRectangle(Br, 0, 0, Me.Width - 1, MyHeadsHeight)
                    End Using
                End If

                '用表的范围画表头------------------------------------------------------------------------
                TotalWidth = 0
                newleft = 0
                '遍历所有可显示的顶级列，加上列表要显示所有列的宽度
                For j = 0 To MyColumns.Count - 1
                    If MyColumns(j).Visible Then '该列是当前滚动后可显示的列,一部分在可显示内
                        If newleft + MyColumns(j).Width > MyHScroll.Value And newleft < MyHScroll.Value + MyTableRect.Width Then
                            nLeft = newleft - MyHScroll.Value
                            nWidth = GetWordWidth(MyColumns(j).Text, MyFont)
                            Fh = GetWordHeight(MyFont)
                            y = Me.HeadUnitHeight * (Me.MyMaxDepth - Me.MyColumns(j).Depth + 1)
                            '画头
                            G.DrawLine(New Pen(MyHeadLineColor), nLeft + MyColumns(j).Width, 0, nLeft + MyColumns(j).Width, MyHeadsHeight)
                            ' A money header puts its caption above a 15 px strip holding 11 place
                            ' labels, each 15 px apart, so the column needs Width 165 for the
                            ' labels to fit.
                            If MyColumns(j).IsMoney Then '金额列,表头下方分出数位单元
                                y = Me.MyHeadsHeight
                                C1 = y - 15 '下边的单元下面的一点

                                C2 = 15 '下边的单元高度

                                G.DrawString(MyColumns(j).Text, MyFont, Brushes.Black, nLeft + ((MyColumns(j).Width - nWidth) \ 2), (y - C2 - Fh) \ 2)
                                '头和子头之间头线
                                G.DrawLine(New Pen(MyHeadLineColor), nLeft, C1, nLeft + MyColumns(j).Width, C1)
                                '画钻探时画的表头
                                p = "亿千百十万千百十元角分"
                                For k = 0 To 10
                                    G.DrawString(p.Substring(k, 1), New Font("宋体", 10), Brushes.Black, nLeft + k * 15, C1 + 2)
                                    G.DrawLine(New Pen(MyHeadLineColor), nLeft + k * 15, C1 + 1, nLeft + k * 15, Me.Top + y)
                                Next
                            Else
                                ' A group caption takes its own y px; ColumnsPrint draws the
                                ' children below it. A leaf caption is centred over the full
                                ' header height.
                                If MyColumns(j).Items.Count > 0 Then
                                    '画多重头(递归）,2为该列表的深度，表头的深度-1
                                    ColumnsPrint(G, Me.MyColumns(j).Items, nLeft, y, MyColumns(j).Depth - 1)
                                Else
                                    y = MyHeadsHeight
                                End If
                                G.DrawString(MyColumns(j).Text, MyFont, Brushes.Black, nLeft + ((MyColumns(j).Width - nWidth) \ 2), (y - Fh) \ 2)
                            End If
                        End If
                        ' newleft moves for every visible column, drawn or culled, so later
                        ' columns keep their true positions.
                        newleft = newleft + MyColumns(j).Width
                        TotalWidth = TotalWidth + MyColumns(j).Width
                    End If
                Next

                '重新指定宽度
                If MyColumnsWidth <> TotalWidth Then
                    MyColumnsWidth = TotalWidth
                End If


                '用被表的范围画空行----------------------------------------------------------------------
                Dim LineCount As Integer

                '得到可以绘制的行数从MyHeadsHeight+UnitHeight变量到myitemrect.height/unitheight个数
                LineCount = 0
                ' Counts the full row slots between the header and the bottom. One UnitHeight is
                ' held back when the statistics row is shown. For Height 300, a 16 px scrollbar,
                ' UnitHeight 20, a 40 px header and statistics shown, C2 is 262 and C1 runs 60, 80
                ' … 260, giving 11 slots. LineCount then feeds RePaintScroll as the visible row
                ' count.
                C2 = IIf(StatisticsVisible, Me.Height - MyHScroll.Height - UnitHeight - 2, Me.Height - MyHScroll.Height - 2)
                For C1 = MyHeadsHeight + Me.UnitHeight To C2 Step UnitHeight
                    ' The selected row is matched by slot number plus scroll: slot 2 with Value 3
                    ' highlights row 5.
                    If LineCount + MyVScroll.Value = MyRowIndex Then
                        G.FillRectangle(New SolidBrush(_SelectRowColors.BackgroundColor), 0, C1 - Me.UnitHeight + 1, MyTableRect.Width, UnitHeight - 1)
                    End If
                    G.DrawLine(New Pen(MyGridLineColor), 0, C1, Me.Width - 1, C1)
                    LineCount += 1
                Next

                ' The statistics row sits just above the horizontal bar. Past the last column, its
                ' strip is filled with the statistics colour.
                If StatisticsVisible Then
                    G.DrawLine(New Pen(MyGridLineColor), 0, Me.Height - MyHScroll.Height - UnitHeight - 1, Me.Width - 1, Me.Height - MyHScroll.Height - UnitHeight - 1)
                    '在统计行实际没有存贮数据的部分加上背景色

                    If MyColumnsWidth < Me.Width Then
                        G.FillRectangle(New SolidBrush(StatisticsBarColors.BackgroundColor), MyColumnsWidth, Me.Height - MyHScroll.Height - UnitHeight, Me.Width - MyColumnsWidth - 1, UnitHeight)
                    End If
                End If
                If MyDrawLines <> LineCount Then MyDrawLines = LineCount

                StartRow = MyVScroll.Value
                ThisRowCount = LineCount

                ' Clips the row count at the data end. With 25 rows, Value 20 and 11 slots,
                ' ThisRowCount is 5.
                If StartRow + ThisRowCount > MyRows.Count Then ThisRowCount = MyRows.Count - StartRow


                '用表的范围画行
                For j = 0 To MyColumnSubs.Count - 1 '列
                    If MyColumnSubs(j).Column.Visible Then
                        ' Same overlap test as the headers, but on the sub-column's offset from
                        ' UpdateFromColumns.
                        If MyColumnSubs(j).Left + MyColumnSubs(j).Width > MyHScroll.Value And _
                            MyColumnSubs(j).Left < MyHScroll.Value + MyTableRect.Width Then
                            '该列是当前滚动后可显示的列,一部分在可显示内
                            nLeft = MyColumnSubs(j).Left - MyHScroll.Value
                            ' The loop runs to StartRow + ThisRowCount inclusive; the i <
                            ' MyRows.Count test below keeps text within the data, while the
                            ' selected-cell fill above it is not tested.
                            For i = StartRow To StartRow + ThisRowCount
                                If j = MyColumnIndex And i = MyRowIndex Then
                                    G.FillRectangle(New SolidBrush(_SelectCellColors.BackgroundColor), nLeft + 1, MyHeadsHeight + UnitHeight * (i - StartRow) + 1, MyColumnSubs(j).Width, UnitHeight - 1)
                                End If
                                If i < MyRows.Count Then
                                    ' Money is shown as digits in 15 px cells filled from the
                                    ' right: 1234.5 formats to 1234.50, loses the point to 123450,
                                    ' and A=0 puts the last 0 in the rightmost cell. For a 165 px
                                    ' column, digit cell A lines up with header label 10-A.
                                    If MyColumnSubs(j).IsMoney Then  '显示0.00格式
                                        NewWord = Format(MyRows(i)(j).ValueAsDouble, "0.00")
                                        NewWord = Replace(NewWord, ".", "")
                                        For A = 0 To Len(NewWord) - 1
                                            S = NewWord.Substring(Len(NewWord) - A - 1, 1)
                                            G.DrawString(S, MyFont, Brushes.Black, _
                                            nLeft + MyColumnSubs(j).Width - (A + 1) * 15 + 2, MyHeadsHeight + UnitHeight * (i - StartRow) + LnHW)
                                        Next
                                    Else
                                        ' Non-money text is drawn as GetSmallWord returns it for
                                        ' this font and width, aligned like the printed version.
                                        NewWord = GetSmallWord(MyRows(i)(j).Value, MyFont, MyColumnSubs(j).Width)
                                        Select Case MyColumnSubs(j).Column.Align - 1
                                            Case HorizontalAlignment.Center - 1
                                                G.DrawString(NewWord, MyFont, Brushes.Black, _
                                                nLeft + (MyColumnSubs(j).Width - GetWordWidth(NewWord, MyFont)) \ 2, MyHeadsHeight + UnitHeight * (i - StartRow) + LnHW)
                                            Case HorizontalAlignment.Right - 1
                                                G.DrawString(NewWord, MyFont, Brushes.Black, _
                                                nLeft + MyColumnSubs(j).Width - GetWordWidth(NewWord, MyFont) - 3, MyHeadsHeight + UnitHeight * (i - StartRow) + LnHW)
                                            Case Else
                                                G.DrawString(NewWord, MyFont, Brushes.Black, _
                                                nLeft + 3, MyHeadsHeight + UnitHeight * (i - StartRow) + LnHW)
                                        End Select
                                    End If
                                End If
                            Next

                            '画统计行
                            If StatisticsVisible Then
                                ' Top of the statistics row, just above the horizontal bar; each
                                ' visible column's part is filled before its value is drawn, using
                                ' the same digit or alignment rules as the body.
                                C3 = Me.Height - MyHScroll.Height - UnitHeight
                                G.FillRectangle(New SolidBrush(StatisticsBarColors.BackgroundColor), nLeft + 1, C3, MyColumnSubs(j).Width, UnitHeight)
                                If MyColumnSubs(j).IsMoney Then  '显示0.00格式
                                    WS = Format(_StatisticsRow(j).ValueAsDouble, "0.00")
                                    WS = Replace(WS, ".", "")
                                    For A = 0 To Len(WS) - 1
                                        S = WS.Substring(Len(WS) - A - 1, 1)
                                        G.DrawString(S, MyFont, Brushes.Black, _
                                        nLeft + MyColumnSubs(j).Width - (A + 1) * 15 + 2, C3 + LnHW)
                                    Next
                                Else
                                    GHW = GetSmallWord(_StatisticsRow(j).Value, MyFont, MyColumnSubs(j).Width)
                                    Select Case MyColumnSubs(j).Column.Align - 1
                                        Case HorizontalAlignment.Center - 1
                                            G.DrawString(GHW, MyFont, Brushes.Black, _
                                            nLeft + (MyColumnSubs(j).Width - GetWordWidth(GHW, MyFont)) \ 2, C3 + LnHW)
                                        Case HorizontalAlignment.Right - 1
                                            G.DrawString(GHW, MyFont, Brushes.Black, _
                                            nLeft + MyColumnSubs(j).Width - GetWordWidth(GHW, MyFont) - 3, C3 + LnHW)
                                        Case Else
                                            G.DrawString(GHW, MyFont, Brushes.Black, _
                                            nLeft + 3, C3 + LnHW)
                                    End Select
                                End If
                            End If

                            ' Eleven vertical guides at multiples of 15 px run the full body
                            ' height. For a 165 px column, the red one at 135 separates the two
                            ' rightmost digit cells, the two digits after the removed point, from
                            ' the rest.
                            If MyColumnSubs(j).IsMoney Then
                                For CX = 0 To 10
                                    If CX = 8 Then
                                        G.DrawLine(Pens.Red, nLeft + (CX + 1) * 15, MyHeadsHeight, nLeft + (CX + 1) * 15, Me.Top + Me.Height - 1)
                                    Else
                                        G.DrawLine(Pens.Green, nLeft + (CX + 1) * 15, MyHeadsHeight, nLeft + (CX + 1) * 15, Me.Top + Me.Height - 1)
                                    End If
                                Next
                            End If

                            '画右边的线,nLeft+nWidth
                            G.DrawLine(New Pen(MyGridLineColor), nLeft + MyColumnSubs(j).Width, MyHeadsHeight, nLeft + MyColumnSubs(j).Width, Me.Height - 1)
                        End If
                    End If
                Next j

                '统一绘制表格的所有边框
                G.DrawLine(New Pen(MyBorderColor), 0, 0, Me.Width - 1, 0)

                ' Header bottom border, drawn last so it covers any column lines crossing it.
                G.DrawLine(New Pen(MyBorderColor), 0, MyHeadsHeight, Me.Width - 1, MyHeadsHeight)

                G.DrawLine(New Pen(MyBorderColor), 0, 0, 0, Me.Height - 1)
                G.DrawLine(New Pen(MyBorderColor), Me.Width - 1, 0, Me.Width - 1, Me.Height - 1)
                '绘制滚动条
                Me.RePaintScroll(G, LineCount)
            End Using
            ' Copies the finished frame, scroll bars included, to the target in one draw.
            eg.DrawImageUnscaled(MyMySelf, 0, 0)
        End Using
    End Sub

#End Region

    ''' <summary>
    ''' Recursively flattens the column tree into MyColumnSubs with pixel lefts. Example: A(80),
    ''' group G(130) with B(60) and C(70), hidden D(50), then E(90) give A at 0, B at 80, C at 140,
    ''' D at 210 with width 0, and E at 210.
    ''' </summary>
    Private Sub UpdateFromColumns(ByVal TheColumns As ColumnCollection, ByVal Left As Integer)
        '仅用于绘制
        Dim Ls As Integer = Left
        For i As Integer = 0 To TheColumns.Count - 1
            ' A visible money column always becomes a single leaf, even if it has Items. This
            ' matches RePaint, which draws a money header as one block with digit cells and never
            ' descends into its Items. A hidden one is added as below, with width 0.
            If TheColumns(i).IsMoney AndAlso TheColumns(i).Visible Then
                ' Visible money columns become one leaf even when they have Items, matching
                ' RePaint, which draws a money header as a single block.
                MyColumnSubs.Add(TheColumns(i).Name, Ls, TheColumns(i).Width, CStr(TheColumns(i).IsMoney), TheColumns(i))
            ElseIf TheColumns(i).Visible Then
                If TheColumns(i).Items.Count > 0 Then
                    UpdateFromColumns(TheColumns(i).Items, Ls)
                Else
                    MyColumnSubs.Add(TheColumns(i).Name, Ls, TheColumns(i).Width, CStr(TheColumns(i).IsMoney), TheColumns(i))
                End If
            Else '不可视,但在数据库中还要用来保存数据
                ' Hidden columns keep a slot so the cell positions stay aligned, but with width 0,
                ' and they pass the width text where other entries pass the money flag.
                MyColumnSubs.Add(TheColumns(i).Name, Ls, 0, CStr(TheColumns(i).Width), TheColumns(i))
            End If
            If TheColumns(i).Visible Then
                ' The left offset moves by the parent's own Width, not by its children's sum, so a
                ' group's Width must equal the widths of its children for later columns to line
                ' up.
                Ls += TheColumns(i).Width
            End If
        Next
    End Sub

    ''' <summary>
    ''' Includes the right and bottom edges, unlike Rectangle.Contains. A point at x =
    ''' MyTableRect.Right therefore matches both the body and the vertical bar, and the later bar
    ''' check wins in the mouse handlers.
    ''' </summary>
    Private Function IsInRect(ByVal P As Point, ByVal R As Rectangle) As Boolean
        Dim IsIn As Boolean = False
        If (P.X >= R.Left And P.X <= R.Right) And (P.Y >= R.Top And P.Y <= R.Bottom) Then IsIn = True
        Return IsIn
    End Function

    ''' <summary>
    ''' Sets the scroll ranges from the visible slot count and the column overflow, then draws both
    ''' bars. The horizontal bar is built in its own bitmap; the vertical bar gets a gradient behind
    ''' its bitmap.
    ''' </summary>
    Private Sub RePaintScroll(ByVal g As Graphics, ByVal RowCount As Integer)
        '计算XScrollMin等
        Dim MyHTMin As Integer = 24 '滚动条的最小长度
        Dim ds As Integer
        Dim sb As Integer '箭头的长度
        Dim sw As Integer '箭头顶点的X坐标
        Dim sy As Integer '箭头顶点的Y坐标
        Dim sh As Integer '箭头宽度的一半

        ' Vertical Max is the number of rows that do not fit: 25 rows with 11 slots give 14. The
        ' thumb length is RowCount/Count of the track, at least 24 px.
        If MyRows.Count > RowCount Then
            ds = MyRows.Count - RowCount
            If Not MyVScroll.Max = ds Then MyVScroll.Max = ds
            MyVScroll.Slider = CInt(RowCount / MyRows.Count * MyVScroll.DHTBackgroundHeight)
            If MyVScroll.Slider < MyHTMin Then MyVScroll.Slider = MyHTMin
        Else
            If Not MyVScroll.Max = 0 Then MyVScroll.Max = 0
        End If
        MyVScroll.Min = 0

        ' Horizontal Max is the pixel overflow: 600 wide columns in a 383 px body give 217, and
        ' the thumb gets 383/600 of the track, at least 24 px.
        If MyColumnsWidth > MyTableRect.Width Then
            MyHScroll.Max = MyColumnsWidth - MyTableRect.Width
            MyHScroll.Min = 0
            MyHScroll.Slider = CInt(MyTableRect.Width / MyColumnsWidth * MyHScroll.DHTBackgroundWidth)
            If MyHScroll.Slider < MyHTMin Then MyHScroll.Slider = MyHTMin
        Else
            MyHScroll.Max = 0
        End If
        MyHScroll.Min = 0

        ' Arrow triangles are 8 px long and 10 px wide. The left one points at (3,8) with its base
        ' at x 11 from y 3 to 13, which fits the 17 px bar.
        sb = 8
        sh = 5


        Using bmpScroll As New Bitmap(MyHScroll.Width, MyHScroll.Height, g)
            Using g1 As Graphics = Graphics.FromImage(bmpScroll)
                g1.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                g1.Clear(MyScrollButtonDarkColor)

                '左滚动箭头，画在背景上
                Using gp As New Drawing2D.GraphicsPath
                    sw = 3
                    sy = 8
                    gp.AddLine(sw, sy, sw + sb, sy - sh)
                    gp.AddLine(sw + sb, sy - sh, sw + sb, sy + sh)
                    gp.AddLine(sw + sb, sy + sh, sw, sy)
                    ' The hovered arrow is filled with the hover colour; that is why MouseMove
                    ' repaints whenever the hover region changes.
                    If MyMouseOver = MouseOverObject.ScrollLeftButton Then
                        g1.FillPath(New SolidBrush(MyScrollOverDarkColor), gp)
                    Else
                        g1.FillPath(Brushes.Black, gp)
                    End If
                End Using

                '右滚动箭头
                Using gp As New Drawing2D.GraphicsPath
                    sw = MyHScroll.Width - 4
                    sy = 8
                    gp.AddLine(sw, sy, sw - sb, sy - sh)
                    gp.AddLine(sw - sb, sy - sh, sw - sb, sy + sh)
                    gp.AddLine(sw - sb, sy + sh, sw, sy)
                    If MyMouseOver = MouseOverObject.ScrollRightButton Then
                        g1.FillPath(New SolidBrush(MyScrollOverDarkColor), gp)
                    Else
                        g1.FillPath(Brushes.Black, gp)
                    End If
                End Using

                '水平背景
                Using br As New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(0, MyHScroll.Height), _
                    MyScrollDarkColor, MyScrollLightColor)
                    br.WrapMode = Drawing2D.WrapMode.Tile
                    ' The track is two circles at the ends plus a rectangle between them, sized by
                    ' DHTCirDiameter.
                    g1.FillEllipse(br, MyHScroll.DHTCirDiameter, 0, MyHScroll.DHTCirDiameter, MyHScroll.DHTCirDiameter)
                    g1.FillEllipse(br, MyHScroll.Width - MyHScroll.DHTCirDiameter * 2 - 1, 0, MyHScroll.DHTCirDiameter, MyHScroll.DHTCirDiameter)
                    g1.FillRectangle(br, CInt(MyHScroll.DHTCirDiameter * 1.5), 0, MyHScroll.Width - MyHScroll.DHTCirDiameter * 3 - 1, MyHScroll.DHTCirDiameter)
                End Using

                '可用滚动条
                If MyHScroll.Max > 0 Then
                    Dim ButtonC1 As Color = MyScrollButtonDarkColor
                    Dim ButtonC2 As Color = MyScrollButtonLightColor
                    '按钮:纹理和凹下效果
                    If MyMouseOver = MouseOverObject.ScrollHorizontal Then
                        ButtonC1 = MyScrollOverDarkColor
                        ButtonC2 = MyScrollOverLightColor
                    End If
                    Using br As New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(0, MyHScroll.Height), _
                        ButtonC1, ButtonC2)
                        br.WrapMode = Drawing2D.WrapMode.Tile
                        g1.FillPie(br, MyHScroll.DHTCirDiameter + MyHScroll.DHTLeft, 0, MyHScroll.DHTCirDiameter, MyHScroll.DHTCirDiameter, 90, 180)
                        g1.FillPie(br, MyHScroll.DHTLeft + MyHScroll.DHTWidth, 0, MyHScroll.DHTCirDiameter, MyHScroll.DHTCirDiameter, -90, 180)
                        g1.FillRectangle(br, MyHScroll.DHTRectLeft, 0, MyHScroll.DHTRectWidth + 2, MyHScroll.Height)
                        g1.DrawArc(Pens.Black, MyHScroll.DHTCirDiameter + MyHScroll.DHTLeft, 0, MyHScroll.DHTCirDiameter, MyHScroll.DHTCirDiameter, 90, 180)
                        g1.DrawArc(Pens.Black, MyHScroll.DHTLeft + MyHScroll.DHTWidth, 0, MyHScroll.DHTCirDiameter, MyHScroll.DHTCirDiameter, -90, 180)
                        g1.DrawLine(Pens.Black, MyHScroll.DHTRectLeft, 0, MyHScroll.DHTRectLeft + MyHScroll.DHTRectWidth, 0)
                        g1.DrawLine(Pens.Black, MyHScroll.DHTRectLeft, MyHScroll.Height - 1, MyHScroll.DHTRectLeft + MyHScroll.DHTRectWidth, MyHScroll.DHTCirDiameter)
                    End Using
                End If
                g1.DrawRectangle(New Pen(MyBorderColor), 0, 0, MyHScroll.Width - 1, MyHScroll.Height - 1)
            End Using
            ' The bar bitmap is placed at the bar's layout rectangle set in UpdateObjectSize.
            g.DrawImage(bmpScroll, MyHScroll.Left, MyHScroll.Top, MyHScroll.Width, MyHScroll.Height)
        End Using

        '垂直滚动条的背景
        '使用渐变色画底色
        Using br As New Drawing2D.LinearGradientBrush(New Point(MyVScroll.Left, 0), New Point(MyVScroll.Left + MyVScroll.Width, 0), _
            MyScrollDarkColor, MyScrollLightColor)
            ' The vertical bar's gradient is painted straight onto the frame before its own bitmap
            ' is drawn over it.
            br.WrapMode = Drawing2D.WrapMode.Tile
            g.FillRectangle(br, MyVScroll.Left, MyVScroll.Top, MyVScroll.Width, MyVScroll.Height)
        End Using
        Using bmpScroll As New Bitmap(MyVScroll.Width, MyVScroll.Height, g)
            Using g1 As Graphics = Graphics.FromImage(bmpScroll)
                g1.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                g1.Clear(MyScrollButtonDarkColor)

                '上滚动箭头--灰色背景上的黑色三角形
                Using gp As New Drawing2D.GraphicsPath
                    sw = 8
                    sy = 3
                    gp.AddLine(sw, sy, sw - sh, sy + sb)
                    gp.AddLine(sw - sh, sy + sb, sw + sh, sy + sb)
                    gp.AddLine(sw + sh, sy + sb, sw, sy)
                    If MyMouseOver = MouseOverObject.ScrollUpButton Then
                        g1.FillPath(New SolidBrush(MyScrollOverDarkColor), gp)
                    Else
                        g1.FillPath(Brushes.Black, gp)
                    End If
                End Using

                '下滚动箭头
                Using gp As New Drawing2D.GraphicsPath
                    sw = 8
                    sy = MyVScroll.Height - 4
                    gp.AddLine(sw, sy, sw - sh, sy - sb)
                    gp.AddLine(sw - sh, sy - sb, sw + sh, sy - sb)
                    gp.AddLine(sw + sh, sy - sb, sw, sy)
                    If MyMouseOver = MouseOverObject.ScrollDownButton Then
                        g1.FillPath(New SolidBrush(MyScrollOverDarkColor), gp)
                    Else
                        g1.FillPath(Brushes.Black, gp)
                    End If
                End Using

                '垂直背景，稍微深点

                Using BR As New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(MyVScroll.Width, 0), MyScrollDarkColor, MyScrollLightColor)
                    BR.WrapMode = Drawing2D.WrapMode.Tile
                    '仅画四个角落的半圓
                    g1.FillEllipse(BR, 0, MyVScroll.DHTCirDiameter, MyVScroll.DHTCirDiameter, MyVScroll.DHTCirDiameter)
                    g1.FillEllipse(BR, 0, MyVScroll.Height - MyVScroll.DHTCirDiameter * 2 - 1, MyVScroll.DHTCirDiameter, MyVScroll.DHTCirDiameter)
                    g1.FillRectangle(BR, 0, CInt(MyHScroll.DHTCirDiameter * 1.5), MyVScroll.Width - 1, MyVScroll.Height - MyVScroll.DHTCirDiameter * 3 - 1)
                End Using

                '可用滚动条
                If MyVScroll.Max > 0 Then
                    '按钮:纹理和凹下效果
                    Dim ButtonC1 As Color = MyScrollButtonDarkColor
                    ' The vertical thumb mirrors the horizontal one, positioned by DHTTop,
                    ' DHTHeight, DHTRectTop and DHTRectHeight.
                    Dim ButtonC2 As Color = MyScrollButtonLightColor
                    If MyMouseOver = MouseOverObject.ScrollVertical Then
                        ButtonC1 = MyScrollOverDarkColor
                        ButtonC2 = MyScrollOverLightColor
                    End If
                    '拖动发条
                    Using br As New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(MyVScroll.Width, 0), _
                        ButtonC1, ButtonC2)
                        br.WrapMode = Drawing2D.WrapMode.Tile

                        g1.FillPie(br, 0, MyVScroll.DHTCirDiameter + MyVScroll.DHTTop, MyVScroll.DHTCirDiameter, MyVScroll.DHTCirDiameter, -180, 180)
                        g1.FillPie(br, 0, MyVScroll.DHTTop + MyVScroll.DHTHeight, MyVScroll.DHTCirDiameter, MyVScroll.DHTCirDiameter, 0, 180)
                        g1.FillRectangle(br, 0, MyVScroll.DHTRectTop, MyVScroll.Width, MyVScroll.DHTRectHeight + 2)
                        g1.DrawArc(Pens.Black, 0, MyVScroll.DHTCirDiameter + MyVScroll.DHTTop, MyVScroll.DHTCirDiameter, MyVScroll.DHTCirDiameter, -180, 180)
                        g1.DrawArc(Pens.Black, 0, MyVScroll.DHTTop + MyVScroll.DHTHeight, MyVScroll.DHTCirDiameter, MyVScroll.DHTCirDiameter, 0, 180)
                        g1.DrawLine(Pens.Black, 0, MyVScroll.DHTRectTop, 0, MyVScroll.DHTRectTop + MyVScroll.DHTRectHeight)
                        g1.DrawLine(Pens.Black, MyVScroll.Width - 1, MyVScroll.DHTRectTop, MyVScroll.DHTCirDiameter, MyVScroll.DHTRectTop + MyVScroll.DHTRectHeight)
                    End Using
                End If

                g1.DrawRectangle(New Pen(MyBorderColor), 0, 0, MyVScroll.Width - 1, MyVScroll.Height - 1)
            End Using
            g.DrawImage(bmpScroll, MyVScroll.Left, MyVScroll.Top, MyVScroll.Width, MyVScroll.Height)
        End Using
    End Sub

    ''' <summary>
    ''' Recursively draws the child headers of a group, starting at Top. Depth is the number of
    ''' header levels the children may fill, and r = 0 means screen widths. With MyMaxDepth 3, a top
    ''' group is called with Top 21 and Depth 2; a leaf child gets hh = 42 and ends at 63, the
    ''' header bottom.
    ''' </summary>
    Private Sub ColumnsPrint(ByVal g As Graphics, ByVal TheColumns As ColumnCollection, _
        ByVal Left As Integer, ByVal Top As Integer, ByVal Depth As Integer, Optional ByVal r As Double = 0)
        '按列获取属性，递归调用,Left与X左边的点（关系），Top下边的是Y
        Dim nLeft As Integer = Left
        Dim hh As Integer
        Dim nWidth As Integer
        Dim nHeight As Integer
        Dim TotalWidth As Integer
        Dim p As String
        Dim i As Integer

        ' The loop variable TotalWidth is the child index here, not a width.
        For TotalWidth = 0 To TheColumns.Count - 1
            ' On screen (no r) a column's Width; in print its PrintWidth at the print scale r, as
            ' PrintOutput prints the top-level columns.
            Dim w As Integer = If(r = 0, TheColumns(TotalWidth).Width, CInt(TheColumns(TotalWidth).PrintWidth * r))
            ' A child group takes one level and recurses one level lower with its own Depth-1; a
            ' leaf stretches over Depth levels.
            hh = HeadUnitHeight
            g.DrawLine(New Pen(MyHeadLineColor), nLeft, Top, nLeft + w, Top)
            nWidth = GetWordWidth(TheColumns(TotalWidth).Text, MyFont)
            nHeight = GetWordHeight(MyFont)
            ' A money child spans all remaining levels, with its caption above a 15 px strip of 11
            ' place labels.
            If TheColumns(TotalWidth).IsMoney Then
                hh = HeadUnitHeight * Depth
                Dim C1 As Integer

                Dim C2 As Integer

                C1 = Top + hh - 15

                C2 = 15

                g.DrawString(TheColumns(TotalWidth).Text, MyFont, Brushes.Black, nLeft + ((w - nWidth) \ 2), Top + (hh - C2 - nHeight) \ 2)
                g.DrawLine(New Pen(MyHeadLineColor), nLeft, C1, nLeft + w, C1)
                '画钻探时画的表头
                p = "亿千百十万千百十元角分"
                For i = 0 To 10
                    g.DrawString(p.Substring(i, 1), New Font("宋体", 10), Brushes.Black, nLeft + i * 15, C1 + 2)
                    g.DrawLine(New Pen(MyHeadLineColor), nLeft + (i + 1) * 15, C1 + 1, nLeft + (i + 1) * 15, Top + hh)
                Next
            Else
                If TheColumns(TotalWidth).Items.Count > 0 Then
                    '画多重头(递归）,2为该列表的深度，表头的深度-1
                    ColumnsPrint(g, TheColumns(TotalWidth).Items, nLeft, Top + HeadUnitHeight, TheColumns(TotalWidth).Depth - 1, r)
                Else
                    hh = HeadUnitHeight * Depth
                End If
                g.DrawString(TheColumns(TotalWidth).Text, MyFont, Brushes.Black, nLeft + ((w - nWidth) \ 2), Top + (hh - nHeight) \ 2)
            End If
            ' Each child's right divider is as tall as its own cell, hh, so dividers of deeper
            ' children stop at their own level.
            g.DrawLine(New Pen(MyHeadLineColor), nLeft + w, Top, nLeft + w, Top + hh)
            nLeft = nLeft + w
        Next TotalWidth
    End Sub

    '注意窗体的焦点必须设置好,这是把鼠标单击，窗体等作为获得焦点的信号
    '鼠标单击,处理单元获得焦点,要能获得窗体(体注意窗体的焦点必须设置好)

#Region "鼠标、按钮等事件处理"

    ''' <summary>
    ''' Clicking takes focus, so keyboard events reach this control.
    ''' </summary>
    Private Sub Table_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        Me.Focus() '窗体获得焦点
    End Sub

    '窗体获得焦点
    Private Sub Table_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus

    End Sub

    '处理按键
    Private Sub Table_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

    End Sub

    Private Sub TableBase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Classifies the press in the order header divider, body, horizontal bar, vertical bar, with
    ''' later matches overriding earlier ones. The result decides what MouseMove, MouseUp and
    ''' Timer1_Tick do until release.
    ''' </summary>
    Private Sub Table_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        '在这里处理鼠标事件,分类进行,先分表头、单元格、滚动条
        Dim newMouseDown As MouseOverObject = MouseOverObject.None
        Dim BodyLeft As Integer
        Dim R As Integer
        Dim II As Integer
        Dim nLeft As Integer
        Dim nWidth As Integer
        Dim nRow As Integer

        Dim X As Integer
        Dim Y As Integer

        Dim PX As Integer
        Dim PY As Integer

        ' A divider is hit within 5 px of a non-money sub-column's right edge in scrolled
        ' coordinates: an edge at 140 is hit for 136 to 144. Only the anchor is stored here; the
        ' column comes from the hover pass.
        If e.Y < MyHeadsHeight Then
            BodyLeft = e.X + MyHScroll.Value '转换为数据实际的x坐标
            '遍历所有的子列,判断鼠标X对应的子列号,从零开始
            For R = 0 To MyColumnSubs.Count - 1
                If Not MyColumnSubs(R).IsMoney Then
                    If BodyLeft > MyColumnSubs(R).Left + MyColumnSubs(R).Width - 5 And _
                        BodyLeft < MyColumnSubs(R).Left + MyColumnSubs(R).Width + 5 Then
                        newMouseDown = MouseOverObject.HeadLine '头之间的分隔线处
                        MyX = e.X
                        MyY = e.Y
                        Exit For
                    End If
                End If
            Next
        End If
        ' Body row = (e.Y - body top) \ UnitHeight + scroll. e.Y 80 with top 21 and UnitHeight 22
        ' gives 59\22 = 2, plus Value 3 makes row 5. The column must satisfy Left < x ≤
        ' Left+Width, so zero-width hidden sub-columns never match, and rows past the end are
        ' dropped by ItemSelect.
        If IsInRect(e.Location, MyTableRect) Then
            newMouseDown = MouseOverObject.Body
            '将控件单元坐标转换为内存值:这里指可视的控件而非内存的实际值
            '转换为能用于确定行列的转换值,加上实际列宽值
            BodyLeft = e.X + MyHScroll.Value '转换为数据实际的x坐标
            '转换为能用于确定行列的转换值,加上实际行高值
            nRow = e.Y - MyTableRect.Top
            '遍历所有的子列,判断鼠标X对应的子列号,从零开始
            For II = 0 To MyColumnSubs.Count - 1
                If BodyLeft > MyColumnSubs(II).Left And _
                    BodyLeft <= MyColumnSubs(II).Left + MyColumnSubs(II).Width Then
                    nRow = nRow \ UnitHeight + MyVScroll.Value '行号=控件y坐标/行高+y滚动量
                    If e.Button = Windows.Forms.MouseButtons.Left Then
                        Me.ItemSelect(II, nRow, TableEventArgs.EventFromType.MouseLButton) '选择单元:子列号，行号
                    ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                        Me.ItemSelect(II, nRow, TableEventArgs.EventFromType.MouseRButton) '选择单元:子列号，行号
                    Else
                        Me.ItemSelect(II, nRow, TableEventArgs.EventFromType.Other)
                    End If
                    Exit For
                End If
            Next
        End If

        ' The ends of the horizontal bar act as buttons: one step, an immediate repaint, and
        ' Timer1 started for auto-repeat. A press on the thumb stores the drag anchor.
        If IsInRect(e.Location, New Rectangle(MyHScroll.Left, MyHScroll.Top, MyHScroll.Width, MyHScroll.Height)) Then
            '水平基点,控件绘制时的偏移值
            PX = e.X - MyHScroll.Left
            PY = e.Y - MyHScroll.Top
            '水平滚动条,只判断X是否在指定的区域
            If PX < MyHScroll.DHTCirDiameter Then
                newMouseDown = MouseOverObject.ScrollLeftButton
                MyHScroll.ScrollLeft(1)
                RePaint(Me.CreateGraphics)
                MyTickCnt = 0
                Timer1.Start()
            End If
            '其他和上面语句一样
            If PX > MyHScroll.Width - MyHScroll.DHTCirDiameter Then
                newMouseDown = MouseOverObject.ScrollRightButton
                MyHScroll.ScrollRight(1)
                RePaint(Me.CreateGraphics)
                MyTickCnt = 0
                Timer1.Start()
            End If
            If PX > MyHScroll.DHTCirDiameter + MyHScroll.DHTLeft And _
                PX < MyHScroll.DHTCirDiameter + MyHScroll.DHTLeft + _
                    MyHScroll.DHTWidth Then
                newMouseDown = MouseOverObject.ScrollHorizontal
                MyX = e.X
                MyY = e.Y
            End If
        End If

        ' The same button, repeat and thumb handling as above, on the vertical bar.
        If IsInRect(e.Location, New Rectangle(MyVScroll.Left, MyVScroll.Top, MyVScroll.Width, MyVScroll.Height)) Then
            '垂直偏移
            PX = e.X - MyVScroll.Left
            PY = e.Y - MyVScroll.Top
            If PY < MyVScroll.DHTCirDiameter Then
                newMouseDown = MouseOverObject.ScrollUpButton
                MyVScroll.ScrollUp(1)
                RePaint(Me.CreateGraphics)
                MyTickCnt = 0
                Timer1.Start()
            End If
            '其他和上面语句一样
            If PY > MyVScroll.Height - MyVScroll.DHTCirDiameter Then
                newMouseDown = MouseOverObject.ScrollDownButton
                MyVScroll.ScrollDown(1)
                RePaint(Me.CreateGraphics)
                MyTickCnt = 0
                Timer1.Start()
            End If
            If PY > MyVScroll.DHTCirDiameter + MyVScroll.DHTTop And _
                PY < MyVScroll.DHTCirDiameter + MyVScroll.DHTTop + _
                    MyVScroll.DHTHeight Then
                newMouseDown = MouseOverObject.ScrollVertical
                MyX = e.X
                MyY = e.Y
            End If
        End If
        ' OnMouseObjectChanged fires only when the pressed region differs from the previous press,
        ' not on every press.
        If Not MyMouseDown = newMouseDown Then
            OnMouseObjectChanged(newMouseDown)
            MyMouseDown = newMouseDown
        End If
        ' Puts MouseMove into drag mode until MouseUp clears it.
        MyMouseIsDown = True
    End Sub

    '不再处于鼠标状态
    Private Sub Table_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        ' Leaving the control resets the hover state and cursor; it repaints only if a region had
        ' been highlighted.
        Dim newMouseOver As MouseOverObject = MouseOverObject.None
        Cursor = Cursors.Default
        If Not Me.MyMouseOver = newMouseOver Then
            MyMouseOver = newMouseOver
            Me.RePaint(Me.CreateGraphics)
        End If
    End Sub

    '修改列的宽度
    Private Sub Table_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        '鼠标移动,分类改变鼠标形状
        Dim BX As Integer '鼠标基准点
        Dim BY As Integer '鼠标基准点
        '用于鼠标移动,修改相应的结构----------------------------------------------------
        Dim OldValue As Integer
        Dim MyColumn As Column
        Dim MyColWidth As Integer
        Dim NewColWidth As Integer
        '--------------------------------------------------------------------------------
        Dim newMouseOver As MouseOverObject
        Dim BodyLeft As Integer
        Dim II As Integer
        Dim PX As Integer
        Dim PY As Integer

        ' Drag mode. Thumb drags move DHTLeft or DHTTop by the pointer delta, and the anchor moves
        ' only when the value actually changed, so a clamped thumb stays put until the pointer
        ' comes back.
        If MyMouseIsDown Then
            Select Case MyMouseDown
                Case MouseOverObject.ScrollHorizontal
                    OldValue = MyHScroll.DHTLeft '保存修改前的值
                    MyHScroll.DHTLeft += (e.X - MyX)
                    If Not MyHScroll.DHTLeft = OldValue Then
                        MyX = e.X
                        RePaint(Me.CreateGraphics)
                    End If
                Case MouseOverObject.ScrollVertical
                    OldValue = MyVScroll.DHTTop '保存修改前的值
                    MyVScroll.DHTTop += (e.Y - MyY)
                    If Not MyVScroll.DHTTop = OldValue Then
                        MyY = e.Y
                        RePaint(Me.CreateGraphics)
                    End If
                ' Header resize: the top-level column is looked up by the hovered sub-column's
                ' name and its width changes by the delta, never below 20 px (100 dragged -90
                ' becomes 20). UpdateColumns rebuilds every offset before the repaint.
                Case MouseOverObject.HeadLine
                    '获得实际宽度,加上鼠标新位置到旧位置的偏移量
                    MyColumn = MyColumns.Find(MyColumnSubs(MyMouseCol).Name)
                    MyColWidth = MyColumn.Width
                    NewColWidth = MyColWidth + (e.X - MyX)
                    If NewColWidth < 20 Then NewColWidth = 20
                    If Not NewColWidth = MyColWidth Then
                        MyColumn.Width = NewColWidth
                        MyX = e.X
                        Me.UpdateColumns()
                        RePaint(Me.CreateGraphics)
                    End If
            End Select
        Else
            ' Hover mode. It uses the same region tests as MouseDown but only records the result,
            ' and it remembers which sub-column's divider is under the pointer.
            newMouseOver = MouseOverObject.None
            If e.Y < MyHeadsHeight Then
                BodyLeft = e.X + MyHScroll.Value '转换为数据实际的x坐标
                '遍历所有的子列,判断鼠标X对应的子列号,从零开始
                For II = 0 To MyColumnSubs.Count - 1
                    If Not MyColumnSubs(II).IsMoney Then
                        If BodyLeft > MyColumnSubs(II).Left + MyColumnSubs(II).Width - 5 And _
                            BodyLeft < MyColumnSubs(II).Left + MyColumnSubs(II).Width + 5 Then
                            newMouseOver = MouseOverObject.HeadLine '头之间的分隔线处
                            MyMouseCol = II
                            Exit For
                        End If
                    End If
                Next
            End If
            If IsInRect(e.Location, MyTableRect) Then
                newMouseOver = MouseOverObject.Body
            End If
            If IsInRect(e.Location, New Rectangle(MyHScroll.Left, MyHScroll.Top, MyHScroll.Width, MyHScroll.Height)) Then
                '水平基点,控件绘制时的偏移值
                PX = e.X - MyHScroll.Left
                PY = e.Y - MyHScroll.Top
                '水平滚动条,只判断X是否在指定的区域
                If PX < MyHScroll.DHTCirDiameter Then
                    newMouseOver = MouseOverObject.ScrollLeftButton
                End If
                '其他和上面语句一样
                If PX > MyHScroll.Width - MyHScroll.DHTCirDiameter Then
                    newMouseOver = MouseOverObject.ScrollRightButton
                End If
                If PX > MyHScroll.DHTCirDiameter + MyHScroll.DHTLeft And _
                    PX < MyHScroll.DHTCirDiameter + MyHScroll.DHTLeft + _
                        MyHScroll.DHTWidth Then
                    newMouseOver = MouseOverObject.ScrollHorizontal
                End If
            End If
            If IsInRect(e.Location, New Rectangle(MyVScroll.Left, MyVScroll.Top, MyVScroll.Width, MyVScroll.Height)) Then
                '垂直偏移
                PX = e.X - MyVScroll.Left
                PY = e.Y - MyVScroll.Top
                If PY < MyVScroll.DHTCirDiameter Then
                    newMouseOver = MouseOverObject.ScrollUpButton
                End If
                '其他和上面语句一样
                If PY > MyVScroll.Height - MyVScroll.DHTCirDiameter Then
                    newMouseOver = MouseOverObject.ScrollDownButton
                End If
                If PY > MyVScroll.DHTCirDiameter + MyVScroll.DHTTop And _
                    PY < MyVScroll.DHTCirDiameter + MyVScroll.DHTTop + _
                        MyVScroll.DHTHeight Then
                    newMouseOver = MouseOverObject.ScrollVertical
                End If
            End If
            ' Cursor changes and repaints happen only when the region changes, which keeps plain
            ' movement inside one region cheap.
            If Not MyMouseOver = newMouseOver Then
                MyMouseOver = newMouseOver
                If MyMouseOver = MouseOverObject.HeadLine Then
                    Me.Cursor = Cursors.SizeWE
                Else
                    Cursor = Cursors.Default
                End If
                RePaint(Me.CreateGraphics)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The width-change event fires once, at release, for a divider drag; every release also ends
    ''' drag mode and stops auto-repeat.
    ''' </summary>
    Private Sub Table_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        Dim tme As TableEventArgs

        If MyMouseIsDown Then
            '由于一次操作可以被多次发生,所以需
            Select Case MyMouseDown
                Case MouseOverObject.HeadLine
                    tme = New TableEventArgs(0, 0, TableEventArgs.EventFromType.None)
                    RaiseEvent ColumnWidthChanged(Me, tme)
            End Select
        End If


        MyMouseIsDown = False
        Timer1.Stop()
    End Sub

    ''' <summary>
    ''' Each wheel event scrolls 5 rows in the direction of Delta, whatever its size.
    ''' </summary>
    Private Sub Table_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        If e.Delta > 0 Then '鼠标滚轮前
            Me.MyVScroll.ScrollUp(5)
            RePaint(Me.CreateGraphics)
        End If
        If e.Delta < 0 Then '鼠标滚轮后
            Me.MyVScroll.ScrollDown(5)
            RePaint(Me.CreateGraphics)
        End If

    End Sub

    ''' <summary>
    ''' Paint reuses the same full redraw as every other path, onto the Graphics that Paint
    ''' supplies.
    ''' </summary>
    Private Sub TableBase_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        '，按照控件实际的显示范围绘制
        '显示实际的显示区域,每列初始时的宽度不是调整后的宽度,调整后要重新计算,或者只调整宽度
        '不管是怎么调整,调整后的每列X坐标计算还是一样的
        RePaint(e.Graphics)
    End Sub

    Private Sub VScrollBar1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs)
        '在控件周边绘制滚动条(滚动条和控件的外观结构分开设计）
        RePaint(Me.CreateGraphics)
    End Sub

    ''' <summary>
    ''' Resizing repaints at once; RePaint's own UpdateObjectSize call moves the bars and body to
    ''' the new size.
    ''' </summary>
    Private Sub Table_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        RePaint(Me.CreateGraphics)
    End Sub

    ''' <summary>
    ''' Auto-repeat: the first 10 ticks after a press only count; after that, each tick repeats one
    ''' step for as long as a scroll button stays pressed. Thumb, body and header presses are
    ''' ignored here.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If MyTickCnt < 10 Then '要先等待一段时间
            MyTickCnt += 1
        Else
            If MyMouseIsDown Then
                '当鼠标停留在滚动条一端只受按钮处于被抬起状态,在
                Select Case MyMouseDown
                    Case MouseOverObject.ScrollLeftButton
                        MyHScroll.ScrollLeft(1)
                        Me.RePaint(Me.CreateGraphics)
                    Case MouseOverObject.ScrollRightButton
                        MyHScroll.ScrollRight(1)
                        Me.RePaint(Me.CreateGraphics)
                    Case MouseOverObject.ScrollUpButton
                        MyVScroll.ScrollUp(1)
                        Me.RePaint(Me.CreateGraphics)
                    Case MouseOverObject.ScrollDownButton
                        MyVScroll.ScrollDown(1)
                        Me.RePaint(Me.CreateGraphics)
                End Select
            End If
        End If
    End Sub
#End Region

End Class
