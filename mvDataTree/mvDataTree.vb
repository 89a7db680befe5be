' A composite control that places a data tree above a grid and keeps a list of tree nodes the user
' has picked, two picks per grid row. me_xmlData mirrors the grid as XML: each Row holds ID1/Text1
' and ID2/Text2, plus an Index. An ID of -1 marks an empty slot. Picking a node fills the first
' empty slot or adds a new row, and removal clears a slot. Deletions and label edits in the tree
' are pushed into both the grid and the mirror, so the two must always be changed together.
Option Explicit On 

Imports AppFrame.AF_Utils

<ComponentModel.LicenseProvider(GetType(PeldeRex.ConquestLicenseProvider))> Partial Public Class mvDataTree
    Inherits PeldeRex.VALTETIAControl

#Region "   Declarations"
    ''' <summary>
    ''' Lower bounds enforced in mvDataTree_Resize, so the control never shrinks below 150 by 150
    ''' pixels.
    ''' </summary>
    Const mci_MinWidth As Integer = 150
    Const mci_MinHeight As Integer = 150
    ''' <summary>
    ''' Grid column layout created by LoadTree: hidden ID and visible text for the first pick, then
    ''' the same for the second. CellText calls below use these indexes as literals.
    ''' </summary>
    Const mci_colIdx_ID1 As Integer = 0
    Const mci_colIdx_Text1 As Integer = 1
    Const mci_colIdx_ID2 As Integer = 2
    Const mci_colIdx_Text2 As Integer = 3

    Private me_Licence As PeldeRex.ConquestLicenseProvider.ConquestLicence
    ''' <summary>
    ''' Element names read from each item in LoadSelected; they are only set by LoadTree, so
    ''' LoadTree must run first.
    ''' </summary>
    Private ms_IDField As String
    Private ms_TextField As String
    ''' <summary>
    ''' XML mirror of the grid, searched by ID to find a node's row and slot; its first child is the
    ''' root holding the Row elements.
    ''' </summary>
    Private me_xmlData As System.Xml.XmlDocument = New System.Xml.XmlDocument()
    ''' <summary>
    ''' Share of the control's height given to the grid, kept within 0 to 100 by GridPercentage.
    ''' </summary>
    Private mi_GridPercentage As Integer = 30
#End Region

    Public Sub New()
        MyBase.New()

        With CType(Me, PeldeRex.RegInfo)
            .ApplicationNumber = Convert.ToUInt32(11)
            .CheckDate = Now
        End With
        ' LicenseManager.Validate throws when no valid licence is granted, so a failed check stops
        ' construction before any child controls are created.
        Me.me_Licence = CType(System.ComponentModel.LicenseManager.Validate(GetType(mvDataTree), Me), PeldeRex.ConquestLicenseProvider.ConquestLicence)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region "   Private"
    ''' <summary>
    ''' i_Col is a text column (1 or 3), and the ID sits in the column to its left. Clears the slot
    ''' holding that ID in both the mirror and the grid. The row is dropped only once both slots are
    ''' -1; for example, removing 7 from row 5|7 leaves 5|-1, and then removing 5 deletes the row.
    ''' </summary>
    Private Sub p_RemoveSelected(ByVal i_Row As Integer, ByVal i_Col As Integer)
        Dim s_ItemID As String = dgMain.CellText(i_Row, i_Col - 1)

        Dim xn_ID1, xn_ID2 As System.Xml.XmlNode
        Dim xe_Row As System.Xml.XmlNode = me_xmlData.ChildNodes(0).SelectSingleNode("Row[ID1='" & s_ItemID & "' or ID2='" & s_ItemID & "']")

        xn_ID1 = xe_Row.SelectSingleNode("ID1")
        xn_ID2 = xe_Row.SelectSingleNode("ID2")
        If xn_ID1.InnerText = s_ItemID Then
            xn_ID1.InnerText = "-1"
            xe_Row.SelectSingleNode("Text1").InnerText = ""
        Else
            xn_ID2.InnerText = "-1"
            xe_Row.SelectSingleNode("Text2").InnerText = ""
        End If
        ' Both IDs are tested after clearing, so the row goes only when the other slot was already
        ' empty.
        If xn_ID1.InnerText = "-1" And xn_ID2.InnerText = "-1" Then
            me_xmlData.ChildNodes(0).RemoveChild(xe_Row)
            dgMain.RemoveItem(i_Row)
            '   - Update me_xmlData
            Me.me_xmlData = Nothing
            ' Rows below the removed one shift up, so the mirror is regenerated from the grid
            ' rather than patched.
            Me.me_xmlData = Me.dgMain.GetXML(-1)
        Else
            dgMain.CellText(i_Row, i_Col - 1) = -1
            dgMain.CellText(i_Row, i_Col) = ""
        End If
        xe_Row = Nothing
        xn_ID1 = Nothing
        xn_ID2 = Nothing
    End Sub
    Private Sub p_Resize()
        Dim i_GridHt As Integer
        ' Example: a height of 400 at 30% gives a 120-pixel grid docked at y=280 and a 280-pixel
        ' tree above it.
        i_GridHt = CInt(Me.Height * mi_GridPercentage / 100)
        dtMain.Size = New Drawing.Size(Me.Width, Me.Size.Height - i_GridHt)
        dgMain.Size = New Drawing.Size(Me.Width, i_GridHt)
        dgMain.Location = New Point(0, Me.Size.Height - i_GridHt)
    End Sub
#End Region

#Region "   Events"
    Private Sub dgMain_Click(ByVal sender As DataGrid.DataGrid, ByVal e As DataGrid.DataGrid.ClickEventArgs) Handles dgMain.Click
        Dim s_ItemID As String

        ' The menu appears only on a right-click over a filled slot; an ID of -1 means the cell is
        ' empty and there is nothing to remove.
        If e.Button = MouseButtons.Right Then
            s_ItemID = dgMain.CellText(-2, dgMain.SelectedCol - 1)
            If s_ItemID <> "-1" Then
                Me.mnuRemove.Text = "Remove """ & dgMain.CellText(-2, -2) & """"
                Me.mnuRClick_0.Show(sender, New System.Drawing.Point(e.X, e.Y))
            End If
        End If
    End Sub
    Public Event AfterNodeDelete(ByVal sender As mvDataTree, ByVal e As DataTree.DataTree.DeleteNodeEventArgs)
    ''' <summary>
    ''' Relayed unchanged; grid cleanup for deleted nodes happens in the Before handlers.
    ''' </summary>
    Private Sub dtMain_AfterNodeDelete(ByVal sender As DataTree.DataTree, ByVal e As DataTree.DataTree.DeleteNodeEventArgs) Handles dtMain.AfterNodeDelete
        RaiseEvent AfterNodeDelete(Me, e)
    End Sub
    ''' <summary>
    ''' Only nodes already picked have a Row; the new label is copied into the matching slot's text
    ''' in both the mirror and the grid row at Index.
    ''' </summary>
    Private Sub dtMain_AfterLabelChange(ByVal sender As DataTree.DataTree, ByVal e As DataTree.DataTree.LabelChangeEventArgs) Handles dtMain.AfterLabelChange
        Dim xe_Row As System.Xml.XmlNode = Me.me_xmlData.ChildNodes(0).SelectSingleNode("Row[ID1='" & CStr(e.ID) & "' or ID2='" & CStr(e.ID) & "']")
        If Not xe_Row Is Nothing Then
            Dim xn_ID1, xn_ID2 As System.Xml.XmlNode
            xn_ID1 = xe_Row.SelectSingleNode("ID1")
            xn_ID2 = xe_Row.SelectSingleNode("ID2")
            If xn_ID1.InnerText = e.ID Then
                xe_Row.SelectSingleNode("Text1").InnerText = e.Text
                dgMain.CellText(CInt(AppFrame.AF_Utils.GetXMLText(xe_Row, "Index", True)), 1) = e.Text
            Else
                xe_Row.SelectSingleNode("Text2").InnerText = e.Text
                dgMain.CellText(CInt(AppFrame.AF_Utils.GetXMLText(xe_Row, "Index", True)), 3) = e.Text
            End If
            xe_Row = Nothing
            xn_ID1 = Nothing
            xn_ID2 = Nothing
        End If
    End Sub
    Public Event BeforeNodeDelete(ByVal sender As mvDataTree, ByVal e As DataTree.DataTree.DeleteNodeEventArgs)
    Private Sub dtMain_BeforeNodeDelete(ByVal sender As DataTree.DataTree, ByVal e As DataTree.DataTree.DeleteNodeEventArgs) Handles dtMain.BeforeNodeDelete
        Dim xd As System.Xml.XmlDocument
        Dim xe As System.Xml.XmlNode
        Dim s1, s2 As String
        Dim i_Row, i_RowCount As Integer

        ' Listeners get the first chance to set Cancel; the grid is pruned only if the deletion
        ' goes ahead.
        RaiseEvent BeforeNodeDelete(Me, e)
        If Not e.Cancel Then
            xd = New Xml.XmlDocument
            xd.LoadXml(e.SubIDsXML)

            ' Each grid row is checked against the deleted IDs in SubIDsXML, and any slot found
            ' there is cleared. s1 and s2 are read before any removal, so a row with both IDs
            ' listed loses slot 1 and then slot 2. The row disappears only at that second removal,
            ' because s2 is not -1.
            i_Row = 0
            i_RowCount = dgMain.Rows
            While i_Row < i_RowCount
                s1 = dgMain.CellText(i_Row, 0)
                s2 = dgMain.CellText(i_Row, 2)
                If CDbl(s1) <> -1 Then
                    xe = xd.ChildNodes(0).SelectSingleNode("Data[ID='" & s1 & "']")
                    If Not xe Is Nothing Then
                        p_RemoveSelected(i_Row, 1)
                    End If
                End If
                If CDbl(s2) <> -1 Then
                    xe = xd.ChildNodes(0).SelectSingleNode("Data[ID='" & s2 & "']")
                    If Not xe Is Nothing Then
                        p_RemoveSelected(i_Row, 3)
                    End If
                End If
                ' When a row was removed, later rows shift up, so the same index is checked again
                ' and the bound shrinks. With 3 rows and row 0 removed, the loop stays at 0 with a
                ' bound of 2.
                If i_RowCount > dgMain.Rows Then
                    i_RowCount -= 1
                Else
                    i_Row += 1
                End If
            End While
        End If
    End Sub
    Public Event BeforeSubTreeDelete(ByVal sender As mvDataTree, ByVal e As DataTree.DataTree.DeleteSubTreeEventArgs)
    Private Sub dtMain_BeforeSubTreeDelete(ByVal sender As DataTree.DataTree, ByVal e As DataTree.DataTree.DeleteSubTreeEventArgs) Handles dtMain.BeforeSubTreeDelete
        Dim xd As System.Xml.XmlDocument
        Dim xe As System.Xml.XmlNode
        Dim s1, s2 As String
        Dim i_Row, i_RowCount As Integer

        ' Same pruning as dtMain_BeforeNodeDelete, applied to the IDs of the whole subtree being
        ' deleted.
        RaiseEvent BeforeSubTreeDelete(Me, e)
        If Not e.Cancel Then
            xd = New Xml.XmlDocument
            xd.LoadXml(e.SubIDsXML)

            i_Row = 0
            i_RowCount = dgMain.Rows
            While i_Row < i_RowCount
                s1 = dgMain.CellText(i_Row, 0)
                s2 = dgMain.CellText(i_Row, 2)
                If CDbl(s1) <> -1 Then
                    xe = xd.ChildNodes(0).SelectSingleNode("Data[ID='" & s1 & "']")
                    If Not xe Is Nothing Then
                        p_RemoveSelected(i_Row, 1)
                    End If
                End If
                If CDbl(s2) <> -1 Then
                    xe = xd.ChildNodes(0).SelectSingleNode("Data[ID='" & s2 & "']")
                    If Not xe Is Nothing Then
                        p_RemoveSelected(i_Row, 3)
                    End If
                End If
                If i_RowCount > dgMain.Rows Then
                    i_RowCount -= 1
                Else
                    i_Row += 1
                End If
            End While
        End If
    End Sub
    Public Event BeforeTreeDelete(ByVal sender As mvDataTree, ByVal e As DataTree.DataTree.DeleteSubTreeEventArgs)
    ''' <summary>
    ''' Only relayed; the grid is not pruned here. Delete clears the selection itself after a
    ''' successful tree delete.
    ''' </summary>
    Private Sub dtMain_BeforeTreeDelete(ByVal sender As DataTree.DataTree, ByVal e As DataTree.DataTree.DeleteSubTreeEventArgs) Handles dtMain.BeforeTreeDelete
        RaiseEvent BeforeTreeDelete(Me, e)
    End Sub
    Private Sub dtMain_Selected(ByVal sender As DataTree.DataTree, ByVal e As DataTree.DataTree.SelectNodeEventArgs) Handles dtMain.Selected
        Dim xe_Selected As System.Xml.XmlNode = Nothing
        ' An ID already in any slot is rejected with a message, so each node appears at most once
        ' in the list.
        If Me.me_xmlData.ChildNodes.Count > 0 Then
            xe_Selected = Me.me_xmlData.ChildNodes(0).SelectSingleNode("Row[ID1='" & CStr(e.ID) & "' or ID2='" & CStr(e.ID) & "']")
        End If
        If Not xe_Selected Is Nothing Then
            MessageBox.Show("""" & e.Text & """ is already included.", "Include " & Me.dtMain.NodeName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            Dim xd_Selected As System.Xml.XmlDocument = Me.dgMain.GetXML(-1)
            ' Rows with an empty slot are looked for first, so gaps left by removals are refilled
            ' before a new row is added.
            Dim xnl_Selected As System.Xml.XmlNodeList = xd_Selected.ChildNodes(0).SelectNodes("Row[ID1='-1' or ID2='-1']")
            If xnl_Selected.Count = 0 Then
                Dim xd_New As New System.Xml.XmlDocument
                ' The text is set through SetXMLAttribute rather than concatenated, so quotes or
                ' markup in a label cannot break the literal.
                xd_New.LoadXml("<Data ID1=""" & CStr(e.ID) & """ Text1=""?"" ID2=""-1"" Text2="""" />")
                AppFrame.AF_Utils.SetXMLAttribute(xd_New.ChildNodes(0), "Text1", e.Text)
                Me.dgMain.AddItem(xd_New.OuterXml, DataGrid.DataGrid.DG_ItemStructure.DG_IS_XML_Attributes)

                ' The new row is always last; its grid XML (including Index) is imported into the
                ' mirror so both stay aligned.
                xd_Selected = Me.dgMain.GetXML(Me.dgMain.Rows - 1)
                xe_Selected = Me.me_xmlData.ImportNode(xd_Selected.ChildNodes(0).ChildNodes(0), True)

                Me.me_xmlData.ChildNodes(0).AppendChild(xe_Selected)

                xd_New = Nothing
            Else
                Dim i_ID_1 As Integer = CInt(AppFrame.AF_Utils.GetXMLText(xnl_Selected.Item(0), "ID1", False))
                Dim i_ID_2 As Integer = CInt(AppFrame.AF_Utils.GetXMLText(xnl_Selected.Item(0), "ID2", False))
                Dim i_Index As Integer = CInt(AppFrame.AF_Utils.GetXMLText(xnl_Selected.Item(0), "Index", True))
                Dim xe_ID As System.Xml.XmlElement

                ' Matching on both IDs picks the mirror Row for that grid row. For example, -1|9
                ' takes the new node in slot 1, and 4|-1 takes it in slot 2.
                xe_Selected = Me.me_xmlData.ChildNodes(0).SelectSingleNode("Row[ID1='" & i_ID_1 & "' and ID2='" & i_ID_2 & "']")
                If i_ID_1 = -1 Then
                    xe_ID = CType(xe_Selected.SelectSingleNode("ID1"), System.Xml.XmlElement)
                    xe_ID.InnerText = CStr(e.ID)
                    xe_ID = CType(xe_Selected.SelectSingleNode("Text1"), System.Xml.XmlElement)
                    xe_ID.InnerText = e.Text

                    Me.dgMain.CellText(i_Index, 0) = CStr(e.ID)
                    Me.dgMain.CellText(i_Index, 1) = e.Text
                Else
                    xe_ID = CType(xe_Selected.SelectSingleNode("ID2"), System.Xml.XmlElement)
                    xe_ID.InnerText = CStr(e.ID)
                    xe_ID = CType(xe_Selected.SelectSingleNode("Text2"), System.Xml.XmlElement)
                    xe_ID.InnerText = e.Text

                    Me.dgMain.CellText(i_Index, 2) = CStr(e.ID)
                    Me.dgMain.CellText(i_Index, 3) = e.Text
                End If
                xe_ID = Nothing
            End If
            xd_Selected = Nothing
            xnl_Selected = Nothing
        End If

    End Sub
    Private Sub mnuRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemove.Click
        ' SelectedCol is passed as the text column; p_RemoveSelected reads the ID from the column
        ' to its left.
        p_RemoveSelected(dgMain.SelectedIndex, dgMain.SelectedCol)
    End Sub
    Private Sub mnuRemoveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemoveAll.Click
        ' Grid and mirror are both reset, so no stale IDs block later picks.
        me_xmlData.LoadXml("<Data />")
        dgMain.Clear()
    End Sub
    Private Sub mvDataTree_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim i_Width As Integer = mci_MinWidth
        Dim i_Height As Integer = mci_MinHeight
        i_Width = Math.Max(mci_MinWidth, Me.Size.Width)
        i_Height = Math.Max(mci_MinHeight, Me.Size.Height)
        ' Assigning Size here makes the minimum stick even when a container tries to shrink the
        ' control; the layout is then redone for the clamped size.
        Me.Size = New Drawing.Size(i_Width, i_Height)
        p_Resize()
    End Sub
#End Region

#Region "   Public"
#Region "       Property"
    ''' <summary>
    ''' Pass-through properties to the tree, hidden from the designer's property grid.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property DataName() As String
        Get
            DataName = Me.dtMain.DataName
        End Get
        Set(ByVal Value As String)
            Me.dtMain.DataName = Value
        End Set

    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property NodeName() As String
        Get
            NodeName = Me.dtMain.NodeName
        End Get
        Set(ByVal Value As String)
            Me.dtMain.NodeName = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property SubTreeName() As String
        Get
            SubTreeName = Me.dtMain.SubTreeName
        End Get
        Set(ByVal Value As String)
            Me.dtMain.SubTreeName = Value
        End Set
    End Property
    Public Property GridPercentage() As Integer
        Get
            GridPercentage = mi_GridPercentage
        End Get
        Set(ByVal Value As Integer)
            ' Out-of-range values are clamped (for example, 150 becomes 100 and -5 becomes 0), and
            ' the layout is applied at once.
            mi_GridPercentage = Math.Max(Value, 0)
            mi_GridPercentage = Math.Min(mi_GridPercentage, 100)
            p_Resize()
        End Set
    End Property
    Public Property IncludeSelectMenu() As Boolean
        Get
            IncludeSelectMenu = Me.dtMain.IncludeSelectMenu
        End Get
        Set(ByVal Value As Boolean)
            Me.dtMain.IncludeSelectMenu = Value
        End Set
    End Property
    Public Property SelectOnly() As Boolean
        Get
            SelectOnly = Me.dtMain.SelectOnly
        End Get
        Set(ByVal Value As Boolean)
            Me.dtMain.SelectOnly = Value
        End Set
    End Property
#End Region

#Region "       Sub"
    Public Sub ClearSelected()
        dgMain.Clear()
        me_xmlData.LoadXml("<Data />")
    End Sub
    ''' <summary>
    ''' Returns False when the tree refuses the delete, and the picks are kept. On success, every
    ''' pick is cleared.
    ''' </summary>
    Public Function Delete() As Boolean
        Delete = True
        If Me.dtMain.Delete Then
            Me.ClearSelected()
        Else
            Delete = False
        End If

    End Function
    Public Function GetXML(ByVal TagName As String) As System.Xml.XmlDocument
        Dim i As Integer
        Dim s_Char, s_In, s_Tag As String
        ' Only A–Z and 0–9 survive after uppercasing, so the tag is a valid XML name made from
        ' those characters. For example, "my-tag 1" becomes "MYTAG1".
        s_In = TagName.ToUpper
        s_Tag = ""
        For i = 0 To s_In.Length - 1
            s_Char = s_In.Substring(i, 1)
            If (s_Char >= "A" And s_Char <= "Z") Or (s_Char >= "0" And s_Char <= "9") Then
                s_Tag = s_Tag & s_Char
            End If
        Next i
        Return Me.dgMain.GetXML(-1, False, s_Tag)
    End Function
    Public Sub LoadSelected(ByVal Data As String)
        ClearSelected()

        Dim xe_Data As System.Xml.XmlNode
        Dim xd_Temp As New System.Xml.XmlDocument
        Dim i_Count, i_Row As Integer
        Dim s_ID, s_Text As String

        ' Items are paired into rows in document order: even positions start a row in slot 1, and
        ' odd positions fill slot 2 of the current row. For example, A, B, C gives the rows A|B
        ' and C|-1.
        xd_Temp.LoadXml(Data)
        i_Count = 0
        i_Row = 0
        For Each xe_Data In xd_Temp.ChildNodes(0).ChildNodes
            s_ID = AppFrame.AF_Utils.GetXMLText(xe_Data, ms_IDField, False)
            s_Text = AppFrame.AF_Utils.GetXMLText(xe_Data, ms_TextField, False)
            If i_Count Mod 2 = 0 Then
                Dim xd_Temp1 As New System.Xml.XmlDocument
                xd_Temp1.LoadXml("<Data ID1=""" & s_ID & """ Text1=""?"" ID2=""-1"" Text2="""" />")
                AppFrame.AF_Utils.SetXMLAttribute(xd_Temp1.ChildNodes(0), "Text1", s_Text)
                Me.dgMain.AddItem(xd_Temp1.OuterXml, DataGrid.DataGrid.DG_ItemStructure.DG_IS_XML_Attributes)
                xd_Temp1 = Nothing
            Else
                Me.dgMain.CellText(i_Row, 2) = s_ID
                Me.dgMain.CellText(i_Row, 3) = s_Text
                i_Row += 1
            End If
            i_Count += 1
        Next
        ' The mirror is rebuilt from the grid in one step after all rows exist, so every Row
        ' carries its grid Index.
        Me.me_xmlData = Me.dgMain.GetXML(-1, False, "Data")
    End Sub
#Region "           LoadTree"
    Public Overloads Sub LoadTree(ByVal TablePrefix As String, ByVal DataTreeName As String, ByVal DBParams As String, ByVal SubTreeName As String, ByVal NodeName As String, ByVal IDField As String, ByVal TextField As String)
        Me.dtMain.SubTreeName = SubTreeName
        Me.dtMain.NodeName = NodeName
        Me.ms_IDField = IDField
        Me.ms_TextField = TextField
        ' The mirror is reset before the tree loads, so picks from an earlier load cannot match
        ' new nodes.
        Me.me_xmlData.LoadXml("<Data />")

        Me.dtMain.LoadData(TablePrefix, DataTreeName, DBParams)
        ' ID columns have zero width and are kept only for lookups. The text columns share the
        ' width left after 22 pixels; for example, a 222-pixel grid gives 100 pixels each.
        Me.dgMain.AddColumn(0, "", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "ID1", "")
        Me.dgMain.AddColumn(CLng((Me.dgMain.Width - 22) / 2), "", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "Text1", "")
        Me.dgMain.AddColumn(0, "", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "ID2", "")
        Me.dgMain.AddColumn(CLng((Me.dgMain.Width - 22) / 2), "", "", HorizontalAlignment.Left, DataGrid.DataGrid.DG_ColEditOptions.DG_CE_None, "Text2", "")
    End Sub
#End Region
#End Region

#End Region


End Class
