Partial Class frmDataList
    Inherits AppFrame.AF_TemplateForm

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

    Friend WithEvents dgData As DataGrid.DataGrid
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmDataList))
            Me.dgData = New DataGrid.DataGrid
            Me.SuspendLayout()
            '
            'btnOK
            '
            Me.btnOK.Location = New System.Drawing.Point(130, 156)
            Me.btnOK.Visible = True
            '
            'btnClose
            '
            Me.btnClose.Location = New System.Drawing.Point(210, 156)
            Me.btnClose.Visible = True
            '
            'dgData
            '
            Me.dgData.CheckBoxes = False
            Me.dgData.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.dgData.GridLines = True
            Me.dgData.Location = New System.Drawing.Point(8, 8)
            Me.dgData.Name = "dgData"
            Me.dgData.SelectedIndex = -1
            Me.dgData.Size = New System.Drawing.Size(272, 144)
            Me.dgData.TabIndex = 3
            '
            'frmDataList
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
            Me.ClientSize = New System.Drawing.Size(290, 184)
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnOK, Me.btnClose, Me.dgData})
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.Name = "frmDataList"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Data List"
            Me.ResumeLayout(False)

        End Sub

#End Region

End Class
