' Event handlers for a photo search form. They build search criteria, show and manage portfolios,
' keep the result grid and thumbnail viewer in step, and load and release the form's data. The
' criteria handlers each add a pair to lbMain: readable text for the user and an SQL condition.
' The portfolio handlers share mi_PFID as the set of results on show (-3 disk catalogue, -2 new
' search, -1 none) and mi_PFRowIdx as its row. They also share mi_PFDestID and mi_PFDestRow as the
' copy/move target. Handlers that replace or discard the results call p_SaveChangedCheck first and
' stop on Cancel, and everything reads through me_DAL, which Load fills from and Closing detaches.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing

Imports AstroTBox

Imports Microsoft.win32

Imports System.Xml

Imports AppFrame
Imports AppFrame.AF_Utils
Imports AppFrame.AF_DAL

Imports DataGrid.DataGrid

Imports System.Windows.Forms

Partial Public Class frmSearch
    Inherits AppFrame.AF_TemplateForm

#Region " Search Tab "

    ''' <summary>
    ''' Builds a subject condition from the tree tab now selected. It finds that tab's DataTree and
    ''' its "Is A Type Of" radio button by scanning the tab's controls, then turns the selected node
    ''' into an EXISTS clause. Each tree tab must hold both controls, because each loop stops only
    ''' when a match is found.
    ''' </summary>
    Private Sub btnIncludeMVCD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIncludeSubject.Click

        Dim lo_DT As DataTree.DataTree = Nothing
        Dim lo_RBIncludeBelow As RadioButton

        'Iterate thru the Controls on the Page selected and find the DataTree Control:
        Dim i As Integer = 0
        While lo_DT Is Nothing
            ' The match is on the end of the type's full name, so the first control whose type
            ' name ends in "DataTree" is used.
            If tcDataTrees.SelectedTab.Controls(i).GetType.ToString.EndsWith("DataTree") Then
                lo_DT = CType(tcDataTrees.SelectedTab.Controls(i), DataTree.DataTree)
            End If
            i += 1
        End While

        lo_RBIncludeBelow = Nothing
        i = 0
        While lo_RBIncludeBelow Is Nothing
            If tcDataTrees.SelectedTab.Controls(i).GetType.ToString.EndsWith("RadioButton") Then
                ' The radio button is picked by its caption prefix, so renaming that caption stops
                ' this search from finding it.
                If tcDataTrees.SelectedTab.Controls(i).Text.StartsWith("Is A Type Of") Then
                    lo_RBIncludeBelow = CType(tcDataTrees.SelectedTab.Controls(i), RadioButton)
                End If
            End If
            i += 1
        End While

        Dim lb_Dummy As Boolean
        Dim li_NodeID As Integer
        Dim li_TreeID As Integer
        Dim li_Dummy1 As Integer
        Dim ls_NodeName As String

        ' Only the tree ID, node ID and node name returned here are used below; the two dummy
        ' outputs are ignored.
        lo_DT.GetSelectedInfo(li_TreeID, li_NodeID, li_Dummy1, ls_NodeName, lb_Dummy)

        ' A node ID of -1 is the tree's root, and choosing it adds no expression.
        If li_NodeID <> -1 Then '- Not the Root

            Dim ls_Sql As String
            Dim ls_FriendlyText As String

            If lo_RBIncludeBelow.Checked Then
                ls_FriendlyText = "Is A Type Of "
                ' The branch form joins PC_DTNodes and adds the condition from GetBranchSQL, so an
                ' image tagged with any node in the selected branch matches. For example, tree 2
                ' and node 15 give "...MVCD.TreeID = 2 AND MVCD.ID = PC_DTNodes.ID AND (branch
                ' condition))".
                ls_Sql = "EXISTS (SELECT MVCD.ID " & _
                            "FROM PC_ImageMVCD MVCD, PC_DTNodes " & _
                            "WHERE MVCD.ImageNum = PC_Images.ImageNum " & _
                            "AND MVCD.TreeID = " & li_TreeID & " " & _
                            "AND MVCD.ID = PC_DTNodes.ID " & _
                            "AND (" & lo_DT.GetBranchSQL(li_NodeID, 0, 0) & "))"
            Else
                ls_FriendlyText = "Is A "
                ' The plain form matches only images tagged with exactly this node ID in this
                ' tree.
                ls_Sql = "EXISTS (SELECT MVCD.ID " & _
                            "FROM PC_ImageMVCD MVCD " & _
                            "WHERE MVCD.ImageNum = PC_Images.ImageNum " & _
                            "AND MVCD.ID = " & li_NodeID & " " & _
                            "AND MVCD.TreeID = " & li_TreeID & ")"
            End If

            ls_FriendlyText = ls_FriendlyText & ls_NodeName
            lbMain.AddExpression(ls_FriendlyText, "", ls_Sql)

        End If

        lo_RBIncludeBelow = Nothing
        lo_DT = Nothing

    End Sub

    ''' <summary>
    ''' Adds a rating condition; the checked radio button picks both the wording and the comparison
    ''' operator.
    ''' </summary>
    Private Sub btnIncludeRating_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIncludeRating.Click

        Dim ls_FriendlyText As String
        Dim ls_SQLText As String

        If rbRatingE.Checked Then
            ls_FriendlyText = "Rating equals "
            ls_SQLText = "Rating = "
        ElseIf rbRatingLE.Checked Then
            ls_FriendlyText = "Rating is lower than or equal to "
            ls_SQLText = "Rating <= "
        ElseIf rbRatingGE.Checked Then
            ls_FriendlyText = "Rating is higher than or equal to "
            ls_SQLText = "Rating >= "
        End If
        ls_FriendlyText = ls_FriendlyText & txtRating.Text
        ' Val reads the leading number and ignores the rest, giving 0 for text that is not a
        ' number. The invariant culture keeps "." as the decimal point. For example, "3.5" with
        ' the lower-or-equal button checked gives "Rating <= 3.5", and "abc" with equals gives
        ' "Rating = 0" while the readable text still shows "abc".
        ls_SQLText = ls_SQLText & Val(txtRating.Text).ToString(System.Globalization.CultureInfo.InvariantCulture)

        lbMain.AddExpression(ls_FriendlyText, "", ls_SQLText)

    End Sub

    ''' <summary>
    ''' Adds a shutter speed condition. Equality tests the SSID of the From entry, while the range
    ''' forms compare the Sqnc values of the From and To entries.
    ''' </summary>
    Private Sub btnIncludeSS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIncludeSS.Click

        Dim ls_FriendlyText As String
        Dim ls_SQLText As String

        Dim ls_FromSq As String = dcSSFrom.ItemData("Sqnc", -1)
        Dim ls_ToSq As String = dcSSTo.ItemData("Sqnc", -1)

        Dim ls_FromSSDsc As String = dcSSFrom.ItemText(-1)
        Dim ls_ToSSDsc As String = dcSSTo.ItemText(-1)

        If rbSSE.Checked Then
            ls_FriendlyText = "Shutter Speed equals " & ls_FromSSDsc
            ls_SQLText = "SSID = " & dcSSFrom.ItemData("SSID", -1)
        ElseIf rbSSSE.Checked Then
            ls_FriendlyText = "Shutter Speed is slower than or equal to " & ls_FromSSDsc
            ' Slower maps to a larger or equal Sqnc and faster to a smaller or equal one, so these
            ' conditions rely on Sqnc rising as speeds get slower. The range forms carry a
            ' "PC_ShutterSpeeds|" prefix ahead of the condition.
            ls_SQLText = "PC_ShutterSpeeds|(PC_ShutterSpeeds.Sqnc >= " & ls_FromSq & ")"
        ElseIf rbSSFE.Checked Then
            ls_FriendlyText = "Shutter Speed is faster than or equal to " & ls_FromSSDsc
            ls_SQLText = "PC_ShutterSpeeds|(PC_ShutterSpeeds.Sqnc <= " & ls_FromSq & ")"
        ElseIf rbSSBetween.Checked Then
            ls_FriendlyText = "Shutter Speed is between " & ls_FromSSDsc & " and " & ls_ToSSDsc
            ' SQL BETWEEN is inclusive and matches nothing when the From Sqnc is greater than the
            ' To Sqnc, so the order of the two combos matters.
            ls_SQLText = "PC_ShutterSpeeds|(PC_ShutterSpeeds.Sqnc BETWEEN " & _
                            ls_FromSq & " AND " & ls_ToSq & ")"
        End If

        lbMain.AddExpression(ls_FriendlyText, "", ls_SQLText)

    End Sub

    Private Sub btnIncludeStrobe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIncludeStrobe.Click

        ' With no strobe row selected, nothing is added.
        If dgStrobes.SelectedIndex = -1 Then Exit Sub

        Dim ls_StrobeID As String = dgStrobes.CellText(-2, 0)
        Dim ls_StrobeDsc As String = dgStrobes.CellText(-2, 1)
        Dim ls_FriendlyText As String = "Taken with Strobe " & ls_StrobeDsc
        Dim ls_SQLText As String = "StrobeID = " & ls_StrobeID

        lbMain.AddExpression(ls_FriendlyText, "", ls_SQLText)

    End Sub

#End Region

#Region " Portfolios Tab "

    ''' <summary>
    ''' Moves the selected result one place down in both the thumbnail viewer and the grid, so their
    ''' orders stay the same. The viewer is moved first, while dgResults.SelectedIndex still names
    ''' the original row.
    ''' </summary>
    Private Sub btnMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click

        tnvResults.Reposition(dgResults.SelectedIndex, 1)
        dgResults.Reposition(dgResults.SelectedIndex, 1)
        p_SetMoveUpDown()
        ' Marks the portfolio on show as changed after the reorder.
        mb_PFHasChanged = True

    End Sub

    Private Sub btnMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click

        tnvResults.Reposition(dgResults.SelectedIndex, -1)
        dgResults.Reposition(dgResults.SelectedIndex, -1)
        p_SetMoveUpDown()
        mb_PFHasChanged = True

    End Sub

    ''' <summary>
    ''' Asks for confirmation, then deletes the selected portfolio through the DAL. If it was on
    ''' show or was the transfer target, that state is cleared, and the stored row indices are
    ''' shifted to match the shorter list.
    ''' </summary>
    Private Sub btnPFDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPFDelete.Click

        Dim ls_Message As String

        ls_Message = "Are you sure you want to delete the portfolio:" & vbCr & vbCr & _
                        dgPortfolios.CellText(-2, 1)

        If MessageBox.Show(ls_Message, "Delete Portfolio", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

            Dim li_Index As Integer = dgPortfolios.SelectedIndex
            ' Column 0 of the portfolio grid holds the PFID, as set up in frmSearch_Load.
            Dim li_PFID As Integer = CInt(dgPortfolios.CellText(li_Index, 0))
            Dim ls_XML As String
            Dim ls_Results As String

            ls_XML = "<Data PFID=""" & li_PFID & """ />"
            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_PFolio_Delete, ls_XML, ls_Results)

            ' The deleted portfolio is the one on show, so the results are cleared and mi_PFID
            ' falls back to -1 (nothing on show).
            If li_PFID = mi_PFID Then

                dgResults.Clear()
                tnvResults.Clear()
                lblOnShow.Text = ""
                lblNumImages.Text = ""
                btnPFSaveAs.Enabled = False
                btnPFSave.Enabled = False
                mi_PFID = -1
                mi_PFRowIdx = -1

            End If

            dgPortfolios.RemoveItem(dgPortfolios.SelectedIndex)

            If dgPortfolios.SelectedIndex = dgPortfolios.Rows - 1 Then
                p_PFSelect(dgPortfolios.SelectedIndex)
            End If

            ' Other forms are notified of the deletion through the controller, with the deleted
            ' PFID in the parameters.
            Dim lo_Note As New AF_Notify(Me, Me)
            lo_Note.Message = PC_Main.PC_NotifyMessages.PC_NM_PortFolio_ListChange
            lo_Note.Params = "<Params Delete=""Y"" PFID=""" & li_PFID & """ />"
            Controller.Notify(lo_Note)
            lo_Note = Nothing

            ' Copying Save's colour returns the Show button to its normal colour and caption.
            btnPFShow.BackColor = btnPFSave.BackColor
            btnPFShow.Text = "Show"

            ' A deleted transfer target can no longer receive images, so the target is cleared and
            ' Copy and Move are disabled.
            If li_PFID = mi_PFDestID Then
                mi_PFDestID = -1
                mi_PFDestRow = -1
                lblTransferTo.Visible = False
                mnuCopy.Enabled = False
                mnuMove.Enabled = False
            End If

            ' Rows below the removed one move up by one. For example, deleting row 2 while the
            ' target is row 5 makes the target row 4. A row equal to li_Index was already reset to
            ' -1 above by the PFID checks.
            If li_Index < mi_PFDestRow Then mi_PFDestRow -= 1
            If li_Index < mi_PFRowIdx Then mi_PFRowIdx -= 1

            ' An empty list leaves nothing to show or delete.
            btnPFShow.Enabled = dgPortfolios.Rows > 0
            btnPFDelete.Enabled = dgPortfolios.Rows > 0

            If dgPortfolios.Rows > 0 Then
                ' Column 3 holds the selected portfolio's notes.
                txtNotes.Text = dgPortfolios.CellText(-2, 3)
            Else
                txtNotes.Text = ""
            End If

        End If

    End Sub

    ''' <summary>
    ''' New and Save As both go through p_PFSaveAS and differ only in the first argument.
    ''' </summary>
    Private Sub btnPFNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPFNew.Click

        p_PFSaveAS(False, False)

    End Sub

    ''' <summary>
    ''' Writes the results on show into the selected portfolio. A prompt is needed only when the
    ''' selected portfolio differs from the one on show.
    ''' </summary>
    Private Sub btnPFSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPFSave.Click

        Dim li_PFID As Integer = CInt(dgPortfolios.CellText(-2, 0))
        Dim ls_PFDsc As String = dgPortfolios.CellText(-2, 1)
        Dim lb_Save As Boolean = True

        If li_PFID <> mi_PFID Then
            Dim ls_OnShow As String

            ' The prompt names the source from mi_PFID: -3 is the disk catalogue, -2 a new search,
            ' and anything else the portfolio at row mi_PFRowIdx.
            If mi_PFID = -3 Then
                ls_OnShow = "the disk catalogue"
            ElseIf mi_PFID = -2 Then
                ls_OnShow = "a New Search"
            Else
                ls_OnShow = dgPortfolios.CellText(mi_PFRowIdx, 1)
            End If
            Dim ls_Message As String = _
                "You are attempting to overwrite the portfolio" & vbCr & vbCr & _
                ls_PFDsc & vbCr & vbCr & _
                "with the contents of " & ls_OnShow & vbCr & vbCr & _
                    "Do you wish to continue?"
            lb_Save = MessageBox.Show(ls_Message, "Overwrite Portfolio", _
                            MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
        End If

        If lb_Save Then
            p_PFSave(li_PFID, ls_PFDsc)
            ' After saving, the selected portfolio becomes the one on show. Its image count in
            ' column 2 is set to the number of result rows.
            mi_PFID = li_PFID
            mi_PFRowIdx = dgPortfolios.SelectedIndex
            lblOnShow.Text = "Portfolio: " & ls_PFDsc
            btnPFSave.Text = "Save"
            dgPortfolios.CellText(-2, 2) = CStr(dgResults.Rows)
        End If

    End Sub

    Private Sub btnPFSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPFSaveAs.Click

        p_PFSaveAS(True, False)

    End Sub

    ''' <summary>
    ''' Loads the selected portfolio into the results tab, making it the set on show, and stops if
    ''' the unsaved-changes check returns Cancel.
    ''' </summary>
    Private Sub btnPFShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPFShow.Click

        Dim li_Index As Integer = dgPortfolios.SelectedIndex
        Dim li_MaxSeq As Integer
        Dim li_MinSeq As Integer

        If p_SaveChangedCheck() = DialogResult.Cancel Then Exit Sub

        tcMain.SelectedTab = tpResults
        ' The index read before the tab switch is written back, so the row read below is the one
        ' the user chose.
        dgPortfolios.SelectedIndex = li_Index

        mi_PFID = CInt(dgPortfolios.CellText(-2, 0))
        mi_PFRowIdx = li_Index

        ' A portfolio cannot be both on show and the transfer target, so the target is cleared
        ' when they match.
        If mi_PFID = mi_PFDestID Then
            mi_PFDestID = -1
            mi_PFDestRow = -1
            lblTransferTo.Visible = False
            mnuCopy.Enabled = False
            mnuMove.Enabled = False
        End If

        'Get the images in the portfolio:
        Dim ls_Results As String
        Dim ls_XML_DataIN As String

        If gb_IsRegistered Then

            ls_XML_DataIN = "<Data PFID=""" & mi_PFID & """ />"

        Else

            Dim lo_Not As New AF_Notify(Me, Me)
            lo_Not.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
            ' The "<=" in the message is written as "&lt;=" because it sits inside an XML
            ' attribute value.
            lo_Not.Params = "<Data Interval=""5"" " & _
                        "Text=""Un-registered search limited to image numbers &lt;= " & _
                        100 & "!"" " & _
                        "Beep=""Y"" />"
            Controller.Notify(lo_Not)
            lo_Not = Nothing
            ' Unregistered copies send the image number limit beside the PFID.
            ls_XML_DataIN = "<Data PFID=""" & mi_PFID & """ MaxImageNum=""" & 100 & """ />"

        End If

        ls_Results = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_PFolio_Show, ls_XML_DataIN)

        dgResults.LoadXML(ls_Results, "", True)

        'Update the lblNumImages & lblOnShow Labels:
        Dim ls_Image As String
        ' Chooses singular or plural: 1 row gives "1 image in PortFolio", and 0 or 2 rows give
        ' "images".
        If dgResults.Rows = 1 Then
            ls_Image = " image "
        Else
            ls_Image = " images "
        End If

        lblNumImages.Text = CStr(dgResults.Rows) & ls_Image & "in PortFolio"
        lblNumImages.Refresh()
        lblOnShow.Text = "Portfolio: " & dgPortfolios.CellText(-2, 1)
        lblOnShow.Refresh()

        tnvResults.Clear()

        Dim lo_XMLDoc As New XmlDocument
        lo_XMLDoc.LoadXml(ls_Results)

        btnPFSaveAs.Enabled = (dgResults.Rows > 0)
        btnPFSave.Enabled = (dgResults.Rows > 0)
        btnPFSave.Text = "Save"

        ' The sequence bounds come from the root element of the result, with -1 and -2 passed as
        ' fallbacks, which put the minimum above the maximum when neither is present.
        li_MinSeq = CInt(GetXMLText(lo_XMLDoc.ChildNodes(0), "MinSequence", True, "-1", ""))
        li_MaxSeq = CInt(GetXMLText(lo_XMLDoc.ChildNodes(0), "MaxSequence", True, "-2", ""))
        p_LoadThumbnails(li_MinSeq, li_MaxSeq, ms_SearchSQL)

        lo_XMLDoc = Nothing
        ' Copying Save's colour returns the Show button to its normal look, as in the delete
        ' handler.
        btnPFShow.BackColor = btnPFSave.BackColor
        btnPFShow.Text = "Show"

        mb_IsNewSearch = False

        ' The form state is refreshed only after the portfolio IDs and mb_IsNewSearch have been
        ' updated.
        p_SetFormState()


    End Sub

#End Region

#Region " Search "

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click

        ' -2 marks the results as a new search, which the overwrite prompt in btnPFSave_Click
        ' reports; a changed portfolio on show is offered for saving first.
        If p_SaveChangedCheck() = DialogResult.Cancel Then Exit Sub
        mi_PFID = -2
        lblOnShow.Text = "New Search"

        p_DoSearch()

    End Sub


#End Region

#Region " dgPortfolios Events "

    Private Sub dgPortfolios_AfterSelectionChange( _
                    ByVal sender As DataGrid.DataGrid, _
                    ByVal e As SelectionChangeEventArgs) Handles dgPortfolios.AfterSelectionChange

        p_PFSelect(e.NewRow)

    End Sub

    ''' <summary>
    ''' Any click shows the notes from column 3. A right click also opens the portfolio menu, where
    ''' "select as destination" is enabled only for a portfolio that is not the one on show.
    ''' </summary>
    Private Sub dgPortfolios_Click( _
                    ByVal sender As DataGrid.DataGrid, _
                    ByVal e As ClickEventArgs) Handles dgPortfolios.Click

        txtNotes.Text = dgPortfolios.CellText(-2, 3)

        If e.Button = MouseButtons.Right Then
            Dim li_PFID As Integer = CInt(dgPortfolios.CellText(-2, 0))
            mnuSelectAsDest.Enabled = (li_PFID <> mi_PFID)
            mnuRClick_1.Show(sender, New System.Drawing.Point(e.X, e.Y))
        End If

    End Sub

    Private Sub dgPortfolios_DoubleClick( _
                    ByVal sender As DataGrid.DataGrid, _
                    ByVal e As ClickEventArgs) Handles dgPortfolios.DoubleClick

        ' A double click takes the same path as the Show button, including the unsaved-changes
        ' check.
        btnPFShow.PerformClick()

    End Sub

#End Region

#Region " dgResults Events "

    Private Sub dgResults_AfterSelectionChange(ByVal sender As DataGrid.DataGrid, _
                                               ByVal e As SelectionChangeEventArgs) Handles dgResults.AfterSelectionChange

        ' Keeps the thumbnail viewer's selection and scroll position matched to the grid row, then
        ' updates the move buttons for the new position.
        tnvResults.SelectedIndex = e.NewRow
        tnvResults.EnsureVisible(e.NewRow)
        p_SetMoveUpDown()

    End Sub

    Private Sub dgResults_Click(ByVal sender As DataGrid.DataGrid, _
                                ByVal e As ClickEventArgs) Handles dgResults.Click

        If e.Button = MouseButtons.Right Then
            mnuRClick_0.Show(sender, New System.Drawing.Point(e.X, e.Y))
        End If

    End Sub

#End Region

#Region " frmSearch Events "

    ''' <summary>
    ''' Closing can be cancelled from the unsaved-changes prompt. Otherwise the abort flag is raised
    ''' and the search is closed through the DAL, which is detached and released only after that
    ''' last request.
    ''' </summary>
    Private Sub frmSearch_Closing( _
                    ByVal sender As Object, _
                    ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        If p_SaveChangedCheck() = DialogResult.Cancel Then
            e.Cancel = True
            Exit Sub
        End If

        'Close the Search Object
        mb_AbortSearch = True
        me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Search, "CloseSearch")

        me_DAL.Detach()
        me_DAL = Nothing
        me_CustomDatasets = Nothing

    End Sub

    Private Sub frmSearch_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus

        ' The disk catalogue is reloaded only when it is flagged for refresh and its tab has not
        ' been removed.
        If mb_DCNeedsRefresh And tcResults.TabPages.Contains(tpDiskCat) Then
            p_DiskCatalogue_Load()
        End If

        'Need to know whether there is anything on the Portfolio to prevent a crash when printing 
        'via the PrintPreview function, when there is a print preview dialog open and nothing in the PrintPreview
        Dim lo_Note As New AF_Notify(Me, Me)
        lo_Note.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_FormActivated
        Dim ls_PPOn As String
        ' "yes" is sent only when the copy is registered and there are result rows.
        If gb_IsRegistered And dgResults.Rows > 0 Then
            ls_PPOn = "yes"
        Else
            ls_PPOn = "no"
        End If
        lo_Note.Params = "<Data PPOn=""" & ls_PPOn & """ />"

        Controller.Notify(lo_Note)
        lo_Note = Nothing

    End Sub

    ''' <summary>
    ''' Sizes the form from the controller, sets up and fills every lookup grid and combo from the
    ''' DAL, and applies the registry options. In commercial builds it also adds the extra trees.
    ''' </summary>
    Private Sub frmSearch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim lo_Note As AF_Notify
        Dim lo_RegKey As RegistryKey
        Dim ls_Sel As String
        Dim ls_Results As String

        lo_Note = New AF_Notify(Me, Me)
        lo_Note.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_GetWindowSize
        Controller.Notify(lo_Note)
        ' The controller returns the window size in the notification's pObject.
        Me.Size = lo_Note.pObject

        'Set up Cameras Data Grid Control:
        dgCameras.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "CmrID")
        dgCameras.AddColumn(250, "Camera", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "MfrDsc,~ ,CmrTypeDsc,~ , SerialNo")
        ls_Results = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Cameras_List, "")
        dgCameras.LoadXML(ls_Results, "", True)

        'Set up Creators Data Grid Control:
        dgCreators.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "CreatorID")
        dgCreators.AddColumn(171, "Creator", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "Name")
        ls_Results = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Creators_List, "")
        dgCreators.LoadXML(ls_Results, "", True)

        'Set up Film Types Data Grid Control:
        dgFilm.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "FilmID")
        dgFilm.AddColumn(250, "Film", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "MfrDsc,~ ,FilmDsc")
        ls_Results = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Film_List, "")
        dgFilm.LoadXML(ls_Results, "", True)

        'Set up Lenses Data Grid Control:
        dgLens.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "LensID")
        dgLens.AddColumn(250, "Lens", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "MfrDsc,~ ,FocalLength,~mm f,fSMin,~-,fSMax")
        ls_Results = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Lens_List, "")
        dgLens.LoadXML(ls_Results, "", True)

        'Set up Strobes Data Grid Control:
        dgStrobes.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "StrobeID")
        dgStrobes.AddColumn(250, "Strobe", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "MfrDsc,~ ,StrobeTypeDsc,~ ,SerialNo")
        ls_Results = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Strobes_List, "")
        dgStrobes.LoadXML(ls_Results, "", True)

        'Set up the DropDownCombo Fields for Aperture:
        ls_Results = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_fStop_List, "")
        dcfStopsA.LoadFromXML(ls_Results, "fSDsc", False)
        dcfStopsB.LoadFromXML(ls_Results, "fSDsc", False)

        'Set up the DropDownCombo Fields for ShutterSpeed:
        ls_Results = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_SSpeeds_List, "")
        dcSSFrom.LoadFromXML(ls_Results, "SSDsc", False)
        dcSSTo.LoadFromXML(ls_Results, "SSDsc", False)

        'Set up the labels/headers for the Results DataGrid Control:
        dgResults.AddColumn(83.0!, "Image Number", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "ImageNum")
        dgResults.AddColumn(292.0!, "Title", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "Title")
        dgResults.AddColumn(44.0!, "Rating", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "Rating")

        'Set up the labels/headers for the Portfolio DataGrid Control:
        dgPortfolios.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "PFID")
        dgPortfolios.AddColumn(340, "Portfolios", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "PFDsc")
        dgPortfolios.AddColumn(47, "Images", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "NumImages")
        dgPortfolios.AddColumn(0, "", "", HorizontalAlignment.Left, DG_ColEditOptions.DG_CE_None, "Notes")
        ls_Results = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_PFolios_List, "")
        dgPortfolios.LoadXML(ls_Results, "", True)

        dtLocations.LoadData("PC_", "Locations", me_DAL.DBParams)

        'Clear Fields:
        txtDateFrom.Text = ""
        txtDateTo.Text = ""
        txtRating.Text = ""
        lblNumImages.Text = ""
        txtKeywords.Text = ""
        lblOnShow.Text = ""

        btnOK.Visible = False

        txtDateFrom.Text = "1 Jan 2000"

        lblTransferTo.Text = ""


        ' CreateSubKey opens the options key, or creates it when absent. Missing values default to
        ' "no".
        lo_RegKey = Registry.LocalMachine.CreateSubKey("Software\Conquest\PhotoCat\Options")

        me_tpCameraData = tpECriteria
        ls_Sel = CStr(lo_RegKey.GetValue("ShowCameraData", "no"))
        ' The camera data tab is kept for any value other than "no", while the disk catalogue,
        ' custom data and subjects options need exactly "yes".
        If ls_Sel = "no" Then
            tcMain.TabPages.Remove(me_tpCameraData)
        End If

        'ShowDiskCatalogue:
        me_tpDiskCat = tpDiskCat
        ls_Sel = CStr(lo_RegKey.GetValue("ShowDiskCatalogue", "no"))
        If ls_Sel = "yes" Then
            p_DiskCatalogue_Load()
        Else
            tcResults.TabPages.Remove(tpDiskCat)
        End If

        '********************** Custom Data Tab Options ***********************
        'ShowCustomData:
        ls_Sel = CStr(lo_RegKey.GetValue("ShowCustomData", "no"))
        If ls_Sel = "yes" Then
            'Load the Definitions from the Database & Display the 'Custom Data' Pane: 
            ls_Results = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_CustomDataSets_List, "")
            ' The custom data set list is loaded into me_CustomDatasets, and DSType 1 is set on
            ' its root before the fields are built.
            me_CustomDatasets.LoadXml(ls_Results)
            SetXMLAttribute(me_CustomDatasets.ChildNodes(0), "DSType", CStr(1))

            PC_Main.CustomData_LoadFields(me_CustomDatasets, dpCustomData, me_DAL, False)
        End If
        gbCustomData.Visible = (ls_Sel = "yes")

        '********************** Subjects Tab Options ***********************
        'UseImageSubjects:
        me_tpSubjects = tpSubjects
        ls_Sel = CStr(lo_RegKey.GetValue("UseImageSubjects", "no"))
        If ls_Sel = "yes" Then
            dtSubjects.SubTreeName = "Category"
            dtSubjects.NodeName = "Subject"
            dtSubjects.LoadData("PC_", "Subjects", me_DAL.DBParams)
            ' The subject button's tag carries TreeID 2 for the subjects tree.
            btnIncludeSubject.Tag = "<TAG TreeID=""" & 2 & """ />"
        Else
            tcDataTrees.TabPages.Remove(tpSubjects)
        End If

        lo_RegKey.Close()
        lo_RegKey = Nothing

        hpMain.HelpNamespace = System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\Help\PhotoCat.chm"

        'Add The Trees:
        If PC_Main.gb_IsCommercial Then
            'If a MVCD has all the NodeIDs deleted it still exists on the PC_MValueCaptions Table 
            'with TreeID>2 but Deleted=1 so we need to check against PC_DTTREES to extract the 
            'correct Tree Definitions (rather than re-adding the undeleted PC_MValueCaptions):
            Dim li_TreeID As Integer
            ls_Results = DataTree.DataTree.ListTrees("PC_", "I", me_DAL.DBParams)
            Dim lo_XMLDoc As New XmlDocument
            lo_XMLDoc.LoadXml(ls_Results)
            For Each lo_Node As XmlNode In lo_XMLDoc.ChildNodes(0).ChildNodes
                li_TreeID = CInt(GetXMLText(lo_Node, "TreeID", False, "", ""))
                ' Only trees with an ID above 2 are added here, each through p_AddMVCD.
                If li_TreeID > 2 Then
                    p_AddMVCD(lo_Node, False)
                End If
            Next
        End If

        lo_Note = Nothing

    End Sub

    ''' <summary>
    ''' Adds the selected result image to the transfer target portfolio, with Index -1. p_AddImage
    ''' runs only if the write succeeds.
    ''' </summary>
    Private Sub mnuCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopy.Click

        Dim li_ImageNum As String = dgResults.CellText(-2, 0)
        Dim ls_Sql As String
        Dim ls_Results As String

        ls_Sql = "<Data PFID=""" & mi_PFDestID & """ Index=""-1"" >" & _
                    "<ImageNum>" & li_ImageNum & "</ImageNum>" & _
                    "</Data>"

        Try

            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_PFolio_AddImage, ls_Sql, ls_Results)
            p_AddImage(mi_PFDestID, False)

        Catch 'PK Error:

            ' Any exception from the write or from p_AddImage shows the same "Already exists!"
            ' message.
            Dim lo_Note As New AF_Notify(Me, Me)
            lo_Note.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
            lo_Note.Params = "<Data Text=""Already exists!"" Interval=""2"" Beep=""Y"" />"
            Controller.Notify(lo_Note)
            lo_Note = Nothing

        End Try

    End Sub

#End Region

End Class
