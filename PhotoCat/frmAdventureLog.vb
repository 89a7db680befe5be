' Manages photo-shoot log books, their dated entries and the images attached to each entry: a
' combo of books, a grid of the chosen book's entries, edit boxes for one entry and a thumbnail
' strip. Every read and write goes through me_DAL as a small XML document whose Data root carries
' LBID, EntryNum, ImageNum and field values as attributes. Choosing a book loads its name, notes
' and entry list, then selects the first row, and p_SetEntry copies that row into the edit boxes
' and calls p_LoadThumbnails. The fields mi_LBID and mi_LBEEntryNum hold the current book and
' entry, and every write is keyed on them. Notify and GotFocus compare a pending refresh target
' with those two fields to decide when btnRefresh appears.
Imports AppFrame
Imports DataCombo
Imports System.ComponentModel
Imports System.DateTime
Imports DataImage
Imports System.Xml

Public Class frmAdventureLog
    Inherits AF_TemplateForm

    ''' <summary>
    ''' Key of the book chosen in dcLogBooks; it is set only in dcLogBooks_SelectedIndexChanged and
    ''' is sent as LBID with every read and write.
    ''' </summary>
    Private mi_LBID As Integer = -1
    ''' <summary>
    ''' EntryNum of the entry being edited; -1 means none is chosen or a new one is being typed,
    ''' which makes btnLBESave add a grid row instead of updating one, and makes CurrentLBE return
    ''' Nothing.
    ''' </summary>
    Private mi_LBEEntryNum As Integer = -1
    ''' <summary>
    ''' Book and entry named by the last image-adding notice; p_LoadThumbnails resets both to -1, so
    ''' btnRefresh is offered only until the images have been reloaded.
    ''' </summary>
    Private mi_LBID_Refresh As Integer = -1
    Private mi_EntryNum_Refresh As Integer = -1
    ''' <summary>
    ''' Grid row of the current entry, which btnLBESave updates in place.
    ''' </summary>
    Private mi_LBERow As Integer
    ''' <summary>
    ''' Index and ImageNum of the thumbnail last right-clicked, kept for the context menu handlers.
    ''' </summary>
    Private mi_ImageIdx As Integer
    Private mi_ImageNum As Integer

    ''' <summary>
    ''' These positions must follow the AddColumn order in frmAdventureLog_Load. Column 0 is
    ''' zero-width, so EntryNum is held in the grid without being seen.
    ''' </summary>
    Private Const mci_colIdx_LBE_EntryNum As Integer = 0
    Private Const mci_colIdx_LBE_Title As Integer = 1
    Private Const mci_colIdx_LBE_When As Integer = 2
    Private Const mci_colIdx_LBE_Notes As Integer = 3

    Public Sub New()
        MyBase.New(True, True)
        ' The data layer made here is detached and released in the Closing handler.
        me_DAL = New PC_DAL("Software\Conquest\PhotoCat")
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Rebuilds the thumbnail strip from the image list of the current book and entry. Each child
    ''' of the reply's root gives ImageNum, used as the thumbnail key, Thumbnail and RotationAngle.
    ''' The angle goes through CInt, so it must be numeric text.
    ''' </summary>
    Private Sub p_LoadThumbnails()
        Dim _Cursor As System.Windows.Forms.Cursor
        ' The current cursor is kept so it can be put back once loading ends.
        _Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        tnvImages.Clear()

        Dim l_XML_IN As String
        Dim l_XML_OUT As String
        Dim l_XMLDom As XmlDocument

        l_XML_IN = "<Data LBID=""" & mi_LBID & """ EntryNum=""" & mi_LBEEntryNum & """ />"
        l_XML_OUT = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_LBE_Images_List, l_XML_IN)

        l_XMLDom = New XmlDocument
        l_XMLDom.LoadXml(l_XML_OUT)

        If l_XMLDom.ChildNodes(0).ChildNodes.Count > 0 Then
            tnvImages.AutoScroll = False
            For l_Item As Integer = 0 To l_XMLDom.ChildNodes(0).ChildNodes.Count - 1
                tnvImages.AddThumbnail(AF_Utils.GetXMLText(l_XMLDom.ChildNodes(0).ChildNodes(l_Item), "ImageNum", False, "", ""), _
                                    AF_Utils.GetXMLText(l_XMLDom.ChildNodes(0).ChildNodes(l_Item), "Thumbnail", False, "", ""), _
                                    CInt(AF_Utils.GetXMLText(l_XMLDom.ChildNodes(0).ChildNodes(l_Item), "RotationAngle", False, "", "")))
            Next
            tnvImages.AutoScroll = True
        End If
        Me.Cursor = _Cursor
        l_XMLDom = Nothing
        ' Clearing the pending target stops a later GotFocus from offering Refresh for images just
        ' loaded; a new notice for this entry sets it again.
        mi_EntryNum_Refresh = -1
        mi_LBID_Refresh = -1
    End Sub

    ''' <summary>
    ''' Copies the grid's current row into the edit boxes, then reloads the thumbnails. The one When
    ''' cell feeds both pickers: dtpDate shows its date part and dtpTime, switched to a custom
    ''' format in Load, its time.
    ''' </summary>
    Private Sub p_SetEntry()
        mi_LBEEntryNum = dgLBEntries.CellText(-2, mci_colIdx_LBE_EntryNum)
        mi_LBERow = dgLBEntries.SelectedIndex
        txtLBENotes.Text = dgLBEntries.CellText(-2, mci_colIdx_LBE_Notes)
        txtLBETitle.Text = dgLBEntries.CellText(-2, mci_colIdx_LBE_Title)
        dtpDate.Value = CDate(dgLBEntries.CellText(-2, mci_colIdx_LBE_When))
        dtpTime.Value = CDate(dgLBEntries.CellText(-2, mci_colIdx_LBE_When))

        p_LoadThumbnails()
    End Sub

    ''' <summary>
    ''' Describes the current entry as one Data element with LBID, LBName, EntryNum, When and Notes
    ''' attributes. When and Notes are read from the grid cells, not the edit boxes, so text not yet
    ''' saved is not included.
    ''' </summary>
    Public ReadOnly Property CurrentLBE() As XmlDocument
        Get
            Dim l_LBEDoc As XmlDocument = Nothing
            If mi_LBEEntryNum <> -1 Then
                l_LBEDoc = New XmlDocument
                l_LBEDoc.LoadXml("<Data />")
                AF_Utils.SetXMLAttribute(l_LBEDoc.ChildNodes(0), "LBID", mi_LBID)
                AF_Utils.SetXMLAttribute(l_LBEDoc.ChildNodes(0), "LBName", CStr(dcLogBooks.ItemData("Name", -1)))
                AF_Utils.SetXMLAttribute(l_LBEDoc.ChildNodes(0), "EntryNum", mi_LBEEntryNum)
                AF_Utils.SetXMLAttribute(l_LBEDoc.ChildNodes(0), "When", dgLBEntries.CellText(-2, mci_colIdx_LBE_When))
                AF_Utils.SetXMLAttribute(l_LBEDoc.ChildNodes(0), "Notes", dgLBEntries.CellText(-2, mci_colIdx_LBE_Notes))
            End If
            CurrentLBE = l_LBEDoc
            l_LBEDoc = Nothing
        End Get
    End Property

    ''' <summary>
    ''' Only message 11 is acted on. It records which entry changed and offers Refresh at once if
    ''' that entry is on screen, as GotFocus does (which may never fire on an MDI child). Nothing is
    ''' reloaded here. Params that fail to parse leave l_XMLDoc empty.
    ''' </summary>
    Public Overrides Sub Notify(ByRef e_Msg As AppFrame.AF_Notify)
        Dim l_XMLDoc As New XmlDocument

        Try
            l_XMLDoc.LoadXml(e_Msg.Params)
        Catch
            'Do nothing - just trap the error
        End Try

        Select Case e_Msg.Message
            Case PC_Main.PC_NotifyMessages.PC_NM_LBE_AddingImage
                mi_LBID_Refresh = CInt(AF_Utils.GetXMLText(l_XMLDoc.ChildNodes(0), "LBID", True, "", ""))
                mi_EntryNum_Refresh = CInt(AF_Utils.GetXMLText(l_XMLDoc.ChildNodes(0), "EntryNum", True, "", ""))
                If mi_EntryNum_Refresh = mi_LBEEntryNum And mi_LBID_Refresh = mi_LBID Then btnRefresh.Visible = True
        End Select
    End Sub

    ''' <summary>
    ''' After Detach the form holds no data layer, so no read or write can follow the close.
    ''' </summary>
    Private Sub frmAdventureLog_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        'Release object references for shutdown
        me_DAL.Detach()
        me_DAL = Nothing
    End Sub

    ''' <summary>
    ''' Reports activation to the Controller, then offers Refresh if a notice for the entry now on
    ''' screen arrived while the form was not focused.
    ''' </summary>
    Private Sub frmAdventureLog_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        Dim l_Msg As New AF_Notify(Me, Me)

        l_Msg.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_FormActivated
        Controller.Notify(l_Msg)

        l_Msg = Nothing

        If mi_EntryNum_Refresh = mi_LBEEntryNum And mi_LBID_Refresh = mi_LBID Then
            btnRefresh.Visible = True
        End If
    End Sub

    Private Sub frmAdventureLog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim l_Msg As New AF_Notify(Me, Me)
        Dim _XML_OUT As String

        ' The Controller answers through the same message object, returning the size in pObject,
        ' which is then applied to the form.
        l_Msg.Message = AppFrame.AF_Notify.AF_NotifyMessages.AF_NM_GetWindowSize
        Controller.Notify(l_Msg)

        Me.Size = l_Msg.pObject

        ' The last argument of each column names the XML attribute it binds to, so replies from
        ' the entry list and entry save fill the grid by those names.
        dgLBEntries.AddColumn(0, "", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "EntryNum", "")
        dgLBEntries.AddColumn(100, "Title", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "Title", "")
        ' This display pattern matches the text btnLBESave builds from the pickers, so a saved
        ' value and a reloaded one look the same.
        dgLBEntries.AddColumn(120, "When", "dd MMM yyyy HH:mm", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "EntryDate", "")
        dgLBEntries.AddColumn(319, "Notes", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "Notes", "")

        _XML_OUT = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_LB_List, "")
        ' The book list fills the combo, shown by Name; each item also carries the LBID read on
        ' selection.
        dcLogBooks.LoadFromXML(_XML_OUT, "Name", False)

        btnOK.Visible = False
        dtpTime.Format = DateTimePickerFormat.Custom
    End Sub

    ''' <summary>
    ''' Only a right click is handled, by opening the image menu at the click point.
    ''' </summary>
    Private Sub tnvImages_ThumbnailClicked(ByVal sender As DataImage.ThumbnailViewer, ByVal e As DataImage.ThumbnailViewer.TNVClickEventArgs) Handles tnvImages.ThumbnailClicked
        'Set the module level variables to allow the menu handlers to pick up the correct image
        If e.Button = MouseButtons.Right Then
            mi_ImageIdx = e.Index
            ' The key is the ImageNum text given to AddThumbnail in p_LoadThumbnails.
            mi_ImageNum = CInt(e.Key)
            mnuRClick_0.Show(sender, New Point(e.X, e.Y))
        End If
    End Sub

    ''' <summary>
    ''' Passes the clicked image's number to the main window through the Controller, and does
    ''' nothing when no Controller is set.
    ''' </summary>
    Private Sub mnuShowInMain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuShowInMain.Click
        'Send a message requesting display of this image in the main Photocat window
        Dim l_Notify As AF_Notify

        If Not Controller Is Nothing Then

            l_Notify = New AF_Notify(Me, Me)
            l_Notify.Message = PC_Main.PC_NotifyMessages.PC_NM_SetImageNum
            l_Notify.Params = "<Data ImageNum=""" & mi_ImageNum & """ />"

            Controller.Notify(l_Notify)
            l_Notify = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The thumbnail is removed by its index, then the write is sent by ImageNum. Errors from the
    ''' write are dropped, so the thumbnail stays gone even if the write fails.
    ''' </summary>
    Private Sub mnuImageRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuImageRemove.Click
        'Remove this image from the collection
        tnvImages.RemoveThumbnail(mi_ImageIdx)
        'Write the request to the data layer
        Dim l_XML_IN As String
        Dim l_XML_OUT As String

        l_XML_IN = "<Data LBID=""" & mi_LBID & """ EntryNum=""" & mi_LBEEntryNum _
        & """ ImageNum=""" & mi_ImageNum & """ />"


        Try
            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_LBE_Image_Remove, l_XML_IN, l_XML_OUT, Nothing)
        Catch ex As Exception
            'Ignore any errors
        End Try
    End Sub

    ''' <summary>
    ''' After confirmation, deletes the chosen book, clears the grid and strip and removes the combo
    ''' item. The same index is then chosen if it still exists, otherwise the one before it. With
    ''' three books, deleting index 2 selects index 1, while deleting index 0 selects index 0, the
    ''' book that followed it. Deleting the only book leaves nothing chosen, and mi_LBID keeps the
    ''' removed key.
    ''' </summary>
    Private Sub btnLBDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLBDelete.Click
        Dim l_ConfirmMsg As String
        Dim l_XML_IN As String
        Dim l_XML_OUT As String
        Dim l_Sel_Idx As Integer

        l_ConfirmMsg = "This will remove all log book entries and all image attachments for Log Book:" _
            & Chr(13) & dcLogBooks.ItemData("Name", -1) & Chr(13) & Chr(13) _
            & "Images themselves will not be deleted." & Chr(13) & Chr(13) _
            & "Are you sure you want to proceed?"

        If MessageBox.Show(l_ConfirmMsg, "Delete Log Book", MessageBoxButtons.YesNo) = DialogResult.Yes Then

            l_XML_IN = "<Data LBID=""" & mi_LBID & """ />"

            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_LB_Remove, l_XML_IN, l_XML_OUT, Nothing)
            tnvImages.Clear()
            dgLBEntries.Clear()

            l_Sel_Idx = dcLogBooks.SelectedIndex
            dcLogBooks.RemoveItem(dcLogBooks.SelectedIndex)
            If dcLogBooks.Count > 0 Then
                If dcLogBooks.Count > l_Sel_Idx Then
                    dcLogBooks.SelectedIndex = l_Sel_Idx
                Else
                    dcLogBooks.SelectedIndex = l_Sel_Idx - 1
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Asks for a name, creates the book and makes the new combo item current by scrolling to that
    ''' name.
    ''' </summary>
    Private Sub btnLBNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLBNew.Click
        Dim l_Inputbox As AppFrame.AF_InputBox
        Dim l_XMLDoc As XmlDocument
        Dim l_XML_OUT As String

        l_Inputbox = New AppFrame.AF_InputBox("Enter name for new Photo-shoot")

        If l_Inputbox.ShowDialog() = DialogResult.OK Then
            l_XMLDoc = New XmlDocument
            l_XMLDoc.LoadXml("<Data />")

            ' LBID -1 asks write 50 to create a log book. btnSaveS uses the same write with the
            ' real LBID. The root of the reply is added to the combo as the new item, unless the
            ' reply is the refusal of a duplicate name (a row-less <Data LBID="-1" />).
            AF_Utils.SetXMLAttribute(l_XMLDoc.ChildNodes(0), "LBID", -1)
            AF_Utils.SetXMLAttribute(l_XMLDoc.ChildNodes(0), "Name", l_Inputbox.InputText)
            AF_Utils.SetXMLAttribute(l_XMLDoc.ChildNodes(0), "Notes", "")

            me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_LB_Save, l_XMLDoc.ChildNodes(0).OuterXml, l_XML_OUT, Nothing)

            l_XMLDoc.LoadXml(l_XML_OUT)
            If l_XMLDoc.ChildNodes(0).HasChildNodes Then
                dcLogBooks.AddItem(l_XMLDoc.ChildNodes(0).InnerXml, -1, "Name", False)
                dcLogBooks.ScrollTo("Name", l_Inputbox.InputText)
            End If

            'Also need to clear down the LBE section too for the new log book selection
            mi_LBEEntryNum = -1
            txtLBENotes.Text = ""

        End If
        l_Inputbox.Dispose()
        l_Inputbox = Nothing
    End Sub

    ''' <summary>
    ''' The grid row and the strip are cleared before the delete is written, using mi_LBEEntryNum,
    ''' which still holds the removed entry. If rows remain, p_SetEntry shows whichever row the grid
    ''' now reports. If none remain, only the notes box is cleared; the title, pickers and entry
    ''' number keep their old values.
    ''' </summary>
    Private Sub btnLBEDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLBEDelete.Click
        Dim l_XML_IN As String
        Dim l_XML_OUT As String
        tnvImages.Clear()
        dgLBEntries.RemoveItem(dgLBEntries.SelectedIndex)
        l_XML_IN = "<Data LBID=""" & mi_LBID & """ EntryNum=""" & mi_LBEEntryNum & """ />"
        me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_LBE_Remove, l_XML_IN, l_XML_OUT, Nothing)

        If dgLBEntries.Rows > 0 Then
            p_SetEntry()
        Else
            txtLBENotes.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Only the entry number and text boxes are reset; the pickers keep their values, and the next
    ''' save adds an entry.
    ''' </summary>
    Private Sub btnLBENew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLBENew.Click
        mi_LBEEntryNum = -1
        txtLBENotes.Text = ""
        txtLBETitle.Text = ""
    End Sub

    ''' <summary>
    ''' Saves the edit boxes as one entry. EntryDate joins dtpDate's date part and dtpTime's time
    ''' part in the grid's "dd MMM yyyy HH:mm" pattern.
    ''' </summary>
    Private Sub btnLBESave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLBESave.Click
        Dim l_XML_OUT As String
        Dim l_DateTime As Object
        Dim l_DocXML As XmlDocument

        l_DateTime = dtpDate.Value.ToString("dd MMM yyyy") & " " & dtpTime.Value.ToString("HH:mm")

        l_DocXML = New XmlDocument
        l_DocXML.LoadXml("<Data />")
        AF_Utils.SetXMLAttribute(l_DocXML.ChildNodes(0), "LBID", mi_LBID)
        AF_Utils.SetXMLAttribute(l_DocXML.ChildNodes(0), "EntryNum", mi_LBEEntryNum)
        AF_Utils.SetXMLAttribute(l_DocXML.ChildNodes(0), "Title", txtLBETitle.Text)
        AF_Utils.SetXMLAttribute(l_DocXML.ChildNodes(0), "EntryDate", l_DateTime)
        AF_Utils.SetXMLAttribute(l_DocXML.ChildNodes(0), "Notes", txtLBENotes.Text)

        ' InnerXml of a document holding only the root is that root element's markup.
        me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_LBE_Save, l_DocXML.InnerXml, l_XML_OUT, Nothing)

        ' For a new entry, the reply's attributes become a new last row. Selecting that row and
        ' calling p_SetEntry reads the assigned EntryNum back, so later saves update it.
        If mi_LBEEntryNum = -1 Then
            dgLBEntries.AddItem(l_XML_OUT, DataGrid.DataGrid.DG_ItemStructure.DG_IS_XML_Attributes, DataGrid.DataGrid.DG_ItemStatus.DG_IS_NoChange, True)
            dgLBEntries.SelectedIndex = dgLBEntries.Rows - 1
            p_SetEntry()
        Else
            ' An existing entry is updated in place at mi_LBERow (the row p_SetEntry last set)
            ' rather than reloaded.
            dgLBEntries.CellText(mi_LBERow, mci_colIdx_LBE_Notes) = txtLBENotes.Text
            dgLBEntries.CellText(mi_LBERow, mci_colIdx_LBE_When) = l_DateTime
            dgLBEntries.CellText(mi_LBERow, mci_colIdx_LBE_Title) = txtLBETitle.Text
            If dgLBEntries.SelectedIndex = -1 Then
                dgLBEntries.SelectedIndex = mi_LBERow
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reloads the images of the entry on screen and hides the button until another matching notice
    ''' arrives.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        p_LoadThumbnails()
        btnRefresh.Visible = False
    End Sub

    Private Sub btnSaveS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveS.Click
        Dim l_XML_OUT As String = ""
        Dim l_XMLDoc As New XmlDocument

        l_XMLDoc.LoadXml("<Data />")

        AF_Utils.SetXMLAttribute(l_XMLDoc.ChildNodes(0), "LBID", mi_LBID)
        AF_Utils.SetXMLAttribute(l_XMLDoc.ChildNodes(0), "Name", txtPSName.Text)
        AF_Utils.SetXMLAttribute(l_XMLDoc.ChildNodes(0), "Notes", txtNotes.Text)

        ' Only the Name is pushed back into the combo item, and not when the write refused it as
        ' a duplicate (LBID -1). Notes are kept on the server and reread on the next selection.
        me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_LB_Save, l_XMLDoc.OuterXml, l_XML_OUT, Nothing)
        l_XMLDoc.LoadXml(l_XML_OUT)
        If AF_Utils.GetXMLText(l_XMLDoc.ChildNodes(0), "LBID", True, "", "") <> "-1" Then dcLogBooks.ItemData("Name", -1) = txtPSName.Text
    End Sub

    ''' <summary>
    ''' Loads the chosen book's name and notes and titles the group boxes with the name. It then
    ''' fills the grid with the book's entries and resets the current entry. The first row is then
    ''' shown through p_SetEntry; if there is none, only the strip is cleared, and the title and
    ''' pickers keep their earlier values.
    ''' </summary>
    Private Sub dcLogBooks_SelectedIndexChanged(ByVal sender As DataCombo.DataCombo, ByVal e As System.EventArgs) Handles dcLogBooks.SelectedIndexChanged
        Dim l_XMLDoc As New XmlDocument
        Dim l_XML_IN As String
        Dim l_XML_OUT As String
        Dim l_Name As String

        mi_LBID = dcLogBooks.ItemData("LBID", -1)
        'Load up the name / notes given the LBID (every Ps will have one)
        l_XML_IN = "<Data LBID=""" & mi_LBID & """ />"
        l_XMLDoc.LoadXml(me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_LB_Read, l_XML_IN))
        l_Name = AF_Utils.GetXMLText(l_XMLDoc.ChildNodes(0).ChildNodes(0), "Name", False, "", "")
        txtPSName.Text = l_Name
        txtNotes.Text = AF_Utils.GetXMLText(l_XMLDoc.ChildNodes(0).ChildNodes(0), "Notes", False, "", "")

        'Adjust group box titles accordingly
        gbLBSummary.Text = l_Name & " Summary"
        gbLBDetails.Text = l_Name & " Details"

        'Load up the grid the all the LBEs having a LBID equal to the one just selected
        l_XML_OUT = me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_LBE_List, l_XML_IN)
        dgLBEntries.LoadXML(l_XML_OUT, "", True, False)

        'Clears the LBEntries currently being edited
        mi_LBEEntryNum = -1
        txtLBENotes.Text = ""

        If dgLBEntries.Rows > 0 Then
            dgLBEntries.SelectedIndex = 0
            p_SetEntry()
        Else
            tnvImages.Clear()
        End If
    End Sub

    Private Sub dgLBEntries_Click(ByVal sender As DataGrid.DataGrid, ByVal e As DataGrid.DataGrid.ClickEventArgs) Handles dgLBEntries.Click
        ' The clicked row is reloaded only when its EntryNum differs from the current one, so
        ' clicking the row already shown does not reread its images. The row index is updated
        ' either way.
        If dgLBEntries.CellText(-2, mci_colIdx_LBE_EntryNum) <> mi_LBEEntryNum Then
            p_SetEntry()
        End If
        mi_LBERow = dgLBEntries.SelectedIndex
    End Sub

    Private Sub dgLBEntries_AfterSelectionChange(ByVal sender As DataGrid.DataGrid, ByVal e As DataGrid.DataGrid.SelectionChangeEventArgs) Handles dgLBEntries.AfterSelectionChange
    End Sub

End Class
