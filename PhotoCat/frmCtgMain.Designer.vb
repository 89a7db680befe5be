Imports DCM = AppFrame.clsDataComboModule
Imports Microsoft.Win32
Imports AppFrame
Imports System.Drawing.Drawing2D
Imports System.IO
Imports AppFrame.clsFileSystemUtils
Imports System.DirectoryServices
Imports System.Diagnostics
Imports AppFrame.clsEvents
Imports DataImage.clsDataImageUtils
Imports DataWords.clsDataWordsUtils
Imports PhotoCat.DBUtils

Partial Public Class frmCtgMain
    Inherits AppFrame.AF_TemplateForm
#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmCtgMain))
        Me.txtINum = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtTitle = New System.Windows.Forms.TextBox
        Me.txtDate = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtTime = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.chkDIE = New System.Windows.Forms.CheckBox
        Me.chkTIE = New System.Windows.Forms.CheckBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.txtRating = New System.Windows.Forms.TextBox
        Me.txtNotes = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.dcCreators = New DataCombo.DataCombo
        Me.Label18 = New System.Windows.Forms.Label
        Me.diThumbnail = New DataImage.DataImage
        Me.tcMain = New System.Windows.Forms.TabControl
        Me.tpCameraDetails = New System.Windows.Forms.TabPage
        Me.lblFilmInfo = New System.Windows.Forms.Label
        Me.lblFLength = New System.Windows.Forms.Label
        Me.btnMaintASA = New System.Windows.Forms.Button
        Me.dcASA = New DataCombo.DataCombo
        Me.Label24 = New System.Windows.Forms.Label
        Me.txtFComp = New System.Windows.Forms.TextBox
        Me.txtEComp = New System.Windows.Forms.TextBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.btnMaintFSync = New System.Windows.Forms.Button
        Me.dcFSync = New DataCombo.DataCombo
        Me.Label21 = New System.Windows.Forms.Label
        Me.btnMaintPMode = New System.Windows.Forms.Button
        Me.dcPMode = New DataCombo.DataCombo
        Me.Label20 = New System.Windows.Forms.Label
        Me.btnMaintMeterSettings = New System.Windows.Forms.Button
        Me.dcMeterSettings = New DataCombo.DataCombo
        Me.Label19 = New System.Windows.Forms.Label
        Me.btnSelectData = New System.Windows.Forms.Button
        Me.btnMaintSSpeed = New System.Windows.Forms.Button
        Me.btnMaintStrobe = New System.Windows.Forms.Button
        Me.btnMaintfStop = New System.Windows.Forms.Button
        Me.btnMaintFilm = New System.Windows.Forms.Button
        Me.btnMaintLenses = New System.Windows.Forms.Button
        Me.btnMaintCameras = New System.Windows.Forms.Button
        Me.txtFLength = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.dcStrobes = New DataCombo.DataCombo
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.dcSSpeed = New DataCombo.DataCombo
        Me.Label6 = New System.Windows.Forms.Label
        Me.dcfStop = New DataCombo.DataCombo
        Me.Label5 = New System.Windows.Forms.Label
        Me.dcFilm = New DataCombo.DataCombo
        Me.dcLens = New DataCombo.DataCombo
        Me.Label4 = New System.Windows.Forms.Label
        Me.dcCameras = New DataCombo.DataCombo
        Me.Label3 = New System.Windows.Forms.Label
        Me.tpCustomData = New System.Windows.Forms.TabPage
        Me.dpCustomData = New DataPanel.DataPanel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnCustomData_Change = New System.Windows.Forms.Button
        Me.btnCustomData_Remove = New System.Windows.Forms.Button
        Me.btnCustomData_New = New System.Windows.Forms.Button
        Me.tcTrees = New System.Windows.Forms.TabControl
        Me.tpLocations = New System.Windows.Forms.TabPage
        Me.dtLocations = New DataTree.DataTree
        Me.tpSubjects = New System.Windows.Forms.TabPage
        Me.mvdtSubjects = New mvDataTree.mvDataTree
        Me.dwKeywords = New DataWords.DataWords
        Me.btnPrevious = New System.Windows.Forms.Button
        Me.btnNext = New System.Windows.Forms.Button
        Me.btnMaintCreator = New System.Windows.Forms.Button
        Me.btnAutoLoad = New System.Windows.Forms.Button
        Me.ofdMain = New System.Windows.Forms.OpenFileDialog
        Me.epMain = New System.Windows.Forms.ErrorProvider
        Me.hpMain = New System.Windows.Forms.HelpProvider
        Me.gbPortfolio = New System.Windows.Forms.GroupBox
        Me.lblPF = New System.Windows.Forms.Label
        Me.btnAddToPF1 = New System.Windows.Forms.Button
        Me.btnAddToPF0 = New System.Windows.Forms.Button
        Me.btnSetWP = New System.Windows.Forms.Button
        Me.pbImageBanner = New System.Windows.Forms.PictureBox
        Me.gbSourceImage = New System.Windows.Forms.GroupBox
        Me.txtSize = New System.Windows.Forms.TextBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.txtYRes = New System.Windows.Forms.TextBox
        Me.txtXRes = New System.Windows.Forms.TextBox
        Me.txtHeight = New System.Windows.Forms.TextBox
        Me.txtWidth = New System.Windows.Forms.TextBox
        Me.Label27 = New System.Windows.Forms.Label
        Me.btnFindImage = New System.Windows.Forms.Button
        Me.txtIVolume = New System.Windows.Forms.TextBox
        Me.txtIPath = New System.Windows.Forms.TextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.Label30 = New System.Windows.Forms.Label
        Me.Label28 = New System.Windows.Forms.Label
        Me.mnuRBClick_0 = New System.Windows.Forms.ContextMenu
        Me.mnu_MVCD_Add = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnu_MVCD_ChangeName = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnu_MVCD_Delete = New System.Windows.Forms.MenuItem
        Me.pbNewImage1 = New System.Windows.Forms.PictureBox
        Me.btnExport = New System.Windows.Forms.Button
        Me.pbNewImage2 = New System.Windows.Forms.PictureBox
        Me.btnLogBook = New System.Windows.Forms.Button
        Me.btnRefresh = New System.Windows.Forms.Button
        Me.btnReleaseDetails = New System.Windows.Forms.Button
        Me.tcMain.SuspendLayout()
        Me.tpCameraDetails.SuspendLayout()
        Me.tpCustomData.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tcTrees.SuspendLayout()
        Me.tpLocations.SuspendLayout()
        Me.tpSubjects.SuspendLayout()
        Me.gbPortfolio.SuspendLayout()
        Me.gbSourceImage.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.Color.YellowGreen
        Me.btnOK.Location = New System.Drawing.Point(844, 597)
        Me.btnOK.TabIndex = 14
        Me.btnOK.Visible = True
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.YellowGreen
        Me.btnClose.Location = New System.Drawing.Point(924, 597)
        Me.btnClose.TabIndex = 0
        Me.btnClose.TabStop = False
        Me.btnClose.Visible = True
        '
        'txtINum
        '
        Me.txtINum.Location = New System.Drawing.Point(16, 32)
        Me.txtINum.MaxLength = 15
        Me.txtINum.Name = "txtINum"
        Me.txtINum.Size = New System.Drawing.Size(80, 21)
        Me.txtINum.TabIndex = 0
        Me.txtINum.Text = "ImageNum"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 16)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Image Number:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(120, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 16)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Title:"
        '
        'txtTitle
        '
        Me.txtTitle.Location = New System.Drawing.Point(120, 32)
        Me.txtTitle.MaxLength = 100
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(464, 21)
        Me.txtTitle.TabIndex = 1
        Me.txtTitle.Text = "Title"
        '
        'txtDate
        '
        Me.txtDate.Location = New System.Drawing.Point(64, 64)
        Me.txtDate.MaxLength = 100
        Me.txtDate.Name = "txtDate"
        Me.txtDate.Size = New System.Drawing.Size(72, 21)
        Me.txtDate.TabIndex = 2
        Me.txtDate.Text = "Date"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(16, 64)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(32, 16)
        Me.Label9.TabIndex = 23
        Me.Label9.Text = "Date:"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(16, 96)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(40, 16)
        Me.Label10.TabIndex = 24
        Me.Label10.Text = "Time:"
        '
        'txtTime
        '
        Me.txtTime.Location = New System.Drawing.Point(64, 96)
        Me.txtTime.MaxLength = 100
        Me.txtTime.Name = "txtTime"
        Me.txtTime.Size = New System.Drawing.Size(72, 21)
        Me.txtTime.TabIndex = 3
        Me.txtTime.Text = "Time"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(152, 64)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(96, 16)
        Me.Label12.TabIndex = 27
        Me.Label12.Text = "Date Is Estimate:"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(152, 96)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(98, 16)
        Me.Label11.TabIndex = 28
        Me.Label11.Text = "Time Is Estimate:"
        '
        'chkDIE
        '
        Me.chkDIE.Location = New System.Drawing.Point(256, 64)
        Me.chkDIE.Name = "chkDIE"
        Me.chkDIE.Size = New System.Drawing.Size(16, 16)
        Me.chkDIE.TabIndex = 3
        Me.chkDIE.TabStop = False
        '
        'chkTIE
        '
        Me.chkTIE.Location = New System.Drawing.Point(256, 96)
        Me.chkTIE.Name = "chkTIE"
        Me.chkTIE.Size = New System.Drawing.Size(16, 16)
        Me.chkTIE.TabIndex = 5
        Me.chkTIE.TabStop = False
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(488, 64)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(40, 16)
        Me.Label13.TabIndex = 31
        Me.Label13.Text = "Rating:"
        '
        'txtRating
        '
        Me.txtRating.Location = New System.Drawing.Point(536, 64)
        Me.txtRating.MaxLength = 5
        Me.txtRating.Name = "txtRating"
        Me.txtRating.Size = New System.Drawing.Size(48, 21)
        Me.txtRating.TabIndex = 4
        Me.txtRating.Text = "Rating"
        '
        'txtNotes
        '
        Me.txtNotes.Location = New System.Drawing.Point(16, 136)
        Me.txtNotes.MaxLength = 0
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNotes.Size = New System.Drawing.Size(568, 88)
        Me.txtNotes.TabIndex = 6
        Me.txtNotes.Text = "Notes"
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(16, 120)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(48, 16)
        Me.Label14.TabIndex = 34
        Me.Label14.Text = "Notes:"
        '
        'dcCreators
        '
        Me.dcCreators.DroppedDown = False
        Me.dcCreators.Location = New System.Drawing.Point(408, 96)
        Me.dcCreators.MaxDropDownItems = 8
        Me.dcCreators.Name = "dcCreators"
        Me.dcCreators.SelectedIndex = -1
        Me.dcCreators.Size = New System.Drawing.Size(152, 21)
        Me.dcCreators.TabIndex = 5
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(312, 96)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(88, 24)
        Me.Label18.TabIndex = 42
        Me.Label18.Text = "Image Creator:"
        '
        'diThumbnail
        '
        Me.diThumbnail.Emphasise = False
        Me.diThumbnail.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.diThumbnail.Location = New System.Drawing.Point(16, 320)
        Me.diThumbnail.Name = "diThumbnail"
        Me.diThumbnail.RotationAngle = 0
        Me.diThumbnail.Size = New System.Drawing.Size(272, 272)
        Me.diThumbnail.Source = Nothing
        Me.diThumbnail.TabIndex = 47
        Me.diThumbnail.TabStop = False
        Me.diThumbnail.Thumbnail = False
        '
        'tcMain
        '
        Me.tcMain.Controls.AddRange(New System.Windows.Forms.Control() {Me.tpCameraDetails, Me.tpCustomData})
        Me.tcMain.Location = New System.Drawing.Point(600, 16)
        Me.tcMain.Name = "tcMain"
        Me.tcMain.SelectedIndex = 0
        Me.tcMain.Size = New System.Drawing.Size(392, 280)
        Me.tcMain.TabIndex = 9
        Me.tcMain.TabStop = False
        '
        'tpCameraDetails
        '
        Me.tpCameraDetails.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblFilmInfo, Me.lblFLength, Me.btnMaintASA, Me.dcASA, Me.Label24, Me.txtFComp, Me.txtEComp, Me.Label23, Me.Label22, Me.btnMaintFSync, Me.dcFSync, Me.Label21, Me.btnMaintPMode, Me.dcPMode, Me.Label20, Me.btnMaintMeterSettings, Me.dcMeterSettings, Me.Label19, Me.btnSelectData, Me.btnMaintSSpeed, Me.btnMaintStrobe, Me.btnMaintfStop, Me.btnMaintFilm, Me.btnMaintLenses, Me.btnMaintCameras, Me.txtFLength, Me.Label17, Me.dcStrobes, Me.Label8, Me.Label7, Me.dcSSpeed, Me.Label6, Me.dcfStop, Me.Label5, Me.dcFilm, Me.dcLens, Me.Label4, Me.dcCameras, Me.Label3})
        Me.tpCameraDetails.Location = New System.Drawing.Point(4, 22)
        Me.tpCameraDetails.Name = "tpCameraDetails"
        Me.tpCameraDetails.Size = New System.Drawing.Size(384, 254)
        Me.tpCameraDetails.TabIndex = 0
        Me.tpCameraDetails.Text = "Camera Details"
        '
        'lblFilmInfo
        '
        Me.lblFilmInfo.Location = New System.Drawing.Point(8, 232)
        Me.lblFilmInfo.Name = "lblFilmInfo"
        Me.lblFilmInfo.Size = New System.Drawing.Size(376, 16)
        Me.lblFilmInfo.TabIndex = 79
        '
        'lblFLength
        '
        Me.lblFLength.Location = New System.Drawing.Point(152, 208)
        Me.lblFLength.Name = "lblFLength"
        Me.lblFLength.Size = New System.Drawing.Size(88, 16)
        Me.lblFLength.TabIndex = 78
        '
        'btnMaintASA
        '
        Me.btnMaintASA.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMaintASA.Location = New System.Drawing.Point(192, 56)
        Me.btnMaintASA.Name = "btnMaintASA"
        Me.btnMaintASA.Size = New System.Drawing.Size(22, 16)
        Me.btnMaintASA.TabIndex = 77
        Me.btnMaintASA.TabStop = False
        Me.btnMaintASA.Text = "..."
        '
        'dcASA
        '
        Me.dcASA.DroppedDown = False
        Me.dcASA.Location = New System.Drawing.Point(144, 72)
        Me.dcASA.MaxDropDownItems = 8
        Me.dcASA.Name = "dcASA"
        Me.dcASA.SelectedIndex = -1
        Me.dcASA.Size = New System.Drawing.Size(72, 21)
        Me.dcASA.TabIndex = 3
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(144, 56)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(56, 16)
        Me.Label24.TabIndex = 75
        Me.Label24.Text = "ISO/ASA:"
        '
        'txtFComp
        '
        Me.txtFComp.Location = New System.Drawing.Point(312, 128)
        Me.txtFComp.Name = "txtFComp"
        Me.txtFComp.Size = New System.Drawing.Size(64, 21)
        Me.txtFComp.TabIndex = 8
        Me.txtFComp.Text = ""
        '
        'txtEComp
        '
        Me.txtEComp.Location = New System.Drawing.Point(312, 176)
        Me.txtEComp.Name = "txtEComp"
        Me.txtEComp.Size = New System.Drawing.Size(64, 21)
        Me.txtEComp.TabIndex = 11
        Me.txtEComp.Text = ""
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(312, 112)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(56, 16)
        Me.Label23.TabIndex = 72
        Me.Label23.Text = "Flash +/-"
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(312, 160)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(48, 16)
        Me.Label22.TabIndex = 71
        Me.Label22.Text = "Exp. +/-"
        '
        'btnMaintFSync
        '
        Me.btnMaintFSync.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMaintFSync.Location = New System.Drawing.Point(280, 112)
        Me.btnMaintFSync.Name = "btnMaintFSync"
        Me.btnMaintFSync.Size = New System.Drawing.Size(22, 16)
        Me.btnMaintFSync.TabIndex = 70
        Me.btnMaintFSync.TabStop = False
        Me.btnMaintFSync.Text = "..."
        '
        'dcFSync
        '
        Me.dcFSync.DroppedDown = False
        Me.dcFSync.Location = New System.Drawing.Point(160, 128)
        Me.dcFSync.MaxDropDownItems = 8
        Me.dcFSync.Name = "dcFSync"
        Me.dcFSync.SelectedIndex = -1
        Me.dcFSync.Size = New System.Drawing.Size(144, 21)
        Me.dcFSync.TabIndex = 7
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(160, 112)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(64, 16)
        Me.Label21.TabIndex = 69
        Me.Label21.Text = "Flash Sync:"
        '
        'btnMaintPMode
        '
        Me.btnMaintPMode.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMaintPMode.Location = New System.Drawing.Point(280, 160)
        Me.btnMaintPMode.Name = "btnMaintPMode"
        Me.btnMaintPMode.Size = New System.Drawing.Size(22, 16)
        Me.btnMaintPMode.TabIndex = 67
        Me.btnMaintPMode.TabStop = False
        Me.btnMaintPMode.Text = "..."
        '
        'dcPMode
        '
        Me.dcPMode.DroppedDown = False
        Me.dcPMode.Location = New System.Drawing.Point(160, 176)
        Me.dcPMode.MaxDropDownItems = 8
        Me.dcPMode.Name = "dcPMode"
        Me.dcPMode.SelectedIndex = -1
        Me.dcPMode.Size = New System.Drawing.Size(144, 21)
        Me.dcPMode.TabIndex = 10
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(160, 160)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(88, 16)
        Me.Label20.TabIndex = 66
        Me.Label20.Text = "Program Mode:"
        '
        'btnMaintMeterSettings
        '
        Me.btnMaintMeterSettings.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMaintMeterSettings.Location = New System.Drawing.Point(128, 160)
        Me.btnMaintMeterSettings.Name = "btnMaintMeterSettings"
        Me.btnMaintMeterSettings.Size = New System.Drawing.Size(22, 16)
        Me.btnMaintMeterSettings.TabIndex = 64
        Me.btnMaintMeterSettings.TabStop = False
        Me.btnMaintMeterSettings.Text = "..."
        '
        'dcMeterSettings
        '
        Me.dcMeterSettings.DroppedDown = False
        Me.dcMeterSettings.Location = New System.Drawing.Point(8, 176)
        Me.dcMeterSettings.MaxDropDownItems = 8
        Me.dcMeterSettings.Name = "dcMeterSettings"
        Me.dcMeterSettings.SelectedIndex = -1
        Me.dcMeterSettings.Size = New System.Drawing.Size(144, 21)
        Me.dcMeterSettings.TabIndex = 9
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(8, 160)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(48, 16)
        Me.Label19.TabIndex = 63
        Me.Label19.Text = "Meter:"
        '
        'btnSelectData
        '
        Me.btnSelectData.Location = New System.Drawing.Point(304, 206)
        Me.btnSelectData.Name = "btnSelectData"
        Me.btnSelectData.Size = New System.Drawing.Size(72, 20)
        Me.btnSelectData.TabIndex = 61
        Me.btnSelectData.TabStop = False
        Me.btnSelectData.Text = "Select &Data"
        '
        'btnMaintSSpeed
        '
        Me.btnMaintSSpeed.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMaintSSpeed.Location = New System.Drawing.Point(352, 56)
        Me.btnMaintSSpeed.Name = "btnMaintSSpeed"
        Me.btnMaintSSpeed.Size = New System.Drawing.Size(22, 16)
        Me.btnMaintSSpeed.TabIndex = 59
        Me.btnMaintSSpeed.TabStop = False
        Me.btnMaintSSpeed.Text = "..."
        '
        'btnMaintStrobe
        '
        Me.btnMaintStrobe.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMaintStrobe.Location = New System.Drawing.Point(128, 112)
        Me.btnMaintStrobe.Name = "btnMaintStrobe"
        Me.btnMaintStrobe.Size = New System.Drawing.Size(22, 16)
        Me.btnMaintStrobe.TabIndex = 58
        Me.btnMaintStrobe.TabStop = False
        Me.btnMaintStrobe.Text = "..."
        '
        'btnMaintfStop
        '
        Me.btnMaintfStop.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMaintfStop.Location = New System.Drawing.Point(272, 56)
        Me.btnMaintfStop.Name = "btnMaintfStop"
        Me.btnMaintfStop.Size = New System.Drawing.Size(22, 16)
        Me.btnMaintfStop.TabIndex = 57
        Me.btnMaintfStop.TabStop = False
        Me.btnMaintfStop.Text = "..."
        '
        'btnMaintFilm
        '
        Me.btnMaintFilm.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMaintFilm.Location = New System.Drawing.Point(112, 56)
        Me.btnMaintFilm.Name = "btnMaintFilm"
        Me.btnMaintFilm.Size = New System.Drawing.Size(22, 16)
        Me.btnMaintFilm.TabIndex = 56
        Me.btnMaintFilm.TabStop = False
        Me.btnMaintFilm.Text = "..."
        '
        'btnMaintLenses
        '
        Me.btnMaintLenses.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMaintLenses.Location = New System.Drawing.Point(352, 8)
        Me.btnMaintLenses.Name = "btnMaintLenses"
        Me.btnMaintLenses.Size = New System.Drawing.Size(22, 16)
        Me.btnMaintLenses.TabIndex = 55
        Me.btnMaintLenses.TabStop = False
        Me.btnMaintLenses.Text = "..."
        '
        'btnMaintCameras
        '
        Me.btnMaintCameras.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMaintCameras.Location = New System.Drawing.Point(168, 8)
        Me.btnMaintCameras.Name = "btnMaintCameras"
        Me.btnMaintCameras.Size = New System.Drawing.Size(22, 16)
        Me.btnMaintCameras.TabIndex = 54
        Me.btnMaintCameras.TabStop = False
        Me.btnMaintCameras.Text = "..."
        '
        'txtFLength
        '
        Me.txtFLength.Location = New System.Drawing.Point(96, 208)
        Me.txtFLength.MaxLength = 5
        Me.txtFLength.Name = "txtFLength"
        Me.txtFLength.Size = New System.Drawing.Size(56, 21)
        Me.txtFLength.TabIndex = 12
        Me.txtFLength.Text = "FocalLength"
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(8, 208)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(72, 24)
        Me.Label17.TabIndex = 52
        Me.Label17.Text = "Focal Length:"
        '
        'dcStrobes
        '
        Me.dcStrobes.DroppedDown = False
        Me.dcStrobes.Location = New System.Drawing.Point(8, 128)
        Me.dcStrobes.MaxDropDownItems = 8
        Me.dcStrobes.Name = "dcStrobes"
        Me.dcStrobes.SelectedIndex = -1
        Me.dcStrobes.Size = New System.Drawing.Size(144, 21)
        Me.dcStrobes.TabIndex = 6
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(8, 112)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(56, 16)
        Me.Label8.TabIndex = 50
        Me.Label8.Text = "Strobe:"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(304, 56)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(56, 16)
        Me.Label7.TabIndex = 49
        Me.Label7.Text = "Shutter:"
        '
        'dcSSpeed
        '
        Me.dcSSpeed.DroppedDown = False
        Me.dcSSpeed.Location = New System.Drawing.Point(304, 72)
        Me.dcSSpeed.MaxDropDownItems = 8
        Me.dcSSpeed.Name = "dcSSpeed"
        Me.dcSSpeed.SelectedIndex = -1
        Me.dcSSpeed.Size = New System.Drawing.Size(72, 21)
        Me.dcSSpeed.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(224, 56)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(40, 16)
        Me.Label6.TabIndex = 47
        Me.Label6.Text = "fStop:"
        '
        'dcfStop
        '
        Me.dcfStop.DroppedDown = False
        Me.dcfStop.Location = New System.Drawing.Point(224, 72)
        Me.dcfStop.MaxDropDownItems = 8
        Me.dcfStop.Name = "dcfStop"
        Me.dcfStop.SelectedIndex = -1
        Me.dcfStop.Size = New System.Drawing.Size(72, 21)
        Me.dcfStop.TabIndex = 4
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(32, 16)
        Me.Label5.TabIndex = 45
        Me.Label5.Text = "Film:"
        '
        'dcFilm
        '
        Me.dcFilm.DroppedDown = False
        Me.dcFilm.Location = New System.Drawing.Point(8, 72)
        Me.dcFilm.MaxDropDownItems = 8
        Me.dcFilm.Name = "dcFilm"
        Me.dcFilm.SelectedIndex = -1
        Me.dcFilm.Size = New System.Drawing.Size(128, 21)
        Me.dcFilm.TabIndex = 2
        '
        'dcLens
        '
        Me.dcLens.DroppedDown = False
        Me.dcLens.Location = New System.Drawing.Point(192, 24)
        Me.dcLens.MaxDropDownItems = 8
        Me.dcLens.Name = "dcLens"
        Me.dcLens.SelectedIndex = -1
        Me.dcLens.Size = New System.Drawing.Size(184, 21)
        Me.dcLens.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(192, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(32, 16)
        Me.Label4.TabIndex = 42
        Me.Label4.Text = "Lens:"
        '
        'dcCameras
        '
        Me.dcCameras.DroppedDown = False
        Me.dcCameras.Location = New System.Drawing.Point(8, 24)
        Me.dcCameras.MaxDropDownItems = 8
        Me.dcCameras.Name = "dcCameras"
        Me.dcCameras.SelectedIndex = -1
        Me.dcCameras.Size = New System.Drawing.Size(184, 21)
        Me.dcCameras.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 16)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Camera:"
        '
        'tpCustomData
        '
        Me.tpCustomData.Controls.AddRange(New System.Windows.Forms.Control() {Me.dpCustomData, Me.GroupBox1})
        Me.tpCustomData.Location = New System.Drawing.Point(4, 22)
        Me.tpCustomData.Name = "tpCustomData"
        Me.tpCustomData.Size = New System.Drawing.Size(384, 254)
        Me.tpCustomData.TabIndex = 1
        Me.tpCustomData.Text = "Custom Details"
        '
        'dpCustomData
        '
        Me.dpCustomData.Columns = 2
        Me.dpCustomData.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dpCustomData.LabelPercentage = 35
        Me.dpCustomData.Name = "dpCustomData"
        Me.dpCustomData.Size = New System.Drawing.Size(384, 208)
        Me.dpCustomData.TabIndex = 64
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnCustomData_Change, Me.btnCustomData_Remove, Me.btnCustomData_New})
        Me.GroupBox1.Location = New System.Drawing.Point(0, 208)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(384, 44)
        Me.GroupBox1.TabIndex = 63
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Custom Details Setup"
        '
        'btnCustomData_Change
        '
        Me.btnCustomData_Change.CausesValidation = False
        Me.btnCustomData_Change.Location = New System.Drawing.Point(264, 16)
        Me.btnCustomData_Change.Name = "btnCustomData_Change"
        Me.btnCustomData_Change.Size = New System.Drawing.Size(112, 20)
        Me.btnCustomData_Change.TabIndex = 67
        Me.btnCustomData_Change.TabStop = False
        Me.btnCustomData_Change.Text = "Change Label"
        '
        'btnCustomData_Remove
        '
        Me.btnCustomData_Remove.CausesValidation = False
        Me.btnCustomData_Remove.Location = New System.Drawing.Point(136, 16)
        Me.btnCustomData_Remove.Name = "btnCustomData_Remove"
        Me.btnCustomData_Remove.Size = New System.Drawing.Size(112, 20)
        Me.btnCustomData_Remove.TabIndex = 66
        Me.btnCustomData_Remove.TabStop = False
        Me.btnCustomData_Remove.Text = "Remove"
        '
        'btnCustomData_New
        '
        Me.btnCustomData_New.CausesValidation = False
        Me.btnCustomData_New.Location = New System.Drawing.Point(8, 16)
        Me.btnCustomData_New.Name = "btnCustomData_New"
        Me.btnCustomData_New.Size = New System.Drawing.Size(112, 20)
        Me.btnCustomData_New.TabIndex = 65
        Me.btnCustomData_New.TabStop = False
        Me.btnCustomData_New.Text = "New"
        '
        'tcTrees
        '
        Me.tcTrees.Controls.AddRange(New System.Windows.Forms.Control() {Me.tpLocations, Me.tpSubjects})
        Me.epMain.SetIconAlignment(Me.tcTrees, System.Windows.Forms.ErrorIconAlignment.TopLeft)
        Me.tcTrees.Location = New System.Drawing.Point(600, 304)
        Me.tcTrees.Name = "tcTrees"
        Me.tcTrees.SelectedIndex = 0
        Me.tcTrees.Size = New System.Drawing.Size(392, 288)
        Me.tcTrees.TabIndex = 10
        Me.tcTrees.TabStop = False
        '
        'tpLocations
        '
        Me.tpLocations.Controls.AddRange(New System.Windows.Forms.Control() {Me.dtLocations})
        Me.tpLocations.Location = New System.Drawing.Point(4, 22)
        Me.tpLocations.Name = "tpLocations"
        Me.tpLocations.Size = New System.Drawing.Size(384, 262)
        Me.tpLocations.TabIndex = 0
        Me.tpLocations.Text = "Locations"
        '
        'dtLocations
        '
        Me.dtLocations.DataName = Nothing
        Me.dtLocations.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtLocations.IncludeEditMenu = False
        Me.dtLocations.IncludeSelectMenu = False
        Me.dtLocations.Name = "dtLocations"
        Me.dtLocations.NodeName = "Node"
        Me.dtLocations.SelectOnly = False
        Me.dtLocations.Size = New System.Drawing.Size(385, 270)
        Me.dtLocations.SubTreeName = "Subtree"
        Me.dtLocations.TabIndex = 0
        '
        'tpSubjects
        '
        Me.tpSubjects.Controls.AddRange(New System.Windows.Forms.Control() {Me.mvdtSubjects})
        Me.tpSubjects.Location = New System.Drawing.Point(4, 22)
        Me.tpSubjects.Name = "tpSubjects"
        Me.tpSubjects.Size = New System.Drawing.Size(384, 262)
        Me.tpSubjects.TabIndex = 1
        Me.tpSubjects.Text = "Subjects"
        '
        'mvdtSubjects
        '
        Me.mvdtSubjects.DataName = Nothing
        Me.mvdtSubjects.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mvdtSubjects.GridPercentage = 30
        Me.mvdtSubjects.IncludeSelectMenu = True
        Me.mvdtSubjects.Name = "mvdtSubjects"
        Me.mvdtSubjects.NodeName = "Node"
        Me.mvdtSubjects.SelectOnly = False
        Me.mvdtSubjects.Size = New System.Drawing.Size(384, 264)
        Me.mvdtSubjects.SubTreeName = "Subtree"
        Me.mvdtSubjects.TabIndex = 0
        '
        'dwKeywords
        '
        Me.dwKeywords.DBParams = ""
        Me.dwKeywords.DBTablePrefix = "PC_"
        Me.dwKeywords.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dwKeywords.Location = New System.Drawing.Point(312, 320)
        Me.dwKeywords.Name = "dwKeywords"
        Me.dwKeywords.OwnerID = -1
        Me.dwKeywords.Size = New System.Drawing.Size(272, 200)
        Me.dwKeywords.TabIndex = 8
        Me.dwKeywords.Text = "Keywords"
        Me.dwKeywords.Words = ""
        '
        'btnPrevious
        '
        Me.btnPrevious.CausesValidation = False
        Me.btnPrevious.Location = New System.Drawing.Point(16, 600)
        Me.btnPrevious.Name = "btnPrevious"
        Me.btnPrevious.Size = New System.Drawing.Size(57, 20)
        Me.btnPrevious.TabIndex = 54
        Me.btnPrevious.TabStop = False
        Me.btnPrevious.Text = "&Previous"
        '
        'btnNext
        '
        Me.btnNext.CausesValidation = False
        Me.btnNext.Location = New System.Drawing.Point(80, 600)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(57, 20)
        Me.btnNext.TabIndex = 55
        Me.btnNext.TabStop = False
        Me.btnNext.Text = "&Next"
        '
        'btnMaintCreator
        '
        Me.btnMaintCreator.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMaintCreator.Location = New System.Drawing.Point(560, 96)
        Me.btnMaintCreator.Name = "btnMaintCreator"
        Me.btnMaintCreator.Size = New System.Drawing.Size(22, 21)
        Me.btnMaintCreator.TabIndex = 59
        Me.btnMaintCreator.TabStop = False
        Me.btnMaintCreator.Text = "..."
        '
        'btnAutoLoad
        '
        Me.btnAutoLoad.CausesValidation = False
        Me.btnAutoLoad.Location = New System.Drawing.Point(424, 600)
        Me.btnAutoLoad.Name = "btnAutoLoad"
        Me.btnAutoLoad.Size = New System.Drawing.Size(64, 20)
        Me.btnAutoLoad.TabIndex = 60
        Me.btnAutoLoad.TabStop = False
        Me.btnAutoLoad.Text = "&Auto Load"
        '
        'ofdMain
        '
        Me.ofdMain.RestoreDirectory = True
        Me.ofdMain.Title = "Select Image File"
        '
        'gbPortfolio
        '
        Me.gbPortfolio.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblPF, Me.btnAddToPF1, Me.btnAddToPF0})
        Me.gbPortfolio.Enabled = False
        Me.gbPortfolio.Location = New System.Drawing.Point(312, 528)
        Me.gbPortfolio.Name = "gbPortfolio"
        Me.gbPortfolio.Size = New System.Drawing.Size(272, 64)
        Me.gbPortfolio.TabIndex = 64
        Me.gbPortfolio.TabStop = False
        Me.gbPortfolio.Text = "Add To Portfolio"
        '
        'lblPF
        '
        Me.lblPF.Location = New System.Drawing.Point(104, 16)
        Me.lblPF.Name = "lblPF"
        Me.lblPF.Size = New System.Drawing.Size(160, 44)
        Me.lblPF.TabIndex = 66
        Me.lblPF.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'btnAddToPF1
        '
        Me.btnAddToPF1.Location = New System.Drawing.Point(8, 40)
        Me.btnAddToPF1.Name = "btnAddToPF1"
        Me.btnAddToPF1.Size = New System.Drawing.Size(88, 20)
        Me.btnAddToPF1.TabIndex = 65
        Me.btnAddToPF1.TabStop = False
        Me.btnAddToPF1.Text = "Add &To:"
        Me.btnAddToPF1.Visible = False
        '
        'btnAddToPF0
        '
        Me.btnAddToPF0.Location = New System.Drawing.Point(8, 16)
        Me.btnAddToPF0.Name = "btnAddToPF0"
        Me.btnAddToPF0.Size = New System.Drawing.Size(88, 20)
        Me.btnAddToPF0.TabIndex = 64
        Me.btnAddToPF0.TabStop = False
        Me.btnAddToPF0.Text = "Select and Add"
        '
        'btnSetWP
        '
        Me.btnSetWP.CausesValidation = False
        Me.btnSetWP.Enabled = False
        Me.btnSetWP.Location = New System.Drawing.Point(312, 600)
        Me.btnSetWP.Name = "btnSetWP"
        Me.btnSetWP.Size = New System.Drawing.Size(104, 20)
        Me.btnSetWP.TabIndex = 65
        Me.btnSetWP.TabStop = False
        Me.btnSetWP.Text = "Set As &Wallpaper"
        '
        'pbImageBanner
        '
        Me.pbImageBanner.Image = CType(resources.GetObject("pbImageBanner.Image"), System.Drawing.Bitmap)
        Me.pbImageBanner.Location = New System.Drawing.Point(600, 16)
        Me.pbImageBanner.Name = "pbImageBanner"
        Me.pbImageBanner.Size = New System.Drawing.Size(392, 280)
        Me.pbImageBanner.TabIndex = 66
        Me.pbImageBanner.TabStop = False
        Me.pbImageBanner.Visible = False
        '
        'gbSourceImage
        '
        Me.gbSourceImage.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtSize, Me.Label25, Me.txtYRes, Me.txtXRes, Me.txtHeight, Me.txtWidth, Me.Label27, Me.btnFindImage, Me.txtIVolume, Me.txtIPath, Me.Label16, Me.Label15, Me.Label26, Me.Label30, Me.Label28})
        Me.gbSourceImage.Location = New System.Drawing.Point(16, 224)
        Me.gbSourceImage.Name = "gbSourceImage"
        Me.gbSourceImage.Size = New System.Drawing.Size(568, 96)
        Me.gbSourceImage.TabIndex = 7
        Me.gbSourceImage.TabStop = False
        Me.gbSourceImage.Text = "Source Image"
        '
        'txtSize
        '
        Me.txtSize.Location = New System.Drawing.Point(80, 16)
        Me.txtSize.MaxLength = 100
        Me.txtSize.Name = "txtSize"
        Me.txtSize.ReadOnly = True
        Me.txtSize.Size = New System.Drawing.Size(88, 21)
        Me.txtSize.TabIndex = 93
        Me.txtSize.TabStop = False
        Me.txtSize.Text = ""
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(8, 16)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(64, 16)
        Me.Label25.TabIndex = 92
        Me.Label25.Text = "File Size:"
        '
        'txtYRes
        '
        Me.txtYRes.Location = New System.Drawing.Point(472, 40)
        Me.txtYRes.MaxLength = 100
        Me.txtYRes.Name = "txtYRes"
        Me.txtYRes.ReadOnly = True
        Me.txtYRes.Size = New System.Drawing.Size(56, 21)
        Me.txtYRes.TabIndex = 90
        Me.txtYRes.TabStop = False
        Me.txtYRes.Text = ""
        '
        'txtXRes
        '
        Me.txtXRes.Location = New System.Drawing.Point(472, 16)
        Me.txtXRes.MaxLength = 100
        Me.txtXRes.Name = "txtXRes"
        Me.txtXRes.ReadOnly = True
        Me.txtXRes.Size = New System.Drawing.Size(56, 21)
        Me.txtXRes.TabIndex = 88
        Me.txtXRes.TabStop = False
        Me.txtXRes.Text = ""
        '
        'txtHeight
        '
        Me.txtHeight.Location = New System.Drawing.Point(288, 40)
        Me.txtHeight.MaxLength = 100
        Me.txtHeight.Name = "txtHeight"
        Me.txtHeight.ReadOnly = True
        Me.txtHeight.Size = New System.Drawing.Size(56, 21)
        Me.txtHeight.TabIndex = 87
        Me.txtHeight.TabStop = False
        Me.txtHeight.Text = ""
        '
        'txtWidth
        '
        Me.txtWidth.Location = New System.Drawing.Point(288, 16)
        Me.txtWidth.MaxLength = 100
        Me.txtWidth.Name = "txtWidth"
        Me.txtWidth.ReadOnly = True
        Me.txtWidth.Size = New System.Drawing.Size(56, 21)
        Me.txtWidth.TabIndex = 86
        Me.txtWidth.TabStop = False
        Me.txtWidth.Text = ""
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(240, 40)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(48, 16)
        Me.Label27.TabIndex = 85
        Me.Label27.Text = "Height:"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'btnFindImage
        '
        Me.btnFindImage.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFindImage.Location = New System.Drawing.Point(536, 64)
        Me.btnFindImage.Name = "btnFindImage"
        Me.btnFindImage.Size = New System.Drawing.Size(24, 21)
        Me.btnFindImage.TabIndex = 83
        Me.btnFindImage.TabStop = False
        Me.btnFindImage.Text = "..."
        '
        'txtIVolume
        '
        Me.txtIVolume.Location = New System.Drawing.Point(80, 40)
        Me.txtIVolume.MaxLength = 100
        Me.txtIVolume.Name = "txtIVolume"
        Me.txtIVolume.ReadOnly = True
        Me.txtIVolume.Size = New System.Drawing.Size(152, 21)
        Me.txtIVolume.TabIndex = 80
        Me.txtIVolume.TabStop = False
        Me.txtIVolume.Text = "ImageVolume"
        '
        'txtIPath
        '
        Me.txtIPath.Location = New System.Drawing.Point(80, 64)
        Me.txtIPath.MaxLength = 100
        Me.txtIPath.Name = "txtIPath"
        Me.txtIPath.Size = New System.Drawing.Size(448, 21)
        Me.txtIPath.TabIndex = 0
        Me.txtIPath.Text = "ImagePath"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(8, 40)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(88, 16)
        Me.Label16.TabIndex = 6
        Me.Label16.Text = "Disk Volume:"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(8, 64)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(72, 16)
        Me.Label15.TabIndex = 81
        Me.Label15.Text = "Disk Path:"
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(248, 16)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(40, 16)
        Me.Label26.TabIndex = 84
        Me.Label26.Text = "Width:"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(352, 16)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(123, 16)
        Me.Label30.TabIndex = 89
        Me.Label30.Text = "Resolution, Horizontal:"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(400, 40)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(72, 16)
        Me.Label28.TabIndex = 91
        Me.Label28.Text = "Vertical:"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'mnuRBClick_0
        '
        Me.mnuRBClick_0.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnu_MVCD_Add, Me.MenuItem1, Me.mnu_MVCD_ChangeName, Me.MenuItem2, Me.mnu_MVCD_Delete})
        '
        'mnu_MVCD_Add
        '
        Me.mnu_MVCD_Add.Index = 0
        Me.mnu_MVCD_Add.Text = "Add Multi-value Custom Tree"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 1
        Me.MenuItem1.Text = "-"
        '
        'mnu_MVCD_ChangeName
        '
        Me.mnu_MVCD_ChangeName.Index = 2
        Me.mnu_MVCD_ChangeName.Text = "Change Name"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 3
        Me.MenuItem2.Text = "-"
        '
        'mnu_MVCD_Delete
        '
        Me.mnu_MVCD_Delete.Index = 4
        Me.mnu_MVCD_Delete.Text = "Delete Multi-value Custom Tree"
        '
        'pbNewImage1
        '
        Me.pbNewImage1.Image = CType(resources.GetObject("pbNewImage1.Image"), System.Drawing.Bitmap)
        Me.pbNewImage1.Location = New System.Drawing.Point(16, 0)
        Me.pbNewImage1.Name = "pbNewImage1"
        Me.pbNewImage1.Size = New System.Drawing.Size(100, 20)
        Me.pbNewImage1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbNewImage1.TabIndex = 67
        Me.pbNewImage1.TabStop = False
        Me.pbNewImage1.Visible = False
        '
        'btnExport
        '
        Me.btnExport.CausesValidation = False
        Me.btnExport.Enabled = False
        Me.btnExport.Location = New System.Drawing.Point(496, 600)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(57, 20)
        Me.btnExport.TabIndex = 68
        Me.btnExport.TabStop = False
        Me.btnExport.Text = "E&xport"
        '
        'pbNewImage2
        '
        Me.pbNewImage2.Image = CType(resources.GetObject("pbNewImage2.Image"), System.Drawing.Bitmap)
        Me.pbNewImage2.Location = New System.Drawing.Point(648, 600)
        Me.pbNewImage2.Name = "pbNewImage2"
        Me.pbNewImage2.Size = New System.Drawing.Size(100, 20)
        Me.pbNewImage2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbNewImage2.TabIndex = 69
        Me.pbNewImage2.TabStop = False
        Me.pbNewImage2.Visible = False
        '
        'btnLogBook
        '
        Me.btnLogBook.CausesValidation = False
        Me.btnLogBook.Enabled = False
        Me.btnLogBook.Location = New System.Drawing.Point(560, 600)
        Me.btnLogBook.Name = "btnLogBook"
        Me.btnLogBook.Size = New System.Drawing.Size(80, 20)
        Me.btnLogBook.TabIndex = 70
        Me.btnLogBook.TabStop = False
        Me.btnLogBook.Text = "Lo&g Book +"
        '
        'btnRefresh
        '
        Me.btnRefresh.BackColor = System.Drawing.Color.YellowGreen
        Me.btnRefresh.CausesValidation = False
        Me.btnRefresh.Enabled = False
        Me.btnRefresh.Location = New System.Drawing.Point(760, 597)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(70, 20)
        Me.btnRefresh.TabIndex = 71
        Me.btnRefresh.TabStop = False
        Me.btnRefresh.Text = "Refresh"
        '
        'btnReleaseDetails
        '
        Me.btnReleaseDetails.CausesValidation = False
        Me.btnReleaseDetails.Enabled = False
        Me.btnReleaseDetails.Location = New System.Drawing.Point(216, 600)
        Me.btnReleaseDetails.Name = "btnReleaseDetails"
        Me.btnReleaseDetails.Size = New System.Drawing.Size(88, 20)
        Me.btnReleaseDetails.TabIndex = 72
        Me.btnReleaseDetails.TabStop = False
        Me.btnReleaseDetails.Text = "Release &Details"
        '
        'frmCtgMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(1004, 627)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnOK, Me.btnClose, Me.btnReleaseDetails, Me.btnRefresh, Me.btnLogBook, Me.pbNewImage2, Me.btnExport, Me.gbSourceImage, Me.btnSetWP, Me.gbPortfolio, Me.btnAutoLoad, Me.btnMaintCreator, Me.btnNext, Me.btnPrevious, Me.dwKeywords, Me.tcTrees, Me.diThumbnail, Me.Label18, Me.dcCreators, Me.Label14, Me.txtNotes, Me.txtRating, Me.Label13, Me.chkTIE, Me.chkDIE, Me.Label11, Me.Label12, Me.txtTime, Me.Label10, Me.Label9, Me.txtDate, Me.txtTitle, Me.Label2, Me.Label1, Me.txtINum, Me.pbNewImage1, Me.tcMain, Me.pbImageBanner})
        Me.hpMain.SetHelpKeyword(Me, "html\PC_ImageDetails.htm")
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCtgMain"
        Me.hpMain.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "PhotoCat Image Details"
        Me.tcMain.ResumeLayout(False)
        Me.tpCameraDetails.ResumeLayout(False)
        Me.tpCustomData.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.tcTrees.ResumeLayout(False)
        Me.tpLocations.ResumeLayout(False)
        Me.tpSubjects.ResumeLayout(False)
        Me.gbPortfolio.ResumeLayout(False)
        Me.gbSourceImage.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
