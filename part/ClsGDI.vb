''' <summary>
''' 用于创建GDI+绘图界面
''' </summary>

Public Class ClsGDI

    Private MyOwner As Form
    Private MyList() As Integer
    Private MyCache() As Bitmap

    Public Sub New(ByVal owner As Form)

        ' 设置内部关联窗体
        MyOwner = owner

    End Sub


    Public Sub Refresh(ByVal gCache As Bitmap)

        ' 创建指向缓存的绘图管理
        Using MyG As Graphics = Graphics.FromImage(gCache)

            ' 清空原背景
            MyG.Clear(Color.White)

            ' 开始绘图
            If MyCache IsNot Nothing And MyList IsNot Nothing Then
                For MyIndex As Integer = 0 To MyList.Length - 1
                    ' Each entry of MyList indexes MyCache; layers draw in list order at the
                    ' origin, unscaled, so later entries cover earlier ones.
                    MyG.DrawImageUnscaled(MyCache(MyList(MyIndex)), 0, 0)
                Next
            End If

        End Using

    End Sub

End Class
