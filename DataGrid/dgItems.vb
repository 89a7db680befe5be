''' <summary>
''' Ordered list of rows addressed by position. Add appends a new empty dgItem and returns it as
''' Object. Insert and Remove shift every later position, so indexes held elsewhere can go stale.
''' </summary>
Friend Class dgItems
    Inherits System.Collections.CollectionBase

    Public Default Property Item(ByVal Index As Integer) As dgItem
        Get
            Item = CType(InnerList.Item(Index), dgItem)
        End Get
        Set(ByVal Value As dgItem)
            InnerList.Item(Index) = Value
        End Set
    End Property

    Public Function Add() As Object
        Dim objNewMember As dgItem
        objNewMember = New dgItem
        InnerList.Add(objNewMember)
        Add = objNewMember
        objNewMember = Nothing
    End Function

    Public Function Insert(ByVal Item As dgItem, ByVal Index As Integer)
        InnerList.Insert(Index, Item)
    End Function

    Public Function Remove(ByVal Item As dgItem)
        InnerList.Remove(Item)
    End Function

End Class
