' An ordered list of SellList Structure objects that Execution's GetDatas fills.
Imports System.Collections.ObjectModel
Namespace SellList
Public Class StructureCollection : Inherits Collection(Of [Structure])

End Class
End Namespace
