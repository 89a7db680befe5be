' The catalogue window's jobs: frmCtgMain opened as the program opens it (PhotoCat's main window
' reopening its last form), behind the component licences, PhotoCat unregistered, on a new catalogue.
Imports Microsoft.Win32

''' <summary>
''' Each xUnit test builds its own instance, so the constructor prepares a fresh catalogue file, a
''' temporary folder and the registry settings, and Dispose undoes all three. The tests drive the
''' real forms, and a timer answers the modal dialogs that the forms open.
''' </summary>
Public Class CatalogueWindowTests
   Implements IDisposable

   Private Const mcs_RegKey As String = "Software\Conquest\PhotoCat"
   ''' <summary>
   ''' Field initialisers run before the constructor body, so this file already exists when the
   ''' constructor registers its path. NewFile builds its schema from PhotoCat.sql.
   ''' </summary>
   Private ms_File As String = Catalogue.NewFile()
   ''' <summary>
   ''' Every instance gets its own folder for the pictures, map and roll files that the tests write.
   ''' Dispose deletes the folder together with its contents.
   ''' </summary>
   Private ms_Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "PhotoCat" & Guid.NewGuid.ToString("N"))).FullName
   ''' <summary>
   ''' The snapshot is taken here, before the constructor writes LastForm and the options, so it
   ''' records the key as it stood. It is Nothing when the key did not exist, and then Dispose only
   ''' deletes the tree.
   ''' </summary>
   Private mo_Saved As XElement = Snapshot(mcs_RegKey)
   Private mo_Main As Form
   Private mo_Ctg As Form

   Public Sub New()
      ' The component licences are granted before any form is built, because the catalogue window
      ' hosts every one of these controls.
      Licences.Grant(GetType(DataCombo.DataCombo), GetType(DataTree.DataTree), GetType(mvDataTree.mvDataTree),
                     GetType(DataPanel.DataPanel), GetType(DataImage.DataImage), GetType(DataWords.DataWords),
                     GetType(DataGrid.DataGrid), GetType(PeldeRex.DirSelector.DirSelector))
      ' Points the Production data source at this test's own file, so the program under test reads
      ' and writes only that file.
      Catalogue.Register(mcs_RegKey, "Production", ms_File)
      Using l_Key = Registry.LocalMachine.CreateSubKey(mcs_RegKey)
         ' LastForm makes the main window reopen frmCtgMain at start. Open depends on this when it
         ' takes the single MDI child.
         l_Key.SetValue("LastForm", "frmCtgMain")
      End Using
      Using l_Key = Registry.LocalMachine.CreateSubKey(mcs_RegKey & "\Options")
         ' All four options start at "no" so every test begins from one layout. A test that needs
         ' camera data, custom data or subjects turns its option to "yes" before calling Open,
         ' because the window reads the options as it loads.
         For Each s_Option In {"ShowHelpAtStartup", "ShowCameraData", "ShowCustomData", "UseImageSubjects"}
            l_Key.SetValue(s_Option, "no")
         Next
      End Using
   End Sub

   ''' <summary>
   ''' The timer is disposed first, so no queued answer can fire against forms that are being torn
   ''' down.
   ''' </summary>
   Public Sub Dispose() Implements IDisposable.Dispose
      If mo_Timer IsNot Nothing Then mo_Timer.Dispose()
      ' The main window goes before the catalogue file is deleted. Catalogue opens its connections
      ' with pooling off, so its own queries keep no handle on the file.
      If mo_Main IsNot Nothing Then mo_Main.Dispose()
      ' The commercial flag is shared, and Open(True) sets it. Resetting it stops it leaking into
      ' the next test in the same process.
      Global.PhotoCat.PC_Main.gb_IsCommercial = False
      ' Passing False means a missing key raises no error. The whole tree is removed and then
      ' rebuilt from the snapshot, which drops anything the test added.
      Registry.LocalMachine.DeleteSubKeyTree(mcs_RegKey, False)
      If mo_Saved IsNot Nothing Then Restore(mcs_RegKey, mo_Saved)
      IO.File.Delete(ms_File)
      IO.Directory.Delete(ms_Folder, True)
   End Sub

   ' The registry as it stood before the test, put back after it.
   Private Shared Function Snapshot(ByVal s_Key As String) As XElement
      ' Each key is read recursively: its values become Value elements, and each subkey becomes a
      ' Sub element that wraps the Snapshot of its path.
      Using l_Key = Registry.LocalMachine.OpenSubKey(s_Key)
         If l_Key Is Nothing Then Return Nothing
         ' Each value is kept as element text, so Restore writes every value back as a string. For
         ' example, a numeric value of 1 comes back as the string "1".
         Return New XElement("Key", l_Key.GetValueNames.Select(Function(n) New XElement("Value", New XAttribute("Name", n), l_Key.GetValue(n))),
                             l_Key.GetSubKeyNames.Select(Function(n) New XElement("Sub", New XAttribute("Name", n), Snapshot(s_Key & "\" & n))))
      End Using
   End Function

   Private Shared Sub Restore(ByVal s_Key As String, ByVal o_Saved As XElement)
      ' CreateSubKey opens the key, or creates it if it is missing. The key's values are written
      ' first, then each saved subkey is restored under its own path.
      Using l_Key = Registry.LocalMachine.CreateSubKey(s_Key)
         For Each l_Value In o_Saved.Elements("Value")
            l_Key.SetValue(l_Value.@Name, l_Value.Value)
         Next
      End Using
      For Each l_Sub In o_Saved.Elements("Sub")
         ' Each Sub element holds the Key element that Snapshot returned for that subkey.
         Restore(s_Key & "\" & l_Sub.@Name, l_Sub.Element("Key"))
      Next
   End Sub

   ''' <summary>
   ''' Pending answers run first in, first out. Each pairs the window to wait for with the action
   ''' that works it. An answer is tried only after every earlier answer has been used, so answers
   ''' must be queued in the order their dialogs appear. The tests then assert that the queue is
   ''' empty, which shows every expected dialog did appear.
   ''' </summary>
   Private mo_Answers As New Queue(Of KeyValuePair(Of String, Action(Of Form)))
   ''' <summary>
   ''' This Windows Forms timer ticks only while messages are pumped, that is, inside a modal
   ''' dialog's loop or DoEvents. That is how a dialog opened by PerformClick gets answered while
   ''' PerformClick is still blocked.
   ''' </summary>
   Private mo_Timer As Timer

   ' Answers the dialogs to come, in this order, as the user would: once the window s_Form (its
   ' name, its caption or its type) is open, o_Answer works it.
   Private Sub Answer(ByVal s_Form As String, ByVal o_Answer As Action(Of Form))
      mo_Answers.Enqueue(New KeyValuePair(Of String, Action(Of Form))(s_Form, o_Answer))
      ' Only the first call creates the timer. Later calls just add to the queue that the one
      ' timer serves.
      If mo_Timer IsNot Nothing Then Exit Sub
      mo_Timer = New Timer With {.Interval = 100}
      AddHandler mo_Timer.Tick,
         Sub()
            ' Ticks with nothing queued do nothing, so the timer can run for the whole test.
            If mo_Answers.Count = 0 Then Exit Sub
            Dim s_Next = mo_Answers.Peek.Key
            ' OpenForms is walked from the last opened form, so the newest matching window,
            ' usually the modal one on top, gets the answer. Only visible forms count, so a form
            ' that is built but not yet shown is not worked too early.
            For Each l_Form In Application.OpenForms.Cast(Of Form).Reverse
               ' A window matches by its Name, its caption or its type name. Designer forms such
               ' as frmDataList match by name, and message boxes match by caption, such as
               ' "Invalid Licence".
               If l_Form.Visible And (l_Form.Name = s_Next Or l_Form.Text = s_Next Or l_Form.GetType.Name = s_Next) Then
                  ' Dequeue runs before Invoke. If the action opens the next dialog, whose modal
                  ' loop ticks this timer again, the following answer is already at the head of
                  ' the queue. The auto-load chain of options, magnifier size and overwrite
                  ' dialogs depends on this.
                  mo_Answers.Dequeue.Value.Invoke(l_Form)
                  ' Only one answer is used per tick, even when several windows match.
                  Exit Sub
               End If
            Next
         End Sub
      mo_Timer.Start()
   End Sub

   ' The answer that fills the dialog's boxes (name, text, ...), ticks its check and radio boxes
   ' (name, "checked") and presses the button s_Button (its name, or its caption).
   Private Shared Function Press(ByVal s_Button As String, ByVal ParamArray s_Fields() As String) As Action(Of Form)
      ' The fields come in pairs of control name and value. The loop steps by two up to Length -
      ' 2, so a trailing unpaired item is ignored.
      Return Sub(l_Form)
                For i = 0 To s_Fields.Length - 2 Step 2
                   ' The search covers all nested controls and takes the first match with that
                   ' name.
                   Dim l_Field = l_Form.Controls.Find(s_Fields(i), True)(0)
                   ' The value "checked" on a check box or radio button sets Checked through late
                   ' binding, because ButtonBase itself has no Checked property. Any other
                   ' control, or any other value, sets Text.
                   If TypeOf l_Field Is ButtonBase And s_Fields(i + 1) = "checked" Then
                      CallByName(l_Field, "Checked", CallType.Let, True)
                   Else
                      l_Field.Text = s_Fields(i + 1)
                   End If
                Next
                ' The button is looked up by name first. Failing that, it is looked up by caption
                ' with the mnemonic ampersand removed, so "&Open" matches "Open". This covers
                ' message box and file dialog buttons whose names are not known.
                Dim l_Buttons = l_Form.Controls.Find(s_Button, True).OfType(Of Button).ToList
                If l_Buttons.Count = 0 Then l_Buttons = Descendants(l_Form).OfType(Of Button).Where(Function(b) b.Text.Replace("&", "") = s_Button).ToList
                l_Buttons(0).PerformClick()
             End Sub
   End Function

   Private Shared Function Descendants(ByVal l_Control As Control) As IEnumerable(Of Control)
      ' Walks depth first and lists each control before its children. Controls.Find cannot be used
      ' here because it needs a name.
      Return l_Control.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(Descendants(c)))
   End Function

   ' PhotoCat started as a user starts it: its licence warning answered, the catalogue window
   ' reopened. For the features of a commercial licence the flag that the licence sets is set, and
   ' the window is opened from the toolbar.
   Private Function Open(Optional ByVal b_Commercial As Boolean = False) As Form
      ' The unregistered program shows "Invalid Licence" while it starts. This answer is queued
      ' first so it is used during Show.
      Answer("Invalid Licence", Press("OK"))
      ' For a commercial run, LastForm is removed so no window reopens at start. The window is
      ' then opened from the toolbar after the flag is set, so it is built with the commercial
      ' features. The constructor wrote the value, so DeleteValue finds it.
      If b_Commercial Then Registry.LocalMachine.CreateSubKey(mcs_RegKey).DeleteValue("LastForm")
      mo_Main = New Global.PhotoCat.PhotoCat
      mo_Main.Show()
      ' DoEvents lets the startup messages run: the licence box is answered and the last form is
      ' reopened before the MDI child is taken.
      Application.DoEvents()
      If b_Commercial Then
         Global.PhotoCat.PC_Main.gb_IsCommercial = True
         Toolbar("Images")
      End If
      ' Single fails unless exactly one MDI child is open. This is why the commercial path opens
      ' the window only once, from the toolbar.
      mo_Ctg = mo_Main.MdiChildren.Single()
      Return mo_Ctg
   End Function

   ' A control or menu of the main window.
   Private Function M(Of T)(ByVal s_Name As String) As T
      ' Reads a non-public instance property of the main window by name. A wrong name returns no
      ' property, and the call then fails with a null reference.
      Return CType(mo_Main.GetType.GetProperty(s_Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(mo_Main), T)
   End Function

   ' A message sent to the catalogue window as another window sends it, through the main window.
   Private Sub Send(ByVal i_Message As Integer, ByVal s_Params As String)
      ' The main window is both the sender and the controller, as it is when it relays messages
      ' between its children.
      Dim l_Notify As New AppFrame.AF_Notify(mo_Main, mo_Main) With {.Message = i_Message, .Params = s_Params}
      CType(mo_Main, Global.PhotoCat.PhotoCat).Notify(l_Notify)
   End Sub

   ''' <summary>
   ''' Lookup is by the form's own property rather than Controls.Find. Find would also return a
   ''' control of the same name inside one of the user controls.
   ''' </summary>
   Private Function C(Of T As Control)(ByVal s_Name As String) As T
      ' The form's own control of that name (the user controls hold names such as tcMain too).
      Return CType(mo_Ctg.GetType.GetProperty(s_Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(mo_Ctg), T)
   End Function

   ' Locations: region "Europe" with France (Paris under it) and Spain.
   Private Const mcs_Locations As String =
      "INSERT INTO PC_DTNodes(TreeID, ID, ParentID, Label, SqncNum, Generation, SubTree, Data) VALUES" &
      "(1, 1, 0, 'Europe', 0, 0, 1, ''), (1, 2, 1, 'France', 1, 1, 1, ''), (1, 3, 2, 'Paris', 2, 2, 1, ''), (1, 4, 1, 'Spain', 3, 1, 1, '')"

   ' Types s_Text into the box and leaves it, as a user does, so that its checks and loads run.
   Private Sub Enter(ByVal s_Name As String, ByVal s_Text As String)
      ' Focus goes to the box, the text is set, then focus moves to txtNotes, or to txtTitle when
      ' the box is txtNotes. Leaving the box raises its leave and validation handlers. DoEvents
      ' then lets any posted work finish before the test reads the result.
      Dim l_Box = C(Of Control)(s_Name)
      l_Box.Focus()
      l_Box.Text = s_Text
      C(Of Control)(If(s_Name = "txtNotes", "txtTitle", "txtNotes")).Focus()
      Application.DoEvents()
   End Sub

   Private Function Rows(ByVal s_SQL As String) As String
      ' Fields are joined by commas and rows by spaces, so two rows read like
      ' "5,Harbour,3,2020-03-03 7,Market,4,2020-03-03". No rows gives "".
      Return String.Join(" ", Catalogue.Table(ms_File, s_SQL).Rows.Cast(Of System.Data.DataRow).Select(Function(r) String.Join(",", r.ItemArray)))
   End Function

   ' A new image numbered s_Num with a title, date, location and keywords, saved with OK.
   Private Sub SaveNew(ByVal s_Num As String, ByVal s_Title As String, ByVal i_Location As Integer, ByVal s_Words As String)
      ' Entering the number first loads or starts the record. The title, date, location (a node of
      ' mcs_Locations, such as 3 for Paris) and keywords are then filled in, and OK saves.
      Enter("txtINum", s_Num)
      Enter("txtTitle", s_Title)
      Enter("txtDate", "03 Mar 2020")
      C(Of DataTree.DataTree)("dtLocations").ValueSet(CStr(i_Location), True)
      C(Of DataWords.DataWords)("dwKeywords").Words = s_Words
      C(Of Button)("btnOK").PerformClick()
   End Sub

   <Fact>
   Public Sub OpeningTheWindowFillsTheLookupsTheTreesAndTheCustomData()
      ' The location tree and one custom data set are seeded before Open, and the three options
      ' are turned on. The window reads both the data and the options as it loads.
      Catalogue.Run(ms_File, mcs_Locations & "; INSERT INTO PC_CustomDataSets(Label, CDSTypeID) VALUES('Agency', 1)")
      Using l_Key = Registry.LocalMachine.CreateSubKey(mcs_RegKey & "\Options")
         l_Key.SetValue("ShowCustomData", "yes")
         l_Key.SetValue("UseImageSubjects", "yes")
         l_Key.SetValue("ShowCameraData", "yes")
      End Using
      Open()

      Assert.Equal("frmCtgMain", mo_Ctg.Name)
      ' These lookup counts are the rows that PhotoCat.sql seeds. The messages test adds one film
      ' speed and then expects dcASA to hold 10.
      Assert.Equal(9, C(Of DataCombo.DataCombo)("dcASA").Items.Count)
      Assert.Equal(5, C(Of DataCombo.DataCombo)("dcMeterSettings").Items.Count)
      Assert.Equal({"Locations", "Subjects"}, C(Of TabControl)("tcTrees").TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
      ' The tree is set to Paris, node 3, and read back. This shows that the Locations tree was
      ' loaded with mcs_Locations.
      C(Of DataTree.DataTree)("dtLocations").ValueSet("3", True)
      Assert.Equal(3, C(Of DataTree.DataTree)("dtLocations").ValueGet())
      Assert.Equal({"Camera Details", "Custom Details"}, C(Of TabControl)("tcMain").TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
      ' Both Enabled states are joined into one string so that a single assertion shows both
      ' buttons. The seeded set must enable Change and Remove.
      Assert.Equal("True True", C(Of Button)("btnCustomData_Change").Enabled & " " & C(Of Button)("btnCustomData_Remove").Enabled)
   End Sub

   <Fact>
   Public Sub ANewImageIsSavedWithItsKeywordsReadBackByNumberAndSteppedThrough()
      ' Two images are saved with different locations. The assertions then read them back from the
      ' database and from the window.
      Catalogue.Run(ms_File, mcs_Locations)
      Open()
      SaveNew("5", "Harbour", 3, "boats harbour")
      SaveNew("7", "Market", 4, "stalls")

      Assert.Equal("5,Harbour,3,2020-03-03 7,Market,4,2020-03-03", Rows("SELECT ImageNum, Title, LcnID, substr(ImageDate, 1, 10) FROM PC_Images ORDER BY ImageNum"))
      ' upper() keeps the check independent of how the index stores case. The three words come
      ' from two images.
      Assert.Equal("BOATS HARBOUR STALLS", Rows("SELECT upper(IndexWord) FROM PC_DWKeywords ORDER BY IndexWord"))
      ' Entering an existing number loads that image and its title, date, location node and
      ' keywords.
      Enter("txtINum", "5")
      Assert.Equal("Harbour", C(Of Control)("txtTitle").Text)
      Assert.Equal("03 Mar 2020", C(Of Control)("txtDate").Text)
      Assert.Equal(3, C(Of DataTree.DataTree)("dtLocations").ValueGet())
      Assert.Equal("boats harbour", C(Of DataWords.DataWords)("dwKeywords").Words)
      ' Next and Previous step through images in number order, 5 to 7 and back.
      C(Of Button)("btnNext").PerformClick()
      Assert.Equal("7", C(Of Control)("txtINum").Text)
      Assert.Equal("Market", C(Of Control)("txtTitle").Text)
      C(Of Button)("btnPrevious").PerformClick()
      Assert.Equal("Harbour", C(Of Control)("txtTitle").Text)
      ' The title is changed without saving. Refresh must reload the stored "Harbour" and discard
      ' the change.
      C(Of Control)("txtTitle").Text = "Changed"
      C(Of Button)("btnRefresh").PerformClick()
      Assert.Equal("Harbour", C(Of Control)("txtTitle").Text)
   End Sub

   <Fact>
   Public Sub ANewImageSavedAsNewIsFoundByAKeywordSearch()
      Catalogue.Run(ms_File, mcs_Locations)
      ' The search window hosts a LogiBox, so its licence is granted here in addition to the
      ' constructor's.
      Licences.Grant(GetType(LogiBox.LogiBox))
      Open()
      ' The number "new" leaves the window to choose the image's number. The search for both
      ' keywords must then return exactly that one image.
      SaveNew("new", "Market", 4, "stalls market")
      Toolbar("Search")
      ' The search window is the active MDI child right after the toolbar click.
      Dim l_Search = mo_Main.ActiveMdiChild
      l_Search.Controls.Find("txtKeywords", True)(0).Text = "stalls market"
      CType(l_Search.Controls.Find("btnSearch", True)(0), Button).PerformClick()

      Assert.Equal(1, CType(l_Search.Controls.Find("dgResults", True)(0), DataGrid.DataGrid).Rows)
   End Sub

   <Fact>
   Public Sub AnImageWithoutCustomDataLoadedAfterOneWithItShowsAndSavesNone()
      ' Set 1 is given two values, with CDIDs 1 and 2.
      Catalogue.Run(ms_File, mcs_Locations & "; INSERT INTO PC_CustomDataSets(Label, CDSTypeID) VALUES('Agency', 1); INSERT INTO PC_CustomData(CDSID, DataValue) VALUES(1, 'AP'), (1, 'Reuters')")
      Using l_Key = Registry.LocalMachine.CreateSubKey(mcs_RegKey & "\Options")
         l_Key.SetValue("ShowCustomData", "yes")
      End Using
      Open()
      SaveNew("5", "Harbour", 3, "")
      SaveNew("6", "Market", 3, "")
      ' Image 5 is linked to the second value directly in the database, after both saves. This
      ' clears any links that the saves made.
      Catalogue.Run(ms_File, "DELETE FROM PC_CustomImageData; INSERT INTO PC_CustomImageData(ImageNum, CDID) VALUES(5, 2)")
      Enter("txtINum", "5")
      ' The custom data panel holds exactly one combo, for the one set.
      Dim l_Field = Descendants(C(Of Control)("dpCustomData")).OfType(Of DataCombo.DataCombo).Single
      Assert.Equal("Reuters", l_Field.ItemText())
      ' Loading image 6, which has no link, right after image 5 must clear the combo.
      Enter("txtINum", "6")
      Assert.Equal("", l_Field.ItemText())
      C(Of Button)("btnOK").PerformClick()

      ' Saving image 6 must not carry over image 5's value, so only the 5,2 link remains.
      Assert.Equal("5,2", Rows("SELECT ImageNum, CDID FROM PC_CustomImageData"))
   End Sub

   <Fact>
   Public Sub AnImageAbove100IsRefusedWhileUnregistered()
      Catalogue.Run(ms_File, mcs_Locations)
      Open()
      ' Open has already used its own licence answer. This second one must be used by the refusal
      ' of number 101, and the empty queue below proves that the box appeared.
      Answer("Invalid Licence", Press("OK"))
      Enter("txtINum", "101")

      Assert.Empty(mo_Answers)
      Assert.NotEqual("New Image", C(Of Control)("txtTitle").Text)
      ' The refused number must leave the images table empty.
      Assert.Equal("", Rows("SELECT ImageNum FROM PC_Images"))
   End Sub

   ' A picture file made by the test: a JPEG of i_Width x 30 pixels in the test's folder.
   Private Function Picture(ByVal s_Name As String, Optional ByVal i_Width As Integer = 40) As String
      ' The bitmap is always saved in JPEG format, whatever extension the name carries. For
      ' example, "Harbour.png" holds JPEG data.
      Dim s_File = IO.Path.Combine(ms_Folder, s_Name)
      Using l_Bitmap As New Drawing.Bitmap(i_Width, 30)
         l_Bitmap.Save(s_File, Drawing.Imaging.ImageFormat.Jpeg)
      End Using
      Return s_File
   End Function

   <Fact>
   Public Sub AutoLoadCataloguesTheFolderPromptsBeforeOverwritingAndListsTheBadFile()
      Catalogue.Run(ms_File, mcs_Locations)
      ' Two real pictures, one with an upper-case extension, and a text file named like a picture.
      ' The text file is the one expected in the error list.
      Picture("IMG_0003.jpg")
      Picture("IMG_0004.JPG")
      IO.File.WriteAllText(IO.Path.Combine(ms_Folder, "IMG_0005.jpg"), "no picture")
      Using l_Key = Registry.LocalMachine.CreateSubKey(mcs_RegKey)
         l_Key.SetValue("LastAutoLoadFolder", ms_Folder)
      End Using
      Open()
      ' Image 4 exists before the run, so the file numbered 4 by its name meets an existing image
      ' and the overwrite options come up.
      SaveNew("4", "Kept", 3, "")
      ' The error list is captured inside the answer, because pressing btnClose closes that form
      ' before the assertions run.
      Dim s_Errors As String = ""
      ' The answers are queued in the order the dialogs open: folder browser, load options,
      ' magnifier size, overwrite options, then the error list.
      Answer("Browse For Folder", Press("OK"))
      Answer("frmAutoLoadOptions", Sub(f)
                                      ' Two presses on one form within one answer: Select All
                                      ' first, then OK with the numbering and check box options
                                      ' ticked.
                                      Press("btnSelectAll")(f)
                                      Press("btnOK", "rbINOFromName", "checked", "chkUFN", "checked")(f)
                                   End Sub)
      Answer("frmSelectMagnifierSize", Press("btnOK"))
      Answer("frmOverwriteOptions", Press("btnOK", "rbOWYesAndPrompt", "checked"))
      Answer("frmDataList", Sub(f)
                               s_Errors = CType(f.Controls.Find("dgData", True)(0), DataGrid.DataGrid).GetXML(-1, False, "Data").OuterXml
                               Press("btnClose")(f)
                            End Sub)
      ' The location is chosen before the run, so every loaded image gets LcnID 3.
      C(Of DataTree.DataTree)("dtLocations").ValueSet("3", True)
      C(Of Button)("btnAutoLoad").PerformClick()

      Assert.Empty(mo_Answers)
      ' Image 3 takes its title from its file name. Image 4 keeps the title "Kept" while taking
      ' the new file's path. No image 5 is stored, because its thumbnail failed.
      Assert.Equal("3,IMG_0003,3 4,Kept,3", Rows("SELECT ImageNum, Title, LcnID FROM PC_Images ORDER BY ImageNum"))
      Assert.Equal(IO.Path.Combine(ms_Folder, "IMG_0004.JPG"), Rows("SELECT ImagePath FROM PC_Images WHERE ImageNum = 4"))
      Assert.Contains("IMG_0005.jpg", s_Errors)
      Assert.Contains("thumbnail load failed", s_Errors)
      ' After the run the button caption returns to "Auto Load". It reads "Abort" while a run is
      ' in progress.
      Assert.Equal("Auto Load", C(Of Button)("btnAutoLoad").Text)
   End Sub

   ' The image file picked with the "..." button: its name typed into the file dialog, a size chosen.
   Private Sub PickImage(ByVal s_Picture As String)
      ' The file name box is taken to be the first combo whose type is exactly ComboBox and whose
      ' text is empty. The exact type check skips derived combo classes.
      Answer("Select Image File", Sub(f)
                                     Descendants(f).OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) And c.Text = "").Text = s_Picture
                                     Press("Open")(f)
                                  End Sub)
      ' Both answers are queued before the click, because the click blocks inside the file
      ' dialog's modal loop.
      Answer("frmSelectMagnifierSize", Press("btnOK"))
      C(Of Button)("btnFindImage").PerformClick()
   End Sub

   <Fact>
   Public Sub PickingTheImageFileFillsInItsFactsAndVolume()
      Catalogue.Run(ms_File, mcs_Locations)
      ' A width of 64, not the default 40, shows that the width is read from the file itself.
      Dim s_Picture = Picture("Dunes.jpg", 64)
      Open()
      Enter("txtINum", "new")
      PickImage(s_Picture)

      Assert.Empty(mo_Answers)
      Assert.Equal(s_Picture, C(Of Control)("txtIPath").Text)
      Assert.Equal("64 30", C(Of Control)("txtWidth").Text & " " & C(Of Control)("txtHeight").Text)
      Assert.Equal(CStr(New IO.FileInfo(s_Picture).Length), C(Of Control)("txtSize").Text)
      ' The size must equal the file's byte length, and the volume must be what AF_Utils.GetVolume
      ' reports for the path.
      Assert.Equal(AppFrame.AF_Utils.GetVolume(s_Picture), C(Of Control)("txtIVolume").Text)
   End Sub

   <Fact>
   Public Sub ExportCopiesTheImageFileToTheChosenFolder()
      Catalogue.Run(ms_File, mcs_Locations)
      ' The export folder is stored as LastExportFolder, so the folder browser opens on it and OK
      ' accepts it.
      Dim s_Out = IO.Directory.CreateDirectory(IO.Path.Combine(ms_Folder, "out")).FullName
      Using l_Key = Registry.LocalMachine.CreateSubKey(mcs_RegKey)
         l_Key.SetValue("LastExportFolder", s_Out)
      End Using
      Open()
      Enter("txtINum", "5")
      PickImage(Picture("Harbour.png"))
      C(Of DataTree.DataTree)("dtLocations").ValueSet("3", True)
      C(Of Button)("btnOK").PerformClick()
      Answer("Browse For Folder", Press("OK"))
      Answer("frmExportOptions", Press("btnOK", "rbOriginalFile", "checked"))
      C(Of Button)("btnExport").PerformClick()

      Assert.Empty(mo_Answers)
      ' The picture named .png holds JPEG data, and the original-file export is expected to appear
      ' under a .jpg name.
      Assert.True(IO.File.Exists(IO.Path.Combine(s_Out, "Harbour.jpg")))
   End Sub

   <Fact>
   Public Sub DeletingALocationMovesItsImagesAndARegionInUseIsKept()
      Catalogue.Run(ms_File, mcs_Locations)
      Open()
      SaveNew("5", "Harbour", 3, "")
      ' The tree's first child is its tab control. Tab and tree menus are used by position: the
      ' test relies on item 2 of the tab menu and item 4 of the tree menu.
      Dim l_Tabs = CType(C(Of DataTree.DataTree)("dtLocations").Controls(0), TabControl)
      ' The first delete, made from the tab's menu, only shows a box that is answered OK. The rows
      ' asserted below show Europe, the region, still present.
      Answer("Location Delete", Press("OK"))
      l_Tabs.ContextMenu.MenuItems(2).PerformClick()
      C(Of DataTree.DataTree)("dtLocations").ValueSet("3", True)
      Answer("Location Delete", Press("Yes"))
      ' With Paris selected, the tree's own menu deletes it after the Yes confirmation.
      l_Tabs.SelectedTab.Controls(0).ContextMenu.MenuItems(4).PerformClick()

      Assert.Empty(mo_Answers)
      Assert.Equal("1,Europe 2,France 4,Spain", Rows("SELECT ID, Label FROM PC_DTNodes WHERE TreeID = 1 ORDER BY ID"))
      ' Image 5 moves from Paris, node 3, to France, node 2, the deleted node's parent.
      Assert.Equal("5,2", Rows("SELECT ImageNum, LcnID FROM PC_Images"))
   End Sub

   <Fact>
   Public Sub MessagesFromOtherWindowsShowAnImageReloadFilmSpeedsAndToggleTheOptions()
      Catalogue.Run(ms_File, mcs_Locations)
      Open()
      SaveNew("5", "Harbour", 3, "")
      SaveNew("6", "Market", 3, "")
      ' A message relayed through the main window loads image 5 into the catalogue window.
      Send(17, "<Data ImageNum=""5"" />")
      Assert.Equal("Harbour", C(Of Control)("txtTitle").Text)

      ' Camera data starts as "no", so the first click adds the Camera Details tab and the second
      ' click, below, removes it.
      M(Of MenuItem)("mnuOptions_CameraData").PerformClick()
      Assert.True(C(Of TabControl)("tcMain").TabPages.Contains(C(Of TabPage)("tpCameraDetails")))
      Catalogue.Run(ms_File, "INSERT INTO PC_FilmSpeeds(Description) VALUES('6400')")
      ' After one more film speed row is inserted, this message goes straight to the catalogue
      ' form and must reload dcASA from 9 to 10 items.
      CType(mo_Ctg, AppFrame.AF_TemplateForm).Notify(New AppFrame.AF_Notify(mo_Main, mo_Main) With {.Message = 13, .Params = "<Data DataType=""4"" />"})
      Assert.Equal(10, C(Of DataCombo.DataCombo)("dcASA").Items.Count)
      ' Subjects starts as "no", so one click adds the Subjects tab beside Locations.
      M(Of MenuItem)("mnuOptions_Subjects").PerformClick()
      Assert.Equal({"Locations", "Subjects"}, C(Of TabControl)("tcTrees").TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
      M(Of MenuItem)("mnuOptions_CameraData").PerformClick()
      Assert.False(C(Of TabControl)("tcMain").TabPages.Contains(C(Of TabPage)("tpCameraDetails")))
   End Sub

   <Fact>
   Public Sub TheFieldChecksRefuseABadDateLettersInNumbersAndAnEmptyRating()
      Catalogue.Run(ms_File, mcs_Locations)
      Open()
      Enter("txtINum", "new")
      ' The impossible date is refused, and the refusal shows on the main window's status bar.
      Enter("txtDate", "31 Feb 2020")
      Assert.Equal("Invalid date", M(Of StatusBar)("sbrMain").Text)
      Enter("txtDate", "01 Feb 2020")
      Enter("txtRating", "")
      Assert.Equal("Invalid rating", M(Of StatusBar)("sbrMain").Text)
      Enter("txtRating", "70")
      ' OnKeyPress is protected, so it is invoked by reflection. The digit and the backspace,
      ' ChrW(8), pass with Handled False, and the letter is refused with Handled True.
      Dim l_Keys = {New KeyPressEventArgs("7"c), New KeyPressEventArgs("x"c), New KeyPressEventArgs(ChrW(8))}
      For Each l_Key In l_Keys
         GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(C(Of Control)("txtINum"), {l_Key})
      Next
      Assert.Equal({False, True, False}, l_Keys.Select(Function(k) k.Handled))
   End Sub

   <Fact>
   Public Sub ChoosingAFilmSetsItsSpeed()
      ' Film 1 refers to speed row 6.
      Catalogue.Run(ms_File, mcs_Locations & "; INSERT INTO PC_Manufacturers(MfrDsc) VALUES('Kodak'), ('Fuji'); INSERT INTO PC_Films(MfrID, FilmDsc, FSpeedID) VALUES(1, 'Tri-X', 6), (2, 'Velvia', 2)")
      Using l_Key = Registry.LocalMachine.CreateSubKey(mcs_RegKey & "\Options")
         l_Key.SetValue("ShowCameraData", "yes")
      End Using
      Open()
      Enter("txtINum", "new")
      ' ScrollTo selects the film by its FilmID. The ASA combo must then follow to speed row 6,
      ' whose description is "400", and the status bar must report the change.
      C(Of DataCombo.DataCombo)("dcFilm").ScrollTo("FilmID", "1")

      Assert.Equal("400", C(Of DataCombo.DataCombo)("dcASA").ItemData("Description", -1))
      Assert.Equal("Film Speed has changed.", M(Of StatusBar)("sbrMain").Text)
   End Sub

   <Fact>
   Public Sub MaintainingALookupListReloadsItsComboInItsOwnFormat()
      Catalogue.Run(ms_File, mcs_Locations & "; INSERT INTO PC_Manufacturers(MfrDsc) VALUES('Nikon'); INSERT INTO PC_CameraTypes(MfrID, CmrTypeDsc) VALUES(1, 'F5');" &
                    "INSERT INTO PC_Cameras(CmrTypeID, SerialNo) VALUES(1, '3021')")
      Using l_Key = Registry.LocalMachine.CreateSubKey(mcs_RegKey & "\Options")
         l_Key.SetValue("ShowCameraData", "yes")
      End Using
      Open()
      ' The creators grid gets a new last row, its column 1 is filled in and OK is pressed. The
      ' new name must reach both the table and dcCreators.
      Answer("frmGeneralDataMaint", Sub(f)
                                       Press("btnNew")(f)
                                       Dim l_Grid = CType(f.Controls.Find("dgGeneralData", True)(0), DataGrid.DataGrid)
                                       l_Grid.CellText(l_Grid.Rows - 1, 1) = "Ansel Adams"
                                       Press("btnOK")(f)
                                    End Sub)
      C(Of Button)("btnMaintCreator").PerformClick()
      ' The cameras maintenance window is closed with OK and no edits. dcCameras is then reloaded
      ' in its own format: manufacturer, camera type and serial number joined by spaces.
      Answer("frmGeneralDataMaint", Press("btnOK"))
      C(Of Button)("btnMaintCameras").PerformClick()

      Assert.Empty(mo_Answers)
      Assert.Equal("Ansel Adams", Rows("SELECT Name FROM PC_ImageCreators"))
      Assert.Contains("Ansel Adams", C(Of DataCombo.DataCombo)("dcCreators").Items.Cast(Of String))
      Assert.Equal({"Nikon F5 3021"}, C(Of DataCombo.DataCombo)("dcCameras").Items.Cast(Of String))
   End Sub

   ' The answer that picks the first row of a frmDataList and presses OK.
   Private Shared Sub PickFirst(ByVal l_Form As Form)
      ' The grid's first row is selected before OK, since the list acts on the selected row.
      CType(l_Form.Controls.Find("dgData", True)(0), DataGrid.DataGrid).SelectedIndex = 0
      Press("btnOK")(l_Form)
   End Sub

   <Fact>
   Public Sub ACustomDataSetIsMadeGivenValuesRenamedAndRemoved()
      Catalogue.Run(ms_File, mcs_Locations)
      Using l_Key = Registry.LocalMachine.CreateSubKey(mcs_RegKey & "\Options")
         l_Key.SetValue("ShowCustomData", "yes")
      End Using
      Open()
      ' The input box supplies the new set's label. The set must then appear both in the table and
      ' as a label in the custom data panel.
      Answer("AF_InputBox", Press("btnOK", "txtInput", "Agency"))
      C(Of Button)("btnCustomData_New").PerformClick()
      Assert.Equal("Agency", Rows("SELECT Label FROM PC_CustomDataSets"))
      Assert.Contains("Agency", Descendants(C(Of Control)("dpCustomData")).OfType(Of Label).Select(Function(l) l.Text))

      Answer("frmGeneralDataMaint", Sub(f)
                                       Press("btnNew")(f)
                                       Dim l_Grid = CType(f.Controls.Find("dgGeneralData", True)(0), DataGrid.DataGrid)
                                       l_Grid.CellText(l_Grid.Rows - 1, 2) = "Magnum"
                                       Press("btnOK")(f)
                                    End Sub)
      ' The panel's value button is the first button with a Tag set. Its maintenance grid takes
      ' the new value in column 2.
      Descendants(C(Of Control)("dpCustomData")).OfType(Of Button).First(Function(b) b.Tag IsNot Nothing).PerformClick()
      Assert.Equal("Magnum", Rows("SELECT DataValue FROM PC_CustomData"))

      ' Change takes three answers in order: pick the set, type the new label, confirm.
      Answer("frmDataList", AddressOf PickFirst)
      Answer("AF_InputBox", Press("btnOK", "txtInput", "Press agency"))
      Answer("Change Custom Data Label", Press("Yes"))
      C(Of Button)("btnCustomData_Change").PerformClick()
      Assert.Equal("Press agency", Rows("SELECT Label FROM PC_CustomDataSets"))

      Answer("frmDataList", AddressOf PickFirst)
      Answer("Remove Custom Data", Press("Yes"))
      ' Remove picks the set and confirms. With no set left, the Change button must be disabled.
      C(Of Button)("btnCustomData_Remove").PerformClick()
      Assert.Empty(mo_Answers)
      Assert.Equal("", Rows("SELECT Label FROM PC_CustomDataSets"))
      Assert.False(C(Of Button)("btnCustomData_Change").Enabled)
   End Sub

   <Fact>
   Public Sub AnImageIsAddedToAChosenPortfolioUntilThePortfolioIsDeleted()
      Catalogue.Run(ms_File, mcs_Locations & "; INSERT INTO PC_Portfolios(PFDsc, Notes) VALUES('Best', '')")
      Open()
      SaveNew("5", "Harbour", 3, "")
      Answer("frmDataList", AddressOf PickFirst)
      ' btnAddToPF0 asks which portfolio to use through the list. btnAddToPF1 then adds the
      ' current image to that portfolio without asking.
      C(Of Button)("btnAddToPF0").PerformClick()
      Assert.Equal("Best", C(Of Label)("lblPF").Text)
      SaveNew("6", "Market", 3, "")
      C(Of Button)("btnAddToPF1").PerformClick()
      ' A second press on the same image must not store a second row. The rows expect one link
      ' each for images 5 and 6.
      C(Of Button)("btnAddToPF1").PerformClick()

      Assert.Empty(mo_Answers)
      Assert.Equal("1,5 1,6", Rows("SELECT PFID, ImageNum FROM PC_PFImages ORDER BY ImageNum"))
      ' A portfolio deletion relayed from another window must hide the quick-add button.
      Send(16, "<Data PFID=""1"" Delete=""Y"" />")
      Assert.False(C(Of Button)("btnAddToPF1").Visible)
   End Sub

   ' A click on the main window's toolbar button s_Tip.
   Private Sub Toolbar(ByVal s_Tip As String)
      ' The toolbar button is found by its tooltip text.
      PressTool(M(Of ToolBar)("tbrMain"), s_Tip)
   End Sub

   <Fact>
   Public Sub LogBookPlusAddsTheImageToTheCurrentLogBookEntryOnceTheWindowIsActivated()
      Catalogue.Run(ms_File, mcs_Locations & "; INSERT INTO PC_LogBooks(Name, Notes) VALUES('Alps', ''); INSERT INTO PC_LBEntries(LBID, EntryNum, Title, EntryDate, Notes) VALUES(1, 1, 'Day one', '2020-03-03 09:00:00', 'Snow')")
      Open()
      SaveNew("5", "Harbour", 3, "")
      ' The log book button stays disabled until the log books window has been opened. Switching
      ' to it and back reactivates the catalogue window, and DoEvents lets that activation run.
      Assert.False(C(Of Button)("btnLogBook").Enabled)
      Toolbar("Log Books")
      Toolbar("Images")
      Application.DoEvents()
      Assert.True(C(Of Button)("btnLogBook").Enabled)
      Answer("Attach To Logbook", Press("Yes"))
      C(Of Button)("btnLogBook").PerformClick()

      Assert.Empty(mo_Answers)
      ' Confirming attaches image 5 to entry 1 of log book 1.
      Assert.Equal("1,1,5", Rows("SELECT LBID, EntryNum, ImageNum FROM PC_LBEImages"))
   End Sub

   <Fact>
   Public Sub SetAsWallpaperSavesTheImageAtTheScreenSizeForTheDesktop()
      Catalogue.Run(ms_File, mcs_Locations)
      ' The wallpaper file, and the user's current WallpaperStyle, are recorded up front, so
      ' Finally can put the desktop back as it was.
      Dim s_Wallpaper = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Zallaro", "PhotoCat", "Wallpaper.bmp")
      Dim b_Had = IO.File.Exists(s_Wallpaper)
      Using l_Desktop = Registry.CurrentUser.CreateSubKey("Control Panel\Desktop")
         Dim o_Style = l_Desktop.GetValue("WallpaperStyle")
         Try
            Open()
            Enter("txtINum", "5")
            PickImage(Picture("Dunes.jpg", 64))
            C(Of DataTree.DataTree)("dtLocations").ValueSet("3", True)
            C(Of Button)("btnOK").PerformClick()
            C(Of Button)("btnSetWP").PerformClick()

            ' The bitmap is disposed within the Try, which releases the file before Finally may
            ' delete it.
            Using l_Bitmap As New Drawing.Bitmap(s_Wallpaper)
               Assert.Equal(Screen.PrimaryScreen.Bounds.Size, l_Bitmap.Size)
            End Using
            ' The wallpaper must be saved at the primary screen's size, and WallpaperStyle must be
            ' "0".
            Assert.Equal("0", l_Desktop.GetValue("WallpaperStyle"))
         Finally
            If o_Style Is Nothing Then l_Desktop.DeleteValue("WallpaperStyle", False) Else l_Desktop.SetValue("WallpaperStyle", o_Style)
            If Not b_Had Then IO.File.Delete(s_Wallpaper)
         End Try
      End Using
   End Sub

   <Fact>
   Public Sub ReleaseDetailsAreSavedDeletedAndLoadedForACommercialLicence()
      Catalogue.Run(ms_File, mcs_Locations)
      Open(True)
      SaveNew("5", "Harbour", 3, "")
      Dim i_Rows = -1
      ' Two copies are saved, then New followed by Delete. The rows expect only copy 1 to remain.
      Answer("frmReleaseDetails", Sub(f)
                                     For Each s_Notes In {"Print for Anna", "Second print"}
                                        Press("btnNew")(f)
                                        Press("btnSave", "txtNotes", s_Notes)(f)
                                     Next
                                     ' New, then Delete with the saved second copy still selected.
                                     Press("btnNew")(f)
                                     Press("btnDelete")(f)
                                     Press("btnClose")(f)
                                  End Sub)
      C(Of Button)("btnReleaseDetails").PerformClick()
      Answer("frmReleaseDetails", Sub(f)
                                     ' The row count is read inside the answer, because the dialog
                                     ' closes before the assertions. The reopened dialog must load
                                     ' back the one stored copy.
                                     i_Rows = CType(f.Controls.Find("dgReleaseDetails", True)(0), DataGrid.DataGrid).Rows
                                     Press("btnClose")(f)
                                  End Sub)
      C(Of Button)("btnReleaseDetails").PerformClick()

      Assert.Empty(mo_Answers)
      Assert.Equal("5,1,Print for Anna", Rows("SELECT ImageNum, CopyNum, Notes FROM PC_IRDetails"))
      Assert.Equal(1, i_Rows)
   End Sub

   ' A right click on the tree tab i_Tab; in the menu that opens the user picks s_Item.
   Private Sub RightClickTab(ByVal i_Tab As Integer, ByVal s_Item As String)
      ' The tab's context menu and the wanted item are both read by property from the catalogue
      ' form.
      Dim l_Menu = CType(mo_Ctg.GetType.GetProperty("mnuRBClick_0", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(mo_Ctg), ContextMenu)
      Dim l_Item = CType(mo_Ctg.GetType.GetProperty(s_Item, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(mo_Ctg), MenuItem)
      ' The timer disposes itself on its first tick, so it fires once. It closes the menu through
      ' the non-public Hide, then clicks the item only if it is enabled. A disabled item, such as
      ' Delete on Locations, leaves the trees unchanged.
      Dim l_Timer As New Timer With {.Interval = 100}
      AddHandler l_Timer.Tick, Sub()
                                  l_Timer.Dispose()
                                  GetType(ContextMenu).GetMethod("Hide", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l_Menu, Nothing)
                                  If l_Item.Enabled Then l_Item.PerformClick()
                               End Sub
      l_Timer.Start()
      Dim l_Tabs = C(Of TabControl)("tcTrees")
      ' The click lands 5 pixels inside the tab's rectangle.
      Dim l_Rect = l_Tabs.GetTabRect(i_Tab)
      ' Posted and pumped, as a click comes from the message loop (Mono's menu runs timers only there).
      Dim b_Done = False
      ' b_Done is set only after OnMouseDown returns, that is, once the menu has closed. The loop
      ' keeps pumping until then.
      l_Tabs.BeginInvoke(Sub()
                            GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l_Tabs, {New MouseEventArgs(MouseButtons.Right, 1, l_Rect.X + 5, l_Rect.Y + 5, 0)})
                            b_Done = True
                         End Sub)
      Do Until b_Done
         Application.DoEvents()
      Loop
   End Sub

   <Fact>
   Public Sub CustomCategoryTreesAreAddedRenamedAndDeletedFromARightClickOnTheirTab()
      Catalogue.Run(ms_File, mcs_Locations)
      Open(True)
      ' The new tree is named together with its sub-tree and node names. The rename below changes
      ' only the name, so the rows keep the sub-tree and node names.
      Answer("frmNewTree", Press("btnOK", "txtName", "Cameras", "txtSubTree", "Make", "txtNode", "Model"))
      RightClickTab(0, "mnu_MVCD_Add")
      Assert.Equal({"Locations", "Cameras"}, C(Of TabControl)("tcTrees").TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
      Answer("frmNewTree", Press("btnOK", "txtName", "Lenses"))
      RightClickTab(1, "mnu_MVCD_ChangeName")
      Assert.Equal("Lenses", C(Of TabControl)("tcTrees").TabPages(1).Text)
      ' TreeID > 3 selects only the trees that a user has added.
      Assert.Equal("Lenses,Make,Model", Rows("SELECT Name, SubTreeName, NodeName FROM PC_DTTrees WHERE TreeID > 3"))
      ' Delete on the Locations tab is disabled, so both tabs remain.
      RightClickTab(0, "mnu_MVCD_Delete")
      Assert.Equal(2, C(Of TabControl)("tcTrees").TabCount)
      Answer("Delete Lenses", Press("Yes"))
      RightClickTab(1, "mnu_MVCD_Delete")

      Assert.Empty(mo_Answers)
      Assert.Equal({"Locations"}, C(Of TabControl)("tcTrees").TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
      Assert.Equal("", Rows("SELECT Name FROM PC_DTTrees WHERE TreeID > 3"))
   End Sub

   ' Stands between the catalogue window and the main window, keeping the messages it sends.
   Public Class Listener
      ''' <summary>
      ''' Each entry is the message number and its params, separated by a space.
      ''' </summary>
      Public Messages As New List(Of String)
      Public Main As Object
      ''' <summary>
      ''' Every message is recorded and then forwarded, so the main window still acts on it. Main is
      ''' typed Object and called late-bound.
      ''' </summary>
      Public Sub Notify(ByRef o_Msg As AppFrame.AF_Notify)
         Messages.Add(o_Msg.Message & " " & o_Msg.Params)
         Main.Notify(o_Msg)
      End Sub
   End Class

   <Fact>
   Public Sub DeletingASubjectRemovesItsImageLinksAndTellsTheSearch()
      Catalogue.Run(ms_File, mcs_Locations & "; INSERT INTO PC_DTNodes(TreeID, ID, ParentID, Label, SqncNum, Generation, SubTree, Data) VALUES" &
                    "(2, 1, 0, 'Nature', 0, 0, 1, ''), (2, 2, 1, 'Birds', 1, 1, 1, ''), (2, 3, 1, 'Trees', 2, 1, 1, '')")
      Using l_Key = Registry.LocalMachine.CreateSubKey(mcs_RegKey & "\Options")
         l_Key.SetValue("UseImageSubjects", "yes")
      End Using
      Open()
      SaveNew("5", "Harbour", 3, "")
      ' Image 5 is linked to subject Birds, node 2 of tree 2, directly in the database.
      Catalogue.Run(ms_File, "INSERT INTO PC_ImageMVCD(ImageNum, TreeID, ID) VALUES(5, 2, 2)")
      Dim l_Listener As New Listener With {.Main = mo_Main}
      ' The listener replaces the catalogue window's controller, so the window's outgoing messages
      ' pass through it.
      CType(mo_Ctg, AppFrame.AF_TemplateForm).Controller = l_Listener
      C(Of TabControl)("tcTrees").SelectedTab = C(Of TabPage)("tpSubjects")
      ' The subject tree sits inside the multi-tree control as its first DataTree child.
      Dim l_Tree = C(Of Control)("mvdtSubjects").Controls.OfType(Of DataTree.DataTree).First
      l_Tree.ValueSet("2", True)
      Answer("Remove Data Tree Entry", Press("Yes"))
      ' Item 4 of the tree's own menu deletes the selected Birds node after the confirmation.
      CType(l_Tree.Controls(0), TabControl).SelectedTab.Controls(0).ContextMenu.MenuItems(4).PerformClick()

      Assert.Empty(mo_Answers)
      Assert.Equal("", Rows("SELECT ImageNum FROM PC_ImageMVCD"))
      Assert.Equal("Nature Trees", Rows("SELECT Label FROM PC_DTNodes WHERE TreeID = 2 ORDER BY SqncNum"))
      ' Besides removing the link and the node, the window must send message 18 naming the
      ' Subjects tree.
      Assert.Contains("18 <Data Tree=""Subjects"" />", l_Listener.Messages)
   End Sub

   ' The Nikon map (one code, 1, in each of its seven sections), named in the registry, and a roll
   ' of 1 May 2004 00:10 with one frame of the given codes; returns the roll's path.
   Private Function NikonFiles(ByVal by_Frame As Byte()) As String
      Dim s_Map = IO.Path.Combine(ms_Folder, "Nikon.map")
      ' Each of the seven map sections is written as the integer 1 (four bytes), the byte 1 and
      ' the value string. BinaryWriter writes that string with its length first.
      Using l_Map As New IO.BinaryWriter(IO.File.Create(s_Map))
         For Each s_Value In {"1/125", "8", "Program", "Spot", "Normal", "50", "400"}
            l_Map.Write(1) : l_Map.Write(CByte(1)) : l_Map.Write(s_Value)
         Next
      End Using
      Dim s_Roll = IO.Path.Combine(ms_Folder, "Roll.nkn")
      Using l_Roll As New IO.BinaryWriter(IO.File.Create(s_Roll))
         ' The roll holds six zero bytes, an unsigned 32-bit number, a length-prefixed film name
         ' and ten zero bytes, followed by the frame's bytes as given.
         l_Roll.Write(New Byte(5) {}) : l_Roll.Write(CUInt(1083334200)) : l_Roll.Write("Tri-X") : l_Roll.Write(New Byte(9) {})
         l_Roll.Write(by_Frame)
      End Using
      Using l_Key = Registry.LocalMachine.CreateSubKey(mcs_RegKey)
         ' The map's path goes into the registry key, where the program looks for it.
         l_Key.SetValue("NikonMapFile", s_Map)
      End Using
      Return s_Roll
   End Function

   ' The answers that pick the roll's file and its first frame.
   Private Sub AnswerWithTheRoll(ByVal s_Roll As String)
      Answer("Select the Nikon Data file", Sub(f)
                                               ' The same file name box lookup as PickImage is
                                               ' used. The frames grid then gets its first row
                                               ' selected before OK.
                                               Descendants(f).OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) And c.Text = "").Text = s_Roll
                                               Press("Open")(f)
                                            End Sub)
      Answer("frmCameraData", Sub(f)
                                 CType(f.Controls.Find("dgFrames", True)(0), DataGrid.DataGrid).SelectedIndex = 0
                                 Press("btnOK")(f)
                              End Sub)
   End Sub

   <Fact>
   Public Sub CameraDataFromANikonDataFileFillsTheFrameAndAddsTheNewLookups()
      ' The film and camera named on the roll are seeded, so the roll must resolve to camera 1 and
      ' film 1.
      Catalogue.Run(ms_File, mcs_Locations & "; INSERT INTO PC_Manufacturers(MfrDsc) VALUES('Kodak'), ('Nikon'); INSERT INTO PC_Films(MfrID, FilmDsc, FSpeedID) VALUES(1, 'Tri-X', 6);" &
                    "INSERT INTO PC_CameraTypes(MfrID, CmrTypeDsc) VALUES(2, 'F5'); INSERT INTO PC_Cameras(CmrTypeID, SerialNo) VALUES(1, '3021')")
      Dim s_Roll = NikonFiles(New Byte() {1, 0, 0, 0, 0, 1, 0, 0, 1, 1, 1, 1, 1, 1, 0, 0})
      Using l_Key = Registry.LocalMachine.CreateSubKey(mcs_RegKey & "\Options")
         l_Key.SetValue("ShowCameraData", "yes")
      End Using
      Open(True)
      Enter("txtINum", "new")
      AnswerWithTheRoll(s_Roll)
      ' The shutter speed and f-stop are not in the catalogue, so each is confirmed as new and
      ' each table gets its one row.
      Answer("New Shutter Speed", Press("Yes"))
      Answer("New fStop", Press("Yes"))
      C(Of Button)("btnSelectData").PerformClick()

      Assert.Empty(mo_Answers)
      Assert.Equal("1,1,6,2004-05-01 00:10:00", Rows("SELECT CmrID, FilmID, FSpeedID, RollDate FROM PC_FilmRolls"))
      Assert.Equal("1/125 8", Rows("SELECT SSDsc FROM PC_ShutterSpeeds") & " " & Rows("SELECT fSDsc FROM PC_fStops"))
      ' Each pair is a combo name and a field, split at the colon. Every combo must show the value
      ' that the map or the roll gives it.
      Assert.Equal({"1/125", "8", "Program", "Spot", "400", "Tri-X"}, {"dcSSpeed:SSDsc", "dcfStop:fSDsc", "dcPMode:Description", "dcMeterSettings:Description", "dcASA:Description", "dcFilm:FilmDsc"}.
                   Select(Function(n) CStr(C(Of DataCombo.DataCombo)(n.Split(":"c)(0)).ItemData(n.Split(":"c)(1), -1))))
      Assert.StartsWith("Frame: 1, ", C(Of Label)("lblFilmInfo").Text)
   End Sub

   <Fact>
   Public Sub CameraDataWithNoFocalLengthLeavesTheLensAsItWas()
      ' Here f-stop 8 already exists, so only the shutter speed is confirmed as new. A lens is
      ' also seeded.
      Catalogue.Run(ms_File, mcs_Locations & "; INSERT INTO PC_Manufacturers(MfrDsc) VALUES('Kodak'), ('Nikon'); INSERT INTO PC_Films(MfrID, FilmDsc, FSpeedID) VALUES(1, 'Tri-X', 6);" &
                    "INSERT INTO PC_CameraTypes(MfrID, CmrTypeDsc) VALUES(2, 'F5'); INSERT INTO PC_Cameras(CmrTypeID, SerialNo) VALUES(1, '3021'); INSERT INTO PC_fStops(fSDsc) VALUES('8');" &
                    "INSERT INTO PC_LensTypes(MfrID, FocalLengthMin, FocalLengthMax, fSIDMin, fSIDMax) VALUES(2, 50, 50, 1, 1); INSERT INTO PC_Lenses(LensTypeID, SerialNo) VALUES(1, '5512')")
      ' The roll's one frame has focal length code 0, which the map does not list.
      Dim s_Roll = NikonFiles(New Byte() {1, 0, 0, 0, 0, 1, 0, 0, 1, 1, 1, 1, 1, 0, 0, 0})
      Registry.LocalMachine.CreateSubKey(mcs_RegKey & "\Options").SetValue("ShowCameraData", "yes")
      Open(True)
      Enter("txtINum", "new")
      AnswerWithTheRoll(s_Roll)
      Answer("New Shutter Speed", Press("Yes"))
      ' The lens index is recorded before loading, so the test can show that an unknown focal
      ' length leaves the lens unchanged.
      Dim i_Lens = C(Of DataCombo.DataCombo)("dcLens").SelectedIndex
      C(Of Button)("btnSelectData").PerformClick()

      Assert.Empty(mo_Answers)
      Assert.Equal("", C(Of Control)("txtFLength").Text)
      Assert.Equal(i_Lens, C(Of DataCombo.DataCombo)("dcLens").SelectedIndex)
      Assert.Equal("1/125 8", CStr(C(Of DataCombo.DataCombo)("dcSSpeed").ItemData("SSDsc", -1)) & " " & CStr(C(Of DataCombo.DataCombo)("dcfStop").ItemData("fSDsc", -1)))
   End Sub

   <Fact>
   Public Sub AbortStopsTheAutoLoadAfterTheImageInHand()
      Catalogue.Run(ms_File, mcs_Locations)
      ' Two pictures with automatic numbering: a run that is not aborted would store both.
      Picture("a.jpg")
      Picture("b.jpg")
      Using l_Key = Registry.LocalMachine.CreateSubKey(mcs_RegKey)
         l_Key.SetValue("LastAutoLoadFolder", ms_Folder)
      End Using
      Open()
      Answer("Browse For Folder", Press("OK"))
      Answer("frmAutoLoadOptions", Sub(f)
                                      Press("btnSelectAll")(f)
                                      Press("btnOK", "rbINOAutoCalc", "checked")(f)
                                   End Sub)
      Answer("frmSelectMagnifierSize", Press("btnOK"))
      ' The user presses Abort while the first image loads.
      AddHandler C(Of DataImage.DataImage)("diThumbnail").RefreshStarted, Sub(s, e) If C(Of Button)("btnAutoLoad").Text = "Abort" Then C(Of Button)("btnAutoLoad").PerformClick()
      C(Of DataTree.DataTree)("dtLocations").ValueSet("3", True)
      C(Of Button)("btnAutoLoad").PerformClick()

      Assert.Empty(mo_Answers)
      Assert.Equal("1", Rows("SELECT COUNT(*) FROM PC_Images"))
      ' After the abort the button must be back to "Auto Load", ready for a new run.
      Assert.Equal("Auto Load", C(Of Button)("btnAutoLoad").Text)
   End Sub

End Class
