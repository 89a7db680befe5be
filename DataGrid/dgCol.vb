''' <summary>
''' Describes one grid column: the data field it shows, an ID field that starts empty, a format
''' string, an edit mode, an optional DataCombo drop-down and a display position. Index is fixed by
''' the constructor, while DisplayIndex starts at -1 and can be changed freely. The properties only
''' store values and check nothing against each other.
''' </summary>
Friend Class dgCol

    Private ms_DataField As String
    Private ms_IDField As String = ""

    Private mi_DisplayIndex As Integer = -1
    Private me_DropDown As DataCombo.DataCombo = Nothing
    Private mi_EditMode As DG_ColEditOptions
    Private mi_Index As Integer
    Private ms_Format As String

    Public Sub New(ByVal Index As Integer)
        mi_Index = Index
    End Sub

    Public Property DataField() As String
        Get
            DataField = ms_DataField
        End Get
        Set(ByVal Value As String)
            ms_DataField = Value
        End Set
    End Property
    Public ReadOnly Property IsFormatted() As Boolean
        Get
            ' DataField must be set first, because IndexOf on an unset field fails. A comma or
            ' tilde anywhere counts: "First,Last" gives True and "Name" gives False.
            Return ms_DataField.IndexOf(",") >= 0 Or ms_DataField.IndexOf("~") >= 0
        End Get
    End Property

    Public Property DisplayIndex() As Integer
        Get
            DisplayIndex = mi_DisplayIndex
        End Get
        Set(ByVal Value As Integer)
            mi_DisplayIndex = Value
        End Set
    End Property

    Public Property DropDown() As DataCombo.DataCombo
        Get
            DropDown = me_DropDown
        End Get
        Set(ByVal Value As DataCombo.DataCombo)
            me_DropDown = Value
        End Set
    End Property

    Public Property EditMode() As DG_ColEditOptions
        Get
            EditMode = mi_EditMode
        End Get
        Set(ByVal Value As DG_ColEditOptions)
            mi_EditMode = Value
        End Set
    End Property

    Public Property Format() As String
        Get
            Return ms_Format
        End Get
        Set(ByVal Value As String)
            ms_Format = Value
        End Set
    End Property

    Public Property IDField() As String
        Get
            Return ms_IDField
        End Get
        Set(ByVal Value As String)
            ms_IDField = Value
        End Set
    End Property

    Public ReadOnly Property Index() As Integer
        Get
            Return mi_Index
        End Get
    End Property

End Class
