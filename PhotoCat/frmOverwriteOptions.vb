' Asks how to handle an image that already exists. The caller sets ImageNum to fill in the
' message, shows the form, and then reads OverwriteOption, which holds whichever radio button was
' checked when OK was clicked.
Imports AppFrame

Public Class frmOverwriteOptions

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Enum OverwriteOptions
        OWO_Never
        OWO_Always
        OWO_YesAndPrompt
        OWO_NoAndPrompt
    End Enum
    ''' <summary>
    ''' If OK is never clicked or no button is checked, this keeps its default of zero, which is
    ''' OWO_Never.
    ''' </summary>
    Private mi_OWO_Chosen As OverwriteOptions

#Region " BtnOK OK Clicks Handlers"

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        If rbOWAlways.Checked Then
            mi_OWO_Chosen = OverwriteOptions.OWO_Always
        ElseIf rbOWNever.Checked Then
            mi_OWO_Chosen = OverwriteOptions.OWO_Never
        ElseIf rbOWYesAndPrompt.Checked Then
            mi_OWO_Chosen = OverwriteOptions.OWO_YesAndPrompt
        ElseIf rbOWNoAndPrompt.Checked Then
            mi_OWO_Chosen = OverwriteOptions.OWO_NoAndPrompt
        End If

    End Sub


    Public ReadOnly Property OverwriteOption() As OverwriteOptions
        Get
            Return mi_OWO_Chosen
        End Get
    End Property

#End Region

    Public WriteOnly Property ImageNum() As Integer
        Set(ByVal Value As Integer)
            Me.lblMessage.Text = "Image " & Value & " already exists, please select overwrite process."
        End Set
    End Property

End Class
