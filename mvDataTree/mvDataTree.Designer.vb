Partial Class mvDataTree
    Inherits PeldeRex.VALTETIAControl

    Private components As System.ComponentModel.IContainer

    Friend WithEvents dtMain As DataTree.DataTree
    Friend WithEvents dgMain As DataGrid.DataGrid
    Friend WithEvents mnuRClick_0 As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuRemove As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRemoveAll As System.Windows.Forms.MenuItem

    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            'Release the license, and make it available to others
            If Not (Me.me_Licence Is Nothing) Then
                Me.me_Licence.Dispose()
                Me.me_Licence = Nothing
            End If
            Me.me_xmlData = Nothing
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If

        'Allow the control to free its resources
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dtMain = New DataTree.DataTree
        Me.dgMain = New DataGrid.DataGrid
        Me.mnuRClick_0 = New System.Windows.Forms.ContextMenu
        Me.mnuRemove = New System.Windows.Forms.MenuItem
        Me.mnuRemoveAll = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'dtMain
        '
        Me.dtMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtMain.IncludeSelectMenu = False
        Me.dtMain.Name = "dtMain"
        Me.dtMain.NodeName = "Node"
        Me.dtMain.SelectOnly = False
        Me.dtMain.Size = New System.Drawing.Size(150, 100)
        Me.dtMain.SubTreeName = "Subtree"
        Me.dtMain.TabIndex = 0
        '
        'dgMain
        '
        Me.dgMain.CheckBoxes = False
        Me.dgMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgMain.GridLines = True
        Me.dgMain.Headers = False
        Me.dgMain.Location = New System.Drawing.Point(0, 100)
        Me.dgMain.Name = "dgMain"
        Me.dgMain.SelectedIndex = -1
        Me.dgMain.Size = New System.Drawing.Size(150, 50)
        Me.dgMain.TabIndex = 1
        '
        'mnuRClick_0
        '
        Me.mnuRClick_0.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuRemove, Me.mnuRemoveAll})
        '
        'mnuRemove
        '
        Me.mnuRemove.Index = 0
        Me.mnuRemove.Text = "Remove"
        '
        'mnuRemoveAll
        '
        Me.mnuRemoveAll.Index = 1
        Me.mnuRemoveAll.Text = "Remove All"
        '
        'mvDataTree
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.dgMain, Me.dtMain})
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "mvDataTree"
        Me.Size = New System.Drawing.Size(150, 130)
        Me.ResumeLayout(False)

    End Sub
End Class
