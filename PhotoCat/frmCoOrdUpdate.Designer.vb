Partial Class frmCoOrdUpdate
    Inherits AppFrame.AF_TemplateForm

    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents llbLon As AstroTBox.LatLonBox
    Friend WithEvents llbLat As AstroTBox.LatLonBox
    Friend WithEvents txtGMTDeviation As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label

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
        Me.llbLon = New AstroTBox.LatLonBox
        Me.llbLat = New AstroTBox.LatLonBox
        Me.txtGMTDeviation = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(498, 44)
        Me.btnClose.Visible = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(418, 44)
        Me.btnOK.Visible = True
        '
        'llbLon
        '
        Me.llbLon.Dimension = AstroTBox.AstroTBox.LLTypeEnum.LL_Longitude
        Me.llbLon.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llbLon.Location = New System.Drawing.Point(272, 8)
        Me.llbLon.Name = "llbLon"
        Me.llbLon.Size = New System.Drawing.Size(144, 21)
        Me.llbLon.TabIndex = 100
        '
        'llbLat
        '
        Me.llbLat.Dimension = AstroTBox.AstroTBox.LLTypeEnum.LL_Latitude
        Me.llbLat.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llbLat.Location = New System.Drawing.Point(56, 8)
        Me.llbLat.Name = "llbLat"
        Me.llbLat.Size = New System.Drawing.Size(144, 21)
        Me.llbLat.TabIndex = 99
        '
        'txtGMTDeviation
        '
        Me.txtGMTDeviation.Location = New System.Drawing.Point(528, 8)
        Me.txtGMTDeviation.Name = "txtGMTDeviation"
        Me.txtGMTDeviation.Size = New System.Drawing.Size(40, 21)
        Me.txtGMTDeviation.TabIndex = 98
        Me.txtGMTDeviation.Text = "0"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(448, 8)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(88, 16)
        Me.Label11.TabIndex = 97
        Me.Label11.Text = "GMT Deviation:"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(216, 8)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(64, 16)
        Me.Label10.TabIndex = 96
        Me.Label10.Text = "Longitude:"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(8, 8)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(48, 16)
        Me.Label9.TabIndex = 95
        Me.Label9.Text = "Latitude:"
        '
        'frmCoOrdUpdate
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(578, 72)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnOK, Me.btnClose, Me.llbLon, Me.llbLat, Me.txtGMTDeviation, Me.Label11, Me.Label10, Me.Label9})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmCoOrdUpdate"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Enter Co-ordinate Values"
        Me.ResumeLayout(False)

    End Sub

End Class
