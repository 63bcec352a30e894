' Holds the position, size and range settings of a scroll bar as plain stored values, with no
' drawing or input handling. Width and Height edit parts of the stored Size, and Left and Top edit
' parts of the stored Point, so both views of each always agree. Only Value has behavior on
' assignment: a changed value raises the Scroll event, carrying the old and new values, and then
' stores the new one. SetScroll is an overridable hook whose base body does nothing.
Imports System.Drawing
Imports System.Windows.Forms

Public Class Scroll
    Delegate Sub ScrollEventHandler(ByVal sender As Object, ByVal e As ScrollEventArgs)
    Event Scroll As ScrollEventHandler
    Dim MyLength As Integer

    Private MySize As Size
    Property Size() As Size
        Get
            Return MySize
        End Get
        Set(ByVal value As Size)
            MySize = value
        End Set
    End Property
    Property Width() As Integer
        Get
            Return MySize.Width
        End Get
        Set(ByVal value As Integer)
            ' MySize is a structure field, so assigning its Width changes the stored size in
            ' place.
            MySize.Width = value
        End Set
    End Property
    Property Height() As Integer
        Get
            Return MySize.Height
        End Get
        Set(ByVal value As Integer)
            MySize.Height = value
        End Set
    End Property


    Private MyLocation As Point
    Property Loaction() As Point
        Get
            Return MyLocation
        End Get
        Set(ByVal value As Point)
            MyLocation = value
        End Set
    End Property
    Property Left() As Integer
        Get
            Return MyLocation.X
        End Get
        Set(ByVal value As Integer)
            MyLocation.X = value
        End Set
    End Property
    Property Top() As Integer
        Get
            Return MyLocation.Y
        End Get
        Set(ByVal value As Integer)
            MyLocation.Y = value
        End Set
    End Property

    Private MyMax As Integer
    Property Max() As Integer
        Get
            Return MyMax
        End Get
        Set(ByVal value As Integer)
            MyMax = value
        End Set
    End Property
    Private MyMin As Integer
    Property Min() As Integer
        Get
            Return MyMin
        End Get
        Set(ByVal value As Integer)
            MyMin = value
        End Set
    End Property
    Private MyChange As Integer
    Property Change() As Integer
        Get
            Return MyChange
        End Get
        Set(ByVal value As Integer)
            MyChange = value
        End Set
    End Property


    ''' <summary>
    ''' The base body is empty, so calling this on a plain Scroll has no effect; derived classes
    ''' supply the behavior.
    ''' </summary>
    Public Overridable Sub SetScroll(ByVal value As Integer)

    End Sub

    Private MyValue As Integer
    Property Value() As Integer
        Get
            Return MyValue
        End Get
        Set(ByVal value As Integer)
            ' Assigning the current value again raises no event. The value is not limited to Min
            ' or Max here.
            If MyValue <> value Then
                ' The event fires before MyValue is updated, so handlers that read Value still see
                ' the old value. For example, a change from 10 to 25 raises ThumbTrack with old
                ' value 10 and new value 25, and Value becomes 25 only after the handlers return.
                Dim sa As New ScrollEventArgs(ScrollEventType.ThumbTrack, MyValue, value)
                RaiseEvent Scroll(Me, sa)
                MyValue = value
            End If
        End Set
    End Property
    Private MySlider As Integer
    Property Slider() As Integer
        Get
            Return MySlider
        End Get
        Set(ByVal value As Integer)
            MySlider = value
        End Set
    End Property


End Class
