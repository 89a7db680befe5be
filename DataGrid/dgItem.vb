''' <summary>
''' One grid row, with its own dgCells created with the item and never replaced, and a freely
''' settable status.
''' </summary>
Friend Class dgItem

    Private m_Cells As New dgCells
    Private mi_Status As DG_ItemStatus

    Public ReadOnly Property Cells() As dgCells
        Get
            Return m_Cells
        End Get
    End Property

    Property Status() As DG_ItemStatus
        Get
            Return mi_Status
        End Get
        Set(ByVal Value As DG_ItemStatus)
            mi_Status = Value
        End Set
    End Property
End Class
