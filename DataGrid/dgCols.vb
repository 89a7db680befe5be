''' <summary>
''' Column store keyed by the column index as a string. Add builds a dgCol with that index and data
''' field, and adding the same index twice throws from the underlying dictionary.
''' </summary>
Friend Class dgCols
    Inherits System.Collections.DictionaryBase

    Public Default Property Item(ByVal key As String) As dgCol
        Get
            Item = CType(Dictionary.Item(key), dgCol)
        End Get
        Set(ByVal Value As dgCol)
            Dictionary.Item(key) = Value
        End Set
    End Property

    Public Function Add(ByVal Index As Integer, ByVal dataField As String)
        Dim obj As dgCol
        obj = New dgCol(Index)
        obj.DataField = dataField
        Me.Dictionary.Add(Index.ToString, obj)
        Add = obj
        obj = Nothing
    End Function

End Class
