Partial Public Class frmOverwriteOptions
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
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmOverwriteOptions))
        Me.rbOWAlways = New System.Windows.Forms.RadioButton
        Me.rbOWNever = New System.Windows.Forms.RadioButton
        Me.rbOWYesAndPrompt = New System.Windows.Forms.RadioButton
        Me.rbOWNoAndPrompt = New System.Windows.Forms.RadioButton
        Me.lblMessage = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(96, 154)
        Me.btnOK.Visible = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(176, 154)
        Me.btnClose.Visible = True
        '
        'rbOWAlways
        '
        Me.rbOWAlways.Location = New System.Drawing.Point(56, 48)
        Me.rbOWAlways.Name = "rbOWAlways"
        Me.rbOWAlways.Size = New System.Drawing.Size(120, 24)
        Me.rbOWAlways.TabIndex = 3
        Me.rbOWAlways.Text = "Always Overwrite"
        '
        'rbOWNever
        '
        Me.rbOWNever.Location = New System.Drawing.Point(56, 72)
        Me.rbOWNever.Name = "rbOWNever"
        Me.rbOWNever.Size = New System.Drawing.Size(120, 24)
        Me.rbOWNever.TabIndex = 4
        Me.rbOWNever.Text = "Never Overwrite"
        '
        'rbOWYesAndPrompt
        '
        Me.rbOWYesAndPrompt.Checked = True
        Me.rbOWYesAndPrompt.Location = New System.Drawing.Point(16, 96)
        Me.rbOWYesAndPrompt.Name = "rbOWYesAndPrompt"
        Me.rbOWYesAndPrompt.Size = New System.Drawing.Size(208, 24)
        Me.rbOWYesAndPrompt.TabIndex = 5
        Me.rbOWYesAndPrompt.TabStop = True
        Me.rbOWYesAndPrompt.Text = "Overwrite Now and Prompt In Future"
        '
        'rbOWNoAndPrompt
        '
        Me.rbOWNoAndPrompt.Location = New System.Drawing.Point(8, 120)
        Me.rbOWNoAndPrompt.Name = "rbOWNoAndPrompt"
        Me.rbOWNoAndPrompt.Size = New System.Drawing.Size(240, 24)
        Me.rbOWNoAndPrompt.TabIndex = 6
        Me.rbOWNoAndPrompt.Text = "Don't Overwrite Now but Prompt In Future"
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(8, 8)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(248, 24)
        Me.lblMessage.TabIndex = 7
        Me.lblMessage.Text = "Label1"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmOverwriteOptions
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(256, 182)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblMessage, Me.rbOWNoAndPrompt, Me.rbOWYesAndPrompt, Me.rbOWNever, Me.btnOK, Me.btnClose, Me.rbOWAlways})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmOverwriteOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Image Overwrite Options"
        Me.ResumeLayout(False)

    End Sub

#End Region

#Region " Controls Declarations "

    Friend WithEvents rbOWAlways As System.Windows.Forms.RadioButton
    Friend WithEvents rbOWNever As System.Windows.Forms.RadioButton
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents rbOWYesAndPrompt As System.Windows.Forms.RadioButton
    Friend WithEvents rbOWNoAndPrompt As System.Windows.Forms.RadioButton

#End Region

End Class
