' The lookup lists' maintenance screen: OK writes the rows the user changed and the rows added.
Public Class GeneralDataMaintTests

   <Fact>
   Public Sub OKSavesTheChangedAndTheNewRows()
      Licences.Grant(GetType(DataCombo.DataCombo), GetType(DataGrid.DataGrid))
      Dim l_DataBase = Catalogue.NewFile()
      Using l_Registry As New StartTests.TestRegistry(l_DataBase)
         Dim l_Form As New frmGeneralDataMaint(Nothing, frmGeneralDataMaint.GeneralDataMaintenanceTypes.GDM_FilmSpeeds)
         l_Form.Show()
         Dim l_Grid = CType(l_Form.Controls.Find("dgGeneralData", True)(0), DataGrid.DataGrid)

         l_Grid.CellText(l_Grid.FindItem("Description", "64"), "Description") = "80"
         CType(l_Form.Controls.Find("btnNew", True)(0), Button).PerformClick()
         l_Grid.CellText(l_Grid.Rows - 1, "Description") = "25"
         CType(l_Form.Controls.Find("btnOK", True)(0), Button).PerformClick()

         Assert.Equal({"?ISO/ASA", "50", "80", "100", "200", "400", "800", "1600", "3200", "25"},
                      Catalogue.Table(l_DataBase, "SELECT Description FROM PC_FilmSpeeds ORDER BY FSpeedID").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
         l_Form.Dispose()
      End Using
      IO.File.Delete(l_DataBase)
   End Sub

End Class
