''' <summary>
''' The magnifier window: DataImage.p_Magnify sizes it to the image, paints picMagnify and shows it
''' modally.
''' </summary>
Friend Class DI_Expand
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Fills the whole client area, so the form's size sets the picture's.
    ''' </summary>
    Friend WithEvents picMagnify As System.Windows.Forms.PictureBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.picMagnify = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'picMagnify
        '
        Me.picMagnify.BackColor = System.Drawing.Color.Black
        Me.picMagnify.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picMagnify.Name = "picMagnify"
        Me.picMagnify.TabIndex = 0
        Me.picMagnify.TabStop = False
        '
        'DI_Expand
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.picMagnify})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "DI_Expand"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Magnify"
        Me.ResumeLayout(False)

    End Sub

End Class
