Imports System.Drawing
Imports System.Reflection
Imports DataGrid.DataGrid

Public Class DataGridTests
   Implements IDisposable

   Private Const WM_LBUTTONDOWN As Integer = &H201
   Private Const WM_LBUTTONUP As Integer = &H202
   Private Const mcs_Films As String = "<NewDataSet>" &
      "<Data><FilmID>1</FilmID><FilmDsc>Velvia</FilmDsc><MfrID>3</MfrID><MfrDsc>Fuji</MfrDsc><Bought>2004-05-01T12:00:00+00:00</Bought></Data>" &
      "<Data><FilmID>2</FilmID><FilmDsc>Provia</FilmDsc><MfrID>3</MfrID><MfrDsc>Fuji</MfrDsc><Bought>2004-06-12T12:00:00+00:00</Bought></Data>" &
      "<Data><FilmID>3</FilmID><FilmDsc>Tri-X</FilmDsc><MfrID>5</MfrID><MfrDsc>Kodak</MfrDsc><Bought>2005-01-30T12:00:00+00:00</Bought></Data></NewDataSet>"
   Private Const mcs_Makers As String = "<NewDataSet><Data><MfrID>3</MfrID><MfrDsc>Fuji</MfrDsc></Data>" &
      "<Data><MfrID>5</MfrID><MfrDsc>Kodak</MfrDsc></Data><Data><MfrID>8</MfrID><MfrDsc>Ilford</MfrDsc></Data></NewDataSet>"

   Private me_Form As New Form
   Private me_Grid As DataGrid.DataGrid

   ' A grid as the lookup maintenance sets one up: a manual-edit column, a drop-down column whose
   ' ID lives in a hidden column, and a date column.
   Public Sub New()
      Licences.Grant(GetType(DataGrid.DataGrid), GetType(DataCombo.DataCombo))
      me_Grid = New DataGrid.DataGrid
      me_Grid.Size = New Size(420, 200)
      me_Form.ClientSize = New Size(440, 220)
      me_Form.Controls.Add(me_Grid)
      ' Showing the form creates the window handles, so cell bounds and mouse messages work in the
      ' tests.
      me_Form.Show()
      me_Grid.AddColumn(100, "Film", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_Manual, "FilmDsc")
      ' The drop-down column shows MfrDsc and takes its ID from MfrID; the zero-width column below
      ' keeps that ID in the row so CellText can read it.
      me_Grid.AddColumn(100, "Maker", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_DropDown, "MfrDsc", "MfrID")
      me_Grid.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "MfrID")
      ' The times are noon UTC, so if they are shown in local time, offsets from -12 to +11 hours
      ' keep the day; 2005-01-30 is shown as "30 Jan 2005".
      me_Grid.AddColumn(100, "Bought", "dd MMM yyyy", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "Bought")
      me_Grid.LoadXML(mcs_Films)
      Application.DoEvents()
   End Sub

   Public Sub Dispose() Implements IDisposable.Dispose
      me_Form.Dispose()
   End Sub

   ' A press and release at the pointer, sent to the window that gets them under Mono: for the
   ' rows, the list view's inner item window.
   Private Sub p_Click(ByVal l_Target As Control, ByVal l_Point As Point)
      ' The cursor is moved to the same point first, and the move is processed, so code that reads
      ' Cursor.Position agrees with the message.
      Cursor.Position = l_Target.PointToScreen(l_Point)
      Application.DoEvents()
      ' WndProc is protected and is called by reflection, so each message is handled at once
      ' instead of waiting in the queue.
      Dim l_WndProc As MethodInfo = GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
      ' lParam holds Y in the high 16 bits and X in the low 16; for example, the point (12, 30)
      ' gives 30 << 16 Or 12 = 1966092.
      Dim p_Point As New IntPtr(l_Point.Y << 16 Or l_Point.X)
      ' wParam 1 marks the left button as held during the press; the release sends zero.
      l_WndProc.Invoke(l_Target, New Object() {Message.Create(l_Target.Handle, WM_LBUTTONDOWN, New IntPtr(1), p_Point)})
      l_WndProc.Invoke(l_Target, New Object() {Message.Create(l_Target.Handle, WM_LBUTTONUP, IntPtr.Zero, p_Point)})
      Application.DoEvents()
   End Sub

   Private Sub p_ClickCell(ByVal i_Row As Integer, ByVal i_Col As Integer)
      Dim l_List As ListView = CType(me_Grid.Controls("lvwMain"), ListView)
      ' The rows are drawn by a separate inner window, held in the list view's non-public
      ' item_control field, so that window is the one clicked.
      Dim l_Rows As Control = CType(GetType(ListView).GetField("item_control", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(l_List), Control)
      Dim r_Cell As Rectangle = l_List.Items(i_Row).SubItems(i_Col).Bounds
      ' The sub-item bounds are in list-view coordinates, so they go through screen coordinates
      ' into the inner window's; the click lands 5 pixels inside the left edge, halfway down the
      ' cell.
      p_Click(l_Rows, l_Rows.PointToClient(l_List.PointToScreen(New Point(r_Cell.Left + 5, r_Cell.Top + r_Cell.Height \ 2))))
   End Sub

   <Fact>
   Public Sub LoadXMLShowsEveryRow()
      Assert.Equal(3, me_Grid.Rows)
      Assert.Equal("Tri-X", me_Grid.CellText(2, "FilmDsc"))
      Assert.Equal("5", me_Grid.CellText(2, "MfrID"))
      Assert.Equal("30 Jan 2005", me_Grid.CellText(2, "Bought"))
      ' GetXML gives one Data/Row node for each grid row.
      Assert.Equal(3, me_Grid.GetXML().SelectNodes("Data/Row").Count)
      ' A document that opens with an XML declaration gives the same rows.
      me_Grid.LoadXML("<?xml version=""1.0""?>" & mcs_Films)
      Assert.Equal(3, me_Grid.Rows)
   End Sub

   <Fact>
   Public Sub AClickOnACellSelectsItsRowAndColumn()
      Dim l_Change As SelectionChangeEventArgs = Nothing
      AddHandler me_Grid.AfterSelectionChange, Sub(sender, e) l_Change = e
      p_ClickCell(1, 1)
      Assert.Equal(1, l_Change.NewRow)
      Assert.Equal(1, l_Change.NewCol)
      Assert.Equal(1, me_Grid.SelectedIndex)
      Assert.Equal(1, me_Grid.SelectedCol)
   End Sub

   <Fact>
   Public Sub AnInCellEditCommitsThroughValueChange()
      Dim l_Change As ValueChangeEventArgs = Nothing
      AddHandler me_Grid.ValueChange, Sub(sender, e) l_Change = e
      ' Column 0 is the manual-edit column, so clicking it shows the txtEdit box over row 1.
      p_ClickCell(1, 0)
      Dim l_Edit As TextBox = CType(me_Grid.Controls("txtEdit"), TextBox)
      Assert.True(l_Edit.Visible)
      l_Edit.Text = "Astia"
      ' Clicking a different cell ends the edit; that is what raises ValueChange and writes the
      ' text back.
      p_ClickCell(2, 1)
      Assert.Equal("Provia", l_Change.OldValue)
      Assert.Equal("Astia", l_Change.NewValue)
      Assert.Equal("FilmDsc", l_Change.DataField)
      Assert.Equal("Astia", me_Grid.CellText(1, "FilmDsc"))
      ' An edited row's Status reads "1"; an untouched row's reads "0".
      Assert.Equal("1", me_Grid.GetXML(1).SelectSingleNode("Data/Row/@Status").Value)
   End Sub

   ' Row 0's drop-down, opened from its arrow.
   Private Function p_OpenDropDown(ByVal b_AllowNew As Boolean) As DataCombo.DataCombo
      p_ClickCell(0, 1)
      ' The choices are loaded into column 1 while its row 0 cell is selected; b_AllowNew is
      ' passed on unchanged.
      me_Grid.LoadDropDown(1, "MfrID", "MfrDsc", mcs_Makers, False, b_AllowNew)
      Dim s_Row As String = Nothing
      For Each l_Arrow In me_Grid.Controls.OfType(Of PictureBox)()
         ' Each arrow's Tag holds keyword values; only the arrow whose ROW is 0 gets clicked, at
         ' (8, 8) inside it.
         AppFrame.AF_Utils.GetKeywordValue("ROW", CStr(l_Arrow.Tag), s_Row)
         If s_Row = "0" Then p_Click(l_Arrow, New Point(8, 8))
      Next
      ' Single fails unless exactly one DataCombo is on the grid, so opening the arrow must not
      ' leave extra drop-downs behind.
      Return me_Grid.Controls.OfType(Of DataCombo.DataCombo)().Single
   End Function

   <Fact>
   Public Sub ADropDownCellTakesAChoice()
      Dim l_Select As DropDownEventArgs = Nothing
      Dim l_DropDown As DataCombo.DataCombo = p_OpenDropDown(False)
      AddHandler me_Grid.DropDownSelect, Sub(sender, e) l_Select = e
      Assert.True(l_DropDown.Visible)
      Assert.Equal("Fuji", l_DropDown.ItemText(-1))
      ' Setting SelectedIndex on the inner ComboBox stands for the user's choice; index 1 is the
      ' maker with ID 5, and the handler is attached only after the drop-down opens.
      l_DropDown.Controls.OfType(Of ComboBox)().Single.SelectedIndex = 1
      Assert.Equal("Kodak", l_Select.NewValue)
      Assert.Equal("5", l_Select.NewIDValue)
      Assert.Equal("Kodak", me_Grid.CellText(0, "MfrDsc"))
      Assert.Equal("5", me_Grid.CellText(0, "MfrID"))
   End Sub

   <Fact>
   Public Sub ACancelledNewDropDownItemPutsTheDropDownBack()
      Dim l_DropDown As DataCombo.DataCombo = p_OpenDropDown(True)
      AddHandler me_Grid.NewDropDownItem, Sub(sender, e) e.Cancel = True
      ' The maker list has three rows, so index 3 exists only because b_AllowNew adds one more
      ' entry; with the add cancelled, the drop-down, the cell and the row's Status all stay as
      ' they were.
      l_DropDown.Controls.OfType(Of ComboBox)().Single.SelectedIndex = 3
      Assert.Equal("Fuji", l_DropDown.ItemText(-1))
      Assert.Equal("Fuji", me_Grid.CellText(0, "MfrDsc"))
      Assert.Equal("0", me_Grid.GetXML(0).SelectSingleNode("Data/Row/@Status").Value)
   End Sub

   <Fact>
   Public Sub RepositionMovesARowByItsStep()
      ' Moving row 1 down one step swaps it with row 2; the hidden MfrID moves with its row, and
      ' the selection follows the moved row to index 2.
      me_Grid.Reposition(1, 1)
      Assert.Equal("Provia", me_Grid.CellText(2, "FilmDsc"))
      Assert.Equal("Tri-X", me_Grid.CellText(1, "FilmDsc"))
      Assert.Equal("5", me_Grid.CellText(1, "MfrID"))
      Assert.Equal(2, me_Grid.SelectedIndex)
   End Sub

   ' The drop-down arrows on the grid, leaving out its hidden template.
   Private Function p_Arrows() As Integer
      Return me_Grid.Controls.OfType(Of PictureBox)().Count(Function(p) p.Name <> "pbDD")
   End Function

   ' The drop-down arrows, one per row of the drop-down column, leave with the rows.
   <Fact>
   Public Sub ReloadingOrClearingTakesTheOldArrowsAway()
      ' Three rows with one drop-down column give three arrows, and loading again still gives
      ' three, not six.
      Assert.Equal(3, p_Arrows())
      me_Grid.LoadXML(mcs_Films)
      Assert.Equal(3, p_Arrows())
      me_Grid.Clear()
      Assert.Equal(0, p_Arrows())
   End Sub

   ' A grid shrunk to two rows loses the third row's arrow, one for its one drop-down column,
   ' when the next row is added.
   <Fact>
   Public Sub AGridShrunkToFewerRowsKeepsAnArrowForEachRowThatFits()
      Dim l_Row As Integer = CType(me_Grid.Controls("lvwMain"), ListView).GetItemRect(0).Height
      ' The height leaves room for exactly two rows plus 21 pixels, so a third row no longer fits.
      me_Grid.Height = 20 + 2 * l_Row + 1
      ' Adding a row brings the arrows up to date: four rows now, but only the two that fit keep
      ' an arrow.
      me_Grid.AddItem("<Data><FilmDsc>HP5</FilmDsc><MfrID>8</MfrID><MfrDsc>Ilford</MfrDsc></Data>", DG_ItemStructure.DG_IS_XML_Nodes)
      Assert.Equal(2, p_Arrows())
   End Sub

End Class
