' The lookup lists' maintenance (frmGeneralDataMaint) on a new catalogue, opened from the catalogue
' window's "..." buttons as the program opens them, with the licences of the controls it holds.
Imports System.Reflection

''' <summary>
''' A new instance is made for each test. The constructor builds the catalogue file, registry
''' options and main window with its catalogue child, and Dispose removes them.
''' </summary>
Public Class LookupListTests
   Implements IDisposable

   Private Const mcs_RegKey As String = "Software\Conquest\PhotoCat"
   Private ms_File As String = Catalogue.NewFile()
   Private mo_Main As Global.PhotoCat.PhotoCat
   Private mo_Ctg As Form

   Public Sub New()
      Catalogue.Register(mcs_RegKey, "Production", ms_File)
      ' The catalogue window holds all these control types, and each needs a grant before it is
      ' built.
      Licences.Grant(GetType(DataCombo.DataCombo), GetType(DataGrid.DataGrid), GetType(DataImage.DataImage), GetType(DataPanel.DataPanel),
                     GetType(DataTree.DataTree), GetType(mvDataTree.mvDataTree), GetType(DataWords.DataWords))
      OpenCatalogue()
   End Sub

   ' A user who shows the camera and custom data and has turned the help cards off opens the
   ' catalogue window from the toolbar; the unregistered program's warning is answered.
   Private Sub OpenCatalogue()
      ' The options are written before the main window is made, as a user's saved settings would
      ' be.
      Using l_Key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(mcs_RegKey & "\Options")
         l_Key.SetValue("ShowHelpAtStartup", "no")
         l_Key.SetValue("ShowCameraData", "yes")
         l_Key.SetValue("ShowCustomData", "yes")
      End Using
      Using l_Key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(mcs_RegKey)
         l_Key.DeleteValue("LastForm", False)
      End Using
      mo_Main = New Global.PhotoCat.PhotoCat
      ' The reply is queued before Show because the warning comes up while the window is being
      ' shown.
      Answer("OK")
      mo_Main.Show()
      ' The Images tool opens the catalogue window as the active MDI child; the tests press its
      ' "..." buttons through mo_Ctg.
      PressTool(CType(mo_Main.Controls("tbrMain"), ToolBar), "Images")
      mo_Ctg = mo_Main.ActiveMdiChild
   End Sub

   Public Sub Dispose() Implements IDisposable.Dispose
      ' ANewCustomDataValueIsInItsFieldOnTheCatalogue replaces mo_Main, so whichever main window
      ' is current is disposed.
      mo_Main.Dispose()
      Using l_Key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(mcs_RegKey)
         l_Key.DeleteValue("LastForm", False)
      End Using
      Using l_Key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(mcs_RegKey & "\Options")
         l_Key.DeleteValue("ShowHelpAtStartup", False)
         l_Key.DeleteValue("ShowCameraData", False)
         l_Key.DeleteValue("ShowCustomData", False)
      End Using
      Catalogue.Unregister(mcs_RegKey, "Production")
      IO.File.Delete(ms_File)
   End Sub

   ' Runs s_Steps in the list window titled s_Title once it is open (a modal dialog).
   Private Shared Sub InList(ByVal s_Title As String, ByVal s_Steps As Action(Of Form))
      ' Each dialog is shown modally from a button press that has not returned yet. The 50 ms
      ' timer keeps ticking inside that modal loop and scans the open forms for a visible one with
      ' this exact title.
      Dim l_Timer As New Timer With {.Interval = 50}
      AddHandler l_Timer.Tick,
         Sub()
            For Each l_Form As Form In Application.OpenForms
               If l_Form.Visible And l_Form.Text = s_Title Then
                  ' Disposing first stops further ticks, so the steps run only once even if the
                  ' window stays open.
                  l_Timer.Dispose()
                  ' The steps run inside the tick. A nested InList arms its own timer before the
                  ' step that opens the next dialog.
                  s_Steps(l_Form)
                  Exit Sub
               End If
            Next
         End Sub
      l_Timer.Start()
   End Sub

   Private Shared Function Grid(ByVal l_Form As Form) As DataGrid.DataGrid
      Return CType(l_Form.Controls.Find("dgGeneralData", True)(0), DataGrid.DataGrid)
   End Function

   Private Shared Sub Press(ByVal l_Form As Control, ByVal s_Button As String)
      ' Focus is moved to the button first, as a real click would move it, before PerformClick
      ' raises Click.
      Dim l_Button = CType(l_Form.Controls.Find(s_Button, True)(0), Button)
      l_Button.Focus()
      l_Button.PerformClick()
   End Sub

   ' A press and release at the point, sent to the window that gets them under Mono.
   Private Shared Sub ClickAt(ByVal l_Target As Control, ByVal l_Point As Drawing.Point)
      ' The cursor is placed on the same point, and DoEvents lets the move be handled before the
      ' button messages.
      Cursor.Position = l_Target.PointToScreen(l_Point)
      Application.DoEvents()
      Dim l_WndProc = GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
      ' y goes in the high word and x in the low word. For example, the arrow click at (4, 4)
      ' gives 4 << 16 Or 4 = 262148.
      Dim p_Point As New IntPtr(l_Point.Y << 16 Or l_Point.X)
      l_WndProc.Invoke(l_Target, New Object() {Message.Create(l_Target.Handle, &H201, New IntPtr(1), p_Point)})
      l_WndProc.Invoke(l_Target, New Object() {Message.Create(l_Target.Handle, &H202, IntPtr.Zero, p_Point)})
      Application.DoEvents()
   End Sub

   ' A click on the cell of the row under the column titled s_Column.
   Private Shared Sub ClickCell(ByVal l_Grid As DataGrid.DataGrid, ByVal i_Row As Integer, ByVal s_Column As String)
      Dim l_List = CType(l_Grid.Controls("lvwMain"), ListView)
      Dim l_Rows = CType(GetType(ListView).GetField("item_control", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(l_List), Control)
      ' The column is found by its header text. Single throws if no column, or more than one, has
      ' that title.
      Dim i_Col = l_List.Columns.Cast(Of ColumnHeader).Single(Function(c) c.Text = s_Column).Index
      Dim r_Cell = l_List.Items(i_Row).SubItems(i_Col).Bounds
      ' The point is 5 pixels in from the cell's left edge and half way down. It is converted from
      ' the list's coordinates into item_control's, the window the click is sent to.
      ClickAt(l_Rows, l_Rows.PointToClient(l_List.PointToScreen(New Drawing.Point(r_Cell.Left + 5, r_Cell.Top + r_Cell.Height \ 2))))
   End Sub

   ' Types s_Text into the row's cell, as the user does in the edit box the click opens.
   Private Shared Sub TypeIn(ByVal l_Grid As DataGrid.DataGrid, ByVal i_Row As Integer, ByVal s_Column As String, ByVal s_Text As String)
      ClickCell(l_Grid, i_Row, s_Column)
      ' The click opens the grid's txtEdit box over the cell, and setting its Text stands in for
      ' typing.
      l_Grid.Controls("txtEdit").Text = s_Text
   End Sub

   ' Picks s_Text from the drop-down opened by the arrow in the row's cell (column s_Column,
   ' column index i_Col among the grid's columns).
   Private Shared Sub Choose(ByVal l_Grid As DataGrid.DataGrid, ByVal i_Row As Integer, ByVal s_Column As String, ByVal i_Col As Integer, ByVal s_Text As String)
      ClickCell(l_Grid, i_Row, s_Column)
      Dim s_Row As String = Nothing, s_Col As String = Nothing
      ' After the cell click, drop-down arrows are PictureBoxes whose Tag holds ROW and COL
      ' keywords. Only the arrow matching this row and the grid's column index i_Col is clicked.
      For Each l_Arrow In l_Grid.Controls.OfType(Of PictureBox)()
         AppFrame.AF_Utils.GetKeywordValue("ROW", CStr(l_Arrow.Tag), s_Row)
         AppFrame.AF_Utils.GetKeywordValue("COL", CStr(l_Arrow.Tag), s_Col)
         If s_Row = CStr(i_Row) And s_Col = CStr(i_Col) Then ClickAt(l_Arrow, New Drawing.Point(4, 4))
      Next
      ' Exactly one DataCombo is visible after the arrow click. Giving its inner ComboBox the
      ' index of the exact text chooses the item; for <NEW/UPDATE> this opens that list's
      ' maintenance dialog.
      Dim l_Combo = l_Grid.Controls.OfType(Of DataCombo.DataCombo)().Single(Function(d) d.Visible).Controls.OfType(Of ComboBox)().Single
      l_Combo.SelectedIndex = l_Combo.FindStringExact(s_Text)
   End Sub

   Private Function Column(ByVal s_SQL As String) As String
      ' Column 0 of every row is joined with commas; no rows give the empty string.
      Return String.Join(",", Catalogue.Table(ms_File, s_SQL).Rows.Cast(Of System.Data.DataRow).Select(Function(r) CStr(r(0))))
   End Function

   Private Sub PressOnCatalogue(ByVal s_Button As String)
      CType(mo_Ctg.Controls.Find(s_Button, True)(0), Button).PerformClick()
   End Sub

   Private Function Combo(ByVal s_Name As String) As String
      ' The items are listed as the inner ComboBox shows them, joined with commas.
      Dim l_Combo = CType(mo_Ctg.Controls.Find(s_Name, True)(0), DataCombo.DataCombo).Controls.OfType(Of ComboBox)().Single
      Return String.Join(",", l_Combo.Items.Cast(Of Object).Select(Function(o) l_Combo.GetItemText(o)))
   End Function

   <Fact>
   Public Sub ANewCameraOfANewMakeAndTypeAppearsInTheCataloguesCameraCombo()
      Dim s_Makers As String = Nothing
      InList("Camera Maintenance",
         Sub(l_Cameras)
            Dim l_Grid = Grid(l_Cameras)
            Press(l_Cameras, "btnNew")
            ' A second New, while the new row is still empty, adds no further row.
            Press(l_Cameras, "btnNew")
            Assert.Equal(1, l_Grid.Rows)
            ' This is armed just before the Choose of <NEW/UPDATE> that opens the manufacturer
            ' dialog. After OK there, the drop-down is read with the new make ahead of
            ' <NEW/UPDATE>.
            InList("Manufacturer Maintenance",
               Sub(l_Makers)
                  Press(l_Makers, "btnNew")
                  TypeIn(Grid(l_Makers), 0, "Manufacturer Description", "Nikon")
                  Press(l_Makers, "btnOK")
               End Sub)
            Choose(l_Grid, 0, "Manufacturer", 2, "<NEW/UPDATE>")
            Dim l_List = l_Grid.Controls.OfType(Of DataCombo.DataCombo)().Single(Function(d) d.Visible).Controls.OfType(Of ComboBox)().Single
            s_Makers = String.Join(",", l_List.Items.Cast(Of Object).Select(Function(o) l_List.GetItemText(o)))
            Choose(l_Grid, 0, "Manufacturer", 2, "Nikon")
            InList("Camera Type Maintenance",
               Sub(l_Types)
                  Press(l_Types, "btnNew")
                  TypeIn(Grid(l_Types), 0, "Camera Type", "F5")
                  Press(l_Types, "btnOK")
               End Sub)
            ' The type list belongs to the chosen manufacturer. The new type is therefore saved
            ' with MfrID 1, as the join below checks.
            Choose(l_Grid, 0, "Type", 4, "<NEW/UPDATE>")
            Choose(l_Grid, 0, "Type", 4, "F5")
            TypeIn(l_Grid, 0, "Serial Number", "3012345")
            Press(l_Cameras, "btnOK")
         End Sub)
      PressOnCatalogue("btnMaintCameras")
      Assert.Equal("Nikon,<NEW/UPDATE>", s_Makers)
      Assert.Equal("F5 3012345", Column("SELECT CmrTypeDsc || ' ' || SerialNo FROM PC_Cameras C, PC_CameraTypes T WHERE C.CmrTypeID = T.CmrTypeID AND T.MfrID = 1"))
      ' dcCameras, read after the camera dialog's OK, starts with the new make.
      Assert.StartsWith("Nikon", Combo("dcCameras"))
   End Sub

   <Fact>
   Public Sub AnEditedFilmSpeedIsSaved()
      InList("Film Speed Maintenance",
         Sub(l_Speeds)
            ' Row 2 is 64, after ?ISO/ASA and 50; typing 80 over it replaces that row in place.
            TypeIn(Grid(l_Speeds), 2, "Film Speed (iso/asa)", "80")
            Press(l_Speeds, "btnOK")
         End Sub)
      PressOnCatalogue("btnMaintASA")
      Assert.Equal("?ISO/ASA,50,80,100,200,400,800,1600,3200", Column("SELECT Description FROM PC_FilmSpeeds ORDER BY FSpeedID"))
      Assert.Equal("?ISO/ASA,50,80,100,200,400,800,1600,3200", Combo("dcASA"))
   End Sub

   <Fact>
   Public Sub ShutterSpeedSequencesFollowTheSpeeds()
      InList("Shutter Speed Maintenance",
         Sub(l_Speeds)
            ' The speeds are entered out of order. Sqnc holds each speed in seconds, so 1/250 is
            ' 0.004 and 1/60 is 0.0167 to three significant figures. Ordering by Sqnc therefore
            ' runs from the fastest speed to the slowest.
            For Each s_Speed In {"1/60", "2", "1/250"}
               Press(l_Speeds, "btnNew")
               TypeIn(Grid(l_Speeds), Grid(l_Speeds).Rows - 1, "Shutter Speed", s_Speed)
            Next
            Press(l_Speeds, "btnOK")
         End Sub)
      PressOnCatalogue("btnMaintSSpeed")
      Assert.Equal("1/250,1/60,2", Column("SELECT SSDsc FROM PC_ShutterSpeeds ORDER BY Sqnc"))
      Assert.Equal("0.004,0.0167,2", Column("SELECT printf('%.3g', Sqnc) FROM PC_ShutterSpeeds ORDER BY Sqnc"))
      ' Edited, a speed takes the sequence of its new value.
      InList("Shutter Speed Maintenance",
         Sub(l_Speeds)
            ' Row 0 is 1/250, so the grid lists speeds by Sqnc. Set to 4, the row takes Sqnc 4 and
            ' sorts after 2.
            TypeIn(Grid(l_Speeds), 0, "Shutter Speed", "4")
            Press(l_Speeds, "btnOK")
         End Sub)
      PressOnCatalogue("btnMaintSSpeed")
      Assert.Equal("1/60,2,4", Column("SELECT SSDsc FROM PC_ShutterSpeeds ORDER BY Sqnc"))
   End Sub

   <Fact>
   Public Sub AFilmSpeedMadeFromTheFilmListIsInItsDropDownAndTheCataloguesSpeeds()
      Dim s_Speeds As String = Nothing, s_Catalogue As String = Nothing
      InList("Film Maintenance",
         Sub(l_Films)
            Dim l_Grid = Grid(l_Films)
            Press(l_Films, "btnNew")
            ' The nested timer is armed before <NEW/UPDATE> in the Speed column opens the film
            ' speed dialog.
            InList("Film Speed Maintenance",
               Sub(l_Speeds)
                  Press(l_Speeds, "btnNew")
                  TypeIn(Grid(l_Speeds), Grid(l_Speeds).Rows - 1, "Film Speed (iso/asa)", "25")
                  Press(l_Speeds, "btnOK")
               End Sub)
            Choose(l_Grid, 0, "Speed", 5, "<NEW/UPDATE>")
            Dim l_List = l_Grid.Controls.OfType(Of DataCombo.DataCombo)().Single(Function(d) d.Visible).Controls.OfType(Of ComboBox)().Single
            s_Speeds = String.Join(",", l_List.Items.Cast(Of Object).Select(Function(o) l_List.GetItemText(o)))
            s_Catalogue = Combo("dcASA")
            Press(l_Films, "btnClose")
         End Sub)
      PressOnCatalogue("btnMaintFilm")
      ' The film's drop-down orders speeds by value, with 25 before 50 despite its highest ID, and
      ' ends with <NEW/UPDATE>. The catalogue's dcASA was read while the film dialog was still
      ' open and already lists 25.
      Assert.Equal("?ISO/ASA,25,50,64,100,200,400,800,1600,3200,<NEW/UPDATE>", s_Speeds)
      Assert.Equal("?ISO/ASA,25,50,64,100,200,400,800,1600,3200", s_Catalogue)
   End Sub

   <Fact>
   Public Sub ALensOfANewTypeWithANewFStopAppearsInTheCataloguesLensCombo()
      ' These take MfrID 1 and 2. Choose picks the second by its text.
      Catalogue.Run(ms_File, "INSERT INTO PC_Manufacturers(MfrDsc) VALUES('Canon'), ('Nikon')")
      Dim s_Types As String = Nothing
      InList("Lens Maintenance",
         Sub(l_Lenses)
            Dim l_Grid = Grid(l_Lenses)
            Press(l_Lenses, "btnNew")
            Choose(l_Grid, 0, "Manufacturer", 2, "Nikon")
            ' The lens type dialog's title ends with the chosen manufacturer, and InList waits for
            ' that exact title.
            InList("Lens Type Maintenance - for Nikon",
               Sub(l_Types)
                  Press(l_Types, "btnNew")
                  TypeIn(Grid(l_Types), 0, "Focal Length Min.", "50")
                  TypeIn(Grid(l_Types), 0, "Focal Length Max.", "50")
                  InList("f-Stop Maintenance",
                     Sub(l_Stops)
                        Press(l_Stops, "btnNew")
                        TypeIn(Grid(l_Stops), 0, "fStop", "1.4")
                        Press(l_Stops, "btnOK")
                     End Sub)
                  ' The f-Stop Min. column, grid column 5, opens the f-stop dialog through
                  ' <NEW/UPDATE>. The new 1.4 is then picked for both the minimum and the maximum.
                  Choose(Grid(l_Types), 0, "f-Stop Min.", 5, "<NEW/UPDATE>")
                  Choose(Grid(l_Types), 0, "f-Stop Min.", 5, "1.4")
                  Choose(Grid(l_Types), 0, "f-Stop Max.", 7, "1.4")
                  Press(l_Types, "btnOK")
               End Sub)
            Choose(l_Grid, 0, "Type", 4, "<NEW/UPDATE>")
            Dim l_List = l_Grid.Controls.OfType(Of DataCombo.DataCombo)().Single(Function(d) d.Visible).Controls.OfType(Of ComboBox)().Single
            s_Types = String.Join(",", l_List.Items.Cast(Of Object).Select(Function(o) l_List.GetItemText(o)))
            ' The new type is listed as its focal length in mm followed by f and the
            ' minimum-maximum f-stops, matching the item read above.
            Choose(l_Grid, 0, "Type", 4, "50mm f1.4-1.4")
            TypeIn(l_Grid, 0, "Serial Number", "L123")
            Press(l_Lenses, "btnOK")
         End Sub)
      PressOnCatalogue("btnMaintLenses")
      Assert.Equal("50mm f1.4-1.4,<NEW/UPDATE>", s_Types)
      ' dcLens shows the manufacturer, the type with two spaces before the f-stops, and the serial
      ' number.
      Assert.Equal("Nikon 50mm  f1.4-1.4 L123", Combo("dcLens"))
   End Sub

   <Fact>
   Public Sub ANewCustomDataValueIsInItsFieldOnTheCatalogue()
      ' The first main window is disposed and a new one opened after the custom data set is
      ' inserted. The catalogue window is then built with that set in its custom data panel.
      mo_Main.Dispose()
      Catalogue.Run(ms_File, "INSERT INTO PC_CustomDataSets(Label, CDSTypeID) VALUES('Paper', 1)")
      OpenCatalogue()
      Dim l_Field = mo_Ctg.Controls.Find("dpCustomData", True)(0).Controls(0)
      Dim l_Page = l_Field.Parent
      ' The field's TabPage is found by walking up its parents and then selected, so the field is
      ' on show.
      While Not TypeOf l_Page Is TabPage
         l_Page = l_Page.Parent
      End While
      CType(l_Page.Parent, TabControl).SelectedTab = CType(l_Page, TabPage)
      InList("Custom Data Maintenance",
         Sub(l_List)
            Press(l_List, "btnNew")
            TypeIn(Grid(l_List), 0, "Data Value", "Baryta")
            Press(l_List, "btnOK")
         End Sub)
      ' The set's button, tagged with ID 1, opens Custom Data Maintenance. The value saved there
      ' gets CDSID 1 and appears in the field's combo.
      l_Field.Controls.OfType(Of Button).Single(Function(b) CStr(b.Tag) = "<TAG ID=""1"" />").PerformClick()
      Assert.Equal("1 Baryta", Column("SELECT CDSID || ' ' || DataValue FROM PC_CustomData"))
      Dim l_Values = l_Field.Controls.OfType(Of DataCombo.DataCombo).Single.Controls.OfType(Of ComboBox).Single
      Assert.Equal("Baryta", String.Join(",", l_Values.Items.Cast(Of Object)))
   End Sub

End Class
