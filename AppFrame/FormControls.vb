''' <summary>
''' Keeps FormControl entries in a dictionary keyed by each control's Name, read back through the
''' string indexer. Add builds an entry from the control and its data field, flags, format and
''' description, and returns it. When no ID field is given, the data field is used as the ID field.
''' Adding a second control with an existing name throws.
''' </summary>
Friend Class FormControls
    Inherits DictionaryBase

    Private m_ItemIdx As Integer = 0
    Default ReadOnly Property Item(ByVal key As String) As FormControl
        Get
            Return CType(Dictionary.Item(key), FormControl)
        End Get
    End Property

    Function Add(ByRef Control As Control, DataField As String, Flags As String, Format As String, UserDescription As String, Optional IDField As String = "") As Object
        Dim FormDic As FormControl

        FormDic = New FormControl

        FormDic.DataField = DataField
        If IDField = "" Then
            FormDic.IDField = DataField
        Else
            FormDic.IDField = IDField
        End If

        FormDic.Flags = Flags
        FormDic.Format = Format
        FormDic.UserDescrption = UserDescription
        FormDic.Control = Control

        MyBase.Dictionary.Add(Control.Name, FormDic)

        Add = FormDic
        FormDic = Nothing

    End Function

End Class
