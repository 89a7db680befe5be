Partial Class frmSearch
    Inherits AppFrame.AF_TemplateForm


#Region " Windows Form Designer generated code "

    Friend WithEvents txtKeywords As System.Windows.Forms.TextBox
    Friend WithEvents btnDCDisplay As System.Windows.Forms.Button
    Friend WithEvents tpDiskCat As System.Windows.Forms.TabPage
    Friend WithEvents tpSearch As System.Windows.Forms.TabPage
    Friend WithEvents mnuRClick_0 As System.Windows.Forms.ContextMenu
    Friend WithEvents tvwDiskCatalogue As System.Windows.Forms.TreeView
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuShowInMain As System.Windows.Forms.MenuItem
    Private WithEvents me_DAL As PC_DAL
    Friend WithEvents dgResults As DataGrid.DataGrid
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tcResults As System.Windows.Forms.TabControl
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents mnuMove As System.Windows.Forms.MenuItem
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnMoveDown As System.Windows.Forms.Button
    Friend WithEvents btnMoveUp As System.Windows.Forms.Button
    Friend WithEvents lblTransferTo As System.Windows.Forms.Label
    Friend WithEvents rbRatingLE As System.Windows.Forms.RadioButton
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents tpICriteria As System.Windows.Forms.TabPage
    Friend WithEvents rbRatingGE As System.Windows.Forms.RadioButton
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents gbDate As System.Windows.Forms.GroupBox
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents rbDateEquals As System.Windows.Forms.RadioButton
    Friend WithEvents tpSubjects As System.Windows.Forms.TabPage
    Friend WithEvents dpCustomData As DataPanel.DataPanel
    Friend WithEvents btnIncludeRating As System.Windows.Forms.Button
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbDateBetween As System.Windows.Forms.RadioButton
    Friend WithEvents rbDateLater As System.Windows.Forms.RadioButton
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnIncludeDate As System.Windows.Forms.Button
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents tpResults As System.Windows.Forms.TabPage
    Friend WithEvents lbMain As LogiBox.LogiBox
    Friend WithEvents rbDateEarlier As System.Windows.Forms.RadioButton
    Friend WithEvents gbRating As System.Windows.Forms.GroupBox
    Friend WithEvents tnvResults As DataImage.ThumbnailViewer
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents hpMain As System.Windows.Forms.HelpProvider
    Friend WithEvents mnuLBEAttach As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPF_DetailsUpdate As System.Windows.Forms.MenuItem
    Friend WithEvents rbSBJ_IsATypeOf As System.Windows.Forms.RadioButton
    Friend WithEvents txtRating As System.Windows.Forms.TextBox
    Friend WithEvents dtSubjects As DataTree.DataTree
    Friend WithEvents btnIncludeSubject As System.Windows.Forms.Button
    Friend WithEvents rbSBJ_IsA As System.Windows.Forms.RadioButton
    Friend WithEvents lblNumImages As System.Windows.Forms.Label
    Friend WithEvents btnIncludeCD As System.Windows.Forms.Button
    Friend WithEvents gbCustomData As System.Windows.Forms.GroupBox
    Friend WithEvents psdMain As System.Windows.Forms.PageSetupDialog
    Friend WithEvents tpLocations As System.Windows.Forms.TabPage
    Friend WithEvents lblDCSelected As System.Windows.Forms.Label
    Friend WithEvents tcMain As System.Windows.Forms.TabControl
    Friend WithEvents dtLocations As DataTree.DataTree
    Friend WithEvents txtDateTo As System.Windows.Forms.TextBox
    Friend WithEvents txtDateFrom As System.Windows.Forms.TextBox
    Friend WithEvents rbRatingE As System.Windows.Forms.RadioButton
    Friend WithEvents ppdPreview As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents btnPFNew As System.Windows.Forms.Button
    Friend WithEvents mnuCopy As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSelectAsDest As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRClick_1 As System.Windows.Forms.ContextMenu
    Friend WithEvents dcSSTo As DataCombo.DataCombo
    Friend WithEvents dcSSFrom As DataCombo.DataCombo
    Friend WithEvents dcfStopsB As DataCombo.DataCombo
    Friend WithEvents dcfStopsA As DataCombo.DataCombo
    Friend WithEvents btnAbortSearch As System.Windows.Forms.Button
    Friend WithEvents txtFLengthTo As System.Windows.Forms.TextBox
    Friend WithEvents txtFLengthFrom As System.Windows.Forms.TextBox
    Friend WithEvents btnIncludeFLength As System.Windows.Forms.Button
    Friend WithEvents rbFLengthE As System.Windows.Forms.RadioButton
    Friend WithEvents rbFLengthSE As System.Windows.Forms.RadioButton
    Friend WithEvents rbFLengthLE As System.Windows.Forms.RadioButton
    Friend WithEvents rbFLengthBetween As System.Windows.Forms.RadioButton
    Friend WithEvents mnuRemove As System.Windows.Forms.MenuItem
    Friend WithEvents gbFLength As System.Windows.Forms.GroupBox
    Friend WithEvents btnIncludeStrobe As System.Windows.Forms.Button
    Friend WithEvents dgStrobes As DataGrid.DataGrid
    Friend WithEvents gbStrobes As System.Windows.Forms.GroupBox
    Friend WithEvents rbSSFE As System.Windows.Forms.RadioButton
    Friend WithEvents rbSSSE As System.Windows.Forms.RadioButton
    Friend WithEvents btnIncludeSS As System.Windows.Forms.Button
    Friend WithEvents rbSSE As System.Windows.Forms.RadioButton
    Friend WithEvents rbSSBetween As System.Windows.Forms.RadioButton
    Friend WithEvents rbfStopBetween As System.Windows.Forms.RadioButton
    Friend WithEvents rbfStopE As System.Windows.Forms.RadioButton
    Friend WithEvents rbfStopWE As System.Windows.Forms.RadioButton
    Friend WithEvents rbfStopNE As System.Windows.Forms.RadioButton
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents btnIncludefStop As System.Windows.Forms.Button
    Friend WithEvents gbfStop As System.Windows.Forms.GroupBox
    Friend WithEvents btnPFDelete As System.Windows.Forms.Button
    Friend WithEvents lblOnShow As System.Windows.Forms.Label
    Friend WithEvents btnPFSave As System.Windows.Forms.Button
    Friend WithEvents btnPFSaveAs As System.Windows.Forms.Button
    Friend WithEvents btnPFShow As System.Windows.Forms.Button
    Friend WithEvents gbCreator As System.Windows.Forms.GroupBox
    Friend WithEvents dgPortfolios As DataGrid.DataGrid
    Friend WithEvents btnIncludeFilm As System.Windows.Forms.Button
    Friend WithEvents dgFilm As DataGrid.DataGrid
    Friend WithEvents dgCreators As DataGrid.DataGrid
    Friend WithEvents gbFilm As System.Windows.Forms.GroupBox
    Friend WithEvents btnIncludeLens As System.Windows.Forms.Button
    Friend WithEvents dgLens As DataGrid.DataGrid
    Friend WithEvents btnIncludeCreator As System.Windows.Forms.Button
    Friend WithEvents gbLens As System.Windows.Forms.GroupBox
    Friend WithEvents btnIncludeCamera As System.Windows.Forms.Button
    Friend WithEvents dgCameras As DataGrid.DataGrid
    Friend WithEvents gbKeywords As System.Windows.Forms.GroupBox
    Friend WithEvents gbCamera As System.Windows.Forms.GroupBox
    Friend WithEvents tpECriteria As System.Windows.Forms.TabPage
    Friend WithEvents rbLocatedAW As System.Windows.Forms.RadioButton
    Friend WithEvents rbLocatedA As System.Windows.Forms.RadioButton
    Friend WithEvents btnIncludeLocation As System.Windows.Forms.Button
    Friend WithEvents tcDataTrees As System.Windows.Forms.TabControl
    Friend WithEvents rbKeywordsAny As System.Windows.Forms.RadioButton
    Friend WithEvents rbKeywordsAll As System.Windows.Forms.RadioButton

    Private components As System.ComponentModel.IContainer
#End Region

    Private mi_NumTNVImages As Integer
    Private mi_ImagesPrinted As Integer
    Private mi_ImagesPerRow As Integer
    Private mi_ImagesPerCol As Integer
    Private mi_RowPadding As Integer
    Private mi_ColPadding As Integer
    Private Const mci_MinColPadding As Integer = 20
    Private Const mci_MinRowPadding As Integer = 20
    Private Const mci_colIdx_CreatorID As Integer = 0
    Private Const mci_colIdx_Creator As Integer = 1
    Private Const mci_colIdx_Cmr_CmrID As Integer = 0
    Private Const mci_colIdx_Cmr_Dsc As Integer = 1
    Private Const mci_colIdx_F_FilmID As Integer = 0
    Private Const mci_colIdx_F_Dsc As Integer = 1
    Private Const mci_colIdx_Lens_LensID As Integer = 0
    Private Const mci_colIdx_Lens_Dsc As Integer = 1
    Private Const mci_colIdx_PF_PFID As Integer = 0
    Private Const mci_colIdx_PF_Name As Integer = 1
    Private Const mci_colIdx_PF_NumImages As Integer = 2
    Private Const mci_colIdx_PF_Notes As Integer = 3
    Private Const mci_colIdx_SR_ImageNum As Integer = 0
    Private Const mci_colIdx_SR_Title As Integer = 1
    Private Const mci_colIdx_ST_StrobeID As Integer = 0
    Private Const mci_colIdx_ST_Dsc As Integer = 1
    Private Const mci_tpIdx_SearchResults As Integer = 2
    Private ms_SearchSQL As String
    Private me_tpDiskCat As System.Windows.Forms.TabPage
    Private me_tpSubjects As System.Windows.Forms.TabPage
    Private me_tpCameraData As System.Windows.Forms.TabPage
    Private me_PageSettings As System.Drawing.Printing.PageSettings

End Class
