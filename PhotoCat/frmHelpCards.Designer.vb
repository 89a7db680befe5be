Partial Public Class frmHelpCards
    Inherits AppFrame.AF_TemplateForm

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmHelpCards))
        Me.chkShowAtStartup = New System.Windows.Forms.CheckBox
        Me.pnlBrowser = New System.Windows.Forms.Panel
        Me.wbMain = New AxSHDocVw.AxWebBrowser
        Me.dcHelpCards = New DataCombo.DataCombo
        Me.Label1 = New System.Windows.Forms.Label
        Me.pnlBrowser.SuspendLayout()
        CType(Me.wbMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(560, 432)
        Me.btnClose.Visible = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(480, 432)
        Me.btnOK.Visible = True
        '
        'chkShowAtStartup
        '
        Me.chkShowAtStartup.Location = New System.Drawing.Point(8, 432)
        Me.chkShowAtStartup.Name = "chkShowAtStartup"
        Me.chkShowAtStartup.Size = New System.Drawing.Size(112, 24)
        Me.chkShowAtStartup.TabIndex = 1
        Me.chkShowAtStartup.Text = "Show At Startup"
        '
        'pnlBrowser
        '
        Me.pnlBrowser.Controls.AddRange(New System.Windows.Forms.Control() {Me.wbMain})
        Me.pnlBrowser.Name = "pnlBrowser"
        Me.pnlBrowser.Size = New System.Drawing.Size(640, 424)
        Me.pnlBrowser.TabIndex = 4
        '
        'wbMain
        '
        Me.wbMain.ContainingControl = Me
        Me.wbMain.Enabled = True
        Me.wbMain.OcxState = CType(resources.GetObject("wbMain.OcxState"), System.Windows.Forms.AxHost.State)
        Me.wbMain.Size = New System.Drawing.Size(632, 424)
        Me.wbMain.TabIndex = 4
        '
        'dcHelpCards
        '
        Me.dcHelpCards.DroppedDown = False
        Me.dcHelpCards.Location = New System.Drawing.Point(192, 432)
        Me.dcHelpCards.MaxDropDownItems = 8
        Me.dcHelpCards.Name = "dcHelpCards"
        Me.dcHelpCards.Size = New System.Drawing.Size(272, 21)
        Me.dcHelpCards.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(128, 432)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 16)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Help Cards:"
        '
        'frmHelpCards
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(634, 456)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnOK, Me.btnClose, Me.Label1, Me.dcHelpCards, Me.pnlBrowser, Me.chkShowAtStartup})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmHelpCards"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "PhotoCat Help Cards"
        Me.pnlBrowser.ResumeLayout(False)
        CType(Me.wbMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

#Region "controls"

    Friend WithEvents chkShowAtStartup As System.Windows.Forms.CheckBox
    Friend WithEvents pnlBrowser As System.Windows.Forms.Panel
    Friend WithEvents dcHelpCards As DataCombo.DataCombo
    Friend WithEvents wbMain As AxSHDocVw.AxWebBrowser
    Friend WithEvents Label1 As System.Windows.Forms.Label

#End Region

End Class
