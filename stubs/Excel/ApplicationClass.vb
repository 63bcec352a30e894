' Stand-in for Excel's interop assembly (Microsoft.Office.Interop.Excel), which Table.SendToExcel
' loads from its own folder and late-binds. Excel is a host program that is not here: this keeps
' the cells written to the first sheet and, once made Visible, writes the sheet as tab-separated
' text to a file in the temp folder and prints that file's path.
Imports System.IO
Imports System.Text

Public Class ApplicationClass
    Private ReadOnly MyBooks As New Workbooks(Me)
    Private MyVisible As Boolean
    Private MyPath As String = ""

    Public Property Visible As Boolean
        Get
            Return MyVisible
        End Get
        Set(ByVal value As Boolean)
            MyVisible = value
            If value Then
                MyPath = Path.Combine(Path.GetTempPath(), "Sheet-" & Guid.NewGuid().ToString("N") & ".txt")
                Console.WriteLine(MyPath)
                Save()
            End If
        End Set
    End Property

    Public ReadOnly Property Workbooks As Workbooks
        Get
            Return MyBooks
        End Get
    End Property

    Public ReadOnly Property Rows As New Range

    Public ReadOnly Property Columns(ByVal index As Integer) As Range
        Get
            Return New Range
        End Get
    End Property

    ''' <summary>Writes the first sheet of the first book while the application is visible.</summary>
    Friend Sub Save()
        If Not MyVisible OrElse MyBooks.Count = 0 Then Exit Sub
        Dim sheet As Worksheet = MyBooks.Item(0).Worksheets(1)
        Dim sb As New StringBuilder
        For r As Integer = 1 To sheet.RowCount
            Dim line(sheet.ColumnCount - 1) As String
            For c As Integer = 1 To sheet.ColumnCount
                line(c - 1) = Convert.ToString(sheet.Cells(r, c))
            Next
            sb.AppendLine(String.Join(vbTab, line))
        Next
        File.WriteAllText(MyPath, sb.ToString())
    End Sub
End Class

Public Class Workbooks
    Inherits List(Of Workbook)
    Private ReadOnly MyApp As ApplicationClass
    Friend Sub New(ByVal app As ApplicationClass)
        MyApp = app
    End Sub
    Public Overloads Function Add() As Workbook
        Dim book As New Workbook(MyApp)
        MyBase.Add(book)
        Return book
    End Function
End Class

Public Class Workbook
    Private ReadOnly MySheet As Worksheet
    Friend Sub New(ByVal app As ApplicationClass)
        MySheet = New Worksheet(app)
    End Sub
    Public ReadOnly Property Worksheets(ByVal index As Integer) As Worksheet
        Get
            Return MySheet
        End Get
    End Property
End Class

Public Class Worksheet
    Private ReadOnly MyApp As ApplicationClass
    Private ReadOnly MyCells As New Dictionary(Of Tuple(Of Integer, Integer), Object)
    Friend RowCount As Integer
    Friend ColumnCount As Integer
    Friend Sub New(ByVal app As ApplicationClass)
        MyApp = app
    End Sub
    ''' <summary>A cell; text that starts with an apostrophe is kept literally, without it.</summary>
    Public Property Cells(ByVal row As Integer, ByVal column As Integer) As Object
        Get
            Dim v As Object = Nothing
            MyCells.TryGetValue(Tuple.Create(row, column), v)
            Return v
        End Get
        Set(ByVal value As Object)
            Dim s As String = TryCast(value, String)
            If s IsNot Nothing AndAlso s.StartsWith("'") Then value = s.Substring(1)
            MyCells(Tuple.Create(row, column)) = value
            RowCount = Math.Max(RowCount, row)
            ColumnCount = Math.Max(ColumnCount, column)
            MyApp.Save()
        End Set
    End Property
End Class

Public Class Range
    Public Property RowHeight As Double
    Public Property ColumnWidth As Double
End Class
