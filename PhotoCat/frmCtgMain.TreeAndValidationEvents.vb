' Wires the catalogue form's tree tabs, delete guards, field validation and data-layer events.
' Each tab in tcTrees holds a multi-value tree as its first control and carries XML in its Tag
' whose TreeID attribute identifies the tree. A right-click selects a tab before the context menu
' opens, so the rename and delete handlers act on tcTrees.SelectedTab. Before a location or
' subject node or branch is removed, handlers count the images tied to it through me_DAL and
' either cancel the delete or, once the user agrees, move or remove those links on the connection
' supplied with the delete event.
#Region " Imports "

Imports System.Drawing.Printing
Imports System.Xml
Imports AppFrame.AF_Utils
Imports LogiBox.UIApp
Imports LogiBox.Utilities
Imports LogiBox.Data.DAL
Imports LogiBox.Data.Trees
Imports LogiBox.Data.Words
Imports LogiBox.Data.Grid

#End Region

#Region " Main Form Class "

Partial Public Class frmCtgMain
  Inherits AppFrame.AF_TemplateForm

#Region " Windows Form Designer generated code "

#End Region

#Region " Transient object declarations "

#End Region

#Region " Form Variables "

#End Region

#Region " Menu variables "

#End Region

#Region " Context Menu variables "

#End Region

#Region " Methods: Context Menu Events "

  ''' <summary>
  ''' Renames the selected tree. A fresh Data document carries the tab's TreeID and the tree's
  ''' current name strings to DataTree.SaveTree, and the names in the document it returns are
  ''' written back to the tree control and the tab caption, so the screen shows what the save handed
  ''' back rather than what was sent.
  ''' </summary>
  Private Sub mnu_MVCD_ChangeName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_MVCD_ChangeName.Click

    Dim tp_Tab As TabPage
    tp_Tab = tcTrees.SelectedTab
    Dim mvt_TreeForChange As mvDataTree.mvDataTree
    mvt_TreeForChange = tp_Tab.Controls(0)
    Dim xml_DataStorage As New XmlDocument
    xml_DataStorage.LoadXml(tp_Tab.Tag)
    ' TreeID has to be taken from the Tag here, because the same XmlDocument is reloaded with an
    ' empty Data root on the next line and the Tag contents are gone from it after that.
    Dim int_TreeID As Integer = GetXMLText(xml_DataStorage.ChildNodes(0), "TreeID", True, "", "")
    xml_DataStorage.LoadXml("<Data />")
    SetXMLAttribute(xml_DataStorage.ChildNodes(0), "Prefix", "PC_")
    SetXMLAttribute(xml_DataStorage.ChildNodes(0), "TreeID", int_TreeID)
    SetXMLAttribute(xml_DataStorage.ChildNodes(0), "Name", mvt_TreeForChange.DataName)
    SetXMLAttribute(xml_DataStorage.ChildNodes(0), "SubTreeName", mvt_TreeForChange.SubTreeName)
    SetXMLAttribute(xml_DataStorage.ChildNodes(0), "NodeName", mvt_TreeForChange.NodeName)
    SetXMLAttribute(xml_DataStorage.ChildNodes(0), "Category", "I")
    ' SaveTree returns a new document, and it replaces the request. The reads below therefore come
    ' from the response, not from the attributes set above.
    xml_DataStorage = DataTree.DataTree.SaveTree(xml_DataStorage, me_DAL.DBParams, Nothing)
    mvt_TreeForChange.DataName = GetXMLText(xml_DataStorage.ChildNodes(0), "Name", True, "", "")
    mvt_TreeForChange.SubTreeName = GetXMLText(xml_DataStorage.ChildNodes(0), "SubTreeName", True, "", "")
    mvt_TreeForChange.NodeName = GetXMLText(xml_DataStorage.ChildNodes(0), "NodeName", True, "", "")
    tp_Tab.Text = GetXMLText(xml_DataStorage.ChildNodes(0), "Name", True, "", "")

  End Sub

  ''' <summary>
  ''' Removes the selected tree tab, but only if the tree control's own Delete returns true. The
  ''' request document built below carries the TreeID; the tree control is then asked to perform the
  ''' delete itself.
  ''' </summary>
  Private Sub mnu_MVCD_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_MVCD_Delete.Click

    Dim tp_Tab As TabPage
    tp_Tab = tcTrees.SelectedTab
    Dim mvt_TreeForDelete As mvDataTree.mvDataTree
    mvt_TreeForDelete = tp_Tab.Controls(0)
    Dim xml_DataStorage As New XmlDocument
    xml_DataStorage.LoadXml(tp_Tab.Tag)
    Dim str_TreeID As Integer = GetXMLText(xml_DataStorage.ChildNodes(0), "TreeID", True, "", "")

    xml_DataStorage.LoadXml("<Data />")
    SetXMLAttribute(xml_DataStorage.ChildNodes(0), "Prefix", "PC_")
    SetXMLAttribute(xml_DataStorage.ChildNodes(0), "TreeID", str_TreeID)

    If mvt_TreeForDelete.Delete Then ' Returns true if the user confirmed deletion; false if cancelled deletion

      ' The form's delete handlers are detached before the control leaves the tab, so the
      ' discarded control no longer calls back into this form.
      RemoveHandler mvt_TreeForDelete.BeforeNodeDelete, AddressOf mvdt_BeforeNodeDelete
      RemoveHandler mvt_TreeForDelete.BeforeSubTreeDelete, AddressOf mvdt_BeforeSubTreeDelete
      RemoveHandler mvt_TreeForDelete.AfterNodeDelete, AddressOf mvdt_AfterNodeDelete
      ' The tree control is taken off its page first, and then the page is taken out of tcTrees.
      tp_Tab.Controls.Remove(mvt_TreeForDelete)
      tcTrees.TabPages.Remove(tp_Tab)

    End If

    mvt_TreeForDelete = Nothing
    tp_Tab = Nothing

  End Sub

#End Region

#Region " Methods: Tree control wrapper Events "

  ''' <summary>
  ''' Handles a right-click on the tab strip. A native hit test finds the tab under the cursor, that
  ''' tab is selected, and then the rename/delete menu is shown for it.
  ''' </summary>
  Private Sub tcTrees_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tcTrees.MouseDown

    If e.Button = Windows.Forms.MouseButtons.Right Then

      Dim result As DTExternals.TCHITTESTINFO
      result.pt.x = e.X
      result.pt.y = e.Y
      result.flags = 0

      ' TCM_HITTEST returns the zero-based index of the tab under the point, in tcTrees client
      ' coordinates, or -1 when no tab is hit. A click on bare strip area therefore changes
      ' nothing and shows no menu.
      Dim tabNumber As Integer = DTExternals.SendMessage(tcTrees.Handle, &H130D, 0, result) ' TCM_HITTEST
      If tabNumber <> -1 Then

        tcTrees.SelectedIndex = tabNumber

        ' The menu appears only when gb_IsCommercial is set. Otherwise the right-click just
        ' selects the tab.
        If PC_Main.gb_IsCommercial Then

          Dim tpTab As TabPage
          tpTab = tcTrees.SelectedTab
          Dim xml_DataStorage As New XmlDocument
          xml_DataStorage.LoadXml(tpTab.Tag)
          Dim str_TreeID As Integer = GetXMLText(xml_DataStorage.ChildNodes(0), "TreeID", True, "", "")
          ' Rename and delete are enabled only when TreeID is above 2. For example, a tab with
          ' TreeID 2 shows both items greyed, while TreeID 3 enables both.
          mnu_MVCD_ChangeName.Enabled = str_TreeID > 2
          mnu_MVCD_Delete.Enabled = str_TreeID > 2

          ' The delete caption is changed to name the tab, for example Delete "Subjects" for a tab
          ' titled Subjects. The saved caption is put back after Show.
          Dim strOldMVCDMText As String = mnu_MVCD_Delete.Text
          mnu_MVCD_Delete.Text = "Delete """ & tpTab.Text & """"
          mnuRBClick_0.Show(tcTrees, New System.Drawing.Point(e.X, e.Y))
          mnu_MVCD_Delete.Text = strOldMVCDMText

        End If

      End If

    End If

  End Sub

#End Region

#Region " Methods: DataTree Events "

  ''' <summary>
  ''' Guards the deletion of a single location node. Images are counted over e.BranchSQL, and a
  ''' count of zero lets the delete go ahead with no prompt. When NewOwnerID is -1 there is no
  ''' replacement node, so the delete is cancelled. Otherwise the user may move the images to the
  ''' new owner, and if they decline, the delete is cancelled.
  ''' </summary>
  Private Sub dtLocations_BeforeNodeDelete(ByVal sender As DataTree.DataTree, ByVal e As DataTree.DataTree.DeleteNodeEventArgs) Handles dtLocations.BeforeNodeDelete

    Dim xml_DataStorage As New XmlDocument
    xml_DataStorage.LoadXml("<Data />")
    SetXMLAttribute(xml_DataStorage.ChildNodes(0), "BranchSQL", e.BranchSQL)
    Dim str_Response As String = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_ImageCount_ForLocation, xml_DataStorage.OuterXml)
    xml_DataStorage.LoadXml(str_Response)
    ' The count is read from the first child element of the response root. Every prompt below
    ' depends on it being greater than zero.
    Dim num_ImagesUsingLocation As Integer = GetXMLText(xml_DataStorage.ChildNodes(0).ChildNodes(0), "NumImages", False, "", "")
    If num_ImagesUsingLocation > 0 Then
      Dim str_Question As String
      Dim str_IsAreSection As String
      Dim str_NumItemsSection As String
      ' The wording follows the count. For example, 1 gives "There is 1 image", and 3 gives "There
      ' are 3 images".
      If num_ImagesUsingLocation = 1 Then
        str_IsAreSection = "There is "
        str_NumItemsSection = " image"
      Else
        str_IsAreSection = "There are "
        str_NumItemsSection = " images"
      End If
      If e.NewOwnerID = -1 Then
        ' Delete is for prevention only
        str_Question = _
          str_IsAreSection & num_ImagesUsingLocation.ToString & str_NumItemsSection & " that will be orphaned by deleting this " & _
          dtLocations.NodeName & "." & ControlChars.Cr & ControlChars.Cr & _
          "The delete will be cancelled!"
        MessageBox.Show(str_Question, "Location Delete", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        e.Cancel = True
      Else
        str_Question = _
          str_IsAreSection & num_ImagesUsingLocation.ToString & str_NumItemsSection & " that will be attached to the new " & _
          dtLocations.NodeName & ":" & ControlChars.Cr & ControlChars.Cr & _
          e.NewOwnerLabel & ControlChars.Cr & ControlChars.Cr & _
          "Do you wish to continue?"
        If MessageBox.Show(str_Question, "Location Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = _
         DialogResult.Yes Then
          ' NewLcnID carries the replacement node's ID. The images on the branch are repointed
          ' while the node still exists, and the write runs on e.DBConnection, the connection that
          ' came with the delete event.
          xml_DataStorage.LoadXml("<Data />")
          SetXMLAttribute(xml_DataStorage.ChildNodes(0), "BranchSQL", e.BranchSQL)
          SetXMLAttribute(xml_DataStorage.ChildNodes(0), "NewLcnID", e.NewOwnerID)
          me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Location_SetNew, xml_DataStorage.OuterXml, str_Response, e.DBConnection)
        Else
          e.Cancel = True
        End If
      End If
    End If
    xml_DataStorage = Nothing

  End Sub

  ''' <summary>
  ''' Subtree deletes of locations offer no reassignment. Any image counted over e.SubTreeSQL blocks
  ''' the delete with a stop message, so only a subtree with no images can be removed.
  ''' </summary>
  Private Sub dtLocations_BeforeSubTreeDelete(ByVal sender As DataTree.DataTree, ByVal e As DataTree.DataTree.DeleteSubTreeEventArgs) Handles dtLocations.BeforeSubTreeDelete

    Dim xml_DataStorage As New XmlDocument
    xml_DataStorage.LoadXml("<Data />")
    SetXMLAttribute(xml_DataStorage.ChildNodes(0), "BranchSQL", e.SubTreeSQL)
    Dim str_Response As String = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_ImageCount_ForLocation, xml_DataStorage.OuterXml)
    xml_DataStorage.LoadXml(str_Response)
    Dim num_ImagesUsingLocation As Integer = GetXMLText(xml_DataStorage.ChildNodes(0).ChildNodes(0), "NumImages", False, "", "")
    If num_ImagesUsingLocation > 0 Then
      Dim str_Question As String
      Dim str_IsAreSection As String
      Dim str_NumItemsSection As String
      If num_ImagesUsingLocation = 1 Then
        str_IsAreSection = "There is "
        str_NumItemsSection = " image"
      Else
        str_IsAreSection = "There are "
        str_NumItemsSection = " images"
      End If
      ' Delete is for prevention only
      str_Question = _
        str_IsAreSection & num_ImagesUsingLocation.ToString & str_NumItemsSection & " that will be orphaned by deleting this " & _
        dtLocations.SubTreeName & "." & ControlChars.Cr & ControlChars.Cr & _
        "The delete will be cancelled!"
      MessageBox.Show(str_Question, "Location Delete", MessageBoxButtons.OK, MessageBoxIcon.Stop)
      e.Cancel = True
    End If
    xml_DataStorage = Nothing

  End Sub

#End Region

#Region " Methods: MVDataTree Events "

  ''' <summary>
  ''' After a subject node is deleted, a tree-data-changed notice goes out through Controller. It
  ''' carries the sending tree's DataName, which covers whichever tree raised the event.
  ''' </summary>
  Private Sub mvdt_AfterNodeDelete(ByVal sender As mvDataTree.mvDataTree, ByVal e As DataTree.DataTree.DeleteNodeEventArgs) _
  Handles mvdtSubjects.AfterNodeDelete

    Dim moN As AppFrame.AF_Notify
    moN = New AppFrame.AF_Notify(Me, Me)
    With moN
      .Message = PC_Main.PC_NotifyMessages.PC_NM_TreeData_Changed
      ' The search window reads Tree as the name of the tree that changed, as "Subjects".
      .Params = "<Data Tree=""" & sender.DataName & """ />"
    End With
    Controller.Notify(moN)
    moN = Nothing

  End Sub

  ''' <summary>
  ''' Guards the deletion of a subject node in the selected tree tab. If the selected tab's Tag
  ''' can't be loaded, for example when SelectedIndex is -1 or the Tag is not XML, an empty Data
  ''' root is used instead. The TreeID read then gets the "-1" passed as its default. Images linked
  ''' through the branch are counted for that TreeID, and if there are any, the user must confirm.
  ''' </summary>
  Private Sub mvdt_BeforeNodeDelete(ByVal sender As mvDataTree.mvDataTree, ByVal e As DataTree.DataTree.DeleteNodeEventArgs) _
  Handles mvdtSubjects.BeforeNodeDelete

    Dim xml_TreeID As New XmlDocument
    Try
      xml_TreeID.LoadXml(tcTrees.TabPages(tcTrees.SelectedIndex).Tag)
    Catch
      xml_TreeID.LoadXml("<Data />")
    End Try
    Dim str_TreeID As String = GetXMLText(xml_TreeID.ChildNodes(0), "TreeID", True, "-1", "")
    Dim xml_DataStorage As New XmlDocument
    xml_DataStorage.LoadXml("<Data />")
    SetXMLAttribute(xml_DataStorage.ChildNodes(0), "BranchSQL", e.BranchSQL)
    SetXMLAttribute(xml_DataStorage.ChildNodes(0), "TreeID", str_TreeID)
    Dim str_Response As String = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_ImageCount_ForMVCD, xml_DataStorage.OuterXml)
    xml_DataStorage.LoadXml(str_Response)
    Dim num_ImagesWithTopic As Integer = GetXMLText(xml_DataStorage.ChildNodes(0).ChildNodes(0), "NumImages", False, "", "")
    If num_ImagesWithTopic > 0 Then
      Dim str_Question As String
      Dim str_LinkToImage As String
      Dim str_ThisIs As String
      ' For example, 1 gives "... have 1 link to an image ... This will be removed!", and 4 gives
      ' "... have 4 links to images ... These will be removed!".
      If num_ImagesWithTopic = 1 Then
        str_LinkToImage = " link to an image "
        str_ThisIs = "This "
      Else
        str_LinkToImage = " links to images "
        str_ThisIs = "These "
      End If
      str_Question = _
        """" & e.Label & """" & " and its sub-ordinates have " & num_ImagesWithTopic & str_LinkToImage & ControlChars.Cr & _
        ControlChars.Cr & str_ThisIs & _
        "will be removed!" & ControlChars.Cr & ControlChars.Cr & _
        "Do you wish to continue?"
      If MessageBox.Show(str_Question, "Remove Data Tree Entry", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = _
        DialogResult.Yes Then
        ' Unlike the location handler, Yes does not move the images anywhere. It removes their
        ' links to this branch for this TreeID, on the delete event's connection, before the node
        ' goes. No cancels the delete.
        xml_DataStorage.LoadXml("<Data />")
        SetXMLAttribute(xml_DataStorage.ChildNodes(0), "BranchSQL", e.BranchSQL)
        SetXMLAttribute(xml_DataStorage.ChildNodes(0), "TreeID", str_TreeID)
        me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_ImageMVCD_Remove, xml_DataStorage.OuterXml, str_Response, e.DBConnection)
      Else
        e.Cancel = True
      End If
    End If

  End Sub

  ''' <summary>
  ''' Runs the same check and removal as for a single node, but over e.SubTreeSQL. Every image
  ''' linked anywhere in the subtree is counted and, on Yes, unlinked.
  ''' </summary>
  Private Sub mvdt_BeforeSubTreeDelete(ByVal sender As mvDataTree.mvDataTree, ByVal e As DataTree.DataTree.DeleteSubTreeEventArgs) _
  Handles mvdtSubjects.BeforeSubTreeDelete

    Dim xml_TreeID As New XmlDocument
    Try
      xml_TreeID.LoadXml(tcTrees.TabPages(tcTrees.SelectedIndex).Tag)
    Catch
      xml_TreeID.LoadXml("<Data />")
    End Try
    Dim str_TreeID As String = GetXMLText(xml_TreeID.ChildNodes(0), "TreeID", True, "-1", "")
    Dim xml_DataStorage As New XmlDocument
    xml_DataStorage.LoadXml("<Data />")
    SetXMLAttribute(xml_DataStorage.ChildNodes(0), "BranchSQL", e.SubTreeSQL)
    SetXMLAttribute(xml_DataStorage.ChildNodes(0), "TreeID", str_TreeID)
    Dim str_Response As String = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_ImageCount_ForMVCD, xml_DataStorage.OuterXml)
    xml_DataStorage.LoadXml(str_Response)
    Dim num_ImagesWithTopic As Integer = GetXMLText(xml_DataStorage.ChildNodes(0).ChildNodes(0), "NumImages", False, "", "")
    If num_ImagesWithTopic > 0 Then
      Dim str_Question As String
      Dim str_LinkToImage As String
      Dim str_ThisIs As String
      If num_ImagesWithTopic = 1 Then
        str_LinkToImage = " link to an image "
        str_ThisIs = "This "
      Else
        str_LinkToImage = " links to images "
        str_ThisIs = "These "
      End If
      str_Question = _
        """" & e.Label & """" & " and its sub-ordinates have " & num_ImagesWithTopic & str_LinkToImage & ControlChars.Cr & _
        ControlChars.Cr & str_ThisIs & _
        "will be removed!" & ControlChars.Cr & ControlChars.Cr & _
        "Do you wish to continue?"
      If MessageBox.Show(str_Question, "Remove Data Tree Entry", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = _
        DialogResult.Yes Then
        xml_DataStorage.LoadXml("<Data />")
        SetXMLAttribute(xml_DataStorage.ChildNodes(0), "BranchSQL", e.SubTreeSQL)
        SetXMLAttribute(xml_DataStorage.ChildNodes(0), "TreeID", str_TreeID)
        me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_ImageMVCD_Remove, xml_DataStorage.OuterXml, str_Response, e.DBConnection)
      Else
        e.Cancel = True
      End If
    End If

  End Sub

  ''' <summary>
  ''' Applies the subject check to a whole tree. The subtree SQL drives both the image count and the
  ''' removal of links, and both are scoped by the selected tab's TreeID with the same "-1" default.
  ''' </summary>
  Private Sub mvdt_BeforeTreeDelete(ByVal sender As mvDataTree.mvDataTree, ByVal e As DataTree.DataTree.DeleteSubTreeEventArgs)

    Dim xml_TreeID As New XmlDocument
    Try
      xml_TreeID.LoadXml(tcTrees.TabPages(tcTrees.SelectedIndex).Tag)
    Catch
      xml_TreeID.LoadXml("<Data />")
    End Try
    Dim str_TreeID As String = GetXMLText(xml_TreeID.ChildNodes(0), "TreeID", True, "-1", "")
    Dim xml_DataStorage As New XmlDocument
    xml_DataStorage.LoadXml("<Data />")
    SetXMLAttribute(xml_DataStorage.ChildNodes(0), "BranchSQL", e.SubTreeSQL)
    SetXMLAttribute(xml_DataStorage.ChildNodes(0), "TreeID", str_TreeID)
    Dim str_Response As String = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_ImageCount_ForMVCD, xml_DataStorage.OuterXml)
    xml_DataStorage.LoadXml(str_Response)
    Dim num_ImagesWithTopic As Integer = GetXMLText(xml_DataStorage.ChildNodes(0).ChildNodes(0), "NumImages", False, "", "")
    If num_ImagesWithTopic > 0 Then
      Dim str_Question As String
      Dim str_LinkToImage As String
      Dim str_ThisIs As String
      If num_ImagesWithTopic = 1 Then
        str_LinkToImage = " link to an image "
        str_ThisIs = "This "
      Else
        str_LinkToImage = " links to images "
        str_ThisIs = "These "
      End If
      str_Question = _
        """" & e.Label & """" & " and its sub-ordinates have " & num_ImagesWithTopic & str_LinkToImage & ControlChars.Cr & _
        ControlChars.Cr & str_ThisIs & _
        "will be removed!" & ControlChars.Cr & ControlChars.Cr & _
        "Do you wish to continue?"
      If MessageBox.Show(str_Question, "Remove Data Tree Entry", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = _
        DialogResult.Yes Then
        xml_DataStorage.LoadXml("<Data />")
        SetXMLAttribute(xml_DataStorage.ChildNodes(0), "BranchSQL", e.SubTreeSQL)
        SetXMLAttribute(xml_DataStorage.ChildNodes(0), "TreeID", str_TreeID)
        me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_ImageMVCD_Remove, xml_DataStorage.OuterXml, str_Response, e.DBConnection)
      Else
        e.Cancel = True
      End If
    End If

  End Sub

#End Region

#Region " Methods: Validation "

  ''' <summary>
  ''' Shared by the date and time boxes. An empty box is rejected silently and keeps the focus. Text
  ''' that IsDate refuses also sends a beeping "Invalid date" notice through Controller, and the
  ''' same text appears for the time box.
  ''' </summary>
  Private Sub txtDate_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
   Handles txtDate.Validating, txtTime.Validating

    ' Check date is valid ... :NOTE: will not work when we move to a date time control
    If sender.Text.Length > 0 Then
      If Not IsDate(sender.text) Then
        Dim moN As AppFrame.AF_Notify
        moN = New AppFrame.AF_Notify(Me, Me)
        With moN
          .Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
          .Params = "<Data Text=""Invalid date"" Interval=""2"" Beep=""Y"" />"
        End With
        Controller.Notify(moN)
        moN = Nothing
        e.Cancel = True
      End If
    Else
      e.Cancel = True
    End If

  End Sub

  Private Sub txtINum_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
  Handles txtINum.KeyPress, txtRating.KeyPress

    ' Only printable ASCII keystrokes, from space through tilde, are filtered, and of those only
    ' digits pass. Control keys such as Backspace fall below the range and still edit normally.
    ' For example, "7" is kept, while "a" is swallowed.
    If e.KeyChar >= " " AndAlso e.KeyChar <= "~" Then
      If Not IsNumeric(e.KeyChar) Then
        e.Handled = True
      End If
    End If

  End Sub

  ''' <summary>
  ''' Leaving the image number box loads the record it names. A blank box is first rewritten to
  ''' "new", and both blank and "new" load with -2; any other text is passed as the number. If
  ''' p_LoadFormData returns False, the focus stays in the box.
  ''' </summary>
  Private Sub txtINum_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtINum.Validating

    If sender.Text.Length = 0 Then
      sender.text = "new"
      e.Cancel = Not p_LoadFormData(-2, 0, frmOverwriteOptions.OverwriteOptions.OWO_Always)
    ElseIf sender.Text = "new" Then
      e.Cancel = Not p_LoadFormData(-2, 0, frmOverwriteOptions.OverwriteOptions.OWO_Always)
    Else
      e.Cancel = Not p_LoadFormData(sender.Text, 0, frmOverwriteOptions.OverwriteOptions.OWO_Always)
    End If

  End Sub

  Private Sub txtIPath_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIPath.Validated

    ' Validated fires only when the box's validation was not cancelled, so the thumbnail reloads
    ' from the path left in the box.
    diThumbnail.RefreshImage(txtIPath.Text, True)

  End Sub

  ''' <summary>
  ''' Shared by the rating and focal length boxes, and only an empty box is rejected. The box's Name
  ''' picks the word in the notice, so txtFLength gives "Invalid focal length" and txtRating gives
  ''' "Invalid rating".
  ''' </summary>
  Private Sub txtRating_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
  Handles txtFLength.Validating, txtRating.Validating

    Dim str As String
    If sender.Text.Length = 0 Then
      e.Cancel = True
      Dim ntfView As New AppFrame.AF_Notify(Me, Me)
      ntfView.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
      Select Case sender.Name
        Case "txtRating"
          str = "rating"
        Case "txtFLength"
          str = "focal length"
      End Select
      ntfView.Params = "<Data Text=""Invalid " & str & """ Interval=""2"" Beep=""Y"" />"
      Controller.Notify(ntfView)
    End If

  End Sub

#End Region

#Region " Methods: DAL Events "

  ''' <summary>
  ''' Runs when me_DAL raises BeforeTransactionCommit, so the keywords are saved as part of
  ''' committing the image record. If Params is empty, the owner is left unchanged and the keywords
  ''' are saved under their current owner.
  ''' </summary>
  Private Sub me_DAL_BeforeTransactionCommit(ByVal sender As Object, ByVal e As AppFrame.AF_DAL.DALEventArgs) _
  Handles me_DAL.BeforeTransactionCommit

    If e.Params.Length > 0 Then
      Dim xml_Incoming As New XmlDocument
      xml_Incoming.LoadXml(e.Params)
      ' The image number from the committed record becomes the keywords' owner so a newly created
      ' image gets its keywords: the box is empty while the owner changes, so that its words are
      ' still new to the Save below.
      Dim int_ImageNumber As Integer = GetXMLText(xml_Incoming.ChildNodes(0), "ImageNum", True, "", "")
      Dim s_Words As String = dwKeywords.Words
      dwKeywords.Words = ""
      dwKeywords.OwnerID = int_ImageNumber
      dwKeywords.Words = s_Words
      xml_Incoming = Nothing
    End If
    ' The save runs whether or not the owner changed, using the connection details of the same
    ' data layer that is committing.
    dwKeywords.Save(me_DAL.ConnectionDetails)

  End Sub

#End Region

#Region " Methods : Form Events "

  ''' <summary>
  ''' Opens the custom-data maintenance dialog for the set in e.ID. Only on OK is the set's value
  ''' list re-read with the same CDSID request, loaded into the panel on the CDID and DataValue
  ''' columns, and announced through Controller with that CDSID. The dialog is closed and disposed
  ''' whichever button ended it.
  ''' </summary>
  Private Sub dpCustomData_DataUpdateRequest(ByVal sender As DataPanel.DataPanel, ByVal e As DataPanel.DataPanel.DataUpdateRequestEventArgs) Handles dpCustomData.DataUpdateRequest

    Dim dataForm As New frmGeneralDataMaint(Me, frmGeneralDataMaint.GeneralDataMaintenanceTypes.GDM_CustomData)
    Dim xml_DataStorage As String = "<Data CDSID=""" & e.ID & """ />"
    dataForm.LoadData(xml_DataStorage)
    If dataForm.ShowDialog = DialogResult.OK Then
      Dim dialogData As String = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomData_List, xml_DataStorage)
      dpCustomData.LoadDDData(e.ID, dialogData, "CDID", "DataValue", False)

      Dim moN As AppFrame.AF_Notify
      moN = New AppFrame.AF_Notify(Me, Me)
      With moN
        .Message = PC_Main.PC_NotifyMessages.PC_NM_CustomData_NewValues
        .Params = "<Data CDSID=""" & e.ID & """ />"
      End With
      Controller.Notify(moN)
      moN = Nothing

    End If
    dataForm.Close()
    dataForm.Dispose()
    dataForm = Nothing

  End Sub

#End Region

End Class

#End Region
