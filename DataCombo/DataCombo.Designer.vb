Partial Class DataCombo
   Inherits PeldeRex.VALTETIAControl

   'UserControl overrides dispose to clean up the component list.
   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
         me_XML = Nothing
         If me_Licence IsNot Nothing Then
            me_Licence.Dispose()
            me_Licence = Nothing
         End If
         If Not (components Is Nothing) Then
            components.Dispose()
         End If
      End If
      MyBase.Dispose(disposing)
   End Sub

   Private components As System.ComponentModel.IContainer

   'NOTE: The following procedure is required by the Windows Form Designer
   'It can be modified using the Windows Form Designer.  
   'Do not modify it using the code editor.
   <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
      Me.cboMain = New scComboBox
      Me.SuspendLayout()
      '
      'cboMain
      '
      Me.cboMain.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cboMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.cboMain.Name = "cboMain"
      Me.cboMain.Size = New System.Drawing.Size(144, 21)
      Me.cboMain.TabIndex = 0
      '
      'DataCombo
      '
      Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cboMain})
      Me.Name = "DataCombo"
      Me.Size = New System.Drawing.Size(144, 24)
      Me.ResumeLayout(False)

   End Sub
   Friend WithEvents cboMain As scComboBox

End Class
