Partial Public Class frmSearch
    Inherits AppFrame.AF_TemplateForm

#Region "Windows Form Designer generated code"

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSearch))
        Me.btnIncludeRating = New System.Windows.Forms.Button
        Me.btnSearch = New System.Windows.Forms.Button
        Me.tcMain = New System.Windows.Forms.TabControl
        Me.tpICriteria = New System.Windows.Forms.TabPage
        Me.gbCustomData = New System.Windows.Forms.GroupBox
        Me.btnIncludeCD = New System.Windows.Forms.Button
        Me.dpCustomData = New DataPanel.DataPanel
        Me.tcDataTrees = New System.Windows.Forms.TabControl
        Me.tpLocations = New System.Windows.Forms.TabPage
        Me.dtLocations = New DataTree.DataTree
        Me.rbLocatedAW = New System.Windows.Forms.RadioButton
        Me.rbLocatedA = New System.Windows.Forms.RadioButton
        Me.btnIncludeLocation = New System.Windows.Forms.Button
        Me.tpSubjects = New System.Windows.Forms.TabPage
        Me.rbSBJ_IsATypeOf = New System.Windows.Forms.RadioButton
        Me.rbSBJ_IsA = New System.Windows.Forms.RadioButton
        Me.btnIncludeSubject = New System.Windows.Forms.Button
        Me.dtSubjects = New DataTree.DataTree
        Me.gbKeywords = New System.Windows.Forms.GroupBox
        Me.rbKeywordsAll = New System.Windows.Forms.RadioButton
        Me.txtKeywords = New System.Windows.Forms.TextBox
        Me.rbKeywordsAny = New System.Windows.Forms.RadioButton
        Me.gbCreator = New System.Windows.Forms.GroupBox
        Me.btnIncludeCreator = New System.Windows.Forms.Button
        Me.dgCreators = New DataGrid.DataGrid
        Me.gbRating = New System.Windows.Forms.GroupBox
        Me.rbRatingGE = New System.Windows.Forms.RadioButton
        Me.rbRatingLE = New System.Windows.Forms.RadioButton
        Me.rbRatingE = New System.Windows.Forms.RadioButton
        Me.txtRating = New System.Windows.Forms.TextBox
        Me.gbDate = New System.Windows.Forms.GroupBox
        Me.btnIncludeDate = New System.Windows.Forms.Button
        Me.rbDateEarlier = New System.Windows.Forms.RadioButton
        Me.rbDateLater = New System.Windows.Forms.RadioButton
        Me.rbDateBetween = New System.Windows.Forms.RadioButton
        Me.rbDateEquals = New System.Windows.Forms.RadioButton
        Me.txtDateTo = New System.Windows.Forms.TextBox
        Me.txtDateFrom = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.tpECriteria = New System.Windows.Forms.TabPage
        Me.gbFLength = New System.Windows.Forms.GroupBox
        Me.rbFLengthBetween = New System.Windows.Forms.RadioButton
        Me.rbFLengthE = New System.Windows.Forms.RadioButton
        Me.txtFLengthTo = New System.Windows.Forms.TextBox
        Me.txtFLengthFrom = New System.Windows.Forms.TextBox
        Me.rbFLengthLE = New System.Windows.Forms.RadioButton
        Me.rbFLengthSE = New System.Windows.Forms.RadioButton
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.btnIncludeFLength = New System.Windows.Forms.Button
        Me.gbStrobes = New System.Windows.Forms.GroupBox
        Me.dgStrobes = New DataGrid.DataGrid
        Me.btnIncludeStrobe = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.dcSSTo = New DataCombo.DataCombo
        Me.dcSSFrom = New DataCombo.DataCombo
        Me.rbSSBetween = New System.Windows.Forms.RadioButton
        Me.rbSSSE = New System.Windows.Forms.RadioButton
        Me.rbSSFE = New System.Windows.Forms.RadioButton
        Me.rbSSE = New System.Windows.Forms.RadioButton
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.btnIncludeSS = New System.Windows.Forms.Button
        Me.gbFilm = New System.Windows.Forms.GroupBox
        Me.dgFilm = New DataGrid.DataGrid
        Me.btnIncludeFilm = New System.Windows.Forms.Button
        Me.gbLens = New System.Windows.Forms.GroupBox
        Me.dgLens = New DataGrid.DataGrid
        Me.btnIncludeLens = New System.Windows.Forms.Button
        Me.gbCamera = New System.Windows.Forms.GroupBox
        Me.btnIncludeCamera = New System.Windows.Forms.Button
        Me.dgCameras = New DataGrid.DataGrid
        Me.gbfStop = New System.Windows.Forms.GroupBox
        Me.dcfStopsB = New DataCombo.DataCombo
        Me.dcfStopsA = New DataCombo.DataCombo
        Me.rbfStopBetween = New System.Windows.Forms.RadioButton
        Me.rbfStopNE = New System.Windows.Forms.RadioButton
        Me.rbfStopWE = New System.Windows.Forms.RadioButton
        Me.rbfStopE = New System.Windows.Forms.RadioButton
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnIncludefStop = New System.Windows.Forms.Button
        Me.tpResults = New System.Windows.Forms.TabPage
        Me.lblDCSelected = New System.Windows.Forms.Label
        Me.btnDCDisplay = New System.Windows.Forms.Button
        Me.tcResults = New System.Windows.Forms.TabControl
        Me.tpSearch = New System.Windows.Forms.TabPage
        Me.dgResults = New DataGrid.DataGrid
        Me.tpDiskCat = New System.Windows.Forms.TabPage
        Me.tvwDiskCatalogue = New System.Windows.Forms.TreeView
        Me.btnMoveDown = New System.Windows.Forms.Button
        Me.btnMoveUp = New System.Windows.Forms.Button
        Me.lblOnShow = New System.Windows.Forms.Label
        Me.tnvResults = New DataImage.ThumbnailViewer
        Me.lbMain = New LogiBox.LogiBox
        Me.lblNumImages = New System.Windows.Forms.Label
        Me.mnuRClick_0 = New System.Windows.Forms.ContextMenu
        Me.mnuRemove = New System.Windows.Forms.MenuItem
        Me.mnuShowInMain = New System.Windows.Forms.MenuItem
        Me.mnuCopy = New System.Windows.Forms.MenuItem
        Me.mnuMove = New System.Windows.Forms.MenuItem
        Me.dgPortfolios = New DataGrid.DataGrid
        Me.btnPFShow = New System.Windows.Forms.Button
        Me.btnPFSaveAs = New System.Windows.Forms.Button
        Me.btnPFSave = New System.Windows.Forms.Button
        Me.btnPFDelete = New System.Windows.Forms.Button
        Me.btnAbortSearch = New System.Windows.Forms.Button
        Me.ppdPreview = New System.Windows.Forms.PrintPreviewDialog
        Me.btnExport = New System.Windows.Forms.Button
        Me.mnuRClick_1 = New System.Windows.Forms.ContextMenu
        Me.mnuSelectAsDest = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuPF_DetailsUpdate = New System.Windows.Forms.MenuItem
        Me.btnPFNew = New System.Windows.Forms.Button
        Me.lblTransferTo = New System.Windows.Forms.Label
        Me.psdMain = New System.Windows.Forms.PageSetupDialog
        Me.hpMain = New System.Windows.Forms.HelpProvider
        Me.txtNotes = New System.Windows.Forms.TextBox
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.mnuLBEAttach = New System.Windows.Forms.MenuItem
        Me.tcMain.SuspendLayout()
        Me.tpICriteria.SuspendLayout()
        Me.gbCustomData.SuspendLayout()
        Me.tcDataTrees.SuspendLayout()
        Me.tpLocations.SuspendLayout()
        Me.tpSubjects.SuspendLayout()
        Me.gbKeywords.SuspendLayout()
        Me.gbCreator.SuspendLayout()
        Me.gbRating.SuspendLayout()
        Me.gbDate.SuspendLayout()
        Me.tpECriteria.SuspendLayout()
        Me.gbFLength.SuspendLayout()
        Me.gbStrobes.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.gbFilm.SuspendLayout()
        Me.gbLens.SuspendLayout()
        Me.gbCamera.SuspendLayout()
        Me.gbfStop.SuspendLayout()
        Me.tpResults.SuspendLayout()
        Me.tcResults.SuspendLayout()
        Me.tpSearch.SuspendLayout()
        Me.tpDiskCat.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(924, 599)
        Me.btnClose.Visible = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(844, 599)
        Me.btnOK.Visible = True
        '
        'btnIncludeRating
        '
        Me.btnIncludeRating.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIncludeRating.Location = New System.Drawing.Point(216, 96)
        Me.btnIncludeRating.Name = "btnIncludeRating"
        Me.btnIncludeRating.Size = New System.Drawing.Size(64, 20)
        Me.btnIncludeRating.TabIndex = 9
        Me.btnIncludeRating.Text = "Include"
        '
        'btnSearch
        '
        Me.btnSearch.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSearch.Location = New System.Drawing.Point(936, 480)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(64, 20)
        Me.btnSearch.TabIndex = 10
        Me.btnSearch.Text = "Search"
        '
        'tcMain
        '
        Me.tcMain.Controls.AddRange(New System.Windows.Forms.Control() {Me.tpICriteria, Me.tpECriteria, Me.tpResults})
        Me.tcMain.Name = "tcMain"
        Me.tcMain.SelectedIndex = 0
        Me.tcMain.Size = New System.Drawing.Size(1004, 456)
        Me.tcMain.TabIndex = 3
        '
        'tpICriteria
        '
        Me.tpICriteria.Controls.AddRange(New System.Windows.Forms.Control() {Me.gbCustomData, Me.tcDataTrees, Me.gbKeywords, Me.gbCreator, Me.gbRating, Me.gbDate})
        Me.tpICriteria.Location = New System.Drawing.Point(4, 22)
        Me.tpICriteria.Name = "tpICriteria"
        Me.tpICriteria.Size = New System.Drawing.Size(996, 430)
        Me.tpICriteria.TabIndex = 0
        Me.tpICriteria.Text = "Image Criteria"
        '
        'gbCustomData
        '
        Me.gbCustomData.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnIncludeCD, Me.dpCustomData})
        Me.gbCustomData.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbCustomData.Location = New System.Drawing.Point(8, 304)
        Me.gbCustomData.Name = "gbCustomData"
        Me.gbCustomData.Size = New System.Drawing.Size(504, 120)
        Me.gbCustomData.TabIndex = 5
        Me.gbCustomData.TabStop = False
        Me.gbCustomData.Text = "Custom Data"
        '
        'btnIncludeCD
        '
        Me.btnIncludeCD.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIncludeCD.Location = New System.Drawing.Point(432, 96)
        Me.btnIncludeCD.Name = "btnIncludeCD"
        Me.btnIncludeCD.Size = New System.Drawing.Size(64, 20)
        Me.btnIncludeCD.TabIndex = 11
        Me.btnIncludeCD.Text = "Include"
        '
        'dpCustomData
        '
        Me.dpCustomData.Columns = 2
        Me.dpCustomData.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dpCustomData.LabelPercentage = 30
        Me.dpCustomData.Location = New System.Drawing.Point(8, 16)
        Me.dpCustomData.Name = "dpCustomData"
        Me.dpCustomData.Size = New System.Drawing.Size(488, 80)
        Me.dpCustomData.TabIndex = 0
        '
        'tcDataTrees
        '
        Me.tcDataTrees.Controls.AddRange(New System.Windows.Forms.Control() {Me.tpLocations, Me.tpSubjects})
        Me.tcDataTrees.Location = New System.Drawing.Point(520, 8)
        Me.tcDataTrees.Name = "tcDataTrees"
        Me.tcDataTrees.SelectedIndex = 0
        Me.tcDataTrees.Size = New System.Drawing.Size(472, 416)
        Me.tcDataTrees.TabIndex = 4
        '
        'tpLocations
        '
        Me.tpLocations.Controls.AddRange(New System.Windows.Forms.Control() {Me.dtLocations, Me.rbLocatedAW, Me.rbLocatedA, Me.btnIncludeLocation})
        Me.tpLocations.Location = New System.Drawing.Point(4, 22)
        Me.tpLocations.Name = "tpLocations"
        Me.tpLocations.Size = New System.Drawing.Size(464, 390)
        Me.tpLocations.TabIndex = 0
        Me.tpLocations.Text = "Locations"
        '
        'dtLocations
        '
        Me.dtLocations.DataName = Nothing
        Me.dtLocations.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtLocations.IncludeEditMenu = False
        Me.dtLocations.IncludeSelectMenu = False
        Me.dtLocations.Location = New System.Drawing.Point(8, 8)
        Me.dtLocations.Name = "dtLocations"
        Me.dtLocations.NodeName = "Node"
        Me.dtLocations.SelectOnly = True
        Me.dtLocations.Size = New System.Drawing.Size(448, 344)
        Me.dtLocations.SubTreeName = "Subtree"
        Me.dtLocations.TabIndex = 12
        '
        'rbLocatedAW
        '
        Me.rbLocatedAW.Checked = True
        Me.rbLocatedAW.Location = New System.Drawing.Point(96, 368)
        Me.rbLocatedAW.Name = "rbLocatedAW"
        Me.rbLocatedAW.Size = New System.Drawing.Size(128, 16)
        Me.rbLocatedAW.TabIndex = 11
        Me.rbLocatedAW.TabStop = True
        Me.rbLocatedAW.Text = "Located At Or Within"
        '
        'rbLocatedA
        '
        Me.rbLocatedA.Location = New System.Drawing.Point(8, 368)
        Me.rbLocatedA.Name = "rbLocatedA"
        Me.rbLocatedA.Size = New System.Drawing.Size(80, 16)
        Me.rbLocatedA.TabIndex = 10
        Me.rbLocatedA.Text = "Located At"
        '
        'btnIncludeLocation
        '
        Me.btnIncludeLocation.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIncludeLocation.Location = New System.Drawing.Point(392, 360)
        Me.btnIncludeLocation.Name = "btnIncludeLocation"
        Me.btnIncludeLocation.Size = New System.Drawing.Size(64, 20)
        Me.btnIncludeLocation.TabIndex = 9
        Me.btnIncludeLocation.Text = "Include"
        '
        'tpSubjects
        '
        Me.tpSubjects.Controls.AddRange(New System.Windows.Forms.Control() {Me.rbSBJ_IsATypeOf, Me.rbSBJ_IsA, Me.btnIncludeSubject, Me.dtSubjects})
        Me.tpSubjects.Location = New System.Drawing.Point(4, 22)
        Me.tpSubjects.Name = "tpSubjects"
        Me.tpSubjects.Size = New System.Drawing.Size(464, 390)
        Me.tpSubjects.TabIndex = 1
        Me.tpSubjects.Text = "Subjects"
        '
        'rbSBJ_IsATypeOf
        '
        Me.rbSBJ_IsATypeOf.Checked = True
        Me.rbSBJ_IsATypeOf.Location = New System.Drawing.Point(200, 368)
        Me.rbSBJ_IsATypeOf.Name = "rbSBJ_IsATypeOf"
        Me.rbSBJ_IsATypeOf.Size = New System.Drawing.Size(180, 16)
        Me.rbSBJ_IsATypeOf.TabIndex = 14
        Me.rbSBJ_IsATypeOf.TabStop = True
        Me.rbSBJ_IsATypeOf.Text = "Is A Type Of"
        '
        'rbSBJ_IsA
        '
        Me.rbSBJ_IsA.Location = New System.Drawing.Point(8, 368)
        Me.rbSBJ_IsA.Name = "rbSBJ_IsA"
        Me.rbSBJ_IsA.Size = New System.Drawing.Size(180, 16)
        Me.rbSBJ_IsA.TabIndex = 13
        Me.rbSBJ_IsA.Text = "Is A"
        '
        'btnIncludeSubject
        '
        Me.btnIncludeSubject.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIncludeSubject.Location = New System.Drawing.Point(392, 360)
        Me.btnIncludeSubject.Name = "btnIncludeSubject"
        Me.btnIncludeSubject.Size = New System.Drawing.Size(64, 20)
        Me.btnIncludeSubject.TabIndex = 12
        Me.btnIncludeSubject.Text = "Include"
        '
        'dtSubjects
        '
        Me.dtSubjects.DataName = Nothing
        Me.dtSubjects.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtSubjects.IncludeEditMenu = False
        Me.dtSubjects.IncludeSelectMenu = False
        Me.dtSubjects.Location = New System.Drawing.Point(8, 8)
        Me.dtSubjects.Name = "dtSubjects"
        Me.dtSubjects.NodeName = "Node"
        Me.dtSubjects.SelectOnly = True
        Me.dtSubjects.Size = New System.Drawing.Size(448, 344)
        Me.dtSubjects.SubTreeName = "Subtree"
        Me.dtSubjects.TabIndex = 0
        '
        'gbKeywords
        '
        Me.gbKeywords.Controls.AddRange(New System.Windows.Forms.Control() {Me.rbKeywordsAll, Me.txtKeywords, Me.rbKeywordsAny})
        Me.gbKeywords.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbKeywords.Location = New System.Drawing.Point(304, 8)
        Me.gbKeywords.Name = "gbKeywords"
        Me.gbKeywords.Size = New System.Drawing.Size(208, 152)
        Me.gbKeywords.TabIndex = 3
        Me.gbKeywords.TabStop = False
        Me.gbKeywords.Text = "Keywords"
        '
        'rbKeywordsAll
        '
        Me.rbKeywordsAll.Checked = True
        Me.rbKeywordsAll.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbKeywordsAll.Location = New System.Drawing.Point(16, 128)
        Me.rbKeywordsAll.Name = "rbKeywordsAll"
        Me.rbKeywordsAll.Size = New System.Drawing.Size(72, 16)
        Me.rbKeywordsAll.TabIndex = 1
        Me.rbKeywordsAll.TabStop = True
        Me.rbKeywordsAll.Text = "All Words"
        '
        'txtKeywords
        '
        Me.txtKeywords.Location = New System.Drawing.Point(8, 24)
        Me.txtKeywords.MaxLength = 0
        Me.txtKeywords.Multiline = True
        Me.txtKeywords.Name = "txtKeywords"
        Me.txtKeywords.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtKeywords.Size = New System.Drawing.Size(192, 96)
        Me.txtKeywords.TabIndex = 0
        Me.txtKeywords.Text = "Keywords"
        '
        'rbKeywordsAny
        '
        Me.rbKeywordsAny.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbKeywordsAny.Location = New System.Drawing.Point(112, 128)
        Me.rbKeywordsAny.Name = "rbKeywordsAny"
        Me.rbKeywordsAny.Size = New System.Drawing.Size(80, 16)
        Me.rbKeywordsAny.TabIndex = 2
        Me.rbKeywordsAny.Text = "Any Words"
        '
        'gbCreator
        '
        Me.gbCreator.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnIncludeCreator, Me.dgCreators})
        Me.gbCreator.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbCreator.Location = New System.Drawing.Point(304, 168)
        Me.gbCreator.Name = "gbCreator"
        Me.gbCreator.Size = New System.Drawing.Size(208, 128)
        Me.gbCreator.TabIndex = 2
        Me.gbCreator.TabStop = False
        Me.gbCreator.Text = "Creator"
        '
        'btnIncludeCreator
        '
        Me.btnIncludeCreator.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIncludeCreator.Location = New System.Drawing.Point(136, 96)
        Me.btnIncludeCreator.Name = "btnIncludeCreator"
        Me.btnIncludeCreator.Size = New System.Drawing.Size(64, 20)
        Me.btnIncludeCreator.TabIndex = 10
        Me.btnIncludeCreator.Text = "Include"
        '
        'dgCreators
        '
        Me.dgCreators.CheckBoxes = False
        Me.dgCreators.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgCreators.GridLines = True
        Me.dgCreators.Headers = True
        Me.dgCreators.Location = New System.Drawing.Point(8, 24)
        Me.dgCreators.Name = "dgCreators"
        Me.dgCreators.SelectedIndex = -1
        Me.dgCreators.Size = New System.Drawing.Size(192, 64)
        Me.dgCreators.TabIndex = 0
        '
        'gbRating
        '
        Me.gbRating.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnIncludeRating, Me.rbRatingGE, Me.rbRatingLE, Me.rbRatingE, Me.txtRating})
        Me.gbRating.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbRating.Location = New System.Drawing.Point(8, 168)
        Me.gbRating.Name = "gbRating"
        Me.gbRating.Size = New System.Drawing.Size(288, 128)
        Me.gbRating.TabIndex = 1
        Me.gbRating.TabStop = False
        Me.gbRating.Text = "Rating"
        '
        'rbRatingGE
        '
        Me.rbRatingGE.Checked = True
        Me.rbRatingGE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbRatingGE.Location = New System.Drawing.Point(64, 72)
        Me.rbRatingGE.Name = "rbRatingGE"
        Me.rbRatingGE.Size = New System.Drawing.Size(192, 24)
        Me.rbRatingGE.TabIndex = 7
        Me.rbRatingGE.TabStop = True
        Me.rbRatingGE.Text = "Higher Than Or Equal To Rating"
        '
        'rbRatingLE
        '
        Me.rbRatingLE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbRatingLE.Location = New System.Drawing.Point(64, 48)
        Me.rbRatingLE.Name = "rbRatingLE"
        Me.rbRatingLE.Size = New System.Drawing.Size(192, 24)
        Me.rbRatingLE.TabIndex = 6
        Me.rbRatingLE.Text = "Lower Than Or Equal To Rating"
        '
        'rbRatingE
        '
        Me.rbRatingE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbRatingE.Location = New System.Drawing.Point(64, 24)
        Me.rbRatingE.Name = "rbRatingE"
        Me.rbRatingE.Size = New System.Drawing.Size(112, 24)
        Me.rbRatingE.TabIndex = 5
        Me.rbRatingE.Text = "Equal To Rating"
        '
        'txtRating
        '
        Me.txtRating.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRating.Location = New System.Drawing.Point(8, 24)
        Me.txtRating.Name = "txtRating"
        Me.txtRating.Size = New System.Drawing.Size(48, 21)
        Me.txtRating.TabIndex = 2
        Me.txtRating.Text = "Rating"
        '
        'gbDate
        '
        Me.gbDate.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnIncludeDate, Me.rbDateEarlier, Me.rbDateLater, Me.rbDateBetween, Me.rbDateEquals, Me.txtDateTo, Me.txtDateFrom, Me.Label2, Me.Label1})
        Me.gbDate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbDate.Location = New System.Drawing.Point(8, 8)
        Me.gbDate.Name = "gbDate"
        Me.gbDate.Size = New System.Drawing.Size(288, 152)
        Me.gbDate.TabIndex = 0
        Me.gbDate.TabStop = False
        Me.gbDate.Text = "Date"
        '
        'btnIncludeDate
        '
        Me.btnIncludeDate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIncludeDate.Location = New System.Drawing.Point(216, 120)
        Me.btnIncludeDate.Name = "btnIncludeDate"
        Me.btnIncludeDate.Size = New System.Drawing.Size(64, 20)
        Me.btnIncludeDate.TabIndex = 8
        Me.btnIncludeDate.Text = "Include"
        '
        'rbDateEarlier
        '
        Me.rbDateEarlier.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbDateEarlier.Location = New System.Drawing.Point(24, 120)
        Me.rbDateEarlier.Name = "rbDateEarlier"
        Me.rbDateEarlier.Size = New System.Drawing.Size(200, 24)
        Me.rbDateEarlier.TabIndex = 7
        Me.rbDateEarlier.Text = "Earlier Than Or On Date To"
        '
        'rbDateLater
        '
        Me.rbDateLater.Checked = True
        Me.rbDateLater.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbDateLater.Location = New System.Drawing.Point(24, 96)
        Me.rbDateLater.Name = "rbDateLater"
        Me.rbDateLater.Size = New System.Drawing.Size(200, 24)
        Me.rbDateLater.TabIndex = 6
        Me.rbDateLater.TabStop = True
        Me.rbDateLater.Text = "Later Than Or On Date From"
        '
        'rbDateBetween
        '
        Me.rbDateBetween.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbDateBetween.Location = New System.Drawing.Point(24, 72)
        Me.rbDateBetween.Name = "rbDateBetween"
        Me.rbDateBetween.Size = New System.Drawing.Size(192, 24)
        Me.rbDateBetween.TabIndex = 5
        Me.rbDateBetween.Text = "Between Date From And Date To"
        '
        'rbDateEquals
        '
        Me.rbDateEquals.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbDateEquals.Location = New System.Drawing.Point(24, 48)
        Me.rbDateEquals.Name = "rbDateEquals"
        Me.rbDateEquals.Size = New System.Drawing.Size(112, 24)
        Me.rbDateEquals.TabIndex = 4
        Me.rbDateEquals.Text = "Equals Date From"
        '
        'txtDateTo
        '
        Me.txtDateTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDateTo.Location = New System.Drawing.Point(184, 24)
        Me.txtDateTo.Name = "txtDateTo"
        Me.txtDateTo.Size = New System.Drawing.Size(88, 21)
        Me.txtDateTo.TabIndex = 1
        Me.txtDateTo.Text = "DateTo"
        '
        'txtDateFrom
        '
        Me.txtDateFrom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDateFrom.Location = New System.Drawing.Point(64, 24)
        Me.txtDateFrom.Name = "txtDateFrom"
        Me.txtDateFrom.Size = New System.Drawing.Size(88, 21)
        Me.txtDateFrom.TabIndex = 0
        Me.txtDateFrom.Text = "DateFrom"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(160, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(24, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "To:"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(16, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "From:"
        '
        'tpECriteria
        '
        Me.tpECriteria.Controls.AddRange(New System.Windows.Forms.Control() {Me.gbFLength, Me.gbStrobes, Me.GroupBox1, Me.gbFilm, Me.gbLens, Me.gbCamera, Me.gbfStop})
        Me.tpECriteria.Location = New System.Drawing.Point(4, 22)
        Me.tpECriteria.Name = "tpECriteria"
        Me.tpECriteria.Size = New System.Drawing.Size(996, 430)
        Me.tpECriteria.TabIndex = 2
        Me.tpECriteria.Text = "Equipment Criteria"
        '
        'gbFLength
        '
        Me.gbFLength.Controls.AddRange(New System.Windows.Forms.Control() {Me.rbFLengthBetween, Me.rbFLengthE, Me.txtFLengthTo, Me.txtFLengthFrom, Me.rbFLengthLE, Me.rbFLengthSE, Me.Label7, Me.Label8, Me.btnIncludeFLength})
        Me.gbFLength.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbFLength.Location = New System.Drawing.Point(8, 328)
        Me.gbFLength.Name = "gbFLength"
        Me.gbFLength.Size = New System.Drawing.Size(584, 80)
        Me.gbFLength.TabIndex = 6
        Me.gbFLength.TabStop = False
        Me.gbFLength.Text = "Focal Length"
        '
        'rbFLengthBetween
        '
        Me.rbFLengthBetween.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbFLengthBetween.Location = New System.Drawing.Point(336, 24)
        Me.rbFLengthBetween.Name = "rbFLengthBetween"
        Me.rbFLengthBetween.Size = New System.Drawing.Size(244, 24)
        Me.rbFLengthBetween.TabIndex = 18
        Me.rbFLengthBetween.Text = "Taken Between Length From And Length To"
        '
        'rbFLengthE
        '
        Me.rbFLengthE.Checked = True
        Me.rbFLengthE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbFLengthE.Location = New System.Drawing.Point(336, 48)
        Me.rbFLengthE.Name = "rbFLengthE"
        Me.rbFLengthE.Size = New System.Drawing.Size(168, 24)
        Me.rbFLengthE.TabIndex = 15
        Me.rbFLengthE.TabStop = True
        Me.rbFLengthE.Text = "Taken At Focal Length From"
        '
        'txtFLengthTo
        '
        Me.txtFLengthTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFLengthTo.Location = New System.Drawing.Point(48, 48)
        Me.txtFLengthTo.Name = "txtFLengthTo"
        Me.txtFLengthTo.Size = New System.Drawing.Size(40, 21)
        Me.txtFLengthTo.TabIndex = 20
        Me.txtFLengthTo.Text = ""
        '
        'txtFLengthFrom
        '
        Me.txtFLengthFrom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFLengthFrom.Location = New System.Drawing.Point(48, 24)
        Me.txtFLengthFrom.Name = "txtFLengthFrom"
        Me.txtFLengthFrom.Size = New System.Drawing.Size(40, 21)
        Me.txtFLengthFrom.TabIndex = 19
        Me.txtFLengthFrom.Text = ""
        '
        'rbFLengthLE
        '
        Me.rbFLengthLE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbFLengthLE.Location = New System.Drawing.Point(96, 24)
        Me.rbFLengthLE.Name = "rbFLengthLE"
        Me.rbFLengthLE.Size = New System.Drawing.Size(256, 24)
        Me.rbFLengthLE.TabIndex = 17
        Me.rbFLengthLE.Text = "Taken Longer Than Or Equal To Length From"
        '
        'rbFLengthSE
        '
        Me.rbFLengthSE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbFLengthSE.Location = New System.Drawing.Point(96, 48)
        Me.rbFLengthSE.Name = "rbFLengthSE"
        Me.rbFLengthSE.Size = New System.Drawing.Size(256, 24)
        Me.rbFLengthSE.TabIndex = 16
        Me.rbFLengthSE.Text = "Taken Shorter Than Or Equal To Length To"
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(8, 48)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(24, 16)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "To:"
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(8, 24)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(40, 16)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "From:"
        '
        'btnIncludeFLength
        '
        Me.btnIncludeFLength.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIncludeFLength.Location = New System.Drawing.Point(504, 48)
        Me.btnIncludeFLength.Name = "btnIncludeFLength"
        Me.btnIncludeFLength.Size = New System.Drawing.Size(64, 20)
        Me.btnIncludeFLength.TabIndex = 10
        Me.btnIncludeFLength.Text = "Include"
        '
        'gbStrobes
        '
        Me.gbStrobes.Controls.AddRange(New System.Windows.Forms.Control() {Me.dgStrobes, Me.btnIncludeStrobe})
        Me.gbStrobes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbStrobes.Location = New System.Drawing.Point(304, 168)
        Me.gbStrobes.Name = "gbStrobes"
        Me.gbStrobes.Size = New System.Drawing.Size(288, 152)
        Me.gbStrobes.TabIndex = 5
        Me.gbStrobes.TabStop = False
        Me.gbStrobes.Text = "Strobes"
        '
        'dgStrobes
        '
        Me.dgStrobes.CheckBoxes = False
        Me.dgStrobes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgStrobes.GridLines = True
        Me.dgStrobes.Headers = True
        Me.dgStrobes.Location = New System.Drawing.Point(8, 16)
        Me.dgStrobes.Name = "dgStrobes"
        Me.dgStrobes.SelectedIndex = -1
        Me.dgStrobes.Size = New System.Drawing.Size(272, 96)
        Me.dgStrobes.TabIndex = 11
        '
        'btnIncludeStrobe
        '
        Me.btnIncludeStrobe.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIncludeStrobe.Location = New System.Drawing.Point(216, 120)
        Me.btnIncludeStrobe.Name = "btnIncludeStrobe"
        Me.btnIncludeStrobe.Size = New System.Drawing.Size(64, 20)
        Me.btnIncludeStrobe.TabIndex = 10
        Me.btnIncludeStrobe.Text = "Include"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.dcSSTo, Me.dcSSFrom, Me.rbSSBetween, Me.rbSSSE, Me.rbSSFE, Me.rbSSE, Me.Label5, Me.Label6, Me.btnIncludeSS})
        Me.GroupBox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(600, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(288, 152)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Shutter Speed"
        '
        'dcSSTo
        '
        Me.dcSSTo.DroppedDown = False
        Me.dcSSTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dcSSTo.Location = New System.Drawing.Point(184, 24)
        Me.dcSSTo.MaxDropDownItems = 8
        Me.dcSSTo.Name = "dcSSTo"
        Me.dcSSTo.Size = New System.Drawing.Size(96, 21)
        Me.dcSSTo.TabIndex = 21
        '
        'dcSSFrom
        '
        Me.dcSSFrom.DroppedDown = False
        Me.dcSSFrom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dcSSFrom.Location = New System.Drawing.Point(48, 24)
        Me.dcSSFrom.MaxDropDownItems = 8
        Me.dcSSFrom.Name = "dcSSFrom"
        Me.dcSSFrom.Size = New System.Drawing.Size(96, 21)
        Me.dcSSFrom.TabIndex = 20
        '
        'rbSSBetween
        '
        Me.rbSSBetween.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbSSBetween.Location = New System.Drawing.Point(8, 96)
        Me.rbSSBetween.Name = "rbSSBetween"
        Me.rbSSBetween.Size = New System.Drawing.Size(232, 24)
        Me.rbSSBetween.TabIndex = 18
        Me.rbSSBetween.Text = "Taken Between SS From And SS To"
        '
        'rbSSSE
        '
        Me.rbSSSE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbSSSE.Location = New System.Drawing.Point(8, 72)
        Me.rbSSSE.Name = "rbSSSE"
        Me.rbSSSE.Size = New System.Drawing.Size(256, 24)
        Me.rbSSSE.TabIndex = 17
        Me.rbSSSE.Text = "Taken Slower Than Or Equal To SS From"
        '
        'rbSSFE
        '
        Me.rbSSFE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbSSFE.Location = New System.Drawing.Point(8, 48)
        Me.rbSSFE.Name = "rbSSFE"
        Me.rbSSFE.Size = New System.Drawing.Size(248, 24)
        Me.rbSSFE.TabIndex = 16
        Me.rbSSFE.Text = "Taken Faster Than Or Equal To SS From"
        '
        'rbSSE
        '
        Me.rbSSE.Checked = True
        Me.rbSSE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbSSE.Location = New System.Drawing.Point(8, 120)
        Me.rbSSE.Name = "rbSSE"
        Me.rbSSE.Size = New System.Drawing.Size(176, 24)
        Me.rbSSE.TabIndex = 15
        Me.rbSSE.TabStop = True
        Me.rbSSE.Text = "Taken At Shutter Speed From"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(160, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(24, 16)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "To:"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(8, 24)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(40, 16)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "From:"
        '
        'btnIncludeSS
        '
        Me.btnIncludeSS.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIncludeSS.Location = New System.Drawing.Point(216, 120)
        Me.btnIncludeSS.Name = "btnIncludeSS"
        Me.btnIncludeSS.Size = New System.Drawing.Size(64, 20)
        Me.btnIncludeSS.TabIndex = 10
        Me.btnIncludeSS.Text = "Include"
        '
        'gbFilm
        '
        Me.gbFilm.Controls.AddRange(New System.Windows.Forms.Control() {Me.dgFilm, Me.btnIncludeFilm})
        Me.gbFilm.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbFilm.Location = New System.Drawing.Point(304, 8)
        Me.gbFilm.Name = "gbFilm"
        Me.gbFilm.Size = New System.Drawing.Size(288, 152)
        Me.gbFilm.TabIndex = 2
        Me.gbFilm.TabStop = False
        Me.gbFilm.Text = "Film"
        '
        'dgFilm
        '
        Me.dgFilm.CheckBoxes = False
        Me.dgFilm.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgFilm.GridLines = True
        Me.dgFilm.Headers = True
        Me.dgFilm.Location = New System.Drawing.Point(8, 16)
        Me.dgFilm.Name = "dgFilm"
        Me.dgFilm.SelectedIndex = -1
        Me.dgFilm.Size = New System.Drawing.Size(272, 96)
        Me.dgFilm.TabIndex = 11
        '
        'btnIncludeFilm
        '
        Me.btnIncludeFilm.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIncludeFilm.Location = New System.Drawing.Point(216, 120)
        Me.btnIncludeFilm.Name = "btnIncludeFilm"
        Me.btnIncludeFilm.Size = New System.Drawing.Size(64, 20)
        Me.btnIncludeFilm.TabIndex = 10
        Me.btnIncludeFilm.Text = "Include"
        '
        'gbLens
        '
        Me.gbLens.Controls.AddRange(New System.Windows.Forms.Control() {Me.dgLens, Me.btnIncludeLens})
        Me.gbLens.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbLens.Location = New System.Drawing.Point(8, 168)
        Me.gbLens.Name = "gbLens"
        Me.gbLens.Size = New System.Drawing.Size(288, 152)
        Me.gbLens.TabIndex = 1
        Me.gbLens.TabStop = False
        Me.gbLens.Text = "Lens"
        '
        'dgLens
        '
        Me.dgLens.CheckBoxes = False
        Me.dgLens.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgLens.GridLines = True
        Me.dgLens.Headers = True
        Me.dgLens.Location = New System.Drawing.Point(8, 16)
        Me.dgLens.Name = "dgLens"
        Me.dgLens.SelectedIndex = -1
        Me.dgLens.Size = New System.Drawing.Size(272, 96)
        Me.dgLens.TabIndex = 11
        '
        'btnIncludeLens
        '
        Me.btnIncludeLens.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIncludeLens.Location = New System.Drawing.Point(216, 120)
        Me.btnIncludeLens.Name = "btnIncludeLens"
        Me.btnIncludeLens.Size = New System.Drawing.Size(64, 20)
        Me.btnIncludeLens.TabIndex = 10
        Me.btnIncludeLens.Text = "Include"
        '
        'gbCamera
        '
        Me.gbCamera.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnIncludeCamera, Me.dgCameras})
        Me.gbCamera.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbCamera.Location = New System.Drawing.Point(8, 8)
        Me.gbCamera.Name = "gbCamera"
        Me.gbCamera.Size = New System.Drawing.Size(288, 152)
        Me.gbCamera.TabIndex = 0
        Me.gbCamera.TabStop = False
        Me.gbCamera.Text = "Camera"
        '
        'btnIncludeCamera
        '
        Me.btnIncludeCamera.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIncludeCamera.Location = New System.Drawing.Point(216, 120)
        Me.btnIncludeCamera.Name = "btnIncludeCamera"
        Me.btnIncludeCamera.Size = New System.Drawing.Size(64, 20)
        Me.btnIncludeCamera.TabIndex = 9
        Me.btnIncludeCamera.Text = "Include"
        '
        'dgCameras
        '
        Me.dgCameras.CheckBoxes = False
        Me.dgCameras.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgCameras.GridLines = True
        Me.dgCameras.Headers = True
        Me.dgCameras.Location = New System.Drawing.Point(8, 16)
        Me.dgCameras.Name = "dgCameras"
        Me.dgCameras.SelectedIndex = -1
        Me.dgCameras.Size = New System.Drawing.Size(272, 96)
        Me.dgCameras.TabIndex = 0
        '
        'gbfStop
        '
        Me.gbfStop.Controls.AddRange(New System.Windows.Forms.Control() {Me.dcfStopsB, Me.dcfStopsA, Me.rbfStopBetween, Me.rbfStopNE, Me.rbfStopWE, Me.rbfStopE, Me.Label4, Me.Label3, Me.btnIncludefStop})
        Me.gbfStop.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbfStop.Location = New System.Drawing.Point(600, 168)
        Me.gbfStop.Name = "gbfStop"
        Me.gbfStop.Size = New System.Drawing.Size(288, 152)
        Me.gbfStop.TabIndex = 3
        Me.gbfStop.TabStop = False
        Me.gbfStop.Text = "fStop"
        '
        'dcfStopsB
        '
        Me.dcfStopsB.DroppedDown = False
        Me.dcfStopsB.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dcfStopsB.Location = New System.Drawing.Point(184, 24)
        Me.dcfStopsB.MaxDropDownItems = 8
        Me.dcfStopsB.Name = "dcfStopsB"
        Me.dcfStopsB.Size = New System.Drawing.Size(96, 21)
        Me.dcfStopsB.TabIndex = 20
        '
        'dcfStopsA
        '
        Me.dcfStopsA.DroppedDown = False
        Me.dcfStopsA.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dcfStopsA.Location = New System.Drawing.Point(48, 24)
        Me.dcfStopsA.MaxDropDownItems = 8
        Me.dcfStopsA.Name = "dcfStopsA"
        Me.dcfStopsA.Size = New System.Drawing.Size(96, 21)
        Me.dcfStopsA.TabIndex = 19
        '
        'rbfStopBetween
        '
        Me.rbfStopBetween.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbfStopBetween.Location = New System.Drawing.Point(8, 96)
        Me.rbfStopBetween.Name = "rbfStopBetween"
        Me.rbfStopBetween.Size = New System.Drawing.Size(232, 24)
        Me.rbfStopBetween.TabIndex = 18
        Me.rbfStopBetween.Text = "Taken Between fStop From And fStop To"
        '
        'rbfStopNE
        '
        Me.rbfStopNE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbfStopNE.Location = New System.Drawing.Point(8, 72)
        Me.rbfStopNE.Name = "rbfStopNE"
        Me.rbfStopNE.Size = New System.Drawing.Size(256, 24)
        Me.rbfStopNE.TabIndex = 17
        Me.rbfStopNE.Text = "Taken Narrower Than Or Equal To fStop From"
        '
        'rbfStopWE
        '
        Me.rbfStopWE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbfStopWE.Location = New System.Drawing.Point(8, 48)
        Me.rbfStopWE.Name = "rbfStopWE"
        Me.rbfStopWE.Size = New System.Drawing.Size(248, 24)
        Me.rbfStopWE.TabIndex = 16
        Me.rbfStopWE.Text = "Taken Wider Than Or Equal To fStop From"
        '
        'rbfStopE
        '
        Me.rbfStopE.Checked = True
        Me.rbfStopE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbfStopE.Location = New System.Drawing.Point(8, 120)
        Me.rbfStopE.Name = "rbfStopE"
        Me.rbfStopE.Size = New System.Drawing.Size(128, 24)
        Me.rbfStopE.TabIndex = 15
        Me.rbfStopE.TabStop = True
        Me.rbfStopE.Text = "Taken At fStop From"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(160, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(24, 16)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "To:"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(8, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(40, 16)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "From:"
        '
        'btnIncludefStop
        '
        Me.btnIncludefStop.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIncludefStop.Location = New System.Drawing.Point(216, 120)
        Me.btnIncludefStop.Name = "btnIncludefStop"
        Me.btnIncludefStop.Size = New System.Drawing.Size(64, 20)
        Me.btnIncludefStop.TabIndex = 10
        Me.btnIncludefStop.Text = "Include"
        '
        'tpResults
        '
        Me.tpResults.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblDCSelected, Me.btnDCDisplay, Me.tcResults, Me.btnMoveDown, Me.btnMoveUp, Me.lblOnShow, Me.tnvResults})
        Me.tpResults.Location = New System.Drawing.Point(4, 22)
        Me.tpResults.Name = "tpResults"
        Me.tpResults.Size = New System.Drawing.Size(996, 430)
        Me.tpResults.TabIndex = 1
        Me.tpResults.Text = "Search Results"
        '
        'lblDCSelected
        '
        Me.lblDCSelected.Location = New System.Drawing.Point(280, 408)
        Me.lblDCSelected.Name = "lblDCSelected"
        Me.lblDCSelected.Size = New System.Drawing.Size(176, 16)
        Me.lblDCSelected.TabIndex = 21
        Me.lblDCSelected.Text = "Selected Images: 0"
        Me.lblDCSelected.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'btnDCDisplay
        '
        Me.btnDCDisplay.Enabled = False
        Me.btnDCDisplay.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDCDisplay.Location = New System.Drawing.Point(8, 408)
        Me.btnDCDisplay.Name = "btnDCDisplay"
        Me.btnDCDisplay.Size = New System.Drawing.Size(72, 20)
        Me.btnDCDisplay.TabIndex = 20
        Me.btnDCDisplay.Text = "Display"
        Me.btnDCDisplay.Visible = False
        '
        'tcResults
        '
        Me.tcResults.Controls.AddRange(New System.Windows.Forms.Control() {Me.tpSearch, Me.tpDiskCat})
        Me.tcResults.Location = New System.Drawing.Point(8, 8)
        Me.tcResults.Name = "tcResults"
        Me.tcResults.SelectedIndex = 0
        Me.tcResults.Size = New System.Drawing.Size(448, 392)
        Me.tcResults.TabIndex = 19
        '
        'tpSearch
        '
        Me.tpSearch.Controls.AddRange(New System.Windows.Forms.Control() {Me.dgResults})
        Me.tpSearch.Location = New System.Drawing.Point(4, 22)
        Me.tpSearch.Name = "tpSearch"
        Me.tpSearch.Size = New System.Drawing.Size(440, 366)
        Me.tpSearch.TabIndex = 0
        Me.tpSearch.Text = "Search/Portfolio"
        '
        'dgResults
        '
        Me.dgResults.CheckBoxes = False
        Me.dgResults.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgResults.GridLines = True
        Me.dgResults.Headers = True
        Me.dgResults.Name = "dgResults"
        Me.dgResults.SelectedIndex = -1
        Me.dgResults.Size = New System.Drawing.Size(440, 368)
        Me.dgResults.TabIndex = 1
        '
        'tpDiskCat
        '
        Me.tpDiskCat.Controls.AddRange(New System.Windows.Forms.Control() {Me.tvwDiskCatalogue})
        Me.tpDiskCat.Location = New System.Drawing.Point(4, 22)
        Me.tpDiskCat.Name = "tpDiskCat"
        Me.tpDiskCat.Size = New System.Drawing.Size(440, 366)
        Me.tpDiskCat.TabIndex = 1
        Me.tpDiskCat.Text = "Disk Catalogue"
        '
        'tvwDiskCatalogue
        '
        Me.tvwDiskCatalogue.CheckBoxes = True
        Me.tvwDiskCatalogue.ImageIndex = -1
        Me.tvwDiskCatalogue.Name = "tvwDiskCatalogue"
        Me.tvwDiskCatalogue.SelectedImageIndex = -1
        Me.tvwDiskCatalogue.Size = New System.Drawing.Size(440, 368)
        Me.tvwDiskCatalogue.TabIndex = 0
        '
        'btnMoveDown
        '
        Me.btnMoveDown.Enabled = False
        Me.btnMoveDown.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMoveDown.Location = New System.Drawing.Point(88, 408)
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.Size = New System.Drawing.Size(72, 20)
        Me.btnMoveDown.TabIndex = 18
        Me.btnMoveDown.Text = "Move Down"
        '
        'btnMoveUp
        '
        Me.btnMoveUp.Enabled = False
        Me.btnMoveUp.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMoveUp.Location = New System.Drawing.Point(8, 408)
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.Size = New System.Drawing.Size(72, 20)
        Me.btnMoveUp.TabIndex = 17
        Me.btnMoveUp.Text = "Move Up"
        '
        'lblOnShow
        '
        Me.lblOnShow.Location = New System.Drawing.Point(472, 408)
        Me.lblOnShow.Name = "lblOnShow"
        Me.lblOnShow.Size = New System.Drawing.Size(520, 16)
        Me.lblOnShow.TabIndex = 2
        Me.lblOnShow.Text = "OnShow"
        Me.lblOnShow.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblOnShow.UseMnemonic = False
        '
        'tnvResults
        '
        Me.tnvResults.AutoScroll = True
        Me.tnvResults.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tnvResults.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tnvResults.Location = New System.Drawing.Point(464, 8)
        Me.tnvResults.Name = "tnvResults"
        Me.tnvResults.SelectedIndex = -1
        Me.tnvResults.Size = New System.Drawing.Size(528, 392)
        Me.tnvResults.TabIndex = 1
        Me.tnvResults.ThumbnailSize = 150
        '
        'lbMain
        '
        Me.lbMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbMain.Location = New System.Drawing.Point(8, 464)
        Me.lbMain.Mode = LogiBox.LogiBox.LB_Modes.Off
        Me.lbMain.Name = "lbMain"
        Me.lbMain.Size = New System.Drawing.Size(360, 150)
        Me.lbMain.TabIndex = 4
        '
        'lblNumImages
        '
        Me.lblNumImages.Location = New System.Drawing.Point(792, 464)
        Me.lblNumImages.Name = "lblNumImages"
        Me.lblNumImages.Size = New System.Drawing.Size(208, 16)
        Me.lblNumImages.TabIndex = 11
        Me.lblNumImages.Text = "lblNumImages"
        Me.lblNumImages.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'mnuRClick_0
        '
        Me.mnuRClick_0.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuShowInMain, Me.MenuItem2, Me.mnuRemove, Me.mnuCopy, Me.mnuMove, Me.MenuItem3, Me.mnuLBEAttach})
        '
        'mnuRemove
        '
        Me.mnuRemove.Index = 2
        Me.mnuRemove.Text = "Remove Image From Selection"
        '
        'mnuShowInMain
        '
        Me.mnuShowInMain.Index = 0
        Me.mnuShowInMain.Text = "Show Main Image Data"
        '
        'mnuCopy
        '
        Me.mnuCopy.Enabled = False
        Me.mnuCopy.Index = 3
        Me.mnuCopy.Text = "Copy To"
        '
        'mnuMove
        '
        Me.mnuMove.Enabled = False
        Me.mnuMove.Index = 4
        Me.mnuMove.Text = "Move To"
        '
        'dgPortfolios
        '
        Me.dgPortfolios.CheckBoxes = False
        Me.dgPortfolios.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgPortfolios.GridLines = True
        Me.dgPortfolios.Headers = True
        Me.dgPortfolios.Location = New System.Drawing.Point(376, 464)
        Me.dgPortfolios.Name = "dgPortfolios"
        Me.dgPortfolios.SelectedIndex = -1
        Me.dgPortfolios.Size = New System.Drawing.Size(408, 128)
        Me.dgPortfolios.TabIndex = 12
        '
        'btnPFShow
        '
        Me.btnPFShow.Enabled = False
        Me.btnPFShow.Location = New System.Drawing.Point(376, 600)
        Me.btnPFShow.Name = "btnPFShow"
        Me.btnPFShow.Size = New System.Drawing.Size(70, 20)
        Me.btnPFShow.TabIndex = 13
        Me.btnPFShow.Text = "Show"
        '
        'btnPFSaveAs
        '
        Me.btnPFSaveAs.Enabled = False
        Me.btnPFSaveAs.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPFSaveAs.Location = New System.Drawing.Point(864, 504)
        Me.btnPFSaveAs.Name = "btnPFSaveAs"
        Me.btnPFSaveAs.Size = New System.Drawing.Size(64, 20)
        Me.btnPFSaveAs.TabIndex = 14
        Me.btnPFSaveAs.Text = "Save As"
        '
        'btnPFSave
        '
        Me.btnPFSave.Enabled = False
        Me.btnPFSave.Location = New System.Drawing.Point(632, 600)
        Me.btnPFSave.Name = "btnPFSave"
        Me.btnPFSave.Size = New System.Drawing.Size(70, 20)
        Me.btnPFSave.TabIndex = 15
        Me.btnPFSave.Text = "Overwrite"
        '
        'btnPFDelete
        '
        Me.btnPFDelete.Enabled = False
        Me.btnPFDelete.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPFDelete.Location = New System.Drawing.Point(552, 600)
        Me.btnPFDelete.Name = "btnPFDelete"
        Me.btnPFDelete.Size = New System.Drawing.Size(70, 20)
        Me.btnPFDelete.TabIndex = 16
        Me.btnPFDelete.Text = "Delete"
        '
        'btnAbortSearch
        '
        Me.btnAbortSearch.Enabled = False
        Me.btnAbortSearch.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAbortSearch.Location = New System.Drawing.Point(936, 504)
        Me.btnAbortSearch.Name = "btnAbortSearch"
        Me.btnAbortSearch.Size = New System.Drawing.Size(64, 20)
        Me.btnAbortSearch.TabIndex = 17
        Me.btnAbortSearch.Text = "Abort"
        '
        'ppdPreview
        '
        Me.ppdPreview.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.ppdPreview.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.ppdPreview.ClientSize = New System.Drawing.Size(400, 300)
        Me.ppdPreview.Enabled = True
        Me.ppdPreview.Icon = CType(resources.GetObject("ppdPreview.Icon"), System.Drawing.Icon)
        Me.ppdPreview.Location = New System.Drawing.Point(151, 12)
        Me.ppdPreview.MaximumSize = New System.Drawing.Size(0, 0)
        Me.ppdPreview.Name = "ppdPreview"
        Me.ppdPreview.Opacity = 1.0R
        Me.ppdPreview.TransparencyKey = System.Drawing.Color.Empty
        Me.ppdPreview.Visible = False
        '
        'btnExport
        '
        Me.btnExport.Enabled = False
        Me.btnExport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExport.Location = New System.Drawing.Point(864, 480)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(64, 20)
        Me.btnExport.TabIndex = 18
        Me.btnExport.Text = "Export"
        '
        'mnuRClick_1
        '
        Me.mnuRClick_1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSelectAsDest, Me.MenuItem1, Me.mnuPF_DetailsUpdate})
        '
        'mnuSelectAsDest
        '
        Me.mnuSelectAsDest.Index = 0
        Me.mnuSelectAsDest.Text = "Select As Destination"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 1
        Me.MenuItem1.Text = "-"
        '
        'mnuPF_DetailsUpdate
        '
        Me.mnuPF_DetailsUpdate.Index = 2
        Me.mnuPF_DetailsUpdate.Text = "Update Details"
        '
        'btnPFNew
        '
        Me.btnPFNew.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPFNew.Location = New System.Drawing.Point(712, 600)
        Me.btnPFNew.Name = "btnPFNew"
        Me.btnPFNew.Size = New System.Drawing.Size(70, 20)
        Me.btnPFNew.TabIndex = 19
        Me.btnPFNew.Text = "New"
        '
        'lblTransferTo
        '
        Me.lblTransferTo.Location = New System.Drawing.Point(552, 0)
        Me.lblTransferTo.Name = "lblTransferTo"
        Me.lblTransferTo.Size = New System.Drawing.Size(448, 16)
        Me.lblTransferTo.TabIndex = 24
        Me.lblTransferTo.Text = "CopyTo"
        Me.lblTransferTo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblTransferTo.UseMnemonic = False
        Me.lblTransferTo.Visible = False
        '
        'txtNotes
        '
        Me.txtNotes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtNotes.Location = New System.Drawing.Point(792, 528)
        Me.txtNotes.MaxLength = 0
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.ReadOnly = True
        Me.txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNotes.Size = New System.Drawing.Size(208, 64)
        Me.txtNotes.TabIndex = 25
        Me.txtNotes.Text = ""
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.Text = "-"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 5
        Me.MenuItem3.Text = "-"
        '
        'mnuLBEAttach
        '
        Me.mnuLBEAttach.Index = 6
        Me.mnuLBEAttach.Text = "Attach To Log Book Entry"
        '
        'frmSearch
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(1004, 627)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnOK, Me.btnClose, Me.txtNotes, Me.lblTransferTo, Me.btnPFNew, Me.btnExport, Me.btnAbortSearch, Me.btnPFDelete, Me.btnPFSave, Me.btnPFSaveAs, Me.btnPFShow, Me.dgPortfolios, Me.lblNumImages, Me.btnSearch, Me.lbMain, Me.tcMain})
        Me.hpMain.SetHelpKeyword(Me, "html\PC_ImageSearching_A.htm")
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSearch"
        Me.hpMain.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Search Catalogue"
        Me.tcMain.ResumeLayout(False)
        Me.tpICriteria.ResumeLayout(False)
        Me.gbCustomData.ResumeLayout(False)
        Me.tcDataTrees.ResumeLayout(False)
        Me.tpLocations.ResumeLayout(False)
        Me.tpSubjects.ResumeLayout(False)
        Me.gbKeywords.ResumeLayout(False)
        Me.gbCreator.ResumeLayout(False)
        Me.gbRating.ResumeLayout(False)
        Me.gbDate.ResumeLayout(False)
        Me.tpECriteria.ResumeLayout(False)
        Me.gbFLength.ResumeLayout(False)
        Me.gbStrobes.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.gbFilm.ResumeLayout(False)
        Me.gbLens.ResumeLayout(False)
        Me.gbCamera.ResumeLayout(False)
        Me.gbfStop.ResumeLayout(False)
        Me.tpResults.ResumeLayout(False)
        Me.tcResults.ResumeLayout(False)
        Me.tpSearch.ResumeLayout(False)
        Me.tpDiskCat.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
