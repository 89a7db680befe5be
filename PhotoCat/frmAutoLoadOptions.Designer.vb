Partial Class frmAutoLoadOptions

#Region " Windows Form Designer generated code "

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

    Friend WithEvents gbImageNumOptions As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents rbINOAlwaysPrompt As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents rbINOAutoCalc As System.Windows.Forms.RadioButton
    Friend WithEvents rbINOFromName As System.Windows.Forms.RadioButton
    Friend WithEvents chkUFN As System.Windows.Forms.CheckBox
    Friend WithEvents txtDirName As System.Windows.Forms.TextBox
    Friend WithEvents lblSelected As System.Windows.Forms.Label
    Friend WithEvents lblInList As System.Windows.Forms.Label
    Friend WithEvents dsImageDir As PeldeRex.DirSelector.DirSelector
    Friend WithEvents btnDeselectAll As System.Windows.Forms.Button
    Friend WithEvents btnSelectAll As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dgImageFiles As DataGrid.DataGrid

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmAutoLoadOptions))
        Me.gbImageNumOptions = New System.Windows.Forms.GroupBox
        Me.rbINOFromName = New System.Windows.Forms.RadioButton
        Me.rbINOAutoCalc = New System.Windows.Forms.RadioButton
        Me.rbINOAlwaysPrompt = New System.Windows.Forms.RadioButton
        Me.txtDirName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.dsImageDir = New PeldeRex.DirSelector.DirSelector
        Me.dgImageFiles = New DataGrid.DataGrid
        Me.btnSelectAll = New System.Windows.Forms.Button
        Me.btnDeselectAll = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblInList = New System.Windows.Forms.Label
        Me.lblSelected = New System.Windows.Forms.Label
        Me.chkUFN = New System.Windows.Forms.CheckBox
        Me.gbImageNumOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(458, 404)
        Me.btnClose.Visible = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(380, 404)
        Me.btnOK.Visible = True
        '
        'gbImageNumOptions
        '
        Me.gbImageNumOptions.Controls.AddRange(New System.Windows.Forms.Control() {Me.rbINOFromName, Me.rbINOAutoCalc, Me.rbINOAlwaysPrompt})
        Me.gbImageNumOptions.Location = New System.Drawing.Point(304, 296)
        Me.gbImageNumOptions.Name = "gbImageNumOptions"
        Me.gbImageNumOptions.Size = New System.Drawing.Size(224, 96)
        Me.gbImageNumOptions.TabIndex = 3
        Me.gbImageNumOptions.TabStop = False
        Me.gbImageNumOptions.Text = "Image Number Options"
        '
        'rbINOFromName
        '
        Me.rbINOFromName.Location = New System.Drawing.Point(8, 72)
        Me.rbINOFromName.Name = "rbINOFromName"
        Me.rbINOFromName.Size = New System.Drawing.Size(208, 16)
        Me.rbINOFromName.TabIndex = 2
        Me.rbINOFromName.Text = "Determine From Image File Name"
        '
        'rbINOAutoCalc
        '
        Me.rbINOAutoCalc.Checked = True
        Me.rbINOAutoCalc.Location = New System.Drawing.Point(8, 48)
        Me.rbINOAutoCalc.Name = "rbINOAutoCalc"
        Me.rbINOAutoCalc.Size = New System.Drawing.Size(208, 16)
        Me.rbINOAutoCalc.TabIndex = 1
        Me.rbINOAutoCalc.TabStop = True
        Me.rbINOAutoCalc.Text = "Automatically Calculate Next Number"
        '
        'rbINOAlwaysPrompt
        '
        Me.rbINOAlwaysPrompt.Enabled = False
        Me.rbINOAlwaysPrompt.Location = New System.Drawing.Point(8, 24)
        Me.rbINOAlwaysPrompt.Name = "rbINOAlwaysPrompt"
        Me.rbINOAlwaysPrompt.Size = New System.Drawing.Size(192, 16)
        Me.rbINOAlwaysPrompt.TabIndex = 0
        Me.rbINOAlwaysPrompt.Text = "Always Prompt For Number"
        '
        'txtDirName
        '
        Me.txtDirName.Location = New System.Drawing.Point(112, 8)
        Me.txtDirName.Name = "txtDirName"
        Me.txtDirName.Size = New System.Drawing.Size(384, 21)
        Me.txtDirName.TabIndex = 4
        Me.txtDirName.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 16)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Directory To Load"
        '
        'dsImageDir
        '
        Me.dsImageDir.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dsImageDir.InitialFolder = ""
        Me.dsImageDir.Location = New System.Drawing.Point(504, 8)
        Me.dsImageDir.Name = "dsImageDir"
        Me.dsImageDir.Size = New System.Drawing.Size(23, 17)
        Me.dsImageDir.TabIndex = 6
        '
        'dgImageFiles
        '
        Me.dgImageFiles.CheckBoxes = True
        Me.dgImageFiles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgImageFiles.GridLines = True
        Me.dgImageFiles.Headers = True
        Me.dgImageFiles.Location = New System.Drawing.Point(8, 40)
        Me.dgImageFiles.Name = "dgImageFiles"
        Me.dgImageFiles.SelectedIndex = -1
        Me.dgImageFiles.Size = New System.Drawing.Size(521, 248)
        Me.dgImageFiles.TabIndex = 7
        '
        'btnSelectAll
        '
        Me.btnSelectAll.Location = New System.Drawing.Point(8, 296)
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.Size = New System.Drawing.Size(80, 20)
        Me.btnSelectAll.TabIndex = 8
        Me.btnSelectAll.Text = "Select All"
        '
        'btnDeselectAll
        '
        Me.btnDeselectAll.Location = New System.Drawing.Point(96, 296)
        Me.btnDeselectAll.Name = "btnDeselectAll"
        Me.btnDeselectAll.Size = New System.Drawing.Size(80, 20)
        Me.btnDeselectAll.TabIndex = 9
        Me.btnDeselectAll.Text = "De-select All"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 328)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 16)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "In List:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 352)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 16)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Selected:"
        '
        'lblInList
        '
        Me.lblInList.Location = New System.Drawing.Point(64, 328)
        Me.lblInList.Name = "lblInList"
        Me.lblInList.Size = New System.Drawing.Size(96, 16)
        Me.lblInList.TabIndex = 12
        '
        'lblSelected
        '
        Me.lblSelected.Location = New System.Drawing.Point(64, 352)
        Me.lblSelected.Name = "lblSelected"
        Me.lblSelected.Size = New System.Drawing.Size(96, 16)
        Me.lblSelected.TabIndex = 13
        '
        'chkUFN
        '
        Me.chkUFN.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkUFN.Location = New System.Drawing.Point(8, 376)
        Me.chkUFN.Name = "chkUFN"
        Me.chkUFN.Size = New System.Drawing.Size(224, 24)
        Me.chkUFN.TabIndex = 14
        Me.chkUFN.Text = "Use File Name as Title for new images"
        Me.chkUFN.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmAutoLoadOptions
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(538, 432)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnOK, Me.btnClose, Me.chkUFN, Me.lblSelected, Me.lblInList, Me.Label3, Me.Label2, Me.btnDeselectAll, Me.btnSelectAll, Me.dgImageFiles, Me.dsImageDir, Me.Label1, Me.txtDirName, Me.gbImageNumOptions})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAutoLoadOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Auto Load Options"
        Me.gbImageNumOptions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
