''' <summary>
''' Groups four drawing colors for a table: text, background, light and dark.
''' </summary>
Public Class Colors
    Public Property TextColor As Drawing.Color
    Public Property BackgroundColor As Drawing.Color
    Public Property LightColor As Drawing.Color
    Public Property DarkColor As Drawing.Color
End Class
