' Shows one image's release-detail entries in a grid and lets the user add, edit and delete them,
' reading and writing through the data-access object by process identifier. LoadDetails must run
' first: it fills the image number and title and loads the list. mi_CopyNum holds the copy number
' shown in the edit boxes, with -1 meaning an unsaved new entry, and mi_RDRow remembers the grid
' row being edited so Save can update it. Clicking a row copies it into the boxes, New clears
' them, Save sends XML and adopts the returned copy number, and Delete removes the selected row.
Imports System.Data.SqlClient
Imports AppFrame.AF_DAL
Imports System.Xml
Imports System.ComponentModel
Imports AppFrame.AF_Utils

Public Class frmReleaseDetails
    Private WithEvents me_DAL As New PC_DAL("Software\Conquest\PhotoCat")

    Private mi_CopyNum As Integer = -1, mi_RDRow As Integer = -1
    ''' <summary>
    ''' These indexes must match the order in which LoadDetails adds the columns.
    ''' </summary>
    Const mci_colIdx_RD_CopyNum As Integer = 0, mci_colidx_RD_Notes As Integer = 1

    Public Sub New()
        MyBase.New(False, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub p_SetEntry()
        ' Setting mi_CopyNum to the row's number makes the next Save an edit rather than an
        ' addition.
        mi_CopyNum = CInt(dgReleaseDetails.CellText(-2, mci_colIdx_RD_CopyNum))
        txtCopyNum.Text = CStr(mi_CopyNum)
        txtNotes.Text = dgReleaseDetails.CellText(-2, mci_colidx_RD_Notes)
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim ls_xml As String, ls_response As String
        Dim lc_connectionDetails As AppFrame.AF_DAL.clsConnectionDetails

        ' The copy number is read from the selected grid row before that row is removed.
        ls_xml = "<Data ImageNum=""" + txtINum.Text + """ CopyNum=""" + CStr(CInt(dgReleaseDetails.CellText(-2, mci_colIdx_RD_CopyNum))) + """ />"

        ' The row leaves the grid before the data-side removal is requested.
        dgReleaseDetails.RemoveItem(dgReleaseDetails.SelectedIndex)

        me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_RD_Remove, ls_xml, ls_response, lc_connectionDetails)
        ' Once the row is removed, the edit boxes show whichever row CellText now addresses, or
        ' are blanked when no rows remain.
        If dgReleaseDetails.Rows > 0 Then
            p_SetEntry()
        Else
            txtNotes.Text = ""
            txtCopyNum.Text = ""
        End If
        mi_RDRow = dgReleaseDetails.SelectedIndex
    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        ' -1 marks the next Save as a new addition.
        mi_CopyNum = -1

        txtCopyNum.Text = ""
        txtNotes.Text = ""
        txtNotes.Focus()
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim xmlDoc As New XmlDocument
        Dim ln_CopyNumElement As XmlElement
        Dim ls_response As String
        Dim lc_connectionDetails As AppFrame.AF_DAL.clsConnectionDetails, lxmlDoc_response As XmlDocument
        Dim lb_NewAddition As Boolean

        ' This is captured before the response overwrites mi_CopyNum.
        lb_NewAddition = (mi_CopyNum = -1)

        ' For image 12 as a new entry, this builds <Data
        ' ImageNum="12"><CopyNum>-1</CopyNum><Notes>…</Notes></Data>. Copy number and notes go in
        ' as child elements, while Delete sends them as attributes.
        xmlDoc.LoadXml("<Data />")
        SetXMLAttribute(xmlDoc.ChildNodes(0), "ImageNum", txtINum.Text)
        ln_CopyNumElement = xmlDoc.CreateElement("CopyNum")
        ln_CopyNumElement.InnerText = CStr(mi_CopyNum)
        xmlDoc.ChildNodes(0).AppendChild(ln_CopyNumElement)
        ln_CopyNumElement = Nothing
        ln_CopyNumElement = xmlDoc.CreateElement("Notes")
        ln_CopyNumElement.InnerText = txtNotes.Text
        xmlDoc.ChildNodes(0).AppendChild(ln_CopyNumElement)
        ln_CopyNumElement = Nothing

        me_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_RD_Save, xmlDoc.OuterXml, ls_response, lc_connectionDetails)

        lxmlDoc_response = New XmlDocument
        lxmlDoc_response.LoadXml(ls_response)
        ' A returned copy number of -1 leaves the grid untouched.
        mi_CopyNum = CInt(AppFrame.AF_Utils.GetXMLText(lxmlDoc_response.ChildNodes(0), "CopyNum", True, "", ""))

        'Update Dg appropriately
        If mi_CopyNum <> -1 Then
            If lb_NewAddition Then
                ' The request node, now holding the assigned number in place of -1, becomes the
                ' new last grid row and is then selected.
                xmlDoc.ChildNodes(0).SelectSingleNode("CopyNum").InnerText = CStr(mi_CopyNum)
                dgReleaseDetails.AddItem(xmlDoc.ChildNodes(0).OuterXml, DataGrid.DataGrid.DG_ItemStructure.DG_IS_XML_Nodes, DataGrid.DataGrid.DG_ItemStatus.DG_IS_NoChange, True)
                dgReleaseDetails.SelectedIndex = dgReleaseDetails.Rows - 1
                mi_RDRow = dgReleaseDetails.SelectedIndex
                p_SetEntry()
            Else
                ' For an edit, only the Notes cell of the remembered row changes. The row is
                ' reselected if the selection was lost.
                dgReleaseDetails.CellText(mi_RDRow, mci_colidx_RD_Notes) = txtNotes.Text
                If dgReleaseDetails.SelectedIndex = -1 Then dgReleaseDetails.SelectedIndex = mi_RDRow
            End If
        End If
    End Sub

    Private Sub dgReleaseDetails_Click(ByVal sender As DataGrid.DataGrid, ByVal e As DataGrid.DataGrid.ClickEventArgs) Handles dgReleaseDetails.Click
        ' The boxes are refilled only when a different copy is clicked, so text typed for the
        ' current copy is kept.
        If CDbl(dgReleaseDetails.CellText(-2, mci_colIdx_RD_CopyNum)) <> mi_CopyNum Then p_SetEntry()
        mi_RDRow = dgReleaseDetails.SelectedIndex
    End Sub

    Private Sub frmReleaseDetails_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

    Private Sub frmReleaseDetails_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        btnOK.Visible = False
    End Sub

    Public Sub LoadDetails(ByVal ImageNum As Integer, ByVal Title As String)
        Dim ls_xml As String

        ' Columns are added only on the first load, so repeated calls don't duplicate them. Their
        ' CopyNum and Notes keys match the element names that Save builds.
        If dgReleaseDetails.Cols = 0 Then
            'Set linkages
            dgReleaseDetails.AddColumn(60, "Copy #", "", System.Windows.Forms.HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "CopyNum", "")
            dgReleaseDetails.AddColumn(600, "Notes", "", System.Windows.Forms.HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "Notes", "")
        End If

        txtINum.Text = CStr(ImageNum)
        txtTitle.Text = Title

        ls_xml = "<Data ImageNum=""" + CStr(ImageNum) + """ />"
        dgReleaseDetails.LoadXML(me_DAL.DataRead(PC_DAL.PC_ProcessIdentifiers.PC_PI_RD_List, ls_xml), "", True, False)
    End Sub
End Class
