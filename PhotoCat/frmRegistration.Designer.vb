Partial Public Class frmRegistration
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
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblUser = New System.Windows.Forms.Label
        Me.lblOrganisation = New System.Windows.Forms.Label
        Me.lblRegNum = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(144, 88)
        Me.btnClose.Visible = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(64, 88)
        Me.btnOK.Visible = False
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 16)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Registration:"
        '
        'lblUser
        '
        Me.lblUser.Location = New System.Drawing.Point(8, 24)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(208, 16)
        Me.lblUser.TabIndex = 4
        Me.lblUser.Text = "User"
        '
        'lblOrganisation
        '
        Me.lblOrganisation.Location = New System.Drawing.Point(8, 40)
        Me.lblOrganisation.Name = "lblOrganisation"
        Me.lblOrganisation.Size = New System.Drawing.Size(208, 16)
        Me.lblOrganisation.TabIndex = 5
        Me.lblOrganisation.Text = "Organisation"
        '
        'lblRegNum
        '
        Me.lblRegNum.Location = New System.Drawing.Point(8, 56)
        Me.lblRegNum.Name = "lblRegNum"
        Me.lblRegNum.Size = New System.Drawing.Size(208, 16)
        Me.lblRegNum.TabIndex = 6
        Me.lblRegNum.Text = "RegNum"
        '
        'frmRegistration
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(224, 116)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnOK, Me.btnClose, Me.Label4, Me.lblUser, Me.lblOrganisation, Me.lblRegNum})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmRegistration"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Registration Details"
        Me.ResumeLayout(False)

    End Sub

#End Region

#Region " Controls Declarations "
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents lblOrganisation As System.Windows.Forms.Label
    Friend WithEvents lblRegNum As System.Windows.Forms.Label
#End Region

End Class
