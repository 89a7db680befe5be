Partial Class frmCoOrdinates
    Inherits AppFrame.AF_TemplateForm

    Friend WithEvents dtCoOrdinates As DataTree.DataTree

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            If Not (me_DAL Is Nothing) Then
                me_DAL.Detach()
                me_DAL = Nothing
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
        Me.dtCoOrdinates = New DataTree.DataTree
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(186, 228)
        Me.btnClose.Visible = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(106, 228)
        Me.btnOK.Visible = True
        '
        'dtCoOrdinates
        '
        Me.dtCoOrdinates.DataName = Nothing
        Me.dtCoOrdinates.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtCoOrdinates.IncludeEditMenu = True
        Me.dtCoOrdinates.IncludeSelectMenu = True
        Me.dtCoOrdinates.Location = New System.Drawing.Point(8, 8)
        Me.dtCoOrdinates.Name = "dtCoOrdinates"
        Me.dtCoOrdinates.NodeName = "Node"
        Me.dtCoOrdinates.SelectOnly = False
        Me.dtCoOrdinates.Size = New System.Drawing.Size(248, 216)
        Me.dtCoOrdinates.SubTreeName = "Subtree"
        Me.dtCoOrdinates.TabIndex = 3
        '
        'frmCoOrdinates
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(266, 256)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnOK, Me.btnClose, Me.dtCoOrdinates})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmCoOrdinates"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Global Co-ordinates"
        Me.ResumeLayout(False)

    End Sub

End Class
