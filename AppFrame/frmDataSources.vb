' Edits data-source connection settings and exchanges them as an XML Params string. Setting Params
' parses the string and fills the five text boxes from the first node's attributes. The getter
' instead returns what the last button press stored, so the caller reads it after the form hides.
' OK rebuilds the element from the boxes, and Close stores an empty string.
Option Strict Off
Option Explicit On 

Imports System.Xml

Friend Class frmDataSources
    Inherits AF_TemplateForm

    Dim m_Params As String

    Public Sub New()
        MyBase.New(False, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Overrides Sub Notify(ByRef Msg As AF_Notify)

    End Sub

    Public Overloads Property Params() As String
        Get
            Params = m_Params
        End Get
        Set(ByVal Value As String)
            Dim oDoc As New XmlDocument
            ' Clearing the resolver stops LoadXml from fetching external DTDs or entities.
            oDoc.XmlResolver = Nothing
            oDoc.LoadXml(Value)

            txtProvider.Text = AF_Utils.GetXMLAttribute(oDoc.ChildNodes(0), "Provider", "", "")
            txtServer.Text = AF_Utils.GetXMLAttribute(oDoc.ChildNodes(0), "Server", "", "")
            txtDataBase.Text = AF_Utils.GetXMLAttribute(oDoc.ChildNodes(0), "DataBase", "", "")
            txtUserName.Text = AF_Utils.GetXMLAttribute(oDoc.ChildNodes(0), "UserName", "", "")
            txtPassword.Text = AF_Utils.GetXMLAttribute(oDoc.ChildNodes(0), "Password", "", "")
            oDoc = Nothing
        End Set
    End Property


    Private Sub btnClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click, btnOK.Click
        ' Reading sender.name late-bound relies on Option Strict Off.
        Select Case sender.name
            Case "btnClose"
                m_Params = ""
            Case "btnOK"
                ' Escaping each value stops quotes, ampersands or angle brackets in the text from
                ' breaking the attribute syntax.
                m_Params = "<Params Provider=""" & System.Security.SecurityElement.Escape(txtProvider.Text) & """ Server=""" & System.Security.SecurityElement.Escape(txtServer.Text) & """ DataBase=""" & System.Security.SecurityElement.Escape(txtDataBase.Text) & _
                """ UserName=""" & System.Security.SecurityElement.Escape(txtUserName.Text) & """ Password=""" & System.Security.SecurityElement.Escape(txtPassword.Text) & """ />"
            Case Else
                MessageBox.Show(sender.name)
        End Select
        ' Hiding rather than closing keeps the form and m_Params available to the caller.
        Me.Hide()
    End Sub
End Class
