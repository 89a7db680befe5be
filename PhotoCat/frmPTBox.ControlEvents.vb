' Handles the form's control events for its depth-of-field and astronomy tools. The focus-distance
' and f-stop lists are XML documents whose first child holds the entries in ascending order. The
' add handlers insert into that order, and the remove handlers delete the entry whose index the
' DOF browser's context-menu handler stored when the menu opened, so that handler must run before
' a Remove click. After every list edit the code rebuilds the table, recalculates and saves the
' list, in that order. The other handlers filter keystrokes, validate text, set option indices and
' recalculate, print the table, and paint compass letters when a one-shot timer fires.
Option Strict Off
Option Explicit On

Imports AppFrame
Imports AppFrame.valtetiaOpenGL
Imports System.Math
Imports System.Xml
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports RegNum
Imports AstroTBox
Imports mshtml

Partial Public Class frmPTBox
	Inherits AF_TemplateForm


	''' <summary>
	''' Asks for a number and inserts it as an FD element in sorted position. The scan stops at the
	''' first entry larger than the input. For example, with entries 1, 3, 10, entering 5 stops at
	''' li = 2 and goes before 10. If no entry is larger, li ends at Count, Item returns Nothing,
	''' and InsertBefore then appends at the end.
	''' </summary>
	Private Sub mnuRC_FD_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRC_FD_Add.Click
		Dim lfrm_Input As AF_InputBox
		Dim ls_Response As String
		Dim lxml_NewFD As XmlElement
		Dim li As Integer

		lfrm_Input = New AF_InputBox("Enter new Focus Distance value:")
		lfrm_Input.ShowDialog(Me)
		' Cancel does nothing here; the dialog is still closed and disposed below on both paths.
		If lfrm_Input.DialogResult = Windows.Forms.DialogResult.Cancel Then
		Else
			ls_Response = lfrm_Input.InputText
			If IsNumeric(ls_Response) = False Then
				MessageBox.Show("Please enter a numeric value!", "Invalid Focus Distance", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			Else
				lxml_NewFD = me_FocusDistances.CreateElement("FD")
				lxml_NewFD.InnerText = ls_Response
				'insert the new focus distance in ascending order
				For li = 0 To me_FocusDistances.ChildNodes.Item(0).ChildNodes.Count - 1
					' The comparison is strictly less-than, so a value equal to an existing entry
					' goes after it and duplicates are kept. Every existing entry must convert
					' with CSng.
					If CSng(ls_Response) < CSng(me_FocusDistances.ChildNodes.Item(0).ChildNodes.Item(li).InnerText) Then
						Exit For
					End If
				Next
				me_FocusDistances.ChildNodes.Item(0).InsertBefore(lxml_NewFD, me_FocusDistances.ChildNodes.Item(0).ChildNodes.Item(li))
				' The table is rebuilt from the edited list before the calculations run, and the
				' list is saved last.
				p_BuildDOFTable()
				p_DoCalcs()
				p_Remember_FDs()
				lxml_NewFD = Nothing
			End If
		End If
		lfrm_Input.Close()
		lfrm_Input.Dispose()
		lfrm_Input = Nothing
	End Sub

	Private Sub mnuRC_FD_Remove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRC_FD_Remove.Click
		' mi_FDIdx was set when the context menu opened over a txtFD cell, so it must still point
		' at the entry shown in the menu caption.
		me_FocusDistances.ChildNodes.Item(0).RemoveChild(me_FocusDistances.ChildNodes.Item(0).ChildNodes.Item(mi_FDIdx))
		p_BuildDOFTable()
		p_DoCalcs()
		p_Remember_FDs()
	End Sub

	''' <summary>
	''' Works like the focus-distance add, but on me_fStops. For example, with entries 2.8, 5.6 and
	''' 11, entering 4 stops at 5.6 and is inserted before it.
	''' </summary>
	Private Sub mnuRC_fS_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRC_fS_Add.Click
		Dim lfrm_Input As AF_InputBox
		Dim ls_Response As String
		Dim lxml_New_fS As XmlElement
		Dim li As Integer

		lfrm_Input = New AF_InputBox("Enter new f-Stop value:")
		lfrm_Input.ShowDialog(Me)
		If lfrm_Input.DialogResult = Windows.Forms.DialogResult.Cancel Then
		Else
			ls_Response = lfrm_Input.InputText
			If IsNumeric(ls_Response) = False Then
				MessageBox.Show("Please enter a numeric value!", "Invalid f-Stop", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			Else
				lxml_New_fS = me_fStops.CreateElement("fS")
				lxml_New_fS.InnerText = ls_Response
				'insert the new f-stop in ascending order
				For li = 0 To me_fStops.ChildNodes.Item(0).ChildNodes.Count - 1
					If CSng(ls_Response) < CSng(me_fStops.ChildNodes.Item(0).ChildNodes.Item(li).InnerText) Then
						Exit For
					End If
				Next

				me_fStops.ChildNodes.Item(0).InsertBefore(lxml_New_fS, me_fStops.ChildNodes.Item(0).ChildNodes.Item(li))
				p_BuildDOFTable()
				p_DoCalcs()
				p_Remember_fStops()
				lxml_New_fS = Nothing
			End If
		End If
		lfrm_Input.Close()
		lfrm_Input.Dispose()
		lfrm_Input = Nothing
	End Sub

	Private Sub mnuRC_fS_Remove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRC_fS_Remove.Click
		' Uses the index that the DOF context-menu handler stored in mi_fSIdx, then redoes the
		' same rebuild, recalculate and save sequence.
		me_fStops.ChildNodes.Item(0).RemoveChild(me_fStops.ChildNodes.Item(0).ChildNodes.Item(mi_fSIdx))
		p_BuildDOFTable()
		p_DoCalcs()
		p_Remember_fStops()
	End Sub

	Private Sub pbAstro_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbAstro.Paint

		' While mi_ZEye is -1, no letters are drawn.
		If mi_ZEye = -1 Then Exit Sub

		Dim g As Graphics
		Dim lq_Font As Font
		Dim lv_Dir As Vector
		Dim lv_orig As Vector

		Dim ldbl_RotYup As Double
		Dim ldbl_RotY As Double
		Dim li_X As Integer
		Dim li_Y As Integer

		g = e.Graphics

		lq_Font = New Font("Tahoma", 8, FontStyle.Bold)

		ldbl_RotYup = mi_Up * -1

		'draw in N, S, E, W
		lv_orig = New Vector
		' N and S are drawn only when the horizontal option is off; E and W are always drawn.
		If rbDTHorizontal.Checked = False Then
			'Draw in N
			lv_orig.X = 0 : lv_orig.Y = 0 : lv_orig.Z = -4
			ldbl_RotY = mi_Clockwise * -1
			lv_Dir = RotateY(ldbl_RotY, lv_orig)
			ldbl_RotYup = mi_Up * -1
			lv_Dir = RotateX(ldbl_RotYup, lv_Dir)
			' The projection is orthographic from the box centre at 1/10 of the width per unit,
			' with Y negated because screen Y grows downward. For example, with a width of 200 and
			' a rotated vector of (4, 0), the letter is drawn at (180, 100). Both centre
			' coordinates use Width.
			li_X = CInt(pbAstro.Width / 2 + (pbAstro.Width / 10) * lv_Dir.X)
			li_Y = CInt(pbAstro.Width / 2 + (pbAstro.Width / 10) * lv_Dir.Y * -1)
			g.DrawString("N", lq_Font, Brushes.Black, li_X, li_Y)
			'Draw in S
			lv_orig.X = 0 : lv_orig.Y = 0 : lv_orig.Z = 4
			ldbl_RotY = mi_Clockwise * -1
			lv_Dir = RotateY(ldbl_RotY, lv_orig)
			ldbl_RotYup = mi_Up * -1
			lv_Dir = RotateX(ldbl_RotYup, lv_Dir)
			li_X = CInt(pbAstro.Width / 2 + (pbAstro.Width / 10) * lv_Dir.X)
			li_Y = CInt(pbAstro.Width / 2 + (pbAstro.Width / 10) * lv_Dir.Y * -1)
			g.DrawString("S", lq_Font, Brushes.Black, li_X, li_Y)
		End If
		'Draw in E
		lv_orig.X = 4 : lv_orig.Y = 0 : lv_orig.Z = 0
		ldbl_RotY = mi_Clockwise * -1
		lv_Dir = RotateY(ldbl_RotY, lv_orig)
		ldbl_RotYup = mi_Up * -1
		lv_Dir = RotateX(ldbl_RotYup, lv_Dir)
		li_X = CInt(pbAstro.Width / 2 + (pbAstro.Width / 10) * lv_Dir.X)
		li_Y = CInt(pbAstro.Width / 2 + (pbAstro.Width / 10) * lv_Dir.Y * -1)
		g.DrawString("E", lq_Font, Brushes.Black, li_X, li_Y)
		'Draw in W
		lv_orig.X = -4 : lv_orig.Y = 0 : lv_orig.Z = 0
		ldbl_RotY = mi_Clockwise * -1
		lv_Dir = RotateY(ldbl_RotY, lv_orig)
		ldbl_RotYup = mi_Up * -1
		lv_Dir = RotateX(ldbl_RotYup, lv_Dir)
		li_X = CInt(pbAstro.Width / 2 + (pbAstro.Width / 10) * lv_Dir.X)
		li_Y = CInt(pbAstro.Width / 2 + (pbAstro.Width / 10) * lv_Dir.Y * -1)
		g.DrawString("W", lq_Font, Brushes.Black, li_X, li_Y)

		' The font is created on each paint and released here.
		lq_Font.Dispose()
		lq_Font = Nothing

	End Sub

	''' <summary>
	''' Runs before the first PrintPage. It builds fresh DOF and hyperfocal XML from the current
	''' focal length, circle of confusion and both lists, and resets the row index. CInt expects the
	''' focal-length box to hold an integer.
	''' </summary>
	Private Sub me_DOFPrintDoc_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles me_DOFPrintDoc.BeginPrint
		'this routine sets all the print variables prior to printing
		mi_prt_DOFIdx = 0
		me_prt_DOFs = p_DOFCalc(CInt(txtFLength.Text), mn_CofC, me_FocusDistances, me_fStops)
		me_prt_HFDs = p_HFDCalc(CInt(txtFLength.Text), mn_CofC, me_fStops)
		ppdPreview.PrintPreviewControl.Zoom = 1
		Me.me_DOFPrintDoc.DefaultPageSettings.Landscape = True
	End Sub

	''' <summary>
	''' Draws the whole table on one page. The label column is 110 wide, and each f-stop takes 115:
	''' 55 for the near limit and 60 for the far limit. For example, the third f-stop column starts
	''' at 110 + 2 × 115 = 340, with its far limit at 395. The vertical position grows by 20 per row
	''' and by 40 between sections.
	''' </summary>
	Private Sub me_DOFPrintDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles me_DOFPrintDoc.PrintPage
		'this routine prints the DOF table
		Dim lq_Font As Font
		Dim lrec_Rect As RectangleF
		Dim ls_Format As StringFormat
		Dim lpen_Line As Pen
		Dim li_fSIdx As Integer
		Dim li_LineSpacing As Integer = 20
		Dim li_Left As Integer
		Dim ls_Details As String
		Dim ls_FF As String

		lq_Font = New Font("Tahoma", 8)
		lrec_Rect = New RectangleF
		ls_Format = New StringFormat
		lpen_Line = New Pen(Color.Black)

		'print the title
		li_Left = 0 : ls_Format.Alignment = StringAlignment.Near
		lrec_Rect.Location = New PointF(li_Left, li_LineSpacing)
		lrec_Rect.Size = New SizeF(220, 20)
		e.Graphics.DrawString("Depth Of Field Table", lq_Font, Brushes.Black, lrec_Rect, ls_Format)
		li_LineSpacing = li_LineSpacing + 20

		'print the focal length
		li_Left = 0 : ls_Format.Alignment = StringAlignment.Near
		lrec_Rect.Location = New PointF(li_Left, li_LineSpacing)
		lrec_Rect.Size = New SizeF(220, 20)
		e.Graphics.DrawString("Focal Length: " & txtFLength.Text & "mm", lq_Font, Brushes.Black, lrec_Rect, ls_Format)
		li_Left = li_Left + 230
		lrec_Rect.Location = New PointF(li_Left, li_LineSpacing)
		lrec_Rect.Size = New SizeF(220, 20)
		' The index order matches rbFF_Click. An index outside 0 to 6 leaves ls_FF as Nothing, and
		' the line prints with no format.
		Select Case mi_FFIndex
			Case 0
				ls_FF = "35mm"
			Case 1
				ls_FF = "456"
			Case 2
				ls_FF = "6x6"
			Case 3
				ls_FF = "6x7"
			Case 4
				ls_FF = "6x9"
			Case 5
				ls_FF = "4x5"
			Case 6
				ls_FF = "8x10"
		End Select
		e.Graphics.DrawString("Film Format: " & ls_FF, lq_Font, Brushes.Black, lrec_Rect, ls_Format)
		li_LineSpacing = li_LineSpacing + 40

		'print the fStops
		li_Left = 0
		lrec_Rect.Location = New PointF(li_Left, li_LineSpacing)
		lrec_Rect.Size = New SizeF(110, 20)
		ls_Format.Alignment = StringAlignment.Near
		e.Graphics.DrawString("f-Stop", lq_Font, Brushes.Black, lrec_Rect, ls_Format)
		li_Left = 110 : ls_Format.Alignment = StringAlignment.Far
		' The f-stop header comes from the children of DOF row mi_prt_DOFIdx, which is still 0
		' from BeginPrint. This assumes at least one focus-distance row and the same f-stops in
		' every row.
		For li_fSIdx = 0 To me_prt_DOFs.ChildNodes.Item(0).ChildNodes.Item(mi_prt_DOFIdx).ChildNodes.Count - 1
			lrec_Rect.Location = New PointF(li_Left, li_LineSpacing)
			lrec_Rect.Size = New SizeF(115, 20)
			e.Graphics.DrawString(AF_Utils.GetXMLText(me_prt_DOFs.ChildNodes.Item(0).ChildNodes.Item(mi_prt_DOFIdx).ChildNodes.Item(li_fSIdx), "fS", True, "", ""), lq_Font, Brushes.Black, lrec_Rect, ls_Format)
			li_Left = li_Left + 115
		Next
		li_LineSpacing = li_LineSpacing + 40

		'print the hyperfocal distances
		li_Left = 0 : ls_Format.Alignment = StringAlignment.Near
		lrec_Rect.Size = New SizeF(110, 20)
		lrec_Rect.Location = New PointF(li_Left, li_LineSpacing)
		e.Graphics.DrawString("Hyperfocal Distance", lq_Font, Brushes.Black, lrec_Rect, ls_Format)
		li_Left = 110 : ls_Format.Alignment = StringAlignment.Far
		For li_fSIdx = 0 To me_prt_HFDs.ChildNodes.Item(0).ChildNodes.Count - 1
			lrec_Rect.Location = New PointF(li_Left, li_LineSpacing)
			lrec_Rect.Size = New SizeF(115, 20)
			e.Graphics.DrawString(me_prt_HFDs.ChildNodes.Item(0).ChildNodes.Item(li_fSIdx).InnerText, lq_Font, Brushes.Black, lrec_Rect, ls_Format)
			li_Left = li_Left + 115
		Next
		li_LineSpacing = li_LineSpacing + 40

		'print the near and far limit headers
		li_Left = 0 : ls_Format.Alignment = StringAlignment.Near
		lrec_Rect.Size = New SizeF(110, 20)
		lrec_Rect.Location = New PointF(li_Left, li_LineSpacing)
		e.Graphics.DrawString("Focus Distance", lq_Font, Brushes.Black, lrec_Rect, ls_Format)
		li_LineSpacing = li_LineSpacing + 20
		li_Left = 0 : ls_Format.Alignment = StringAlignment.Near
		lrec_Rect.Size = New SizeF(110, 20)
		lrec_Rect.Location = New PointF(li_Left, li_LineSpacing)
		e.Graphics.DrawString(" (metres)", lq_Font, Brushes.Black, lrec_Rect, ls_Format)
		li_Left = 110 : ls_Format.Alignment = StringAlignment.Near
		For li_fSIdx = 0 To me_prt_DOFs.ChildNodes.Item(0).ChildNodes.Item(mi_prt_DOFIdx).ChildNodes.Count - 1
			lrec_Rect.Size = New SizeF(55, 20)
			lrec_Rect.Location = New PointF(li_Left, li_LineSpacing)
			e.Graphics.DrawString("near limit", lq_Font, Brushes.Black, lrec_Rect, ls_Format)
			li_Left = li_Left + 55
			lrec_Rect.Location = New PointF(li_Left, li_LineSpacing)
			e.Graphics.DrawString("far limit", lq_Font, Brushes.Black, lrec_Rect, ls_Format)
			li_Left = li_Left + 60
		Next

		'print the near and far limits
		For mi_prt_DOFIdx = 0 To me_prt_DOFs.ChildNodes.Item(0).ChildNodes.Count - 1
			'print the focus distance
			li_LineSpacing = li_LineSpacing + 20
			li_Left = 0 : ls_Format.Alignment = StringAlignment.Near
			lrec_Rect.Size = New SizeF(110, 20)
			lrec_Rect.Location = New PointF(li_Left, li_LineSpacing)
			ls_Details = AF_Utils.GetXMLText(me_prt_DOFs.ChildNodes.Item(0).ChildNodes.Item(mi_prt_DOFIdx), "Distance", True, "", "")
			' Numeric distances are divided by 1000 to fit the metres heading; for example, 2500
			' prints as 2.5. Non-numeric text prints unchanged.
			If IsNumeric(ls_Details) = True Then
				ls_Details = CStr(CDbl(ls_Details) / 1000)
			End If
			e.Graphics.DrawString(ls_Details, lq_Font, Brushes.Black, lrec_Rect, ls_Format)
			li_Left = 110 : ls_Format.Alignment = StringAlignment.Near
			For li_fSIdx = 0 To me_prt_DOFs.ChildNodes.Item(0).ChildNodes.Item(mi_prt_DOFIdx).ChildNodes.Count - 1
				lrec_Rect.Size = New SizeF(55, 20)
				lrec_Rect.Location = New PointF(li_Left, li_LineSpacing)
				e.Graphics.DrawString(AF_Utils.GetXMLText(me_prt_DOFs.ChildNodes.Item(0).ChildNodes.Item(mi_prt_DOFIdx).ChildNodes.Item(li_fSIdx), "NL", True, "", ""), lq_Font, Brushes.Black, lrec_Rect, ls_Format)
				li_Left = li_Left + 55
				lrec_Rect.Location = New PointF(li_Left, li_LineSpacing)
				e.Graphics.DrawString(AF_Utils.GetXMLText(me_prt_DOFs.ChildNodes.Item(0).ChildNodes.Item(mi_prt_DOFIdx).ChildNodes.Item(li_fSIdx), "FL", True, "", ""), lq_Font, Brushes.Black, lrec_Rect, ls_Format)
				li_Left = li_Left + 60
			Next
		Next
		' No further page is requested, so rows below the page edge are not carried onto another
		' page.
		e.HasMorePages = False

		lq_Font.Dispose()
		lq_Font = Nothing

	End Sub

	Private Sub rbCofC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCofCShortSide.Click, rbCofCDiagonal.Click, rbCofCCustom.Click
		' sender.name is late-bound, which Option Strict Off allows. The index is stored before
		' p_DoCalcs runs so that the calculation sees the new choice.
		Select Case sender.name
			Case "rbCofCShortSide" : mi_CofCIndex = 0
			Case "rbCofCDiagonal" : mi_CofCIndex = 1
			Case "rbCofCCustom" : mi_CofCIndex = 2
		End Select

		p_DoCalcs()

	End Sub

	Private Sub rbFF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbFF35mm.Click, rbFF456.Click, rbFF6x6.Click, rbFF6x7.Click, rbFF6x9.Click, rbFF4x5.Click, rbFF8x10.Click
		' These indices are the ones the print routine maps back to format labels.
		Select Case sender.name
			Case "rbFF35mm" : mi_FFIndex = 0
			Case "rbFF456" : mi_FFIndex = 1
			Case "rbFF6x6" : mi_FFIndex = 2
			Case "rbFF6x7" : mi_FFIndex = 3
			Case "rbFF6x9" : mi_FFIndex = 4
			Case "rbFF4x5" : mi_FFIndex = 5
			Case "rbFF8x10" : mi_FFIndex = 6
		End Select

		p_DoCalcs()

	End Sub

	Private Sub rbfS_Plus_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbfS_Plus.CheckedChanged
		' Checking the button makes txtStops editable and locks txtfS_2. The locked box is shown
		' in bold, and the two labels swap visibility to match. Each change builds a new Font from
		' the current one.
		txtfS_2.Enabled = Not sender.checked
		txtStops.Enabled = sender.checked
		If txtfS_2.Enabled Then
			txtfS_2.Font = New System.Drawing.Font(txtfS_2.Font, FontStyle.Regular)
		Else
			txtfS_2.Font = New System.Drawing.Font(txtfS_2.Font, FontStyle.Bold)
		End If
		If txtStops.Enabled Then
			txtStops.Font = New System.Drawing.Font(txtStops.Font, FontStyle.Regular)
		Else
			txtStops.Font = New System.Drawing.Font(txtStops.Font, FontStyle.Bold)
		End If
		lbl_fS_Is.Visible = Not txtfS_2.Enabled
		lbl_fS_From.Visible = txtfS_2.Enabled
	End Sub

	Private Sub rbTask_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbRiseSet.CheckedChanged, rbLunaPhases.CheckedChanged, rbIsWithin.CheckedChanged, rbDTPlot.CheckedChanged, rbRSWithin.CheckedChanged

		' CheckedChanged fires for the button being cleared as well as the one being set, so this
		' can run twice per switch.
		p_EnableDisableControls()

	End Sub

	Private Sub rbDTOffset_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbDTVertical.CheckedChanged, rbDTHorizontal.CheckedChanged, rbDTOffset.CheckedChanged
		'set default offset angles; offset angle is disabled for vert & horiz options.
		Select Case sender.name
			Case "rbDTVertical"
				txtOffset.Enabled = False
				txtOffset.Text = 90
			Case "rbDTHorizontal"
				txtOffset.Enabled = False
				txtOffset.Text = 0
			Case "rbDTOffset"
				txtOffset.Enabled = True
				txtOffset.Text = 30
		End Select
	End Sub

	Private Sub txtCofCCustom_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCofCCustom.KeyPress
		' Allows '.', control characters below space such as backspace, and characters above '~'.
		' Any other printable ASCII that is not a digit is swallowed; for example, 'a' is blocked
		' and '7' passes.
		If e.KeyChar <> "." Then
			If e.KeyChar >= " " Then
				If e.KeyChar <= "~" Then
					If IsNumeric(e.KeyChar) = False Then e.Handled = True
				End If
			End If
		End If
	End Sub

	Private Sub txtFLength_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFLength.KeyPress

		' Unlike the other filters this one does not allow '.', so the focal length stays whole
		' digits, as the CInt conversions expect.
		If e.KeyChar >= " " Then
			If e.KeyChar <= "~" Then
				If IsNumeric(e.KeyChar) = False Then e.Handled = True
			End If
		End If

	End Sub

	Private Sub txtFLength_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFLength.Validated, txtCofCCustom.Validated
		' Recalculates only once focus leaves the focal-length or custom circle-of-confusion box,
		' not on every keystroke.
		p_DoCalcs()
	End Sub

	Private Sub txtfS_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtfS_1.KeyPress, txtfS_2.KeyPress, txtStops.KeyPress

		' Allows digits and '.' for decimal f-numbers and stop counts.
		If e.KeyChar <> "." Then
			If e.KeyChar >= " " Then
				If e.KeyChar <= "~" Then
					If IsNumeric(e.KeyChar) = False Then e.Handled = True
				End If
			End If
		End If

	End Sub

	Private Sub txtfS_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtfS_1.TextChanged, txtfS_2.TextChanged, txtStops.TextChanged
		' Fires on every text change, including text set in code, so p_fSDiff must tolerate
		' partial or empty input.
		p_fSDiff()
	End Sub

	Private Sub txtDate_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtDateTo.Validating, txtDateFrom.Validating

		' An empty box also cancels validation, but silently; only non-empty text that IsDate
		' rejects raises the notice. Either way, focus stays in the box until it holds a date.
		If sender.Text.Length > 0 Then
			If IsDate(sender.text) = False Then
				Dim WithEv_Message As AF_Notify
				WithEv_Message = New AF_Notify(Me, Me)
				WithEv_Message.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_Message
				' The attributes pass the notice text, a display interval of 2 and a beep flag to
				' the notifier through Controller.Notify.
				WithEv_Message.Params = "<Data Text=""" & "Invalid date" & """ Interval=""2"" Beep=""Y"" />"
				Controller.Notify(WithEv_Message)
				WithEv_Message = Nothing
				e.Cancel = True
			End If
		Else
			e.Cancel = True
		End If

	End Sub

	Private Sub txtGMTDeviation_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtGMTDeviation.KeyPress, txtBearing.KeyPress, txtOffset.KeyPress

		' Also allows '-' for negative values. The filter does not limit how many minus signs or
		' points are typed, so input such as "--5" is left to the Validating handler.
		If e.KeyChar <> "-" Then
			If e.KeyChar <> "." Then
				If e.KeyChar >= " " Then
					If e.KeyChar <= "~" Then
						If IsNumeric(e.KeyChar) = False Then e.Handled = True
					End If
				End If
			End If
		End If

	End Sub

	Private Sub txtGMTDeviation_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtGMTDeviation.Validating, txtBearing.Validating, txtOffset.Validating
		' Any text IsNumeric rejects, empty text included, keeps focus in the box.
		If IsNumeric(sender.text) = False Then
			e.Cancel = True
		End If

	End Sub


	Private Sub tmrAstro_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrAstro.Tick
		' The timer is disabled first so that each start gives one repaint; Invalidate queues the
		' pbAstro Paint handler.
		tmrAstro.Enabled = False

		pbAstro.Invalidate()

	End Sub

	Private Function wb_Document_onContextMenu_None(ByVal pEvtObj As IHTMLEventObj) As Boolean _
		Handles me_AstroDoc.HTMLDocumentEvents2_Event_oncontextmenu, me_LPDoc.HTMLDocumentEvents2_Event_oncontextmenu, _
		me_DTDoc.HTMLDocumentEvents2_Event_oncontextmenu, me_RSDoc.HTMLDocumentEvents2_Event_oncontextmenu, _
		me_RSWithinDoc.HTMLDocumentEvents2_Event_oncontextmenu
		'turn off the right click menu
		wb_Document_onContextMenu_None = False
		pEvtObj.cancelBubble = True

	End Function

	Private Function wbPhotoTBox_Document_onContextMenu(ByVal pEvtObj As mshtml.IHTMLEventObj) As Boolean _
		Handles me_DOFDoc.HTMLDocumentEvents2_Event_oncontextmenu
		Dim ls_ID As String
		Dim ls_fS As String
		Dim ls_FD As String

		' An element id such as "txtfS3" yields index 3 from the characters after the five-letter
		' prefix. The length check ensures a suffix exists, and CInt expects it to be an integer
		' index into the matching list.
		ls_ID = pEvtObj.srcElement.id
		If Not ls_ID Is Nothing Then

			If ls_ID.Length > 5 AndAlso ls_ID.Substring(0, 5) = "txtfS" Then
				mi_fSIdx = CInt(ls_ID.Substring(5, ls_ID.Length - 5))
				' The index is kept in a field because the Remove click handler runs later and
				' reads it from there.
				ls_fS = me_fStops.ChildNodes.Item(0).ChildNodes.Item(mi_fSIdx).InnerText
				mnuRC_fS_Remove.Text = "Remove f/" & ls_fS
				' Browser event coordinates are converted to form coordinates by adding the tab
				' control and browser offsets, plus 10 pixels vertically.
				mnuRC_fS.Show(Me, New Point(tcMain.Left + wbPhotoTBox.Left + pEvtObj.x, 10 + tcMain.Top + wbPhotoTBox.Top + pEvtObj.y))
			ElseIf ls_ID.Length > 5 AndAlso ls_ID.Substring(0, 5) = "txtFD" Then
				mi_FDIdx = CInt(ls_ID.Substring(5, ls_ID.Length - 5))
				ls_FD = me_FocusDistances.ChildNodes.Item(0).ChildNodes.Item(mi_FDIdx).InnerText
				mnuRC_FD_Remove.Text = "Remove " & ls_FD & " metres"
				mnuRC_FD.Show(Me, New Point(tcMain.Left + wbPhotoTBox.Left + pEvtObj.x, 10 + tcMain.Top + wbPhotoTBox.Top + pEvtObj.y))
			End If
		End If
		' Elements that match neither prefix show no menu at all, because the default menu is
		' suppressed on every path.
		wbPhotoTBox_Document_onContextMenu = False
		pEvtObj.cancelBubble = True

	End Function

End Class
