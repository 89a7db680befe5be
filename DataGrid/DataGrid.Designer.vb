Partial Class DataGrid

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not me_Licence Is Nothing Then
                me_Licence.Dispose()
                me_Licence = Nothing
            End If

            'Dispose of the dropdowns and hope that something else will automatically dispose of the 
            'child controls on the grid.
            Dim I_Col As dgCol
            Dim I_Obj As Object
            Dim smd_Sub As PictureBox
            Dim I_ENum As IDictionaryEnumerator
            I_ENum = Me.me_Cols.GetEnumerator
            Do While I_ENum.MoveNext
                I_Obj = I_ENum.Current
                I_Col = CType(I_Obj.value, dgCol)
                If Not I_Col.DropDown Is Nothing Then
                    RemoveHandler I_Col.DropDown.SelectedIndexChanged, AddressOf DD_SelectedIndexChanged
                    RemoveHandler I_Col.DropDown.DropDown, AddressOf DD_DropDown
                    I_Col.DropDown = Nothing
                End If
            Loop
            For Each smd_Sub In Me.me_DDControls
                RemoveHandler smd_Sub.Click, AddressOf DDArrow_Click
            Next
            smd_Sub = Nothing
            Me.me_DDControls.Clear()
            Me.me_DDControls = Nothing
            I_Col = Nothing
            I_Obj = Nothing

            Me.me_Cols.Clear()
            Me.me_Cols = Nothing
            Me.me_Items.Clear()
            Me.me_Items = Nothing
            Me.me_DFCols.Clear()
            Me.me_DFCols = Nothing
            Me.me_ColDIs.Clear()
            Me.me_ColDIs = Nothing
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            Me.me_DropDown = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pbDD As System.Windows.Forms.PictureBox
    Friend WithEvents lvwMain As scListView
    Friend WithEvents txtEdit As System.Windows.Forms.TextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DataGrid))
        Me.pbDD = New System.Windows.Forms.PictureBox()
        Me.lvwMain = New scListView()
        Me.txtEdit = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'pbDD
        '
        Me.pbDD.Image = CType(resources.GetObject("pbDD.Image"), System.Drawing.Image)
        Me.pbDD.Location = New System.Drawing.Point(16, 232)
        Me.pbDD.Name = "pbDD"
        Me.pbDD.Size = New System.Drawing.Size(16, 16)
        Me.pbDD.TabIndex = 4
        Me.pbDD.TabStop = False
        Me.pbDD.Visible = False
        '
        'lvwMain
        '
        Me.lvwMain.Location = New System.Drawing.Point(0, 0)
        Me.lvwMain.Name = "lvwMain"
        Me.lvwMain.Size = New System.Drawing.Size(352, 152)
        Me.lvwMain.View = System.Windows.Forms.View.Details
        Me.lvwMain.FullRowSelect = True
        Me.lvwMain.TabIndex = 0
        '
        'txtEdit
        '
        Me.txtEdit.Location = New System.Drawing.Point(15, 83)
        Me.txtEdit.Multiline = True
        Me.txtEdit.Name = "txtEdit"
        Me.txtEdit.Size = New System.Drawing.Size(168, 21)
        Me.txtEdit.TabIndex = 5
        Me.txtEdit.Text = ""
        Me.txtEdit.Visible = False
        '
        'DataGrid
        '
        Me.Controls.Add(Me.txtEdit)
        Me.Controls.Add(Me.lvwMain)
        Me.Controls.Add(Me.pbDD)
        Me.Name = "DataGrid"
        Me.ResumeLayout(False)

    End Sub

End Class
