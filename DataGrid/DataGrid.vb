' A Windows Forms grid control that wraps an inner list (lvwMain), keeps each row's raw values in
' a parallel dgItems collection and each column's settings in dgCols, and layers an editing text
' box, per-row drop-down arrow pictures and per-column DataCombo lists over the list. Rows arrive
' as tab-delimited text or XML through AddItem and LoadXML, and leave as an XML document from
' GetXML with a status per row that turns from unchanged to modified when a cell's text changes.
' Columns have two numberings: the data column index used by me_Cols, me_DFCols and CellText, and
' the list's display index, which me_ColDIs maps back to the data index. Clicks flow from the
' list's mouse events into p_DoClick, which opens the editor for manual columns, while arrow
' clicks open the column's drop-down; committing either raises a cancellable event before the
' status is set. Columns must be added before rows, since AddItem builds each row's subitems and
' cells from the columns present at that moment.
Imports System.Xml

''' <summary>
''' The class attribute names the license provider that LicenseManager.Validate consults in the
''' constructor.
''' </summary>
<System.ComponentModel.LicenseProvider(GetType(PeldeRex.ConquestLicenseProvider))> Public Class DataGrid
    Inherits PeldeRex.VALTETIAControl

    Public Sub New()
        MyBase.New()

        ' The registration fields are set on the control before the license check runs.
        With CType(Me, PeldeRex.RegInfo)
            .ApplicationNumber = Convert.ToUInt32(9)
            .CheckDate = Now
        End With
        ' LicenseManager.Validate throws a LicenseException when no valid license is granted, so
        ' construction stops here and InitializeComponent never runs; the granted license is kept
        ' in me_Licence.
        me_Licence = CType(System.ComponentModel.LicenseManager.Validate(GetType(DataGrid), Me), PeldeRex.ConquestLicenseProvider.ConquestLicence)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region " Declarations "

    Private me_Licence As PeldeRex.ConquestLicenseProvider.ConquestLicence
    ''' <summary>
    ''' Smallest size the Resize handler allows; mci_MinHeight is also passed as the metric index to
    ''' GetSystemMetrics in the Load handler.
    ''' </summary>
    Private Const mci_MinWidth As Integer = 120
    Private Const mci_MinHeight As Integer = 21
    ''' <summary>
    ''' Marker text written into the first visible field of the extra entry that LoadDropDown
    ''' appends when new entries are allowed; DD_SelectedIndexChanged recognises that entry by this
    ''' text together with an ID of -2.
    ''' </summary>
    Private Const mcs_NewUpdate As String = "<NEW/UPDATE>"
    Private Const mci_HeaderHeight As Integer = 20
    ''' <summary>
    ''' Data column index, not display index, of the current cell; -1 when no cell is selected, and
    ''' reset to -1 by Clear and RemoveItem.
    ''' </summary>
    Private mi_SelectedCol As Integer = -1
    Private me_XML As New XmlDocument
    ''' <summary>
    ''' me_Cols holds column settings by data column index; me_Items holds one dgItem per list row
    ''' in the same order, whose Cells keep each column's raw, unformatted value.
    ''' </summary>
    Private me_Cols As New dgCols
    Private me_Items As New dgItems
    ''' <summary>
    ''' Number of rows that fit on one page; AddItem uses it to decide whether a new row gets
    ''' drop-down arrows.
    ''' </summary>
    Private mi_VisibleRows As Integer
    ''' <summary>
    ''' Starts at the header constant and drops to 0 when Headers is set False; Resize subtracts it
    ''' when counting visible rows.
    ''' </summary>
    Private mi_HeaderHeight As Integer = mci_HeaderHeight
    ''' <summary>
    ''' Position and buttons of the last mouse press, captured in MouseDown and reported by the
    ''' Click and DoubleClick events raised afterwards.
    ''' </summary>
    Private mi_XPos As Integer
    Private mi_YPos As Integer
    Private mi_MouseButton As System.Windows.Forms.MouseButtons
    ''' <summary>
    ''' Arrow PictureBox controls, one per drop-down column for each row on the first page, created
    ''' by AddItem and disposed by Clear.
    ''' </summary>
    Private me_DDControls As New ArrayList
    ''' <summary>
    ''' Maps a column's DataField to its data column index; CellText uses it when given a field
    ''' name.
    ''' </summary>
    Private me_DFCols As New Hashtable
    ''' <summary>
    ''' Position i holds the data column index of the list column at display index i; only columns
    ''' with a width are added, so hidden columns never appear here.
    ''' </summary>
    Private me_ColDIs As New ArrayList
    ''' <summary>
    ''' Width read from GetSystemMetrics at load, kept free at the list's right edge when placing
    ''' the editor and the arrows.
    ''' </summary>
    Private mi_SBWidth As Integer
    ''' <summary>
    ''' The drop-down currently opened by an arrow click, cleared on the list's MouseUp.
    ''' </summary>
    Private me_DropDown As DataCombo.DataCombo
    Private mi_NumDropDownCols As Integer = 0
    ''' <summary>
    ''' While False, DD_SelectedIndexChanged still writes the picked values into the cells but
    ''' raises no DropDownSelect and leaves the row status alone; it is lowered around each
    ''' programmatic ScrollTo and around LoadFromXML.
    ''' </summary>
    Private mb_AllowDDSIC_Fire As Boolean = True
    Private mb_ShowHeaders As Boolean = True

    ''' <summary>
    ''' Row states; GetXML writes them as their numeric values, 0 to 2 in declaration order. New is
    ''' only ever set from the Status argument of AddItem.
    ''' </summary>
    Public Enum DG_ItemStatus
        DG_IS_NoChange
        DG_IS_IsModified
        DG_IS_New
    End Enum
    ''' <summary>
    ''' Per-column edit modes; this class acts only on DropDown (arrow and DataCombo) and Manual
    ''' (the text box), and the other modes get no editor here.
    ''' </summary>
    Public Enum DG_ColEditOptions
        DG_CE_DropDown
        DG_CE_Manual
        DG_CE_None
        DG_CE_Remote
    End Enum
    ''' <summary>
    ''' Input formats accepted by AddItem; both XML forms parse the text as one element, and the
    ''' choice reaches GetXMLText as a flag that is True only for attributes.
    ''' </summary>
    Public Enum DG_ItemStructure
        DG_IS_TabDelimited
        DG_IS_XML_Attributes
        DG_IS_XML_Nodes
    End Enum

#End Region

#Region " Control Events "

    Private Sub DataGrid_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The result is kept as mi_SBWidth; the minimum-height constant doubles as the metric
        ' index passed here.
        Me.mi_SBWidth = SubClassing.GetSystemMetrics(mci_MinHeight)
    End Sub

    Private Sub DataGrid_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        ' Leaving the control commits any open cell edit; txtEdit_Leave does nothing when the
        ' editor is hidden.
        txtEdit_Leave(Me.txtEdit, Nothing)
    End Sub

    Private Sub DataGrid_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Enforces a minimum size and makes the list fill the control: a 50 by 10 request becomes
        ' 120 by 21. Assigning Me.Size here raises Resize again, and that second pass finds the
        ' size already at the minimum.
        Dim Width As Integer = System.Math.Max(mci_MinWidth, Me.Size.Width)
        Dim Height As Integer = System.Math.Max(mci_MinHeight, Me.Size.Height)
        Me.Size = New System.Drawing.Size(Width, Height)
        Me.lvwMain.Size = New System.Drawing.Size(Width, Height)
        If Me.lvwMain.Items.Count > 0 Then
            Dim r_Rect As Rectangle = Me.lvwMain.GetItemRect(0)
            ' Visible rows are counted from the first row's height with integer division: a 200
            ' pixel list with a 20 pixel header and 17 pixel rows gives 180 \ 17 = 10. With no
            ' rows the previous count is kept.
            Me.mi_VisibleRows = (Me.lvwMain.Height - Me.mi_HeaderHeight) \ (r_Rect.Bottom - r_Rect.Top)
        End If
    End Sub

    Private Sub DD_DropDown(ByVal sender As Object, ByVal e As DataCombo.DataCombo.DropDownEventArgs)
        ' A closing drop-down hides itself; focus returns to the list whether it opened or closed.
        If Not e.DropDown Then
            sender.Visible = False
        End If
        Me.lvwMain.Focus()
    End Sub

    Private Sub DD_SelectedIndexChanged(ByVal sender As DataCombo.DataCombo, ByVal e As System.EventArgs)
        ' The handler works on the selected grid row, so with no selection a pick is ignored.
        If Me.SelectedIndex = -1 Then
            Exit Sub
        End If
        Dim s_Col, s_DDIDField, s_DGIDField As String
        ' The COL, DDIDField and DGIDField keywords were stored in the combo's Tag by
        ' LoadDropDown: the grid column it serves, the ID field in the drop-down data and the
        ' matching ID column in the grid.
        AppFrame.AF_Utils.GetKeywordValue("COL", CStr(sender.Tag), s_Col)
        AppFrame.AF_Utils.GetKeywordValue("DDIDField", CStr(sender.Tag), s_DDIDField)
        AppFrame.AF_Utils.GetKeywordValue("DGIDField", CStr(sender.Tag), s_DGIDField)
        Dim I_ColIdx As Integer
        ' The appended new-entry item is recognised by the marker text and an ID of -2; picking it
        ' raises NewDropDownItem instead of changing any cell.
        If sender.ItemText(-1) = mcs_NewUpdate And sender.ItemData(s_DDIDField, -1) = -2 Then
            Dim dgc_Col As dgCol, e_New As NewDropDownItemEventArgs
            dgc_Col = Me.me_Cols.Item(s_Col)
            e_New = New NewDropDownItemEventArgs(Me.SelectedIndex, Me.mi_SelectedCol, dgc_Col.DataField)
            RaiseEvent NewDropDownItem(Me, e_New)
            ' A cancelled new item puts the drop-down back on the row's own entry.
            If e_New.Cancel Then
                Me.mb_AllowDDSIC_Fire = False
                ' Scrolls back to the entry whose ID equals the row's current ID cell, with the
                ' flag lowered so this programmatic move does not raise DropDownSelect.
                sender.ScrollTo(s_DDIDField, Me.CellText(-2, s_DGIDField))
                Me.mb_AllowDDSIC_Fire = True
            End If
        Else
            ' s_IDOldvalue holds the old display text of the drop-down column and s_OldValue below
            ' receives the old ID value; the display cell is overwritten first with the picked
            ' text.
            Dim s_IDOldvalue As String = Me.CellText(-2, s_Col)
            Dim s_OldValue As String = ""
            ' The CellText setter also marks the row modified when the text differs, even while
            ' the flag is lowered.
            Me.CellText(-2, s_Col) = sender.ItemText(-1)
            Dim s_IDNewvalue As String = ""
            Dim c_Col As dgCol = Nothing
            ' The ID column is found through me_DFCols by DGIDField; when it is displayed its list
            ' text is updated, otherwise the raw value in the row's Cells.
            If Not s_DDIDField Is Nothing Then
                I_ColIdx = CInt(Me.me_DFCols.Item(s_DGIDField))
                s_IDNewvalue = sender.ItemData(s_DDIDField, -1)
                c_Col = Me.me_Cols.Item(CStr(I_ColIdx))
                If c_Col.DisplayIndex >= 0 Then
                    s_OldValue = Me.CellText(-2, I_ColIdx)
                    Me.CellText(-2, I_ColIdx) = s_IDNewvalue
                Else
                    s_OldValue = CStr(Me.me_Items.Item(Me.SelectedIndex).Cells.Item(I_ColIdx).Text)
                    Me.me_Items.Item(Me.SelectedIndex).Cells.Item(I_ColIdx).Text = s_IDNewvalue
                End If
            End If
            If Me.mb_AllowDDSIC_Fire Then
                ' s_Col is converted to the column number for the event; this argument order puts
                ' the old ID in OldIDValue and the old display text in OldValue.
                Dim e_DD As New DropDownEventArgs(Me.SelectedIndex, CInt(s_Col), s_OldValue, s_IDOldvalue, s_IDNewvalue, sender.ItemText(-1))
                RaiseEvent DropDownSelect(Me, e_DD)
                ' A cancel restores both the display cell and the ID cell to the values captured
                ' before the write.
                If e_DD.Cancel Then
                    Me.CellText(-2, s_Col) = s_IDOldvalue
                    If Not c_Col Is Nothing Then
                        If c_Col.DisplayIndex >= 0 Then
                            Me.CellText(-2, I_ColIdx) = s_OldValue
                        Else
                            Me.me_Items.Item(Me.SelectedIndex).Cells.Item(I_ColIdx).Text = s_OldValue
                        End If
                    End If
                Else
                    ' Only an unchanged row becomes modified; a New row keeps its status.
                    If Me.me_Items.Item(Me.SelectedIndex).Status = DG_ItemStatus.DG_IS_NoChange Then
                        Me.me_Items.Item(Me.SelectedIndex).Status = DG_ItemStatus.DG_IS_IsModified
                    End If
                End If
                e_DD = Nothing
            End If
        End If
    End Sub

    Private Sub DDArrow_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim s_Col As String
        Dim s_Row As String
        ' The arrow's ROW tag is an offset from the list's top item, so adding TopItem.Index gives
        ' the real row: slot 2 with row 10 at the top acts on row 12.
        AppFrame.AF_Utils.GetKeywordValue("ROW", CStr(sender.tag), s_Row)
        AppFrame.AF_Utils.GetKeywordValue("COL", CStr(sender.tag), s_Col)
        Dim c_Col As dgCol = CType(Me.me_Cols.Item(s_Col), dgCol)
        Dim r_Rect As New SubClassing.RECT
        ' The drop-down opens only when lvwMain.DDClick returns True for that row and display
        ' column.
        If Me.lvwMain.DDClick(CInt(s_Row) + Me.lvwMain.TopItem.Index, c_Col.DisplayIndex) Then
            If Not c_Col.DropDown Is Nothing Then
                ' Top carries the display index into LVM_GETSUBITEMRECT and the same struct comes
                ' back holding that cell's bounds, whose top-left corner places the drop-down.
                r_Rect.Top = c_Col.DisplayIndex
                r_Rect.Left = 2
                SubClassing.SendMessage(Me.lvwMain.Handle, SubClassing.LVM_GETSUBITEMRECT, CInt(s_Row) + Me.lvwMain.TopItem.Index, r_Rect)
                Me.me_DropDown = c_Col.DropDown
                Dim s_DDIDField, s_DGIDField As String
                AppFrame.AF_Utils.GetKeywordValue("DDIDField", CStr(Me.me_DropDown.Tag), s_DDIDField)
                AppFrame.AF_Utils.GetKeywordValue("DGIDField", CStr(Me.me_DropDown.Tag), s_DGIDField)
                ' The row's current ID is read through the DGIDField name so the list opens on the
                ' matching entry; the flag stays lowered during ScrollTo so opening does not count
                ' as a pick.
                Dim s_ID As String = Me.CellText(CInt(s_Row) + Me.lvwMain.TopItem.Index, s_DGIDField)
                Me.me_DropDown.Location = New System.Drawing.Point(r_Rect.Left, r_Rect.Top)
                Me.mb_AllowDDSIC_Fire = False
                Me.me_DropDown.ScrollTo(s_DDIDField, s_ID)
                Me.mb_AllowDDSIC_Fire = True
                ' Brought to front and shown before DroppedDown is set, so the list opens above
                ' the grid cell.
                Me.me_DropDown.BringToFront()
                Me.me_DropDown.Visible = True
                Me.me_DropDown.Focus()
                Me.me_DropDown.DroppedDown = True
            End If
        End If

    End Sub

    Private Sub lvwMain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwMain.Click
        ' p_DoClick runs before Click is raised, so a handler already finds the editor open for
        ' manual columns.
        Me.p_DoClick()
        RaiseEvent Click(Me, New ClickEventArgs(Me.mi_MouseButton, Me.mi_XPos, Me.mi_YPos))
    End Sub

    Private Sub lvwMain_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwMain.DoubleClick
        Me.p_DoClick()
        RaiseEvent DoubleClick(Me, New ClickEventArgs(Me.mi_MouseButton, Me.mi_XPos, Me.mi_YPos))
    End Sub

    Private Sub lvwMain_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lvwMain.ItemCheck
        ' Checkbox changes are passed on unchanged, with the grid as sender.
        RaiseEvent ItemCheck(Me, e)
    End Sub

    Private Sub lvwMain_HScroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwMain.HScroll
        ' An open edit is committed before scrolling, since the editor sits at fixed coordinates
        ' and would no longer cover its cell; the arrows are then moved to the scrolled column
        ' positions.
        If Me.txtEdit.Visible Then
            Me.txtEdit_Leave(Me.txtEdit, Nothing)
        End If
        Me.p_RePos_DDArrows()
    End Sub

    Private Sub lvwMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwMain.Resize
    End Sub

    Private Sub lvwMain_SelectionChange(ByVal sender As Object, ByVal e As DataGrid.SelectionChangeEventArgs) Handles lvwMain.SelectionChange
        Dim I_LastCol As Integer
        ' The list reports display column indexes; me_ColDIs turns them into data column indexes
        ' for the public events, e.g. display column 1 maps to data column 2 when a zero-width
        ' column was added second. A negative LastCol stays -1.
        If e.LastCol < 0 Then
            I_LastCol = -1
        Else
            I_LastCol = CInt(Me.me_ColDIs.Item(e.LastCol))
        End If
        Dim e_Change As New SelectionChangeEventArgs(e.NewRow, CInt(Me.me_ColDIs.Item(e.NewCol)), e.LastRow, I_LastCol)
        RaiseEvent BeforeSelectionChange(Me, e_Change)
        ' A cancel in BeforeSelectionChange is passed back to the list through e.Cancel, and then
        ' neither mi_SelectedCol nor AfterSelectionChange is touched.
        e.Cancel = e_Change.Cancel
        If Not e_Change.Cancel Then
            Me.mi_SelectedCol = e_Change.NewCol
            RaiseEvent AfterSelectionChange(Me, e_Change)
        End If
    End Sub

    Private Sub lvwMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwMain.MouseDown
        Me.mi_XPos = e.X
        Me.mi_YPos = e.Y
        ' Control.MouseButtons is the button state at the moment of the press, saved because the
        ' later Click carries no button information.
        Me.mi_MouseButton = Control.MouseButtons
    End Sub

    Private Sub lvwMain_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwMain.MouseUp
        ' Any mouse release on the list closes the drop-down opened by an arrow and forgets it.
        If Not Me.me_DropDown Is Nothing Then
            Me.me_DropDown.Visible = False
            Me.me_DropDown = Nothing
        End If
    End Sub

#End Region

#Region " txtEdit Events "

    Private Sub txtEdit_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEdit.Leave
        ' Commits the editor: ValueChange is raised with the selected cell's old text and the
        ' editor's text, and a cancel leaves the editor open with its text and the cell unchanged.
        If Me.txtEdit.Visible Then
            Dim s_OldValue As String = Me.CellText(-2, -2)
            Dim s_NewValue As String = Me.txtEdit.Text
            Dim s_DataField As String = me_Cols.Item(Me.mi_SelectedCol).DataField
            Dim e_Value As New ValueChangeEventArgs(Me.SelectedIndex, Me.mi_SelectedCol, s_OldValue, s_NewValue, s_DataField)
            RaiseEvent ValueChange(Me, e_Value)
            If Not e_Value.Cancel Then
                Me.txtEdit.Visible = False
                ' The CellText setter already marks the row modified when the text differs; the
                ' step below also marks the row named by the editor's ROW tag, even when the text
                ' is unchanged.
                Me.CellText(-2, -2) = s_NewValue
                Dim s_Index As String
                AppFrame.AF_Utils.GetKeywordValue("ROW", CStr(Me.txtEdit.Tag), s_Index)
                If Me.me_Items.Item(CInt(s_Index)).Status = DG_ItemStatus.DG_IS_NoChange Then
                    Me.me_Items.Item(CInt(s_Index)).Status = DG_ItemStatus.DG_IS_IsModified
                End If
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' A format such as "dd/MM/yyyy" uppercases to contain DD, MM and YY, so a value containing T
    ''' is reparsed and reformatted, while "#,##0" returns the value untouched.
    ''' XmlConvert.ToDateTime throws a FormatException when such a value is not a valid XML date.
    ''' </summary>
    Private Function p_ApplyFormat(ByVal Value As String, ByVal Format As String) As String
        Dim s As String = Format.ToUpper
        ' Formatting applies only to date formats, recognised by DD, MM and YY appearing in any
        ' case. Every other format leaves the value as stored.
        If s.IndexOf("DD") >= 0 And s.IndexOf("MM") >= 0 And s.IndexOf("YY") >= 0 Then
            If Value.IndexOf("T") >= 0 Then
                ' Only values containing "T" are treated as timestamps: the XML date of a DataSet,
                ' read back as the local time it was written from.
                Return XmlConvert.ToDateTime(Value, XmlDateTimeSerializationMode.Local).ToString(Format)
            Else
                Return Value
            End If
        Else
            Return Value
        End If

    End Function

    ''' <summary>
    ''' Each arrow keeps its vertical position and only moves sideways: the arrow is shown only
    ''' while its cell's right edge lies above 0 and below the list width less mi_SBWidth plus 2.
    ''' For a 300 pixel list and mi_SBWidth 17, an edge at 290 hides the arrow and one at 250 places
    ''' it at 252 minus its width.
    ''' </summary>
    Private Sub p_RePos_DDArrows()
        Dim r_Rect As SubClassing.RECT
        Dim smd_Sub As PictureBox
        Dim s_Col As String
        For Each smd_Sub In Me.me_DDControls
            AppFrame.AF_Utils.GetKeywordValue("COL", CStr(smd_Sub.Tag), s_Col)
            r_Rect.Top = CInt(s_Col)
            r_Rect.Left = 2
            ' The tag's COL number is passed as the subitem index and the last row's bounds are
            ' read; only the horizontal edge is used, so one row serves all arrows of that column.
            SubClassing.SendMessage(Me.lvwMain.Handle, SubClassing.LVM_GETSUBITEMRECT, Me.lvwMain.Items.Count - 1, r_Rect)
            smd_Sub.Visible = r_Rect.Right < Me.lvwMain.Width - (Me.mi_SBWidth + 2) And r_Rect.Right > 0
            If smd_Sub.Visible Then
                smd_Sub.Location = New System.Drawing.Point(r_Rect.Right - smd_Sub.Width + 2, smd_Sub.Top)
            End If
        Next
        smd_Sub = Nothing
        r_Rect = Nothing
    End Sub

    Private Sub p_DoClick()
        ' Opens the text editor over the selected cell when the click was not a right click and
        ' the selected column's mode is Manual; other modes do nothing here.
        If Me.mi_MouseButton <> System.Windows.Forms.MouseButtons.Right Then
            Dim c_Col As dgCol = CType(Me.me_Cols.Item(Me.mi_SelectedCol), dgCol)
            If Not c_Col Is Nothing Then
                If c_Col.EditMode = DG_ColEditOptions.DG_CE_Manual Then
                    Dim r_Rect As New SubClassing.RECT
                    r_Rect.Top = c_Col.DisplayIndex
                    r_Rect.Left = 2
                    SubClassing.SendMessage(Me.lvwMain.Handle, SubClassing.LVM_GETSUBITEMRECT, Me.SelectedIndex, r_Rect)
                    ' When the cell is cut off, the list scrolls horizontally by the overflow: a
                    ' cell starting at -30 scrolls by -32; with a 300 pixel list, mi_SBWidth 17
                    ' and a right edge of 320 it scrolls by 320 - 283 + 4 = 41. The bounds are
                    ' then read again and the arrows moved.
                    If r_Rect.Left < 0 Or r_Rect.Right > Me.lvwMain.Width - Me.mi_SBWidth Then
                        If r_Rect.Left < 0 Then
                            SubClassing.SendMessage(Me.lvwMain.Handle, SubClassing.LVM_SCROLL, r_Rect.Left - 2, 0)
                        ElseIf r_Rect.Right > Me.lvwMain.Width - Me.mi_SBWidth Then
                            SubClassing.SendMessage(Me.lvwMain.Handle, SubClassing.LVM_SCROLL, r_Rect.Right - (Me.lvwMain.Width - Me.mi_SBWidth) + 4, 0)
                        End If
                        r_Rect.Top = c_Col.DisplayIndex
                        r_Rect.Left = 2
                        SubClassing.SendMessage(Me.lvwMain.Handle, SubClassing.LVM_GETSUBITEMRECT, Me.SelectedIndex, r_Rect)
                        Me.p_RePos_DDArrows()
                    End If
                    ' The row is recorded in the editor's Tag so txtEdit_Leave can set that row's
                    ' status.
                    Me.txtEdit.Tag = AppFrame.AF_Utils.SetKeywordValue("ROW", CStr(Me.SelectedIndex), CStr(Me.txtEdit.Tag))
                    Me.txtEdit.Location = New System.Drawing.Point(r_Rect.Left, r_Rect.Top)
                    ' The editor is made 4 pixels wider and 2 pixels shorter than the cell, and
                    ' its text is loaded from the selected cell before it takes focus.
                    Me.txtEdit.Size = New System.Drawing.Size(r_Rect.Right - r_Rect.Left + 4, r_Rect.Bottom - r_Rect.Top - 2)
                    Me.txtEdit.Visible = True
                    Me.txtEdit.Text = CType(Me.CellText(-2, -2), String)
                    Me.txtEdit.BringToFront()
                    Me.txtEdit.Focus()
                End If
            End If
        End If
    End Sub

    Private Sub p_LoadXML(ByVal e_XML As XmlDocument, ByVal filter As String, ByVal clear As Boolean, ByVal b_AsAttributes As Boolean)
        ' Clears first unless clear is False, so repeated calls with False append rows; each
        ' selected node's outer XML goes through AddItem, so columns match the nodes by DataField.
        If clear Then Me.Clear()
        Dim x_Node As XmlNode
        Dim xnl_Nodes As XmlNodeList
        ' Rows come from the document's root element. With no filter every child becomes a row,
        ' otherwise the XPath filter is evaluated from that node.
        If filter.Length = 0 Then
            xnl_Nodes = e_XML.DocumentElement.ChildNodes
        Else
            xnl_Nodes = e_XML.DocumentElement.SelectNodes(filter)
        End If
        For Each x_Node In xnl_Nodes
            If b_AsAttributes Then
                Me.AddItem(x_Node.OuterXml, DG_ItemStructure.DG_IS_XML_Attributes)
            Else
                Me.AddItem(x_Node.OuterXml, DG_ItemStructure.DG_IS_XML_Nodes)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every call adds a data column; only a positive width also adds a list column, records its
    ''' display index, edit mode and format, counts drop-down columns and fills me_ColDIs. A zero or
    ''' negative width makes a hidden column with edit mode None, whose value lives only in the
    ''' row's Cells.
    ''' </summary>
    Public Sub AddColumn(ByVal width As Long, Optional ByVal title As String = "", Optional ByVal format As String = "", Optional ByVal alignment As System.Windows.Forms.HorizontalAlignment = 0, Optional ByVal editMode As DG_ColEditOptions = DG_ColEditOptions.DG_CE_None, Optional ByVal dataField As String = "", Optional ByVal s_IDField As String = "")
        Dim dgc_Column As dgCol = CType(Me.me_Cols.Add(Me.me_Cols.Count, dataField), dgCol)
        If width > 0 Then
            Me.lvwMain.Columns.Add(title, CInt(width), alignment)
            dgc_Column.DisplayIndex = Me.lvwMain.Columns.Count - 1
            dgc_Column.EditMode = editMode
            If editMode = DG_ColEditOptions.DG_CE_DropDown Then Me.mi_NumDropDownCols += 1
            ' me_ColDIs grows only here, so its position matches the new list column's display
            ' index.
            Me.me_ColDIs.Add(dgc_Column.Index)
            dgc_Column.Format = format
        Else
            dgc_Column.EditMode = DG_ColEditOptions.DG_CE_None
        End If
        dgc_Column.IDField = s_IDField
        If dataField.Length > 0 Then
            ' The data field maps to Count - 1, the column just added; adding a second column with
            ' the same field throws, since Hashtable.Add rejects duplicate keys.
            Me.me_DFCols.Add(dataField, Me.me_Cols.Count - 1)
        End If
    End Sub

    ''' <summary>
    ''' Adds one list row and one dgItem, then fills values from tab-delimited or XML text; every
    ''' column's raw value goes to the dgItem's Cells, and displayed columns also show the
    ''' p_ApplyFormat result in the list.
    ''' </summary>
    Public Sub AddItem(ByVal itemText As String, ByVal itemStructure As DG_ItemStructure, Optional ByVal Status As DG_ItemStatus = DG_ItemStatus.DG_IS_NoChange, Optional ByVal b_WithFormat As Boolean = True)
        Dim smi_Item As dgItem = CType(Me.me_Items.Add(), dgItem)
        smi_Item.Status = Status
        Me.lvwMain.Items.Add("")
        Dim I_Row As Integer = Me.lvwMain.Items.Count - 1
        Dim smd_Col As dgCol
        Dim I_Col As Integer
        For I_Col = 0 To Me.me_Cols.Count - 1
            ' Display index 0 is the item's own text, so only columns with a display index above 0
            ' need a subitem; negative indexes mark hidden columns.
            If Me.me_Cols.Item(I_Col).DisplayIndex > 0 Then
                Me.lvwMain.Items.Item(I_Row).SubItems.Add("")
            End If
        Next
        Dim I_Item As Object
        Dim s_Value As String
        Select Case itemStructure
            Case DG_ItemStructure.DG_IS_XML_Attributes, DG_ItemStructure.DG_IS_XML_Nodes
                Dim xd_Doc As New XmlDocument
                xd_Doc.LoadXml(itemText)
                For I_Col = 0 To Me.me_Cols.Count - 1
                    smd_Col = Me.me_Cols.Item(I_Col)
                    If b_WithFormat Then
                        ' Values are looked up by each column's DataField; with b_WithFormat False
                        ' the path gets a leading "." before it reaches GetXMLText.
                        s_Value = AppFrame.AF_Utils.GetXMLText(xd_Doc.ChildNodes.Item(0), smd_Col.DataField, itemStructure = DG_ItemStructure.DG_IS_XML_Attributes, "", "")
                    Else
                        s_Value = AppFrame.AF_Utils.GetXMLText(xd_Doc.ChildNodes.Item(0), "." & smd_Col.DataField, itemStructure = DG_ItemStructure.DG_IS_XML_Attributes, "", "")
                    End If
                    ' Cells receive values in column order, so Cells.Item(i) pairs with
                    ' me_Cols.Item(i), which CellText and GetXML rely on.
                    smi_Item.Cells.Add(s_Value)
                    If smd_Col.DisplayIndex >= 0 Then
                        s_Value = Me.p_ApplyFormat(s_Value, smd_Col.Format)
                        Me.lvwMain.Items.Item(I_Row).SubItems(smd_Col.DisplayIndex).Text = s_Value
                    End If
                Next
                I_Item = Nothing
                smd_Col = Nothing
                xd_Doc = Nothing
            Case DG_ItemStructure.DG_IS_TabDelimited
                Dim s_Data() As String
                ' Fields map to columns by position, so "A" tab "B" fills columns 0 and 1; the
                ' loop runs over the fields, not over the columns.
                s_Data = itemText.Split(New Char() {Chr(9)})
                For I_Col = 0 To s_Data.Length - 1
                    smd_Col = Me.me_Cols.Item(I_Col)
                    s_Value = s_Data(I_Col)
                    smi_Item.Cells.Add(s_Value)
                    If smd_Col.DisplayIndex >= 0 Then
                        s_Value = Me.p_ApplyFormat(s_Value, smd_Col.Format)
                        Me.lvwMain.Items.Item(I_Row).SubItems.Item(smd_Col.DisplayIndex).Text = s_Value
                    End If
                Next
        End Select
        ' What page does this row sit in and is this page before the max number of rows?
        Me.mi_VisibleRows = SubClassing.SendMessageI(Me.lvwMain.Handle, SubClassing.LVM_GETCOUNTPERPAGE, 0, 0)
        Dim r_Rect As New SubClassing.RECT
        SubClassing.SendMessage(Me.lvwMain.Handle, SubClassing.LVM_GETSUBITEMRECT, 0, r_Rect)
        ' The count is recomputed from the first row's bounds using the fixed header height and
        ' rounded by CInt, so 180 / 17 = 10.59 becomes 11.
        Me.mi_VisibleRows = CInt((Me.lvwMain.Height - mci_HeaderHeight) / (r_Rect.Bottom - r_Rect.Top))
        ' When arrows exist for more rows than now fit, one set is removed from the end of the
        ' list, one arrow per drop-down column.
        If Me.me_DDControls.Count > Me.mi_VisibleRows * Me.mi_NumDropDownCols Then
            'Kill the last row of dropdowns, one for each drop-down column...
            Dim smd_Sub As PictureBox
            Dim I_DD As Integer
            For I_DD = 1 To Me.mi_NumDropDownCols
                smd_Sub = CType(Me.me_DDControls.Item(Me.me_DDControls.Count - 1), PictureBox)
                Me.me_DDControls.Remove(smd_Sub)
                Me.Controls.Remove(smd_Sub)
                smd_Sub.Dispose()
            Next
            smd_Sub = Nothing
        End If
        ' New arrows are made only while the new row lies on the first page; each drop-down column
        ' gets a PictureBox copying pbDD's image and size, tagged with its COL and ROW.
        If Me.lvwMain.Items.Count <= Me.mi_VisibleRows Then
            Dim r_ItemRect As Rectangle = Me.lvwMain.GetItemRect(Me.lvwMain.Items.Count - 1)
            Dim I_ENum As IDictionaryEnumerator = Me.me_Cols.GetEnumerator
            Do While I_ENum.MoveNext
                I_Item = I_ENum.Current
                smd_Col = CType(I_Item.value, dgCol)
                If smd_Col.EditMode = DG_ColEditOptions.DG_CE_DropDown Then
                    r_Rect.Top = smd_Col.DisplayIndex
                    r_Rect.Left = 2
                    SubClassing.SendMessage(Me.lvwMain.Handle, SubClassing.LVM_GETSUBITEMRECT, Me.lvwMain.Items.Count - 1, r_Rect)
                    Dim smd_Sub As New PictureBox
                    Me.Controls.Add(smd_Sub)
                    AddHandler smd_Sub.Click, AddressOf DDArrow_Click
                    ' The arrow's right side sits 2 pixels past the cell's right edge, one pixel
                    ' below the row's top.
                    smd_Sub.Location = New System.Drawing.Point(r_Rect.Right - Me.pbDD.Width + 2, r_ItemRect.Top + 1)
                    smd_Sub.BorderStyle = System.Windows.Forms.BorderStyle.None
                    smd_Sub.Size = New System.Drawing.Size(pbDD.Width, pbDD.Height)
                    smd_Sub.Image = pbDD.Image
                    smd_Sub.Visible = True
                    smd_Sub.Tag = AppFrame.AF_Utils.SetKeywordValue("COL", CStr(smd_Col.Index), "")
                    ' ROW is the list index at creation; DDArrow_Click treats it as an offset from
                    ' TopItem.Index.
                    smd_Sub.Tag = AppFrame.AF_Utils.SetKeywordValue("ROW", CStr(Me.lvwMain.Items.Count - 1), CType(smd_Sub.Tag, String))
                    smd_Sub.BringToFront()
                    Me.me_DDControls.Add(smd_Sub)
                End If
            Loop
        End If

    End Sub
    ''' <summary>
    ''' Empties rows, data items and arrows but keeps the columns and any DataCombo controls, so new
    ''' rows can be loaded without redefining columns.
    ''' </summary>
    Public Sub Clear()
        Dim smd_Sub As PictureBox
        Me.lvwMain.Items.Clear()
        Me.me_Items.Clear()
        For Each smd_Sub In Me.me_DDControls
            Me.Controls.Remove(smd_Sub)
            smd_Sub.Dispose()
        Next
        Me.me_DDControls.Clear()
        Me.mi_SelectedCol = -1
        Me.lvwMain.Refresh()
        Me.lvwMain.Reset()

    End Sub

    Public Sub EnsureVisible(ByVal i_Row As Integer)
        Me.lvwMain.EnsureVisible(i_Row)
    End Sub

    ''' <summary>
    ''' Searches the XML from GetXML, so only columns with a DataField and not IsFormatted can
    ''' match, and displayed columns compare their list text. FindItem("Code", "A1") evaluates
    ''' Row[Code="A1"] and returns the first match's Index attribute, or -1.
    ''' </summary>
    Public Function FindItem(ByVal s_DataField As String, ByVal s_DataValue As String, Optional ByVal b_GoToRow As Boolean = False) As Integer
        Dim xd_Data As XmlDocument = Me.GetXML()
        Dim x_Node As XmlNode = xd_Data.ChildNodes(0).SelectSingleNode("Row[" & s_DataField & "=""" & s_DataValue & """]")
        If x_Node Is Nothing Then
            FindItem = -1
        Else
            FindItem = CInt(AppFrame.AF_Utils.GetXMLText(x_Node, "Index", True, "", ""))
        End If
        xd_Data = Nothing
    End Function

    ''' <summary>
    ''' Builds the s_Tag root with one Row element per row, carrying Status as a number, Index, and
    ''' Checked as True or False; i_RowIdx -1 exports every row, any other value only that row.
    ''' </summary>
    Public Function GetXML(Optional ByVal i_RowIdx As Integer = -1, Optional ByVal b_OnlyChecked As Boolean = False, Optional ByVal s_Tag As String = "Data") As XmlDocument
        Dim xd_XML As New XmlDocument
        xd_XML.LoadXml("<" & s_Tag & " />")
        Dim I_FromRow As Integer
        Dim I_ToRow As Integer
        If i_RowIdx = -1 Then
            I_FromRow = 0
            I_ToRow = Me.lvwMain.Items.Count - 1
        Else
            I_FromRow = i_RowIdx
            I_ToRow = i_RowIdx
        End If
        Dim s_Value As String
        Dim b_isChecked As Boolean
        Dim smd_Col As dgCol
        Dim smi_Item As dgItem
        Dim x_NewRow As XmlNode
        Dim x_NewCell As XmlNode
        Dim I_Col, I_Row As Integer
        For I_Row = I_FromRow To I_ToRow
            ' With checkboxes off every row counts as checked; a row is exported when checked or
            ' when b_OnlyChecked is False.
            b_isChecked = Not Me.lvwMain.CheckBoxes Or Me.lvwMain.Items.Item(I_Row).Checked = True
            If b_isChecked Or Not b_OnlyChecked Then
                smi_Item = Me.me_Items.Item(I_Row)
                x_NewRow = xd_XML.CreateElement("Row")
                AppFrame.AF_Utils.SetXMLAttribute(x_NewRow, "Status", CStr(smi_Item.Status))
                AppFrame.AF_Utils.SetXMLAttribute(x_NewRow, "Index", CStr(I_Row))
                AppFrame.AF_Utils.SetXMLAttribute(x_NewRow, "Checked", CStr(b_isChecked))
                For I_Col = 0 To Me.me_Cols.Count - 1
                    smd_Col = me_Cols.Item(I_Col)
                    ' Columns without a DataField and columns flagged IsFormatted are left out;
                    ' displayed columns give their list text, hidden ones their raw Cells value.
                    If smd_Col.DataField.Length > 0 Then
                        If Not smd_Col.IsFormatted Then
                            x_NewCell = xd_XML.CreateElement(smd_Col.DataField)
                            If smd_Col.DisplayIndex >= 0 Then
                                s_Value = Me.lvwMain.Items.Item(I_Row).SubItems(smd_Col.DisplayIndex).Text
                            Else
                                s_Value = CStr(smi_Item.Cells.Item(I_Col).Text)
                            End If
                            x_NewCell.InnerText = s_Value
                            x_NewRow.AppendChild(x_NewCell)
                            x_NewCell = Nothing
                        End If
                    End If
                Next
                xd_XML.ChildNodes(0).AppendChild(x_NewRow)
                x_NewRow = Nothing
            End If
        Next
        GetXML = xd_XML
        xd_XML = Nothing
    End Function

    Public Sub LoadXML(ByVal data As String, Optional ByVal filter As String = "", Optional ByVal clear As Boolean = True, Optional ByVal b_AsAttributes As Boolean = False)
        Dim e_XML As New XmlDocument
        ' Malformed XML throws here, before the grid is cleared; both overloads then share
        ' p_LoadXML.
        e_XML.LoadXml(data)
        Me.p_LoadXML(e_XML, filter, clear, b_AsAttributes)
        e_XML = Nothing
    End Sub

    Public Sub LoadXML(ByVal e_XML As XmlDocument, Optional ByVal filter As String = "", Optional ByVal clear As Boolean = True, Optional ByVal b_AsAttributes As Boolean = False)
        Me.p_LoadXML(e_XML, filter, clear, b_AsAttributes)
    End Sub

    ''' <summary>
    ''' Fills or refills the DataCombo of a drop-down column, creating it on first use, and
    ''' positions it on the selected row's current ID; a missing column or one in any other mode
    ''' leaves the grid untouched.
    ''' </summary>
    Public Sub LoadDropDown(ByVal i_ColIdx As Integer, ByVal s_DDIDField As String, ByVal s_DataField As String, ByVal s_Data As String, Optional ByVal b_AsAttributes As Boolean = False, Optional ByVal b_AllowNew As Boolean = False)
        Dim xd_Data As New XmlDocument
        xd_Data.LoadXml(s_Data)
        Dim c_Col As dgCol = CType(me_Cols.Item(i_ColIdx), dgCol)
        ' The selected row's current text in this column, compared below with the entry the list
        ' lands on.
        Dim s_FromID As String = CType(Me.CellText(-2, i_ColIdx), String)
        If Not c_Col Is Nothing Then
            If c_Col.EditMode = DG_ColEditOptions.DG_CE_DropDown Then
                Dim s_DGIDField As String
                ' The grid's ID column name comes from the column's IDField when set; otherwise
                ' the drop-down's ID field name is used for both.
                If c_Col.IDField.Length > 0 Then
                    s_DGIDField = c_Col.IDField
                Else
                    s_DGIDField = s_DDIDField
                End If
                Dim c_DropDown As DataCombo.DataCombo = c_Col.DropDown
                ' Created once per column; the Tag keywords tell the shared handlers which column
                ' and ID fields it serves, and handlers are attached only here, so a reload never
                ' attaches them twice.
                If c_DropDown Is Nothing Then
                    c_DropDown = New DataCombo.DataCombo
                    Me.Controls.Add(c_DropDown)
                    c_DropDown.Tag = AppFrame.AF_Utils.SetKeywordValue("COL", CStr(c_Col.Index), CType(c_DropDown.Tag, String))
                    c_DropDown.Tag = AppFrame.AF_Utils.SetKeywordValue("DDIDField", s_DDIDField, CType(c_DropDown.Tag, String))
                    c_DropDown.Tag = AppFrame.AF_Utils.SetKeywordValue("DGIDField", s_DGIDField, CType(c_DropDown.Tag, String))
                    c_DropDown.Tag = AppFrame.AF_Utils.SetKeywordValue("ASATTR", CStr(b_AsAttributes), CType(c_DropDown.Tag, String))
                    c_DropDown.Location = New System.Drawing.Point(0, 0)
                    ' Sized to its list column's width plus 2 and to the header height, and hidden
                    ' until an arrow opens it.
                    c_DropDown.Size = New System.Drawing.Size(Me.lvwMain.Columns(c_Col.DisplayIndex).Width + 2, mci_HeaderHeight)
                    c_DropDown.Visible = False
                    c_Col.DropDown = c_DropDown
                    AddHandler c_DropDown.SelectedIndexChanged, AddressOf DD_SelectedIndexChanged
                    AddHandler c_DropDown.DropDown, AddressOf DD_DropDown
                End If
                Dim s_NewID As String = CType(Me.CellText(-2, s_DGIDField), String)
                Me.mb_AllowDDSIC_Fire = False
                c_DropDown.LoadFromXML(s_Data, s_DataField, b_AsAttributes)
                Me.mb_AllowDDSIC_Fire = True
                ' With b_AllowNew an extra entry is appended whose ID is -2 and whose first field
                ' not starting with ~ shows the marker; later such fields are blanked and ~ fields
                ' are left alone. For "Name,~Code,Desc", Name gets the marker, Code is skipped and
                ' Desc becomes empty.
                If b_AllowNew Then
                    Dim s_DataFields As String() = s_DataField.Split(New Char() {","})
                    Dim x_Node As XmlNode
                    ' With no source rows a fresh Data element with the ID and fields is built;
                    ' otherwise the first row is cloned so the entry keeps its shape, and its
                    ' values are overwritten as attributes or child nodes.
                    If xd_Data.ChildNodes(0).ChildNodes.Count = 0 Then
                        x_Node = xd_Data.CreateElement("Data")
                        Dim x_SubNode As XmlNode = xd_Data.CreateElement(s_DDIDField)
                        x_SubNode.InnerText = "-2"
                        x_Node.AppendChild(x_SubNode)
                        x_SubNode = Nothing
                        Dim b_First As Boolean = False
                        Dim I_Idx As Integer
                        For I_Idx = 0 To ((s_DataFields.Length) - 1)
                            If s_DataFields(I_Idx).Substring(0, 1) <> "~" Then
                                x_SubNode = xd_Data.CreateElement(s_DataFields(I_Idx))
                                If b_First Then
                                    x_SubNode.InnerText = ""
                                Else
                                    x_SubNode.InnerText = mcs_NewUpdate
                                    b_First = True
                                End If
                                x_Node.AppendChild(x_SubNode)
                                x_SubNode = Nothing
                            End If
                        Next
                        xd_Data.ChildNodes(0).AppendChild(x_Node)
                    Else
                        x_Node = xd_Data.ChildNodes(0).ChildNodes(0).Clone
                        If b_AsAttributes Then
                            AppFrame.AF_Utils.SetXMLAttribute(x_Node, s_DDIDField, "-2")
                            Dim b_First As Boolean = False
                            Dim I_Idx As Integer
                            For I_Idx = 0 To ((s_DataFields.Length) - 1)
                                If s_DataFields(I_Idx).Substring(0, 1) <> "~" Then
                                    If b_First Then
                                        AppFrame.AF_Utils.SetXMLAttribute(x_Node, s_DataFields(I_Idx), "")
                                    Else
                                        AppFrame.AF_Utils.SetXMLAttribute(x_Node, s_DataFields(I_Idx), mcs_NewUpdate)
                                        b_First = True
                                    End If
                                End If
                            Next
                        Else
                            x_Node.SelectSingleNode(s_DDIDField).InnerText = "-2"
                            Dim b_First As Boolean = False
                            Dim I_Idx As Integer
                            For I_Idx = 0 To ((s_DataFields.Length) - 1)
                                If s_DataFields(I_Idx).Substring(0, 1) <> "~" Then
                                    If b_First Then
                                        x_Node.SelectSingleNode(s_DataFields(I_Idx)).InnerText = ""
                                    Else
                                        x_Node.SelectSingleNode(s_DataFields(I_Idx)).InnerText = mcs_NewUpdate
                                        b_First = True
                                    End If
                                End If
                            Next
                        End If
                    End If
                    c_DropDown.AddItem(x_Node.OuterXml, -1, ".", b_AsAttributes)
                    x_Node = Nothing
                    s_DataFields = Nothing
                End If
                Me.mb_AllowDDSIC_Fire = False
                ' Scrolls to the selected row's ID without raising events; if the entry's text
                ' differs from the cell, DropDownSelect is raised for the host, though the cell
                ' itself is not rewritten here.
                c_DropDown.ScrollTo(s_DDIDField, s_NewID)
                Me.mb_AllowDDSIC_Fire = True
                If Not c_DropDown.ItemText(-1) = s_FromID Then
                    ' OldIDValue gets the row's current ID and OldValue its current text, the same
                    ' roles used in DD_SelectedIndexChanged.
                    Dim e_DD As New DropDownEventArgs(Me.SelectedIndex, i_ColIdx, s_NewID, s_FromID, CType(c_DropDown.ItemData(s_DDIDField, -1), String), CType(c_DropDown.ItemText(-1), String))
                    RaiseEvent DropDownSelect(Me, e_DD)
                    e_DD = Nothing
                End If
                c_DropDown = Nothing
            End If
        End If
        xd_Data = Nothing
    End Sub

    ''' <summary>
    ''' Out-of-range indexes are ignored. Removing the selected last row selects the row above and
    ''' raises only AfterSelectionChange: with 5 rows and row 4 selected, removing 4 selects 3.
    ''' Removing a selected middle row selects the row that moved into its place.
    ''' </summary>
    Public Sub RemoveItem(ByVal i_RowIdx As Integer)
        If i_RowIdx >= 0 And i_RowIdx < Me.me_Items.Count Then
            Dim I_Selectedindex As Integer = Me.SelectedIndex
            Me.lvwMain.Items.RemoveAt(i_RowIdx)
            Me.me_Items.RemoveAt(i_RowIdx)
            ' i_RowIdx equal to the new count means the removed row was the last one.
            If i_RowIdx = Me.lvwMain.Items.Count And i_RowIdx = I_Selectedindex Then
                If Me.lvwMain.Items.Count = 0 Then
                    Me.mi_SelectedCol = -1
                    Me.lvwMain.Reset()
                Else
                    i_RowIdx -= 1
                    Dim e_Change As New SelectionChangeEventArgs(i_RowIdx, Me.mi_SelectedCol, I_Selectedindex, Me.mi_SelectedCol)
                    lvwMain.SelectedItems.Clear()
                    Me.lvwMain.Items.Item(i_RowIdx).Selected = True
                    lvwMain.SelectedItems.Item(0).EnsureVisible()
                    RaiseEvent AfterSelectionChange(Me, e_Change)
                    Me.lvwMain.Reset(i_RowIdx)
                End If
            ElseIf Me.lvwMain.Items.Count > 0 Then
                If I_Selectedindex = i_RowIdx Then
                    lvwMain.Items.Item(i_RowIdx).Selected = True
                    lvwMain.SelectedItems.Item(0).EnsureVisible()
                    Me.lvwMain.Reset(i_RowIdx)
                End If
            Else
                ' Reached when the list is now empty but the removed row was not selected, e.g.
                ' the only row with nothing selected.
                Me.mi_SelectedCol = -1
                Me.lvwMain.Reset()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves a row in both the list and me_Items, to i_NewIndex itself when b_IsAbsolute, otherwise
    ''' by that offset: index 3 with -1 goes to 2. The row is then selected through SelectedIndex,
    ''' which raises the selection events and can be cancelled.
    ''' </summary>
    Public Sub Reposition(ByVal i_Index As Integer, ByVal i_NewIndex As Integer, Optional ByVal b_IsAbsolute As Boolean = False)
        Dim smi_Item As dgItem = me_Items.Item(i_Index)
        Dim li_Item As ListViewItem = Me.lvwMain.Items.Item(i_Index)
        Dim I_Pos As Integer
        If b_IsAbsolute Then
            I_Pos = i_NewIndex
        Else
            I_Pos = i_Index + i_NewIndex
        End If
        Me.lvwMain.Items.Remove(li_Item)
        Me.lvwMain.Items.Insert(I_Pos, li_Item)
        Me.me_Items.Remove(smi_Item)
        Me.me_Items.Insert(smi_Item, I_Pos)
        Me.SelectedIndex = I_Pos
        Me.lvwMain.Reset(I_Pos)
    End Sub

#Region " Control Properties "

    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' The colour is pushed to the list and the editor so both match the control.
            Me.lvwMain.BackColor = Value
            Me.txtEdit.BackColor = Value
            MyBase.BackColor = Value
        End Set
    End Property

    Public Property CheckBoxes() As Boolean
        Get
            Return Me.lvwMain.CheckBoxes
        End Get
        Set(ByVal Value As Boolean)
            Me.lvwMain.CheckBoxes = Value
        End Set
    End Property
    Public Property Checked(ByVal Index As Integer) As Boolean
        Get
            Return Me.lvwMain.Items.Item(Index).Checked
        End Get
        Set(ByVal Value As Boolean)
            Me.lvwMain.Items.Item(Index).Checked = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public ReadOnly Property Cols() As Integer
        Get
            Dim I_Res As Integer = Me.me_Cols.Count
            Return I_Res
        End Get
    End Property

    Public Overrides Property ForeColor() As System.Drawing.Color
        Get
            Dim c_Col As System.Drawing.Color = Me.lvwMain.ForeColor
            Return c_Col
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.lvwMain.ForeColor = Value
        End Set
    End Property

    ''' <summary>
    ''' rowIndex -2 means the selected row and colIndex -2 the selected column; a numeric colIndex,
    ''' even the string "3", is a data column index, and any other string is looked up as a
    ''' DataField in me_DFCols. With no selected row or column the getter returns Nothing and the
    ''' setter does nothing.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property CellText(Optional ByVal rowIndex As Integer = -2, Optional ByVal colIndex As Object = -2) As String
        Get
            If rowIndex = -2 Then rowIndex = Me.SelectedIndex
            Dim I_Col As Integer
            If IsNumeric(colIndex) Then
                If colIndex = -2 Then
                    I_Col = Me.mi_SelectedCol
                Else
                    I_Col = CType(colIndex, Integer)
                End If
            Else
                I_Col = CType(Me.me_DFCols.Item(colIndex), Integer)
            End If
            If I_Col < 0 Or rowIndex < 0 Then
                Return Nothing
            Else
                Dim dgc_Col As dgCol = CType(Me.me_Cols.Item(I_Col), dgCol)
                ' Displayed columns read the list text, which is the formatted value; hidden ones
                ' read the raw Cells value.
                If dgc_Col.DisplayIndex >= 0 Then
                    Return Me.lvwMain.Items.Item(rowIndex).SubItems.Item(dgc_Col.DisplayIndex).Text
                Else
                    Return CStr(Me.me_Items.Item(rowIndex).Cells.Item(I_Col).Text)
                End If
            End If
        End Get
        Set(ByVal Value As String)
            If rowIndex = -2 Then rowIndex = Me.SelectedIndex
            Dim I_Col As Integer
            If IsNumeric(colIndex) Then
                If colIndex = -2 Then
                    I_Col = Me.mi_SelectedCol
                Else
                    I_Col = CType(colIndex, Integer)
                End If
            Else
                I_Col = CType(Me.me_DFCols.Item(colIndex), Integer)
            End If
            If I_Col >= 0 And rowIndex >= 0 Then
                Dim dgc_Col As dgCol = CType(Me.me_Cols.Item(I_Col), dgCol)
                If dgc_Col.DisplayIndex >= 0 Then
                    ' The row becomes modified only when the new text differs and the row was
                    ' unchanged; New rows keep their status.
                    If Me.lvwMain.Items.Item(rowIndex).SubItems.Item(dgc_Col.DisplayIndex).Text <> Value Then
                        If Me.me_Items.Item(rowIndex).Status = DG_ItemStatus.DG_IS_NoChange Then
                            Me.me_Items.Item(rowIndex).Status = DG_ItemStatus.DG_IS_IsModified
                        End If
                    End If
                    Me.lvwMain.Items.Item(rowIndex).SubItems.Item(dgc_Col.DisplayIndex).Text = Value
                Else
                    If Me.me_Items.Item(rowIndex).Cells.Item(I_Col).Text <> Value Then
                        If Me.me_Items.Item(rowIndex).Status = DG_ItemStatus.DG_IS_NoChange Then
                            Me.me_Items.Item(rowIndex).Status = DG_ItemStatus.DG_IS_IsModified
                        End If
                    End If
                    Me.me_Items.Item(rowIndex).Cells.Item(I_Col).Text = Value
                End If
            End If
        End Set
    End Property

    Public Property GridLines() As Boolean
        Get
            Dim b_Res As Boolean = Me.lvwMain.GridLines
            Return b_Res
        End Get
        Set(ByVal Value As Boolean)
            lvwMain.GridLines = Value
        End Set
    End Property

    Public Property Headers() As Boolean
        Get
            Return Me.mb_ShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            ' Besides showing or hiding the header, sets the header height that Resize subtracts
            ' when counting visible rows.
            Me.mb_ShowHeaders = Value
            If Me.mb_ShowHeaders Then
                Me.lvwMain.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Clickable
                Me.mi_HeaderHeight = mci_HeaderHeight
            Else
                Me.lvwMain.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
                Me.mi_HeaderHeight = 0
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public ReadOnly Property Rows() As Integer
        Get
            Return Me.lvwMain.Items.Count
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> Public ReadOnly Property SelectedCol() As Integer
        Get
            Return Me.mi_SelectedCol
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> Public Property SelectedIndex() As Integer
        Get
            ' Reads the first selected list item, or -1 when none is selected.
            If Me.lvwMain.SelectedItems.Count = 0 Then
                Return -1
            Else
                Return Me.lvwMain.SelectedItems.Item(0).Index
            End If
        End Get
        Set(ByVal Value As Integer)
            Dim s_Change As SelectionChangeEventArgs
            ' Setting a different value raises BeforeSelectionChange; if not cancelled, the
            ' selection is cleared and the new row selected and scrolled into view, an
            ' out-of-range value such as -1 leaving nothing selected, then lvwMain.f_SetCell gets
            ' the new index and -2 before AfterSelectionChange.
            If Value <> Me.SelectedIndex Then
                s_Change = New SelectionChangeEventArgs(Value, Me.mi_SelectedCol, Me.SelectedIndex, Me.mi_SelectedCol)
                RaiseEvent BeforeSelectionChange(Me, s_Change)
                If Not s_Change.Cancel Then
                    Me.lvwMain.SelectedItems.Clear()  'Sometimes previous selected items are selected...
                    If (Value >= 0 And Value < Me.lvwMain.Items.Count) Then
                        Me.lvwMain.Items.Item(Value).Selected = True
                        lvwMain.SelectedItems(0).EnsureVisible()  ' Just make sure it's visible...
                    End If
                    Me.lvwMain.f_SetCell(Me.SelectedIndex, -2)
                    RaiseEvent AfterSelectionChange(Me, s_Change)
                End If
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Cancel is read back after ValueChange, NewDropDownItem, BeforeSelectionChange, and
    ''' DropDownSelect when that is raised by a user pick.
    ''' </summary>
    Public Event ValueChange(ByVal sender As DataGrid, ByVal e As ValueChangeEventArgs)
    Public Event NewDropDownItem(ByVal sender As DataGrid, ByVal e As DataGrid.NewDropDownItemEventArgs)
    Public Event AfterSelectionChange(ByVal sender As DataGrid, ByVal e As SelectionChangeEventArgs)
    Public Event DropDownSelect(ByVal sender As DataGrid, ByVal e As DropDownEventArgs)
    Public Event DoubleClick(ByVal sender As DataGrid, ByVal e As ClickEventArgs)
    Public Event Click(ByVal sender As DataGrid, ByVal e As ClickEventArgs)
    Public Event BeforeSelectionChange(ByVal sender As DataGrid, ByVal e As SelectionChangeEventArgs)
    Public Event ItemCheck(ByVal sender As DataGrid, ByVal e As System.Windows.Forms.ItemCheckEventArgs)

    ''' <summary>
    ''' Raised when the new-entry marker is picked; Row and Col are the selected row and column,
    ''' DataField the drop-down column's field, and Cancel returns the drop-down to the row's
    ''' current entry.
    ''' </summary>
    Public Class NewDropDownItemEventArgs
        Inherits System.EventArgs
        Public Row, Col As Integer
        Public DataField As String
        Public NewItem As String
        Public Cancel As Boolean
        Public Sub New(ByVal Row As Integer, ByVal Col As Integer, ByVal DataField As String)
            Me.Row = Row
            Me.Col = Col
            Me.DataField = DataField
            Me.Cancel = False
        End Sub
    End Class
    ''' <summary>
    ''' Cancel is honoured only when raised by a user pick, where it restores the old texts; from
    ''' LoadDropDown the event only reports the mismatch.
    ''' </summary>
    Public Class DropDownEventArgs
        Inherits System.EventArgs
        Public Row, Col As Integer
        Public OldIDValue, OldValue, NewIDValue, NewValue As String
        Public Cancel As Boolean
        Public Sub New(ByVal Row As Integer, ByVal Col As Integer, ByVal OldIDValue As String, ByVal OldValue As String, ByVal NewIDValue As String, ByVal NewValue As String)
            Me.Row = Row
            Me.Col = Col
            Me.OldIDValue = OldIDValue
            Me.OldValue = OldValue
            Me.NewIDValue = NewIDValue
            Me.NewValue = NewValue
            Me.Cancel = False
        End Sub
    End Class
    ''' <summary>
    ''' Cancel keeps the editor open and the cell unchanged.
    ''' </summary>
    Public Class ValueChangeEventArgs
        Inherits System.EventArgs
        Public Row, Col As Integer
        Public OldValue As String
        Public NewValue As String
        Public DataField As String
        Public Cancel As Boolean
        Public Sub New(ByVal Row As Integer, ByVal Col As Integer, ByVal OldValue As String, ByVal NewValue As String, ByVal DataField As String)
            Me.Row = Row
            Me.Col = Col
            Me.OldValue = OldValue
            Me.NewValue = NewValue
            Me.DataField = DataField
            Me.Cancel = False
        End Sub
    End Class
    ''' <summary>
    ''' Button and position come from the last MouseDown on the list, not from the click itself.
    ''' </summary>
    Public Class ClickEventArgs
        Inherits System.EventArgs
        Public Button As System.Windows.Forms.MouseButtons
        Public X, Y As Integer
        Public Sub New(ByVal Button As System.Windows.Forms.MouseButtons, ByVal X As Integer, ByVal Y As Integer)
            Me.Button = Button
            Me.X = X
            Me.Y = Y
        End Sub
    End Class

    ''' <summary>
    ''' Row and column values are fixed once built; only Cancel can be set by handlers. When the
    ''' grid raises its own events the columns are data indexes, while the inner list's event
    ''' carries display indexes.
    ''' </summary>
    Public Class SelectionChangeEventArgs
        Inherits System.EventArgs

        Private mi_NewRow, mi_LastRow, mi_NewCol, mi_LastCol As Integer
        Public Cancel As Boolean
        Public ReadOnly Property NewRow() As Integer
            Get
                Return Me.mi_NewRow
            End Get
        End Property
        Public ReadOnly Property NewCol() As Integer
            Get
                Return Me.mi_NewCol
            End Get
        End Property
        Public ReadOnly Property LastRow() As Integer
            Get
                Return Me.mi_LastRow
            End Get
        End Property
        Public ReadOnly Property LastCol() As Integer
            Get
                Return Me.mi_LastCol
            End Get
        End Property
        Public Sub New(ByVal NewRow As Integer, ByVal NewCol As Integer, ByVal LastRow As Integer, ByVal LastCol As Integer)
            Me.mi_NewRow = NewRow
            Me.mi_NewCol = NewCol
            Me.mi_LastRow = LastRow
            Me.mi_LastCol = LastCol
            Me.Cancel = False
        End Sub
    End Class

    ''' <summary>
    ''' Intercepts WM_NOTIFY messages from the inner list. For notification code -12 the LParam is
    ''' read as NMLVCUSTOMDRAW: the prepaint and item-prepaint stages return 32, three numbered
    ''' stages return without calling the base, and any other stage, code or message goes to the
    ''' base WndProc.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case SubClassing.WM_NOTIFY
                Dim x_NMHDR As New SubClassing.NMHDR
                x_NMHDR = CType(m.GetLParam(x_NMHDR.GetType), SubClassing.NMHDR)
                ' hWndFrom is compared with the list handle as an Int32, so notifications from
                ' other children take the normal path.
                If x_NMHDR.hWndFrom = Me.lvwMain.Handle.ToInt32 Then
                    Select Case x_NMHDR.code
                        Case -12
                            Dim x_NMLVCD As New SubClassing.NMLVCUSTOMDRAW
                            x_NMLVCD = CType(m.GetLParam(x_NMLVCD.GetType), SubClassing.NMLVCUSTOMDRAW)
                            Select Case x_NMLVCD.nmcd.dwDrawStage
                                Case SubClassing.CDDS_PREPAINT : m.Result = New IntPtr(32)
                                Case SubClassing.CDDS_ITEMPREPAINT : m.Result = New IntPtr(32)
                                ' m.Result stays as received for these stages.
                                Case 196609, 2, 196610
                                    'DO NOTHING
                                Case Else
                                    MyBase.WndProc(m)
                            End Select
                        Case Else
                            MyBase.WndProc(m)
                    End Select
                Else
                    MyBase.WndProc(m)
                End If
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

End Class
