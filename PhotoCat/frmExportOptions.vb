Imports AppFrame

Public Class frmExportOptions

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Enum ExportSourceOptions
        ES_DataBase
        ES_NotSet
        ES_OriginalFile
        ES_Thumbnail
    End Enum

    ''' <summary>
    ''' Only ES_DataBase or ES_OriginalFile is ever returned; ES_NotSet and ES_Thumbnail never come
    ''' from this dialog.
    ''' </summary>
    Public ReadOnly Property Source() As ExportSourceOptions
        Get
            If rbDataBase.Checked Then
                Return ExportSourceOptions.ES_DataBase
            Else
                Return ExportSourceOptions.ES_OriginalFile
            End If
        End Get
    End Property

End Class
