Imports System.IO
Imports Microsoft.Win32

' The start: PhotoCat's Load with a catalogue as its data source, and the data-source dialog.
Public Class StartTests

   ''' <summary>
   ''' Points PhotoCat's registry root at the given catalogue (or at no data source) and takes the
   ''' root away again afterwards. Mono's registry goes to a temporary folder when nothing in this
   ''' process has used it yet.
   ''' </summary>
   Friend Class TestRegistry
      Implements IDisposable

      Friend Const Root As String = "Software\Conquest\PhotoCat"

      Public Sub New(ByVal s_DataBase As String)
         If Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH") Is Nothing Then
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), "PhotoCatTestRegistry"))
         End If
         Registry.LocalMachine.DeleteSubKeyTree(Root, False)
         If s_DataBase IsNot Nothing Then
            Catalogue.Register(Root, "Production", s_DataBase)
         End If
         Registry.LocalMachine.CreateSubKey(Root & "\Options").SetValue("ShowHelpAtStartup", "no")
      End Sub

      Public Sub Dispose() Implements IDisposable.Dispose
         Registry.LocalMachine.DeleteSubKeyTree(Root, False)
      End Sub
   End Class

   ''' <summary>
   ''' Answers every modal dialog that the code under test opens, by calling the named button of
   ''' the dialog (or closing a message box), and keeps the dialogs' titles and texts.
   ''' </summary>
   Friend Class DialogAnswerer
      Implements IDisposable

      Private WithEvents me_Timer As New Timer With {.Interval = 200}
      Private ms_Button As String
      Public ReadOnly Seen As New List(Of String)

      Public Sub New(Optional ByVal s_Button As String = "btnOK")
         ms_Button = s_Button
         me_Timer.Start()
      End Sub

      Private Sub me_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles me_Timer.Tick
         For Each l_Form As Form In Application.OpenForms
            If l_Form.Modal Then
               Seen.Add(l_Form.Name & ": " & l_Form.Text & ": " & String.Join(" ", l_Form.Controls.Cast(Of Control).Select(Function(c) c.Text)))
               Dim l_Buttons = l_Form.Controls.Find(ms_Button, True)
               If l_Buttons.Length > 0 Then
                  CType(l_Buttons(0), Button).PerformClick()
               Else
                  l_Form.Close()
               End If
               Exit For
            End If
         Next
      End Sub

      Public Sub Dispose() Implements IDisposable.Dispose
         me_Timer.Stop()
      End Sub
   End Class

   <Fact>
   Public Sub StartOpensTheMainWindowAndAChildFromTheToolbar()
      Licences.Grant(GetType(DataCombo.DataCombo), GetType(DataGrid.DataGrid), GetType(DataImage.ThumbnailViewer))
      Dim l_DataBase = Catalogue.NewFile()
      Using l_Registry As New TestRegistry(l_DataBase), l_Dialogs As New DialogAnswerer
         Dim l_Main As New PhotoCat
         Try
            l_Main.Show()
            Application.DoEvents()

            Assert.True(l_Main.Visible)
            Assert.Equal({"&File", "View", "Tools", "&Window", "Help"}, l_Main.Menu.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text))
            Assert.Contains(l_Dialogs.Seen, Function(s) s.Contains(": Invalid Licence:"))
            Assert.Empty(l_Main.MdiChildren)

            PressTool(CType(GetType(PhotoCat).GetProperty("tbrMain", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(l_Main), ToolBar), "Log Books")

            Assert.Equal("frmAdventureLog", Assert.Single(l_Main.MdiChildren).Name)
            Assert.Equal("frmAdventureLog", Registry.LocalMachine.OpenSubKey(TestRegistry.Root).GetValue("LastForm"))
         Finally
            l_Main.Close()
            l_Main.Dispose()
         End Try
      End Using
      File.Delete(l_DataBase)
   End Sub

   <Fact>
   Public Sub DataSourceDialogClosedWithoutADataSourceStoresNothing()
      Using l_Registry As New TestRegistry(Nothing), l_Dialogs As New DialogAnswerer("btnClose")
         ' Close leaves the dialog's Params empty, which is no XML: the DAL that the start's
         ' upgrade makes cannot be made, so the start ends there, and nothing is stored, so the
         ' next start asks again.
         Assert.Throws(Of Xml.XmlException)(Function() New PC_DAL(TestRegistry.Root))
         Assert.StartsWith("frmDataSources", Assert.Single(l_Dialogs.Seen))
         Assert.Null(Registry.LocalMachine.OpenSubKey(TestRegistry.Root & "\DataSources").GetValue("Production"))
      End Using
   End Sub

End Class
