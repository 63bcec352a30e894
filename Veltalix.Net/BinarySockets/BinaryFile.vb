Namespace BinarySockets
    ''' <summary>A file being received: its name, its full length, where it is kept and how much has come.</summary>
    Public Class BinaryFile
        Public Sub New(ByVal Name As String, ByVal AllBytes As Long, ByVal Path As String)
            Me.Name = Name
            Me.AllBytes = AllBytes
            Me.Path = Path
        End Sub
        Public Property Name As String
        Public Property AllBytes As Long
        Public Property Path As String
        Public Property TransBytes As Long
    End Class
End Namespace
