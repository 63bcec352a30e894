' Holds one product category record as named fields in a ClassStructureCollection, with typed
' properties layered over it. Clear gives each field its default and caches its position, and the
' typed properties then read and write through those cached positions. The default Properties
' indexer reaches the same fields by name. Belong and ID are stored as text and converted back on
' each read. StructureCollection is a plain typed list of these records.
Imports Veltalix

Namespace ProductCategory
    Public Class [Structure]
        Private MyStructure As New Veltalix.Data.Tables.ClassStructureCollection
        ''' <summary>
        ''' These cached positions in MyStructure stay 0 until Clear runs, so every typed property
        ''' relies on the constructor having called Clear.
        ''' </summary>
        Private gBelongIndex As Integer
        Private gBelongPathIndex As Integer
        Private gIDIndex As Integer
        Private gInitialsIndex As Integer
        Private gNameIndex As Integer

#Region " 构造 "
        Public Sub New()
            Clear()
        End Sub

        ''' <summary>
        ''' Sets Belong and ID to 0 and the text fields to empty, then refreshes each cached
        ''' position. New calls it, so the positions are set before any property is used, and
        ''' calling it again resets an existing record.
        ''' </summary>
        Public Sub Clear()
            MyStructure("Belong").Value = 0
            gBelongIndex = MyStructure.GetIndex("Belong")
            MyStructure("BelongPath").Value = ""
            gBelongPathIndex = MyStructure.GetIndex("BelongPath")
            MyStructure("ID").Value = 0
            gIDIndex = MyStructure.GetIndex("ID")
            MyStructure("Initials").Value = ""
            gInitialsIndex = MyStructure.GetIndex("Initials")
            MyStructure("Name").Value = ""
            gNameIndex = MyStructure.GetIndex("Name")
        End Sub
#End Region

#Region " 属性 "
        ''' <summary>
        ''' Looks a field up by name in the same store, so a value set here is seen by that field's
        ''' typed property, and the other way round.
        ''' </summary>
        Default Public Property Properties(ByVal Name As String) As String
            Get
                Return MyStructure(Name).Value
            End Get
            Set(ByVal value As String)
                MyStructure(Name).Value = value
            End Set
        End Property

        Public Property Belong() As Double
            Get
                Return CType(MyStructure(gBelongIndex).Value, Veltalix.String).toDouble
            End Get
            Set(ByVal value As Double)
                MyStructure(gBelongIndex).Value = value.ToString
            End Set
        End Property

        Public Property BelongPath() As String
            Get
                Return MyStructure(gBelongPathIndex).Value
            End Get
            Set(ByVal value As String)
                MyStructure(gBelongPathIndex).Value = value
            End Set
        End Property

        Public Property ID() As Long
            Get
                Return CType(MyStructure(gIDIndex).Value, Veltalix.String).toLong
            End Get
            Set(ByVal value As Long)
                MyStructure(gIDIndex).Value = value.ToString
            End Set
        End Property

        Public Property Initials() As String
            Get
                Return MyStructure(gInitialsIndex).Value
            End Get
            Set(ByVal value As String)
                MyStructure(gInitialsIndex).Value = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return MyStructure(gNameIndex).Value
            End Get
            Set(ByVal value As String)
                MyStructure(gNameIndex).Value = value
            End Set
        End Property
#End Region
    End Class

    Public Class StructureCollection
        Inherits System.Collections.ObjectModel.Collection(Of [Structure])

#Region " 构造函数 "


#End Region

#Region " 属性 "


#End Region

#Region " 方法 "


#End Region
    End Class
End Namespace
