' The photographer's toolbox (frmPTBox) as PhotoCat opens it, with the main window answering its
' messages: depth of field, f-stops, sun and moon, and the coordinates picker. The tables are
' read back from the IE stand-in's documents.
Imports System.Reflection
Imports Microsoft.Win32

Public Class PTBoxTests
   Implements IDisposable

   Private Const mcs_Key As String = "Software\Conquest\PhotoCat"
   Private mo_Main As Global.PhotoCat.PhotoCat
   Private mo_Box As Global.PhotoCat.frmPTBox

   Public Sub New()
      Registry.LocalMachine.DeleteSubKeyTree(mcs_Key & "\PTB", False)
      Registry.LocalMachine.DeleteSubKeyTree(mcs_Key & "\ATB", False)
   End Sub

   Public Sub Dispose() Implements IDisposable.Dispose
      If mo_Box IsNot Nothing Then mo_Box.Dispose()
      If mo_Main IsNot Nothing Then mo_Main.Dispose()
      Global.PhotoCat.PC_Main.gb_IsRegistered = False
      Registry.LocalMachine.DeleteSubKeyTree(mcs_Key & "\PTB", False)
      Registry.LocalMachine.DeleteSubKeyTree(mcs_Key & "\ATB", False)
   End Sub

   ' Opens the toolbox under the main window, registered or not. AstroTBox also asks that the
   ' process be started by PhotoCat's own assembly; under the test host its refusal is closed as a
   ' user would close it.
   Private Function Open(Optional ByVal b_Registered As Boolean = False) As Global.PhotoCat.frmPTBox
      Licences.Grant(GetType(AstroTBox.AstroTBox), GetType(AstroTBox.LatLonBox))
      If b_Registered Then Licences.Grant(GetType(Global.PhotoCat.PhotoCat))
      Try
         mo_Main = New Global.PhotoCat.PhotoCat
      Finally
         Licences.Revoke(GetType(Global.PhotoCat.PhotoCat))
      End Try
      mo_Box = AstroTBoxTests.PastItsRefusal(Function() New Global.PhotoCat.frmPTBox)
      Application.DoEvents()
      mo_Box.Controller = mo_Main
      mo_Box.Show()
      Application.DoEvents()
      Return mo_Box
   End Function

   ' A control or document field of the form, as the form's own code names it.
   Private Function F(ByVal s_Name As String) As Object
      Dim l_Property = GetType(Global.PhotoCat.frmPTBox).GetProperty(s_Name, BindingFlags.NonPublic Or BindingFlags.Instance)
      If l_Property Is Nothing Then Return GetType(Global.PhotoCat.frmPTBox).GetField(s_Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(mo_Box)
      Return l_Property.GetValue(mo_Box)
   End Function

   Private Function Cell(ByVal s_Browser As String, ByVal s_ID As String) As String
      Return CType(F(s_Browser), AxSHDocVw.AxWebBrowser).Document.all.item(s_ID).innerHTML
   End Function

   Private Function Table(ByVal s_Browser As String) As String
      Return CType(F(s_Browser), AxSHDocVw.AxWebBrowser).Document.body.innerHTML
   End Function

   ' The browser's right click on the element s_ID of the depth-of-field table, as Internet
   ' Explorer raises it on the document.
   Private Class RightClick
      Implements mshtml.IHTMLEventObj
      Public Property cancelBubble As Boolean Implements mshtml.IHTMLEventObj.cancelBubble
      Public Property srcElement As mshtml.HTMLElement Implements mshtml.IHTMLEventObj.srcElement
      Public ReadOnly Property x As Integer = 40 Implements mshtml.IHTMLEventObj.x
      Public ReadOnly Property y As Integer = 20 Implements mshtml.IHTMLEventObj.y
   End Class

   ' Right-clicks the element s_ID and chooses s_Item from the menu that pops up, as a user does;
   ' returns the item's caption.
   Private Function RightClickOn(ByVal s_ID As String, ByVal s_Menu As String, ByVal s_Item As String) As String
      Dim l_Doc = CType(CType(F("wbPhotoTBox"), AxSHDocVw.AxWebBrowser).Document, mshtml.HTMLDocumentClass)
      Dim l_Event = CType(GetType(mshtml.HTMLDocumentClass).GetField("HTMLDocumentEvents2_Event_oncontextmenuEvent", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(l_Doc), [Delegate])
      Dim l_Popup = GetType(Menu).GetField("Wnd", BindingFlags.NonPublic Or BindingFlags.Instance)
      ' Mono's menu loop runs no form timers, so the choice is posted from a thread timer.
      Dim l_Timer As Threading.Timer = Nothing
      l_Timer = New Threading.Timer(Sub() mo_Box.BeginInvoke(New MethodInvoker(
         Sub()
            Dim l_Wnd = CType(l_Popup.GetValue(F(s_Menu)), Control)
            If l_Wnd Is Nothing OrElse Not l_Wnd.Visible Then Exit Sub
            l_Timer.Dispose()
            RightClickOn = Menu(s_Item).Text
            l_Wnd.Hide()
            Menu(s_Item).PerformClick()
         End Sub)), Nothing, 100, 100)
      l_Event.DynamicInvoke(New RightClick With {.srcElement = l_Doc.all.item(s_ID)})
      l_Timer.Dispose()
   End Function

   ' Answers the next input box as the user would.
   Private Shared Sub AnswerInput(ByVal s_Text As String)
      Dim l_Timer As New Timer With {.Interval = 50}
      AddHandler l_Timer.Tick, Sub()
                                  For Each l_Form In Application.OpenForms.OfType(Of AppFrame.AF_InputBox)()
                                     l_Timer.Dispose()
                                     l_Form.Controls("txtInput").Text = s_Text
                                     CType(l_Form.Controls("btnOK"), Button).PerformClick()
                                     Exit Sub
                                  Next
                               End Sub
      l_Timer.Start()
   End Sub

   Private Function Menu(ByVal s_Name As String) As MenuItem
      Return CType(F(s_Name), MenuItem)
   End Function

   Private Function Saved(ByVal s_Name As String) As Object
      Return Registry.LocalMachine.OpenSubKey(mcs_Key & "\PTB").GetValue(s_Name)
   End Function

   <Fact>
   Public Sub DepthOfFieldOfA50mmLensAtF8On35mmIsTheTextbookTable()
      Open()
      ' 35 mm film and the short-side circle of confusion: 0.254 mm × 24 / 203.2 = 0.03 mm.
      F("txtFLength").Text = "50"
      CType(F("btnDOFCalc"), Button).PerformClick()
      ' f/8 is the fourth default f-stop, 2 m the second focus distance. H = 50² / (0.03 × 8) =
      ' 10416.7 mm; at 2 m the near limit is H·s / (H + s − f) = 1.685 m, the far limit
      ' H·s / (H − (s − f)) = 2.461 m; focused at H the near limit is H² / (2H − f) = 5.221 m.
      Assert.Equal("8", Cell("wbPhotoTBox", "txtfS3"))
      Assert.Equal("10.417", Cell("wbPhotoTBox", "txtHF3"))
      Assert.Equal("2", Cell("wbPhotoTBox", "txtFD1"))
      Assert.Equal("1.685", Cell("wbPhotoTBox", "txtNL1_3"))
      Assert.Equal("2.461", Cell("wbPhotoTBox", "txtFL1_3"))
      Assert.Equal("5.221", Cell("wbPhotoTBox", "txtNL7_3"))
      Assert.Equal("inf", Cell("wbPhotoTBox", "txtFL7_3"))
      ' Angle of view of 36 × 24 mm at 50 mm: 27.0° vertical, 39.6° horizontal, 46.8° diagonal.
      Assert.Equal("27", F("lbl_AOV_V").Text)
      Assert.Equal("39.6", F("lbl_AOV_H").Text)
      Assert.Equal("46.8", F("lbl_AOV_D").Text)
      ' Choosing 6x6 recalculates: the circle of confusion of the 60 mm side is 0.075 mm.
      CType(F("rbFF6x6"), RadioButton).PerformClick()
      Assert.Equal("4.167", Cell("wbPhotoTBox", "txtHF3"))
   End Sub

   <Fact>
   Public Sub FStopPlusOneStopIsTheNextFullStop()
      Open()
      F("txtfS_1").Text = "8"
      F("txtStops").Text = "1"
      Assert.Equal("11.3", F("txtfS_2").Text)
   End Sub

   <Fact>
   Public Sub TheTablesMenuRemovesAndAddsFStopsAndDistancesAndTheToolboxKeepsThem()
      Open(True)
      Assert.Equal("Remove f/8", RightClickOn("txtfS3", "mnuRC_fS", "mnuRC_fS_Remove"))
      AnswerInput("9.5")
      RightClickOn("txtfS0", "mnuRC_fS", "mnuRC_fS_Add")
      Assert.Equal("Remove 1 metres", RightClickOn("txtFD0", "mnuRC_FD", "mnuRC_FD_Remove"))
      Assert.Equal("2.8,4,5.6,9.5,11,16,22", Saved("fStops"))
      Assert.Equal("2,4,8,16,25,100", Saved("FocusDistances"))
      Assert.Equal("9.5", Cell("wbPhotoTBox", "txtfS3"))
      Assert.Equal("2", Cell("wbPhotoTBox", "txtFD0"))
      Assert.NotEmpty(Cell("wbPhotoTBox", "txtNL0_3"))

      mo_Box.Dispose()
      Open()
      Assert.Equal("9.5", Cell("wbPhotoTBox", "txtfS3"))
      Assert.Equal("2", Cell("wbPhotoTBox", "txtFD0"))
      CType(F("btnUseDefaults"), Button).PerformClick()
      Assert.Equal("8", Cell("wbPhotoTBox", "txtfS3"))
      Assert.Equal("1", Cell("wbPhotoTBox", "txtFD0"))
      Assert.Equal("2.8,4,5.6,8,11,16,22", Saved("fStops"))
      Assert.Equal("1,2,4,8,16,25,100", Saved("FocusDistances"))
   End Sub

   <Fact>
   Public Sub FeaturesForRegisteredUsersStayOffWhileUnregistered()
      Open()
      Assert.False(Menu("mnuRC_fS_Add").Enabled)
      Assert.False(Menu("mnuRC_FD_Remove").Enabled)
      Assert.False(F("chkRSSun").Enabled)
      Assert.False(F("txtDTInterval").Enabled)
   End Sub

   ' Sets the place and dates of the astrometry tab as the user types them.
   Private Sub Place(ByVal s_From As String, ByVal s_To As String, ByVal s_GMT As String, ByVal d_Lat As Double, ByVal d_Lon As Double)
      CType(F("tcMain"), TabControl).SelectedTab = CType(F("tpAstroTBox"), TabPage)
      F("txtDateFrom").Text = s_From
      F("txtDateTo").Text = s_To
      F("txtGMTDeviation").Text = s_GMT
      CType(F("llbLat"), AstroTBox.LatLonBox).DegreesDec = d_Lat
      CType(F("llbLon"), AstroTBox.LatLonBox).DegreesDec = d_Lon
   End Sub

   <Fact>
   Public Sub MoonPhasesOfAMonthAreTabledUnderTheirPhases()
      Open()
      Place("01 Apr 2024", "30 Apr 2024", "0", 51.5074, -0.1278)
      CType(F("rbLunaPhases"), RadioButton).Checked = True
      CType(F("btnCalc"), Button).PerformClick()
      ' April 2024: last quarter 2 Apr, new moon 8 Apr, first quarter 15 Apr, full moon 23 Apr.
      Assert.Contains("<TD>&nbsp;</TD><TD>&nbsp;</TD><TD>&nbsp;</TD><TD>02 Apr 2024</TD></TR>" &
                      "<TR><TD>08 Apr 2024</TD><TD>15 Apr 2024</TD><TD>23 Apr 2024</TD></TR>", Table("wbLunaPhases"))
   End Sub

   <Fact>
   Public Sub SunriseAndSunsetAreTabledForTheDay()
      Open()
      Place("21 Jun 2024", "21 Jun 2024", "1", 51.5074, -0.1278)
      CType(F("rbRiseSet"), RadioButton).Checked = True
      CType(F("btnCalc"), Button).PerformClick()
      Dim l_Place As New AstroTBox.AstroTBox.CoOrd_LatLon With {.UTDeviation = 1}
      l_Place.Latitude.DegreesDec = 51.5074
      l_Place.Longitude.DegreesDec = -0.1278
      Dim l_Day = CType(CType(F("me_AstroTBox"), AstroTBox.AstroTBox).SunRSTimes(#6/21/2024#, #6/21/2024#, l_Place).DocumentElement.FirstChild, XmlElement)
      Dim s_Table = Table("wbRS")
      Console.Error.WriteLine(s_Table)
      Assert.Contains("BGCOLOR='CYAN' >" & l_Day.GetAttribute("Rise") & "</TD><TD VALIGN='CENTER' BGCOLOR='CYAN' >" & l_Day.GetAttribute("Set") & "</TD>", s_Table)
   End Sub

   ' A new catalogue whose Co-Ordinates tree holds Paris under Europe, as PhotoCat's data source.
   Private Function NewCatalogue() As String
      Dim s_File = Catalogue.NewFile()
      Catalogue.Run(s_File, "INSERT INTO PC_DTNodes(TreeID, ID, ParentID, Label, SqncNum, Generation, SubTree, Data) VALUES" &
                            "(3, 1, 0, 'Europe', 0, 0, 1, ''), (3, 2, 1, 'Paris', 1, 1, 1, '<Data><CoOrd LAT=""48.8566"" LON=""2.3522"" GMT=""1"" /></Data>')")
      Catalogue.Register(mcs_Key, "Production", s_File)
      Return s_File
   End Function

   ' Once the places dialog shows, chooses the node s_Label (its label starts so) from the tree's
   ' right-click menu item s_Item, as the user does.
   Private Shared Sub ChooseFromPlaces(ByVal s_Label As String, ByVal s_Item As String)
      Dim l_Timer As New Timer With {.Interval = 50}
      Dim li_Ticks As Integer = 0
      AddHandler l_Timer.Tick, Sub()
                                  For Each l_Form In Application.OpenForms.OfType(Of Global.PhotoCat.frmCoOrdinates)().Where(Function(f) f.Visible)
                                     Dim l_Tree = l_Form.Controls.OfType(Of DataTree.DataTree)().First()
                                     ' The dialog may show before its tree has loaded (given 5 s).
                                     li_Ticks += 1
                                     If CType(l_Tree.Controls(0), TabControl).SelectedTab Is Nothing And li_Ticks < 100 Then Exit Sub
                                     l_Timer.Dispose()
                                     Dim l_View = CType(CType(l_Tree.Controls(0), TabControl).SelectedTab.Controls(0), TreeView)
                                     l_View.SelectedNode = l_View.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text.StartsWith(s_Label))
                                     CType(GetType(DataTree.DataTree).GetProperty(s_Item, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(l_Tree), MenuItem).PerformClick()
                                     Exit Sub
                                  Next
                               End Sub
      l_Timer.Start()
   End Sub

   <Fact>
   Public Sub PickingAPlaceOfTheCoOrdinatesTreeFillsLatitudeLongitudeAndGMT()
      Dim s_File = NewCatalogue()
      Try
         Licences.Grant(GetType(DataTree.DataTree))
         Open()
         ChooseFromPlaces("Paris", "mnuNodeSelect")
         CType(F("tcMain"), TabControl).SelectedTab = CType(F("tpAstroTBox"), TabPage)
         CType(F("btnCoOrds"), Button).PerformClick()
         Assert.Equal(48.8566, CType(F("llbLat"), AstroTBox.LatLonBox).DegreesDec, 3)
         Assert.Equal(2.3522, CType(F("llbLon"), AstroTBox.LatLonBox).DegreesDec, 3)
         Assert.Equal("1", F("txtGMTDeviation").Text)
      Finally
         If mo_Box IsNot Nothing Then mo_Box.Close()
         Catalogue.Unregister(mcs_Key, "Production")
         IO.File.Delete(s_File)
      End Try
   End Sub

   <Fact>
   Public Sub EditingAPlacesCoOrdinatesStoresThemInTheTree()
      Dim s_File = NewCatalogue()
      Try
         Licences.Grant(GetType(DataTree.DataTree))
         Open()
         Dim l_Timer As New Timer With {.Interval = 50}
         AddHandler l_Timer.Tick, Sub()
                                     For Each l_Form In Application.OpenForms.OfType(Of Global.PhotoCat.frmCoOrdUpdate)().Where(Function(f) f.Visible)
                                        l_Timer.Dispose()
                                        Assert.Equal(48.8566, CType(l_Form.Controls("llbLat"), AstroTBox.LatLonBox).DegreesDec, 3)
                                        CType(l_Form.Controls("llbLat"), AstroTBox.LatLonBox).DegreesDec = 45.764
                                        CType(l_Form.Controls("llbLon"), AstroTBox.LatLonBox).DegreesDec = 4.8357
                                        l_Form.Controls("txtGMTDeviation").Text = "2"
                                        CType(l_Form.Controls("btnOK"), Button).PerformClick()
                                        For Each l_Places In Application.OpenForms.OfType(Of Global.PhotoCat.frmCoOrdinates)()
                                           l_Places.BeginInvoke(New MethodInvoker(Sub() CType(l_Places.Controls("btnClose"), Button).PerformClick()))
                                        Next
                                        Exit Sub
                                     Next
                                  End Sub
         l_Timer.Start()
         ChooseFromPlaces("Paris", "mnuNodeEditData")
         CType(F("tcMain"), TabControl).SelectedTab = CType(F("tpAstroTBox"), TabPage)
         CType(F("btnCoOrds"), Button).PerformClick()
         Dim l_Data As New XmlDocument
         l_Data.LoadXml(CStr(Catalogue.Table(s_File, "SELECT Data FROM PC_DTNodes WHERE TreeID = 3 AND ID = 2").Rows(0)(0)))
         Dim l_CoOrd = CType(l_Data.DocumentElement.FirstChild, XmlElement)
         Assert.Equal(45.764, CDbl(l_CoOrd.GetAttribute("LAT")), 3)
         Assert.Equal(4.8357, CDbl(l_CoOrd.GetAttribute("LON")), 3)
         Assert.Equal("2", l_CoOrd.GetAttribute("GMT"))
      Finally
         If mo_Box IsNot Nothing Then mo_Box.Close()
         Catalogue.Unregister(mcs_Key, "Production")
         IO.File.Delete(s_File)
      End Try
   End Sub

   <Fact>
   Public Sub SunAndMoonWithinDegreesRunsToTheEndOfTheToDay()
      Open(True)
      Place("21 Jun 2024", "21 Jun 2024", "1", 51.5074, -0.1278)
      ' Altitudes 0 to 180 degrees apart (past azimuth 180 an altitude counts as 180 less it),
      ' hour by hour through the one day.
      F("txtIsWithin").Text = "90"
      F("txtIWPlusMinus").Text = "90"
      CType(F("rbIsWithin"), RadioButton).Checked = True
      CType(F("btnCalc"), Button).PerformClick()
      Assert.Contains(">21 Jun 2024 01:00</TD><TD>10 12</TD>", Table("wbIsWithin"))
      Assert.Contains(">21 Jun 2024 16:00</TD><TD>-46 0</TD>", Table("wbIsWithin"))
   End Sub

   <Fact>
   Public Sub RiseAndSetWithinMinutesMarksTheDayAndItsEvents()
      Open()
      Place("21 Jun 2024", "22 Jun 2024", "1", 51.5074, -0.1278)
      CType(F("rbRSWithin"), RadioButton).Checked = True
      CType(F("btnCalc"), Button).PerformClick()
      ' On 21 June moonrise (21:44) comes within 30 minutes of sunset (21:22): the day is bold
      ' and both events red.
      Assert.Contains("STYLE='COLOR:WHITE; FONT-WEIGHT:BOLD;'>21</TD><TD VALIGN='CENTER' BGCOLOR='SILVER'  STYLE='FONT-WEIGHT:BOLD; COLOR:RED'>21:44</TD>", Table("wbRSWithin"))
      Assert.Contains("BGCOLOR='CYAN'  STYLE='FONT-WEIGHT:BOLD; COLOR:RED'>21:22</TD>", Table("wbRSWithin"))
   End Sub

   <Fact>
   Public Sub TheDaysTransitionsAreTabledAndPlotted()
      Open()
      Place("21 Jun 2024", "21 Jun 2024", "1", 51.5074, -0.1278)
      CType(F("rbDTPlot"), RadioButton).Checked = True
      CType(F("btnCalc"), Button).PerformClick()
      ' The sun hour by hour above the horizon, the first at 05:00 (altitude 1° 11', azimuth 52° 11').
      Assert.Contains("<TD>05:00</TD><TD>1 11</TD><TD>52 11</TD>", Table("wbDT"))
      Assert.True(CType(F("pbAstro"), Control).Visible)
      ' The plot's eye is set: the scene went through the OpenGL stand-in.
      Assert.NotEqual(-1.0, CDbl(F("mi_ZEye")))
   End Sub

   <Fact>
   Public Sub PrintPreviewOfTheDepthOfFieldTableDrawsItsRowsOnTheLandscapePage()
      Open(True)
      F("txtFLength").Text = "50"
      Dim l_Preview As PrintPreviewDialog = Nothing
      Dim l_Timer As New Timer With {.Interval = 100}
      AddHandler l_Timer.Tick, Sub()
                                  For Each l_Form In Application.OpenForms.OfType(Of PrintPreviewDialog)().Where(Function(f) f.Visible)
                                     l_Timer.Dispose()
                                     l_Preview = l_Form
                                     l_Form.Close()
                                     Exit Sub
                                  Next
                               End Sub
      l_Timer.Start()
      ' The main window's Print Preview button, sent to the active child.
      Dim l_Notify As New AppFrame.AF_Notify(mo_Main, mo_Main)
      l_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_DoCommand
      l_Notify.Params = "<Data Command=""PrintPreview"" />"
      mo_Box.Notify(l_Notify)
      Assert.Same(F("ppdPreview"), l_Preview)
      Dim l_Document = CType(F("me_DOFPrintDoc"), Drawing.Printing.PrintDocument)
      Assert.True(l_Document.DefaultPageSettings.Landscape)
      Assert.False(String.IsNullOrEmpty(l_Document.PrinterSettings.PrinterName))
      ' The page drew the seven focus distances and the hyperfocal row of the 50 mm table.
      Assert.Equal(8, F("mi_prt_DOFIdx"))
      Assert.Equal("10.417", CType(F("me_prt_HFDs"), XmlDocument).DocumentElement.ChildNodes(3).InnerText)
   End Sub

   <Fact>
   Public Sub TheTaskShowsItsTableAndAnInvalidDateIsRefused()
      Open()
      CType(F("tcMain"), TabControl).SelectedTab = CType(F("tpAstroTBox"), TabPage)
      CType(F("rbRiseSet"), RadioButton).Checked = True
      Assert.True(CType(F("wbRS"), Control).Visible)
      Assert.False(CType(F("wbLunaPhases"), Control).Visible)
      CType(F("rbDTPlot"), RadioButton).Checked = True
      Assert.True(CType(F("pbAstro"), Control).Visible)
      Assert.False(F("txtDateTo").Enabled)
      ' Leaving the From box with no date in it keeps the focus there and says so.
      Dim l_From = CType(F("txtDateFrom"), TextBox)
      l_From.Focus()
      l_From.Text = "31 Feb 2024"
      CType(F("txtGMTDeviation"), TextBox).Focus()
      Assert.True(l_From.Focused)
      Assert.Equal("Invalid date", CType(GetType(Global.PhotoCat.PhotoCat).GetProperty("sbrMain", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(mo_Main), Control).Text)
   End Sub

   <Fact>
   Public Sub TheToolboxOpensWithTheLastPlaceAndDates()
      Open()
      Place("01 Apr 2024", "30 Apr 2024", "2", 48.8566, 2.3522)
      CType(F("btnCalc"), Button).PerformClick()
      mo_Box.Dispose()
      Open()
      Assert.Equal("01 Apr 2024", F("txtDateFrom").Text)
      Assert.Equal("30 Apr 2024", F("txtDateTo").Text)
      Assert.Equal("2", F("txtGMTDeviation").Text)
      Assert.Equal(48.8566, CType(F("llbLat"), AstroTBox.LatLonBox).DegreesDec, 3)
      Assert.Equal(2.3522, CType(F("llbLon"), AstroTBox.LatLonBox).DegreesDec, 3)
   End Sub

End Class
