<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSplash
    Inherits System.Windows.Forms.Form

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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSplash))
        Me.pbCIT = New System.Windows.Forms.PictureBox
        Me.pbPhotoCat = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.lnkPelderex = New System.Windows.Forms.LinkLabel
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblUser = New System.Windows.Forms.Label
        Me.lblOrganisation = New System.Windows.Forms.Label
        Me.lblRegNum = New System.Windows.Forms.Label
        Me.pbConAdv = New System.Windows.Forms.PictureBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.lblRelDate = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'pbCIT
        '
        Me.pbCIT.Image = CType(resources.GetObject("pbCIT.Image"), System.Drawing.Bitmap)
        Me.pbCIT.Location = New System.Drawing.Point(8, 8)
        Me.pbCIT.Name = "pbCIT"
        Me.pbCIT.Size = New System.Drawing.Size(160, 70)
        Me.pbCIT.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbCIT.TabIndex = 0
        Me.pbCIT.TabStop = False
        Me.pbCIT.Visible = False
        '
        'pbPhotoCat
        '
        Me.pbPhotoCat.Image = CType(resources.GetObject("pbPhotoCat.Image"), System.Drawing.Bitmap)
        Me.pbPhotoCat.Location = New System.Drawing.Point(232, 0)
        Me.pbPhotoCat.Name = "pbPhotoCat"
        Me.pbPhotoCat.Size = New System.Drawing.Size(250, 65)
        Me.pbPhotoCat.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbPhotoCat.TabIndex = 1
        Me.pbPhotoCat.TabStop = False
        Me.pbPhotoCat.Visible = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(472, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(24, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "®"
        '
        'lblVersion
        '
        Me.lblVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblVersion.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.Color.White
        Me.lblVersion.Location = New System.Drawing.Point(248, 56)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(216, 16)
        Me.lblVersion.TabIndex = 3
        Me.lblVersion.Text = "Version"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(248, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(232, 24)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "© Zallaro Enterprises Pty. Ltd. 1998-2004."
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(0, 272)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(496, 16)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Zallaro Enterprises Pty. Ltd.  ABN 00 000 000 000"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(248, 152)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(240, 48)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "To provide feedback or request information relating to PhotoCat please e-Mail to P" & _
        "hotoCat@cv.example"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(248, 208)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(248, 32)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "To contact Zallaro Enterprises please e-Mail to contact@cv.example"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.ForeColor = System.Drawing.Color.LawnGreen
        Me.Label2.Location = New System.Drawing.Point(11, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(180, 24)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Zallaro Information Technology"
        '
        'lnkPelderex
        '
        Me.lnkPelderex.BackColor = System.Drawing.Color.Transparent
        Me.lnkPelderex.ForeColor = System.Drawing.Color.White
        Me.lnkPelderex.LinkArea = New System.Windows.Forms.LinkArea(32, 14)
        Me.lnkPelderex.Location = New System.Drawing.Point(248, 120)
        Me.lnkPelderex.Name = "lnkPelderex"
        Me.lnkPelderex.Size = New System.Drawing.Size(248, 16)
        Me.lnkPelderex.TabIndex = 10
        Me.lnkPelderex.TabStop = True
        Me.lnkPelderex.Text = "Visit PhotoCat on the Internet: www.cv.example"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(8, 192)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 16)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Registration:"
        '
        'lblUser
        '
        Me.lblUser.BackColor = System.Drawing.Color.Transparent
        Me.lblUser.Location = New System.Drawing.Point(8, 208)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(208, 16)
        Me.lblUser.TabIndex = 12
        Me.lblUser.Text = "User"
        '
        'lblOrganisation
        '
        Me.lblOrganisation.BackColor = System.Drawing.Color.Transparent
        Me.lblOrganisation.Location = New System.Drawing.Point(8, 224)
        Me.lblOrganisation.Name = "lblOrganisation"
        Me.lblOrganisation.Size = New System.Drawing.Size(208, 16)
        Me.lblOrganisation.TabIndex = 13
        Me.lblOrganisation.Text = "Organisation"
        '
        'lblRegNum
        '
        Me.lblRegNum.BackColor = System.Drawing.Color.Transparent
        Me.lblRegNum.Location = New System.Drawing.Point(8, 240)
        Me.lblRegNum.Name = "lblRegNum"
        Me.lblRegNum.Size = New System.Drawing.Size(208, 16)
        Me.lblRegNum.TabIndex = 14
        Me.lblRegNum.Text = "RegNum"
        '
        'pbConAdv
        '
        Me.pbConAdv.Image = CType(resources.GetObject("pbConAdv.Image"), System.Drawing.Bitmap)
        Me.pbConAdv.Location = New System.Drawing.Point(8, 128)
        Me.pbConAdv.Name = "pbConAdv"
        Me.pbConAdv.Size = New System.Drawing.Size(200, 30)
        Me.pbConAdv.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbConAdv.TabIndex = 15
        Me.pbConAdv.TabStop = False
        Me.pbConAdv.Visible = False
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(248, 248)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(80, 16)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Released On:"
        '
        'lblRelDate
        '
        Me.lblRelDate.BackColor = System.Drawing.Color.Transparent
        Me.lblRelDate.Location = New System.Drawing.Point(320, 248)
        Me.lblRelDate.Name = "lblRelDate"
        Me.lblRelDate.Size = New System.Drawing.Size(160, 16)
        Me.lblRelDate.TabIndex = 17
        Me.lblRelDate.Text = "RelDate"
        '
        'frmSplash
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(494, 294)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblRelDate, Me.Label8, Me.pbConAdv, Me.lblRegNum, Me.lblOrganisation, Me.lblUser, Me.Label4, Me.lnkPelderex, Me.Label2, Me.Label7, Me.Label6, Me.Label5, Me.Label3, Me.lblVersion, Me.Label1, Me.pbCIT, Me.pbPhotoCat})
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Name = "frmSplash"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pbCIT As System.Windows.Forms.PictureBox
    Friend WithEvents pbPhotoCat As System.Windows.Forms.PictureBox
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lnkPelderex As System.Windows.Forms.LinkLabel
    Friend WithEvents lblRelDate As System.Windows.Forms.Label
    Friend WithEvents pbConAdv As System.Windows.Forms.PictureBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblOrganisation As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblRegNum As System.Windows.Forms.Label
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
