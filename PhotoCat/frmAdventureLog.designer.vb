<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAdventureLog
    Inherits AppFrame.AF_TemplateForm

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

    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    'The_DAL
    Private WithEvents me_DAL As PC_DAL

    Friend WithEvents txtLBETitle As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents mnuShowInMain As System.Windows.Forms.MenuItem
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents dcLogBooks As DataCombo.DataCombo
    Friend WithEvents txtPSName As System.Windows.Forms.TextBox
    Friend WithEvents btnLBNew As System.Windows.Forms.Button
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents gbLBSummary As System.Windows.Forms.GroupBox
    Friend WithEvents btnSaveS As System.Windows.Forms.Button
    Friend WithEvents gbLBDetails As System.Windows.Forms.GroupBox
    Friend WithEvents btnLBDelete As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents dgLBEntries As DataGrid.DataGrid
    Friend WithEvents dtpDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents dtpTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnLBESave As System.Windows.Forms.Button
    Friend WithEvents btnLBENew As System.Windows.Forms.Button
    Friend WithEvents btnLBEDelete As System.Windows.Forms.Button
    Friend WithEvents txtLBENotes As System.Windows.Forms.TextBox
    Friend WithEvents tnvImages As DataImage.ThumbnailViewer
    Friend WithEvents mnuRClick_0 As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuImageRemove As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmAdventureLog))
        Me.dcLogBooks = New DataCombo.DataCombo
        Me.Label2 = New System.Windows.Forms.Label
        Me.gbLBSummary = New System.Windows.Forms.GroupBox
        Me.btnSaveS = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtNotes = New System.Windows.Forms.TextBox
        Me.txtPSName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnLBNew = New System.Windows.Forms.Button
        Me.gbLBDetails = New System.Windows.Forms.GroupBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtLBETitle = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.btnRefresh = New System.Windows.Forms.Button
        Me.btnLBEDelete = New System.Windows.Forms.Button
        Me.tnvImages = New DataImage.ThumbnailViewer
        Me.btnLBENew = New System.Windows.Forms.Button
        Me.btnLBESave = New System.Windows.Forms.Button
        Me.txtLBENotes = New System.Windows.Forms.TextBox
        Me.dtpTime = New System.Windows.Forms.DateTimePicker
        Me.dtpDate = New System.Windows.Forms.DateTimePicker
        Me.dgLBEntries = New DataGrid.DataGrid
        Me.mnuRClick_0 = New System.Windows.Forms.ContextMenu
        Me.mnuShowInMain = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuImageRemove = New System.Windows.Forms.MenuItem
        Me.btnLBDelete = New System.Windows.Forms.Button
        Me.gbLBSummary.SuspendLayout()
        Me.gbLBDetails.SuspendLayout()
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
        'dcLogBooks
        '
        Me.dcLogBooks.DroppedDown = False
        Me.dcLogBooks.Location = New System.Drawing.Point(120, 16)
        Me.dcLogBooks.MaxDropDownItems = 8
        Me.dcLogBooks.Name = "dcLogBooks"
        Me.dcLogBooks.SelectedIndex = -1
        Me.dcLogBooks.Size = New System.Drawing.Size(248, 21)
        Me.dcLogBooks.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 16)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Select Log Book:"
        '
        'gbLBSummary
        '
        Me.gbLBSummary.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnSaveS, Me.Label3, Me.txtNotes, Me.txtPSName, Me.Label1})
        Me.gbLBSummary.Location = New System.Drawing.Point(16, 40)
        Me.gbLBSummary.Name = "gbLBSummary"
        Me.gbLBSummary.Size = New System.Drawing.Size(976, 128)
        Me.gbLBSummary.TabIndex = 7
        Me.gbLBSummary.TabStop = False
        '
        'btnSaveS
        '
        Me.btnSaveS.CausesValidation = False
        Me.btnSaveS.Location = New System.Drawing.Point(8, 104)
        Me.btnSaveS.Name = "btnSaveS"
        Me.btnSaveS.Size = New System.Drawing.Size(88, 20)
        Me.btnSaveS.TabIndex = 57
        Me.btnSaveS.TabStop = False
        Me.btnSaveS.Text = "Save Summary"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(280, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 16)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Notes:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtNotes
        '
        Me.txtNotes.Location = New System.Drawing.Point(336, 16)
        Me.txtNotes.MaxLength = 4000
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNotes.Size = New System.Drawing.Size(632, 104)
        Me.txtNotes.TabIndex = 7
        Me.txtNotes.Text = ""
        '
        'txtPSName
        '
        Me.txtPSName.Location = New System.Drawing.Point(16, 32)
        Me.txtPSName.MaxLength = 150
        Me.txtPSName.Name = "txtPSName"
        Me.txtPSName.Size = New System.Drawing.Size(248, 21)
        Me.txtPSName.TabIndex = 6
        Me.txtPSName.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 16)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Log Book Name:"
        '
        'btnLBNew
        '
        Me.btnLBNew.CausesValidation = False
        Me.btnLBNew.Location = New System.Drawing.Point(400, 16)
        Me.btnLBNew.Name = "btnLBNew"
        Me.btnLBNew.Size = New System.Drawing.Size(57, 20)
        Me.btnLBNew.TabIndex = 56
        Me.btnLBNew.TabStop = False
        Me.btnLBNew.Text = "&New"
        '
        'gbLBDetails
        '
        Me.gbLBDetails.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label5, Me.txtLBETitle, Me.Label4, Me.btnRefresh, Me.btnLBEDelete, Me.tnvImages, Me.btnLBENew, Me.btnLBESave, Me.txtLBENotes, Me.dtpTime, Me.dtpDate, Me.dgLBEntries})
        Me.gbLBDetails.Location = New System.Drawing.Point(16, 168)
        Me.gbLBDetails.Name = "gbLBDetails"
        Me.gbLBDetails.Size = New System.Drawing.Size(976, 424)
        Me.gbLBDetails.TabIndex = 57
        Me.gbLBDetails.TabStop = False
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(128, 352)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(40, 16)
        Me.Label5.TabIndex = 69
        Me.Label5.Text = "Notes:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtLBETitle
        '
        Me.txtLBETitle.Location = New System.Drawing.Point(232, 322)
        Me.txtLBETitle.MaxLength = 100
        Me.txtLBETitle.Name = "txtLBETitle"
        Me.txtLBETitle.Size = New System.Drawing.Size(336, 21)
        Me.txtLBETitle.TabIndex = 68
        Me.txtLBETitle.Text = ""
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(168, 328)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 16)
        Me.Label4.TabIndex = 67
        Me.Label4.Text = "Entry Title:"
        '
        'btnRefresh
        '
        Me.btnRefresh.BackColor = System.Drawing.Color.Salmon
        Me.btnRefresh.CausesValidation = False
        Me.btnRefresh.Location = New System.Drawing.Point(888, 400)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(80, 20)
        Me.btnRefresh.TabIndex = 66
        Me.btnRefresh.TabStop = False
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.Visible = False
        '
        'btnLBEDelete
        '
        Me.btnLBEDelete.CausesValidation = False
        Me.btnLBEDelete.Location = New System.Drawing.Point(8, 400)
        Me.btnLBEDelete.Name = "btnLBEDelete"
        Me.btnLBEDelete.Size = New System.Drawing.Size(80, 20)
        Me.btnLBEDelete.TabIndex = 65
        Me.btnLBEDelete.TabStop = False
        Me.btnLBEDelete.Text = "Delete Entry"
        '
        'tnvImages
        '
        Me.tnvImages.AutoScroll = True
        Me.tnvImages.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tnvImages.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tnvImages.Location = New System.Drawing.Point(576, 16)
        Me.tnvImages.Name = "tnvImages"
        Me.tnvImages.SelectedIndex = -1
        Me.tnvImages.Size = New System.Drawing.Size(392, 376)
        Me.tnvImages.TabIndex = 64
        Me.tnvImages.ThumbnailSize = 100
        '
        'btnLBENew
        '
        Me.btnLBENew.CausesValidation = False
        Me.btnLBENew.Location = New System.Drawing.Point(8, 352)
        Me.btnLBENew.Name = "btnLBENew"
        Me.btnLBENew.Size = New System.Drawing.Size(80, 20)
        Me.btnLBENew.TabIndex = 63
        Me.btnLBENew.TabStop = False
        Me.btnLBENew.Text = "New Entry"
        '
        'btnLBESave
        '
        Me.btnLBESave.CausesValidation = False
        Me.btnLBESave.Location = New System.Drawing.Point(8, 376)
        Me.btnLBESave.Name = "btnLBESave"
        Me.btnLBESave.Size = New System.Drawing.Size(80, 20)
        Me.btnLBESave.TabIndex = 62
        Me.btnLBESave.TabStop = False
        Me.btnLBESave.Text = "Save Entry"
        '
        'txtLBENotes
        '
        Me.txtLBENotes.Location = New System.Drawing.Point(168, 344)
        Me.txtLBENotes.MaxLength = 4000
        Me.txtLBENotes.Multiline = True
        Me.txtLBENotes.Name = "txtLBENotes"
        Me.txtLBENotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLBENotes.Size = New System.Drawing.Size(400, 72)
        Me.txtLBENotes.TabIndex = 61
        Me.txtLBENotes.Text = ""
        '
        'dtpTime
        '
        Me.dtpTime.CustomFormat = "HH:mm"
        Me.dtpTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTime.Location = New System.Drawing.Point(104, 328)
        Me.dtpTime.Name = "dtpTime"
        Me.dtpTime.ShowUpDown = True
        Me.dtpTime.Size = New System.Drawing.Size(56, 21)
        Me.dtpTime.TabIndex = 60
        '
        'dtpDate
        '
        Me.dtpDate.CustomFormat = "dd MMM yyyy"
        Me.dtpDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDate.Location = New System.Drawing.Point(8, 328)
        Me.dtpDate.Name = "dtpDate"
        Me.dtpDate.Size = New System.Drawing.Size(96, 21)
        Me.dtpDate.TabIndex = 59
        '
        'dgLBEntries
        '
        Me.dgLBEntries.CheckBoxes = False
        Me.dgLBEntries.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgLBEntries.GridLines = True
        Me.dgLBEntries.Headers = True
        Me.dgLBEntries.Location = New System.Drawing.Point(8, 16)
        Me.dgLBEntries.Name = "dgLBEntries"
        Me.dgLBEntries.SelectedIndex = -1
        Me.dgLBEntries.Size = New System.Drawing.Size(560, 304)
        Me.dgLBEntries.TabIndex = 58
        '
        'mnuRClick_0
        '
        Me.mnuRClick_0.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuShowInMain, Me.MenuItem2, Me.mnuImageRemove})
        '
        'mnuShowInMain
        '
        Me.mnuShowInMain.Index = 0
        Me.mnuShowInMain.Text = "Show Main Image Data"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.Text = "-"
        '
        'mnuImageRemove
        '
        Me.mnuImageRemove.Index = 2
        Me.mnuImageRemove.Text = "Remove Image"
        '
        'btnLBDelete
        '
        Me.btnLBDelete.CausesValidation = False
        Me.btnLBDelete.Location = New System.Drawing.Point(464, 16)
        Me.btnLBDelete.Name = "btnLBDelete"
        Me.btnLBDelete.Size = New System.Drawing.Size(57, 20)
        Me.btnLBDelete.TabIndex = 58
        Me.btnLBDelete.TabStop = False
        Me.btnLBDelete.Text = "&Delete"
        '
        'frmAdventureLog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(1004, 627)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnLBDelete, Me.gbLBDetails, Me.btnLBNew, Me.gbLBSummary, Me.Label2, Me.dcLogBooks, Me.btnOK, Me.btnClose})
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAdventureLog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Log Books"
        Me.gbLBSummary.ResumeLayout(False)
        Me.gbLBDetails.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
