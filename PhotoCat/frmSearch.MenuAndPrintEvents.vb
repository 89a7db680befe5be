' Handles this search form's context-menu commands, its printing of result thumbnails, several
' control events, and the notifications it receives from the shared controller. Menu handlers read
' the selected image number from dgResults and either write through me_DAL or send an AF_Notify to
' Controller, which may send back a result object. Printing depends on BeginPrint resetting
' mi_ImagesPrinted before PrintPage runs, once per page, until every thumbnail has been drawn.
' Notify parses each message's XML Params, then changes tabs, custom-data fields, refresh flags or
' page-setup margins to match.
Imports System.Data.OleDb
Imports System.Xml
Imports DataTree.DataTree.SelectNodeEventArgs
Imports DataImage.ThumbnailViewer.TNVClickEventArgs
Imports System.Drawing.Printing
Imports Microsoft.Win32

Partial Public Class frmSearch : Inherits AppFrame.AF_TemplateForm

#Region " Windows Form Designer generated code "

#End Region

#Region " Member Variables "

#End Region

  Private Sub mnuLBEAttach_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLBEAttach.Click
    'Attach details to logbook entry .
    Dim X_Notify As AppFrame.AF_Notify
    Dim xmlLBE As XmlDocument

    Dim s_Text As String
    Dim s_XML As String

    Dim s_LBID As String
    Dim s_LBEntry As String
    Dim s_ImageNum As String
    Dim s_Summary As String
    Dim s_When As String
    Dim s_Notes As String
    Dim s_Return As String

    ' Asks the controller for the current logbook entry. A reply comes back as an XmlDocument in
    ' pObject, and Nothing there means there is no current entry, so the handler does nothing.
    X_Notify = New AppFrame.AF_Notify(Me, Me)
    X_Notify.Message = PC_Main.PC_NotifyMessages.PC_NM_LBE_Current
    X_Notify.Params = ""
    Controller.Notify(X_Notify)
    If Not X_Notify.pObject Is Nothing Then
      xmlLBE = X_Notify.pObject
      ' Clears pObject so the same notify object can be sent again below without carrying the
      ' document.
      X_Notify.pObject = Nothing

      s_Summary = AppFrame.AF_Utils.GetXMLText(xmlLBE.ChildNodes(0), "LBName", True, "", "")
      s_When = AppFrame.AF_Utils.GetXMLText(xmlLBE.ChildNodes(0), "When", True, "", "")
      s_Notes = AppFrame.AF_Utils.GetXMLText(xmlLBE.ChildNodes(0), "Notes", True, "", "")
      ' Shortens long notes for the prompt only. A 250-character note shows its first 100
      ' characters followed by " ...".
      If s_Notes.Length > 100 Then
        s_Notes = s_Notes.Substring(0, Math.Min(100, s_Notes.Length)) & " ..."
      End If

      ' Uses the same dgResults cell read as the other menu handlers to get the selected image
      ' number.
      s_ImageNum = dgResults.CellText(-2, 0)
      s_Text = "Do you wish to add image '" & s_ImageNum & "' to the log book entry:" & ControlChars.Cr & ControlChars.Cr _
             & s_Summary & ControlChars.Cr & ControlChars.Cr _
             & s_When & ControlChars.Cr & ControlChars.Cr _
             & s_Notes
      If MessageBox.Show(s_Text, "Attach To Logbook", MessageBoxButtons.YesNo) = DialogResult.Yes Then
        s_LBID = AppFrame.AF_Utils.GetXMLText(xmlLBE.ChildNodes(0), "LBID", True, "", "")
        s_LBEntry = AppFrame.AF_Utils.GetXMLText(xmlLBE.ChildNodes(0), "EntryNum", True, "", "")
        ' The link row is keyed by logbook ID, entry number and image number, all taken from the
        ' entry's XML and the grid.
        s_XML = "<Data LBID=""" & s_LBID & """ EntryNum=""" & s_LBEntry & """ ImageNum=""" & s_ImageNum & """ />"
        Try
          me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_LBE_Image_Save, s_XML, s_Return, Nothing)

          ' After the save succeeds, the same XML is sent on so other forms can show the new image
          ' on the entry. If DataWrite throws, this step is skipped and the error text is shown
          ' instead.
          X_Notify.Message = PC_Main.PC_NotifyMessages.PC_NM_LBE_AddingImage
          X_Notify.Params = s_XML
          Controller.Notify(X_Notify)

          X_Notify = Nothing
        Catch ex As Exception
          MessageBox.Show(ex.Message, "Attach To Logbook", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
      End If
    End If

    X_Notify = Nothing
  End Sub

  Private Sub mnuPF_DetailsUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPF_DetailsUpdate.Click
    p_PFSaveAS(False, True)
  End Sub

  Private Sub mnuMove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMove.Click
    Dim s_ImageNum As String = dgResults.CellText(-2, 0)
    Dim s_XML As String
    Dim s_Return As String

    ' Index "-1" is passed with the destination portfolio ID chosen through mnuSelectAsDest.
    s_XML = "<Data PFID=""" & mi_PFDestID & """ Index=""-1"" ><ImageNum>" & s_ImageNum & "</ImageNum></Data>"
    Try
      'Can produce an error if image already exists in destination portfolio...
      me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_PFolio_AddImage, s_XML, s_Return, Nothing)

      ' These steps run only when the write succeeds: the destination portfolio's view is updated,
      ' then the image is taken off the current list. On any exception the image stays where it is
      ' and only a two-second "Already exists!" message with a beep appears.
      p_AddImage(mi_PFDestID, False)
      p_RemoveFromList()
    Catch
      '<Data Text="Already exists!" Interval="2" Beep="Y"/>
      Dim X_Notify As New AppFrame.AF_Notify(Me, Me)
      X_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
      X_Notify.Params = "<Data Text=""Already exists!"" Interval=""2"" Beep=""Y"" />"
      Controller.Notify(X_Notify)
      X_Notify = Nothing
    End Try
  End Sub

  Private Sub mnuRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRemove.Click
    p_RemoveFromList()
  End Sub

  Private Sub mnuSelectAsDest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSelectAsDest.Click
    ' Column 0 of the portfolio grid holds the numeric ID and column 1 the name. The name labels
    ' the copy and move menus, which are enabled only from this point on.
    mi_PFDestID = CInt(dgPortfolios.CellText(-2, 0))
    mi_PFDestRow = dgPortfolios.SelectedIndex

    lblTransferTo.Text = "Copy Destination: " & dgPortfolios.CellText(-2, 1)
    mnuCopy.Text = "Copy To: " & dgPortfolios.CellText(-2, 1)
    mnuCopy.Enabled = True
    mnuMove.Text = "Move To: " & dgPortfolios.CellText(-2, 1)
    mnuMove.Enabled = True
    If Not lblTransferTo.Visible Then
      lblTransferTo.Visible = True
    End If
  End Sub

  Private Sub mnuShowInMain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuShowInMain.Click
    If Not Controller Is Nothing Then
      Dim X_Notify As New AppFrame.AF_Notify(Me, Me)
      X_Notify.Message = PC_Main.PC_NotifyMessages.PC_NM_SetImageNum
      ' Sends the selected image number so the main window shows that image. Nothing is sent when
      ' no controller is attached.
      X_Notify.Params = "<Data ImageNum=""" & dgResults.CellText(-2, 0) & """ />"

      Controller.Notify(X_Notify)
      X_Notify = Nothing
    End If
  End Sub


  Private Sub me_PrinterDoc_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles me_PrinterDoc.BeginPrint
    ' Resets the running count at the start of each print job, because PrintPage continues from
    ' this count across pages.
    mi_ImagesPrinted = 0
  End Sub

  Private Sub me_PrinterDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles me_PrinterDoc.PrintPage
    ' The pen is created and disposed here but nothing is drawn with it.
    Dim l_Font = New Font("Tahoma", 10)
    Dim l_Img As Image
    Dim l_DestRect As New RectangleF
    Dim l_SF As New StringFormat
    Dim l_Pen As New Pen(Color.Black)

    Dim l_Row As Integer
    Dim l_Col As Integer
    Dim l_xPos As Integer
    Dim l_yPos As Integer

    l_SF.Alignment = StringAlignment.Center

    ' Lays thumbnails out row by row on a grid. With a top margin of 100, row padding 20 and
    ' thumbnail size 120, row 3 starts at y = 100 + 2 × 140 = 380. Columns use the left margin and
    ' column padding in the same way.
    For l_Row = 1 To mi_ImagesPerCol
      ' Positions come from the print document's DefaultPageSettings margins, not from
      ' me_PageSettings.
      l_yPos = me_PrinterDoc.DefaultPageSettings.Margins.Top + ((l_Row - 1) * (mi_RowPadding + tnvResults.ThumbnailSize))
      For l_Col = 1 To mi_ImagesPerRow
        l_xPos = me_PrinterDoc.DefaultPageSettings.Margins.Left + ((l_Col - 1) * (mi_ColPadding + tnvResults.ThumbnailSize))

        l_Img = tnvResults.Image(mi_ImagesPrinted)
        ' A missing image is drawn as a solid black square of thumbnail size, which keeps the grid
        ' cells aligned.
        If l_Img Is Nothing Then
          e.Graphics.FillRectangle(Brushes.Black, l_xPos, l_yPos, tnvResults.ThumbnailSize, tnvResults.ThumbnailSize)
        Else
          e.Graphics.DrawImage(l_Img, l_xPos, l_yPos)
        End If
        l_Img = Nothing

        ' The caption goes in a box 20 units high, 3 units below the thumbnail, centred by l_SF.
        ' Its text is column 1 of the dgResults row with the same index, so the grid rows and
        ' viewer images must be in the same order.
        l_DestRect.Location = New PointF(l_xPos, l_yPos + tnvResults.ThumbnailSize + 3)
        l_DestRect.size = New SizeF(tnvResults.ThumbnailSize, 20)
        e.Graphics.DrawString(dgResults.CellText(mi_ImagesPrinted, 1), l_Font, Brushes.Black, l_DestRect, l_SF)

        mi_ImagesPrinted += 1
        ' Both loops stop as soon as the last image is drawn, leaving the rest of the page blank.
        If mi_ImagesPrinted >= mi_NumTNVImages Then
          Exit For
        End If
      Next
      If mi_ImagesPrinted >= mi_NumTNVImages Then
        Exit For
      End If
    Next l_Row

    ' Asks for another page while images remain. The next PrintPage call continues from
    ' mi_ImagesPrinted.
    e.HasMorePages = (mi_ImagesPrinted < mi_NumTNVImages)

    l_Font.Dispose()
    l_SF.Dispose()
    l_Pen.Dispose()
  End Sub


  Private Sub tcResults_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcResults.SelectedIndexChanged
    ' The move up and down buttons appear only on the search tab. The disk catalogue display
    ' button and its count label appear only on the disk catalogue tab.
    btnMoveDown.Visible = tcResults.SelectedTab.Equals(tpSearch)
    btnMoveUp.Visible = tcResults.SelectedTab.Equals(tpSearch)
    btnDCDisplay.Visible = tcResults.SelectedTab.Equals(tpDiskCat)
    lblDCSelected.Visible = tcResults.SelectedTab.Equals(tpDiskCat)
  End Sub

  Private Sub tvwDiskCatalogue_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwDiskCatalogue.AfterCheck
    Dim i_Count As Integer
    Dim s_Temp As String

    ' This flag blocks re-entry. Any AfterCheck raised while it is set, such as from checks
    ' changed during p_TreeSetCheck, returns at once, so only the node the user clicked changes
    ' the count.
    If mb_SettingChecks Then Exit Sub

    mb_SettingChecks = True

    ' get to the first node
    AppFrame.AF_Utils.GetKeywordValue("IMG", e.Node.Tag, s_Temp)
    ' A node whose IMG keyword is not "0" counts as one image. Otherwise p_TreeSetCheck applies
    ' the check state below the node and returns how many images that covers. Unchecking such a
    ' node covering 5 images takes 5 off mi_DCSelected.
    If Not s_Temp = "0" Then
      i_Count = 1
    Else
      i_Count = p_TreeSetCheck(e.Node, e.Node.Checked)
    End If
    If e.Node.Checked Then
      mi_DCSelected += i_Count
    Else
      mi_DCSelected -= i_Count
    End If

    lblDCSelected.Text = "Selected Images: " & mi_DCSelected

    ' Display is possible only while at least one image is selected.
    btnDCDisplay.Enabled = (mi_DCSelected > 0)

    mb_SettingChecks = False
  End Sub

  Private Sub dtMVCD_Click(ByVal sender As DataTree.DataTree, ByVal e As DataTree.DataTree.SelectNodeEventArgs) Handles dtSubjects.Selected
    Dim s_Temp As String

    ' Doubles each ampersand so the radio button shows a literal & instead of treating it as a
    ' mnemonic marker.
    s_Temp = Replace(e.Text, "&", "&&")
    ' Finds whichever control sits at each radio button's position on the selected tab and sets
    ' its caption.
    tcDataTrees.SelectedTab.GetChildAtPoint(rbSBJ_IsA.Location).Text = "Is A """ & s_Temp & """"
    tcDataTrees.SelectedTab.GetChildAtPoint(rbSBJ_IsATypeOf.Location).Text = "Is A Type Of """ & s_Temp & """"
  End Sub


  Private Sub tnvResults_ThumbnailClicked(ByVal sender As DataImage.ThumbnailViewer, ByVal e As DataImage.ThumbnailViewer.TNVClickEventArgs) Handles tnvResults.ThumbnailClicked
    ' Keeps the grid selection on the clicked thumbnail, so grid-based menu commands act on that
    ' image.
    dgResults.SelectedIndex = e.Index
    p_SetMoveUpDown()

    If e.Button = MouseButtons.Right Then
      Dim X_Notify As New AppFrame.AF_Notify(Me, Me)
      X_Notify.Message = PC_Main.PC_NotifyMessages.PC_NM_LBE_Current
      X_Notify.Params = ""
      Controller.Notify(X_Notify)
      ' Right-click runs the same current-entry query as mnuLBEAttach, so the attach item is
      ' enabled only when a current logbook entry exists.
      mnuLBEAttach.Enabled = (Not X_Notify.pObject Is Nothing)
      X_Notify = Nothing

      mnuRClick_0.Show(sender, New System.Drawing.Point(e.X, e.Y))
    End If
  End Sub

  Private Sub txtDate_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtDateFrom.Validating, txtDateTo.Validating
    ' An empty box passes. Non-empty text that IsDate rejects shows a brief message, and setting
    ' Cancel keeps focus in the box.
    If sender.Text.Length > 0 AndAlso Not IsDate(sender.text) Then
      Dim X_Notify As New AppFrame.AF_Notify(Me, Me)
      X_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
      X_Notify.Params = "<Data Text=""Invalid date"" Interval=""2"" Beep=""Y"" />"
      Controller.Notify(X_Notify)
      X_Notify = Nothing
      e.Cancel = True
    End If
  End Sub

  Public Overrides Sub Notify(ByRef e_Msg As AppFrame.AF_Notify)
    Dim xmlTemp As New XmlDocument
    ' Params that are not valid XML leave xmlTemp empty instead of throwing. Messages that use no
    ' parameters, such as ImageFile_Changed, still work.
    Try
      xmlTemp.LoadXml(e_Msg.Params)
    Catch
    End Try

    Select Case e_Msg.Message
      Case PC_Main.PC_NotifyMessages.PC_NM_Portfolio_AddingImage
        Dim s_PFID As Object
        s_PFID = AppFrame.AF_Utils.GetXMLText(xmlTemp.ChildNodes(0), "PFID", True, "", "")
        p_AddImage(CInt(s_PFID), True)

      Case PC_Main.PC_NotifyMessages.PC_NM_ImageFile_Changed
        ' Only marks the disk catalogue as stale, so the reload waits until it is needed.
        mb_DCNeedsRefresh = True

      Case PC_Main.PC_NotifyMessages.PC_NM_PageSetup
        'One centimetre in hundredths of an inch
        Dim defaultMargin As Object = 39.37007874015748
        ' Page settings are built only once. They start at one-centimetre margins on every side,
        ' and stored registry values then replace individual margins.
        If me_PageSettings Is Nothing Then
          me_PageSettings = New PageSettings
          me_PageSettings.Margins = New Margins(defaultMargin, defaultMargin, defaultMargin, defaultMargin)
          'load from registry
          Dim rkSub As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat")
          ' The stored value lists margins in the order Bottom, Top, Left, Right, separated by
          ' commas. An entry that is missing, empty or not numeric keeps the default.
          Dim s_Val As String = rkSub.GetValue("Margins", "")
          If s_Val.Length > 0 Then
            Dim sa_Vals() As String = s_Val.Split(","c)
            With me_PageSettings.Margins
              If sa_Vals.Length > 0 AndAlso sa_Vals(0).Length > 0 AndAlso IsNumeric(sa_Vals(0)) Then
                .Bottom = CInt(sa_Vals(0))
              End If
              If sa_Vals.Length > 1 AndAlso sa_Vals(1).Length > 0 AndAlso IsNumeric(sa_Vals(1)) Then
                .Top = CInt(sa_Vals(1))
              End If
              If sa_Vals.Length > 2 AndAlso sa_Vals(2).Length > 0 AndAlso IsNumeric(sa_Vals(2)) Then
                .Left = CInt(sa_Vals(2))
              End If
              If sa_Vals.Length > 3 AndAlso sa_Vals(3).Length > 0 AndAlso IsNumeric(sa_Vals(3)) Then
                .Right = CInt(sa_Vals(3))
              End If
            End With
          End If
          rkSub.Close()
          rkSub = Nothing
        End If

        ' Windows' dialog takes the margins in tenths of a millimetre on metric systems; Mono's
        ' converts them itself, so there they stay as they are.
        If System.Globalization.RegionInfo.CurrentRegion.IsMetric And Type.GetType("Mono.Runtime") Is Nothing Then
          ' Converts hundredths of an inch to tenths of a millimetre, rounded to a whole
          ' millimetre. A margin of 39 becomes 39 × 2.54 = 99.06, then 9.906 rounds to 10, giving
          ' 100.
          me_PageSettings.Margins.Bottom = CInt(Math.Round(me_PageSettings.Margins.Bottom * 2.54 / 10) * 10)
          me_PageSettings.Margins.Top = CInt(Math.Round(me_PageSettings.Margins.Top * 2.54 / 10) * 10)
          me_PageSettings.Margins.Left = CInt(Math.Round(me_PageSettings.Margins.Left * 2.54 / 10) * 10)
          me_PageSettings.Margins.Right = CInt(Math.Round(me_PageSettings.Margins.Right * 2.54 / 10) * 10)
        End If

        psdMain.PageSettings = me_PageSettings

        ' On OK the current margins are written back to the registry in the same Bottom, Top,
        ' Left, Right order that the loading code reads.
        If psdMain.ShowDialog = Windows.Forms.DialogResult.OK Then
          'Save to registry...
          Dim rkSub As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat")
          Dim s_Val As String
          With me_PageSettings.Margins
            s_Val = .Bottom & "," & .Top & "," & .Left & "," & .Right
          End With
          rkSub.SetValue("Margins", s_Val)
          rkSub.Close()
        ElseIf System.Globalization.RegionInfo.CurrentRegion.IsMetric And Type.GetType("Mono.Runtime") Is Nothing Then
          me_PageSettings.Margins.Bottom = CInt(Math.Round(me_PageSettings.Margins.Bottom / 2.54))
          me_PageSettings.Margins.Top = CInt(Math.Round(me_PageSettings.Margins.Top / 2.54))
          me_PageSettings.Margins.Left = CInt(Math.Round(me_PageSettings.Margins.Left / 2.54))
          me_PageSettings.Margins.Right = CInt(Math.Round(me_PageSettings.Margins.Right / 2.54))
        End If

      Case AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_OptionChange
        '<Data Option="ShowDiskCatalogue" Value="yes" />
        Dim s_Option As String
        Dim s_Value As String
        s_Option = AppFrame.AF_Utils.GetXMLText(xmlTemp.ChildNodes(0), "Option", True, "", "")
        s_Value = AppFrame.AF_Utils.GetXMLText(xmlTemp.ChildNodes(0), "Value", True, "", "")

        Select Case s_Option
          Case "ShowCameraData"
            If s_Value = "no" Then
              ' Removing and re-adding the same stored tab page lets the option hide or show it
              ' without rebuilding it.
              tcMain.TabPages.Remove(me_tpCameraData)
            Else
              tcMain.TabPages.Add(me_tpCameraData)
            End If

          Case "ShowDiskCatalogue"
            If s_Value = "yes" Then
              tcResults.TabPages.Add(me_tpDiskCat)
              p_DiskCatalogue_Load()
            Else
              tcResults.TabPages.Remove(me_tpDiskCat)
            End If

          Case "ShowCustomData"
            ' Custom dataset definitions are read from the database the first time the option is
            ' turned on, and only while none are loaded yet. DSType 1 is set on the root before
            ' the fields are built.
            If s_Value = "yes" And me_CustomDatasets.ChildNodes.Count = 0 Then
              Dim s_Result As String = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomDataSets_List, "")
              me_CustomDatasets.LoadXml(s_Result)
              AppFrame.AF_Utils.SetXMLAttribute(me_CustomDatasets.ChildNodes(0), "DSType", 1)
              PC_Main.CustomData_LoadFields(me_CustomDatasets, dpCustomData, me_DAL, False)
            End If
            gbCustomData.Visible = s_Value = "yes"

          Case "UseImageSubjects"
            If s_Value = "no" Then
              tcDataTrees.TabPages.Remove(me_tpSubjects)
            Else
              tcDataTrees.TabPages.Add(me_tpSubjects)
              ' The subjects tree is configured and loaded only the first time, which is detected
              ' by NodeName not yet being "Subject".
              If dtSubjects.NodeName <> "Subject" Then
                dtSubjects.SubTreeName = "Category"
                dtSubjects.NodeName = "Subject"
                dtSubjects.LoadData("PC_", "Subjects", me_DAL.DBParams)
              End If
            End If

        End Select

      Case PC_Main.PC_NotifyMessages.PC_NM_CustomData_NewField
        ' Until the custom data is shown nothing of it is loaded; showing it reads it all.
        If me_CustomDatasets.ChildNodes.Count = 0 Then Exit Select
        ' Builds a Data element holding CDSID and Label children, the form that the RemoveField
        ' case searches by CDSID.
        Dim DataNode, xmlData As XmlElement
        DataNode = me_CustomDatasets.CreateElement("Data")

        Dim s_CDSID As String
        Dim s_Label As String
        s_CDSID = AppFrame.AF_Utils.GetXMLText(xmlTemp.ChildNodes(0), "CDSID", True, "", "")
        xmlData = me_CustomDatasets.CreateElement("CDSID")
        xmlData.InnerText = s_CDSID
        DataNode.AppendChild(xmlData)

        s_Label = AppFrame.AF_Utils.GetXMLText(xmlTemp.ChildNodes(0), "Label", True, "", "")
        xmlData = me_CustomDatasets.CreateElement("Label")
        xmlData.InnerText = s_Label
        DataNode.AppendChild(xmlData)

        me_CustomDatasets.ChildNodes(0).AppendChild(DataNode)

        ' Adds the matching field to the custom data panel so the XML and the panel stay in step.
        dpCustomData.AddField(1, s_CDSID, s_Label, False)

        DataNode = Nothing
        xmlData = Nothing

      Case PC_Main.PC_NotifyMessages.PC_NM_CustomData_RemoveField
        If me_CustomDatasets.ChildNodes.Count = 0 Then Exit Select
        Dim s_CDSID As String
        Dim xmlTemp2 As XmlElement
        '<Data CDSID="123" />
        s_CDSID = AppFrame.AF_Utils.GetXMLText(xmlTemp.ChildNodes(0), "CDSID", True, "", "")
        ' Finds the dataset's Data element by the text of its CDSID child.
        xmlTemp2 = me_CustomDatasets.ChildNodes(0).SelectSingleNode("Data[CDSID='" & s_CDSID & "']")
        me_CustomDatasets.ChildNodes(0).RemoveChild(xmlTemp2)
        xmlTemp2 = Nothing

        dpCustomData.RemoveField(s_CDSID)

      Case PC_Main.PC_NotifyMessages.PC_NM_CustomData_NewValues
        Dim s_CDSID As String
        Dim s_DDLook As String
        '<Data CDSID=""/>
        s_CDSID = AppFrame.AF_Utils.GetXMLText(xmlTemp.ChildNodes(0), "CDSID", True, "", "")

        ' Reads the dataset's current value list and reloads the panel's dropdown for that field,
        ' using CDID as the key and DataValue as the text.
        s_DDLook = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomData_List, "<Data CDSID=""" & s_CDSID & """ />")

        dpCustomData.LoadDDData(s_CDSID, s_DDLook, "CDID", "DataValue", False)

      Case PC_Main.PC_NotifyMessages.PC_NM_TreeData_Changed
        Dim s_Tree As String
        s_Tree = AppFrame.AF_Utils.GetXMLText(xmlTemp.ChildNodes(0), "Tree", True, "", "")
        ' Only records which tree changed. The refresh itself happens elsewhere, driven by these
        ' flags.
        If s_Tree = "Subjects" Then
          mb_SubjectsNeedsRefresh = True
        End If
        If s_Tree = "Locations" Then
          mb_LocationsNeedsRefresh = True
        End If

      Case AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_DoCommand
        Dim s_Command As String
        s_Command = AppFrame.AF_Utils.GetXMLText(xmlTemp.ChildNodes(0), "Command", True, "", "")
        Select Case s_Command
          ' PrintPreview is the only command this form acts on. Other command names are ignored.
          Case "PrintPreview"
            p_Print()
        End Select
    End Select

    xmlTemp = Nothing
  End Sub

End Class
