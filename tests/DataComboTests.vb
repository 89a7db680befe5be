''' <summary>
''' Checks how DataCombo.DataCombo.ScrollTo picks a row by a data field: each test loads the same
''' two XML rows, shown by CmrDsc, then scrolls by CmrID and reads back the selected row's text and
''' data.
''' </summary>
Public Class DataComboTests

   Private Const mcs_Rows As String = "<NewDataSet><Data><CmrID>3</CmrID><CmrDsc>F100</CmrDsc></Data>" &
                                      "<Data><CmrID>7</CmrID><CmrDsc>D70</CmrDsc></Data></NewDataSet>"

   Private Function NewCombo() As DataCombo.DataCombo
      Licences.Grant(GetType(DataCombo.DataCombo))
      Dim l_Combo As New DataCombo.DataCombo
      l_Combo.LoadFromXML(mcs_Rows, "CmrDsc", False)
      Return l_Combo
   End Function

   <Fact>
   Public Sub ScrollToSelectsTheRowWhoseDataItGives()
      Dim l_Combo = NewCombo()
      Assert.Equal(2, l_Combo.Count)
      l_Combo.ScrollTo("CmrID", "7")
      Assert.Equal("D70", l_Combo.ItemText)
      Assert.Equal("7", l_Combo.ItemData("CmrID"))
   End Sub

   <Fact>
   Public Sub ScrollToSelectsItsRowWhenAnEarlierRowShowsTheSameText()
      Dim l_Combo = NewCombo()
      ' This row shows the same text as the row with ID 3, so only a match on CmrID selects it.
      l_Combo.AddItem("<Data><CmrID>9</CmrID><CmrDsc>F100</CmrDsc></Data>", -1, "", False)
      l_Combo.ScrollTo("CmrID", "9")
      Assert.Equal("9", l_Combo.ItemData("CmrID"))
   End Sub

   <Fact>
   Public Sub ScrollToAMissingValueKeepsTheSelection()
      Dim l_Combo = NewCombo()
      ' No row has ID 42, so the first row, ID 3, stays selected.
      l_Combo.ScrollTo("CmrID", "42")
      Assert.Equal("3", l_Combo.ItemData("CmrID"))
   End Sub

End Class
