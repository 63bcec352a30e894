''' <summary>
''' Abstract base that gives the table Execution classes IDisposable. Dispose only marks the object
''' as disposed and suppresses finalization, since no resources are held here.
''' </summary>
Public MustInherit Class Base
    Implements IDisposable

#Region "IDisposable Support"
    Private disposedValue As Boolean    ' 检测冗余的调用

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Visual Basic 添加此代码是为了正确实现可处置模式。
    Public Sub Dispose() Implements IDisposable.Dispose
        ' 请勿更改此代码。请将清理代码放在上面的 Dispose (disposing As Boolean) 中...
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

End Class
