Partial Class DataTree
    Inherits PeldeRex.VALTETIAControl

    Private components As System.ComponentModel.IContainer

    Friend WithEvents tcMain As System.Windows.Forms.TabControl
    Friend WithEvents mnuTab As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuTabAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTabRename As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTabDelete As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNode As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuNodeSelect As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNodeEditData As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNodeAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNodeRename As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNodeDelete As System.Windows.Forms.MenuItem

    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            'Release the license, and make it available to others
            If Not (Me.me_Licence Is Nothing) Then
                Me.me_Licence.Dispose()
                Me.me_Licence = Nothing
            End If
            Me.me_Nodes = Nothing
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If

        'Allow the control to free its resources
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tcMain = New System.Windows.Forms.TabControl
        Me.mnuTab = New System.Windows.Forms.ContextMenu
        Me.mnuTabAdd = New System.Windows.Forms.MenuItem
        Me.mnuTabRename = New System.Windows.Forms.MenuItem
        Me.mnuTabDelete = New System.Windows.Forms.MenuItem
        Me.mnuNode = New System.Windows.Forms.ContextMenu
        Me.mnuNodeSelect = New System.Windows.Forms.MenuItem
        Me.mnuNodeEditData = New System.Windows.Forms.MenuItem
        Me.mnuNodeAdd = New System.Windows.Forms.MenuItem
        Me.mnuNodeRename = New System.Windows.Forms.MenuItem
        Me.mnuNodeDelete = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'tcMain
        '
        Me.tcMain.ContextMenu = Me.mnuTab
        Me.tcMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcMain.Name = "tcMain"
        Me.tcMain.TabIndex = 0
        '
        'mnuTab
        '
        Me.mnuTab.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuTabAdd, Me.mnuTabRename, Me.mnuTabDelete})
        '
        'mnuTabAdd
        '
        Me.mnuTabAdd.Index = 0
        Me.mnuTabAdd.Text = "Add..."
        '
        'mnuTabRename
        '
        Me.mnuTabRename.Index = 1
        Me.mnuTabRename.Text = "Rename..."
        '
        'mnuTabDelete
        '
        Me.mnuTabDelete.Index = 2
        Me.mnuTabDelete.Text = "Delete"
        '
        'mnuNode
        '
        Me.mnuNode.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuNodeSelect, Me.mnuNodeEditData, Me.mnuNodeAdd, Me.mnuNodeRename, Me.mnuNodeDelete})
        '
        'mnuNodeSelect
        '
        Me.mnuNodeSelect.Index = 0
        Me.mnuNodeSelect.Text = "Select"
        '
        'mnuNodeEditData
        '
        Me.mnuNodeEditData.Index = 1
        Me.mnuNodeEditData.Text = "Edit Data..."
        '
        'mnuNodeAdd
        '
        Me.mnuNodeAdd.Index = 2
        Me.mnuNodeAdd.Text = "Add..."
        '
        'mnuNodeRename
        '
        Me.mnuNodeRename.Index = 3
        Me.mnuNodeRename.Text = "Rename..."
        '
        'mnuNodeDelete
        '
        Me.mnuNodeDelete.Index = 4
        Me.mnuNodeDelete.Text = "Delete"
        '
        'DataTree
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.tcMain})
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "DataTree"
        Me.Size = New System.Drawing.Size(150, 150)
        Me.ResumeLayout(False)

    End Sub
End Class
