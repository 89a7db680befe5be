Imports System.Reflection

' The search's expression editor, shown on a form and worked through its buttons and mouse.
Public Class LogiBoxTests

   ''' <summary>
   ''' This is the key and condition of the f-stop expression, split at |. The table before the bar
   ''' is what FROMText collects, and the condition after it is what LogiText uses.
   ''' </summary>
   Private Const mcs_FStop As String = "PC_fStops|(PC_fStops.fSDsc >= 8)"

   ''' <summary>
   ''' The box is shown on a form with two expressions. In Advanced mode btnAND joins them. In Off
   ''' mode no button is pressed, yet the delete tests show an AND between the two.
   ''' </summary>
   Private Function NewBox(ByVal Mode As LogiBox.LogiBox.LB_Modes) As LogiBox.LogiBox
      Licences.Grant(GetType(LogiBox.LogiBox))
      Dim l_Form As New Form
      Dim l_Box As New LogiBox.LogiBox
      l_Box.Mode = Mode
      l_Form.Controls.Add(l_Box)
      l_Form.Show()
      l_Box.AddExpression("Taken at f8 or narrower", "", mcs_FStop)
      If Mode = LogiBox.LogiBox.LB_Modes.LB_MD_Advanced Then Press(l_Box, "btnAND")
      l_Box.AddExpression("Taken with Camera F100", "", "CmrID = 3")
      Return l_Box
   End Function

   Private Function TextBox(ByVal Box As LogiBox.LogiBox) As RichTextBox
      Return CType(Box.Controls.Find("rtbMain", True)(0), RichTextBox)
   End Function

   Private Sub Press(ByVal Box As LogiBox.LogiBox, ByVal Button As String)
      CType(Box.Controls.Find(Button, True)(0), Button).PerformClick()
   End Sub

   ' DX moves the click right of the character's left edge; 0 clicks on the edge itself.
   Private Sub ClickAt(ByVal Text As RichTextBox, ByVal CharIndex As Integer, Optional ByVal DX As Integer = 2)
      ' GetPositionFromCharIndex gives the character's top-left corner; 3 pixels down keeps the
      ' point inside the line.
      Dim l_Pt = Text.GetPositionFromCharIndex(CharIndex)
      Dim l_Args As New MouseEventArgs(MouseButtons.Left, 1, l_Pt.X + DX, l_Pt.Y + 3, 0)
      ' The same arguments go to the protected down and up handlers through reflection, making one
      ' click at a single point.
      For Each l_Name In {"OnMouseDown", "OnMouseUp"}
         GetType(Control).GetMethod(l_Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Text, {l_Args})
      Next
   End Sub

   <Fact>
   Public Sub AndAndBracketGiveTheSearchsWhereAndFrom()
      Dim l_Box = NewBox(LogiBox.LogiBox.LB_Modes.LB_MD_Advanced)
      Try
         ' With the whole text selected, btnParenthesis wraps it in brackets. LogiText puts each
         ' expression's condition in place of its braces.
         TextBox(l_Box).SelectAll()
         Press(l_Box, "btnParenthesis")
         Assert.Equal("({Taken at f8 or narrower} AND {Taken with Camera F100})", TextBox(l_Box).Text)
         Assert.Equal("((PC_fStops.fSDsc >= 8) AND CmrID = 3)", l_Box.LogiText)
         ' Only the f-stop expression names a table, so FROMText holds just PC_fStops.
         Assert.Equal("PC_fStops", l_Box.FROMText)
      Finally
         l_Box.FindForm().Dispose()
      End Try
   End Sub

   <Fact>
   Public Sub DeletingTheClickedExpressionRemovesItFromWhereAndFrom()
      Dim l_Box = NewBox(LogiBox.LogiBox.LB_Modes.Off)
      Dim l_Removed As String = Nothing
      ' The handler keeps the key that ExpressionRemoved reports; the removed f-stop expression,
      ' added first, is reported as 1.
      AddHandler l_Box.ExpressionRemoved, Sub(Key) l_Removed = Key
      Try
         ' A click inside an expression selects all of it, the second click too.
         ClickAt(TextBox(l_Box), 40)
         Assert.Equal("{Taken with Camera F100}", TextBox(l_Box).SelectedText)
         ClickAt(TextBox(l_Box), 8)
         Assert.Equal("{Taken at f8 or narrower}", TextBox(l_Box).SelectedText)
         ' Deleting the first expression takes the AND with it. FROMText empties because no
         ' remaining expression names a table.
         Press(l_Box, "btnDeleteExpr")
         Assert.Equal("{Taken with Camera F100}", TextBox(l_Box).Text)
         Assert.Equal("CmrID = 3", l_Box.LogiText)
         Assert.Equal("", l_Box.FROMText)
         Assert.Equal("1", l_Removed)
      Finally
         l_Box.FindForm().Dispose()
      End Try
   End Sub

   <Fact>
   Public Sub StripLeavesExpressionsThatCheckFindsWithoutOperator()
      Dim l_Box = NewBox(LogiBox.LogiBox.LB_Modes.LB_MD_Advanced)
      Try
         ' btnBraces removes the operator and leaves the two expressions touching, which Check
         ' reports.
         Press(l_Box, "btnBraces")
         Assert.Equal("{Taken at f8 or narrower}{Taken with Camera F100}", TextBox(l_Box).Text)
         Press(l_Box, "btnCheckSyntax")
         Assert.Equal("Operator Required", l_Box.Controls.Find("lblMessage", True)(0).Text)
      Finally
         l_Box.FindForm().Dispose()
      End Try
   End Sub

   <Fact>
   Public Sub TheDeleteKeyLeavesNoDanglingAnd()
      Dim l_Box = NewBox(LogiBox.LogiBox.LB_Modes.Off)
      Dim l_Text = TextBox(l_Box)
      Try
         ClickAt(l_Text, 40)
         ' This is a key-down message for Delete, sent straight to the RichTextBox's WndProc while
         ' the click has the second expression selected.
         Dim l_Args As Object() = {Message.Create(l_Text.Handle, &H100, New IntPtr(Keys.Delete), IntPtr.Zero)}
         GetType(TextBoxBase).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(l_Text, l_Args)
         Assert.Equal("{Taken at f8 or narrower}", l_Text.Text)
         Assert.Equal("(PC_fStops.fSDsc >= 8)", l_Box.LogiText)
      Finally
         l_Box.FindForm().Dispose()
      End Try
   End Sub

   ' A click between the letters of an operator leaves the operator buttons on, but they put
   ' nothing there.
   <Fact>
   Public Sub NoOperatorGoesInsideAnother()
      Dim l_Box = NewBox(LogiBox.LogiBox.LB_Modes.LB_MD_Advanced)
      Dim l_Text = TextBox(l_Box)
      Try
         Press(l_Box, "btnOR")
         l_Box.AddExpression("Taken on Velvia", "", "FilmID = 1")
         Dim s_Text = l_Text.Text
         ' Two characters on from the space before an operator lands among the operator's letters.
         ClickAt(l_Text, s_Text.IndexOf(" OR ") + 2)
         Press(l_Box, "btnAND")
         ClickAt(l_Text, s_Text.IndexOf(" AND ") + 2)
         Press(l_Box, "btnOR")
         ' The text is unchanged after both presses, so neither AND nor OR was put inside the
         ' other operator.
         Assert.Equal(s_Text, l_Text.Text)
      Finally
         l_Box.FindForm().Dispose()
      End Try
   End Sub

   <Fact>
   Public Sub CheckSelectsTwoOperatorsInARowBeforeALaterOne()
      Dim l_Box = NewBox(LogiBox.LogiBox.LB_Modes.LB_MD_Advanced)
      Dim l_Text = TextBox(l_Box)
      Try
         Press(l_Box, "btnAND")
         l_Box.AddExpression("Taken on Velvia", "", "FilmID = 1")
         ' DX 0 puts the caret on the left edge of the second expression, just after the AND and
         ' its space. Pressing OR there makes two operators in a row, ahead of the later AND
         ' before the third expression.
         ClickAt(l_Text, l_Text.Text.IndexOf("{Taken with"), 0)
         Press(l_Box, "btnOR")
         Press(l_Box, "btnCheckSyntax")
         Assert.Equal("Consecutive Operators", l_Box.Controls.Find("lblMessage", True)(0).Text)
         ' Check selects the first pair of consecutive operators; the two spaces come one from
         ' each operator.
         Assert.Equal("AND  OR", l_Text.SelectedText)
      Finally
         l_Box.FindForm().Dispose()
      End Try
   End Sub

   ' Between the opening parenthesis and the first expression the caret is outside every
   ' expression, so the operators come back on.
   <Fact>
   Public Sub AClickBeforeTheFirstExpressionAllowsOperators()
      Dim l_Box = NewBox(LogiBox.LogiBox.LB_Modes.LB_MD_Advanced)
      Dim l_Text = TextBox(l_Box)
      Try
         l_Text.SelectAll()
         Press(l_Box, "btnParenthesis")
         ' Index 8 falls inside the first expression, which starts after the bracket at index 0.
         ' Index 1 with DX 0 is the boundary just after the bracket.
         ClickAt(l_Text, 8)
         Assert.False(l_Box.Controls.Find("btnAND", True)(0).Enabled)
         ClickAt(l_Text, 1, 0)
         Assert.True(l_Box.Controls.Find("btnAND", True)(0).Enabled)
      Finally
         l_Box.FindForm().Dispose()
      End Try
   End Sub

   ' An operator put before the first expression, then dragged over from the start: the
   ' selection grows to the expression after it.
   <Fact>
   Public Sub ADragOverALeadingOperatorSelectsUpToTheNextExpression()
      Dim l_Box = NewBox(LogiBox.LogiBox.LB_Modes.LB_MD_Advanced)
      Dim l_Text = TextBox(l_Box)
      Dim l_WndProc = GetType(TextBoxBase).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
      Try
         ' The caret is put at the very start, so AND is inserted before the first expression.
         ClickAt(l_Text, 0, 0)
         Press(l_Box, "btnAND")
         Dim l_From = l_Text.GetPositionFromCharIndex(0)
         Dim l_To = l_Text.GetPositionFromCharIndex(4)
         ' These are left-button down, a move with the button held (wParam 1) and the release,
         ' sent as 0x201, 0x200 and 0x202. The drag runs from character 0 to character 4, only
         ' across the leading operator, 3 pixels below the line top.
         For Each l_Msg In {Message.Create(l_Text.Handle, &H201, New IntPtr(1), New IntPtr((l_From.Y + 3) << 16 Or l_From.X)),
                            Message.Create(l_Text.Handle, &H200, New IntPtr(1), New IntPtr((l_To.Y + 3) << 16 Or l_To.X)),
                            Message.Create(l_Text.Handle, &H202, IntPtr.Zero, New IntPtr((l_To.Y + 3) << 16 Or l_To.X))}
            l_WndProc.Invoke(l_Text, {l_Msg})
         Next
         ' The selection has grown past the drag's end to cover the whole following expression.
         Assert.Equal(" AND {Taken at f8 or narrower}", l_Text.SelectedText)
      Finally
         l_Box.FindForm().Dispose()
      End Try
   End Sub

End Class
