' Collects a name, a high-level description and a description, keeps the dialog open while any is
' blank, and exchanges the trimmed values as one XML element with Name, SubTreeName and NodeName
' attributes.
Imports System.Xml
Imports AppFrame

Partial Public Class frmNewTree

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Check Data
        Dim strError As String = ""
        ' Each failing check overwrites the earlier message, so only the last blank field is
        ' reported; with all three empty the user sees "Please enter a description!".
        If txtName.Text.Trim.Length = 0 Then strError = "Please enter a name!"
        If txtSubTree.Text.Trim.Length = 0 Then strError = "Please enter a high level description!"
        If txtNode.Text.Trim.Length = 0 Then strError = "Please enter a description!"

        If strError.Length > 0 Then
            Dim objNotify As AF_Notify = New AF_Notify(Me, Me)
            objNotify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
            objNotify.Params = "<Data Interval=""2"" Beep=""Y"" Text=""" & strError & """ />"
            Controller.Notify(objNotify) ' Error warning
            objNotify = Nothing
            ' Setting DialogResult to None keeps the modal form open for correction.
            Me.DialogResult = DialogResult.None
        End If
    End Sub

    <System.ComponentModel.BrowsableAttribute(False)> _
    Public Property Info() As XmlDocument
        Get
            Dim objInfo As XmlDocument
            objInfo = New XmlDocument
            ' Escaping keeps quotes, ampersands or angle brackets in user text from breaking
            ' LoadXml.
            objInfo.LoadXml("<Info Name=""" & System.Security.SecurityElement.Escape(txtName.Text.Trim) & """ SubTreeName=""" & System.Security.SecurityElement.Escape(txtSubTree.Text.Trim) & """ NodeName=""" & System.Security.SecurityElement.Escape(txtNode.Text.Trim) & """ />")
            Return objInfo
        End Get
        Set(ByVal Value As XmlDocument)
            ' Extract data structure
            txtName.Text = AF_Utils.GetXMLText(Value.ChildNodes(0), "Name", True, "", "")
            txtSubTree.Text = AF_Utils.GetXMLText(Value.ChildNodes(0), "SubTreeName", True, "", "")
            txtNode.Text = AF_Utils.GetXMLText(Value.ChildNodes(0), "NodeName", True, "", "")
        End Set
    End Property

End Class
