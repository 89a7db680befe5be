Imports AppFrame

Partial Public Class frmNewTree
    Inherits AF_TemplateForm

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSubTree As System.Windows.Forms.TextBox
    Friend WithEvents txtNode As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.txtSubTree = New System.Windows.Forms.TextBox
        Me.txtNode = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(192, 266)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Visible = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(272, 266)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Visible = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(136, 16)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Name:"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(344, 48)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Enter the name for this data tree. It is best to keep it simple, e.g. the name fo" & _
        "r a tree of locations would simply be 'Locations'"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(8, 96)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(344, 48)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Enter the description to be used for the tabs across the top of this set of data," & _
        " e.g. for a set of locations the description could be called 'Region'"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 144)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(136, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Highest Level Description:"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(8, 184)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(344, 48)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Enter the description to be used for the data items within the set of data, e.g. t" & _
        "his description for the locations is called 'Location'"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 232)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(136, 16)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "Data Description:"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(144, 56)
        Me.txtName.MaxLength = 50
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(192, 21)
        Me.txtName.TabIndex = 0
        Me.txtName.Text = ""
        '
        'txtSubTree
        '
        Me.txtSubTree.Location = New System.Drawing.Point(144, 144)
        Me.txtSubTree.MaxLength = 50
        Me.txtSubTree.Name = "txtSubTree"
        Me.txtSubTree.Size = New System.Drawing.Size(192, 21)
        Me.txtSubTree.TabIndex = 1
        Me.txtSubTree.Text = ""
        '
        'txtNode
        '
        Me.txtNode.Location = New System.Drawing.Point(144, 232)
        Me.txtNode.MaxLength = 50
        Me.txtNode.Name = "txtNode"
        Me.txtNode.Size = New System.Drawing.Size(192, 21)
        Me.txtNode.TabIndex = 2
        Me.txtNode.Text = ""
        '
        'frmNewTree
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(352, 294)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtNode, Me.txtSubTree, Me.txtName, Me.Label6, Me.Label5, Me.Label4, Me.Label3, Me.Label2, Me.btnOK, Me.btnClose, Me.Label1})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmNewTree"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Data Tree Configuration"
        Me.ResumeLayout(False)

    End Sub

End Class
