Partial Public Class frmExportOptions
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
        Me.rbDataBase = New System.Windows.Forms.RadioButton
        Me.rbOriginalFile = New System.Windows.Forms.RadioButton
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(98, 66)
        Me.btnClose.Visible = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(18, 66)
        Me.btnOK.Visible = True
        '
        'rbDataBase
        '
        Me.rbDataBase.Checked = True
        Me.rbDataBase.Location = New System.Drawing.Point(16, 8)
        Me.rbDataBase.Name = "rbDataBase"
        Me.rbDataBase.Size = New System.Drawing.Size(160, 16)
        Me.rbDataBase.TabIndex = 3
        Me.rbDataBase.TabStop = True
        Me.rbDataBase.Text = "Use Image From Data Base"
        '
        'rbOriginalFile
        '
        Me.rbOriginalFile.Location = New System.Drawing.Point(16, 32)
        Me.rbOriginalFile.Name = "rbOriginalFile"
        Me.rbOriginalFile.Size = New System.Drawing.Size(144, 16)
        Me.rbOriginalFile.TabIndex = 4
        Me.rbOriginalFile.Text = "Use Original Source File"
        '
        'frmExportOptions
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(178, 94)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.rbOriginalFile, Me.btnOK, Me.btnClose, Me.rbDataBase})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmExportOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Export Options"
        Me.ResumeLayout(False)

    End Sub

#End Region

#Region " Controls Declarations "
    Friend WithEvents rbOriginalFile As System.Windows.Forms.RadioButton
    Friend WithEvents rbDataBase As System.Windows.Forms.RadioButton
#End Region

End Class
