' Stand-in for Internet Explorer's WebBrowser ActiveX control (the AxSHDocVw wrapper), a host
' program that these machines lack: a plain control with the members PhotoCat calls. It renders
' nothing; Navigate loads the page (a file, or about:blank) into an mshtml stand-in document,
' which keeps its HTML as text.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms

Public Class AxWebBrowser
    Inherits Control
    Implements ISupportInitialize

    Private me_Document As New mshtml.HTMLDocumentClass

    Public Property ContainingControl() As ContainerControl
    Public Property OcxState() As AxHost.State
    Public Property FullScreen() As Boolean

    Public ReadOnly Property Document() As Object
        Get
            Return me_Document
        End Get
    End Property

    Public Sub Navigate(ByVal URL As String)
        If File.Exists(URL) Then
            me_Document = New mshtml.HTMLDocumentClass(File.ReadAllText(URL))
        Else
            me_Document = New mshtml.HTMLDocumentClass
        End If
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub

End Class
