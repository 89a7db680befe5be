''' <summary>
''' Checks that a panel holding one data-combo field with ID "5", loaded with the two choices Alpha
''' and Beta, and then set from a row whose CDSID is 5 and CDID is 2, gives that choice back from
''' GetValues. The result is a single DataPair with both the value 2 and its display text Beta,
''' placed under the root element name the caller passes in. The field ID is what ties AddField,
''' LoadDDData and the row's CDSID together.
''' </summary>
Public Class DataPanelTests

   <Fact>
   Public Sub GetValuesGivesTheChosenValueOfEachField()
      Licences.Grant(GetType(DataPanel.DataPanel), GetType(DataCombo.DataCombo))
      Dim l_Panel As New DataPanel.DataPanel
      l_Panel.Size = New System.Drawing.Size(400, 200)
      l_Panel.AddField(DataPanel.DataPanel.DP_FieldTypes.DP_FT_DataCombo, "5", "Agency", True)
      l_Panel.LoadDDData("5", "<NewDataSet><Data><CDID>1</CDID><CDDsc>Alpha</CDDsc></Data>" &
                              "<Data><CDID>2</CDID><CDDsc>Beta</CDDsc></Data></NewDataSet>", "CDID", "CDDsc", False)
      l_Panel.SetValues("<Data><Row><CDSID>5</CDSID><CDID>2</CDID></Row></Data>")

      Dim l_Values = l_Panel.GetValues("CustomData")
      Assert.Equal("<CustomData><DataPair><Value>2</Value><Text>Beta</Text></DataPair></CustomData>", l_Values.OuterXml)
   End Sub

End Class
