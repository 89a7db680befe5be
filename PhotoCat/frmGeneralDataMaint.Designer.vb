Partial Class frmGeneralDataMaint

    ' Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents dgGeneralData As DataGrid.DataGrid
    Friend WithEvents btnNew As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.dgGeneralData = New DataGrid.DataGrid
        Me.btnNew = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(106, 266)
        Me.btnOK.Visible = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(186, 266)
        Me.btnClose.Visible = True
        '
        'dgGeneralData
        '
        Me.dgGeneralData.BackColor = System.Drawing.SystemColors.Window
        Me.dgGeneralData.CheckBoxes = False
        Me.dgGeneralData.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgGeneralData.GridLines = True
        Me.dgGeneralData.Headers = True
        Me.dgGeneralData.Location = New System.Drawing.Point(8, 8)
        Me.dgGeneralData.Name = "dgGeneralData"
        Me.dgGeneralData.SelectedIndex = -1
        Me.dgGeneralData.Size = New System.Drawing.Size(248, 248)
        Me.dgGeneralData.TabIndex = 3
        '
        'btnNew
        '
        Me.btnNew.Location = New System.Drawing.Point(8, 266)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(70, 20)
        Me.btnNew.TabIndex = 4
        Me.btnNew.Text = "New"
        '
        'frmGeneralDataMaint
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(266, 294)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnOK, Me.btnClose, Me.btnNew, Me.dgGeneralData})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmGeneralDataMaint"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Manufacturers Maintenance"
        Me.ResumeLayout(False)

    End Sub

End Class
