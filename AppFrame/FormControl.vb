''' <summary>
''' Holds the binding metadata for one form control: its data field name, ID field, flags, format,
''' user description and the control reference itself. AF_DAL keeps these in its registry, finds
''' them by control Name and reads DataField to name XML elements or fields. It reads Format to
''' convert loaded values and IDField to read or select DataCombo items. Detach clears Control
''' before the registry is emptied.
''' </summary>
Friend Class FormControl
    Private ms_DataField As String
    Private ms_IDField As String
    Private ms_Flags As String
    Private ms_Format As String
    Private ms_UserDsc As String
    Private me_Control As Windows.Forms.Control
    Public Property DataField() As String
        Get
            DataField = ms_DataField
        End Get
        Set(ByVal Value As String)
            ms_DataField = Value
        End Set
    End Property
    Public Property IDField() As String
        Get
            IDField = ms_IDField
        End Get
        Set(ByVal Value As String)
            ms_IDField = Value
        End Set
    End Property
    Public Property Flags() As String
        Get
            Flags = ms_Flags
        End Get
        Set(ByVal Value As String)
            ms_Flags = Value
        End Set
    End Property
    Public Property Format() As String
        Get
            Format = ms_Format
        End Get
        Set(ByVal Value As String)
            ms_Format = Value
        End Set
    End Property
    Public Property UserDescrption() As String
        Get
            UserDescrption = ms_UserDsc
        End Get
        Set(ByVal Value As String)
            ms_UserDsc = Value
        End Set
    End Property
    Public Property Control() As Windows.Forms.Control
        Get
            Control = me_Control
        End Get
        Set(ByVal Value As Windows.Forms.Control)
            me_Control = Value
        End Set
    End Property
End Class
