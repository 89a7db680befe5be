Partial Class DataImage
    Inherits PeldeRex.VALTETIAControl

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not me_Licence Is Nothing Then
                me_Licence.Dispose()
                me_Licence = Nothing
            End If
            If Not (components Is Nothing) Then
                If Not me_DataStream Is Nothing Then
                    me_DataStream.Close()
                    me_DataStream = Nothing
                End If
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DataImage))
        Me.imgDI = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlDI = New System.Windows.Forms.Panel
        Me.picDI = New System.Windows.Forms.PictureBox
        Me.tbrDI = New System.Windows.Forms.ToolBar
        Me.btnRLeft = New System.Windows.Forms.ToolBarButton
        Me.btnRRight = New System.Windows.Forms.ToolBarButton
        Me.space1 = New System.Windows.Forms.ToolBarButton
        Me.btnMagnify = New System.Windows.Forms.ToolBarButton
        Me.space2 = New System.Windows.Forms.ToolBarButton
        Me.btnRefresh = New System.Windows.Forms.ToolBarButton
        Me.pnlDI.SuspendLayout()
        Me.SuspendLayout()
        '
        'imgDI
        '
        Me.imgDI.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.imgDI.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgDI.ImageStream = CType(resources.GetObject("imgDI.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgDI.TransparentColor = System.Drawing.Color.Transparent
        '
        'pnlDI
        '
        Me.pnlDI.BackColor = System.Drawing.SystemColors.Control
        Me.pnlDI.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlDI.Controls.AddRange(New System.Windows.Forms.Control() {Me.picDI, Me.tbrDI})
        Me.pnlDI.Name = "pnlDI"
        Me.pnlDI.Size = New System.Drawing.Size(154, 181)
        Me.pnlDI.TabIndex = 2
        '
        'picDI
        '
        Me.picDI.BackColor = System.Drawing.Color.Black
        Me.picDI.Location = New System.Drawing.Point(0, 27)
        Me.picDI.Name = "picDI"
        Me.picDI.Size = New System.Drawing.Size(150, 150)
        Me.picDI.TabIndex = 2
        Me.picDI.TabStop = False
        '
        'tbrDI
        '
        Me.tbrDI.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnRLeft, Me.btnRRight, Me.space1, Me.btnMagnify, Me.space2, Me.btnRefresh})
        Me.tbrDI.DropDownArrows = True
        Me.tbrDI.ImageList = Me.imgDI
        Me.tbrDI.Name = "tbrDI"
        Me.tbrDI.ShowToolTips = True
        Me.tbrDI.Size = New System.Drawing.Size(150, 25)
        Me.tbrDI.TabIndex = 1
        '
        'btnRLeft
        '
        Me.btnRLeft.ImageIndex = 1
        Me.btnRLeft.ToolTipText = "Rotate Left"
        '
        'btnRRight
        '
        Me.btnRRight.ImageIndex = 2
        Me.btnRRight.ToolTipText = "Rotate Right"
        '
        'space1
        '
        Me.space1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'btnMagnify
        '
        Me.btnMagnify.ImageIndex = 3
        Me.btnMagnify.ToolTipText = "Magnify"
        '
        'space2
        '
        Me.space2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'btnRefresh
        '
        Me.btnRefresh.ImageIndex = 0
        Me.btnRefresh.ToolTipText = "Refresh"
        '
        'DataImage
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.pnlDI})
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "DataImage"
        Me.Size = New System.Drawing.Size(154, 181)
        Me.pnlDI.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnRRight As System.Windows.Forms.ToolBarButton
    Friend WithEvents space1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnRLeft As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbrDI As System.Windows.Forms.ToolBar
    Friend WithEvents pnlDI As System.Windows.Forms.Panel
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolBarButton
    Friend WithEvents imgDI As System.Windows.Forms.ImageList
    Friend WithEvents picDI As System.Windows.Forms.PictureBox
    Friend WithEvents space2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnMagnify As System.Windows.Forms.ToolBarButton
End Class
