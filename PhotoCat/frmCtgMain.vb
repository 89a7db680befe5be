Partial Public Class frmCtgMain
    Inherits AppFrame.AF_TemplateForm
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Friend makes these controls reachable from any code in the same assembly, not only this
    ''' form. WithEvents lets methods bind to their events with a Handles clause.
    ''' </summary>
    Friend WithEvents pbNewImage2 As System.Windows.Forms.PictureBox
    Friend WithEvents pbNewImage1 As System.Windows.Forms.PictureBox
    Friend WithEvents btnExport As System.Windows.Forms.Button
    ''' <summary>
    ''' The MenuItem and ContextMenu fields use the older Windows Forms menu classes; declaring them
    ''' only types the fields, and a ContextMenu appears only after it is assigned to a control's
    ''' ContextMenu property or shown through its Show method.
    ''' </summary>
    Friend WithEvents mnu_MVCD_Delete As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_MVCD_ChangeName As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_MVCD_Add As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRBClick_0 As System.Windows.Forms.ContextMenu
    ''' <summary>
    ''' A TabPage is displayed only once it sits in a TabControl's TabPages collection; no
    ''' TabControl field is declared in this file, so that placement is not visible from these
    ''' declarations.
    ''' </summary>
    Friend WithEvents tpSubjects As System.Windows.Forms.TabPage
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents btnCustomData_New As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnCustomData_Remove As System.Windows.Forms.Button
    Friend WithEvents btnCustomData_Change As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tpCustomData As System.Windows.Forms.TabPage
    Friend WithEvents Label3 As System.Windows.Forms.Label
    ''' <summary>
    ''' ShowDialog returns a DialogResult, and callers should check it is OK before reading
    ''' FileName, because a cancelled dialog leaves no chosen file.
    ''' </summary>
    Friend WithEvents ofdMain As System.Windows.Forms.OpenFileDialog
    ''' <summary>
    ''' The dc fields are DataCombo.DataCombo controls from a separate library, so their events and
    ''' behaviour are defined there rather than by Windows Forms.
    ''' </summary>
    Friend WithEvents dcFilm As DataCombo.DataCombo
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnReleaseDetails As System.Windows.Forms.Button
    ''' <summary>
    ''' TextBox.Text is always a string, so any code that treats size, width, height or resolution
    ''' as numbers must parse it and deal with blank or non-numeric input.
    ''' </summary>
    Friend WithEvents txtSize As System.Windows.Forms.TextBox
    Friend WithEvents dcCameras As DataCombo.DataCombo

    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnAutoLoad As System.Windows.Forms.Button
    Friend WithEvents btnMaintCameras As System.Windows.Forms.Button
    Friend WithEvents btnMaintCreator As System.Windows.Forms.Button
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents btnMaintFilm As System.Windows.Forms.Button
    Friend WithEvents btnMaintfStop As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents btnMaintLenses As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents btnMaintSSpeed As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents btnMaintStrobe As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnFindImage As System.Windows.Forms.Button
    Friend WithEvents btnPrevious As System.Windows.Forms.Button
    Friend WithEvents chkDIE As System.Windows.Forms.CheckBox
    Friend WithEvents chkTIE As System.Windows.Forms.CheckBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents dcCreators As DataCombo.DataCombo
    Friend WithEvents dcfStop As DataCombo.DataCombo
    Friend WithEvents dcLens As DataCombo.DataCombo
    Friend WithEvents txtWidth As System.Windows.Forms.TextBox
    Friend WithEvents txtHeight As System.Windows.Forms.TextBox
    Friend WithEvents dcSSpeed As DataCombo.DataCombo
    Friend WithEvents txtXRes As System.Windows.Forms.TextBox
    Friend WithEvents dcStrobes As DataCombo.DataCombo
    Friend WithEvents txtYRes As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Disabling a GroupBox also disables every control placed inside it, so toggling this box
    ''' affects all of its children at once.
    ''' </summary>
    Friend WithEvents gbSourceImage As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' The DataImage, DataTree and DataWords controls come from their own libraries, so how they
    ''' load, bind and report changes is set by those types rather than by this form.
    ''' </summary>
    Friend WithEvents diThumbnail As DataImage.DataImage
    Friend WithEvents gbPortfolio As System.Windows.Forms.GroupBox
    Friend WithEvents dtLocations As DataTree.DataTree
    Friend WithEvents btnSetWP As System.Windows.Forms.Button
    Friend WithEvents lblFilmInfo As System.Windows.Forms.Label
    Friend WithEvents dwKeywords As DataWords.DataWords
    Friend WithEvents lblFLength As System.Windows.Forms.Label
    Friend WithEvents btnMaintASA As System.Windows.Forms.Button
    Friend WithEvents tpCameraDetails As System.Windows.Forms.TabPage
    Friend WithEvents tpLocations As System.Windows.Forms.TabPage
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents txtDate As System.Windows.Forms.TextBox
    Friend WithEvents txtFLength As System.Windows.Forms.TextBox
    Friend WithEvents txtFComp As System.Windows.Forms.TextBox
    Friend WithEvents txtIPath As System.Windows.Forms.TextBox
    Friend WithEvents txtIVolume As System.Windows.Forms.TextBox
    Friend WithEvents txtRating As System.Windows.Forms.TextBox
    Friend WithEvents txtEComp As System.Windows.Forms.TextBox
    Friend WithEvents txtTime As System.Windows.Forms.TextBox
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents dcFSync As DataCombo.DataCombo
    Friend WithEvents btnMaintFSync As System.Windows.Forms.Button
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents dcPMode As DataCombo.DataCombo
    Friend WithEvents btnMaintPMode As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents dcMeterSettings As DataCombo.DataCombo
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents btnMaintMeterSettings As System.Windows.Forms.Button
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    ''' <summary>
    ''' ErrorProvider.SetError attaches a message and a blinking icon to one control, and that icon
    ''' stays until the error for the same control is set again or cleared.
    ''' </summary>
    Friend WithEvents epMain As System.Windows.Forms.ErrorProvider
    Friend WithEvents btnSelectData As System.Windows.Forms.Button
    ''' <summary>
    ''' HelpProvider adds help properties to other controls on the form, such as HelpString and
    ''' HelpKeyword, which are used when the user presses F1 while that control has focus.
    ''' </summary>
    Friend WithEvents hpMain As System.Windows.Forms.HelpProvider
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents btnAddToPF0 As System.Windows.Forms.Button
    Friend WithEvents btnLogBook As System.Windows.Forms.Button

    ''' <summary>
    ''' IContainer tracks the components added to it and disposes each of them when the container
    ''' itself is disposed.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
#End Region

#Region " Constants"

    ''' <summary>
    ''' Being a Private Const inside a Partial class, this value is usable from every part of
    ''' frmCtgMain but from nowhere outside it.
    ''' </summary>
    Private Const mcs_NewImage As String = "New Image"

    ''' <summary>
    ''' These are zero-based column positions in the subject data, with ID and text alternating, so
    ''' the two pairs fill columns 0 to 3. Each ID sits directly before its text, so any change to
    ''' the column layout must move all four values together.
    ''' </summary>
    Private Const mci_colIdx_SBJ_ID1 As Integer = 0
    Private Const mci_colIdx_SBJ_Text1 As Integer = 1
    Private Const mci_colIdx_SBJ_ID2 As Integer = 2
    Private Const mci_colIdx_SBJ_Text2 As Integer = 3

#End Region

#Region " Internal Variables "

    ''' <summary>
    ''' The portfolio list is held between uses. The flag above marks when this document has to be
    ''' rebuilt rather than reused.
    ''' </summary>
    Private me_PortfolioList As Xml.XmlDocument
    ''' <summary>
    ''' If the form held here is shown modelessly and then closed, Windows Forms disposes it, so the
    ''' reference must be checked or replaced before it is shown again.
    ''' </summary>
    Private me_CameraData As frmCameraData                                  'Camera data entry (flexi-form)
    ''' <summary>
    ''' As a String field it starts as Nothing until code assigns it, so any reader has to allow for
    ''' that case before using the path.
    ''' </summary>
    Private ms_ImagePath_Hold As String                                     'Used when branching forms, holds the value of the image path

    ''' <summary>
    ''' Like the portfolio document, this is a form-level field, so it survives between event
    ''' handlers and stays Nothing until some code creates or loads an XmlDocument into it.
    ''' </summary>
    Private me_xmlLBE As Xml.XmlDocument 'Xml Log Book Entry
#End Region

End Class
