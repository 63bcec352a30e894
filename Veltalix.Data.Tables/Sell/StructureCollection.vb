' An ordered list of Sell Structure objects, filled by the Execution loaders.
Namespace Sell
Public Class StructureCollection : Inherits ObjectModel.Collection(Of [Structure])

End Class
End Namespace
