Public Class DirSelectorTests

   ' Presses the OK button of the folder dialog once it is open; after about ten seconds without
   ' one it gives up by cancelling the open dialog, so the test cannot hang.
   Private Sub p_AcceptDialog(ByVal l_Timer As Timer)
      Dim i_Ticks As Integer = 0
      AddHandler l_Timer.Tick,
         Sub()
            i_Ticks += 1
            For Each l_Form As Form In Application.OpenForms
               If l_Form.Modal Then
                  For Each l_Button In l_Form.Controls.OfType(Of Button)()
                     If l_Button.DialogResult = DialogResult.OK Or l_Button.Text = "OK" Then
                        l_Timer.Stop()
                        l_Button.PerformClick()
                        Exit Sub
                     End If
                  Next
                  If i_Ticks > 50 Then l_Form.DialogResult = DialogResult.Cancel
               End If
            Next
         End Sub
      l_Timer.Interval = 200
      l_Timer.Start()
   End Sub

   <Fact>
   Public Sub ShowDSReturnsTheInitialFolderWhenTheDialogIsAccepted()
      Licences.Grant(GetType(PeldeRex.DirSelector.DirSelector))
      Dim s_Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "PhotoCat DirSelector")
      IO.Directory.CreateDirectory(s_Folder)
      Using l_Form As New Form, l_Timer As New Timer
         Dim l_Selector As New PeldeRex.DirSelector.DirSelector
         l_Form.Controls.Add(l_Selector)
         l_Form.Show()
         p_AcceptDialog(l_Timer)
         l_Selector.ShowDS(s_Folder, l_Form.Handle)
         Assert.Equal(s_Folder, l_Selector.Path)
      End Using
   End Sub

End Class
