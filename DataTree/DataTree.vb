Option Explicit On

Imports AppFrame.AF_Utils

''' <summary>
''' A tree of PC_DTTrees / PC_DTNodes: one tab per subtree across the top, each holding the
''' subtree's nodes. The nodes of a subtree are numbered in pre-order (SqncNum, the subtree's
''' own row is 0), so a branch is always a contiguous SqncNum range. Siblings are kept in
''' label order. DT_DAL does the data work.
''' </summary>
<ComponentModel.LicenseProvider(GetType(PeldeRex.ConquestLicenseProvider))> Partial Public Class DataTree
    Inherits PeldeRex.VALTETIAControl

#Region "   Event arguments"
    Public Class SelectNodeEventArgs : Inherits EventArgs
        Public ID As Integer
        Public Text As String
        Public Data As String
        Public Sub New(ByVal ID As Integer, ByVal Text As String, ByVal Data As String)
            Me.ID = ID
            Me.Text = Text
            Me.Data = Data
        End Sub
    End Class
    Public Class LabelChangeEventArgs : Inherits EventArgs
        Public ID As Integer
        Public Text As String
        Public Sub New(ByVal ID As Integer, ByVal Text As String)
            Me.ID = ID
            Me.Text = Text
        End Sub
    End Class
    ''' <summary>
    ''' NewOwnerID is the parent of the deleted node, -1 when the node is at the top of its
    ''' subtree. DBConnection is the delete's transaction, for the handlers' own writes.
    ''' </summary>
    Public Class DeleteNodeEventArgs : Inherits EventArgs
        Public Cancel As Boolean = False
        Public Label As String
        Public BranchSQL As String
        Public NewOwnerID As Integer
        Public NewOwnerLabel As String
        Public IDForDelete As Integer
        Public SubIDsXML As String
        Public DBConnection As AppFrame.AF_DAL.clsConnectionDetails
        Public Sub New(ByVal Label As String, ByVal BranchSQL As String, ByVal NewOwnerID As Integer, ByVal NewOwnerLabel As String, ByVal IDForDelete As Integer, ByVal SubIDsXML As String)
            Me.Label = Label
            Me.BranchSQL = BranchSQL
            Me.NewOwnerID = NewOwnerID
            Me.NewOwnerLabel = NewOwnerLabel
            Me.IDForDelete = IDForDelete
            Me.SubIDsXML = SubIDsXML
        End Sub
    End Class
    Public Class DeleteSubTreeEventArgs : Inherits EventArgs
        Public Cancel As Boolean = False
        Public Label As String
        Public SubTreeSQL As String
        Public SubIDsXML As String
        Public DBConnection As AppFrame.AF_DAL.clsConnectionDetails
        Public Sub New(ByVal Label As String, ByVal SubTreeSQL As String, ByVal SubIDsXML As String)
            Me.Label = Label
            Me.SubTreeSQL = SubTreeSQL
            Me.SubIDsXML = SubIDsXML
        End Sub
    End Class
    Public Class EditEventArgs : Inherits EventArgs
        Public Cancel As Boolean = False
        Public Data As String
        Public Sub New(ByVal Data As String)
            Me.Data = Data
        End Sub
    End Class
    ''' <summary>
    ''' A handler sets Label to the text shown for the node; Cancel shows the plain label.
    ''' </summary>
    Public Class FormatLabelEventArgs : Inherits EventArgs
        Public Cancel As Boolean = False
        Public Data As String
        Public Label As String
        Public Sub New(ByVal Data As String, ByVal Label As String)
            Me.Data = Data
            Me.Label = Label
        End Sub
    End Class
#End Region

#Region "   Declarations"
    Public Event Selected(ByVal sender As DataTree, ByVal e As SelectNodeEventArgs)
    Public Event AfterLabelChange(ByVal sender As DataTree, ByVal e As LabelChangeEventArgs)
    Public Event BeforeNodeDelete(ByVal sender As DataTree, ByVal e As DeleteNodeEventArgs)
    Public Event AfterNodeDelete(ByVal sender As DataTree, ByVal e As DeleteNodeEventArgs)
    Public Event BeforeSubTreeDelete(ByVal sender As DataTree, ByVal e As DeleteSubTreeEventArgs)
    Public Event BeforeTreeDelete(ByVal sender As DataTree, ByVal e As DeleteSubTreeEventArgs)
    Public Event EditData(ByVal sender As DataTree, ByVal e As EditEventArgs)
    Public Event FormatLabel(ByVal sender As DataTree, ByVal e As FormatLabelEventArgs)

    Private me_Licence As PeldeRex.ConquestLicenseProvider.ConquestLicence
    ''' <summary>
    ''' The TreeNode of each node ID; each TreeNode's Tag is its row from DT_PI_GetNodes and each
    ''' TabPage's Tag its row from DT_PI_SubTrees_List.
    ''' </summary>
    Private me_Nodes As New Hashtable
    Private ms_DataName As String
    Private ms_NodeName As String = "Node"
    Private ms_SubTreeName As String = "Subtree"
    Private ms_Prefix As String = ""
    Private ms_DBParams As String
    Private mi_TreeID As Integer = -1
    Private mb_IncludeSelectMenu As Boolean = False
    Private mb_IncludeEditMenu As Boolean = False
    Private mb_SelectOnly As Boolean = False
    ''' <summary>
    ''' Set while the control itself changes the selection, so that no Selected is raised.
    ''' </summary>
    Private mb_Quiet As Boolean = False
#End Region

    Public Sub New()
        MyBase.New()

        With CType(Me, PeldeRex.RegInfo)
            .ApplicationNumber = Convert.ToUInt32(1)
            .CheckDate = Now
        End With
        ' LicenseManager.Validate throws a LicenseException when no licence is granted, so
        ' construction stops before any child control is created.
        Me.me_Licence = CType(System.ComponentModel.LicenseManager.Validate(GetType(DataTree), Me), PeldeRex.ConquestLicenseProvider.ConquestLicence)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region "   Private"
    Private Shared Function p_Raw(ByVal e_Row As Object, ByVal s_Field As String) As String
        If TypeOf e_Row Is TreeNode Then e_Row = CType(e_Row, TreeNode).Tag
        If TypeOf e_Row Is TabPage Then e_Row = CType(e_Row, TabPage).Tag
        Return GetXMLText(CType(e_Row, Xml.XmlNode), s_Field, False, "", "")
    End Function
    ''' <summary>
    ''' The request for DT_DAL: Prefix and TreeID, then the given name/value pairs, as attributes.
    ''' </summary>
    Private Function p_Params(ByVal ParamArray s_NameValues() As String) As String
        Dim xd_Params As New Xml.XmlDocument
        Dim i As Integer
        xd_Params.LoadXml("<Data />")
        SetXMLAttribute(xd_Params.ChildNodes(0), "Prefix", ms_Prefix)
        SetXMLAttribute(xd_Params.ChildNodes(0), "TreeID", CStr(mi_TreeID))
        For i = 0 To s_NameValues.Length - 2 Step 2
            SetXMLAttribute(xd_Params.ChildNodes(0), s_NameValues(i), s_NameValues(i + 1))
        Next
        Return xd_Params.OuterXml
    End Function
    Private Function p_Read(ByVal e_Process As DT_DAL.DT_ProcessIdentifiers, ByVal s_Params As String) As Xml.XmlDocument
        Dim xd_Result As New Xml.XmlDocument
        Dim l_DAL As New DT_DAL(ms_DBParams)
        xd_Result.LoadXml(l_DAL.DataRead(e_Process, s_Params))
        l_DAL = Nothing
        Return xd_Result
    End Function
    Private Function p_Write(ByVal e_Process As DT_DAL.DT_ProcessIdentifiers, ByVal s_Params As String) As String
        Dim s_Result As String = ""
        Dim l_DAL As New DT_DAL(ms_DBParams)
        l_DAL.DataWrite(e_Process, s_Params, s_Result)
        l_DAL = Nothing
        Return s_Result
    End Function
    ''' <summary>
    ''' Loads the subtrees as tabs and the nodes into their trees. The selected tab is kept.
    ''' </summary>
    Private Sub p_Fill()
        Dim i_Tab As Integer = tcMain.SelectedIndex
        Dim xd_Rows As Xml.XmlDocument
        Dim xe_Row As Xml.XmlNode
        Dim l_Page As TabPage
        Dim l_Tree As TreeView
        Dim l_Node, l_Parent As TreeNode

        Dim l_OldPages As New ArrayList(tcMain.TabPages)
        mb_Quiet = True
        tcMain.TabPages.Clear()
        For Each l_Page In l_OldPages
            l_Page.Dispose()
        Next
        me_Nodes.Clear()

        xd_Rows = p_Read(DT_DAL.DT_ProcessIdentifiers.DT_PI_SubTrees_List, p_Params())
        For Each xe_Row In xd_Rows.ChildNodes(0).ChildNodes
            l_Page = New TabPage(p_Raw(xe_Row, "Label"))
            l_Page.Tag = xe_Row
            l_Tree = New TreeView
            l_Tree.Dock = DockStyle.Fill
            l_Tree.HideSelection = False
            l_Tree.AllowDrop = True
            l_Tree.ContextMenu = mnuNode
            AddHandler l_Tree.AfterSelect, AddressOf p_Tree_AfterSelect
            AddHandler l_Tree.NodeMouseDoubleClick, AddressOf p_Tree_NodeMouseDoubleClick
            AddHandler l_Tree.MouseDown, AddressOf p_Tree_MouseDown
            AddHandler l_Tree.ItemDrag, AddressOf p_Tree_ItemDrag
            AddHandler l_Tree.DragOver, AddressOf p_Tree_DragOver
            AddHandler l_Tree.DragDrop, AddressOf p_Tree_DragDrop
            l_Page.Controls.Add(l_Tree)
            tcMain.TabPages.Add(l_Page)
        Next

        ' Rows come in SqncNum order within each subtree, so a parent is always placed before
        ' its children. Top nodes have the subtree's own row as parent, which is no TreeNode.
        xd_Rows = p_Read(DT_DAL.DT_ProcessIdentifiers.DT_PI_GetNodes, p_Params())
        For Each xe_Row In xd_Rows.ChildNodes(0).ChildNodes
            l_Node = New TreeNode(p_Label(xe_Row))
            l_Node.Tag = xe_Row
            l_Parent = CType(me_Nodes(p_Raw(xe_Row, "ParentID")), TreeNode)
            If l_Parent Is Nothing Then
                l_Page = p_Page(p_Raw(xe_Row, "SubTree"))
                If Not l_Page Is Nothing Then CType(l_Page.Controls(0), TreeView).Nodes.Add(l_Node)
            Else
                l_Parent.Nodes.Add(l_Node)
            End If
            me_Nodes(p_Raw(xe_Row, "ID")) = l_Node
        Next

        If i_Tab >= 0 And i_Tab < tcMain.TabPages.Count Then tcMain.SelectedIndex = i_Tab
        mb_Quiet = False
    End Sub
    ''' <summary>
    ''' A field of the first row that DT_DAL's save returns; "" when the save failed, which
    ''' DT_DAL has already shown.
    ''' </summary>
    Private Shared Function p_Saved(ByVal s_Result As String, ByVal s_Field As String) As String
        Dim xd_Result As New Xml.XmlDocument
        If s_Result Is Nothing OrElse s_Result.Length = 0 Then Return ""
        xd_Result.LoadXml(s_Result)
        Return GetXMLText(xd_Result.ChildNodes(0).ChildNodes(0), s_Field, False, "", "")
    End Function
    Private Function p_Label(ByVal xe_Row As Xml.XmlNode) As String
        Dim l_Args As New FormatLabelEventArgs(p_Raw(xe_Row, "Data"), p_Raw(xe_Row, "Label"))
        RaiseEvent FormatLabel(Me, l_Args)
        If l_Args.Cancel Then Return p_Raw(xe_Row, "Label")
        Return l_Args.Label
    End Function
    Private Function p_Page(ByVal s_SubTree As String) As TabPage
        Dim l_Page As TabPage
        For Each l_Page In tcMain.TabPages
            If p_Raw(l_Page, "SubTree") = s_SubTree Then Return l_Page
        Next
        Return Nothing
    End Function
    Private Function p_Tree() As TreeView
        If tcMain.SelectedTab Is Nothing Then Return Nothing
        Return CType(tcMain.SelectedTab.Controls(0), TreeView)
    End Function
    Private Function p_SelectedNode() As TreeNode
        If p_Tree() Is Nothing Then Return Nothing
        Return p_Tree().SelectedNode
    End Function
    ''' <summary>
    ''' The SqncNum of the last node in the branch, that is the last child of the last child...
    ''' </summary>
    Private Shared Function p_BranchMax(ByVal l_Node As TreeNode) As Integer
        While l_Node.Nodes.Count > 0
            l_Node = l_Node.LastNode
        End While
        Return CInt(p_Raw(l_Node, "SqncNum"))
    End Function
    ''' <summary>
    ''' The SqncNum at which a branch labelled s_Label goes among the children of l_Parent
    ''' (Nothing for the top of l_Page's subtree), in label order: the place of the first sibling
    ''' that sorts after it, or just after the parent's branch. l_Skip, the branch being moved,
    ''' is not compared.
    ''' </summary>
    Private Shared Function p_Position(ByVal l_Page As TabPage, ByVal l_Parent As TreeNode, ByVal s_Label As String, ByVal l_Skip As TreeNode) As Integer
        Dim l_Siblings As TreeNodeCollection
        Dim l_Node As TreeNode
        If l_Parent Is Nothing Then
            l_Siblings = CType(l_Page.Controls(0), TreeView).Nodes
        Else
            l_Siblings = l_Parent.Nodes
        End If
        For Each l_Node In l_Siblings
            If Not l_Node Is l_Skip AndAlso String.Compare(p_Raw(l_Node, "Label"), s_Label, True) > 0 Then
                Return CInt(p_Raw(l_Node, "SqncNum"))
            End If
        Next
        If l_Siblings.Count > 0 Then Return p_BranchMax(l_Siblings(l_Siblings.Count - 1)) + 1
        If l_Parent Is Nothing Then Return 1
        Return CInt(p_Raw(l_Parent, "SqncNum")) + 1
    End Function
    Private Function p_SubTreeSQL(ByVal l_Page As TabPage) As String
        Dim s_Table As String = ms_Prefix & "DTNodes"
        p_SubTreeSQL = s_Table & ".TreeID = " & mi_TreeID
        If Not l_Page Is Nothing Then
            p_SubTreeSQL &= " AND " & s_Table & ".SubTree = " & p_Raw(l_Page, "SubTree")
        End If
    End Function
    Private Function p_Input(ByVal s_Prompt As String, ByVal s_Value As String) As String
        Dim l_Input As New AppFrame.AF_InputBox(s_Prompt)
        p_Input = ""
        l_Input.InputText = s_Value
        If l_Input.ShowDialog() = DialogResult.OK Then
            p_Input = l_Input.InputText.Trim
        End If
        l_Input.Dispose()
    End Function
    Private Sub p_RaiseSelected(ByVal l_Node As TreeNode)
        If l_Node Is Nothing Then Exit Sub
        RaiseEvent Selected(Me, New SelectNodeEventArgs(CInt(p_Raw(l_Node, "ID")), p_Raw(l_Node, "Label"), p_Raw(l_Node, "Data")))
    End Sub
    ''' <summary>
    ''' Moves l_Node's branch under l_Parent (Nothing for the top of its subtree), in label order.
    ''' </summary>
    Private Sub p_Move(ByVal l_Node As TreeNode, ByVal l_Parent As TreeNode)
        Dim l_Page As TabPage = CType(l_Node.TreeView.Parent, TabPage)
        Dim i_OldSqnc As Integer = CInt(p_Raw(l_Node, "SqncNum"))
        Dim i_NumNodes As Integer = p_BranchMax(l_Node) - i_OldSqnc + 1
        Dim i_Position As Integer = p_Position(l_Page, l_Parent, p_Raw(l_Node, "Label"), l_Node)
        Dim s_ParentID, s_NewGen As String

        If l_Parent Is Nothing Then
            s_ParentID = p_Raw(l_Page, "ID")
            s_NewGen = "1"
        Else
            s_ParentID = p_Raw(l_Parent, "ID")
            s_NewGen = CStr(CInt(p_Raw(l_Parent, "Generation")) + 1)
        End If
        ' Positions after the branch close up once it is taken out, so a later place is counted
        ' without the branch's own nodes.
        If i_Position > i_OldSqnc Then i_Position -= i_NumNodes
        p_Write(DT_DAL.DT_ProcessIdentifiers.DT_PI_Node_Reposition, p_Params("SubTree", p_Raw(l_Page, "SubTree"), "ID", p_Raw(l_Node, "ID"), _
            "OldSqnc", CStr(i_OldSqnc), "NewSqnc", CStr(i_Position), "NumNodes", CStr(i_NumNodes), _
            "OldGen", p_Raw(l_Node, "Generation"), "NewGen", s_NewGen, "ParentID", s_ParentID))
        Dim s_ID As String = p_Raw(l_Node, "ID")
        p_Fill()
        ValueSet(s_ID, True)
    End Sub
#End Region

#Region "   Events"
    Private Sub tcMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tcMain.MouseDown
        If e.Button = MouseButtons.Right Then
            Dim l_HitTest As DTExternals.TCHITTESTINFO
            l_HitTest.pt.x = e.X
            l_HitTest.pt.y = e.Y
            l_HitTest.flags = 0
            ' The tab under the cursor is selected before the menu opens, because the menu acts
            ' on the selected tab.
            Dim i_Tab As Integer = DTExternals.SendMessage(tcMain.Handle, DTExternals.TCM_HITTEST, 0, l_HitTest)
            If i_Tab <> -1 Then tcMain.SelectedIndex = i_Tab
        End If
    End Sub
    Private Sub mnuTab_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTab.Popup
        mnuTabAdd.Visible = Not mb_SelectOnly And mi_TreeID <> -1
        mnuTabAdd.Text = "Add " & ms_SubTreeName & "..."
        mnuTabRename.Visible = Not mb_SelectOnly And Not tcMain.SelectedTab Is Nothing
        mnuTabRename.Text = "Rename " & ms_SubTreeName & "..."
        mnuTabDelete.Visible = mnuTabRename.Visible
        If Not tcMain.SelectedTab Is Nothing Then mnuTabDelete.Text = "Delete """ & tcMain.SelectedTab.Text & """"
    End Sub
    Private Sub mnuTabAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTabAdd.Click
        Dim s_Label As String = p_Input("Enter the new " & ms_SubTreeName & ":", "")
        If s_Label.Length = 0 Then Exit Sub

        Dim s_SubTree As String = p_Saved(p_Write(DT_DAL.DT_ProcessIdentifiers.DT_PI_SubTree_Save, p_Params("Label", s_Label)), "SubTree")
        p_Fill()
        Dim l_Page As TabPage = p_Page(s_SubTree)
        If Not l_Page Is Nothing Then tcMain.SelectedTab = l_Page
    End Sub
    Private Sub mnuTabRename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTabRename.Click
        Dim l_Page As TabPage = tcMain.SelectedTab
        If l_Page Is Nothing Then Exit Sub
        Dim s_Label As String = p_Input("Enter the new name of the " & ms_SubTreeName & ":", p_Raw(l_Page, "Label"))
        If s_Label.Length = 0 Then Exit Sub

        p_Write(DT_DAL.DT_ProcessIdentifiers.DT_PI_Label_Update, p_Params("ID", p_Raw(l_Page, "ID"), "Label", s_Label))
        p_Fill()
        tcMain.SelectedTab = p_Page(p_Raw(l_Page, "SubTree"))
    End Sub
    Private Sub mnuTabDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTabDelete.Click
        Dim l_Page As TabPage = tcMain.SelectedTab
        If l_Page Is Nothing Then Exit Sub
        Dim s_SQL As String = p_SubTreeSQL(l_Page)
        Dim l_Args As New DeleteSubTreeEventArgs(p_Raw(l_Page, "Label"), s_SQL, _
            p_Read(DT_DAL.DT_ProcessIdentifiers.DT_PI_BranchIDs_Read, p_Params("BranchSQL", s_SQL)).OuterXml)
        Dim l_DAL As New DT_DAL(ms_DBParams)

        ' The handlers write through DBConnection, inside the delete's own transaction.
        l_DAL.BeginTransaction()
        Try
            l_Args.DBConnection = l_DAL.ConnectionDetails
            RaiseEvent BeforeSubTreeDelete(Me, l_Args)
            If l_Args.Cancel Then
                l_DAL.RollbackTransaction()
                Exit Sub
            End If
            l_DAL.DataWrite(DT_DAL.DT_ProcessIdentifiers.DT_PI_Node_Delete, p_Params("BranchSQL", s_SQL), "")
            l_DAL.CommitTransaction("")
        Catch eX As Exception
            l_DAL.RollbackTransaction()
            Throw eX
        End Try
        p_Fill()
    End Sub
    Private Sub mnuNode_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNode.Popup
        Dim l_Node As TreeNode = p_SelectedNode()
        mnuNodeSelect.Visible = mb_IncludeSelectMenu And Not l_Node Is Nothing
        mnuNodeEditData.Visible = mb_IncludeEditMenu And Not l_Node Is Nothing
        mnuNodeEditData.Text = "Edit " & ms_NodeName & " Data..."
        mnuNodeAdd.Visible = Not mb_SelectOnly
        mnuNodeAdd.Text = "Add " & ms_NodeName & "..."
        mnuNodeRename.Visible = Not mb_SelectOnly And Not l_Node Is Nothing
        mnuNodeRename.Text = "Rename " & ms_NodeName & "..."
        mnuNodeDelete.Visible = mnuNodeRename.Visible
        If Not l_Node Is Nothing Then
            mnuNodeSelect.Text = "Select """ & p_Raw(l_Node, "Label") & """"
            mnuNodeAdd.Text = "Add " & ms_NodeName & " to """ & p_Raw(l_Node, "Label") & """..."
            mnuNodeDelete.Text = "Delete """ & p_Raw(l_Node, "Label") & """"
        End If
    End Sub
    Private Sub mnuNodeSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNodeSelect.Click
        p_RaiseSelected(p_SelectedNode())
    End Sub
    Private Sub mnuNodeEditData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNodeEditData.Click
        Dim l_Node As TreeNode = p_SelectedNode()
        If l_Node Is Nothing Then Exit Sub
        Dim l_Args As New EditEventArgs(p_Raw(l_Node, "Data"))
        RaiseEvent EditData(Me, l_Args)
        If l_Args.Cancel Then Exit Sub

        Dim s_ID As String = p_Raw(l_Node, "ID")
        p_Write(DT_DAL.DT_ProcessIdentifiers.DT_PI_Node_DataUpdate, p_Params("ID", s_ID, "Data", l_Args.Data))
        p_Fill()
        ValueSet(s_ID, True)
    End Sub
    ''' <summary>
    ''' Adds a node under the selected one, or at the top of the subtree when none is selected.
    ''' </summary>
    Private Sub mnuNodeAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNodeAdd.Click
        Dim l_Page As TabPage = tcMain.SelectedTab
        If l_Page Is Nothing Then Exit Sub
        Dim l_Parent As TreeNode = p_SelectedNode()
        Dim s_Label As String = p_Input("Enter the new " & ms_NodeName & ":", "")
        If s_Label.Length = 0 Then Exit Sub

        Dim s_ParentID, s_Generation As String
        If l_Parent Is Nothing Then
            s_ParentID = p_Raw(l_Page, "ID")
            s_Generation = "1"
        Else
            s_ParentID = p_Raw(l_Parent, "ID")
            s_Generation = CStr(CInt(p_Raw(l_Parent, "Generation")) + 1)
        End If
        Dim s_ID As String = p_Saved(p_Write(DT_DAL.DT_ProcessIdentifiers.DT_PI_Node_Save, p_Params("ID", "-1", "ParentID", s_ParentID, "Label", s_Label, _
            "SqncNum", CStr(p_Position(l_Page, l_Parent, s_Label, Nothing)), "Generation", s_Generation, _
            "SubTree", p_Raw(l_Page, "SubTree"), "Data", "")), "ID")
        p_Fill()
        ValueSet(s_ID, True)
    End Sub
    Private Sub mnuNodeRename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNodeRename.Click
        Dim l_Node As TreeNode = p_SelectedNode()
        If l_Node Is Nothing Then Exit Sub
        Dim s_Label As String = p_Input("Enter the new name of the " & ms_NodeName & ":", p_Raw(l_Node, "Label"))
        If s_Label.Length = 0 Then Exit Sub

        Dim l_Page As TabPage = tcMain.SelectedTab
        Dim s_ID As String = p_Raw(l_Node, "ID")
        Dim i_OldMin As Integer = CInt(p_Raw(l_Node, "SqncNum"))
        Dim i_OldMax As Integer = p_BranchMax(l_Node)
        Dim i_NewMin As Integer = p_Position(l_Page, l_Node.Parent, s_Label, l_Node)
        ' The branch is re-sorted among its siblings under its new label.
        If i_NewMin > i_OldMin Then i_NewMin -= (i_OldMax - i_OldMin + 1)
        p_Write(DT_DAL.DT_ProcessIdentifiers.DT_PI_Label_Resequence, p_Params("SubTree", p_Raw(l_Page, "SubTree"), "ID", s_ID, "Label", s_Label, _
            "oldMinSqnc", CStr(i_OldMin), "oldMaxSqnc", CStr(i_OldMax), _
            "newMinSqnc", CStr(i_NewMin), "newMaxSqnc", CStr(i_NewMin + i_OldMax - i_OldMin)))
        p_Fill()
        ValueSet(s_ID, True)
        RaiseEvent AfterLabelChange(Me, New LabelChangeEventArgs(CInt(s_ID), s_Label))
    End Sub
    ''' <summary>
    ''' Deletes the selected node with its branch. The images of a deleted node can go to its
    ''' parent, the NewOwner.
    ''' </summary>
    Private Sub mnuNodeDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNodeDelete.Click
        Dim l_Node As TreeNode = p_SelectedNode()
        If l_Node Is Nothing Then Exit Sub
        Dim i_MinSqnc, i_MaxSqnc As Integer
        Dim s_SQL As String = GetBranchSQL(CInt(p_Raw(l_Node, "ID")), i_MinSqnc, i_MaxSqnc)
        Dim i_OwnerID As Integer = -1
        Dim s_OwnerLabel As String = ""
        If Not l_Node.Parent Is Nothing Then
            i_OwnerID = CInt(p_Raw(l_Node.Parent, "ID"))
            s_OwnerLabel = p_Raw(l_Node.Parent, "Label")
        End If
        Dim l_Args As New DeleteNodeEventArgs(p_Raw(l_Node, "Label"), s_SQL, i_OwnerID, s_OwnerLabel, CInt(p_Raw(l_Node, "ID")), _
            p_Read(DT_DAL.DT_ProcessIdentifiers.DT_PI_BranchIDs_Read, p_Params("BranchSQL", s_SQL)).OuterXml)
        Dim l_DAL As New DT_DAL(ms_DBParams)

        ' The handlers write through DBConnection, inside the delete's own transaction.
        l_DAL.BeginTransaction()
        Try
            l_Args.DBConnection = l_DAL.ConnectionDetails
            RaiseEvent BeforeNodeDelete(Me, l_Args)
            If l_Args.Cancel Then
                l_DAL.RollbackTransaction()
                Exit Sub
            End If
            ' The nodes after the branch close up the gap it leaves.
            l_DAL.DataWrite(DT_DAL.DT_ProcessIdentifiers.DT_PI_Node_Delete, p_Params("BranchSQL", s_SQL, _
                "SubTree", p_Raw(l_Node, "SubTree"), "MinSqnc", CStr(i_MinSqnc), "MaxSqnc", CStr(i_MaxSqnc)), "")
            l_DAL.CommitTransaction("")
        Catch eX As Exception
            l_DAL.RollbackTransaction()
            Throw eX
        End Try
        p_Fill()
        ValueSet(CStr(i_OwnerID), True)
        RaiseEvent AfterNodeDelete(Me, l_Args)
    End Sub
    Private Sub p_Tree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        ' Without a Select menu, choosing a node is the selection.
        If Not mb_Quiet And Not mb_IncludeSelectMenu Then p_RaiseSelected(e.Node)
    End Sub
    Private Sub p_Tree_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        If mb_IncludeSelectMenu Then p_RaiseSelected(e.Node)
    End Sub
    Private Sub p_Tree_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' A right click selects the node under the cursor, or none, before the menu opens.
        If e.Button = MouseButtons.Right Then
            CType(sender, TreeView).SelectedNode = CType(sender, TreeView).GetNodeAt(e.X, e.Y)
        End If
    End Sub
    Private Sub p_Tree_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)
        If Not mb_SelectOnly Then CType(sender, TreeView).DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub
    ''' <summary>
    ''' A branch moves within its subtree, onto any node outside itself or onto empty space (the
    ''' top of the subtree).
    ''' </summary>
    Private Sub p_Tree_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Dim l_Tree As TreeView = CType(sender, TreeView)
        Dim l_Node As TreeNode = CType(e.Data.GetData(GetType(TreeNode)), TreeNode)
        Dim l_Target As TreeNode = l_Tree.GetNodeAt(l_Tree.PointToClient(New Point(e.X, e.Y)))
        e.Effect = DragDropEffects.None
        If l_Node Is Nothing OrElse Not l_Node.TreeView Is l_Tree Then Exit Sub
        While Not l_Target Is Nothing
            If l_Target Is l_Node Then Exit Sub
            l_Target = l_Target.Parent
        End While
        e.Effect = DragDropEffects.Move
    End Sub
    Private Sub p_Tree_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Dim l_Tree As TreeView = CType(sender, TreeView)
        If e.Effect = DragDropEffects.Move Then
            p_Move(CType(e.Data.GetData(GetType(TreeNode)), TreeNode), l_Tree.GetNodeAt(l_Tree.PointToClient(New Point(e.X, e.Y))))
        End If
    End Sub
#End Region

#Region "   Public"
#Region "       Property"
    Public Property DataName() As String
        Get
            DataName = ms_DataName
        End Get
        Set(ByVal Value As String)
            ms_DataName = Value
        End Set
    End Property
    Public Property NodeName() As String
        Get
            NodeName = ms_NodeName
        End Get
        Set(ByVal Value As String)
            ms_NodeName = Value
        End Set
    End Property
    Public Property SubTreeName() As String
        Get
            SubTreeName = ms_SubTreeName
        End Get
        Set(ByVal Value As String)
            ms_SubTreeName = Value
        End Set
    End Property
    ''' <summary>
    ''' With the Select menu a node is chosen by the menu or a double click; without it, by
    ''' selecting the node.
    ''' </summary>
    Public Property IncludeSelectMenu() As Boolean
        Get
            IncludeSelectMenu = mb_IncludeSelectMenu
        End Get
        Set(ByVal Value As Boolean)
            mb_IncludeSelectMenu = Value
        End Set
    End Property
    ''' <summary>
    ''' Offers editing a node's data through the EditData event.
    ''' </summary>
    Public Property IncludeEditMenu() As Boolean
        Get
            IncludeEditMenu = mb_IncludeEditMenu
        End Get
        Set(ByVal Value As Boolean)
            mb_IncludeEditMenu = Value
        End Set
    End Property
    ''' <summary>
    ''' A select-only tree offers no adding, renaming, moving or deleting.
    ''' </summary>
    Public Property SelectOnly() As Boolean
        Get
            SelectOnly = mb_SelectOnly
        End Get
        Set(ByVal Value As Boolean)
            mb_SelectOnly = Value
        End Set
    End Property
#End Region

#Region "       Sub"
    Public Sub LoadData(ByVal Prefix As String, ByVal TreeName As String, ByVal DBParams As String)
        ms_Prefix = Prefix
        ms_DBParams = DBParams
        ms_DataName = TreeName
        mi_TreeID = -1
        Dim xd_Tree As Xml.XmlDocument = p_Read(DT_DAL.DT_ProcessIdentifiers.DT_PI_TreeID_Read, p_Params("Name", TreeName))
        ' An unknown name leaves the TreeID at -1 and the tree empty.
        mi_TreeID = CInt(GetXMLText(xd_Tree.ChildNodes(0).ChildNodes(0), "TreeID", False, "-1", ""))
        p_Fill()
    End Sub
    ''' <summary>
    ''' Deletes the whole tree, its subtrees and nodes. True when the user confirmed and no
    ''' BeforeTreeDelete handler cancelled.
    ''' </summary>
    Public Function Delete() As Boolean
        If MessageBox.Show("Delete """ & ms_DataName & """ with every " & ms_SubTreeName & " and " & ms_NodeName & " in it?", _
            "Delete " & ms_DataName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return False
        End If
        Dim s_SQL As String = p_SubTreeSQL(Nothing)
        Dim l_Args As New DeleteSubTreeEventArgs(ms_DataName, s_SQL, _
            p_Read(DT_DAL.DT_ProcessIdentifiers.DT_PI_BranchIDs_Read, p_Params("BranchSQL", s_SQL)).OuterXml)
        Dim l_DAL As New DT_DAL(ms_DBParams)

        l_DAL.BeginTransaction()
        Try
            l_Args.DBConnection = l_DAL.ConnectionDetails
            RaiseEvent BeforeTreeDelete(Me, l_Args)
            If l_Args.Cancel Then
                l_DAL.RollbackTransaction()
                Return False
            End If
            l_DAL.DataWrite(DT_DAL.DT_ProcessIdentifiers.DT_PI_Node_Delete, p_Params("BranchSQL", s_SQL), "")
            l_DAL.DataWrite(DT_DAL.DT_ProcessIdentifiers.DT_PI_Tree_Delete, p_Params(), "")
            l_DAL.CommitTransaction("")
        Catch eX As Exception
            l_DAL.RollbackTransaction()
            Throw eX
        End Try
        mi_TreeID = -1
        p_Fill()
        Return True
    End Function
    ''' <summary>
    ''' NodeID is -1 when no node is selected, and then TopOnly is True: only the subtree of the
    ''' selected tab is chosen. NodePath runs from the subtree down, e.g. "Europe\France\Paris".
    ''' </summary>
    Public Sub GetSelectedInfo(ByRef TreeID As Integer, ByRef NodeID As Integer, ByRef Depth As Integer, ByRef NodePath As String, ByRef TopOnly As Boolean)
        Dim l_Node As TreeNode = p_SelectedNode()
        TreeID = mi_TreeID
        NodeID = -1
        Depth = 0
        NodePath = ""
        TopOnly = l_Node Is Nothing
        If Not l_Node Is Nothing Then
            NodeID = CInt(p_Raw(l_Node, "ID"))
            Depth = CInt(p_Raw(l_Node, "Generation"))
        End If
        While Not l_Node Is Nothing
            NodePath = "\" & p_Raw(l_Node, "Label") & NodePath
            l_Node = l_Node.Parent
        End While
        If Not tcMain.SelectedTab Is Nothing Then NodePath = p_Raw(tcMain.SelectedTab, "Label") & NodePath
    End Sub
    ''' <summary>
    ''' The condition on the nodes table (its columns named with the table) that holds the node
    ''' and everything under it; MinSqnc and MaxSqnc return its range. An unknown NodeID, such as
    ''' -1, gives the subtree of the selected tab.
    ''' </summary>
    Public Function GetBranchSQL(ByVal NodeID As Integer, ByRef MinSqnc As Integer, ByRef MaxSqnc As Integer) As String
        Dim l_Node As TreeNode = CType(me_Nodes(CStr(NodeID)), TreeNode)
        Dim s_Table As String = ms_Prefix & "DTNodes"
        If l_Node Is Nothing Then Return p_SubTreeSQL(tcMain.SelectedTab)

        MinSqnc = CInt(p_Raw(l_Node, "SqncNum"))
        MaxSqnc = p_BranchMax(l_Node)
        Return s_Table & ".TreeID = " & mi_TreeID & " AND " & s_Table & ".SubTree = " & p_Raw(l_Node, "SubTree") & _
            " AND " & s_Table & ".SqncNum BETWEEN " & MinSqnc & " AND " & MaxSqnc
    End Function
    ''' <summary>
    ''' The ID of the selected node, -1 for none.
    ''' </summary>
    Public Function ValueGet() As Integer
        Dim l_Node As TreeNode = p_SelectedNode()
        If l_Node Is Nothing Then Return -1
        Return CInt(p_Raw(l_Node, "ID"))
    End Function
    ''' <summary>
    ''' Selects the node with the ID Value, on its tab, without raising Selected; an unknown ID
    ''' selects none. Show expands the branch down to the node.
    ''' </summary>
    Public Sub ValueSet(ByVal Value As String, ByVal Show As Boolean)
        Dim l_Node As TreeNode = Nothing
        Dim l_Page As TabPage
        If Not Value Is Nothing Then l_Node = CType(me_Nodes(Value.Trim), TreeNode)
        mb_Quiet = True
        If l_Node Is Nothing Then
            For Each l_Page In tcMain.TabPages
                CType(l_Page.Controls(0), TreeView).SelectedNode = Nothing
            Next
        Else
            tcMain.SelectedTab = CType(l_Node.TreeView.Parent, TabPage)
            l_Node.TreeView.SelectedNode = l_Node
            If Show Then l_Node.EnsureVisible()
        End If
        mb_Quiet = False
    End Sub
#End Region

#Region "       Shared"
    ''' <summary>
    ''' The trees of a category as DT_PI_Trees_List's data set: rows of TreeID, Name, SubTreeName,
    ''' NodeName and Category.
    ''' </summary>
    Public Shared Function ListTrees(ByVal Prefix As String, ByVal Category As String, ByVal DBParams As String) As String
        Dim xd_Params As New Xml.XmlDocument
        Dim l_DAL As New DT_DAL(DBParams)
        xd_Params.LoadXml("<Data />")
        SetXMLAttribute(xd_Params.ChildNodes(0), "Prefix", Prefix)
        SetXMLAttribute(xd_Params.ChildNodes(0), "Category", Category)
        Return l_DAL.DataRead(DT_DAL.DT_ProcessIdentifiers.DT_PI_Trees_List, xd_Params.OuterXml)
    End Function
    ''' <summary>
    ''' Asks for the tree's names (frmNewTree) and saves them: Info is
    ''' &lt;Data Prefix TreeID Name SubTreeName NodeName Category/&gt;, TreeID -1 for a new tree.
    ''' Returns the saved tree in the same form, or Info itself when nothing was saved.
    ''' </summary>
    Public Shared Function SaveTree(ByVal Info As Xml.XmlDocument, ByVal DBParams As String, ByVal Conn As AppFrame.AF_DAL.clsConnectionDetails) As Xml.XmlDocument
        Dim l_Form As New frmNewTree
        Dim xd_Data As Xml.XmlDocument = CType(Info.Clone, Xml.XmlDocument)
        Dim s_Result As String = ""
        Dim s_Name As String

        l_Form.Info = Info
        ' The form's warnings go to the program's main window; with none active, to the form.
        l_Form.Controller = Form.ActiveForm
        If l_Form.Controller Is Nothing Then l_Form.Controller = l_Form
        If l_Form.ShowDialog() = DialogResult.OK Then
            For Each s_Name In New String() {"Name", "SubTreeName", "NodeName"}
                SetXMLAttribute(xd_Data.ChildNodes(0), s_Name, GetXMLAttribute(l_Form.Info.ChildNodes(0), s_Name, "", ""))
            Next
            Dim l_DAL As New DT_DAL(DBParams)
            l_DAL.DataWrite(DT_DAL.DT_ProcessIdentifiers.DT_PI_Tree_Save, xd_Data.OuterXml, s_Result, Conn)
        End If
        l_Form.Dispose()

        If s_Result Is Nothing OrElse s_Result.Length = 0 Then Return Info
        xd_Data.LoadXml(s_Result)
        Return xd_Data
    End Function
#End Region
#End Region

End Class
