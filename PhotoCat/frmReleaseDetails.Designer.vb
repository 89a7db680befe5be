Partial Class frmReleaseDetails
    Inherits AppFrame.AF_TemplateForm

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Me.me_DAL Is Nothing) Then
                Me.me_DAL.Detach()
                Me.me_DAL = Nothing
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtTitle = New System.Windows.Forms.TextBox
        Me.txtINum = New System.Windows.Forms.TextBox
        Me.dgReleaseDetails = New DataGrid.DataGrid
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnNew = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.txtNotes = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtCopyNum = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(514, 388)
        Me.btnOK.Visible = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(594, 388)
        Me.btnClose.Visible = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(168, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 16)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Title:"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 16)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Image Number:"
        '
        'txtTitle
        '
        Me.txtTitle.Location = New System.Drawing.Point(200, 8)
        Me.txtTitle.MaxLength = 100
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.ReadOnly = True
        Me.txtTitle.Size = New System.Drawing.Size(464, 21)
        Me.txtTitle.TabIndex = 10
        Me.txtTitle.Text = "Title"
        '
        'txtINum
        '
        Me.txtINum.Location = New System.Drawing.Point(88, 8)
        Me.txtINum.MaxLength = 15
        Me.txtINum.Name = "txtINum"
        Me.txtINum.ReadOnly = True
        Me.txtINum.Size = New System.Drawing.Size(80, 21)
        Me.txtINum.TabIndex = 9
        Me.txtINum.Text = "ImageNum"
        '
        'dgReleaseDetails
        '
        Me.dgReleaseDetails.CheckBoxes = False
        Me.dgReleaseDetails.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgReleaseDetails.GridLines = True
        Me.dgReleaseDetails.Headers = True
        Me.dgReleaseDetails.Location = New System.Drawing.Point(8, 32)
        Me.dgReleaseDetails.Name = "dgReleaseDetails"
        Me.dgReleaseDetails.SelectedIndex = -1
        Me.dgReleaseDetails.Size = New System.Drawing.Size(656, 224)
        Me.dgReleaseDetails.TabIndex = 59
        '
        'btnDelete
        '
        Me.btnDelete.CausesValidation = False
        Me.btnDelete.Location = New System.Drawing.Point(184, 388)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(80, 20)
        Me.btnDelete.TabIndex = 68
        Me.btnDelete.TabStop = False
        Me.btnDelete.Text = "Delete Entry"
        '
        'btnNew
        '
        Me.btnNew.CausesValidation = False
        Me.btnNew.Location = New System.Drawing.Point(8, 388)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(80, 20)
        Me.btnNew.TabIndex = 67
        Me.btnNew.TabStop = False
        Me.btnNew.Text = "New Entry"
        '
        'btnSave
        '
        Me.btnSave.CausesValidation = False
        Me.btnSave.Location = New System.Drawing.Point(96, 388)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(80, 20)
        Me.btnSave.TabIndex = 66
        Me.btnSave.TabStop = False
        Me.btnSave.Text = "Save Entry"
        '
        'txtNotes
        '
        Me.txtNotes.Location = New System.Drawing.Point(88, 264)
        Me.txtNotes.MaxLength = 100
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(576, 112)
        Me.txtNotes.TabIndex = 69
        Me.txtNotes.Text = ""
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 264)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 16)
        Me.Label3.TabIndex = 70
        Me.Label3.Text = "Copy Number:"
        '
        'txtCopyNum
        '
        Me.txtCopyNum.Location = New System.Drawing.Point(8, 280)
        Me.txtCopyNum.MaxLength = 15
        Me.txtCopyNum.Name = "txtCopyNum"
        Me.txtCopyNum.ReadOnly = True
        Me.txtCopyNum.Size = New System.Drawing.Size(64, 21)
        Me.txtCopyNum.TabIndex = 71
        Me.txtCopyNum.Text = ""
        '
        'frmReleaseDetails
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(674, 416)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtCopyNum, Me.Label3, Me.txtNotes, Me.btnDelete, Me.btnNew, Me.btnSave, Me.dgReleaseDetails, Me.txtTitle, Me.txtINum, Me.Label2, Me.Label1, Me.btnOK, Me.btnClose})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmReleaseDetails"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Image Release Details"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents txtCopyNum As System.Windows.Forms.TextBox
    Friend WithEvents txtINum As System.Windows.Forms.TextBox
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dgReleaseDetails As DataGrid.DataGrid
End Class
