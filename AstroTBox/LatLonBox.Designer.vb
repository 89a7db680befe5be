Imports PeldeRex

Partial Public Class LatLonBox
    Inherits VALTETIAControl

    Friend WithEvents txtM As System.Windows.Forms.TextBox
    Friend WithEvents txtD As System.Windows.Forms.TextBox
    Friend WithEvents rb2 As System.Windows.Forms.RadioButton
    Friend WithEvents rb1 As System.Windows.Forms.RadioButton
    Friend WithEvents txtS As System.Windows.Forms.TextBox
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not me_Licence Is Nothing Then
                me_Licence.Dispose()
                me_Licence = Nothing
            End If

            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.rb1 = New System.Windows.Forms.RadioButton()
        Me.rb2 = New System.Windows.Forms.RadioButton()
        Me.txtD = New System.Windows.Forms.TextBox()
        Me.txtM = New System.Windows.Forms.TextBox()
        Me.txtS = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'rb1
        '
        Me.rb1.Checked = True
        Me.rb1.Name = "rb1"
        Me.rb1.Size = New System.Drawing.Size(28, 21)
        Me.rb1.TabIndex = 0
        Me.rb1.TabStop = True
        Me.rb1.Text = "W"
        '
        'rb2
        '
        Me.rb2.Location = New System.Drawing.Point(30, 0)
        Me.rb2.Name = "rb2"
        Me.rb2.Size = New System.Drawing.Size(28, 21)
        Me.rb2.TabIndex = 1
        Me.rb2.Text = "E"
        '
        'txtD
        '
        Me.txtD.Location = New System.Drawing.Point(60, 0)
        Me.txtD.Name = "txtD"
        Me.txtD.Size = New System.Drawing.Size(28, 21)
        Me.txtD.TabIndex = 2
        Me.txtD.Text = "0"
        '
        'txtM
        '
        Me.txtM.Location = New System.Drawing.Point(88, 0)
        Me.txtM.Name = "txtM"
        Me.txtM.Size = New System.Drawing.Size(24, 21)
        Me.txtM.TabIndex = 3
        Me.txtM.Text = "0"
        '
        'txtS
        '
        Me.txtS.Location = New System.Drawing.Point(112, 0)
        Me.txtS.Name = "txtS"
        Me.txtS.Size = New System.Drawing.Size(32, 21)
        Me.txtS.TabIndex = 4
        Me.txtS.Text = "0"
        '
        'LatLonBox
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtS, Me.txtM, Me.txtD, Me.rb2, Me.rb1})
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "LatLonBox"
        Me.Size = New System.Drawing.Size(144, 21)
        Me.ResumeLayout(False)

    End Sub

End Class
