Partial Class PhotoCat

    '*******************
    ' The Dispose() method is called by the .NET Framework during the clean
    ' up of the application.
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then

            ' Release the ConquestLicenseProvider.ConquestLicence object
            ' associated with the component.
            If Not me_Licence Is Nothing Then
                ' Release the license.
                me_Licence.Dispose()
                me_Licence = Nothing
            End If

            ' Release the components created by InitializeComponent().
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

        End If
        MyBase.Dispose(disposing)
    End Sub

    '*******************
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents mnuFile_Exit As System.Windows.Forms.MenuItem
    Friend WithEvents sbrMain As System.Windows.Forms.StatusBar
    Friend WithEvents imgMain As System.Windows.Forms.ImageList
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents btnImages As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents btnSearch As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuWindow As System.Windows.Forms.MenuItem
    Friend WithEvents btnLogBooks As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnPTBox As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnPrintPreview As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuHelp_RegDetails As System.Windows.Forms.MenuItem
    Friend WithEvents tmrMessage As System.Windows.Forms.Timer
    Friend WithEvents mnuOptions_Subjects As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptions_CustomData As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPageSetup As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptions_DiskCatalogue As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptions_CameraData As System.Windows.Forms.MenuItem
    Friend WithEvents mnuView_HelpCards As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptions_SHAS As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpContents As System.Windows.Forms.MenuItem
    Friend WithEvents tbrMain As System.Windows.Forms.ToolBar

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PhotoCat))
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuPageSetup = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.mnuFile_Exit = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.mnuView_HelpCards = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuOptions_SHAS = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.mnuOptions_CameraData = New System.Windows.Forms.MenuItem
        Me.mnuOptions_CustomData = New System.Windows.Forms.MenuItem
        Me.mnuOptions_Subjects = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.mnuOptions_DiskCatalogue = New System.Windows.Forms.MenuItem
        Me.mnuWindow = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuHelpContents = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuHelpAbout = New System.Windows.Forms.MenuItem
        Me.mnuHelp_RegDetails = New System.Windows.Forms.MenuItem
        Me.tbrMain = New System.Windows.Forms.ToolBar
        Me.btnImages = New System.Windows.Forms.ToolBarButton
        Me.btnSearch = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton1 = New System.Windows.Forms.ToolBarButton
        Me.btnLogBooks = New System.Windows.Forms.ToolBarButton
        Me.btnPTBox = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton2 = New System.Windows.Forms.ToolBarButton
        Me.btnPrintPreview = New System.Windows.Forms.ToolBarButton
        Me.imgMain = New System.Windows.Forms.ImageList(Me.components)
        Me.sbrMain = New System.Windows.Forms.StatusBar
        Me.tmrMessage = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.MenuItem5, Me.MenuItem3, Me.mnuWindow, Me.MenuItem1})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuPageSetup, Me.MenuItem7, Me.mnuFile_Exit})
        Me.mnuFile.Text = "&File"
        '
        'mnuPageSetup
        '
        Me.mnuPageSetup.Index = 0
        Me.mnuPageSetup.Text = "Page Setup"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 1
        Me.MenuItem7.Text = "-"
        '
        'mnuFile_Exit
        '
        Me.mnuFile_Exit.Index = 2
        Me.mnuFile_Exit.Text = "E&xit"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 1
        Me.MenuItem5.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuView_HelpCards})
        Me.MenuItem5.Text = "View"
        '
        'mnuView_HelpCards
        '
        Me.mnuView_HelpCards.Index = 0
        Me.mnuView_HelpCards.Text = "Help Cards"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 2
        Me.MenuItem3.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem4})
        Me.MenuItem3.Text = "Tools"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 0
        Me.MenuItem4.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOptions_SHAS, Me.MenuItem6, Me.mnuOptions_CameraData, Me.mnuOptions_CustomData, Me.mnuOptions_Subjects, Me.MenuItem8, Me.mnuOptions_DiskCatalogue})
        Me.MenuItem4.Text = "Options"
        '
        'mnuOptions_SHAS
        '
        Me.mnuOptions_SHAS.Checked = True
        Me.mnuOptions_SHAS.Index = 0
        Me.mnuOptions_SHAS.Text = "Show Help At Startup"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 1
        Me.MenuItem6.Text = "-"
        '
        'mnuOptions_CameraData
        '
        Me.mnuOptions_CameraData.Index = 2
        Me.mnuOptions_CameraData.Text = "Show Camera Data"
        '
        'mnuOptions_CustomData
        '
        Me.mnuOptions_CustomData.Index = 3
        Me.mnuOptions_CustomData.Text = "Show Custom Details"
        '
        'mnuOptions_Subjects
        '
        Me.mnuOptions_Subjects.Index = 4
        Me.mnuOptions_Subjects.Text = "Use Image Subjects"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 5
        Me.MenuItem8.Text = "-"
        '
        'mnuOptions_DiskCatalogue
        '
        Me.mnuOptions_DiskCatalogue.Index = 6
        Me.mnuOptions_DiskCatalogue.Text = "Show Disk Catalogue"
        '
        'mnuWindow
        '
        Me.mnuWindow.Index = 3
        Me.mnuWindow.MdiList = True
        Me.mnuWindow.Text = "&Window"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 4
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelpContents, Me.MenuItem2, Me.mnuHelpAbout, Me.mnuHelp_RegDetails})
        Me.MenuItem1.Text = "Help"
        '
        'mnuHelpContents
        '
        Me.mnuHelpContents.Index = 0
        Me.mnuHelpContents.Text = "Contents"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.Text = "-"
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Index = 2
        Me.mnuHelpAbout.Text = "About PhotoCat"
        '
        'mnuHelp_RegDetails
        '
        Me.mnuHelp_RegDetails.Index = 3
        Me.mnuHelp_RegDetails.Text = "Registration Details"
        '
        'tbrMain
        '
        Me.tbrMain.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnImages, Me.btnSearch, Me.ToolBarButton1, Me.btnLogBooks, Me.btnPTBox, Me.ToolBarButton2, Me.btnPrintPreview})
        Me.tbrMain.DropDownArrows = True
        Me.tbrMain.ImageList = Me.imgMain
        Me.tbrMain.Name = "tbrMain"
        Me.tbrMain.ShowToolTips = True
        Me.tbrMain.Size = New System.Drawing.Size(976, 25)
        Me.tbrMain.TabIndex = 1
        '
        'btnImages
        '
        Me.btnImages.ImageIndex = 0
        Me.btnImages.ToolTipText = "Images"
        '
        'btnSearch
        '
        Me.btnSearch.ImageIndex = 1
        Me.btnSearch.ToolTipText = "Search"
        '
        'ToolBarButton1
        '
        Me.ToolBarButton1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'btnLogBooks
        '
        Me.btnLogBooks.ImageIndex = 3
        Me.btnLogBooks.ToolTipText = "Log Books"
        '
        'btnPTBox
        '
        Me.btnPTBox.ImageIndex = 4
        Me.btnPTBox.ToolTipText = "Photographer's Toolbox"
        '
        'ToolBarButton2
        '
        Me.ToolBarButton2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'btnPrintPreview
        '
        Me.btnPrintPreview.Enabled = False
        Me.btnPrintPreview.ImageIndex = 2
        Me.btnPrintPreview.ToolTipText = "Print Preview"
        '
        'imgMain
        '
        Me.imgMain.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.imgMain.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgMain.ImageStream = CType(resources.GetObject("imgMain.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgMain.TransparentColor = System.Drawing.Color.Transparent
        '
        'sbrMain
        '
        Me.sbrMain.Location = New System.Drawing.Point(0, 489)
        Me.sbrMain.Name = "sbrMain"
        Me.sbrMain.Size = New System.Drawing.Size(976, 24)
        Me.sbrMain.TabIndex = 2
        '
        'PhotoCat
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(976, 513)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.sbrMain, Me.tbrMain})
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Menu = Me.mnuMain
        Me.Name = "PhotoCat"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PhotoCat"
        Me.ResumeLayout(False)

    End Sub

End Class
