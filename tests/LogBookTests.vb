' The log books (frmAdventureLog) on a new catalogue, opened from the main window's toolbar as the
' program opens them, with the licences of the controls the window holds.
Imports System.Reflection
Imports System.Xml

''' <summary>
''' xUnit makes a new instance for each test. The constructor and Dispose therefore give every test
''' its own catalogue file, registry values and main window.
''' </summary>
Public Class LogBookTests
   Implements IDisposable

   ''' <summary>
   ''' Both the registry values the tests write and the catalogue registration sit under this key in
   ''' LocalMachine.
   ''' </summary>
   Private Const mcs_RegKey As String = "Software\Conquest\PhotoCat"
   ''' <summary>
   ''' This is a field initialiser, so each instance has made its file before the constructor
   ''' registers it.
   ''' </summary>
   Private ms_File As String = Catalogue.NewFile()
   Private mo_Main As Global.PhotoCat.PhotoCat
   Private mo_Log As Global.PhotoCat.frmAdventureLog

   Public Sub New()
      ' PC_DAL in the first test opens the catalogue by this same key, and so reaches this file.
      Catalogue.Register(mcs_RegKey, "Production", ms_File)
      Licences.Grant(GetType(DataCombo.DataCombo), GetType(DataGrid.DataGrid), GetType(DataImage.DataImage))
      ' A user who has turned the help cards off and opens no window at the start; the unregistered
      ' program's warning is answered.
      Using l_Key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(mcs_RegKey & "\Options")
         l_Key.SetValue("ShowHelpAtStartup", "no")
      End Using
      Using l_Key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(mcs_RegKey)
         ' DeleteValue with False raises no error when the value is absent, so this is harmless on
         ' a first run.
         l_Key.DeleteValue("LastForm", False)
      End Using
      mo_Main = New Global.PhotoCat.PhotoCat
      ' The reply is queued before Show because the warning comes up while the window is being
      ' shown.
      Answer("OK")
      mo_Main.Show()
   End Sub

   ' Opens the log books from the main window's toolbar, as the user does.
   Private Sub Open()
      PressTool(CType(mo_Main.Controls("tbrMain"), ToolBar), "Log Books")
      ' The toolbar opens the log books as the active MDI child. CType throws if another kind of
      ' child is active instead.
      mo_Log = CType(mo_Main.ActiveMdiChild, Global.PhotoCat.frmAdventureLog)
   End Sub

   Public Sub Dispose() Implements IDisposable.Dispose
      ' The main window and its children go first, then the registry values, the registration and
      ' the file.
      mo_Main.Dispose()
      Using l_Key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(mcs_RegKey)
         l_Key.DeleteValue("LastForm", False)
      End Using
      Using l_Key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(mcs_RegKey & "\Options")
         l_Key.DeleteValue("ShowHelpAtStartup", False)
      End Using
      Catalogue.Unregister(mcs_RegKey, "Production")
      IO.File.Delete(ms_File)
   End Sub

   Private Function Ctl(Of T As Control)(ByVal s_Name As String) As T
      ' Find searches all nested controls of the log book form and the first match is taken. A
      ' name that is not found throws IndexOutOfRangeException.
      Return CType(mo_Log.Controls.Find(s_Name, True)(0), T)
   End Function

   Private Sub Press(ByVal s_Button As String)
      Ctl(Of Button)(s_Button).PerformClick()
   End Sub

   Private Sub NewLogBook(ByVal s_Name As String)
      ' The input box's reply is queued before the press because the box appears during it.
      Answer("btnOK", "txtInput", s_Name)
      Press("btnLBNew")
   End Sub

   Private Sub NewEntry(ByVal s_Title As String, ByVal t_When As Date)
      Press("btnLBENew")
      Ctl(Of TextBox)("txtLBETitle").Text = s_Title
      Ctl(Of TextBox)("txtLBENotes").Text = s_Title & " notes"
      ' The date and time pickers both get the full value; the grid later shows them as one When
      ' column.
      Ctl(Of DateTimePicker)("dtpDate").Value = t_When
      Ctl(Of DateTimePicker)("dtpTime").Value = t_When
      Press("btnLBESave")
   End Sub

   ' A press and release on a grid row, sent to the list view's inner item window as Mono gets them.
   Private Sub ClickRow(ByVal i_Row As Integer)
      ' The grid's rows are shown by a ListView named lvwMain. Under Mono its items sit in a
      ' private item_control child, which is the window that receives the mouse messages.
      Dim l_List = CType(Ctl(Of DataGrid.DataGrid)("dgLBEntries").Controls("lvwMain"), ListView)
      Dim l_Rows = CType(GetType(ListView).GetField("item_control", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(l_List), Control)
      Dim r_Cell = l_List.Items(i_Row).SubItems(1).Bounds
      ' The point lies 5 pixels in from the left edge of the second column, half way down the row.
      ' It is taken from list coordinates to the screen and then into item_control's own
      ' coordinates.
      Dim l_Point = l_Rows.PointToClient(l_List.PointToScreen(New Drawing.Point(r_Cell.Left + 5, r_Cell.Top + r_Cell.Height \ 2)))
      ' The cursor is placed on the same point, and DoEvents lets the move be handled before the
      ' button messages arrive.
      Cursor.Position = l_Rows.PointToScreen(l_Point)
      Application.DoEvents()
      Dim l_WndProc = GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
      ' lParam packs y in the high word and x in the low word. For example, point (25, 8) gives 8
      ' << 16 Or 25 = 524313.
      Dim p_Point As New IntPtr(l_Point.Y << 16 Or l_Point.X)
      ' WndProc is protected, so it is invoked by reflection. 0x201 is left-button down, with
      ' wParam 1 for the button held, and 0x202 is its release.
      l_WndProc.Invoke(l_Rows, New Object() {Message.Create(l_Rows.Handle, &H201, New IntPtr(1), p_Point)})
      l_WndProc.Invoke(l_Rows, New Object() {Message.Create(l_Rows.Handle, &H202, IntPtr.Zero, p_Point)})
      Application.DoEvents()
   End Sub

   Private Function Entries() As String
      Dim l_Grid = Ctl(Of DataGrid.DataGrid)("dgLBEntries")
      Dim s_Rows As New List(Of String)
      For i = 0 To l_Grid.Rows - 1
         ' Columns 1 and 2 are the title and When, joined as Title@When. An empty grid gives the
         ' empty string.
         s_Rows.Add(l_Grid.CellText(i, 1) & "@" & l_Grid.CellText(i, 2))
      Next
      Return String.Join(", ", s_Rows)
   End Function

   Private Function Count(ByVal s_SQL As String) As Integer
      ' The rows are read straight from the file, whatever the form shows.
      Return Catalogue.Table(ms_File, s_SQL).Rows.Count
   End Function

   Private Function Notify(ByVal i_Message As Integer, ByVal s_Params As String) As Object
      ' The notification is sent to the main window in the way the test's comments say the
      ' catalogue sends it. Whatever the handling sets in pObject is returned.
      Dim l_Msg As New AppFrame.AF_Notify(mo_Main, mo_Main)
      l_Msg.Message = i_Message
      l_Msg.Params = s_Params
      mo_Main.Notify(l_Msg)
      Return l_Msg.pObject
   End Function

   Private Shared Function Jpeg() As String
      ' A blank 40 by 30 bitmap is saved as JPEG and turned into hexadecimal without dashes, ready
      ' for an SQL X'...' blob literal. Its size matches the Width and Height inserted with it.
      Using l_Bmp As New Drawing.Bitmap(40, 30), l_Stream As New IO.MemoryStream
         l_Bmp.Save(l_Stream, Drawing.Imaging.ImageFormat.Jpeg)
         Return BitConverter.ToString(l_Stream.ToArray).Replace("-", "")
      End Using
   End Function

   ' A right-click on the first thumbnail of the strip, then s_Item on the menu it opens.
   Private Sub RightClickThumbnail(ByVal s_Item As String)
      ' The menu item is a non-public property of the log book form, fetched by name through
      ' reflection. Its Parent is the context menu that the thumbnail opens.
      Dim l_Item = CType(mo_Log.GetType.GetProperty(s_Item, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(mo_Log), MenuItem)
      Dim l_Menu = CType(l_Item.Parent, ContextMenu)
      ' The pick runs on Popup and is posted with BeginInvoke, so it happens after the menu has
      ' opened. It hides the menu's private Wnd window first and then clicks the item.
      Dim l_Pick As EventHandler =
         Sub() mo_Log.BeginInvoke(New MethodInvoker(
            Sub()
               CType(GetType(Menu).GetField("Wnd", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(l_Menu), Control).Hide()
               l_Item.PerformClick()
            End Sub))
      AddHandler l_Menu.Popup, l_Pick
      Dim l_Pic = Ctl(Of DataImage.ThumbnailViewer)("tnvImages").Controls(0).Controls.Find("picDI", True)(0)
      ' The right-button mouse-down and the click are raised directly on the thumbnail's picture.
      ' DoEvents then runs the pick that Popup posted.
      GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(l_Pic, {New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)})
      GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(l_Pic, {EventArgs.Empty})
      Application.DoEvents()
      ' Removing the handler stops later popups of the same menu from picking an item by
      ' themselves.
      RemoveHandler l_Menu.Popup, l_Pick
   End Sub

   <Fact>
   Public Sub ANewLogBookWithTwoEntriesAndAnImageShownInItsStripThenRemoved()
      ' Image 7 is inserted straight into the file, with the generated JPEG as its thumbnail,
      ' before the window opens.
      Catalogue.Run(ms_File, "INSERT INTO PC_Images(ImageNum, Width, Height, XRes, YRes, ImageSize, RotationAngle, Thumbnail, EComp, FComp, MeterID, PModeID, FSyncID, FSpeedID, ExtraData)" &
                     " VALUES(7, 40, 30, 72, 72, 1000, 0, X'" & Jpeg() & "', '', '', 1, 1, 1, 1, '')")
      ' This book made beforehand takes LBID 1, so the Alps book made through the form gets LBID
      ' 2, the one counted below.
      Catalogue.Run(ms_File, "INSERT INTO PC_LogBooks(Name, Notes) VALUES('Coast', '')")
      Open()
      NewLogBook("Alps")
      NewEntry("Ascent", #6/1/2026 7:30:00 AM#)
      NewEntry("Summit", #6/2/2026 11:15:00 AM#)
      ' The grid shows When as day, short month name, year and 24-hour time, with entries in date
      ' order.
      Assert.Equal("Ascent@01 Jun 2026 07:30, Summit@02 Jun 2026 11:15", Entries())
      Assert.Equal(2, Count("SELECT * FROM PC_LBEntries WHERE LBID = 2"))

      ' The catalogue attaches its image to the current entry (message 12), writes it and sends
      ' message 11; Refresh then shows it in the entry's strip.
      ClickRow(0)
      Assert.Equal("Ascent", Ctl(Of TextBox)("txtLBETitle").Text)
      ' The reply to message 12 is an XML document describing the current entry, including its
      ' book's name and LBID and the entry number.
      Dim l_LBE = CType(Notify(12, ""), XmlDocument)
      Assert.Equal("Alps 1", l_LBE.DocumentElement.GetAttribute("LBName") & " " & l_LBE.DocumentElement.GetAttribute("EntryNum"))
      Dim s_Link = "<Data LBID=""" & l_LBE.DocumentElement.GetAttribute("LBID") & """ EntryNum=""1"" ImageNum=""7"" />"
      Dim l_DAL As New Global.PhotoCat.PC_DAL(mcs_RegKey)
      ' The link row is written through a separate PC_DAL on the same registry key, then detached.
      ' The form learns of it only through message 11.
      l_DAL.DataWrite(55, s_Link, "")
      l_DAL.Detach()
      ' btnRefresh stays hidden until the notification arrives. After it, the strip is still empty
      ' and the button shows until it is pressed.
      Assert.False(Ctl(Of Button)("btnRefresh").Visible)
      Notify(11, s_Link)
      Dim l_Strip = Ctl(Of DataImage.ThumbnailViewer)("tnvImages")
      Assert.Equal(0, l_Strip.ImageCount)
      Assert.True(Ctl(Of Button)("btnRefresh").Visible)
      Press("btnRefresh")
      Assert.Equal(1, l_Strip.ImageCount)
      ' Selecting the other entry empties the strip and selecting the first again brings its image
      ' back, so the strip follows the current entry.
      ClickRow(1)
      Assert.Equal(0, l_Strip.ImageCount)
      ClickRow(0)
      Assert.Equal(1, l_Strip.ImageCount)

      RightClickThumbnail("mnuImageRemove")
      Assert.Equal(0, l_Strip.ImageCount)
      ' Removing the thumbnail drops only the link row; the image itself stays in PC_Images.
      Assert.Equal(0, Count("SELECT * FROM PC_LBEImages"))
      Assert.Equal(1, Count("SELECT * FROM PC_Images"))
   End Sub

   <Fact>
   Public Sub AnEntryEditedAfterItsSaveIsChangedInItsOwnRow()
      Open()
      NewLogBook("Alps")
      NewEntry("Ascent", #6/1/2026 7:30:00 AM#)
      NewEntry("Summit", #6/2/2026 11:15:00 AM#)
      ' Editing the current entry again after its save and saving once more updates its own row.
      ' No third entry appears and the file's row changes too.
      Ctl(Of TextBox)("txtLBETitle").Text = "Summit day"
      Press("btnLBESave")
      Assert.Equal("Ascent@01 Jun 2026 07:30, Summit day@02 Jun 2026 11:15", Entries())
      Assert.Equal("Summit day", Catalogue.Table(ms_File, "SELECT Title FROM PC_LBEntries WHERE EntryNum = 2").Rows(0)(0))

      ' Picked again, the log book reads its entries back, When as the grid formats it.
      NewLogBook("Coast")
      Assert.Equal("", Entries())
      Ctl(Of DataCombo.DataCombo)("dcLogBooks").SelectedIndex = 0
      Assert.Equal("Ascent@01 Jun 2026 07:30, Summit day@02 Jun 2026 11:15", Entries())
      ClickRow(1)
      Ctl(Of TextBox)("txtLBENotes").Text = "Windy"
      Press("btnLBESave")
      ' Column 3 of the entries grid holds the notes.
      Assert.Equal("Windy", Ctl(Of DataGrid.DataGrid)("dgLBEntries").CellText(1, 3))
      ' Deleting the selected entry leaves the remaining one current, with its title back in the
      ' text box.
      Press("btnLBEDelete")
      Assert.Equal("Ascent@01 Jun 2026 07:30", Entries())
      Assert.Equal("Ascent", Ctl(Of TextBox)("txtLBETitle").Text)
      ' Coast has no entries, so one row in the whole table means only Ascent is left.
      Assert.Equal(1, Count("SELECT * FROM PC_LBEntries"))

      ' Read back, the entries stand in date order, across months too.
      NewEntry("Approach", #5/20/2026 6:00:00 AM#)
      NewLogBook("Lakes")
      Ctl(Of DataCombo.DataCombo)("dcLogBooks").SelectedIndex = 0
      Assert.Equal("Approach@20 May 2026 06:00, Ascent@01 Jun 2026 07:30", Entries())
   End Sub

   <Fact>
   Public Sub ALogBookIsDeletedWithItsEntriesAndImageLinksAfterConfirmation()
      Open()
      NewLogBook("Alps")
      NewEntry("Ascent", #6/1/2026 7:30:00 AM#)
      ' The link row for entry 1 of book 1 is written directly and must go when the book is
      ' deleted.
      Catalogue.Run(ms_File, "INSERT INTO PC_LBEImages(LBID, EntryNum, ImageNum) VALUES(1, 1, 7)")
      NewLogBook("Coast")
      Ctl(Of DataCombo.DataCombo)("dcLogBooks").SelectedIndex = 0
      ' Answering No to the confirmation keeps both books and the entry. Answering Yes deletes
      ' Alps with its entries and links, leaving Coast as the book ItemData reads with -1.
      Answer("No")
      Press("btnLBDelete")
      Assert.Equal(2, Ctl(Of DataCombo.DataCombo)("dcLogBooks").Count)
      Assert.Equal(1, Count("SELECT * FROM PC_LBEntries"))
      Answer("Yes")
      Press("btnLBDelete")
      Assert.Equal(1, Ctl(Of DataCombo.DataCombo)("dcLogBooks").Count)
      Assert.Equal("Coast", Ctl(Of DataCombo.DataCombo)("dcLogBooks").ItemData("Name", -1))
      Assert.Equal(0, Count("SELECT * FROM PC_LBEntries"))
      Assert.Equal(0, Count("SELECT * FROM PC_LBEImages"))
   End Sub

   <Fact>
   Public Sub ADuplicateLogBookNameIsRefused()
      Open()
      NewLogBook("Alps")
      NewLogBook("Coast")
      ' The second Alps is refused: the list keeps two books and Coast stays the one ItemData
      ' reads with -1.
      NewLogBook("Alps")
      Dim l_Books = Ctl(Of DataCombo.DataCombo)("dcLogBooks")
      Assert.Equal(2, l_Books.Count)
      Assert.Equal("Coast", l_Books.ItemData("Name", -1))
      ' Renamed to a name in use, the summary is refused too.
      Ctl(Of TextBox)("txtPSName").Text = "ALPS"
      Press("btnSaveS")
      Assert.Equal("Coast", l_Books.ItemData("Name", -1))
      Assert.Equal("Alps Coast", String.Join(" ", Catalogue.Table(ms_File, "SELECT Name FROM PC_LogBooks ORDER BY LBID").Rows.Cast(Of System.Data.DataRow).Select(Function(r) CStr(r(0)))))
   End Sub

   <Fact>
   Public Sub AnEntrysImageIsShownInTheCatalogueFromItsMenu()
      ' The catalogue window that mnuShowInMain opens holds these further controls, so they are
      ' granted on top of the constructor's grants.
      Licences.Grant(GetType(DataPanel.DataPanel), GetType(DataTree.DataTree), GetType(mvDataTree.mvDataTree), GetType(DataWords.DataWords))
      ' The book, entry and link are all written directly. The entry's When is stored as text,
      ' which the grid reads back in its own format.
      Catalogue.Run(ms_File, "INSERT INTO PC_Images(ImageNum, Title, Width, Height, XRes, YRes, ImageSize, RotationAngle, Thumbnail, EComp, FComp, MeterID, PModeID, FSyncID, FSpeedID, ExtraData)" &
                     " VALUES(7, 'Matterhorn', 40, 30, 72, 72, 1000, 0, X'" & Jpeg() & "', '', '', 1, 1, 1, 1, '');" &
                     " INSERT INTO PC_LogBooks(Name, Notes) VALUES('Alps', ''); INSERT INTO PC_LBEntries VALUES(1, 1, 'Ascent', '2026-06-01 07:30:00', '');" &
                     " INSERT INTO PC_LBEImages VALUES(1, 1, 7)")
      Open()
      Assert.Equal("Ascent@01 Jun 2026 07:30", Entries())
      RightClickThumbnail("mnuShowInMain")
      ' Single throws unless exactly one child named frmCtgMain is open, so the menu opened one
      ' catalogue window.
      Dim l_Catalogue = mo_Main.MdiChildren.Single(Function(f) f.Name = "frmCtgMain")
      ' The catalogue window shows the linked image's number and title.
      Assert.Equal("7 Matterhorn", l_Catalogue.Controls.Find("txtINum", True)(0).Text & " " & l_Catalogue.Controls.Find("txtTitle", True)(0).Text)
   End Sub

End Class
