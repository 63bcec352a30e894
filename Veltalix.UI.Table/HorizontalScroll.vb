''' <summary>
''' A horizontal scroll bar that keeps a pixel offset for its slider in step with the inherited
''' Value. ScrollLeft, ScrollRight and SetScroll move Value and derive the offset from it, while
''' setting DHTLeft moves the offset and derives Value from it. The track is the control's width
''' less twice Height - 1. The slider may travel from 0 to the track width less the slider width.
''' </summary>
Public Class HorizontalScroll
    Inherits Scroll
    Private MyLeft As Integer
    Public Sub New()
        MyLeft = 0
    End Sub
    Public Sub ScrollLeft(Optional ByVal ChangeValue As Integer = 1)
        If Value > Min Then
            ' Worked case: Min 0, Max 10, Change 1, Value 5 and DHTMaxLeft 200 give Value 4 and
            ' MyLeft 80. The division is floating-point, and its result is then assigned to the
            ' Integer.
            Dim MyValue As Integer = Value - Change * ChangeValue
            If MyValue < Min Then MyValue = Min
            MyLeft = (MyValue - Min) / (Max - Min) * DHTMaxLeft
            Value = MyValue
        End If
    End Sub
    Public Sub ScrollRight(Optional ByVal ChangeValue As Integer = 1)
        If Value < Max Then
            Dim MyValue As Integer = Value + Change * ChangeValue
            If MyValue > Max Then MyValue = Max
            MyLeft = (MyValue - Min) / (Max - Min) * DHTMaxLeft
            Value = MyValue
        End If
    End Sub
    Public ReadOnly Property DHTCirDiameter() As Integer
        Get
            Return Height - 1
        End Get
    End Property
    Public ReadOnly Property DHTBackgroundWidth() As Integer
        Get
            Return Width - DHTCirDiameter * 2
        End Get
    End Property
    Public ReadOnly Property DHTWidth() As Integer
        Get
            Return Slider
        End Get
    End Property
    Public ReadOnly Property DHTMaxLeft() As Integer
        Get
            Return DHTBackgroundWidth - DHTWidth
        End Get
    End Property
    Public Overrides Sub SetScroll(ByVal value As Integer)
        MyBase.SetScroll(value)
        If Max <> Min Then
            ' E.g. Min 0, Max 100, value 50 and DHTMaxLeft 200 give a slider left of 100. As in
            ' ScrollLeft, MyLeft is set directly, so Value is the one asked for.
            MyLeft = (value - Min) / (Max - Min) * DHTMaxLeft
            Me.Value = value
        End If
    End Sub
    Public Property DHTLeft() As Integer
        Get
            Return MyLeft
        End Get
        Set(ByVal value As Integer)
            Dim MaxLeft As Integer = DHTMaxLeft
            If value < 0 Then
                MyLeft = 0
            ElseIf value > MaxLeft Then
                MyLeft = MaxLeft
            Else
                MyLeft = value
            End If
            ' Clamping first keeps Value within Min to Max. With DHTMaxLeft 200, Min 0 and Max 10,
            ' setting 130 gives CInt(6.5), which rounds to even, so Value is 6.
            Me.Value = Min + CInt((MyLeft / MaxLeft) * (Max - Min))
        End Set
    End Property
    Public ReadOnly Property DHTRectWidth() As Integer
        Get
            Return DHTWidth - DHTCirDiameter
        End Get
    End Property
    Public ReadOnly Property DHTRectLeft() As Integer
        Get
            Return Int(DHTCirDiameter * 1.5 + DHTLeft) - 1
        End Get
    End Property

End Class
