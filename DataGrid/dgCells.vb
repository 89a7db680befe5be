''' <summary>
''' Keyed store of one row's cells. Add wraps the text in a new dgCell and keys it by the current
''' count, so cells added in order get keys "0", "1", "2" and are read back by those strings.
''' </summary>
Friend Class dgCells
    Inherits System.Collections.DictionaryBase
    Default Property Item(ByVal key As String) As dgCell
        Get
            Return CType(Dictionary.Item(key), dgCell)
        End Get
        Set(ByVal Value As dgCell)
            Dictionary.Item(key) = Value
        End Set
    End Property
    Function Add(ByVal text As String)
        Dim objNewMember As dgCell
        objNewMember = New dgCell
        objNewMember.Text = text
        Dictionary.Add(Dictionary.Count.ToString, objNewMember)
        Add = objNewMember
        objNewMember = Nothing
    End Function
End Class
