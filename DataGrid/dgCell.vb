''' <summary>
''' Holds one cell's text; any value assigned is converted to a String with CStr.
''' </summary>
Friend Class dgCell
    Private m_Text As String
    Property Text() As Object
        Get
            Return m_Text
        End Get
        Set(ByVal Value As Object)
            m_Text = CStr(Value)
        End Set
    End Property
End Class
