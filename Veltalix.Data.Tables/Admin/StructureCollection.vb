' A typed list of Admin Structure rows that adds nothing to the base collection.
Namespace Admin
Public Class StructureCollection : Inherits Collections.ObjectModel.Collection(Of [Structure])

End Class
End Namespace
