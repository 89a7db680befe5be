' Stand-in for Internet Explorer's HTML document (the mshtml interop assembly), a host program
' that these machines lack: the members PhotoCat calls. The document keeps its HTML as text, so
' that what the code writes into its body or into an element found by its id can be read back.
Imports System.Text.RegularExpressions

Public Class HTMLDocumentClass

    Private ms_Html As String
    Private me_Body As HTMLElement

    Public Sub New()
        Me.New("<HTML><HEAD></HEAD><BODY></BODY></HTML>")
    End Sub

    Public Sub New(ByVal Html As String)
        ms_Html = Html
        me_Body = New HTMLElement(Me, "")
    End Sub

    ' The document's right-click (HTMLDocumentEvents2's oncontextmenu), raised by the host.
    Public Event HTMLDocumentEvents2_Event_oncontextmenu(ByVal pEvtObj As IHTMLEventObj)

    Public ReadOnly Property body() As HTMLElement
        Get
            Return me_Body
        End Get
    End Property

    Public ReadOnly Property all() As HTMLElementCollection
        Get
            Return New HTMLElementCollection(Me)
        End Get
    End Property

    ' Finds the content of the element with the given id (the body for ""): the text between its
    ' start tag and the matching end tag, or up to the end of the text when it is never closed.
    Friend Function Find(ByVal id As String, ByRef i_Start As Integer, ByRef i_End As Integer) As Boolean
        Dim ls_Pattern As String
        If id = "" Then
            ls_Pattern = "<(BODY)\b[^>]*>"
        Else
            Dim ls_ID As String = Regex.Escape(id)
            ls_Pattern = "<(\w+)\b[^>]*?\sID\s*=\s*(?:'" & ls_ID & "'|""" & ls_ID & """|" & ls_ID & "(?=[\s/>]))[^>]*>"
        End If
        Dim l_Start As Match = Regex.Match(ms_Html, ls_Pattern, RegexOptions.IgnoreCase)
        If Not l_Start.Success Then Return False
        i_Start = l_Start.Index + l_Start.Length
        i_End = ms_Html.Length
        Dim li_Depth As Integer = 1
        Dim l_Tag As Match = New Regex("<(/?)" & l_Start.Groups(1).Value & "\b[^>]*>", RegexOptions.IgnoreCase).Match(ms_Html, i_Start)
        While l_Tag.Success
            li_Depth += If(l_Tag.Groups(1).Value = "/", -1, 1)
            If li_Depth = 0 Then
                i_End = l_Tag.Index
                Exit While
            End If
            l_Tag = l_Tag.NextMatch()
        End While
        Return True
    End Function

    Friend Property Content(ByVal id As String) As String
        Get
            Dim li_Start, li_End As Integer
            If Not Find(id, li_Start, li_End) Then Return Nothing
            Return ms_Html.Substring(li_Start, li_End - li_Start)
        End Get
        Set(ByVal Value As String)
            Dim li_Start, li_End As Integer
            If Not Find(id, li_Start, li_End) Then Return
            ms_Html = ms_Html.Substring(0, li_Start) & Value & ms_Html.Substring(li_End)
        End Set
    End Property

End Class

' An element of a document: the body, or the element with an id.
Public Class HTMLElement

    Private me_Document As HTMLDocumentClass
    Private ms_ID As String
    Private me_Style As New HTMLStyle

    Friend Sub New(ByVal Document As HTMLDocumentClass, ByVal id As String)
        me_Document = Document
        ms_ID = id
    End Sub

    Public ReadOnly Property id() As String
        Get
            Return ms_ID
        End Get
    End Property

    Public Property innerHTML() As String
        Get
            Return me_Document.Content(ms_ID)
        End Get
        Set(ByVal Value As String)
            me_Document.Content(ms_ID) = Value
        End Set
    End Property

    Public ReadOnly Property style() As HTMLStyle
        Get
            Return me_Style
        End Get
    End Property

End Class

Public Class HTMLStyle
    Public Property margin() As String
End Class

' The document's all collection: item(id) is the element with that id, Nothing when there is none.
Public Class HTMLElementCollection

    Private me_Document As HTMLDocumentClass

    Friend Sub New(ByVal Document As HTMLDocumentClass)
        me_Document = Document
    End Sub

    Public Function item(ByVal name As String) As HTMLElement
        Dim li_Start, li_End As Integer
        If Not me_Document.Find(name, li_Start, li_End) Then Return Nothing
        Return New HTMLElement(me_Document, name)
    End Function

End Class

' The event object that the document hands to its event handlers.
Public Interface IHTMLEventObj
    Property cancelBubble() As Boolean
    ReadOnly Property srcElement() As HTMLElement
    ReadOnly Property x() As Integer
    ReadOnly Property y() As Integer
End Interface
