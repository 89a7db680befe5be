Partial Class DataWords

    Friend WithEvents ToolBarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents imgDW As System.Windows.Forms.ImageList
    Friend WithEvents pnlDW As System.Windows.Forms.Panel
    Friend WithEvents tbrDW As System.Windows.Forms.ToolBar
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents btnIndex As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnStop As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnIndexWords As System.Windows.Forms.ToolBarButton
    Friend WithEvents rtbDW As System.Windows.Forms.RichTextBox

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not me_Licence Is Nothing Then
                me_Licence.Dispose()
                me_Licence = Nothing
            End If

            If Not components Is Nothing Then
                'Clear dictionaries and indexedWords collection
                If Not me_StopWords Is Nothing Then
                    me_StopWords.Clear()
                    me_StopWords = Nothing
                End If

                If Not me_StopWordsToIndex Is Nothing Then
                    me_StopWordsToIndex.Clear()
                    me_StopWordsToIndex = Nothing
                End If

                If Not me_WordsToStop Is Nothing Then
                    me_WordsToStop.Clear()
                    me_WordsToStop = Nothing
                End If

                If Not me_AllWords Is Nothing Then
                    me_AllWords.Clear()
                    me_AllWords = Nothing
                End If

                If Not me_OriginalIndexedWords Is Nothing Then
                    me_OriginalIndexedWords.Clear()
                    me_OriginalIndexedWords = Nothing
                End If

                If Not me_DAL Is Nothing Then
                    me_DAL.Detach()
                    me_DAL = Nothing
                End If

                components.Dispose()
            End If

        End If

        MyBase.Dispose(disposing)
    End Sub

#Region "Windows Form Designer generated code"

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DataWords))
        Me.imgDW = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlDW = New System.Windows.Forms.Panel()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.rtbDW = New System.Windows.Forms.RichTextBox()
        Me.tbrDW = New System.Windows.Forms.ToolBar()
        Me.btnIndex = New System.Windows.Forms.ToolBarButton()
        Me.btnStop = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarButton1 = New System.Windows.Forms.ToolBarButton()
        Me.btnIndexWords = New System.Windows.Forms.ToolBarButton()
        Me.pnlDW.SuspendLayout()
        Me.SuspendLayout()
        '
        'imgDW
        '
        Me.imgDW.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.imgDW.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgDW.ImageStream = CType(resources.GetObject("imgDW.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgDW.TransparentColor = System.Drawing.Color.Transparent
        '
        'pnlDW
        '
        Me.pnlDW.BackColor = System.Drawing.SystemColors.Control
        Me.pnlDW.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlDW.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblCaption, Me.rtbDW, Me.tbrDW})
        Me.pnlDW.Name = "pnlDW"
        Me.pnlDW.Size = New System.Drawing.Size(154, 181)
        Me.pnlDW.TabIndex = 2
        '
        'lblCaption
        '
        Me.lblCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.Location = New System.Drawing.Point(80, 2)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(64, 20)
        Me.lblCaption.TabIndex = 3
        Me.lblCaption.Text = "Caption"
        Me.lblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rtbDW
        '
        Me.rtbDW.BackColor = System.Drawing.SystemColors.Window
        Me.rtbDW.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbDW.Location = New System.Drawing.Point(0, 27)
        Me.rtbDW.Name = "rtbDW"
        Me.rtbDW.Size = New System.Drawing.Size(150, 150)
        Me.rtbDW.TabIndex = 2
        Me.rtbDW.Text = ""
        '
        'tbrDW
        '
        Me.tbrDW.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnIndex, Me.btnStop, Me.ToolBarButton1, Me.btnIndexWords})
        Me.tbrDW.DropDownArrows = True
        Me.tbrDW.ImageList = Me.imgDW
        Me.tbrDW.Name = "tbrDW"
        Me.tbrDW.ShowToolTips = True
        Me.tbrDW.Size = New System.Drawing.Size(150, 25)
        Me.tbrDW.TabIndex = 1
        '
        'btnIndex
        '
        Me.btnIndex.ImageIndex = 0
        Me.btnIndex.ToolTipText = "Index Word"
        '
        'btnStop
        '
        Me.btnStop.ImageIndex = 2
        Me.btnStop.ToolTipText = "Stop Word"
        '
        'ToolBarButton1
        '
        Me.ToolBarButton1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'btnIndexWords
        '
        Me.btnIndexWords.ImageIndex = 1
        Me.btnIndexWords.ToolTipText = "Index Words"
        '
        'DataWords
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.pnlDW})
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "DataWords"
        Me.Size = New System.Drawing.Size(154, 181)
        Me.pnlDW.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
