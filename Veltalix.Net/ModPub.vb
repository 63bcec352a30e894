''' <summary>
''' Source of process-wide increasing numbers.
''' </summary>
Module ModPub
    Private MyIndex As Int64 = 0
    ''' <summary>
    ''' Returns 1 on the first call, then one more each call.
    ''' </summary>
    Public Function GetWholeIndex() As Int64
        MyIndex += 1
        Return MyIndex
    End Function

    ''' <summary>The number a text holds; 0 when it holds none.</summary>
    <Runtime.CompilerServices.Extension()>
    Public Function toInteger(ByVal Text As String) As Integer
        Dim Result As Integer = 0
        Integer.TryParse(Text, Result)
        Return Result
    End Function
End Module
