' Test helpers: what a user does to the windows: answers the next modal dialog, presses a
' toolbar button.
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

   ' Presses the button of l_Bar whose tooltip is s_ToolTip, as a click on it does.
   Public Sub PressTool(ByVal l_Bar As ToolBar, ByVal s_ToolTip As String)
      Dim l_Button = l_Bar.Buttons.Cast(Of ToolBarButton).First(Function(b) b.ToolTipText = s_ToolTip)
      GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l_Bar, {New ToolBarButtonClickEventArgs(l_Button)})
      Application.DoEvents()
   End Sub

End Module
