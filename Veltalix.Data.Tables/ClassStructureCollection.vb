' Keeps named ClassStructureItem entries in the order they were added and looks them up by name,
' ignoring case. Reading a missing name through the default property creates it, which is how the
' Structure classes build their fields.
Imports System.Collections.ObjectModel
''' <summary>结构集合</summary>
Public Class ClassStructureCollection : Inherits Collection(Of ClassStructureItem)

#Region "普通方法"

    Public Function GetIndex(ByVal Name As String) As Integer
        Name = Name.ToLower
        ' The function name serves as the loop variable, so Exit Function returns the index of the
        ' first match. The result is -1 when nothing matches.
        For GetIndex = 0 To Items.Count - 1
            If Items.Item(GetIndex).Name.ToLower = Name Then Exit Function
        Next
        Return -1
    End Function

#End Region

#Region "默认属性"

    Default Overloads ReadOnly Property Item(ByVal Name As String) As ClassStructureItem
        Get
            Dim i_Index As Integer = GetIndex(Name)
            If i_Index >= 0 Then Return Items.Item(i_Index)
            Dim o_Item As New ClassStructureItem
            o_Item.Name = Name
            o_Item.Value = ""
            Items.Add(o_Item)
            Return o_Item
        End Get
    End Property

#End Region

End Class
