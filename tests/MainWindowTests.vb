Imports System.Reflection
Imports Microsoft.Win32

' The main window's jobs as a user runs them: PhotoCat started behind the component licences
' (itself unregistered) on a new catalogue in a test registry; toolbar, menus, options, help
' cards, about and the messages between the windows.
Public Class MainWindowTests
   Implements IDisposable

   ''' <summary>
   ''' Field initialisers run in declaration order, so the catalogue file exists before the test
   ''' registry is built on it; each test instance gets its own file and registry.
   ''' </summary>
   Private ms_File As String = Catalogue.NewFile()
   Private me_Registry As New StartTests.TestRegistry(ms_File)
   Private me_Main As PhotoCat

   ''' <summary>
   ''' Tears down in reverse order of creation: the window that reads the test registry goes first,
   ''' then the registry, and the catalogue file last.
   ''' </summary>
   Public Sub Dispose() Implements IDisposable.Dispose
      If me_Main IsNot Nothing Then me_Main.Dispose()
      me_Registry.Dispose()
      IO.File.Delete(ms_File)
   End Sub

   Private Function Options() As RegistryKey
      ' CreateSubKey opens the key or creates it, so tests can read or set options before PhotoCat
      ' has written any.
      Return Registry.LocalMachine.CreateSubKey(StartTests.TestRegistry.Root & "\Options")
   End Function

   ' Starts PhotoCat as Main does; returns the dialogs that its start showed.
   Private Function Start() As List(Of String)
      ' PhotoCat's own type is left out of the grant, so it starts unregistered and its start
      ' shows the licence dialog that AboutShowsUnregistered looks for.
      Licences.Grant(GetType(DataCombo.DataCombo), GetType(DataGrid.DataGrid), GetType(DataImage.DataImage), GetType(DataImage.ThumbnailViewer),
                     GetType(DataTree.DataTree), GetType(mvDataTree.mvDataTree), GetType(DataPanel.DataPanel), GetType(DataWords.DataWords),
                     GetType(LogiBox.LogiBox), GetType(PeldeRex.DirSelector.DirSelector), GetType(AstroTBox.AstroTBox))
      Return Modal(Sub()
                      me_Main = New PhotoCat
                      me_Main.Show()
                      ' Pumps messages so that the dialogs raised while the window shows are
                      ' opened and recorded before Start returns.
                      Application.DoEvents()
                   End Sub)
   End Function

   ' Runs a_Action; each modal window that it opens is read (name, title, the texts of its
   ' controls), handed to a_InDialog if given, and closed as the user closes it.
   Private Function Modal(ByVal a_Action As Action, Optional ByVal a_InDialog As Action(Of Form) = Nothing) As List(Of String)
      Dim l_Seen As New List(Of String)
      ' A forms timer ticks only while messages are pumped, that is inside a modal dialog's own
      ' loop or a DoEvents call. Using stops it once a_Action returns, so nothing opened
      ' afterwards is closed.
      Using l_Timer As New Timer With {.Interval = 100}
         AddHandler l_Timer.Tick, Sub()
                                     For Each l_Form As Form In Application.OpenForms
                                        If l_Form.Modal Then
                                           ' An entry reads, for example, "frmAbout: About:
                                           ' ...|...": the name, the title, then each control's
                                           ' text joined by bars. AboutShowsUnregistered matches
                                           ' the ": Invalid Licence: " part.
                                           l_Seen.Add(l_Form.Name & ": " & l_Form.Text & ": " & String.Join("|", l_Form.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                           If a_InDialog IsNot Nothing Then a_InDialog(l_Form)
                                           l_Form.Close()
                                           ' Closing a form changes Application.OpenForms, so the
                                           ' loop stops after one form; a second dialog is handled
                                           ' on a later tick.
                                           Exit For
                                        End If
                                     Next
                                  End Sub
         l_Timer.Start()
         a_Action()
      End Using
      Return l_Seen
   End Function

   Private Function Member(Of T)(ByVal o_Form As Form, ByVal s_Name As String) As T
      ' Controls are read as non-public instance properties. An unknown name makes GetProperty
      ' return Nothing, and the call then fails with a NullReferenceException.
      Return CType(o_Form.GetType.GetProperty(s_Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(o_Form), T)
   End Function

   Private Function Menu(ByVal s_Name As String) As MenuItem
      Return Member(Of MenuItem)(me_Main, s_Name)
   End Function

   Private Function Child(ByVal s_Name As String) As Form
      ' Single throws when the window is not open or is open twice, so it also checks that the
      ' window was opened just once.
      Return me_Main.MdiChildren.Single(Function(f) f.Name = s_Name)
   End Function

   Private Sub Click(ByVal s_Button As String)
      PressTool(Member(Of ToolBar)(me_Main, "tbrMain"), s_Button)
   End Sub

   Private Sub Send(ByVal o_Sender As Object, ByVal i_Message As Integer, ByVal s_Params As String)
      ' The sender is passed as both constructor arguments. The tests use the message numbers 17
      ' (show an image in the catalogue) and 3 (status text).
      me_Main.Notify(New AppFrame.AF_Notify(o_Sender, o_Sender) With {.Message = i_Message, .Params = s_Params})
   End Sub

   <Fact>
   Public Sub EachToolbarButtonOpensItsWindowOnce()
      Start()
      ' AstroTBox also asks that the process be started by PhotoCat's own assembly; under the test
      ' host it refuses (closed here as the user closes it) and calls Application.Exit, which the
      ' test has the main window decline.
      AddHandler me_Main.FormClosing, Sub(o, e) e.Cancel = (e.CloseReason = CloseReason.ApplicationExitCall)
      Dim s_Buttons = {"Images", "Search", "Log Books", "Photographer's Toolbox"}
      For Each l_Button In s_Buttons
         Modal(Sub() Click(l_Button))
      Next
      ' Page setup is the search's: the toolbox, opened last, turns it off.
      Assert.False(Menu("mnuPageSetup").Enabled)
      ' A second click on each button must not add a window; the exact list of four names below
      ' proves that.
      For Each l_Button In s_Buttons
         Modal(Sub() Click(l_Button))
      Next

      Assert.Equal({"frmCtgMain", "frmSearch", "frmAdventureLog", "frmPTBox"}, me_Main.MdiChildren.Select(Function(f) f.Name))
   End Sub

   <Fact>
   Public Sub AnOptionFromTheMenuReachesTheCatalogueAndIsStored()
      Start()
      Click("Images")
      Dim l_Tabs = Member(Of TabControl)(Child("frmCtgMain"), "tcMain")
      Dim l_CameraData = Member(Of TabPage)(Child("frmCtgMain"), "tpCameraDetails")
      Assert.False(l_Tabs.TabPages.Contains(l_CameraData))

      Menu("mnuOptions_CameraData").PerformClick()
      Assert.True(l_Tabs.TabPages.Contains(l_CameraData))
      Assert.True(Menu("mnuOptions_CameraData").Checked)
      ' The menu click writes the option straight away, so the test registry already holds it
      ' before the window closes.
      Assert.Equal("yes", Options.GetValue("ShowCameraData"))

      Menu("mnuOptions_CameraData").PerformClick()
      Assert.False(l_Tabs.TabPages.Contains(l_CameraData))
      Assert.Equal("no", Options.GetValue("ShowCameraData"))
   End Sub

   <Fact>
   Public Sub MessageSeventeenFromTheSearchOpensTheCatalogueOnThatImage()
      Catalogue.Run(ms_File, "INSERT INTO PC_Images(ImageNum, Title, Width, Height, XRes, YRes, ImageSize, RotationAngle, EComp, FComp, MeterID, PModeID, FSyncID, FSpeedID, ExtraData)" &
                             " VALUES (7, 'Harbour', 1, 1, 1, 1, 1, 0, '', '', 1, 1, 1, 1, '<Data />')")
      Start()
      Click("Search")
      ' As the search's "Show in main" sends it.
      Send(Child("frmSearch"), 17, "<Data ImageNum=""7"" />")

      Assert.Equal("frmCtgMain", me_Main.ActiveMdiChild.Name)
      Assert.Equal("7", Member(Of TextBox)(Child("frmCtgMain"), "txtINum").Text)
      Assert.Equal("Harbour", Member(Of Control)(Child("frmCtgMain"), "txtTitle").Text)
   End Sub

   <Fact>
   Public Sub AboutShowsUnregistered()
      Assert.Contains(Start(), Function(s) s.Contains(": Invalid Licence: "))
      Dim s_User As String = Nothing
      Dim s_Version As String = Nothing
      ' The labels are read inside a_InDialog, because Modal closes the form right after calling
      ' it.
      Modal(Sub() Menu("mnuHelpAbout").PerformClick(), Sub(f)
                                                          s_User = f.Controls("lblUser").Text
                                                          s_Version = f.Controls("lblVersion").Text
                                                       End Sub)
      Assert.Equal("UNREGISTERED", s_User)
      Assert.Equal("Version: 1.0", s_Version)
   End Sub

   <Fact>
   Public Sub TheStatusMessageClearsAfterItsInterval()
      Start()
      Send(me_Main, 3, "<Data Text=""Already exists!"" Interval=""1"" Beep=""Y"" />")
      Dim l_Status = Member(Of StatusBar)(me_Main, "sbrMain")
      Assert.Equal("Already exists!", l_Status.Text)
      ' The message asks for a 1-second interval; the extra half second is a margin. Messages keep
      ' being pumped so the window's own timer can tick, which a plain sleep would block.
      Dim t_Until = Now.AddSeconds(1.5)
      While Now < t_Until
         Application.DoEvents()
      End While
      Assert.Equal("", l_Status.Text)
   End Sub

   <Fact>
   Public Sub HelpCardsAtTheStartShowACardAndTurnTheOptionOff()
      ' Set before Start because the main window reads this option while it starts.
      Options.SetValue("ShowHelpAtStartup", "yes")
      Dim s_Page As String = Nothing
      Dim l_Seen = Start()
      Assert.Contains(l_Seen, Function(s) s.StartsWith("frmHelpCards"))
      Assert.True(Menu("mnuOptions_SHAS").Checked)

      Modal(Sub() Menu("mnuView_HelpCards").PerformClick(),
            Sub(f)
               Dim l_Cards = Member(Of DataCombo.DataCombo)(f, "dcHelpCards")
               ' Index 2 is the third card; its URL column gives the page that is checked below.
               l_Cards.SelectedIndex = 2
               s_Page = l_Cards.ItemData("URL")
               ' The checkbox is cleared before Modal closes the dialog, and closing it stores
               ' "no" and clears the menu check.
               Member(Of CheckBox)(f, "chkShowAtStartup").Checked = False
            End Sub)
      Assert.Equal("PC_HCSearch_01.htm", s_Page)
      Assert.Equal("no", Options.GetValue("ShowHelpAtStartup"))
      Assert.False(Menu("mnuOptions_SHAS").Checked)
   End Sub

   <Fact>
   Public Sub TheLastWindowUsedReopensAtTheNextStart()
      Start()
      Click("Images")
      Click("Search")
      ' Exiting closes the child windows; the assertion after the second Start shows that the
      ' search window, the last one opened, was remembered in the test registry.
      Menu("mnuFile_Exit").PerformClick()
      Assert.Empty(me_Main.MdiChildren)
      ' Disposed here because the next Start replaces me_Main, and Dispose only cleans up the
      ' window held at the end.
      me_Main.Dispose()

      Start()
      Assert.Equal("frmSearch", Assert.Single(me_Main.MdiChildren).Name)
   End Sub

End Class
