''' <summary>结构项</summary>
Public Class ClassStructureItem

    ''' <summary>名称</summary>
    Public Property Name As String
    ''' <summary>值</summary>
    Public Property Value As String

    ''' <summary>实例化</summary>
    Public Sub New()
        ' Both properties start as empty strings, so reading Value before any assignment does not
        ' give Nothing.
        MyBase.new()
        Name = ""
        Value = ""
    End Sub

End Class
