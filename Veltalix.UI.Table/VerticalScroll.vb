''' <summary>
''' Vertical scroll bar that keeps a slider pixel offset, MyTop, in step with the base Value.
''' ScrollUp, ScrollDown and SetScroll map a new Value onto the track, and the DHTTop setter maps a
''' pixel offset back onto Value. The DHT properties work out the track and slider geometry from
''' Width, Height and Slider.
''' </summary>
Public Class VerticalScroll
    Inherits Scroll

    Private MyTop As Integer
    Public Sub New()
        MyTop = 0
    End Sub

    Public Sub ScrollUp(Optional ByVal ChangeValue As Integer = 1)
        If Value > Min Then
            ' Steps by Change times ChangeValue and clamps at Min. For example, Value 50, Change
            ' 10, Min 0 and Max 100 give 40, and with DHTMaxTop 200, MyTop becomes 80.
            Dim NewValue As Integer = Value - Change * ChangeValue
            If NewValue < Min Then NewValue = Min
            Me.MyTop = ((NewValue - Min) / (Max - Min)) * Me.DHTMaxTop
            Value = NewValue
        End If
    End Sub

    Public Sub ScrollDown(Optional ByVal ChangeValue As Integer = 1)
        If Value < Max Then
            Dim NewValue As Integer = Value + Change * ChangeValue
            If NewValue > Max Then NewValue = Max
            Me.MyTop = ((NewValue - Min) / (Max - Min)) * Me.DHTMaxTop
            Value = NewValue
        End If
    End Sub

    Public Overrides Sub SetScroll(ByVal value As Integer)
        MyBase.SetScroll(value)
        If Max <> Min Then
            ' Skipped when Max equals Min, which would divide by zero. As in ScrollUp, MyTop is
            ' set directly, so Value is the one asked for.
            Me.MyTop = ((value - Min) / (Max - Min)) * DHTMaxTop
            Me.Value = value
        End If
    End Sub

#Region "直角梯形改善的滚动条"
    ''' <summary>直角梯形改善的滚动条-圆弧直径</summary>
    Public ReadOnly Property DHTCirDiameter() As Integer
        Get
            Return Me.Width - 1
        End Get
    End Property
    ''' <summary>直角梯形改善的滚动条-直角梯形高度</summary>
    Public ReadOnly Property DHTBackgroundHeight() As Integer
        Get
            ' Height minus the two end arcs; for example, Width 17 and Height 300 give a diameter
            ' of 16 and a track of 268 pixels.
            Return Me.Height - DHTCirDiameter * 2
        End Get
    End Property
    ''' <summary>直角梯形改善的滚动条-滑块高度</summary>
    Public ReadOnly Property DHTHeight() As Integer
        Get
            Return Slider
        End Get
    End Property
    ''' <summary>直角梯形改善的滚动条-滑块最大TOP值</summary>
    Public ReadOnly Property DHTMaxTop() As Integer
        Get
            Return DHTBackgroundHeight - DHTHeight
        End Get
    End Property
    ''' <summary>改变滑块的Top值，自动改变主值.</summary>
    Public Property DHTTop() As Integer
        Get
            Return MyTop
        End Get
        Set(ByVal Value As Integer)
            Dim Max As Integer = DHTMaxTop
            If Value < 0 Then
                Me.MyTop = 0
            ElseIf Value > Max Then
                Me.MyTop = Max
            Else
                Me.MyTop = Value
            End If
            ' Maps the clamped offset back onto the range; for example, offset 114 of 228 with Min
            ' 0 and Max 100 gives Value 50. The local Max shadows the property, so the range end
            ' is read through Me.Max.
            Me.Value = Min + CInt((Me.MyTop / Max) * (Me.Max - Me.Min))
        End Set
    End Property

    ''' <summary>直角梯形改善的滚动条-矩形高度</summary>
    Public ReadOnly Property DHTRectHeight() As Integer
        Get
            Return DHTHeight - DHTCirDiameter
        End Get
    End Property
    ''' <summary>直角梯形改善的滚动条-矩形Top值</summary>
    Public ReadOnly Property DHTRectTop() As Integer
        Get
            Return Int(DHTCirDiameter * 1.5 + Me.DHTTop) - 1
        End Get
    End Property
#End Region

End Class
