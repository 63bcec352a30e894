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
End Module
