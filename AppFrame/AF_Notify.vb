''' <summary>
''' Carries one notification between framework objects: the constructor fixes the sender and
''' originator, and the caller then sets the message code, a parameter string and an optional object
''' before passing it on, for example to AF_TemplateForm.Notify, which takes it by reference.
''' </summary>
Public Class AF_Notify

    ''' <summary>
    ''' AF_NM_Max is one past the last kind, so the real kinds run from 0 to 5.
    ''' </summary>
    Enum AF_NotifyMessages
        AF_NM_DoCommand = 0
        AF_NM_FormActivated = 1
        AF_NM_GetWindowSize = 2
        AF_NM_Message = 3
        AF_NM_OptionChange = 4
        AF_NM_StatusChange = 5
        AF_NM_Max = 6
    End Enum


    ''' <summary>
    ''' The code is a plain Integer, so AF_NM_OptionChange is stored as 4 and any other number is
    ''' accepted without a check.
    ''' </summary>
    Private m_Msg As Integer
    Private ms_Params As String
    Private m_pObject As Object
    Private me_Originator As Object
    Private me_Sender As Object


    ''' <summary>
    ''' ByRef changes nothing for the caller because the parameters are only copied into fields and
    ''' never assigned.
    ''' </summary>
    Public Sub New(ByRef Sender As Object, _
                   ByRef Originator As Object)
        Me.me_Sender = Sender
        Me.me_Originator = Originator
    End Sub

    Public Property Message() As Integer
        Get
            Message = m_Msg
        End Get
        Set(ByVal Value As Integer)
            m_Msg = Value
        End Set
    End Property

    Public Property Params() As String
        Get
            Params = Me.ms_Params
        End Get
        Set(ByVal Value As String)
            Me.ms_Params = Value
        End Set
    End Property

    Public Property pObject() As Object
        Get
            pObject = Me.m_pObject
        End Get
        Set(ByVal Value As Object)
            Me.m_pObject = Value
        End Set
    End Property

    Public Property Originator() As Object
        Get
            Originator = Me.me_Originator
        End Get
        Set(ByVal Value As Object)
            Me.me_Originator = Value
        End Set
    End Property

    Public Property Sender() As Object
        Get
            Sender = Me.me_Sender
        End Get
        Set(ByVal Value As Object)
            Me.me_Sender = Value
        End Set
    End Property

End Class
