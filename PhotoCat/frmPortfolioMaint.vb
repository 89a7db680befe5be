''' <summary>
''' Edits a portfolio's name and notes in two text boxes, exposing each as a string property that
''' reads and writes its box directly, with no separate stored copy.
''' </summary>
Public Class frmPortfolioMaint
    Inherits AppFrame.AF_TemplateForm

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    Public Property PortfolioName() As String
        Get
            Return txtName.Text
        End Get
        Set(ByVal Value As String)
            txtName.Text = Value
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return txtNotes.Text
        End Get
        Set(ByVal Value As String)
            txtNotes.Text = Value
        End Set
    End Property

End Class
