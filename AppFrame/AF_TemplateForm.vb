Public Class AF_TemplateForm
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal b_HasSave As Boolean, Optional ByVal b_DoClose As Boolean = True)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        If b_HasSave Then
            Me.btnOK.Text = "&Save"
        End If
        mb_DoClose = b_DoClose
    End Sub

    Private mb_DoClose As Boolean = False
    Private me_Controller As Object

    Public Overridable Sub Notify(ByRef msgBlock As AF_Notify)

    End Sub

    ' Under Mono the toolbar, the Window menu or a click that brings a child window back gives its
    ' window the focus (WM_SETFOCUS, &H7), which it hands on to its active control without GotFocus.
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        MyBase.WndProc(m)
        If m.Msg = &H7 And Not Me.Focused Then OnGotFocus(EventArgs.Empty)
    End Sub

    Public Property Controller() As Object
        Get
            Controller = Me.me_Controller
        End Get
        Set(ByVal Value As Object)
            Me.me_Controller = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting DialogResult already ends a modal ShowDialog; mb_DoClose matters for modeless use,
    ''' where Hide keeps the form for reuse instead of closing it.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.DialogResult = DialogResult.Cancel
        If mb_DoClose Then
            Me.Close()
        Else
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' This only sets the result, so a modeless form stays open after OK or Save. A form that
    ''' saves on OK overrides it, so that only its own handler runs.
    ''' </summary>
    Protected Overridable Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
