''' <summary>
''' Holds one expression's key, text and a pipe-delimited code, and splits that code into FROM and
''' WHERE parts; Code must be set before either is read.
''' </summary>
Friend Class Expression
    Private ms_Code As String
    Private ms_Expression As String
    Private ms_ExprKey As String

    Friend ReadOnly Property Key() As String
        Get
            ' The "EK:" prefix keeps this key distinct from the bare ExpressionKey value.
            Return "EK:" & ms_ExprKey
        End Get
    End Property

    Friend Property ExpressionKey() As String
        Get
            Return ms_ExprKey
        End Get
        Set(ByVal Value As String)
            ms_ExprKey = Value
        End Set
    End Property

    Friend Property Code() As String
        Get
            Return ms_Code
        End Get
        Set(ByVal Value As String)
            ms_Code = Value
        End Set
    End Property

    Friend Property Expression() As String
        Get
            Return ms_Expression
        End Get
        Set(ByVal Value As String)
            ms_Expression = Value
        End Set
    End Property

    Friend ReadOnly Property FROM() As String
        Get
            Dim s_Code As String
            Dim as_Code() As String
            s_Code = ms_Code
            as_Code = s_Code.Split("|"c)

            ' With no pipe there is no FROM part, so "A" gives "" while "A|B" gives "A".
            If as_Code.Length = 1 Then
                Return ""
            End If

            Return as_Code(0)
        End Get
    End Property

    Friend ReadOnly Property WHERE() As String
        Get
            Dim s_Code As String
            Dim as_Code() As String

            s_Code = ms_Code

            as_Code = s_Code.Split("|"c)

            ' Without a pipe the whole code is the WHERE part; segments past the second are
            ' ignored, so "A|B|C" gives "B".
            If as_Code.Length < 2 Then
                Return ms_Code
            End If

            Return as_Code(1)
        End Get
    End Property
End Class
