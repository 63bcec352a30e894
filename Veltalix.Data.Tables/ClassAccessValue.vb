''' <summary>Access数据字段类</summary>
Public Class ClassAccessValue

#Region "实例化过程"

    ''' <summary>实例化</summary>
    Public Sub New(ByVal value As String)
        MyValue = value
    End Sub

#End Region

#Region "事件方法"

    ''' <summary>我的值</summary>
    Private MyValue As String = ""

    ''' <summary>值(给数字段用)</summary>
    Public ReadOnly Property Value() As String
        Get
            ' Doubles each single quote and wraps the result in quotes, so O'Neil gives 'O''Neil'.
            ' A Nothing value throws here.
            Return "'" & MyValue.Replace("'", "''") & "'"
        End Get
    End Property

    ''' <summary>键值(给如SELECT ... LIKE xxx用)</summary>
    Public ReadOnly Property KeyValue() As String
        Get
            ' Doubles quotes and wraps each [ or ] in brackets so LIKE matches them literally; for
            ' example, a[1] becomes a[[]1[]]. No outer quotes are added.
            Return System.Text.RegularExpressions.Regex.Replace(MyValue.Replace("'", "''"), "[\[\]]", "[$0]")
        End Get
    End Property

#End Region

End Class
