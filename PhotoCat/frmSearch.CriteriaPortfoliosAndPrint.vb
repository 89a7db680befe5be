' Builds the search form's filter criteria, loads result thumbnails, saves and selects portfolios,
' and sets up print preview. Each Include handler turns a control's selection into a readable
' description plus an SQL condition and passes both to lbMain.AddExpression. Some conditions carry
' a table name before a "|" (PC_fStops, PC_DTNodes). The form's shared portfolio state is mi_PFID,
' mi_PFRowIdx, mb_PFHasChanged and mb_IsNewSearch; in mi_PFID, -2 marks unsaved search results and
' -3 an unsaved disk catalogue display. p_SetFormState is called after the result list changes, to
' refresh the buttons and report status to Controller.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Windows.Forms

Imports DataCombo
Imports DataGrid.DataGrid
Imports DirSelector.DirSelector
Imports mvDataTree
Imports AppFrame
Imports DataWords

Partial Public Class frmSearch
	Inherits AF_TemplateForm

	''' <summary>
	''' Only raises the flag; p_LoadThumbnails checks it after each block of 20 and then calls
	''' p_DoAbort.
	''' </summary>
	Private Sub btnAbortSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbortSearch.Click
		mb_AbortSearch = True
	End Sub
	
	Private Sub btnDCDisplay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDCDisplay.Click
		' Both result views are emptied before refilling so they stay aligned by index. DoEvents
		' lets the tab switch and the enabled Abort button paint before the tree walk starts.
		tnvResults.Clear()
		dgResults.Clear()

        tcResults.SelectedTab = tpSearch
        btnAbortSearch.Enabled = True
        Application.DoEvents()


		p_DiskCatalogue_DisplayThumbNails(tvwDiskCatalogue.Nodes)

		' Picks the singular or plural wording from the row count, e.g. 1 gives "1 image selected"
		' and 0 gives "0 images selected".
		If dgResults.Rows = 1 Then
			lblNumImages.Text = CStr(dgResults.Rows) & " image selected"
		Else
			lblNumImages.Text = CStr(dgResults.Rows) & " images selected"
		End If
        lblOnShow.Text = "Disk Catalogue Display"
		' -3 makes p_SaveChangedCheck use the Disk Catalogue wording, and, being below -1, routes
		' any save through Save As.
		mi_PFID = -3

		p_SetFormState()
	End Sub
	
	Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
		p_Export()
	End Sub
	
	Private Sub btnIncludeCamera_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIncludeCamera.Click
		Dim s_Expression As String
		
		' With no camera row selected nothing is added; otherwise column 1 gives the shown name
		' and column 0 the id placed in the condition.
		If dgCameras.SelectedIndex = -1 Then Return
		
		s_Expression = "Taken with Camera " & dgCameras.CellText(-2, 1)
		lbMain.AddExpression(s_Expression, "", "CmrID = " & dgCameras.CellText(-2, 0))
	End Sub
	
	Private Sub btnIncludeCD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIncludeCD.Click
		Dim o_Data As System.Xml.XmlDocument
		Dim o_XMLIn As New System.Xml.XmlDocument
		Dim [of] As New frmDataList
		Dim s_CDSID As String
		Dim s_Expression As String
		Dim s_Label As String
		Dim s_SQL As String
		
		' Cancelling the custom-dataset picker disposes it and adds no criterion.
		[of].LoadData(me_CustomDatasets, False)
		If [of].ShowDialog() <> Windows.Forms.DialogResult.OK Then
			[of].Dispose()
			Exit Sub
		End If
		o_XMLIn.LoadXml([of].SelectedData)
		[of].Dispose()
		
		' Only the first element under the picker's root is read, so a single dataset entry is
		' expected.
		s_CDSID = AF_Utils.GetXMLText(o_XMLIn.ChildNodes(0).ChildNodes(0), "CDSID", False)
		s_Label = AF_Utils.GetXMLText(o_XMLIn.ChildNodes(0).ChildNodes(0), "Label", False)
		o_Data = dpCustomData.GetValues("Data", s_CDSID)
		s_Expression = s_Label & " = " & AF_Utils.GetXMLText(o_Data.ChildNodes(0).ChildNodes(0), "Text", False)

		' A correlated EXISTS on PC_Images.ImageNum matches images that carry the chosen custom
		' data value (CDID) at least once.
		s_SQL = "EXISTS (SELECT CID.CDID " & _
				"FROM PC_CustomImageData CID " & _
				"WHERE CID.ImageNum = PC_Images.ImageNum " & _
					"AND CID.CDID = " & AF_Utils.GetXMLText(o_Data.ChildNodes(0).ChildNodes(0), "Value", False) & ")"
		
		lbMain.AddExpression(s_Expression, "", s_SQL)
		o_XMLIn = Nothing
	End Sub
	
	Private Sub btnIncludeCreator_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIncludeCreator.Click
		Dim s_Expression As String
		
		If dgCreators.SelectedIndex = -1 Then Return
		
        s_Expression = "Taken by Photographer " & dgCreators.CellText(-2, 1)
		lbMain.AddExpression(s_Expression, "", "CreatorID = " & dgCreators.CellText(-2, 0))
	End Sub
	
	Private Sub btnIncludeDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIncludeDate.Click
		Dim s_Expression As String
		Dim s_In As String
		Dim s_SQL As String
		
		' Dates are re-formatted as "dd MMM yyyy" and wrapped in # delimiters, e.g. 5 March 2021
		' gives "ImageDate = #05 Mar 2021#". The month abbreviation follows the current culture.
		' In the Equals case an invalid From date adds nothing and shows no message.
		If rbDateEquals.Checked Then
			If IsDate(txtDateFrom.Text) Then
				s_In = CDate(txtDateFrom.Text).ToString("dd MMM yyyy")
				s_Expression = "Date = " & s_In
				s_SQL = "ImageDate = #" & s_In & "#"
				lbMain.AddExpression(s_Expression, "", s_SQL)
			End If
			
		ElseIf rbDateBetween.Checked Then
			' And evaluates both checks. When both dates are invalid, only the From warning
			' appears because that ElseIf is tested first.
			If IsDate(txtDateFrom.Text) And IsDate(txtDateTo.Text) Then
				s_In = CDate(txtDateFrom.Text).ToString("dd MMM yyyy")
				s_Expression = "Date between " & s_In & " and "
				s_SQL = "ImageDate BETWEEN #" & s_In & "# AND #"
				
				s_In = CDate(txtDateTo.Text).ToString("dd MMM yyyy")
				s_Expression &= s_In
				s_SQL &= s_In & "#"
				lbMain.AddExpression(s_Expression, "", s_SQL)
			ElseIf Not IsDate(txtDateFrom.Text) Then
				MessageBox.Show("Please enter a correct 'Date From'!", "Invalid Dates", MessageBoxButtons.OK, MessageBoxIcon.Warning)
				txtDateFrom.Focus()
			ElseIf Not IsDate(txtDateTo.Text) Then
				MessageBox.Show("Please enter a correct 'Date To'!", "Invalid Dates", MessageBoxButtons.OK, MessageBoxIcon.Warning)
				txtDateTo.Focus()
			End If
			
		ElseIf rbDateLater.Checked Then
			If Not IsDate(txtDateFrom.Text) Then
				MessageBox.Show("Please enter a correct 'Date From'!", "Invalid Dates", MessageBoxButtons.OK, MessageBoxIcon.Warning)
				txtDateFrom.Focus()
			Else
				s_In = CDate(txtDateFrom.Text).ToString("dd MMM yyyy")
				s_Expression = "Date on or after " & s_In
				s_SQL = "ImageDate >= #" & s_In & "#"
				lbMain.AddExpression(s_Expression, "", s_SQL)
			End If
			
		ElseIf rbDateEarlier.Checked Then
			If Not IsDate(txtDateTo.Text) Then
				MessageBox.Show("Please enter a correct 'Date to'!", "Invalid Dates", MessageBoxButtons.OK, MessageBoxIcon.Warning)
				txtDateTo.Focus()
			Else
				s_In = CDate(txtDateTo.Text).ToString("dd MMM yyyy")
				s_Expression = "Date on or before " & s_In
				s_SQL = "ImageDate <= #" & s_In & "#"
				lbMain.AddExpression(s_Expression, "", s_SQL)
			End If
		End If
	End Sub
	
	Private Sub btnIncludeFilm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIncludeFilm.Click
		Dim s_Expression As String
		
		If dgFilm.SelectedIndex = -1 Then Return
		
        s_Expression = "Taken on Film " & dgFilm.CellText(-2, 1)
		lbMain.AddExpression(s_Expression, "", "FilmID = " & dgFilm.CellText(-2, 0))
	End Sub
	
	Private Sub btnIncludeFLength_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIncludeFLength.Click
		Dim s_Expression As String
		Dim s_Value01 As String = txtFLengthFrom.Text
		Dim s_Value02 As String = txtFLengthTo.Text
		Dim s_SQL As String
		' Val takes the leading number and gives 0 for non-numeric text, e.g. "50mm" becomes 50.
		' The invariant culture keeps "." as the decimal separator in the SQL, while the
		' description shows the raw text.
		Dim s_SQLValue01 As String = Val(s_Value01).ToString(System.Globalization.CultureInfo.InvariantCulture)
		Dim s_SQLValue02 As String = Val(s_Value02).ToString(System.Globalization.CultureInfo.InvariantCulture)
		
		If rbFLengthE.Checked Then
			s_Expression = "Focal Length equals " & s_Value01
			s_SQL = "FLength = " & s_SQLValue01
			
		ElseIf rbFLengthLE.Checked Then
			s_Expression = "Focal Length is longer than or equal to " & s_Value01
			s_SQL = "(FLength >= " & s_SQLValue01 & ")"
			
		ElseIf rbFLengthSE.Checked Then
			s_Expression = "Focal Length is shorter than or equal to " & s_Value02
			s_SQL = "(FLength <= " & s_SQLValue02 & ")"
		
		ElseIf rbFLengthBetween.Checked Then
			s_Expression = "Focal Length is between " & s_Value01 & " and " & s_Value02
			s_SQL = "(FLength BETWEEN " & s_SQLValue01 & " AND " & s_SQLValue02 & ")"
		End If
		
		lbMain.AddExpression(s_Expression, "", s_SQL)
	End Sub
	
	Private Sub btnIncludefStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIncludefStop.Click
		Dim s_Expression As String
		' Index -1 is passed to ItemText here; the text is placed into the range conditions as
		' typed.
		Dim s_Value01 As String = dcfStopsA.ItemText(-1)
		Dim s_Value02 As String = dcfStopsB.ItemText(-1)
		Dim s_SQL As String
		
		If rbfStopE.Checked Then
			s_Expression = "fStop equals " & s_Value01
			' Equality matches on the stored fSID. The range forms compare the item text against
			' PC_fStops.fSDsc as a number.
			s_SQL = "fSID = " & dcfStopsA.ItemData("fSID", -1)
			
		ElseIf rbfStopNE.Checked Then
			s_Expression = "fStop is narrower than or equal to " & s_Value01
			' A larger f-number is a narrower aperture, hence >=, e.g. choosing 5.6 gives
			' "PC_fStops|(CDbl(PC_fStops.fSDsc) >= 5.6)".
			s_SQL = "PC_fStops|(CDbl(PC_fStops.fSDsc) >= " & s_Value01 & ")"
			
		ElseIf rbfStopWE.Checked Then
			s_Expression = "fStop is wider than or equal to " & s_Value01
			s_SQL = "PC_fStops|(CDbl(PC_fStops.fSDsc) <= " & s_Value01 & ")"
			
		ElseIf rbfStopBetween.Checked Then
			s_Expression = "fStop is between " & s_Value01 & " and " & s_Value02
			s_SQL = "PC_fStops|(CDbl(PC_fStops.fSDsc) BETWEEN " & s_Value01 & " AND " & s_Value02 & ")"
		End If
		
		lbMain.AddExpression(s_Expression, "", s_SQL)
	End Sub
	
	Private Sub btnIncludeLens_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIncludeLens.Click
		Dim s_Expression As String
		
		' As with cameras: column 1 is the lens name shown and column 0 the LensID compared.
		If dgLens.SelectedIndex = -1 Then Return
		
        s_Expression = "Taken with Lens " & dgLens.CellText(-2, 1)
		lbMain.AddExpression(s_Expression, "", "LensID = " & dgLens.CellText(-2, 0))
	End Sub
	
	Private Sub btnIncludeLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIncludeLocation.Click
		Dim s_Description As String
		Dim s_Expression As String
		Dim s_NodePath As String
		Dim s_SQL As String
		
		Dim b_TopOnly As Boolean
		Dim i_Depth As Integer
		Dim i_LcnId As Integer
		Dim i_ParentRef As Integer
		
		' GetSelectedInfo fills all five variables by reference; only the location id and node
		' path are used below.
		dtLocations.GetSelectedInfo(i_ParentRef, i_LcnId, i_Depth, s_NodePath, b_TopOnly)
		
		' "Located at" matches the exact LcnId. The other option asks the tree for SQL covering
		' the whole branch under that node, tagged with PC_DTNodes.
		If rbLocatedA.Checked Then
			s_Expression = "Located at "
			s_SQL = "LcnId = " & i_LcnId
		Else
			s_Expression = "Located at or within "
			s_SQL = "PC_DTNodes|(" & dtLocations.GetBranchSQL(i_LcnId, 0, 0) & ")"
		End If
		s_Expression &= s_NodePath
		lbMain.AddExpression(s_Expression, "", s_SQL)
	End Sub

#Region "Thumbnail Loading"
	''' <summary>
	''' Walks from i_MinIdx to i_MaxIdx in steps of 20, passing each start as the Sequence for one
	''' block. The reported count is capped at the total, e.g. min 1 and max 45 loads at 1, 21 and
	''' 41 and reports 20, 40, then 45. AutoScroll is off during the load and restored at the end,
	''' and the Beep sounds even after an abort.
	''' </summary>
	Private Sub p_LoadThumbnails(ByVal i_MinIdx As Integer, ByVal i_MaxIdx As Integer, ByVal s_SearchSQL As String)
		Dim i As Integer
		Dim i_ImagesLoaded As Integer = 0
		Dim i_ImagesToLoad As Integer
        Dim o_Notify As AF_Notify
		Dim s_NotifyText As String
		Dim s_NotifyWord As String
		
		tnvResults.AutoScroll = False
        o_Notify = New AF_Notify(Me, Me)
        o_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
		btnAbortSearch.Enabled = True
		
		For i = i_MinIdx To i_MaxIdx Step 20
			
            p_LoadThumbnailSet(i, s_SearchSQL)
			i_ImagesLoaded += 20
			i_ImagesToLoad = Math.Min(i_ImagesLoaded, i_MaxIdx - i_MinIdx + 1)
			If i_ImagesToLoad = 1 Then
				s_NotifyWord = "thumbnail"
			Else
				s_NotifyWord = "thumbnails"
			End If
			s_NotifyText = CStr(i_ImagesToLoad) & " " & s_NotifyWord & " loaded."
            o_Notify.Params = "<Data Text=""" & s_NotifyText & """ Interval=""3"" Beep=""N"" />"
            Controller.Notify(o_Notify)
			Application.DoEvents()
			' The abort flag is only seen here, after DoEvents has processed the Abort click, so
			' at most one further block loads after the request.
			If mb_AbortSearch Then
				p_DoAbort()
				Exit For
			End If
		Next i
		
		Beep()
        o_Notify = Nothing
		btnAbortSearch.Enabled = False
		tnvResults.AutoScroll = True
	End Sub

	''' <summary>
	''' Fetches one block through the PC_PI_Thumbnails_Load process; each child of the reply's root
	''' is one image with ImageNum, Thumbnail and RotationAngle.
	''' </summary>
	Private Sub p_LoadThumbnailSet(ByVal i_Sequence As Integer, ByVal s_SearchSQL As String)
		Dim i As Integer
		Dim o_XMLIn As New System.Xml.XmlDocument
        Dim o_Notify As AF_Notify
		Dim s_ImageNum As String
		Dim s_Data As String
		
		s_Data = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_Thumbnails_Load, "<Data Sequence=""" & i_Sequence & """ />")
		o_XMLIn.LoadXml(s_Data)
		
        ' One notification is built before the loop and reused for every skipped image.
        o_Notify = New AF_Notify(Me, Me)
        o_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
		o_Notify.Params = "<Data Text=""Unregistered limit exceeded!"" Interval=""2"" Beep=""N"" />"
		For i = 0 To o_XMLIn.ChildNodes(0).ChildNodes.Count - 1
			s_ImageNum = AF_Utils.GetXMLText(o_XMLIn.ChildNodes(0).ChildNodes(i), "ImageNum", False)
            ' When not registered, any ImageNum above 100 is skipped and the notification raised
            ' instead. And evaluates both sides, so ImageNum must be numeric even when registered.
            If Not PC_Main.gb_IsRegistered And CDbl(s_ImageNum) > 100 Then
                Controller.Notify(o_Notify)
                Application.DoEvents()
            Else
                tnvResults.AddThumbnail(s_ImageNum, _
                                        AF_Utils.GetXMLText(o_XMLIn.ChildNodes(0).ChildNodes(i), "Thumbnail", False), _
                                        CInt(AF_Utils.GetXMLText(o_XMLIn.ChildNodes(0).ChildNodes(i), "RotationAngle", False)))

            End If


        Next i
		
        o_Notify = Nothing
	End Sub
#End Region
	
#Region "Portfolio Save/Saveas/Select"
	''' <summary>
	''' Removes the selected image from the thumbnail view and the grid at the same index, keeping
	''' the two aligned, and marks the portfolio as unsaved.
	''' </summary>
	Private Sub p_RemoveFromList()
		Dim i_SelectedIdx As Integer
		Dim s_PFName As String
		
		s_PFName = dgPortfolios.CellText(mi_PFRowIdx, 1)
		lblOnShow.Text = "Portfolio: " & s_PFName & " (unsaved)"
		
		i_SelectedIdx = dgResults.SelectedIndex
		tnvResults.RemoveThumbnail(i_SelectedIdx)
		dgResults.RemoveItem(i_SelectedIdx)
		
		If dgResults.Rows = 0 Then
			btnPFSaveAs.Enabled = False
		Else
			' After removing the last item the previous one is selected, e.g. with 5 images
			' removing index 4 leaves 4 and selects index 3; otherwise the item that moved into
			' the gap is selected.
			If i_SelectedIdx >= tnvResults.ImageCount Then
				tnvResults.SelectedIndex = i_SelectedIdx - 1
				tnvResults.EnsureVisible(i_SelectedIdx - 1)
			Else
				tnvResults.SelectedIndex = i_SelectedIdx
				tnvResults.EnsureVisible(i_SelectedIdx)
			End If
		End If
		
		If dgResults.Rows = 1 Then
			lblNumImages.Text = CStr(dgResults.Rows) & " image listed"
		Else
			lblNumImages.Text = CStr(dgResults.Rows) & " images listed"
		End If
		
		p_SetFormState()
		mb_PFHasChanged = True
	End Sub
	
	''' <summary>
	''' Sends the grid's XML with Notes, PFID and PFDsc attributes as a save request. Notes come
	''' from column 3 of the row whose PFID matches. The reply in s_Data is not read. The count cell
	''' of row mi_PFRowIdx is then updated and both change flags cleared.
	''' </summary>
	Private Sub p_PFSave(ByVal i_PFID As Integer, ByVal s_PFName As String)
		Dim o_PFData As Xml.XmlDocument
		Dim s_Data As String
		
		o_PFData = dgResults.GetXML()
		AF_Utils.SetXMLAttribute(o_PFData.ChildNodes(0), "Notes", dgPortfolios.CellText(dgPortfolios.FindItem("PFID", CStr(i_PFID), False), 3))
		AF_Utils.SetXMLAttribute(o_PFData.ChildNodes(0), "PFID", CStr(i_PFID))
		AF_Utils.SetXMLAttribute(o_PFData.ChildNodes(0), "PFDsc", s_PFName)
		me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_PFolio_Save, o_PFData.OuterXml, s_Data)
		dgPortfolios.CellText(mi_PFRowIdx, 2) = CStr(dgResults.Rows)
		mb_IsNewSearch = False
		mb_PFHasChanged = False
		
		o_PFData = Nothing
	End Sub
	
	
	''' <summary>
	''' b_CopyResults saves the current results; otherwise an empty &lt;Data/&gt; is sent.
	''' b_IsRename pre-fills the dialog, keeps the selected PFID and adds Rename="Y". A new
	''' portfolio is requested with PFID -1. An empty name closes the dialog without saving. The
	''' GoTo ensures the dialog is disposed on every path.
	''' </summary>
	Private Sub p_PFSaveAS(ByVal b_CopyResults As Boolean, ByVal b_IsRename As Boolean)
		Dim f As New frmPortfolioMaint
		Dim s_Message As String
		Dim s_NewPFDsc As String
		Dim s_NewPFNotes As String
		Dim v_PFRow
		Dim o_PFData As Xml.XmlDocument
		Dim i_PFCount As Integer
		Dim s_NewPFID As String
		Dim s_Data As String
        Dim o_Notify As AF_Notify
		
		If b_IsRename Then
			f.PortfolioName = dgPortfolios.CellText(-2, 1)
			f.Notes = dgPortfolios.CellText(-2, 3)
		End If
		
		f.ShowDialog(Me)
		If f.DialogResult = DialogResult.Cancel Then
			GoTo ExitProc
		End If
		s_NewPFDsc = f.PortfolioName
		s_NewPFNotes = f.Notes
		
		If s_NewPFDsc.Length > 0 Then
			v_PFRow = dgPortfolios.FindItem("PFDsc", s_NewPFDsc)
			' A non-negative row means the name is taken. Renaming to the selected portfolio's own
			' name is still allowed because that row is the current selection.
			If (v_PFRow >= 0) And Not (b_IsRename And (v_PFRow = dgPortfolios.SelectedIndex)) Then
                s_Message = """" & s_NewPFDsc & """ already exists." & vbCr & vbCr & "Save cancelled!"
                MessageBox.Show(s_Message, "Save Portfolio", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			Else
				i_PFCount = 0
				
				If b_CopyResults Then
					o_PFData = dgResults.GetXML()
					i_PFCount = dgResults.Rows
				Else
					o_PFData = New Xml.XmlDocument
					o_PFData.LoadXml("<Data/>")
					
					' A new empty portfolio clears the results on show; a rename leaves them in
					' place.
					If Not b_IsRename Then
						dgResults.Clear()
						tnvResults.Clear()
						lblNumImages.Text = "0 images in Portfolio"
					End If
				End If
				If b_IsRename Then
					AF_Utils.SetXMLAttribute(o_PFData.ChildNodes(0), "PFID", dgPortfolios.CellText(-2, 0))
				Else
					AF_Utils.SetXMLAttribute(o_PFData.ChildNodes(0), "PFID", "-1")
				End If
                AF_Utils.SetXMLAttribute(o_PFData.ChildNodes(0), "PFDsc", s_NewPFDsc)
                AF_Utils.SetXMLAttribute(o_PFData.ChildNodes(0), "Notes", s_NewPFNotes)
				If b_IsRename Then
					AF_Utils.SetXMLAttribute(o_PFData.ChildNodes(0), "Rename", "Y")
				End If
				
				me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_PFolio_Save, o_PFData.OuterXml, s_Data)
				' The save reply replaces the sent document. Its PFID is the new id, and "-1"
				' means the server refused, e.g. because the name exists.
				o_PFData.LoadXml(s_Data)
				s_NewPFID = AF_Utils.GetXMLText(o_PFData.ChildNodes(0), "PFID", True)
				
				If s_NewPFID = "-1" Then
					s_Message = "There was a problem saving the new portfolio," & _
						vbCr & vbCr & """" & s_NewPFDsc & """ may already exist!"
                    MessageBox.Show(s_Message, "Save Portfolio", _
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
				Else
					If b_IsRename Then
						dgPortfolios.CellText(-2, 1) = s_NewPFDsc
						dgPortfolios.CellText(-2, 3) = s_NewPFNotes
						txtNotes.Text = s_NewPFNotes
					Else
						txtNotes.Text = s_NewPFNotes
						' The new row is appended from the reply and selected. Its count cell gets
						' i_PFCount, which is 0 when results were not copied.
						dgPortfolios.AddItem(s_Data, DG_ItemStructure.DG_IS_XML_Attributes, DG_ItemStatus.DG_IS_NoChange, True)
						dgPortfolios.SelectedIndex = dgPortfolios.Rows - 1
						dgPortfolios.CellText(-2, 2) = CStr(i_PFCount)
						
						mi_PFID = CInt(s_NewPFID)
						mi_PFRowIdx = dgPortfolios.Rows - 1
                        Me.lblOnShow.Text() = "Portfolio: " & s_NewPFDsc
                        Me.btnPFSave.Text() = "Save"
                        mb_IsNewSearch = False
                        ' Clearing mb_PFHasChanged only on this path lets p_SaveChangedCheck
                        ' detect a cancelled, duplicate or failed Save As.
                        mb_PFHasChanged = False
                    End If

                    ' Every successful save or rename notifies Controller that the portfolio list
                    ' changed, passing the name.
                    o_Notify = New AF_Notify(Me, Me)
                    o_Notify.Message = PC_Main.PC_NotifyMessages.PC_NM_PortFolio_ListChange
                    o_Notify.Params = s_NewPFDsc
                    Controller.Notify(o_Notify)
                    o_Notify = Nothing

                End If
            End If
		End If
		
ExitProc:
		f.Dispose()
		f = Nothing
	End Sub

	Private Sub p_PFSelect(ByVal i_RowIdx As Integer)
		Dim i_SelectedPFID As Integer
		
		i_SelectedPFID = CInt(dgPortfolios.CellText(i_RowIdx, 0))
		
		' Shows "Save" when the chosen row is the portfolio on show and "Overwrite" otherwise.
		If i_SelectedPFID = mi_PFID Then
			btnPFSave.Text = "Save"
		Else
			btnPFSave.Text = "Overwrite"
		End If
		
		' Save is enabled here only for unsaved search results or a disk catalogue display;
		' otherwise its state is left unchanged.
		If mi_PFID < -1 Then btnPFSave.Enabled = True
		btnPFShow.Enabled = True
		btnPFDelete.Enabled = True
	End Sub
#End Region
	
#Region "Print"
	Private Sub p_Print()
		Dim i_PageHeight As Integer
		Dim i_PageWidth As Integer
		
		' A fresh PrintDocument is built on each call. Page settings are created once with margins
		' of 39 hundredths of an inch (CInt rounds 39.37, i.e. 1 cm), then copied over so later
		' changes carry across.
		me_PrinterDoc = New PrintDocument
		ppdPreview.Document = me_PrinterDoc
		If me_PageSettings Is Nothing Then
			me_PageSettings = New PageSettings
			me_PageSettings.Margins = New Margins(CInt(39.37007874015748#), CInt(39.37007874015748#), CInt(39.37007874015748#), CInt(39.37007874015748#))
			
		End If
		me_PrinterDoc.DefaultPageSettings.Margins = me_PageSettings.Margins
		me_PrinterDoc.DefaultPageSettings.Landscape = me_PageSettings.Landscape
		me_PrinterDoc.DefaultPageSettings.PaperSize = me_PageSettings.PaperSize
		me_PrinterDoc.DefaultPageSettings.PaperSource = me_PageSettings.PaperSource
		
		' Printable area in hundredths of an inch is the page bounds minus the margins.
		i_PageWidth = me_PrinterDoc.DefaultPageSettings.Bounds.Width - me_PrinterDoc.DefaultPageSettings.Margins.Left - me_PrinterDoc.DefaultPageSettings.Margins.Right
		i_PageHeight = me_PrinterDoc.DefaultPageSettings.Bounds.Height - me_PrinterDoc.DefaultPageSettings.Margins.Top - me_PrinterDoc.DefaultPageSettings.Margins.Bottom
		
		' Fits thumbnails with at least a 20-unit gap, e.g. width 750 and ThumbnailSize 100 gives
		' (770)\120 = 6 per row. The leftover (750-600)\5 = 30 is spread between columns, so outer
		' thumbnails sit on the margins.
		mi_ImagesPerRow = (i_PageWidth + 20) \ (tnvResults.ThumbnailSize + 20)
		mi_ImagesPerCol = (i_PageHeight + 20) \ (tnvResults.ThumbnailSize + 20)
		
		' A single row or column gets zero padding, avoiding a division by zero.
		If mi_ImagesPerCol > 1 Then
			mi_RowPadding = (i_PageHeight - (mi_ImagesPerCol * tnvResults.ThumbnailSize)) \ (mi_ImagesPerCol - 1)
		Else
			mi_RowPadding = 0
		End If
		If mi_ImagesPerRow > 1 Then
			mi_ColPadding = (i_PageWidth - (mi_ImagesPerRow * tnvResults.ThumbnailSize)) \ (mi_ImagesPerRow - 1)
		Else
			mi_ColPadding = 0
		End If
		' The image total and printed counter are reset so each preview starts from the first
		' thumbnail.
		mi_NumTNVImages = tnvResults.ImageCount
		mi_ImagesPrinted = 0
		
		ppdPreview.StartPosition = FormStartPosition.CenterParent
        ppdPreview.Location = New Point(Me.Left + 10, Me.Top + 10)
        ppdPreview.Size = New Size(500, 600)
		ppdPreview.ShowDialog(Me)
	End Sub
#End Region

    Private Function p_SaveChangedCheck() As DialogResult
        Dim d_Result As DialogResult = DialogResult.Yes
        Dim s_Message As String
        Dim s_Caption As String
        Dim s_PFName As String

        ' Returns Yes when nothing changed. Otherwise the prompt wording follows mi_PFID; s_PFName
        ' is set only in the portfolio branch, which is also the only branch that reaches
        ' p_PFSave.
        If mb_PFHasChanged Then
            If mi_PFID = -3 Then
                s_Message = "The Disk Catalogue Display has not been saved." & vbCr & vbCr & "Do you wish to save it now?"
                s_Caption = "Disk Catalogue Display"
            ElseIf mi_PFID = -2 Then
                s_Message = "The Search Results have not been saved." & vbCr & vbCr & "Do you wish to save them now?"
                s_Caption = "Search Results"
            Else
                s_PFName = dgPortfolios.CellText(mi_PFRowIdx, 1)
                s_Message = "Portfolio """ & s_PFName & """ has changed." & vbCr & vbCr & "Do you wish to save it?"
                s_Caption = "Changed Portfolio"
            End If

            d_Result = MessageBox.Show(s_Message, s_Caption, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If d_Result = DialogResult.Yes Then
                ' Unsaved results go through Save As with copying. If the flag is still set
                ' afterwards the save did not happen, so Cancel is returned and the caller can
                ' stop.
                If mi_PFID < -1 Then
                    p_PFSaveAS(True, False)
                    If mb_PFHasChanged Then d_Result = DialogResult.Cancel
                Else
                    p_PFSave(mi_PFID, s_PFName)
                End If
            End If
            ' The flag stays set only on Cancel, so answering No discards the pending change.
            mb_PFHasChanged = (d_Result = DialogResult.Cancel)
        End If

        Return d_Result
    End Function
	
#Region "Show/Hide Move Up/Down Buttons"
	Private Sub p_SetMoveUpDown()
		' Up needs a row above the selection. Down needs a selection that is not the last row,
		' e.g. 3 rows at index 2 enables only Up, and no selection disables both.
		btnMoveUp.Enabled = dgResults.SelectedIndex > 0
		btnMoveDown.Enabled = (dgResults.SelectedIndex > -1) And (dgResults.SelectedIndex <> dgResults.Rows - 1)
	End Sub
#End Region
	
#Region "Set Form State"
	Private Sub p_SetFormState()
		p_SetMoveUpDown()
		
		btnAbortSearch.Enabled = False
		btnPFSaveAs.Enabled = dgResults.Rows > 0
		btnExport.Enabled = dgResults.Rows > 0
		
        ' PPOn is "yes" only when registered and at least one result is listed; Controller
        ' receives it as a status change.
        Dim o_Notify As AF_Notify = New AF_Notify(Me, Me)
        Dim s_YesNo As String
        o_Notify.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_StatusChange
        If PC_Main.gb_IsRegistered And dgResults.Rows > 0 Then
            s_YesNo = "yes"
        Else
            s_YesNo = "no"
        End If
        o_Notify.Params = "<Data PPOn=""" & s_YesNo & """ />"
        Controller.Notify(o_Notify)
        o_Notify = Nothing
	End Sub
#End Region

    ''' <summary>
    ''' Sets Checked on the node and every descendant recursively. It returns how many nodes
    ''' actually changed state, not counting those whose IMG tag keyword is "0". For example,
    ''' checking an unchecked parent tagged "0" with two unchecked children tagged otherwise returns
    ''' 2.
    ''' </summary>
    Private Function p_TreeSetCheck(ByVal e_Node As TreeNode, ByVal b_Check As Boolean) As Integer
        Dim e_Child As TreeNode
        Dim i_Count As Integer = 0
        Dim s_Level As String

        AF_Utils.GetKeywordValue("IMG", e_Node.Tag, s_Level)
        If (e_Node.Checked <> b_Check) And (s_Level <> "0") Then
            i_Count += 1
        End If
        e_Node.Checked = b_Check


        For Each e_Child In e_Node.Nodes
            i_Count += p_TreeSetCheck(e_Child, b_Check)
        Next e_Child

        p_TreeSetCheck = i_Count
    End Function

End Class
