Partial Class LogiBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If (disposing) Then
            If Not (Me.me_Licence Is Nothing) Then
                Me.me_Licence.Dispose()
                Me.me_Licence = Nothing
            End If
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub 'Dispose

    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents btnCheckSyntax As System.Windows.Forms.Button
    Friend WithEvents btnParenthesis As System.Windows.Forms.Button
    Friend WithEvents rtbMain As System.Windows.Forms.RichTextBox
    Friend WithEvents btnDeleteExpr As System.Windows.Forms.Button
    Friend WithEvents btnOR As System.Windows.Forms.Button
    Friend WithEvents btnAND As System.Windows.Forms.Button
    Friend WithEvents btnBraces As System.Windows.Forms.Button
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.pnlMain = New System.Windows.Forms.Panel
        Me.rtbMain = New System.Windows.Forms.RichTextBox
        Me.btnAND = New System.Windows.Forms.Button
        Me.btnOR = New System.Windows.Forms.Button
        Me.btnParenthesis = New System.Windows.Forms.Button
        Me.btnBraces = New System.Windows.Forms.Button
        Me.btnCheckSyntax = New System.Windows.Forms.Button
        Me.btnDeleteExpr = New System.Windows.Forms.Button
        Me.lblMessage = New System.Windows.Forms.Label
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlMain
        '
        Me.pnlMain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlMain.Controls.AddRange(New System.Windows.Forms.Control() {Me.rtbMain, Me.btnAND, Me.btnOR, Me.btnParenthesis, Me.btnBraces, Me.btnCheckSyntax, Me.btnDeleteExpr, Me.lblMessage})
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(250, 150)
        Me.pnlMain.TabIndex = 0
        '
        'rtbMain
        '
        Me.rtbMain.HideSelection = False
        Me.rtbMain.Name = "rtbMain"
        Me.rtbMain.Size = New System.Drawing.Size(246, 122)
        Me.rtbMain.TabIndex = 0
        Me.rtbMain.Text = ""
        Me.rtbMain.WordWrap = False
        '
        'btnAND
        '
        Me.btnAND.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAND.Location = New System.Drawing.Point(2, 123)
        Me.btnAND.Name = "btnAND"
        Me.btnAND.Size = New System.Drawing.Size(36, 21)
        Me.btnAND.TabIndex = 1
        Me.btnAND.Text = "AND"
        '
        'btnOR
        '
        Me.btnOR.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOR.Location = New System.Drawing.Point(40, 123)
        Me.btnOR.Name = "btnOR"
        Me.btnOR.Size = New System.Drawing.Size(30, 21)
        Me.btnOR.TabIndex = 2
        Me.btnOR.Text = "OR"
        '
        'btnParenthesis
        '
        Me.btnParenthesis.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnParenthesis.Location = New System.Drawing.Point(72, 123)
        Me.btnParenthesis.Name = "btnParenthesis"
        Me.btnParenthesis.Size = New System.Drawing.Size(28, 21)
        Me.btnParenthesis.TabIndex = 3
        Me.btnParenthesis.Text = "( )"
        '
        'btnBraces
        '
        Me.btnBraces.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnBraces.Location = New System.Drawing.Point(102, 123)
        Me.btnBraces.Name = "btnBraces"
        Me.btnBraces.Size = New System.Drawing.Size(36, 21)
        Me.btnBraces.TabIndex = 4
        Me.btnBraces.Text = "Strip"
        '
        'btnCheckSyntax
        '
        Me.btnCheckSyntax.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCheckSyntax.Location = New System.Drawing.Point(140, 123)
        Me.btnCheckSyntax.Name = "btnCheckSyntax"
        Me.btnCheckSyntax.Size = New System.Drawing.Size(40, 21)
        Me.btnCheckSyntax.TabIndex = 5
        Me.btnCheckSyntax.Text = "Check"
        '
        'btnDeleteExpr
        '
        Me.btnDeleteExpr.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteExpr.Location = New System.Drawing.Point(182, 123)
        Me.btnDeleteExpr.Name = "btnDeleteExpr"
        Me.btnDeleteExpr.Size = New System.Drawing.Size(44, 21)
        Me.btnDeleteExpr.TabIndex = 6
        Me.btnDeleteExpr.Text = "Delete"
        '
        'lblMessage
        '
        Me.lblMessage.ForeColor = System.Drawing.Color.Red
        Me.lblMessage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMessage.Location = New System.Drawing.Point(230, 127)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(12, 16)
        Me.lblMessage.TabIndex = 7
        '
        'LogiBox
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.pnlMain})
        Me.Name = "LogiBox"
        Me.Size = New System.Drawing.Size(250, 150)
        Me.pnlMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
