Option Strict Off
Option Explicit On

Partial Class frmDataSources
    Inherits AF_TemplateForm

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtDataBase As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents lblProvider As System.Windows.Forms.Label
    Friend WithEvents lblDataBase As System.Windows.Forms.Label
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents txtProvider As System.Windows.Forms.TextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.txtDataBase = New System.Windows.Forms.TextBox
        Me.lblPassword = New System.Windows.Forms.Label
        Me.lblUserName = New System.Windows.Forms.Label
        Me.lblDataBase = New System.Windows.Forms.Label
        Me.txtServer = New System.Windows.Forms.TextBox
        Me.lblServer = New System.Windows.Forms.Label
        Me.txtProvider = New System.Windows.Forms.TextBox
        Me.lblProvider = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(16, 184)
        Me.btnOK.Visible = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(96, 184)
        Me.btnClose.Visible = True
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(88, 104)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(80, 21)
        Me.txtUserName.TabIndex = 21
        Me.txtUserName.Text = ""
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(88, 136)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(80, 21)
        Me.txtPassword.TabIndex = 20
        Me.txtPassword.Text = ""
        '
        'txtDataBase
        '
        Me.txtDataBase.Location = New System.Drawing.Point(88, 72)
        Me.txtDataBase.Name = "txtDataBase"
        Me.txtDataBase.Size = New System.Drawing.Size(80, 21)
        Me.txtDataBase.TabIndex = 19
        Me.txtDataBase.Text = ""
        '
        'lblPassword
        '
        Me.lblPassword.Location = New System.Drawing.Point(8, 136)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(64, 16)
        Me.lblPassword.TabIndex = 18
        Me.lblPassword.Text = "Password:"
        '
        'lblUserName
        '
        Me.lblUserName.Location = New System.Drawing.Point(8, 104)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(64, 16)
        Me.lblUserName.TabIndex = 17
        Me.lblUserName.Text = "User Name:"
        '
        'lblDataBase
        '
        Me.lblDataBase.Location = New System.Drawing.Point(8, 72)
        Me.lblDataBase.Name = "lblDataBase"
        Me.lblDataBase.Size = New System.Drawing.Size(64, 16)
        Me.lblDataBase.TabIndex = 16
        Me.lblDataBase.Text = "Data Base:"
        '
        'txtServer
        '
        Me.txtServer.Location = New System.Drawing.Point(88, 40)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(80, 21)
        Me.txtServer.TabIndex = 15
        Me.txtServer.Text = ""
        '
        'lblServer
        '
        Me.lblServer.Location = New System.Drawing.Point(8, 40)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(64, 16)
        Me.lblServer.TabIndex = 14
        Me.lblServer.Text = "Server:"
        '
        'txtProvider
        '
        Me.txtProvider.Location = New System.Drawing.Point(88, 8)
        Me.txtProvider.Name = "txtProvider"
        Me.txtProvider.Size = New System.Drawing.Size(80, 21)
        Me.txtProvider.TabIndex = 13
        Me.txtProvider.Text = ""
        '
        'lblProvider
        '
        Me.lblProvider.Location = New System.Drawing.Point(8, 8)
        Me.lblProvider.Name = "lblProvider"
        Me.lblProvider.Size = New System.Drawing.Size(64, 16)
        Me.lblProvider.TabIndex = 12
        Me.lblProvider.Text = "Provider:"
        '
        'frmDataSources
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(176, 214)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtUserName, Me.txtPassword, Me.txtDataBase, Me.lblPassword, Me.lblUserName, Me.lblDataBase, Me.txtServer, Me.lblServer, Me.txtProvider, Me.lblProvider, Me.btnOK, Me.btnClose})
        Me.Name = "frmDataSources"
        Me.Text = "Data Sources"
        Me.ResumeLayout(False)

    End Sub

End Class
