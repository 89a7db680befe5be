''' <summary>
''' Keeps an ordered, index-addressed list of Expression objects, with Add building each one from a
''' key and text at a chosen position.
''' </summary>
Friend Class Expressions
    Inherits CollectionBase
    Default Public Property Item(ByVal Index As Integer) As Expression
        Get
            Return CType(InnerList(Index), Expression)
        End Get
        Set(ByVal Value As Expression)
            InnerList(Index) = Value
        End Set
    End Property

    Public Function Add(ByVal s_ExprKey As String, ByVal s_Expression As String, ByVal i_Position As Integer) As Expression
        Dim o_Expression As New Expression
        o_Expression.ExpressionKey = s_ExprKey
        o_Expression.Expression = s_Expression

        ' Insert shifts later items up; the position must lie between 0 and Count, and Code is
        ' left unset.
        Me.InnerList.Insert(i_Position, CType(o_Expression, Object))

        Add = o_Expression
        o_Expression = Nothing
    End Function

    Public Sub Remove(ByVal Index As Integer)
        InnerList.RemoveAt(Index)
    End Sub
End Class
