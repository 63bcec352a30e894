' Typed list of Socket wrappers, which the server exposes as Items.
Imports System.Collections.ObjectModel

Namespace Sockets
    Public Class SocketCollection
        Inherits Collection(Of [Socket])
    End Class
End Namespace
