Namespace AccountsCategory
''' <summary>
''' An ordered list of category rows.
''' </summary>
Public Class StructureCollection : Inherits Collections.ObjectModel.Collection(Of [Structure])

End Class
End Namespace
