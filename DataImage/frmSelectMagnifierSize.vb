''' <summary>
''' Modal dialog that asks for the screen size an image is scaled to. ScreenSize gives the chosen
''' size after OK and DI_SS_NoneSelected after Cancel.
''' </summary>
Friend Class frmSelectMagnifierSize
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents rb640x480 As System.Windows.Forms.RadioButton
    Friend WithEvents rb800x600 As System.Windows.Forms.RadioButton
    Friend WithEvents rb1024x768 As System.Windows.Forms.RadioButton
    Friend WithEvents rb1280x1024 As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Their DialogResult values close the modal dialog; ScreenSize reads the result afterwards.
    ''' </summary>
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.rb640x480 = New System.Windows.Forms.RadioButton
        Me.rb800x600 = New System.Windows.Forms.RadioButton
        Me.rb1024x768 = New System.Windows.Forms.RadioButton
        Me.rb1280x1024 = New System.Windows.Forms.RadioButton
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'rb640x480
        '
        Me.rb640x480.Location = New System.Drawing.Point(16, 12)
        Me.rb640x480.Name = "rb640x480"
        Me.rb640x480.Size = New System.Drawing.Size(120, 20)
        Me.rb640x480.TabIndex = 0
        Me.rb640x480.Text = "640 x 480"
        '
        'rb800x600
        '
        Me.rb800x600.Checked = True
        Me.rb800x600.Location = New System.Drawing.Point(16, 36)
        Me.rb800x600.Name = "rb800x600"
        Me.rb800x600.Size = New System.Drawing.Size(120, 20)
        Me.rb800x600.TabIndex = 1
        Me.rb800x600.Text = "800 x 600"
        '
        'rb1024x768
        '
        Me.rb1024x768.Location = New System.Drawing.Point(16, 60)
        Me.rb1024x768.Name = "rb1024x768"
        Me.rb1024x768.Size = New System.Drawing.Size(120, 20)
        Me.rb1024x768.TabIndex = 2
        Me.rb1024x768.Text = "1024 x 768"
        '
        'rb1280x1024
        '
        Me.rb1280x1024.Location = New System.Drawing.Point(16, 84)
        Me.rb1280x1024.Name = "rb1280x1024"
        Me.rb1280x1024.Size = New System.Drawing.Size(120, 20)
        Me.rb1280x1024.TabIndex = 3
        Me.rb1280x1024.Text = "1280 x 1024"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(152, 12)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(152, 44)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        '
        'frmSelectMagnifierSize
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(240, 116)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.rb640x480, Me.rb800x600, Me.rb1024x768, Me.rb1280x1024, Me.btnOK, Me.btnCancel})
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSelectMagnifierSize"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Image Size"
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Read only after ShowDialog returns, because the answer depends on the form's DialogResult.
    ''' </summary>
    Public ReadOnly Property ScreenSize() As DataImage.DI_ScreenSizes
        Get
            ' Any result but OK, including closing the window, reads as no choice, whatever button
            ' is checked.
            If Me.DialogResult <> System.Windows.Forms.DialogResult.OK Then Return DataImage.DI_ScreenSizes.DI_SS_NoneSelected
            If rb640x480.Checked Then Return DataImage.DI_ScreenSizes.DI_SS_640x480
            If rb1024x768.Checked Then Return DataImage.DI_ScreenSizes.DI_SS_1024x768
            If rb1280x1024.Checked Then Return DataImage.DI_ScreenSizes.DI_SS_1280x1024
            ' No other button is checked here, which covers the default 800 x 600 choice.
            Return DataImage.DI_ScreenSizes.DI_SS_800x600
        End Get
    End Property

End Class
