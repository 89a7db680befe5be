' A prompt dialog. The constructor stores the prompt, and the Load handler copies it into
' lblPrompt. OK copies the typed text into ms_Input, sets DialogResult to OK and hides the form,
' so the caller can still read InputText. Close sets ms_Input to an empty string. The InputText
' setter writes to the text box rather than the field, so the getter returns the typed value only
' after OK.
Partial Public Class AF_InputBox
    Inherits AF_TemplateForm

    Private ms_Input As String
    Private ms_Prompt As String

    Public Sub New(ByVal s_Prompt As String)
        MyBase.New(False, False)

        ms_Prompt = s_Prompt

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region " Event Handlers "

    Private Sub AF_InputBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblPrompt.Text = ms_Prompt
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ms_Input = ""
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ms_Input = txtInput.Text
        DialogResult = DialogResult.OK
        Hide()
    End Sub

#End Region

#Region " Properties "

    Public Property InputText() As String
        Get
            Return ms_Input
        End Get
        Set(ByVal Value As String)
            txtInput.Text = Value
        End Set
    End Property

#End Region


End Class
