' The lookup lists' maintenance screen: OK writes the rows the user changed and the rows added.
Public Class GeneralDataMaintTests

   <Fact>
   Public Sub OKSavesTheChangedAndTheNewRows()
      ' frmGeneralDataMaint builds DataCombo and DataGrid controls, and LicenceTests shows that a
      ' DataCombo is refused without a licence. The grants go into the process-wide provider cache
      ' and stay there until a Revoke.
      Licences.Grant(GetType(DataCombo.DataCombo), GetType(DataGrid.DataGrid))
      Dim l_DataBase = Catalogue.NewFile()
      Using l_Registry As New StartTests.TestRegistry(l_DataBase)
         ' The film speeds type makes the grid show PC_FilmSpeeds. A new catalogue already holds
         ' nine speeds in that table, from ?ISO/ASA through 3200 with 64 third, so the expected
         ' list is those nine with 64 edited and 25 added.
         Dim l_Form As New frmGeneralDataMaint(Nothing, frmGeneralDataMaint.GeneralDataMaintenanceTypes.GDM_FilmSpeeds)
         l_Form.Show()
         Dim l_Grid = CType(l_Form.Controls.Find("dgGeneralData", True)(0), DataGrid.DataGrid)

         ' FindItem gives the index of the row whose Description is 64, wherever the grid places
         ' it. The edit must be written back to that same row, so 80 keeps 64's FSpeedID.
         l_Grid.CellText(l_Grid.FindItem("Description", "64"), "Description") = "80"
         CType(l_Form.Controls.Find("btnNew", True)(0), Button).PerformClick()
         ' btnNew adds the new row at the end of the grid, so Rows - 1 is its index.
         l_Grid.CellText(l_Grid.Rows - 1, "Description") = "25"
         CType(l_Form.Controls.Find("btnOK", True)(0), Button).PerformClick()

         ' Ordering by FSpeedID shows both rules at once. The edited row keeps its place, with 80
         ' third where 64 was, and the added row gets the highest ID, after 3200.
         Assert.Equal({"?ISO/ASA", "50", "80", "100", "200", "400", "800", "1600", "3200", "25"},
                      Catalogue.Table(l_DataBase, "SELECT Description FROM PC_FilmSpeeds ORDER BY FSpeedID").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
         l_Form.Dispose()
      End Using
      IO.File.Delete(l_DataBase)
   End Sub

   <Fact>
   Public Sub ANewLensTypeOpensItsFormForTheRowsManufacturer()
      Licences.Grant(GetType(DataCombo.DataCombo), GetType(DataGrid.DataGrid))
      Dim l_DataBase = Catalogue.NewFile()
      ' The manufacturers table of a new file starts empty, so this row gets MfrID 1, the value
      ' typed into the row's MfrID cell below.
      Catalogue.Run(l_DataBase, "INSERT INTO PC_Manufacturers(MfrDsc) VALUES('Smith & Sons')")
      Using l_Registry As New StartTests.TestRegistry(l_DataBase)
         Dim l_Form As New frmGeneralDataMaint(Nothing, frmGeneralDataMaint.GeneralDataMaintenanceTypes.GDM_Lenses)
         l_Form.Show()
         Dim l_Grid = CType(l_Form.Controls.Find("dgGeneralData", True)(0), DataGrid.DataGrid)
         CType(l_Form.Controls.Find("btnNew", True)(0), Button).PerformClick()
         ' The manufacturer as its drop-down sets it, then the row selected and "<NEW/UPDATE>"
         ' chosen in the lens type drop-down; the lens type form that opens is closed.
         l_Grid.CellText(0, "MfrID") = "1"
         l_Grid.CellText(0, "MfrDsc") = "Smith & Sons"
         l_Grid.SelectedIndex = 0
         Dim s_Title As String = Nothing
         ' Choosing <NEW/UPDATE> shows the lens type form modally, so the SelectedIndex assignment
         ' below does not return until that form closes. The 50 ms timer keeps ticking inside the
         ' modal loop, reads the child's title and presses its btnClose.
         Dim l_Timer As New Timer With {.Interval = 50}
         AddHandler l_Timer.Tick, Sub()
                                     ' Modal tells the opened child apart from l_Form, which is
                                     ' also an open frmGeneralDataMaint but was shown modeless.
                                     Dim l_Child = Application.OpenForms.OfType(Of frmGeneralDataMaint).FirstOrDefault(Function(f) f.Modal)
                                     If l_Child Is Nothing Then Exit Sub
                                     ' Disposing the timer before acting stops further ticks from
                                     ' handling the same child twice.
                                     l_Timer.Dispose()
                                     s_Title = l_Child.Text
                                     CType(l_Child.Controls.Find("btnClose", True)(0), Button).PerformClick()
                                  End Sub
         l_Timer.Start()
         ' The lens type drop-down is picked out by a Tag containing LensTypeID. Its last item is
         ' <NEW/UPDATE>, so Count - 1 selects it.
         Dim l_Types = l_Grid.Controls.OfType(Of DataCombo.DataCombo).First(Function(c) CStr(c.Tag).Contains("LensTypeID"))
         l_Types.Controls.OfType(Of ComboBox).Single.SelectedIndex = l_Types.Items.Count - 1

         ' The child's title ends with the MfrDsc written into row 0 above.
         Assert.Equal("Lens Type Maintenance - for Smith & Sons", s_Title)
         l_Form.Dispose()
      End Using
      IO.File.Delete(l_DataBase)
   End Sub

   <Fact>
   Public Sub ANewLensTypeWithOneFocalLengthIsSavedAsAFixedLens()
      Licences.Grant(GetType(DataCombo.DataCombo), GetType(DataGrid.DataGrid))
      Dim l_DataBase = Catalogue.NewFile()
      ' The two f-stops get fSID 1 and 2 in the new file, the IDs that the cells name below.
      Catalogue.Run(l_DataBase, "INSERT INTO PC_Manufacturers(MfrDsc) VALUES('Nikon'); INSERT INTO PC_fStops(fSDsc) VALUES('1.8'), ('22')")
      Using l_Registry As New StartTests.TestRegistry(l_DataBase)
         Dim l_Form As New frmGeneralDataMaint(Nothing, frmGeneralDataMaint.GeneralDataMaintenanceTypes.GDM_LensTypes)
         ' LoadData before Show gives the form the manufacturer that its new lens types belong to.
         ' The saved MfrID of 1 comes from here, since no MfrID cell is set.
         l_Form.LoadData("<Data MfrID=""1"" MfrDsc=""Nikon"" />")
         l_Form.Show()
         Dim l_Grid = CType(l_Form.Controls.Find("dgGeneralData", True)(0), DataGrid.DataGrid)
         CType(l_Form.Controls.Find("btnNew", True)(0), Button).PerformClick()
         ' Only the maximum focal length typed; both f-stops chosen.
         l_Grid.CellText(0, "FocalLengthMax") = "50"
         ' Each pair is split at = into a column name and its cell text, so the ID and the
         ' description of both f-stops are set.
         For Each s_Cell In {"fSIDMin=1", "fSMin=1.8", "fSIDMax=2", "fSMax=22"}
            l_Grid.CellText(0, s_Cell.Split("="c)(0)) = s_Cell.Split("="c)(1)
         Next
         CType(l_Form.Controls.Find("btnOK", True)(0), Button).PerformClick()

         ' FocalLengthMin was left empty yet is saved as 50, the same as the maximum. The row
         ' joins as "1 50 50 1 2".
         Assert.Equal({"1 50 50 1 2"}, Catalogue.Table(l_DataBase, "SELECT MfrID, FocalLengthMin, FocalLengthMax, fSIDMin, fSIDMax FROM PC_LensTypes").Rows.Cast(Of DataRow).
                      Select(Function(r) String.Join(" ", r.ItemArray)))
         l_Form.Dispose()
      End Using
      IO.File.Delete(l_DataBase)
   End Sub

End Class
