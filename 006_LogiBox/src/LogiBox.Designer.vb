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

End Class
