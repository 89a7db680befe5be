Partial Class frmCameraData

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			me_DAL.Detach()
			me_DAL = Nothing

			If Not (me_NikonMap Is Nothing) Then
				me_NikonMap.Dispose()
				me_NikonMap = Nothing
			End If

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
    Friend WithEvents dcCameras As DataCombo.DataCombo
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents dcFilmSpeed As DataCombo.DataCombo
    Friend WithEvents dcFilm As DataCombo.DataCombo
    Friend WithEvents btnSelectFile As System.Windows.Forms.Button
    Friend WithEvents ofdMain As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblFilmDate As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblDataFile As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dgFrames As DataGrid.DataGrid
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.dgFrames = New DataGrid.DataGrid
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblDataFile = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblFilmDate = New System.Windows.Forms.Label
        Me.dcFilm = New DataCombo.DataCombo
        Me.ofdMain = New System.Windows.Forms.OpenFileDialog
        Me.btnSelectFile = New System.Windows.Forms.Button
        Me.dcFilmSpeed = New DataCombo.DataCombo
        Me.Label4 = New System.Windows.Forms.Label
        Me.dcCameras = New DataCombo.DataCombo
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(700, 636)
        Me.btnClose.Visible = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(620, 636)
        Me.btnOK.Visible = True
        '
        'dgFrames
        '
        Me.dgFrames.CheckBoxes = False
        Me.dgFrames.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgFrames.GridLines = True
        Me.dgFrames.Headers = True
        Me.dgFrames.Location = New System.Drawing.Point(8, 80)
        Me.dgFrames.Name = "dgFrames"
        Me.dgFrames.SelectedIndex = -1
        Me.dgFrames.Size = New System.Drawing.Size(762, 544)
        Me.dgFrames.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Data File:"
        '
        'lblDataFile
        '
        Me.lblDataFile.Location = New System.Drawing.Point(72, 8)
        Me.lblDataFile.Name = "lblDataFile"
        Me.lblDataFile.Size = New System.Drawing.Size(672, 16)
        Me.lblDataFile.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 16)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Film:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(392, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 16)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Film Date:"
        '
        'lblFilmDate
        '
        Me.lblFilmDate.Location = New System.Drawing.Point(456, 56)
        Me.lblFilmDate.Name = "lblFilmDate"
        Me.lblFilmDate.Size = New System.Drawing.Size(152, 16)
        Me.lblFilmDate.TabIndex = 9
        '
        'dcFilm
        '
        Me.dcFilm.DroppedDown = False
        Me.dcFilm.Location = New System.Drawing.Point(72, 48)
        Me.dcFilm.MaxDropDownItems = 8
        Me.dcFilm.Name = "dcFilm"
        Me.dcFilm.Size = New System.Drawing.Size(136, 21)
        Me.dcFilm.TabIndex = 10
        '
        'btnSelectFile
        '
        Me.btnSelectFile.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSelectFile.Location = New System.Drawing.Point(752, 0)
        Me.btnSelectFile.Name = "btnSelectFile"
        Me.btnSelectFile.Size = New System.Drawing.Size(22, 21)
        Me.btnSelectFile.TabIndex = 55
        Me.btnSelectFile.TabStop = False
        Me.btnSelectFile.Text = "..."
        '
        'dcFilmSpeed
        '
        Me.dcFilmSpeed.DroppedDown = False
        Me.dcFilmSpeed.Location = New System.Drawing.Point(216, 48)
        Me.dcFilmSpeed.MaxDropDownItems = 8
        Me.dcFilmSpeed.Name = "dcFilmSpeed"
        Me.dcFilmSpeed.Size = New System.Drawing.Size(136, 21)
        Me.dcFilmSpeed.TabIndex = 57
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 32)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 16)
        Me.Label4.TabIndex = 58
        Me.Label4.Text = "Camera:"
        '
        'dcCameras
        '
        Me.dcCameras.DroppedDown = False
        Me.dcCameras.Location = New System.Drawing.Point(72, 24)
        Me.dcCameras.MaxDropDownItems = 8
        Me.dcCameras.Name = "dcCameras"
        Me.dcCameras.Size = New System.Drawing.Size(136, 21)
        Me.dcCameras.TabIndex = 59
        '
        'frmCameraData
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(780, 664)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.dcCameras, Me.Label4, Me.btnOK, Me.btnClose, Me.dcFilmSpeed, Me.btnSelectFile, Me.dcFilm, Me.lblFilmDate, Me.Label3, Me.Label2, Me.lblDataFile, Me.Label1, Me.dgFrames})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmCameraData"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Camera Data"
        Me.ResumeLayout(False)

    End Sub

End Class
