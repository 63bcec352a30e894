' A typed list of Accounts Structure rows, filled by the Execution load methods.
Namespace Accounts
Public Class StructureCollection : Inherits Collections.ObjectModel.Collection(Of [Structure])

End Class
End Namespace
