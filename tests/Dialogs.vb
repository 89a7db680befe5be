' Test helper: answers the next modal dialog as a user would.
Public Module Dialogs

   ' Answers the next dialog as the user would: fills its text boxes (name, text, ...) and
   ' presses the button s_Button (its name, or its caption in a message box).
   Public Sub Answer(ByVal s_Button As String, ByVal ParamArray s_Fields() As String)
      Dim l_Timer As New Timer With {.Interval = 50}
      AddHandler l_Timer.Tick,
         Sub()
            For Each l_Form As Form In Application.OpenForms
               For Each l_Button In l_Form.Controls.OfType(Of Button).Where(Function(b) b.Visible And (b.Name = s_Button Or b.Text.Replace("&", "") = s_Button))
                  l_Timer.Dispose()
                  For i = 0 To s_Fields.Length - 2 Step 2
                     l_Form.Controls(s_Fields(i)).Text = s_Fields(i + 1)
                  Next
                  l_Button.PerformClick()
                  Exit Sub
               Next
            Next
         End Sub
      l_Timer.Start()
   End Sub

End Module
