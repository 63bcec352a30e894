''' <summary>
''' 系统主界面
''' </summary>
Public Class Form1

    '定义双缓冲缓存图片
    Private MyCache As Bitmap

    '定义GDI管理类
    Private MyGDI As New ClsGDI(Me)


    ''' <summary>
    '''  窗体加载事件
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    '''  重绘主函数
    ''' </summary>
    Private Sub RePaint(ByVal eg As Graphics)

        ' 检查画布尺寸
        If Me.Width > 0 And Me.Height > 0 Then

            ' 将缓存图片绘制到画布
            If MyCache IsNot Nothing Then
                ' The cache is drawn at the form's top-left at its own pixel size, so any area
                ' beyond the cache stays as painted before; until the first Resize builds the
                ' cache, nothing is drawn.
                eg.DrawImageUnscaled(MyCache, 0, 0)
            End If

        End If

    End Sub

    ''' <summary>
    ''' 窗体重绘事件
    ''' </summary>
    Private Sub Form1_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint

        ' 根据缓存信息重新绘制画布
        RePaint(e.Graphics)

    End Sub

    ''' <summary>
    ''' 窗体大小改变事件
    ''' </summary>
    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize

        ' 最小化判断，防止发生异常
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub


        ' 检查是否已有保存
        If Not MyCache Is Nothing Then

            ' 检查是否需要重绘(必须分多次检测才不会出错！！！)
            Dim MyCheck As Boolean = False
            ' The two checks are ORed into MyCheck, so a change in either dimension forces a
            ' rebuild; for example, a 300x200 cache against a 400x200 display rectangle sets it
            ' True on the width alone.
            MyCheck = MyCheck Or (Not Me.DisplayRectangle.Width = MyCache.Width)
            MyCheck = MyCheck Or (Not Me.DisplayRectangle.Height = MyCache.Height)

            ' 开始检查是否需要重绘
            If MyCheck Then

                ' 创建临时绘图缓冲防止图形闪烁
                Using MyTemp As New Bitmap(Me.DisplayRectangle.Width, Me.DisplayRectangle.Height)

                    ' 将原画面复制到新画布
                    Using MyG As Graphics = Graphics.FromImage(MyTemp)
                        If Not MyCache Is Nothing Then
                            ' The old cache is stretched to the new size, so in the 300x200 to
                            ' 400x200 case each pixel widens by a factor of 4/3.
                            MyG.DrawImage(MyCache, 0, 0, Me.DisplayRectangle.Width, Me.DisplayRectangle.Height)
                        End If
                    End Using

                    ' 先释放原图再创建新图
                    If Not MyCache Is Nothing Then MyCache.Dispose()
                    ' The replacement is created only after the old bitmap is disposed; the
                    ' stretched copy in MyTemp carries the picture across the swap.
                    MyCache = New Bitmap(Me.DisplayRectangle.Width, Me.DisplayRectangle.Height)

                    ' 从临时缓冲中获取图片
                    Using MyG As Graphics = Graphics.FromImage(MyCache)
                        ' MyTemp and the new cache share the same size, so an unscaled copy fills
                        ' it exactly.
                        MyG.DrawImageUnscaled(MyTemp, 0, 0)
                    End Using

                    ' 在新缓冲中重新绘图
                    MyGDI.Refresh(MyCache)

                    ' 开始重绘
                    Using G As Graphics = Me.CreateGraphics
                        ' This draws at once through CreateGraphics rather than waiting for a
                        ' Paint event.
                        RePaint(G)
                    End Using

                End Using

            End If

        Else

            ' 如果无图片缓存，开始重建缓冲
            MyCache = New Bitmap(Me.DisplayRectangle.Width, Me.DisplayRectangle.Height)

            ' 开始重绘
            MyGDI.Refresh(MyCache)
            ' This is the first-build path, which shows the freshly refreshed cache straight away,
            ' as the rebuild branch does.
            Using G As Graphics = Me.CreateGraphics
                RePaint(G)
            End Using

        End If

    End Sub

End Class
