' The search window's jobs: frmSearch opened from PhotoCat's toolbar, as a user opens it, on a new
' catalogue that the test fills through PC_DAL; Mono's registry in a temporary folder.
Imports System.Reflection
Imports Microsoft.Win32

''' <summary>
''' xUnit builds a new instance for each test and disposes it afterwards, so every test gets its own
''' catalogue file, a wiped registry key and a fresh PhotoCat window.
''' </summary>
Public Class SearchTests
   Implements IDisposable

   ''' <summary>
   ''' Deleted whole in the constructor and in Dispose, so options and LastForm written by one test
   ''' never reach the next.
   ''' </summary>
   Private Const mcs_Root As String = "Software\Conquest\PhotoCat"
   ''' <summary>
   ''' A new catalogue file per test instance, registered as "Production" in the constructor and
   ''' deleted in Dispose.
   ''' </summary>
   Private ms_File As String = Catalogue.NewFile()
   ''' <summary>
   ''' Writes a test's data straight into that catalogue, before or while the window is open;
   ''' Dispose detaches it before the file is deleted.
   ''' </summary>
   Private mo_DAL As PC_DAL
   Private mo_Main As PhotoCat
   Private mo_Search As frmSearch
   Private mo_Spy As Spy
   ''' <summary>
   ''' A modal dialog blocks the test inside ShowDialog, but its message loop still raises this
   ''' timer's Tick on the same thread, so the handler below can fill in and close each dialog; 100
   ''' ms keeps the wait short.
   ''' </summary>
   Private WithEvents mo_Timer As New Timer With {.Interval = 100}
   ' The answers to the next modal dialogs, in turn: the button's name or text, then pairs of a
   ' field's name and its text (a radio button named is checked). Without one, "No" or Close.
   Private mo_Answers As New Queue(Of String())
   ''' <summary>
   ''' Titles of every modal dialog the timer handled, in order; tests check the sequence or its
   ''' last entries and may clear it first.
   ''' </summary>
   Private mo_Seen As New List(Of String)

   ' The program between the search window and PhotoCat: keeps each message that the window
   ' sends and passes it on; answers "the current log-book entry" with LBE.
   Public Class Spy
      ''' <summary>
      ''' The real main window that each message is passed on to after it is recorded.
      ''' </summary>
      Public Main As PhotoCat
      ''' <summary>
      ''' Each entry is "Message:Params", so a test can match a message number and its parameters in
      ''' one string.
      ''' </summary>
      Public Messages As New List(Of String)
      Public LBE As Xml.XmlDocument
      ''' <summary>
      ''' Runs before the message is passed on, so a test can act in the middle of a long job, such
      ''' as pressing Abort after the twentieth thumbnail.
      ''' </summary>
      Public OnMessage As Action(Of AppFrame.AF_Notify)
      ''' <summary>
      ''' ByRef lets the assignment to pObject below reach the window that sent the message.
      ''' </summary>
      Public Sub Notify(ByRef e_Msg As AppFrame.AF_Notify)
         Messages.Add(e_Msg.Message & ":" & e_Msg.Params)
         If OnMessage IsNot Nothing Then OnMessage(e_Msg)
         Main.Notify(e_Msg)
         ' Set after Main.Notify, so LBE replaces whatever PhotoCat put in pObject for message 12.
         If e_Msg.Message = 12 Then e_Msg.pObject = LBE
      End Sub
   End Class

   Public Sub New()
      ' An outer setting of the variable is kept; either way it is in place before the first
      ' Registry call below.
      If Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH") Is Nothing Then
         Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", IO.Path.Combine(IO.Path.GetTempPath(), "PhotoCatTestRegistry"))
      End If
      ' The data controls get their licences before any window that holds them is built.
      Licences.Grant(GetType(DataCombo.DataCombo), GetType(DataGrid.DataGrid), GetType(DataImage.DataImage), GetType(DataTree.DataTree),
                     GetType(LogiBox.LogiBox), GetType(DataWords.DataWords), GetType(DataPanel.DataPanel), GetType(mvDataTree.mvDataTree),
                     GetType(PeldeRex.DirSelector.DirSelector))
      ' With False a missing key is no error, so leftovers from an aborted run are removed and a
      ' clean run goes on.
      Registry.LocalMachine.DeleteSubKeyTree(mcs_Root, False)
      Catalogue.Register(mcs_Root, "Production", ms_File)
      ' Options go in before the window opens; tests add their own the same way before calling
      ' Open.
      Options("ShowHelpAtStartup", "no")
      mo_DAL = New PC_DAL(mcs_Root)
      ' Started now, so a dialog raised while Open builds the main window is answered too.
      mo_Timer.Start()
   End Sub

   Public Sub Dispose() Implements IDisposable.Dispose
      If mo_Main IsNot Nothing Then
         ' With the queue empty, any dialog raised by closing gets the default answer, "No" or
         ' Close.
         mo_Answers.Clear()
         mo_Main.Close()
         mo_Main.Dispose()
      End If
      mo_Timer.Stop()
      ' Detached before the file it works on is deleted below.
      mo_DAL.Detach()
      Registry.LocalMachine.DeleteSubKeyTree(mcs_Root, False)
      IO.File.Delete(ms_File)
   End Sub

   Private Sub Options(ByVal s_Option As String, ByVal s_Value As String)
      ' CreateSubKey opens the Options key or creates it, so the first option written needs no
      ' setup.
      Registry.LocalMachine.CreateSubKey(mcs_Root & "\Options").SetValue(s_Option, s_Value)
   End Sub

   ''' <summary>
   ''' Handles at most one modal dialog per tick and then returns, because clicking or closing
   ''' changes Application.OpenForms while it is being enumerated.
   ''' </summary>
   Private Sub mo_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mo_Timer.Tick
      For Each l_Form As Form In Application.OpenForms
         If l_Form.Modal Then
            mo_Seen.Add(l_Form.Text)
            ' With no queued answer the default is {"No"}: a dialog with a No button gets No, and
            ' any other falls through to Close below.
            Dim s_Answer = If(mo_Answers.Count = 0, {"No"}, mo_Answers.Dequeue())
            ' The fields come in pairs after the button: for {"btnOK", "txtName", "Trip",
            ' "txtNotes", ""} the length is 5 and i takes 1 and 3; a one-entry answer runs no
            ' pass.
            For i = 1 To s_Answer.Length - 2 Step 2
               ' Find with True searches nested containers too, and the first match is taken.
               Dim l_Field = l_Form.Controls.Find(s_Answer(i), True)(0)
               ' A radio button is checked and its paired value ignored, as with {"btnOK",
               ' "rbDataBase", ""}.
               If TypeOf l_Field Is RadioButton Then CType(l_Field, RadioButton).Checked = True Else l_Field.Text = s_Answer(i + 1)
            Next
            For Each l_Button In AllControls(l_Form).OfType(Of Button)()
               ' Ampersands are dropped from the text, so a button captioned "&Yes" matches "Yes";
               ' the name matches as well, as with "btnOK".
               If l_Button.Name = s_Answer(0) OrElse l_Button.Text.Replace("&", "") = s_Answer(0) Then
                  l_Button.PerformClick()
                  Return
               End If
            Next
            ' No button matched, so the dialog is closed as its Close box would close it.
            l_Form.Close()
            Return
         End If
      Next
   End Sub

   Private Shared Function AllControls(ByVal l_Parent As Control) As IEnumerable(Of Control)
      ' Depth first, each control before its own children, to any depth.
      Return l_Parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
   End Function

   Private Shared Function AllNodes(ByVal l_Nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
      ' Same order for tree nodes: a node, then its whole subtree, then its next sibling, so
      ' Take(3) yields the first branch from its root down.
      Return l_Nodes.Cast(Of TreeNode).SelectMany(Function(n) {n}.Concat(AllNodes(n.Nodes)))
   End Function

   ' Opens the search window as a user does: PhotoCat's main window, then its Search button.
   ' s_Licence, when given, is PhotoCat's own licence for this start.
   Private Sub Open(Optional ByVal s_Licence As String = Nothing)
      ' Without a licence, OK is queued for the dialog this start raises; with one, the text is
      ' granted to PhotoCat for this start only.
      If s_Licence Is Nothing Then mo_Answers.Enqueue({"OK"}) Else Licences.GrantText(s_Licence, GetType(PhotoCat))
      Try
         mo_Main = New PhotoCat
         mo_Main.Show()
         ' Lets the new window handle its pending messages before the toolbar is pressed.
         Application.DoEvents()
      Finally
         ' Revoked in Finally, so the licence cannot carry over into a later test's start even if
         ' the window fails to build.
         Licences.Revoke(GetType(PhotoCat))
      End Try
      Tool("Search")
      ' The search window opened by the toolbar is the active MDI child.
      mo_Search = CType(mo_Main.ActiveMdiChild, frmSearch)
      mo_Spy = New Spy With {.Main = mo_Main}
      ' From here on the window's messages pass through the Spy; those sent while it opened were
      ' not recorded.
      mo_Search.Controller = mo_Spy
   End Sub

   Private Function Main(ByVal s_Name As String) As Object
      ' A non-public instance property of the main window, looked up by name on each call.
      Return GetType(PhotoCat).GetProperty(s_Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(mo_Main)
   End Function

   ' Presses a button of PhotoCat's toolbar.
   Private Sub Tool(ByVal s_ToolTip As String)
      PressTool(CType(Main("tbrMain"), ToolBar), s_ToolTip)
   End Sub

   Private Sub Menu(ByVal s_Name As String)
      ' DoEvents lets messages posted by the menu's handler run before the test checks the result.
      CType(Main(s_Name), MenuItem).PerformClick()
      Application.DoEvents()
   End Sub

   ' A control or field of the search window.
   Private Function S(ByVal s_Name As String) As Object
      ' A property is tried first and a field second, so the same helper reaches controls and
      ' private state such as mb_SubjectsNeedsRefresh or mi_ImagesPrinted.
      Dim l_Property = GetType(frmSearch).GetProperty(s_Name, BindingFlags.NonPublic Or BindingFlags.Instance)
      If l_Property IsNot Nothing Then Return l_Property.GetValue(mo_Search)
      Return GetType(frmSearch).GetField(s_Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(mo_Search)
   End Function

   ' Clicks a button of the search window, on its tab as a user sees it.
   Private Sub Click(ByVal s_Name As String)
      Dim l_Button = CType(S(s_Name), Button)
      ' Walks up from the button and selects each TabPage it passes in its own TabControl, so with
      ' nested tabs every level is brought to the front.
      Dim l_Parent = l_Button.Parent
      While l_Parent IsNot Nothing
         If TypeOf l_Parent Is TabPage Then CType(l_Parent.Parent, TabControl).SelectedTab = CType(l_Parent, TabPage)
         l_Parent = l_Parent.Parent
      End While
      l_Button.PerformClick()
      ' Lets whatever the click posted run before the test reads the window.
      Application.DoEvents()
   End Sub

   Private Sub Check(ByVal s_Name As String)
      CType(S(s_Name), RadioButton).Checked = True
   End Sub

   Private Sub Type(ByVal s_Name As String, ByVal s_Text As String)
      CType(S(s_Name), Control).Text = s_Text
   End Sub

   Private Function Text(ByVal s_Name As String) As String
      Return CType(S(s_Name), Control).Text
   End Function

   Private Function Grid(ByVal s_Name As String) As DataGrid.DataGrid
      Return CType(S(s_Name), DataGrid.DataGrid)
   End Function

   ' The first column of each row of a grid of the window.
   Private Function Rows(ByVal s_Grid As String, Optional ByVal i_Col As Integer = 0) As String
      ' Column i_Col of each row, joined by spaces, and "" for an empty grid; Rows("dgPortfolios",
      ' 2) gives, for example, "3 0" for two portfolios with three images and none.
      Return String.Join(" ", Enumerable.Range(0, Grid(s_Grid).Rows).Select(Function(i) Grid(s_Grid).CellText(i, i_Col)))
   End Function

   ' The image numbers of the thumbnails, in their order.
   Private Function Thumbs() As String
      ' The viewer keeps its thumbnail controls in the private list me_Thumbnails, in display
      ' order; reflection reads it without changing the viewer.
      Dim l_List = CType(GetType(DataImage.ThumbnailViewer).GetField("me_Thumbnails", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(S("tnvResults")), IList)
      ' Substring(4) drops the first four characters of each Tag, leaving the number the tests
      ' compare.
      Return String.Join(" ", l_List.Cast(Of Control).Select(Function(c) CStr(c.Tag).Substring(4)))
   End Function

   Private Function Db(ByVal s_SQL As String) As String
      ' A row's fields are joined by commas and the rows by spaces, so the single row 4, 2, 1 of
      ' PC_LBEImages reads "4,2,1".
      Return String.Join(" ", Catalogue.Table(ms_File, s_SQL).Rows.Cast(Of System.Data.DataRow).Select(Function(r) String.Join(",", r.ItemArray)))
   End Function

   ''' <summary>
   ''' Replaces any earlier keywords with the given ones, then clicks Search on its tab.
   ''' </summary>
   Private Sub Search(Optional ByVal s_Keywords As String = "")
      Type("txtKeywords", s_Keywords)
      Click("btnSearch")
   End Sub

   Private Sub Write(ByVal e_Process As PC_DAL.PC_ProcessIdentifiers, ByVal s_Fields As String)
      ' The fields go in one Data element and the DAL's return text is not used.
      mo_DAL.DataWrite(e_Process, "<Data>" & s_Fields & "</Data>", "")
   End Sub

   ''' <summary>
   ''' Built once and shared by all instances; the export test compares the exported file's bytes
   ''' with it.
   ''' </summary>
   Private Shared ReadOnly ms_Thumbnail As String = NewThumbnail()

   Private Shared Function NewThumbnail() As String
      ' A blank 16 by 12 PNG, matching the Width and Height that AddImage writes, encoded as
      ' base64 for the Thumbnail field.
      Using l_Bitmap As New Drawing.Bitmap(16, 12), l_Stream As New IO.MemoryStream
         l_Bitmap.Save(l_Stream, Drawing.Imaging.ImageFormat.Png)
         Return Convert.ToBase64String(l_Stream.ToArray)
      End Using
   End Function

   ' An image through PC_DAL as the catalogue window saves it ("Field=value;..." for the rest,
   ' MVCD=id for a subject, CDID=id for a custom-data value); returns its number.
   Private Function AddImage(ByVal s_Title As String, Optional ByVal s_More As String = "") As Integer
      ' Defaults for the image's fields, with -1 leaving a lookup unset; the tests rely on images
      ' added in turn to a new catalogue being numbered 1, 2, 3.
      Dim l_Fields As New Dictionary(Of String, String) From {
         {"ImageNum", "new"}, {"LcnID", "-1"}, {"ImageDate", "01 Jan 2005"}, {"DateIsEstimate", "0"}, {"ImageTime", ""}, {"TimeIsEstimate", "0"},
         {"Title", s_Title}, {"Rating", "0"}, {"Keywords", ""}, {"Notes", ""}, {"ImagePath", "C:\Photos\" & s_Title & ".jpg"}, {"ImageVolume", "DISK1"},
         {"Width", "16"}, {"Height", "12"}, {"XRes", "72"}, {"YRes", "72"}, {"ImageSize", "100"}, {"CreatorID", "-1"}, {"RotationAngle", "0"},
         {"Thumbnail", ms_Thumbnail}, {"ExtraData", ""}, {"CmrID", "-1"}, {"LensID", "-1"}, {"FilmID", "-1"}, {"fSID", "-1"}, {"SSID", "-1"},
         {"StrobeID", "-1"}, {"FLength", "0"}, {"EComp", ""}, {"FComp", ""}, {"MeterID", "1"}, {"PModeID", "1"}, {"FSyncID", "1"}, {"FSpeedID", "1"}}
      For Each s_Pair In s_More.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
         ' Each "Field=value" pair replaces a default or adds a field; only the text on either
         ' side of the first "=" counts, so "ImagePath=" gives an empty path.
         l_Fields(s_Pair.Split("="c)(0)) = s_Pair.Split("="c)(1)
      Next
      Dim s_Extra = ""
      ' The subject goes in as a pair in tree 2, which mcs_Nodes fills with the Subjects nodes, so
      ' MVCD=7 files the image under Owl.
      If l_Fields.ContainsKey("MVCD") Then s_Extra &= "<MVCD><Tree TreeID=""2""><Pair><ID1>" & l_Fields("MVCD") & "</ID1><ID2>-1</ID2></Pair></Tree></MVCD>"
      If l_Fields.ContainsKey("CDID") Then s_Extra &= "<CustomData><CD><Value>" & l_Fields("CDID") & "</Value></CD></CustomData>"
      ' Both keys are removed once turned into XML, so they are not also written as plain fields.
      l_Fields.Remove("MVCD")
      l_Fields.Remove("CDID")
      Dim s_Return As String = ""
      ' Escape keeps values such as "Tom & Jerry" valid XML; s_Return receives the DAL's answer.
      mo_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Image_Insert, "<Data>" & String.Join("", l_Fields.Select(Function(f) "<" & f.Key & ">" & Security.SecurityElement.Escape(f.Value) & "</" & f.Key & ">")) & s_Extra & "</Data>", s_Return)
      ' The new number is read from the ImageNum attribute of that answer.
      Return CInt(XElement.Parse(s_Return).@ImageNum)
   End Function

   ' The image's keywords into the index, as the catalogue window's DataWords saves them.
   Private Sub Keywords(ByVal i_ImageNum As Integer, ByVal s_Words As String)
      Using l_Form As New Form, l_Words As New DataWords.DataWords
         l_Form.Controls.Add(l_Words)
         ' The control is on a shown form before its database settings, owner and words are given
         ' and saved; Using disposes both afterwards.
         l_Form.Show()
         l_Words.DBTablePrefix = "PC_"
         l_Words.DBParams = Catalogue.DBParams(ms_File)
         ' OwnerID is the number of the image the words belong to.
         l_Words.OwnerID = i_ImageNum
         l_Words.Words = s_Words
         l_Words.Save()
      End Using
   End Sub

   ' Locations: the subtree Europe with France (Paris under it) and Spain; Subjects: Nature with
   ' Birds (Owl under it).
   Private Const mcs_Nodes As String =
      "INSERT INTO PC_DTNodes(TreeID, ID, ParentID, Label, SqncNum, Generation, SubTree, Data) VALUES" &
      "(1, 1, 0, 'Europe', 0, 0, 1, ''), (1, 2, 1, 'France', 1, 1, 1, ''), (1, 3, 2, 'Paris', 2, 2, 1, ''), (1, 4, 1, 'Spain', 3, 1, 1, '')," &
      "(2, 5, 0, 'Nature', 0, 0, 1, ''), (2, 6, 5, 'Birds', 1, 1, 1, ''), (2, 7, 6, 'Owl', 2, 2, 1, '')"

   ' Three images that differ in each criterion, with the lookups they name.
   Private Sub Fill()
      ' IDs count from 1 in a new catalogue, in insertion order, and the images below name them:
      ' the only maker, camera, lens, film and strobe are 1, and the f-stops 2.8, 5.6 and 11
      ' become 1, 2 and 3.
      Write(PC_DAL.PC_ProcessIdentifiers.PC_PI_Mfr_Insert, "<MfrDsc>Nikon</MfrDsc>")
      Write(PC_DAL.PC_ProcessIdentifiers.PC_PI_CmrTypes_Insert, "<MfrID>1</MfrID><CmrTypeDsc>F5</CmrTypeDsc>")
      Write(PC_DAL.PC_ProcessIdentifiers.PC_PI_Cameras_Insert, "<CmrTypeID>1</CmrTypeID><SerialNo>C1</SerialNo>")
      For Each s_Stop In {"2.8", "5.6", "11"}
         Write(PC_DAL.PC_ProcessIdentifiers.PC_PI_fStop_Insert, "<fSDsc>" & s_Stop & "</fSDsc>")
      Next
      Write(PC_DAL.PC_ProcessIdentifiers.PC_PI_LensTypes_Insert, "<MfrID>1</MfrID><FocalLengthMin>50</FocalLengthMin><FocalLengthMax>50</FocalLengthMax><fSIDMin>1</fSIDMin><fSIDMax>3</fSIDMax>")
      Write(PC_DAL.PC_ProcessIdentifiers.PC_PI_Lens_Insert, "<LensTypeID>1</LensTypeID><SerialNo>L1</SerialNo>")
      Write(PC_DAL.PC_ProcessIdentifiers.PC_PI_Film_Insert, "<MfrID>1</MfrID><FilmDsc>Velvia</FilmDsc><FSpeedID>2</FSpeedID>")
      Write(PC_DAL.PC_ProcessIdentifiers.PC_PI_STypes_Insert, "<MfrID>1</MfrID><StrobeTypeDsc>SB800</StrobeTypeDsc>")
      Write(PC_DAL.PC_ProcessIdentifiers.PC_PI_Strobes_Insert, "<StrobeTypeID>1</StrobeTypeID><SerialNo>S1</SerialNo>")
      ' Each entry is "description:sequence"; "1/60:2" gives SSDsc 1/60 with Sqnc 2, and Sqnc
      ' orders the shutter combos.
      For Each s_Speed In {"1/500:1", "1/60:2", "1:3"}
         Write(PC_DAL.PC_ProcessIdentifiers.PC_PI_SSpeeds_Insert, "<SSDsc>" & s_Speed.Split(":"c)(0) & "</SSDsc><Sqnc>" & s_Speed.Split(":"c)(1) & "</Sqnc>")
      Next
      Write(PC_DAL.PC_ProcessIdentifiers.PC_PI_Creators_Insert, "<Name>Ann</Name>")
      Write(PC_DAL.PC_ProcessIdentifiers.PC_PI_Creators_Insert, "<Name>Bob</Name>")
      ' CDSID -1 asks for a new data set; as the first one it gets 1, which the two values below
      ' name.
      mo_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomDataSet_Save, "<Data CDSID=""-1"" CDSTypeID=""1"" Label=""Country"" />", "")
      Write(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomData_Insert, "<CDSID>1</CDSID><DataValue>France</DataValue>")
      Write(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomData_Insert, "<CDSID>1</CDSID><DataValue>Spain</DataValue>")
      ' The trees' nodes go in by SQL; the images refer to Paris as 3, France as 2, Spain as 4,
      ' Birds as 6 and Owl as 7.
      Catalogue.Run(ms_File, mcs_Nodes)
      ' Alpha: June 2005, rating 3, f/5.6, 1/60, 50 mm, Paris, Owl, France; Beta: July 2006,
      ' second creator, f/11, 1 s, 200 mm, Spain, Birds, Spain; Gamma: August 2007, f/2.8, 1/500,
      ' 28 mm, France, no gear.
      AddImage("Alpha", "ImageDate=01 Jun 2005;CreatorID=1;CmrID=1;LensID=1;FilmID=1;StrobeID=1;fSID=2;SSID=2;FLength=50;Rating=3;LcnID=3;MVCD=7;CDID=1")
      AddImage("Beta", "ImageDate=15 Jul 2006;CreatorID=2;fSID=3;SSID=3;FLength=200;Rating=5;LcnID=4;MVCD=6;CDID=2")
      AddImage("Gamma", "ImageDate=20 Aug 2007;fSID=1;SSID=1;FLength=28;Rating=1;LcnID=2")
      ' By image number: only image 2 has both "owl" and "tree".
      Keywords(1, "owl night")
      Keywords(2, "tree owl")
      Keywords(3, "tree")
   End Sub

   <Fact>
   Public Sub OpeningShowsTheListsTreesPortfoliosCustomDataAndDiskCatalogue()
      Fill()
      ' A portfolio "Best" holding image 2, so its image count column reads 1.
      mo_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_PFolio_Save, "<Data PFID=""-1"" PFDsc=""Best"" Notes=""n""><Row><ImageNum>2</ImageNum></Row></Data>", "")
      ' Written before Open, so the window starts with all four parts shown.
      For Each s_Option In {"ShowCameraData", "ShowCustomData", "UseImageSubjects", "ShowDiskCatalogue"}
         Options(s_Option, "yes")
      Next
      Open()

      Assert.Equal("Ann Bob", Rows("dgCreators", 1))
      Assert.Equal("Nikon F5 C1", Rows("dgCameras", 1))
      ' The expected order is that of the text, "11" before "2.8", not that of the numbers.
      Assert.Equal("11 2.8 5.6", String.Join(" ", CType(S("dcfStopsA"), DataCombo.DataCombo).Items.Cast(Of Object)))
      ' The shutter speeds follow their Sqnc, 1 to 3.
      Assert.Equal("1/500 1/60 1", String.Join(" ", CType(S("dcSSTo"), DataCombo.DataCombo).Items.Cast(Of Object)))
      Assert.Equal("Best", Rows("dgPortfolios", 1))
      Assert.Equal("1", Rows("dgPortfolios", 2))
      Assert.Equal({"tpLocations", "tpSubjects"}, CType(S("tcDataTrees"), TabControl).TabPages.Cast(Of TabPage).Select(Function(t) t.Name))
      Assert.True(CType(S("gbCustomData"), Control).Visible)
      Assert.Equal("France Spain", String.Join(" ", AllControls(CType(S("dpCustomData"), Control)).OfType(Of DataCombo.DataCombo)().Single().Items.Cast(Of Object)))
      ' AllNodes lists a node before its children, so the first three are the disk, its folder and
      ' the first file, shown as "name: number, title, rating".
      Assert.Equal({"DISK1 (C:)", "DISK1 (C:)\Photos", "DISK1 (C:)\Photos\Alpha.jpg: 1, Alpha, 3"},
                   AllNodes(CType(S("tvwDiskCatalogue"), TreeView).Nodes).Select(Function(n) n.FullPath).Take(3))
   End Sub

   <Theory>
   <InlineData("date =", "2")>
   <InlineData("date between", "2 3")>
   <InlineData("date after", "2 3")>
   <InlineData("date before", "1 2")>
   <InlineData("rating", "1 2")>
   <InlineData("creator", "2")>
   <InlineData("camera", "1")>
   <InlineData("lens", "1")>
   <InlineData("film", "1")>
   <InlineData("strobe", "1")>
   <InlineData("shutter", "1 2")>
   <InlineData("f-stop =", "1")>
   <InlineData("f-stop narrower", "1 2")>
   <InlineData("focal length", "1 2")>
   <InlineData("located at", "1")>
   <InlineData("located within", "1 3")>
   <InlineData("subject is a", "2")>
   <InlineData("subject type of", "1 2")>
   <InlineData("custom data", "2")>
   Public Sub ACriterionFindsExactlyItsImages(ByVal s_Criterion As String, ByVal s_Images As String)
      Fill()
      Options("ShowCameraData", "yes")
      Options("ShowCustomData", "yes")
      Options("UseImageSubjects", "yes")
      Open()
      ' Both date boxes are filled in every case: "date =" and "date after" use 15 Jul 2006 and
      ' find Beta, then Beta and Gamma, so the date itself counts; "date between" spans both
      ' dates.
      Type("txtDateFrom", "15 Jul 2006")
      Type("txtDateTo", "20 Aug 2007")
      Select Case s_Criterion
         Case "date =", "date between", "date after", "date before"
            Check(New Dictionary(Of String, String) From {{"date =", "rbDateEquals"}, {"date between", "rbDateBetween"}, {"date after", "rbDateLater"}, {"date before", "rbDateEarlier"}}(s_Criterion))
            ' With the upper date moved to 15 Jul 2006, "before" finds Alpha and Beta.
            If s_Criterion = "date before" Then Type("txtDateTo", "15 Jul 2006")
            Click("btnIncludeDate")
         Case "rating"
            ' A rating of 3 or more finds Alpha (3) and Beta (5) but not Gamma (1).
            Type("txtRating", "3")
            Check("rbRatingGE")
            Click("btnIncludeRating")
         Case "creator", "camera", "lens", "film", "strobe"
            Dim s_Grid = New Dictionary(Of String, String) From {{"creator", "Creators"}, {"camera", "Cameras"}, {"lens", "Lens"}, {"film", "Film"}, {"strobe", "Strobes"}}(s_Criterion)
            ' The last row: for creators the second one, named only by Beta; the other grids have
            ' one row, used only by Alpha.
            Grid("dg" & s_Grid).SelectedIndex = Grid("dg" & s_Grid).Rows - 1
            ' Button names use the singular where the grid name is plural, so "Cameras" gives
            ' btnIncludeCamera, while Lens and Film stay as they are.
            Click("btnInclude" & s_Grid.Replace("Creators", "Creator").Replace("Cameras", "Camera").Replace("Strobes", "Strobe"))
         Case "shutter"
            ' Index 1 is 1/60 and index 2 is 1 second, as the combo lists them by Sqnc, so the
            ' range holds Alpha (1/60) and Beta (1 s).
            CType(S("dcSSFrom"), DataCombo.DataCombo).SelectedIndex = 1
            CType(S("dcSSTo"), DataCombo.DataCombo).SelectedIndex = 2
            Check("rbSSBetween")
            Click("btnIncludeSS")
         Case "f-stop =", "f-stop narrower"
            ' Index 2 is 5.6 in the text-ordered list; "equal" finds Alpha alone, and the other
            ' choice adds Beta's f/11.
            CType(S("dcfStopsA"), DataCombo.DataCombo).SelectedIndex = 2
            Check(If(s_Criterion = "f-stop =", "rbfStopE", "rbfStopNE"))
            Click("btnIncludefStop")
         Case "focal length"
            ' With 50 the expected images are Alpha (50 mm) and Beta (200 mm), leaving out Gamma
            ' (28 mm).
            Type("txtFLengthFrom", "50")
            Check("rbFLengthLE")
            Click("btnIncludeFLength")
         Case "located at", "located within"
            ' Node 3 is Paris, holding Alpha; node 2 is France, and "within" adds Gamma, which is
            ' placed in France itself.
            CType(S("dtLocations"), DataTree.DataTree).ValueSet(If(s_Criterion = "located at", "3", "2"), True)
            Check(If(s_Criterion = "located at", "rbLocatedA", "rbLocatedAW"))
            Click("btnIncludeLocation")
         Case "subject is a", "subject type of"
            ' The Subjects tab is selected first, as a user must, before its tree gets node 6,
            ' Birds: Beta is filed under Birds and Alpha under Owl below it.
            CType(S("tcDataTrees"), TabControl).SelectedTab = CType(S("tpSubjects"), TabPage)
            CType(S("dtSubjects"), DataTree.DataTree).ValueSet("6", True)
            Check(If(s_Criterion = "subject is a", "rbSBJ_IsA", "rbSBJ_IsATypeOf"))
            Click("btnIncludeSubject")
         Case "custom data"
            ' Index 1 is Spain, the value only Beta has; including custom data raises a dialog,
            ' answered with btnOK.
            AllControls(CType(S("dpCustomData"), Control)).OfType(Of DataCombo.DataCombo)().Single().SelectedIndex = 1
            mo_Answers.Enqueue({"btnOK"})
            Click("btnIncludeCD")
      End Select
      Search()

      ' The grid and the thumbnails must agree, image for image.
      Assert.Equal(s_Images, Rows("dgResults"))
      Assert.Equal(s_Images, Thumbs())
   End Sub

   <Fact>
   Public Sub ADateRangeAndKeywordsFindExactlyTheMatchingImages()
      Fill()
      Open()
      Check("rbKeywordsAny")
      ' With any word matching, each image qualifies through "owl" or "tree".
      Search("owl tree")
      Assert.Equal("1 2 3", Rows("dgResults"))

      Type("txtDateFrom", "1 Jan 2005")
      Type("txtDateTo", "31 Dec 2006")
      Check("rbDateBetween")
      Click("btnIncludeDate")
      ' With all words required and the range of 2005 to 2006, only Beta remains: Alpha lacks
      ' "tree" and Gamma is from 2007.
      Check("rbKeywordsAll")
      Search("owl tree")
      Assert.Equal("2", Rows("dgResults"))
      Assert.Equal("2", Thumbs())
      Assert.Equal("1 image found", Text("lblNumImages"))
   End Sub

   <Fact>
   Public Sub AnInvalidDateStaysInItsBoxWithAMessage()
      Open()
      Type("txtDateFrom", "31 Feb 2005")
      Dim l_Args As New System.ComponentModel.CancelEventArgs
      ' Invoking OnValidating directly raises the Validating event without moving focus; a set
      ' Cancel is what keeps the text in its box.
      GetType(Control).GetMethod("OnValidating", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(S("txtDateFrom"), {l_Args})
      Assert.True(l_Args.Cancel)
      Assert.Contains("3:<Data Text=""Invalid date"" Interval=""2"" Beep=""Y"" />", mo_Spy.Messages)
   End Sub

   <Fact>
   Public Sub ThumbnailsLoadInSetsOfTwentyAndAbortStopsThem()
      ' 45 images, more than two sets of twenty.
      For i = 1 To 45
         AddImage("Image" & i)
      Next
      Open()
      ' Abort is pressed from inside the status message that reports twenty thumbnails, while
      ' loading is still running.
      mo_Spy.OnMessage = Sub(m)
                            If m.Params.Contains("20 thumbnails loaded") Then Click("btnAbortSearch")
                         End Sub
      mo_Answers.Enqueue({"Yes"})
      Search()

      ' Every row arrives, but the thumbnails stop after the first set, images 1 to 20.
      Assert.Equal(45, Grid("dgResults").Rows)
      Assert.Equal(String.Join(" ", Enumerable.Range(1, 20)), Thumbs())
      Assert.Contains(mo_Spy.Messages, Function(m) m.Contains("Image load aborted!"))
   End Sub

   <Fact>
   Public Sub UnregisteredResultsStopAtImage100()
      AddImage("Alpha")
      ' ImageNum=150 overrides "new", giving an image above the unregistered limit of 100.
      AddImage("Big", "ImageNum=150")
      Open()
      mo_Answers.Enqueue({"Yes"})
      Search()
      ' Unregistered, only image 1 is listed, although image 150 also has no criterion to fail.
      Assert.Equal("1", Rows("dgResults"))
      Assert.Equal("1", Thumbs())

      Type("txtDateFrom", "1 Jan 2000")
      Check("rbDateLater")
      Click("btnIncludeDate")
      ' No answers this search's dialog; the limit notice is still sent, with its "<" escaped as
      ' &lt; inside the XML parameters.
      mo_Answers.Enqueue({"No"})
      Search()
      Assert.Equal("1", Rows("dgResults"))
      Assert.Contains(mo_Spy.Messages, Function(m) m.Contains("Un-registered search limited to image numbers &lt;= 100!"))
   End Sub

   ' Searches every image (the user agrees to fetch them all).
   Private Sub SearchAll()
      mo_Answers.Enqueue({"Yes"})
      Search()
   End Sub

   <Fact>
   Public Sub ResultsMoveRemoveAndShowInTheCatalogueWithTheThumbnailsInStep()
      For Each s_Title In {"Alpha", "Beta", "Gamma"}
         AddImage(s_Title)
      Next
      Open()
      SearchAll()
      Grid("dgResults").SelectedIndex = 0
      ' Row 0 holds image 1; moving it down gives 2 1 3, and the selection stays on it, so Move Up
      ' puts it back.
      Click("btnMoveDown")
      Assert.Equal("2 1 3", Rows("dgResults"))
      Assert.Equal("2 1 3", Thumbs())
      Click("btnMoveUp")
      Assert.Equal("1 2 3", Thumbs())

      Grid("dgResults").SelectedIndex = 2
      ' Selecting grid row 2 selects thumbnail 2 as well, before the removal.
      Assert.Equal(2, CType(S("tnvResults"), DataImage.ThumbnailViewer).SelectedIndex)
      CType(S("mnuRemove"), MenuItem).PerformClick()
      Assert.Equal("1 2", Rows("dgResults"))
      Assert.Equal("1 2", Thumbs())

      Grid("dgResults").SelectedIndex = 1
      CType(S("mnuShowInMain"), MenuItem).PerformClick()
      ' Show in Catalogue sends message 17 with the image number and brings up frmCtgMain.
      Assert.Contains("17:<Data ImageNum=""2"" />", mo_Spy.Messages)
      Assert.Contains(mo_Main.MdiChildren, Function(f) f.Name = "frmCtgMain")
   End Sub

   ' Save As from the results: the portfolio dialog answered with a name and notes.
   Private Sub SaveAs(ByVal s_Button As String, ByVal s_Name As String, ByVal s_Notes As String)
      ' The answer is queued before the click because the dialog blocks the click until the timer
      ' closes it.
      mo_Answers.Enqueue({"btnOK", "txtName", s_Name, "txtNotes", s_Notes})
      Click(s_Button)
   End Sub

   Private Sub ShowPortfolio(ByVal i_Row As Integer)
      Grid("dgPortfolios").SelectedIndex = i_Row
      Click("btnPFShow")
   End Sub

   <Fact>
   Public Sub ASavedPortfolioShowsAgainWithItsImagesInOrderAndItsNotes()
      For Each s_Title In {"Alpha", "Beta", "Gamma"}
         AddImage(s_Title)
      Next
      Open()
      SearchAll()
      ' Save As keeps the three results as "Trip"; New then makes the empty "Empty" and clears the
      ' results, giving counts of 3 and 0.
      SaveAs("btnPFSaveAs", "Trip", "Three images")
      SaveAs("btnPFNew", "Empty", "none yet")
      Assert.Equal("", Rows("dgResults"))
      Assert.Equal("3 0", Rows("dgPortfolios", 2))

      ShowPortfolio(0)
      Assert.Equal("Portfolio: Trip", Text("lblOnShow"))
      Assert.Equal("tpResults", CType(S("tcMain"), TabControl).SelectedTab.Name)
      ' Row 2 (image 3) is moved up and saved; shown again, the stored order is 1 3 2.
      Grid("dgResults").SelectedIndex = 2
      Click("btnMoveUp")
      Click("btnPFSave")
      ShowPortfolio(0)
      Assert.Equal("1 3 2", Rows("dgResults"))
      Assert.Equal("1 3 2", Thumbs())
      Assert.Equal("Empty,none yet Trip,Three images", Db("SELECT PFDsc, Notes FROM PC_Portfolios ORDER BY PFDsc"))

      ' Update Details opens the same dialog; the new name replaces the old one and the notes box
      ' shows the new notes.
      mo_Answers.Enqueue({"btnOK", "txtName", "Holiday", "txtNotes", "Renamed"})
      CType(S("mnuPF_DetailsUpdate"), MenuItem).PerformClick()
      Assert.Equal("Empty Holiday", Db("SELECT PFDsc FROM PC_Portfolios ORDER BY PFDsc"))
      Assert.Equal("Renamed", Text("txtNotes"))
   End Sub

   <Fact>
   Public Sub AChangedPortfolioIsOfferedForSavingBeforeANewSearch()
      For Each s_Title In {"Alpha", "Beta"}
         AddImage(s_Title)
      Next
      Open()
      SearchAll()
      SaveAs("btnPFSaveAs", "Trip", "")
      ShowPortfolio(0)
      Grid("dgResults").SelectedIndex = 0
      ' Image 1 is removed from the shown portfolio, leaving it changed but unsaved.
      CType(S("mnuRemove"), MenuItem).PerformClick()
      ' Queued first, for the Changed Portfolio question; SearchAll then queues the fetch answer,
      ' so that question is the second dialog from the end.
      mo_Answers.Enqueue({"Yes"})
      SearchAll()
      Assert.Equal("Changed Portfolio", mo_Seen(mo_Seen.Count - 2))
      ' Yes saved the change, so only image 2 remains in the portfolio.
      Assert.Equal("2", Db("SELECT ImageNum FROM PC_PFImages"))
      Assert.Equal("New Search", Text("lblOnShow"))
   End Sub

   <Theory>
   <InlineData(Nothing, "1")>
   <InlineData("<Licence UMonths=""-1"" />", "150 1")>
   Public Sub AShownPortfolioStopsAtImage100OnlyUnregistered(ByVal s_Licence As String, ByVal s_Images As String)
      AddImage("Alpha")
      AddImage("Big", "ImageNum=150")
      ' The rows are saved with image 150 first; licensed, both show in that order, and unlicensed
      ' only image 1 shows.
      mo_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_PFolio_Save, "<Data PFID=""-1"" PFDsc=""Both"" Notes=""""><Row Index=""0""><ImageNum>150</ImageNum></Row><Row Index=""1""><ImageNum>1</ImageNum></Row></Data>", "")
      Open(s_Licence)
      ShowPortfolio(0)
      Assert.Equal(s_Images, Rows("dgResults"))
      Assert.Equal(s_Images, Thumbs())
   End Sub

   <Fact>
   Public Sub CopyAndMoveGoToTheDestinationPortfolio()
      For Each s_Title In {"Alpha", "Beta", "Gamma"}
         AddImage(s_Title)
      Next
      Open()
      ' An empty portfolio made before the search and then chosen as the destination.
      SaveAs("btnPFNew", "Picks", "")
      SearchAll()
      Grid("dgPortfolios").SelectedIndex = 0
      CType(S("mnuSelectAsDest"), MenuItem).PerformClick()
      Assert.Equal("Copy Destination: Picks", Text("lblTransferTo"))

      Grid("dgResults").SelectedIndex = 0
      ' Copy adds image 1 and keeps it in the results; Move adds image 3 and takes it out, so the
      ' portfolio holds 1 at Sqnc 0 and 3 at Sqnc 1.
      CType(S("mnuCopy"), MenuItem).PerformClick()
      Grid("dgResults").SelectedIndex = 2
      CType(S("mnuMove"), MenuItem).PerformClick()
      Assert.Equal("1 2", Rows("dgResults"))
      Assert.Equal("1 2", Thumbs())
      Assert.Equal("1,0 3,1", Db("SELECT ImageNum, Sqnc FROM PC_PFImages ORDER BY Sqnc"))
      Assert.Equal("2", Rows("dgPortfolios", 2))

      ' The same image again is refused.
      Grid("dgResults").SelectedIndex = 0
      CType(S("mnuCopy"), MenuItem).PerformClick()
      Assert.Contains("3:<Data Text=""Already exists!"" Interval=""2"" Beep=""Y"" />", mo_Spy.Messages)
   End Sub

   <Fact>
   Public Sub AnImageAddedFromTheCatalogueCountsInItsPortfolio()
      AddImage("Alpha")
      mo_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_PFolio_Save, "<Data PFID=""-1"" PFDsc=""Trip"" Notes=""""><Row><ImageNum>1</ImageNum></Row></Data>", "")
      Open()
      ShowPortfolio(0)
      ' Sent for the portfolio on display; no image is actually added, yet its count goes up to 2.
      Dim l_Note As New AppFrame.AF_Notify(mo_Main, mo_Main)
      l_Note.Message = PC_Main.PC_NotifyMessages.PC_NM_Portfolio_AddingImage
      l_Note.Params = "<Data PFID=""1"" />"
      mo_Main.Notify(l_Note)
      Assert.Equal("2", Rows("dgPortfolios", 2))
      Assert.Equal("Refresh", Text("btnPFShow"))
      Assert.Contains("3:<Data Text=""Portfolio Trip is on display, needs refreshing"" Interval=""2"" Beep=""Y"" />", mo_Spy.Messages)
   End Sub

   <Fact>
   Public Sub TheShowButtonReadsShowAgainAfterTheRefresh()
      AddImage("Alpha")
      mo_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_PFolio_Save, "<Data PFID=""-1"" PFDsc=""Trip"" Notes=""""><Row><ImageNum>1</ImageNum></Row></Data>", "")
      Open()
      ShowPortfolio(0)
      ' Show is pressed a second time, after the notice has turned it into Refresh.
      mo_Main.Notify(New AppFrame.AF_Notify(mo_Main, mo_Main) With {.Message = PC_Main.PC_NotifyMessages.PC_NM_Portfolio_AddingImage, .Params = "<Data PFID=""1"" />"})
      ShowPortfolio(0)
      Assert.Equal("Show", Text("btnPFShow"))
   End Sub

   <Fact>
   Public Sub ADeletedPortfolioIsGoneAndMessage16GoesToTheCatalogue()
      AddImage("Alpha")
      mo_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_PFolio_Save, "<Data PFID=""-1"" PFDsc=""Keep"" Notes=""""><Row><ImageNum>1</ImageNum></Row></Data>", "")
      mo_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_PFolio_Save, "<Data PFID=""-1"" PFDsc=""Old"" Notes=""""><Row><ImageNum>1</ImageNum></Row></Data>", "")
      Open()
      ' The catalogue window is opened first, so it is open when the deletion is announced.
      Tool("Images")
      ' Row 1 is "Old", PFID 2, which is on display when it is deleted.
      ShowPortfolio(1)
      mo_Answers.Enqueue({"Yes"})
      Click("btnPFDelete")
      Assert.Equal("Keep", Rows("dgPortfolios", 1))
      ' Only the rows of portfolio 1 remain, and the results of the deleted portfolio on display
      ' are cleared.
      Assert.Equal("1", Db("SELECT PFID FROM PC_PFImages"))
      Assert.Equal("", Rows("dgResults"))
      Assert.Contains("16:<Params Delete=""Y"" PFID=""2"" />", mo_Spy.Messages)
   End Sub

   <Fact>
   Public Sub AnImageIsAttachedToTheCurrentLogBookEntry()
      AddImage("Alpha")
      Open()
      SearchAll()
      ' Set after the search, for the Spy to hand back when the window asks for the current entry.
      mo_Spy.LBE = New Xml.XmlDocument
      mo_Spy.LBE.LoadXml("<Data LBID=""4"" LBName=""Trip"" When=""1 Jun 2005"" Notes="""" EntryNum=""2"" />")
      Grid("dgResults").SelectedIndex = 0
      mo_Answers.Enqueue({"Yes"})
      CType(S("mnuLBEAttach"), MenuItem).PerformClick()
      ' LBID 4 and entry 2 come from the Spy's entry, and image 1 from the selected row.
      Assert.Equal("4,2,1", Db("SELECT * FROM PC_LBEImages"))
      Assert.Contains("11:<Data LBID=""4"" EntryNum=""2"" ImageNum=""1"" />", mo_Spy.Messages)
   End Sub

   <Fact>
   Public Sub TheDiskCatalogueShowsTheTickedImagesAndIsRebuiltAfterMessage10()
      AddImage("Alpha", "ImagePath=C:\Photos\Trips\a.jpg")
      AddImage("Beta", "ImagePath=C:\Photos\b.jpg")
      Options("ShowDiskCatalogue", "yes")
      Open()
      Dim l_Tree = CType(S("tvwDiskCatalogue"), TreeView)
      ' Sorted by path, because the order of siblings in the tree is not what is tested.
      Assert.Equal({"DISK1 (C:)", "DISK1 (C:)\Photos", "DISK1 (C:)\Photos\b.jpg: 2, Beta, 0", "DISK1 (C:)\Photos\Trips", "DISK1 (C:)\Photos\Trips\a.jpg: 1, Alpha, 0"},
                   AllNodes(l_Tree.Nodes).Select(Function(n) n.FullPath).OrderBy(Function(p) p))

      CType(S("tcMain"), TabControl).SelectedTab = CType(S("tpResults"), TabPage)
      CType(S("tcResults"), TabControl).SelectedTab = CType(S("tpDiskCat"), TabPage)
      ' Ticking the Trips folder under Photos selects its one image, Alpha.
      l_Tree.Nodes(0).Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "Trips").Checked = True
      Assert.Equal("Selected Images: 1", Text("lblDCSelected"))
      Click("btnDCDisplay")
      Assert.Equal("1", Rows("dgResults"))
      Assert.Equal("1", Thumbs())

      ' A third image on a second disk appears only after message 10 and after the window regains
      ' focus, which is invoked directly here.
      AddImage("Gamma", "ImagePath=D:\c.jpg;ImageVolume=DISK2")
      Dim l_Note As New AppFrame.AF_Notify(mo_Main, mo_Main)
      l_Note.Message = 10
      mo_Main.Notify(l_Note)
      GetType(Control).GetMethod("OnGotFocus", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mo_Search, {EventArgs.Empty})
      ' The new disk is the second root node, labelled with its volume and drive.
      Assert.Equal("DISK2 (D:)", l_Tree.Nodes(1).Text)
   End Sub

   <Fact>
   Public Sub TheDiskCatalogueFilesSameNamedFoldersUnderTheirOwnParentsAndDisks()
      ' Two folders named Italy under different years, and one under the same year on DISK2: each
      ' keeps its own node.
      AddImage("Alpha", "ImagePath=C:\2004\Italy\a.jpg")
      AddImage("Beta", "ImagePath=C:\2005\Italy\b.jpg")
      AddImage("Gamma", "ImagePath=C:\2005\Italy\c.jpg;ImageVolume=DISK2")
      Options("ShowDiskCatalogue", "yes")
      Open()
      Assert.Equal({"DISK1 (C:)", "DISK1 (C:)\2004", "DISK1 (C:)\2004\Italy", "DISK1 (C:)\2004\Italy\a.jpg: 1, Alpha, 0",
                    "DISK1 (C:)\2005", "DISK1 (C:)\2005\Italy", "DISK1 (C:)\2005\Italy\b.jpg: 2, Beta, 0",
                    "DISK2 (C:)", "DISK2 (C:)\2005", "DISK2 (C:)\2005\Italy", "DISK2 (C:)\2005\Italy\c.jpg: 3, Gamma, 0"},
                   AllNodes(CType(S("tvwDiskCatalogue"), TreeView).Nodes).Select(Function(n) n.FullPath).OrderBy(Function(p) p))
   End Sub

   ' The window opened with the disk catalogue on show, and its first disk ticked whole.
   Private Sub TickTheWholeDiskCatalogue()
      Options("ShowDiskCatalogue", "yes")
      Open()
      CType(S("tcMain"), TabControl).SelectedTab = CType(S("tpResults"), TabPage)
      CType(S("tcResults"), TabControl).SelectedTab = CType(S("tpDiskCat"), TabPage)
      ' The disk's root node is ticked, which stands for all its folders.
      CType(S("tvwDiskCatalogue"), TreeView).Nodes(0).Checked = True
   End Sub

   <Fact>
   Public Sub AbortInAFolderStopsTheWholeDiskCatalogueDisplay()
      AddImage("Alpha", "ImagePath=C:\Italy\a.jpg")
      AddImage("Beta", "ImagePath=C:\Italy\b.jpg")
      AddImage("Gamma", "ImagePath=C:\Spain\c.jpg")
      TickTheWholeDiskCatalogue()
      ' The display says "Un-registered" on entering each level: the tree, the disk, then
      ' Italy, whose images are loading when Abort is pressed.
      Dim i_Levels = 0
      mo_Spy.OnMessage = Sub(m)
                            If Not m.Params.Contains("Un-registered") Then Exit Sub
                            i_Levels += 1
                            ' Abort is pressed from inside the message handler, at the third
                            ' notice.
                            If i_Levels = 3 Then Click("btnAbortSearch")
                         End Sub
      Click("btnDCDisplay")

      ' Only Alpha is listed: Beta and the Spain folder are skipped, and the abort is reported
      ' once, not once per level.
      Assert.Equal("1", Rows("dgResults"))
      Assert.Single(mo_Spy.Messages, Function(m) m.Contains("Image load aborted!"))
   End Sub

   <Fact>
   Public Sub TheDiskCatalogueDisplaysATitleWithAnAmpersand()
      ' AddImage writes the title escaped, and the display still has to read it back as one
      ' result.
      AddImage("Tom & Jerry", "ImagePath=C:\Photos\a.jpg")
      TickTheWholeDiskCatalogue()
      Click("btnDCDisplay")
      Assert.Equal("1", Rows("dgResults"))
   End Sub

   <Fact>
   Public Sub ExportWritesTheResultsAndListsTheFailures()
      AddImage("Alpha")
      ' An empty path, so this image fails to export and is listed among the errors.
      AddImage("Beta", "ImagePath=")
      ' A folder of its own under a GUID name, deleted in the Finally block.
      Dim s_Folder = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "PhotoCat" & Guid.NewGuid.ToString("N"))).FullName
      ' Stored as the last export folder, so the Browse For Folder dialog, answered OK, yields it.
      Registry.LocalMachine.CreateSubKey(mcs_Root).SetValue("LastExportFolder", s_Folder)
      Try
         Open()
         SearchAll()
         mo_Answers.Enqueue({"OK"})
         ' Export Options gets rbDataBase checked, with its paired value ignored, then btnOK; the
         ' last btnOK closes Export Errors.
         mo_Answers.Enqueue({"btnOK", "rbDataBase", ""})
         mo_Answers.Enqueue({"btnOK"})
         ' Cleared so the check below sees only the export's three dialogs.
         mo_Seen.Clear()
         Click("btnExport")
         Assert.Equal({"Alpha.jpg"}, IO.Directory.GetFiles(s_Folder).Select(Function(f) IO.Path.GetFileName(f)))
         ' The written file has exactly the bytes of the stored thumbnail.
         Assert.Equal(IO.File.ReadAllBytes(IO.Path.Combine(s_Folder, "Alpha.jpg")), Convert.FromBase64String(ms_Thumbnail))
         Assert.Equal({"Browse For Folder", "Export Options", "Export Errors"}, mo_Seen)
      Finally
         IO.Directory.Delete(s_Folder, True)
      End Try
   End Sub

   <Fact>
   Public Sub PrintPreviewIsOfferedRegisteredAndBuildsPagesOnThePdfQueue()
      For i = 1 To 30
         AddImage("Image" & i)
      Next
      Open("<Licence UMonths=""-1"" />")
      ' Disabled before results exist and enabled once the search has filled them.
      Assert.False(CType(Main("btnPrintPreview"), ToolBarButton).Enabled)
      SearchAll()
      Assert.True(CType(Main("btnPrintPreview"), ToolBarButton).Enabled)

      ' The preview's pages, drawn when it is shown.
      Dim l_Pages As Integer = 0
      Dim l_Preview = CType(S("ppdPreview"), PrintPreviewDialog).PrintPreviewControl
      ' The handler refreshes the preview so its pages are laid out, then counts the control's
      ' private page_infos array.
      AddHandler CType(S("ppdPreview"), PrintPreviewDialog).Shown,
         Sub()
            l_Preview.Refresh()
            l_Pages = CType(GetType(PrintPreviewControl).GetField("page_infos", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(l_Preview), Array).Length
         End Sub
      ' Closes the preview after its Shown handler has run.
      mo_Answers.Enqueue({"Close"})
      Tool("Print Preview")
      Dim l_Document = CType(S("me_PrinterDoc"), Drawing.Printing.PrintDocument)
      Assert.Equal("PDF", l_Document.PrinterSettings.PrinterName)
      Assert.Equal(30, CInt(S("mi_ImagesPrinted")))
      ' Pages equal the ceiling of images over images per page; with, say, 4 per row and 5 per
      ' column, 30 images need 2 pages.
      Assert.Equal(Math.Ceiling(30 / (CInt(S("mi_ImagesPerRow")) * CInt(S("mi_ImagesPerCol")))), l_Pages)
      Assert.True(l_Pages > 1)
   End Sub

   <Fact>
   Public Sub PageSetupStoresItsMarginsOnlyWhenAccepted()
      Open()
      mo_Answers.Enqueue({"Cancel"})
      ' Each answer is tried twice, so the second opening starts from the first one's outcome;
      ' cancelled, the margins stay at 39 and no Margins value is written.
      Menu("mnuPageSetup")
      mo_Answers.Enqueue({"Cancel"})
      Menu("mnuPageSetup")
      Assert.Equal(New Drawing.Printing.Margins(39, 39, 39, 39), CType(S("me_PageSettings"), Drawing.Printing.PageSettings).Margins)
      Assert.Null(Registry.LocalMachine.OpenSubKey(mcs_Root).GetValue("Margins"))

      mo_Answers.Enqueue({"OK"})
      Menu("mnuPageSetup")
      mo_Answers.Enqueue({"OK"})
      Menu("mnuPageSetup")
      ' Accepted, the margins are stored as four comma-separated numbers.
      Assert.Equal("39,39,39,39", Registry.LocalMachine.OpenSubKey(mcs_Root).GetValue("Margins"))
   End Sub

   <Fact>
   Public Sub ReturningToAWindowSetsPageSetupAndTheLastForm()
      ' PhotoCat starts with the catalogue window, the one last used (with a location tree in it,
      ' Mono raises no GotFocus on its return); after the search and the log books each window is
      ' brought back by the toolbar, and the search by a click (Mono activates the clicked MDI
      ' child as Activate does).
      Catalogue.Run(ms_File, mcs_Nodes)
      Registry.LocalMachine.CreateSubKey(mcs_Root).SetValue("LastForm", "frmCtgMain")
      Open()
      Tool("Log Books")
      Tool("Images")
      ' Page Setup is off while the catalogue window is active, and LastForm still names that
      ' window.
      Assert.False(CType(Main("mnuPageSetup"), MenuItem).Enabled)
      Assert.Equal("frmCtgMain", Registry.LocalMachine.OpenSubKey(mcs_Root).GetValue("LastForm"))
      Tool("Log Books")
      ' Switching to the log books records that window as LastForm.
      Assert.Equal("frmAdventureLog", Registry.LocalMachine.OpenSubKey(mcs_Root).GetValue("LastForm"))
      Tool("Search")
      Assert.True(CType(Main("mnuPageSetup"), MenuItem).Enabled)
      Tool("Images")
      ' Activated as a click would do it, and Page Setup comes back with the search window.
      mo_Search.Activate()
      Assert.True(CType(Main("mnuPageSetup"), MenuItem).Enabled)
   End Sub

   <Fact>
   Public Sub ReturningToTheToolboxAfterTheSearchEnablesItsPrintPreview()
      ' Registered, the toolbox opened by the toolbar after the search: AstroTBox refuses the test
      ' host (its entry-assembly check); its box is closed as a user closes it, and the
      ' Application.Exit that follows is cancelled by the main window, so the windows stay open.
      Licences.Grant(GetType(AstroTBox.AstroTBox), GetType(AstroTBox.LatLonBox))
      Open("<Licence UMonths=""-1"" />")
      ' Only a close caused by Application.Exit is cancelled; other closes go ahead.
      AddHandler mo_Main.FormClosing, Sub(s, e) e.Cancel = e.CloseReason = CloseReason.ApplicationExitCall
      AstroTBoxTests.PastItsRefusal(Function()
                                       Tool("Photographer's Toolbox")
                                       Return mo_Main.ActiveMdiChild
                                    End Function)
      ' Print Preview is on for the toolbox, off for the search window without results, and on
      ' again on returning to the toolbox.
      Assert.True(CType(Main("btnPrintPreview"), ToolBarButton).Enabled)
      Tool("Search")
      Assert.False(CType(Main("btnPrintPreview"), ToolBarButton).Enabled)
      Tool("Photographer's Toolbox")
      Assert.True(CType(Main("btnPrintPreview"), ToolBarButton).Enabled)
   End Sub

   <Fact>
   Public Sub TheOptionsShowAndHideTheirPartsOfTheWindow()
      ' The value is inserted before its data set exists; the set saved next gets CDSID 1.
      Write(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomData_Insert, "<CDSID>1</CDSID><DataValue>France</DataValue>")
      mo_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomDataSet_Save, "<Data CDSID=""-1"" CDSTypeID=""1"" Label=""Country"" />", "")
      AddImage("Alpha")
      Open()
      ' Custom data not shown yet: a data set added or removed meanwhile is read when it is shown.
      mo_Main.Notify(New AppFrame.AF_Notify(mo_Main, mo_Main) With {.Message = 7, .Params = "<Data CDSID=""1"" Label=""Country"" />"})
      mo_Main.Notify(New AppFrame.AF_Notify(mo_Main, mo_Main) With {.Message = 8, .Params = "<Data CDSID=""1"" />"})
      Assert.Equal({"tpICriteria", "tpResults"}, CType(S("tcMain"), TabControl).TabPages.Cast(Of TabPage).Select(Function(t) t.Name))

      ' Each menu toggles its option, here on, and the same loop below turns them off again.
      For Each s_Menu In {"mnuOptions_CameraData", "mnuOptions_CustomData", "mnuOptions_Subjects", "mnuOptions_DiskCatalogue"}
         Menu(s_Menu)
      Next
      Assert.Equal({"tpICriteria", "tpResults", "tpECriteria"}, CType(S("tcMain"), TabControl).TabPages.Cast(Of TabPage).Select(Function(t) t.Name))
      Assert.Equal({"tpLocations", "tpSubjects"}, CType(S("tcDataTrees"), TabControl).TabPages.Cast(Of TabPage).Select(Function(t) t.Name))
      Assert.Equal({"tpSearch", "tpDiskCat"}, CType(S("tcResults"), TabControl).TabPages.Cast(Of TabPage).Select(Function(t) t.Name))
      ' The disk catalogue is built when it is shown, with its one disk.
      Assert.Equal("DISK1 (C:)", CType(S("tvwDiskCatalogue"), TreeView).Nodes(0).Text)
      Dim l_Panel = CType(S("dpCustomData"), Control)
      Assert.True(CType(S("gbCustomData"), Control).Visible)
      Assert.Equal("France", String.Join(" ", AllControls(l_Panel).OfType(Of DataCombo.DataCombo)().Single().Items.Cast(Of Object)))

      ' Now the data sets come and go with messages 7, 9 and 8, and 18 marks a tree changed.
      Write(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomData_Insert, "<CDSID>2</CDSID><DataValue>Red</DataValue>")
      mo_Main.Notify(New AppFrame.AF_Notify(mo_Main, mo_Main) With {.Message = 7, .Params = "<Data CDSID=""2"" Label=""Colour"" />"})
      mo_Main.Notify(New AppFrame.AF_Notify(mo_Main, mo_Main) With {.Message = 9, .Params = "<Data CDSID=""2"" />"})
      Assert.Equal({"France", "Red"}, AllControls(l_Panel).OfType(Of DataCombo.DataCombo)().Select(Function(c) String.Join(" ", c.Items.Cast(Of Object))).OrderBy(Function(t) t))
      mo_Main.Notify(New AppFrame.AF_Notify(mo_Main, mo_Main) With {.Message = 8, .Params = "<Data CDSID=""1"" />"})
      Assert.Equal("Red", String.Join(" ", AllControls(l_Panel).OfType(Of DataCombo.DataCombo)().Single().Items.Cast(Of Object)))
      mo_Main.Notify(New AppFrame.AF_Notify(mo_Main, mo_Main) With {.Message = 18, .Params = "<Data Tree=""Subjects"" />"})
      ' Message 18 for Subjects only sets this flag here.
      Assert.True(CBool(S("mb_SubjectsNeedsRefresh")))

      For Each s_Menu In {"mnuOptions_CameraData", "mnuOptions_CustomData", "mnuOptions_Subjects", "mnuOptions_DiskCatalogue"}
         Menu(s_Menu)
      Next
      ' Back off, the optional tabs are removed and the custom data box is hidden.
      Assert.Equal({"tpICriteria", "tpResults"}, CType(S("tcMain"), TabControl).TabPages.Cast(Of TabPage).Select(Function(t) t.Name))
      Assert.Equal({"tpLocations"}, CType(S("tcDataTrees"), TabControl).TabPages.Cast(Of TabPage).Select(Function(t) t.Name))
      Assert.Equal({"tpSearch"}, CType(S("tcResults"), TabControl).TabPages.Cast(Of TabPage).Select(Function(t) t.Name))
      Assert.False(CType(S("gbCustomData"), Control).Visible)
   End Sub

   <Fact>
   Public Sub CustomDataShownWhileTheSearchIsOpenHasNoUpdateButtons()
      mo_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomDataSet_Save, "<Data CDSID=""-1"" CDSTypeID=""1"" Label=""Country"" />", "")
      Open()
      Menu("mnuOptions_CustomData")
      ' One combo for the one data set, and no button carrying a Tag.
      Assert.Single(AllControls(CType(S("dpCustomData"), Control)).OfType(Of DataCombo.DataCombo)())
      Assert.Empty(AllControls(CType(S("dpCustomData"), Control)).OfType(Of Button)().Where(Function(b) b.Tag IsNot Nothing))
   End Sub

   <Fact>
   Public Sub ACommercialLicenceAddsTheOtherTreesAsCriteria()
      ' A tree 4 with two nodes is added by SQL, and image 2 is filed under node 11 below.
      Catalogue.Run(ms_File, "INSERT INTO PC_DTTrees(TreeID, Name, SubTreeName, NodeName, Category) VALUES(4, 'Gear', 'Kind', 'Item', 'I');" &
         "INSERT INTO PC_DTNodes(TreeID, ID, ParentID, Label, SqncNum, Generation, SubTree, Data) VALUES(4, 10, 0, 'Bags', 0, 0, 1, ''), (4, 11, 10, 'Small', 1, 1, 1, '');")
      AddImage("Alpha")
      AddImage("Beta")
      Catalogue.Run(ms_File, "INSERT INTO PC_ImageMVCD(ImageNum, TreeID, ID) VALUES(2, 4, 11)")
      Open("<Licence UMonths=""-1"" Commercial=""Y"" />")
      Dim l_Tabs = CType(S("tcDataTrees"), TabControl)
      Assert.Equal({"Locations", "Gear"}, l_Tabs.TabPages.Cast(Of TabPage).Select(Function(t) t.Text))

      l_Tabs.SelectedIndex = 1
      Dim l_Tree = l_Tabs.SelectedTab.Controls.OfType(Of DataTree.DataTree)().Single()
      l_Tree.ValueSet("11", True)
      ' Each tree tab holds one DataTree and one include button.
      l_Tabs.SelectedTab.Controls.OfType(Of Button)().Single().PerformClick()
      ' No answers this search's dialog; the criterion still finds image 2 alone.
      mo_Answers.Enqueue({"No"})
      Search()
      Assert.Equal("2", Rows("dgResults"))
   End Sub

   <Fact>
   Public Sub ClosingAsksAboutUnsavedResultsAndCancelKeepsTheWindow()
      AddImage("Alpha")
      Open()
      SearchAll()
      ' Yes, then the Save As dialog cancelled: nothing is saved, so the window stays.
      mo_Answers.Enqueue({"Yes"})
      mo_Answers.Enqueue({"Cancel"})
      mo_Search.Close()
      Assert.Single(mo_Main.MdiChildren)
      ' Cancel at the question itself also keeps the window.
      mo_Answers.Enqueue({"Cancel"})
      mo_Search.Close()
      Assert.Single(mo_Main.MdiChildren)
      ' No closes the window without saving.
      mo_Answers.Enqueue({"No"})
      mo_Search.Close()
      Assert.Empty(mo_Main.MdiChildren)
      ' The last two dialogs are the questions from the second and third close, both titled Search
      ' Results.
      Assert.Equal({"Search Results", "Search Results"}, mo_Seen.Skip(mo_Seen.Count - 2))
   End Sub

End Class
