Imports System.Math
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Environment
Imports AstroTBox

Partial Public Class frmPTBox
    Inherits AppFrame.AF_TemplateForm

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmPTBox))
        Me.tcMain = New System.Windows.Forms.TabControl()
        Me.tpDOFCalc = New System.Windows.Forms.TabPage()
        Me.gbAOV = New System.Windows.Forms.GroupBox()
        Me.lblFL = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.lbl_AOV_D = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lbl_AOV_H = New System.Windows.Forms.Label()
        Me.lbl_AOV_V = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.gbStopsRange = New System.Windows.Forms.GroupBox()
        Me.lbl_fS_From = New System.Windows.Forms.Label()
        Me.lbl_fS_Is = New System.Windows.Forms.Label()
        Me.txtStops = New System.Windows.Forms.TextBox()
        Me.rbfS_From = New System.Windows.Forms.RadioButton()
        Me.rbfS_Plus = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtfS_2 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtfS_1 = New System.Windows.Forms.TextBox()
        Me.btnUseDefaults = New System.Windows.Forms.Button()
        Me.wbPhotoTBox = New AxSHDocVw.AxWebBrowser()
        Me.btnDOFCalc = New System.Windows.Forms.Button()
        Me.gbCofC = New System.Windows.Forms.GroupBox()
        Me.txtCofCCustom = New System.Windows.Forms.TextBox()
        Me.rbCofCCustom = New System.Windows.Forms.RadioButton()
        Me.rbCofCDiagonal = New System.Windows.Forms.RadioButton()
        Me.rbCofCShortSide = New System.Windows.Forms.RadioButton()
        Me.gbFilmFormat = New System.Windows.Forms.GroupBox()
        Me.rbFF8x10 = New System.Windows.Forms.RadioButton()
        Me.rbFF4x5 = New System.Windows.Forms.RadioButton()
        Me.rbFF6x9 = New System.Windows.Forms.RadioButton()
        Me.rbFF6x7 = New System.Windows.Forms.RadioButton()
        Me.rbFF6x6 = New System.Windows.Forms.RadioButton()
        Me.rbFF456 = New System.Windows.Forms.RadioButton()
        Me.rbFF35mm = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtFLength = New System.Windows.Forms.TextBox()
        Me.tpAstroTBox = New System.Windows.Forms.TabPage()
        Me.llbLon = New AstroTBox.LatLonBox()
        Me.llbLat = New AstroTBox.LatLonBox()
        Me.btnCoOrds = New System.Windows.Forms.Button()
        Me.wbRSWithin = New AxSHDocVw.AxWebBrowser()
        Me.wbRS = New AxSHDocVw.AxWebBrowser()
        Me.wbDT = New AxSHDocVw.AxWebBrowser()
        Me.wbLunaPhases = New AxSHDocVw.AxWebBrowser()
        Me.pbAstro = New System.Windows.Forms.PictureBox()
        Me.gbCalcs = New System.Windows.Forms.GroupBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtBearing = New System.Windows.Forms.TextBox()
        Me.chkDTSun = New System.Windows.Forms.CheckBox()
        Me.chkDTMoon = New System.Windows.Forms.CheckBox()
        Me.txtDTInterval = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.rbDTPlot = New System.Windows.Forms.RadioButton()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtIWInterval = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtIWPlusMinus = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtIsWithin = New System.Windows.Forms.TextBox()
        Me.rbIsWithin = New System.Windows.Forms.RadioButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtRSWithin = New System.Windows.Forms.TextBox()
        Me.rbRSWithin = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.rbRiseSet = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rbLunaPhases = New System.Windows.Forms.RadioButton()
        Me.chkRSSun = New System.Windows.Forms.CheckBox()
        Me.chkRSMoon = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.rbDTOffset = New System.Windows.Forms.RadioButton()
        Me.rbDTHorizontal = New System.Windows.Forms.RadioButton()
        Me.rbDTVertical = New System.Windows.Forms.RadioButton()
        Me.txtGMTDeviation = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtDateTo = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtDateFrom = New System.Windows.Forms.TextBox()
        Me.wbIsWithin = New AxSHDocVw.AxWebBrowser()
        Me.mnuRC_fS = New System.Windows.Forms.ContextMenu()
        Me.mnuRC_fS_Remove = New System.Windows.Forms.MenuItem()
        Me.mnuRC_fS_Add = New System.Windows.Forms.MenuItem()
        Me.mnuRC_FD = New System.Windows.Forms.ContextMenu()
        Me.mnuRC_FD_Remove = New System.Windows.Forms.MenuItem()
        Me.mnuRC_FD_Add = New System.Windows.Forms.MenuItem()
        Me.ppdPreview = New System.Windows.Forms.PrintPreviewDialog()
        Me.tmrAstro = New System.Windows.Forms.Timer(Me.components)
        Me.chkForward = New System.Windows.Forms.CheckBox()
        Me.btnCalc = New System.Windows.Forms.Button()
        Me.tcMain.SuspendLayout()
        Me.tpDOFCalc.SuspendLayout()
        Me.gbAOV.SuspendLayout()
        Me.gbStopsRange.SuspendLayout()
        CType(Me.wbPhotoTBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCofC.SuspendLayout()
        Me.gbFilmFormat.SuspendLayout()
        Me.tpAstroTBox.SuspendLayout()
        CType(Me.wbRSWithin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.wbRS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.wbDT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.wbLunaPhases, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCalcs.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.wbIsWithin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(844, 599)
        Me.btnOK.Visible = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(924, 599)
        Me.btnClose.Visible = True
        '
        'tcMain
        '
        Me.tcMain.Controls.AddRange(New System.Windows.Forms.Control() {Me.tpDOFCalc, Me.tpAstroTBox})
        Me.tcMain.Location = New System.Drawing.Point(8, 8)
        Me.tcMain.Name = "tcMain"
        Me.tcMain.SelectedIndex = 0
        Me.tcMain.Size = New System.Drawing.Size(992, 584)
        Me.tcMain.TabIndex = 3
        '
        'tpDOFCalc
        '
        Me.tpDOFCalc.Controls.AddRange(New System.Windows.Forms.Control() {Me.gbAOV, Me.gbStopsRange, Me.btnUseDefaults, Me.wbPhotoTBox, Me.btnDOFCalc, Me.gbCofC, Me.gbFilmFormat, Me.Label1, Me.txtFLength})
        Me.tpDOFCalc.Location = New System.Drawing.Point(4, 22)
        Me.tpDOFCalc.Name = "tpDOFCalc"
        Me.tpDOFCalc.Size = New System.Drawing.Size(984, 558)
        Me.tpDOFCalc.TabIndex = 0
        Me.tpDOFCalc.Text = "Depth Of Field Calculator"
        '
        'gbAOV
        '
        Me.gbAOV.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblFL, Me.Label20, Me.lbl_AOV_D, Me.Label7, Me.lbl_AOV_H, Me.lbl_AOV_V, Me.Label5, Me.Label4})
        Me.gbAOV.Location = New System.Drawing.Point(216, 376)
        Me.gbAOV.Name = "gbAOV"
        Me.gbAOV.Size = New System.Drawing.Size(152, 136)
        Me.gbAOV.TabIndex = 65
        Me.gbAOV.TabStop = False
        Me.gbAOV.Text = "Angle Of View (degrees)"
        '
        'lblFL
        '
        Me.lblFL.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFL.Location = New System.Drawing.Point(80, 96)
        Me.lblFL.Name = "lblFL"
        Me.lblFL.Size = New System.Drawing.Size(64, 16)
        Me.lblFL.TabIndex = 23
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(8, 96)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(64, 32)
        Me.Label20.TabIndex = 22
        Me.Label20.Text = "Focal Length:"
        '
        'lbl_AOV_D
        '
        Me.lbl_AOV_D.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_AOV_D.Location = New System.Drawing.Point(80, 72)
        Me.lbl_AOV_D.Name = "lbl_AOV_D"
        Me.lbl_AOV_D.Size = New System.Drawing.Size(64, 16)
        Me.lbl_AOV_D.TabIndex = 21
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(8, 72)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(64, 16)
        Me.Label7.TabIndex = 20
        Me.Label7.Text = "Diagonal:"
        '
        'lbl_AOV_H
        '
        Me.lbl_AOV_H.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_AOV_H.Location = New System.Drawing.Point(80, 48)
        Me.lbl_AOV_H.Name = "lbl_AOV_H"
        Me.lbl_AOV_H.Size = New System.Drawing.Size(64, 16)
        Me.lbl_AOV_H.TabIndex = 19
        '
        'lbl_AOV_V
        '
        Me.lbl_AOV_V.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_AOV_V.Location = New System.Drawing.Point(80, 24)
        Me.lbl_AOV_V.Name = "lbl_AOV_V"
        Me.lbl_AOV_V.Size = New System.Drawing.Size(64, 16)
        Me.lbl_AOV_V.TabIndex = 18
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(8, 48)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(64, 16)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "Horizontal:"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(8, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 16)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Vertical:"
        '
        'gbStopsRange
        '
        Me.gbStopsRange.Controls.AddRange(New System.Windows.Forms.Control() {Me.lbl_fS_From, Me.lbl_fS_Is, Me.txtStops, Me.rbfS_From, Me.rbfS_Plus, Me.Label3, Me.txtfS_2, Me.Label2, Me.txtfS_1})
        Me.gbStopsRange.Location = New System.Drawing.Point(16, 376)
        Me.gbStopsRange.Name = "gbStopsRange"
        Me.gbStopsRange.Size = New System.Drawing.Size(192, 160)
        Me.gbStopsRange.TabIndex = 64
        Me.gbStopsRange.TabStop = False
        Me.gbStopsRange.Text = "f-Stop Range"
        '
        'lbl_fS_From
        '
        Me.lbl_fS_From.Location = New System.Drawing.Point(120, 72)
        Me.lbl_fS_From.Name = "lbl_fS_From"
        Me.lbl_fS_From.Size = New System.Drawing.Size(64, 16)
        Me.lbl_fS_From.TabIndex = 15
        Me.lbl_fS_From.Text = "stops from"
        Me.lbl_fS_From.Visible = False
        '
        'lbl_fS_Is
        '
        Me.lbl_fS_Is.Location = New System.Drawing.Point(120, 72)
        Me.lbl_fS_Is.Name = "lbl_fS_Is"
        Me.lbl_fS_Is.Size = New System.Drawing.Size(48, 16)
        Me.lbl_fS_Is.TabIndex = 14
        Me.lbl_fS_Is.Text = "stops is"
        '
        'txtStops
        '
        Me.txtStops.Location = New System.Drawing.Point(56, 72)
        Me.txtStops.Name = "txtStops"
        Me.txtStops.Size = New System.Drawing.Size(56, 21)
        Me.txtStops.TabIndex = 13
        Me.txtStops.Text = ""
        '
        'rbfS_From
        '
        Me.rbfS_From.Location = New System.Drawing.Point(8, 88)
        Me.rbfS_From.Name = "rbfS_From"
        Me.rbfS_From.Size = New System.Drawing.Size(40, 16)
        Me.rbfS_From.TabIndex = 12
        Me.rbfS_From.Text = "is"
        '
        'rbfS_Plus
        '
        Me.rbfS_Plus.Checked = True
        Me.rbfS_Plus.Location = New System.Drawing.Point(8, 64)
        Me.rbfS_Plus.Name = "rbfS_Plus"
        Me.rbfS_Plus.Size = New System.Drawing.Size(48, 16)
        Me.rbfS_Plus.TabIndex = 11
        Me.rbfS_Plus.TabStop = True
        Me.rbfS_Plus.Text = "plus"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 120)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(40, 16)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "f-Stop:"
        '
        'txtfS_2
        '
        Me.txtfS_2.Enabled = False
        Me.txtfS_2.Location = New System.Drawing.Point(56, 120)
        Me.txtfS_2.Name = "txtfS_2"
        Me.txtfS_2.Size = New System.Drawing.Size(56, 21)
        Me.txtfS_2.TabIndex = 9
        Me.txtfS_2.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 16)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "f-Stop:"
        '
        'txtfS_1
        '
        Me.txtfS_1.Location = New System.Drawing.Point(56, 24)
        Me.txtfS_1.Name = "txtfS_1"
        Me.txtfS_1.Size = New System.Drawing.Size(56, 21)
        Me.txtfS_1.TabIndex = 7
        Me.txtfS_1.Text = ""
        '
        'btnUseDefaults
        '
        Me.btnUseDefaults.Location = New System.Drawing.Point(880, 40)
        Me.btnUseDefaults.Name = "btnUseDefaults"
        Me.btnUseDefaults.Size = New System.Drawing.Size(88, 20)
        Me.btnUseDefaults.TabIndex = 63
        Me.btnUseDefaults.TabStop = False
        Me.btnUseDefaults.Text = "Use Defaults"
        '
        'wbPhotoTBox
        '
        Me.wbPhotoTBox.ContainingControl = Me
        Me.wbPhotoTBox.Enabled = True
        Me.wbPhotoTBox.Location = New System.Drawing.Point(16, 72)
        Me.wbPhotoTBox.OcxState = CType(resources.GetObject("wbPhotoTBox.OcxState"), System.Windows.Forms.AxHost.State)
        Me.wbPhotoTBox.Size = New System.Drawing.Size(952, 296)
        Me.wbPhotoTBox.TabIndex = 62
        '
        'btnDOFCalc
        '
        Me.btnDOFCalc.Location = New System.Drawing.Point(880, 16)
        Me.btnDOFCalc.Name = "btnDOFCalc"
        Me.btnDOFCalc.Size = New System.Drawing.Size(88, 20)
        Me.btnDOFCalc.TabIndex = 61
        Me.btnDOFCalc.TabStop = False
        Me.btnDOFCalc.Text = "Calculate"
        '
        'gbCofC
        '
        Me.gbCofC.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtCofCCustom, Me.rbCofCCustom, Me.rbCofCDiagonal, Me.rbCofCShortSide})
        Me.gbCofC.Location = New System.Drawing.Point(560, 8)
        Me.gbCofC.Name = "gbCofC"
        Me.gbCofC.Size = New System.Drawing.Size(288, 48)
        Me.gbCofC.TabIndex = 3
        Me.gbCofC.TabStop = False
        Me.gbCofC.Text = "Circle Of Confusion"
        '
        'txtCofCCustom
        '
        Me.txtCofCCustom.Location = New System.Drawing.Point(224, 16)
        Me.txtCofCCustom.Name = "txtCofCCustom"
        Me.txtCofCCustom.Size = New System.Drawing.Size(56, 21)
        Me.txtCofCCustom.TabIndex = 6
        Me.txtCofCCustom.Text = ""
        '
        'rbCofCCustom
        '
        Me.rbCofCCustom.Location = New System.Drawing.Point(160, 24)
        Me.rbCofCCustom.Name = "rbCofCCustom"
        Me.rbCofCCustom.Size = New System.Drawing.Size(64, 16)
        Me.rbCofCCustom.TabIndex = 5
        Me.rbCofCCustom.Text = "Custom"
        '
        'rbCofCDiagonal
        '
        Me.rbCofCDiagonal.Location = New System.Drawing.Point(88, 24)
        Me.rbCofCDiagonal.Name = "rbCofCDiagonal"
        Me.rbCofCDiagonal.Size = New System.Drawing.Size(72, 16)
        Me.rbCofCDiagonal.TabIndex = 4
        Me.rbCofCDiagonal.Text = "Diagonal"
        '
        'rbCofCShortSide
        '
        Me.rbCofCShortSide.Checked = True
        Me.rbCofCShortSide.Location = New System.Drawing.Point(8, 24)
        Me.rbCofCShortSide.Name = "rbCofCShortSide"
        Me.rbCofCShortSide.Size = New System.Drawing.Size(80, 16)
        Me.rbCofCShortSide.TabIndex = 3
        Me.rbCofCShortSide.TabStop = True
        Me.rbCofCShortSide.Text = "Short Side"
        '
        'gbFilmFormat
        '
        Me.gbFilmFormat.Controls.AddRange(New System.Windows.Forms.Control() {Me.rbFF8x10, Me.rbFF4x5, Me.rbFF6x9, Me.rbFF6x7, Me.rbFF6x6, Me.rbFF456, Me.rbFF35mm})
        Me.gbFilmFormat.Location = New System.Drawing.Point(144, 8)
        Me.gbFilmFormat.Name = "gbFilmFormat"
        Me.gbFilmFormat.Size = New System.Drawing.Size(408, 48)
        Me.gbFilmFormat.TabIndex = 2
        Me.gbFilmFormat.TabStop = False
        Me.gbFilmFormat.Text = "Film Format"
        '
        'rbFF8x10
        '
        Me.rbFF8x10.Location = New System.Drawing.Point(344, 24)
        Me.rbFF8x10.Name = "rbFF8x10"
        Me.rbFF8x10.Size = New System.Drawing.Size(56, 16)
        Me.rbFF8x10.TabIndex = 6
        Me.rbFF8x10.Text = "8x10"
        '
        'rbFF4x5
        '
        Me.rbFF4x5.Location = New System.Drawing.Point(288, 24)
        Me.rbFF4x5.Name = "rbFF4x5"
        Me.rbFF4x5.Size = New System.Drawing.Size(56, 16)
        Me.rbFF4x5.TabIndex = 5
        Me.rbFF4x5.Text = "4x5"
        '
        'rbFF6x9
        '
        Me.rbFF6x9.Location = New System.Drawing.Point(232, 24)
        Me.rbFF6x9.Name = "rbFF6x9"
        Me.rbFF6x9.Size = New System.Drawing.Size(56, 16)
        Me.rbFF6x9.TabIndex = 4
        Me.rbFF6x9.Text = "6x9"
        '
        'rbFF6x7
        '
        Me.rbFF6x7.Location = New System.Drawing.Point(176, 24)
        Me.rbFF6x7.Name = "rbFF6x7"
        Me.rbFF6x7.Size = New System.Drawing.Size(56, 16)
        Me.rbFF6x7.TabIndex = 3
        Me.rbFF6x7.Text = "6x7"
        '
        'rbFF6x6
        '
        Me.rbFF6x6.Location = New System.Drawing.Point(120, 24)
        Me.rbFF6x6.Name = "rbFF6x6"
        Me.rbFF6x6.Size = New System.Drawing.Size(56, 16)
        Me.rbFF6x6.TabIndex = 2
        Me.rbFF6x6.Text = "6x6"
        '
        'rbFF456
        '
        Me.rbFF456.Location = New System.Drawing.Point(64, 24)
        Me.rbFF456.Name = "rbFF456"
        Me.rbFF456.Size = New System.Drawing.Size(56, 16)
        Me.rbFF456.TabIndex = 1
        Me.rbFF456.Text = "456"
        '
        'rbFF35mm
        '
        Me.rbFF35mm.Checked = True
        Me.rbFF35mm.Location = New System.Drawing.Point(8, 24)
        Me.rbFF35mm.Name = "rbFF35mm"
        Me.rbFF35mm.Size = New System.Drawing.Size(56, 16)
        Me.rbFF35mm.TabIndex = 0
        Me.rbFF35mm.TabStop = True
        Me.rbFF35mm.Text = "35mm"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Focal Length:"
        '
        'txtFLength
        '
        Me.txtFLength.Location = New System.Drawing.Point(96, 8)
        Me.txtFLength.Name = "txtFLength"
        Me.txtFLength.Size = New System.Drawing.Size(40, 21)
        Me.txtFLength.TabIndex = 0
        Me.txtFLength.Text = "18"
        '
        'tpAstroTBox
        '
        Me.tpAstroTBox.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnCalc, Me.llbLon, Me.llbLat, Me.btnCoOrds, Me.wbRSWithin, Me.wbRS, Me.wbDT, Me.wbLunaPhases, Me.pbAstro, Me.gbCalcs, Me.txtGMTDeviation, Me.Label11, Me.Label10, Me.Label9, Me.Label8, Me.txtDateTo, Me.Label6, Me.txtDateFrom, Me.wbIsWithin})
        Me.tpAstroTBox.Location = New System.Drawing.Point(4, 22)
        Me.tpAstroTBox.Name = "tpAstroTBox"
        Me.tpAstroTBox.Size = New System.Drawing.Size(984, 558)
        Me.tpAstroTBox.TabIndex = 1
        Me.tpAstroTBox.Text = "Astrometry Tool Box"
        '
        'llbLon
        '
        Me.llbLon.Degrees = 0
        Me.llbLon.DegreesDec = 0.0R
        Me.llbLon.DegreesDec_R = 0.0R
        Me.llbLon.Dimension = AstroTBox.AstroTBox.LLTypeEnum.LL_Longitude
        Me.llbLon.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llbLon.Location = New System.Drawing.Point(608, 8)
        Me.llbLon.Minutes = 0
        Me.llbLon.MinutesDec = 0.0R
        Me.llbLon.Name = "llbLon"
        Me.llbLon.Seconds = 0
        Me.llbLon.SecondsDec = 0.0R
        Me.llbLon.Size = New System.Drawing.Size(144, 21)
        Me.llbLon.TabIndex = 101
        '
        'llbLat
        '
        Me.llbLat.Degrees = 0
        Me.llbLat.DegreesDec = 0.0R
        Me.llbLat.DegreesDec_R = 0.0R
        Me.llbLat.Dimension = AstroTBox.AstroTBox.LLTypeEnum.LL_Latitude
        Me.llbLat.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llbLat.Location = New System.Drawing.Point(400, 8)
        Me.llbLat.Minutes = 0
        Me.llbLat.MinutesDec = 0.0R
        Me.llbLat.Name = "llbLat"
        Me.llbLat.Seconds = 0
        Me.llbLat.SecondsDec = 0.0R
        Me.llbLat.Size = New System.Drawing.Size(144, 21)
        Me.llbLat.TabIndex = 100
        '
        'btnCoOrds
        '
        Me.btnCoOrds.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCoOrds.Location = New System.Drawing.Point(752, 16)
        Me.btnCoOrds.Name = "btnCoOrds"
        Me.btnCoOrds.Size = New System.Drawing.Size(22, 16)
        Me.btnCoOrds.TabIndex = 99
        Me.btnCoOrds.TabStop = False
        Me.btnCoOrds.Text = "..."
        '
        'wbRSWithin
        '
        Me.wbRSWithin.ContainingControl = Me
        Me.wbRSWithin.Enabled = True
        Me.wbRSWithin.Location = New System.Drawing.Point(160, 280)
        Me.wbRSWithin.OcxState = CType(resources.GetObject("wbRSWithin.OcxState"), System.Windows.Forms.AxHost.State)
        Me.wbRSWithin.Size = New System.Drawing.Size(300, 150)
        Me.wbRSWithin.TabIndex = 98
        '
        'wbRS
        '
        Me.wbRS.ContainingControl = Me
        Me.wbRS.Enabled = True
        Me.wbRS.Location = New System.Drawing.Point(104, 208)
        Me.wbRS.OcxState = CType(resources.GetObject("wbRS.OcxState"), System.Windows.Forms.AxHost.State)
        Me.wbRS.Size = New System.Drawing.Size(300, 150)
        Me.wbRS.TabIndex = 97
        '
        'wbDT
        '
        Me.wbDT.ContainingControl = Me
        Me.wbDT.Enabled = True
        Me.wbDT.Location = New System.Drawing.Point(64, 152)
        Me.wbDT.OcxState = CType(resources.GetObject("wbDT.OcxState"), System.Windows.Forms.AxHost.State)
        Me.wbDT.Size = New System.Drawing.Size(300, 150)
        Me.wbDT.TabIndex = 96
        '
        'wbLunaPhases
        '
        Me.wbLunaPhases.ContainingControl = Me
        Me.wbLunaPhases.Enabled = True
        Me.wbLunaPhases.Location = New System.Drawing.Point(32, 96)
        Me.wbLunaPhases.OcxState = CType(resources.GetObject("wbLunaPhases.OcxState"), System.Windows.Forms.AxHost.State)
        Me.wbLunaPhases.Size = New System.Drawing.Size(300, 150)
        Me.wbLunaPhases.TabIndex = 95
        '
        'pbAstro
        '
        Me.pbAstro.Location = New System.Drawing.Point(528, 40)
        Me.pbAstro.Name = "pbAstro"
        Me.pbAstro.Size = New System.Drawing.Size(448, 448)
        Me.pbAstro.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbAstro.TabIndex = 92
        Me.pbAstro.TabStop = False
        '
        'gbCalcs
        '
        Me.gbCalcs.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkForward, Me.Label21, Me.txtBearing, Me.txtDTInterval, Me.Label19, Me.Label18, Me.rbDTPlot, Me.GroupBox4, Me.Label17, Me.Label16, Me.txtIWInterval, Me.Label15, Me.Label14, Me.txtIWPlusMinus, Me.Label13, Me.txtIsWithin, Me.rbIsWithin, Me.GroupBox3, Me.Label12, Me.txtRSWithin, Me.rbRSWithin, Me.GroupBox2, Me.rbRiseSet, Me.GroupBox1, Me.rbLunaPhases, Me.chkRSSun, Me.chkRSMoon, Me.Panel1, Me.chkDTSun, Me.chkDTMoon})
        Me.gbCalcs.Location = New System.Drawing.Point(8, 496)
        Me.gbCalcs.Name = "gbCalcs"
        Me.gbCalcs.Size = New System.Drawing.Size(968, 56)
        Me.gbCalcs.TabIndex = 87
        Me.gbCalcs.TabStop = False
        Me.gbCalcs.Text = "Astral Calculations"
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(888, 8)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(48, 16)
        Me.Label21.TabIndex = 116
        Me.Label21.Text = "bearing:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBearing
        '
        Me.txtBearing.Location = New System.Drawing.Point(936, 8)
        Me.txtBearing.Name = "txtBearing"
        Me.txtBearing.Size = New System.Drawing.Size(24, 21)
        Me.txtBearing.TabIndex = 115
        Me.txtBearing.Text = "0"
        '
        'chkDTSun
        '
        Me.chkDTSun.Checked = True
        Me.chkDTSun.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDTSun.Location = New System.Drawing.Point(744, 32)
        Me.chkDTSun.Name = "chkDTSun"
        Me.chkDTSun.Size = New System.Drawing.Size(56, 16)
        Me.chkDTSun.TabIndex = 114
        Me.chkDTSun.Text = "Sun"
        '
        'chkDTMoon
        '
        Me.chkDTMoon.Checked = True
        Me.chkDTMoon.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDTMoon.Location = New System.Drawing.Point(744, 16)
        Me.chkDTMoon.Name = "chkDTMoon"
        Me.chkDTMoon.Size = New System.Drawing.Size(56, 16)
        Me.chkDTMoon.TabIndex = 113
        Me.chkDTMoon.Text = "Moon"
        '
        'txtDTInterval
        '
        Me.txtDTInterval.Location = New System.Drawing.Point(672, 32)
        Me.txtDTInterval.Name = "txtDTInterval"
        Me.txtDTInterval.Size = New System.Drawing.Size(24, 21)
        Me.txtDTInterval.TabIndex = 109
        Me.txtDTInterval.Text = "60"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(576, 32)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(96, 16)
        Me.Label19.TabIndex = 111
        Me.Label19.Text = "with an interval of"
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(696, 32)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(48, 16)
        Me.Label18.TabIndex = 110
        Me.Label18.Text = "minutes"
        '
        'rbDTPlot
        '
        Me.rbDTPlot.Location = New System.Drawing.Point(576, 16)
        Me.rbDTPlot.Name = "rbDTPlot"
        Me.rbDTPlot.Size = New System.Drawing.Size(128, 16)
        Me.rbDTPlot.TabIndex = 108
        Me.rbDTPlot.Text = "Plot Daily Transitions"
        '
        'GroupBox4
        '
        Me.GroupBox4.Location = New System.Drawing.Point(568, 8)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(2, 40)
        Me.GroupBox4.TabIndex = 107
        Me.GroupBox4.TabStop = False
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(520, 32)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(48, 16)
        Me.Label17.TabIndex = 106
        Me.Label17.Text = "minutes"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(424, 32)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(64, 16)
        Me.Label16.TabIndex = 105
        Me.Label16.Text = "check every"
        '
        'txtIWInterval
        '
        Me.txtIWInterval.Location = New System.Drawing.Point(488, 32)
        Me.txtIWInterval.Name = "txtIWInterval"
        Me.txtIWInterval.Size = New System.Drawing.Size(24, 21)
        Me.txtIWInterval.TabIndex = 104
        Me.txtIWInterval.Text = "60"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(320, 32)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(24, 16)
        Me.Label15.TabIndex = 103
        Me.Label15.Text = "+/-"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(368, 32)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(56, 16)
        Me.Label14.TabIndex = 102
        Me.Label14.Text = "degree(s),"
        '
        'txtIWPlusMinus
        '
        Me.txtIWPlusMinus.Location = New System.Drawing.Point(344, 32)
        Me.txtIWPlusMinus.Name = "txtIWPlusMinus"
        Me.txtIWPlusMinus.Size = New System.Drawing.Size(24, 21)
        Me.txtIWPlusMinus.TabIndex = 101
        Me.txtIWPlusMinus.Text = "1"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(440, 16)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(120, 16)
        Me.Label13.TabIndex = 100
        Me.Label13.Text = "degrees altitude apart"
        '
        'txtIsWithin
        '
        Me.txtIsWithin.Location = New System.Drawing.Point(416, 16)
        Me.txtIsWithin.Name = "txtIsWithin"
        Me.txtIsWithin.Size = New System.Drawing.Size(24, 21)
        Me.txtIsWithin.TabIndex = 99
        Me.txtIsWithin.Text = "5"
        '
        'rbIsWithin
        '
        Me.rbIsWithin.Location = New System.Drawing.Point(304, 16)
        Me.rbIsWithin.Name = "rbIsWithin"
        Me.rbIsWithin.Size = New System.Drawing.Size(120, 16)
        Me.rbIsWithin.TabIndex = 98
        Me.rbIsWithin.Text = "Sun and Moon are"
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(296, 8)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(2, 40)
        Me.GroupBox3.TabIndex = 97
        Me.GroupBox3.TabStop = False
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(240, 32)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(48, 16)
        Me.Label12.TabIndex = 96
        Me.Label12.Text = "minutes"
        '
        'txtRSWithin
        '
        Me.txtRSWithin.Location = New System.Drawing.Point(200, 32)
        Me.txtRSWithin.Name = "txtRSWithin"
        Me.txtRSWithin.Size = New System.Drawing.Size(24, 21)
        Me.txtRSWithin.TabIndex = 95
        Me.txtRSWithin.Text = "30"
        '
        'rbRSWithin
        '
        Me.rbRSWithin.Location = New System.Drawing.Point(200, 16)
        Me.rbRSWithin.Name = "rbRSWithin"
        Me.rbRSWithin.Size = New System.Drawing.Size(104, 16)
        Me.rbRSWithin.TabIndex = 94
        Me.rbRSWithin.Text = "Rise/Set Within"
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(192, 8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(2, 40)
        Me.GroupBox2.TabIndex = 92
        Me.GroupBox2.TabStop = False
        '
        'rbRiseSet
        '
        Me.rbRiseSet.Location = New System.Drawing.Point(96, 16)
        Me.rbRiseSet.Name = "rbRiseSet"
        Me.rbRiseSet.Size = New System.Drawing.Size(96, 16)
        Me.rbRiseSet.TabIndex = 91
        Me.rbRiseSet.Text = "Rise Set Times"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(88, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(2, 40)
        Me.GroupBox1.TabIndex = 90
        Me.GroupBox1.TabStop = False
        '
        'rbLunaPhases
        '
        Me.rbLunaPhases.Checked = True
        Me.rbLunaPhases.Location = New System.Drawing.Point(8, 16)
        Me.rbLunaPhases.Name = "rbLunaPhases"
        Me.rbLunaPhases.Size = New System.Drawing.Size(88, 16)
        Me.rbLunaPhases.TabIndex = 89
        Me.rbLunaPhases.TabStop = True
        Me.rbLunaPhases.Text = "Luna Phases"
        '
        'chkRSSun
        '
        Me.chkRSSun.Checked = True
        Me.chkRSSun.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRSSun.Location = New System.Drawing.Point(144, 32)
        Me.chkRSSun.Name = "chkRSSun"
        Me.chkRSSun.Size = New System.Drawing.Size(56, 16)
        Me.chkRSSun.TabIndex = 88
        Me.chkRSSun.Text = "Sun"
        '
        'chkRSMoon
        '
        Me.chkRSMoon.Checked = True
        Me.chkRSMoon.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRSMoon.Location = New System.Drawing.Point(96, 32)
        Me.chkRSMoon.Name = "chkRSMoon"
        Me.chkRSMoon.Size = New System.Drawing.Size(56, 16)
        Me.chkRSMoon.TabIndex = 87
        Me.chkRSMoon.Text = "Moon"
        '
        'Panel1
        '
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtOffset, Me.rbDTOffset, Me.rbDTHorizontal, Me.rbDTVertical})
        Me.Panel1.Location = New System.Drawing.Point(792, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(104, 44)
        Me.Panel1.TabIndex = 112
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(72, 24)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.Size = New System.Drawing.Size(24, 21)
        Me.txtOffset.TabIndex = 112
        Me.txtOffset.Text = "30"
        '
        'rbDTOffset
        '
        Me.rbDTOffset.Checked = True
        Me.rbDTOffset.Location = New System.Drawing.Point(4, 32)
        Me.rbDTOffset.Name = "rbDTOffset"
        Me.rbDTOffset.Size = New System.Drawing.Size(72, 16)
        Me.rbDTOffset.TabIndex = 111
        Me.rbDTOffset.TabStop = True
        Me.rbDTOffset.Text = "Offset"
        '
        'rbDTHorizontal
        '
        Me.rbDTHorizontal.Location = New System.Drawing.Point(4, 16)
        Me.rbDTHorizontal.Name = "rbDTHorizontal"
        Me.rbDTHorizontal.Size = New System.Drawing.Size(72, 16)
        Me.rbDTHorizontal.TabIndex = 110
        Me.rbDTHorizontal.Text = "Horizontal"
        '
        'rbDTVertical
        '
        Me.rbDTVertical.Location = New System.Drawing.Point(4, 0)
        Me.rbDTVertical.Name = "rbDTVertical"
        Me.rbDTVertical.Size = New System.Drawing.Size(64, 16)
        Me.rbDTVertical.TabIndex = 109
        Me.rbDTVertical.Text = "Vertical"
        '
        'txtGMTDeviation
        '
        Me.txtGMTDeviation.Location = New System.Drawing.Point(864, 8)
        Me.txtGMTDeviation.Name = "txtGMTDeviation"
        Me.txtGMTDeviation.Size = New System.Drawing.Size(40, 21)
        Me.txtGMTDeviation.TabIndex = 84
        Me.txtGMTDeviation.Text = "GMT"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(784, 8)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(88, 16)
        Me.Label11.TabIndex = 83
        Me.Label11.Text = "GMT Deviation:"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(552, 8)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(64, 16)
        Me.Label10.TabIndex = 81
        Me.Label10.Text = "Longitude:"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(344, 8)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(48, 16)
        Me.Label9.TabIndex = 79
        Me.Label9.Text = "Latitude:"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(184, 8)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(48, 16)
        Me.Label8.TabIndex = 78
        Me.Label8.Text = "Date To:"
        '
        'txtDateTo
        '
        Me.txtDateTo.Location = New System.Drawing.Point(232, 8)
        Me.txtDateTo.Name = "txtDateTo"
        Me.txtDateTo.Size = New System.Drawing.Size(104, 21)
        Me.txtDateTo.TabIndex = 77
        Me.txtDateTo.Text = "DateTo"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 8)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 16)
        Me.Label6.TabIndex = 76
        Me.Label6.Text = "Date From:"
        '
        'txtDateFrom
        '
        Me.txtDateFrom.Location = New System.Drawing.Point(72, 8)
        Me.txtDateFrom.Name = "txtDateFrom"
        Me.txtDateFrom.Size = New System.Drawing.Size(104, 21)
        Me.txtDateFrom.TabIndex = 75
        Me.txtDateFrom.Text = "DateFrom"
        '
        'wbIsWithin
        '
        Me.wbIsWithin.ContainingControl = Me
        Me.wbIsWithin.Enabled = True
        Me.wbIsWithin.Location = New System.Drawing.Point(8, 40)
        Me.wbIsWithin.OcxState = CType(resources.GetObject("wbIsWithin.OcxState"), System.Windows.Forms.AxHost.State)
        Me.wbIsWithin.Size = New System.Drawing.Size(300, 150)
        Me.wbIsWithin.TabIndex = 71
        '
        'mnuRC_fS
        '
        Me.mnuRC_fS.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuRC_fS_Remove, Me.mnuRC_fS_Add})
        '
        'mnuRC_fS_Remove
        '
        Me.mnuRC_fS_Remove.Index = 0
        Me.mnuRC_fS_Remove.Text = "Remove"
        '
        'mnuRC_fS_Add
        '
        Me.mnuRC_fS_Add.Index = 1
        Me.mnuRC_fS_Add.Text = "Add f-Stop"
        '
        'mnuRC_FD
        '
        Me.mnuRC_FD.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuRC_FD_Remove, Me.mnuRC_FD_Add})
        '
        'mnuRC_FD_Remove
        '
        Me.mnuRC_FD_Remove.Index = 0
        Me.mnuRC_FD_Remove.Text = "Remove"
        '
        'mnuRC_FD_Add
        '
        Me.mnuRC_FD_Add.Index = 1
        Me.mnuRC_FD_Add.Text = "Add Focus Distance"
        '
        'ppdPreview
        '
        Me.ppdPreview.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.ppdPreview.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.ppdPreview.ClientSize = New System.Drawing.Size(400, 300)
        Me.ppdPreview.Enabled = True
        Me.ppdPreview.Icon = CType(resources.GetObject("ppdPreview.Icon"), System.Drawing.Icon)
        Me.ppdPreview.Location = New System.Drawing.Point(231, 19)
        Me.ppdPreview.MaximumSize = New System.Drawing.Size(0, 0)
        Me.ppdPreview.Name = "ppdPreview"
        Me.ppdPreview.Opacity = 1
        Me.ppdPreview.TransparencyKey = System.Drawing.Color.Empty
        Me.ppdPreview.Visible = False
        '
        'tmrAstro
        '
        '
        'chkForward
        '
        Me.chkForward.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkForward.Checked = True
        Me.chkForward.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkForward.Location = New System.Drawing.Point(888, 32)
        Me.chkForward.Name = "chkForward"
        Me.chkForward.Size = New System.Drawing.Size(72, 16)
        Me.chkForward.TabIndex = 117
        Me.chkForward.Text = "forward:"
        '
        'btnCalc
        '
        Me.btnCalc.Location = New System.Drawing.Point(912, 8)
        Me.btnCalc.Name = "btnCalc"
        Me.btnCalc.Size = New System.Drawing.Size(64, 20)
        Me.btnCalc.TabIndex = 119
        Me.btnCalc.TabStop = False
        Me.btnCalc.Text = "Calculate"
        '
        'frmPTBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(1004, 627)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnOK, Me.btnClose, Me.tcMain})
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPTBox"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Photographer's Toolbox"
        Me.tcMain.ResumeLayout(False)
        Me.tpDOFCalc.ResumeLayout(False)
        Me.gbAOV.ResumeLayout(False)
        Me.gbStopsRange.ResumeLayout(False)
        CType(Me.wbPhotoTBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCofC.ResumeLayout(False)
        Me.gbFilmFormat.ResumeLayout(False)
        Me.tpAstroTBox.ResumeLayout(False)
        CType(Me.wbRSWithin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.wbRS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.wbDT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.wbLunaPhases, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCalcs.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.wbIsWithin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region


End Class
