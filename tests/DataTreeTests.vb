' The tree jobs: DataTree and mvDataTree on a new catalogue, through DT_DAL, AF_DAL and the Jet stand-in.
Public Class DataTreeTests
   Implements IDisposable

   ' Locations: "Europe" (France with Lyon and Paris, then Spain) and "Asia" (Japan), in pre-order.
   Private Const mcs_Seed As String =
      "INSERT INTO PC_DTNodes(TreeID, ID, ParentID, Label, SqncNum, Generation, SubTree, Data) VALUES" &
      "(1, 1, 0, 'Europe', 0, 0, 1, ''), (1, 2, 1, 'France', 1, 1, 1, ''), (1, 4, 2, 'Lyon', 2, 2, 1, '')," &
      "(1, 3, 2, 'Paris', 3, 2, 1, ''), (1, 5, 1, 'Spain', 4, 1, 1, ''), (1, 6, 0, 'Asia', 0, 0, 2, '')," &
      "(1, 7, 6, 'Japan', 1, 1, 2, '')"

   ''' <summary>
   ''' xUnit builds a new instance of the class for each test, so every test starts on a fresh
   ''' catalogue file, which Dispose deletes afterwards.
   ''' </summary>
   Private ms_File As String = Catalogue.NewFile()
   ''' <summary>
   ''' Controls made by the tests, kept here so Dispose can free them before the file is deleted.
   ''' </summary>
   Private mo_Controls As New List(Of Control)

   Public Sub Dispose() Implements IDisposable.Dispose
      For Each l_Control In mo_Controls
         l_Control.Dispose()
      Next
      IO.File.Delete(ms_File)
   End Sub

   ''' <summary>
   ''' The seed rows must be in place before LoadData reads the "Locations" tree, which has TreeID 1
   ''' in a new catalogue (see ListTrees). Without the seed the tree has no subtrees.
   ''' </summary>
   Private Function NewTree(ByVal b_Seed As Boolean) As DataTree.DataTree
      Licences.Grant(GetType(DataTree.DataTree))
      If b_Seed Then Catalogue.Run(ms_File, mcs_Seed)
      Dim l_Tree As New DataTree.DataTree
      mo_Controls.Add(l_Tree)
      l_Tree.LoadData("PC_", "Locations", Catalogue.DBParams(ms_File))
      Return l_Tree
   End Function

   ''' <summary>
   ''' The tab control is taken to be the tree control's first child.
   ''' </summary>
   Private Shared Function Tabs(ByVal l_Tree As Control) As TabControl
      Return CType(l_Tree.Controls(0), TabControl)
   End Function

   ''' <summary>
   ''' Selecting the tab is a side effect that the tab and node menu actions rely on. It returns
   ''' Nothing when no tab has that text.
   ''' </summary>
   Private Shared Function TreeOf(ByVal l_Tree As Control, ByVal s_Tab As String) As TreeView
      For Each l_Page As TabPage In Tabs(l_Tree).TabPages
         If l_Page.Text = s_Tab Then
            Tabs(l_Tree).SelectedTab = l_Page
            Return CType(l_Page.Controls(0), TreeView)
         End If
      Next
      Return Nothing
   End Function

   ''' <summary>
   ''' Has to be called before the action that opens the input dialog, since Answer's timer waits
   ''' for that dialog to appear.
   ''' </summary>
   Private Shared Sub AnswerInput(ByVal s_Text As String)
      Answer("btnOK", "txtInput", s_Text)
   End Sub

   ''' <summary>
   ''' Lists rows as "Label:SqncNum" in subtree order, then sequence order. The condition is
   ''' inserted as given, so branch SQL from GetBranchSQL can be passed straight in.
   ''' </summary>
   Private Function Rows(ByVal s_Where As String) As String
      Dim l_Labels As New List(Of String)
      For Each l_Row As System.Data.DataRow In Catalogue.Table(ms_File, "SELECT Label, SqncNum FROM PC_DTNodes WHERE " & s_Where & " ORDER BY SubTree, SqncNum").Rows
         l_Labels.Add(l_Row("Label") & ":" & l_Row("SqncNum"))
      Next
      Return String.Join(" ", l_Labels)
   End Function

   <Fact>
   Public Sub LoadDataShowsTheSubtreesAsTabsAndTheirNodes()
      Dim l_Tree = NewTree(True)

      ' Tabs follow label order, so Asia comes before Europe even though Europe has SubTree 1.
      Assert.Equal({"Asia", "Europe"}, Tabs(l_Tree).TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
      Dim l_Europe = TreeOf(l_Tree, "Europe")
      Assert.Equal({"France", "Spain"}, l_Europe.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
      ' Children are also sorted by label, so Lyon (ID 4) comes before Paris (ID 3).
      Assert.Equal({"Lyon", "Paris"}, l_Europe.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
      Assert.Equal("Japan", TreeOf(l_Tree, "Asia").Nodes(0).Text)
   End Sub

   <Fact>
   Public Sub AddingASubtreeAndNodesWritesThemInLabelOrder()
      Dim l_Tree = NewTree(False)

      AnswerInput("Europe")
      ' In these tests, tab-menu item 0 adds a subtree, and node-menu items 2, 3 and 4 add, rename
      ' and delete.
      Tabs(l_Tree).ContextMenu.MenuItems(0).PerformClick()
      Dim l_Europe = TreeOf(l_Tree, "Europe")
      Assert.NotNull(l_Europe)
      For Each s_Label In {"Spain", "France"}
         ' Clearing the selection makes each node a top-level node of the subtree.
         l_Europe.SelectedNode = Nothing
         AnswerInput(s_Label)
         l_Europe.ContextMenu.MenuItems(2).PerformClick()
         l_Europe = TreeOf(l_Tree, "Europe")
      Next
      AnswerInput("Paris")
      ' No node is selected by hand here, yet Paris ends up under France, so the France just added
      ' is still selected.
      l_Europe.ContextMenu.MenuItems(2).PerformClick()

      ' France, added last, went before Spain; Paris went under the selected France.
      Assert.Equal("Europe:0 France:1 Paris:2 Spain:3", Rows("TreeID = 1"))
      l_Europe = TreeOf(l_Tree, "Europe")
      Assert.Equal({"France", "Spain"}, l_Europe.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
      Assert.Equal("Paris", l_Europe.SelectedNode.Text)
      Assert.Equal("France", l_Europe.SelectedNode.Parent.Text)
   End Sub

   <Fact>
   Public Sub RenamingReSortsTheBranchAndTellsTheNewLabel()
      Dim l_Tree = NewTree(True)
      Dim l_Changed As DataTree.DataTree.LabelChangeEventArgs = Nothing
      AddHandler l_Tree.AfterLabelChange, Sub(s, e) l_Changed = e
      ' Selects France (ID 2) so that the rename acts on it.
      l_Tree.ValueSet("2", True)

      AnswerInput("Wales")
      TreeOf(l_Tree, "Europe").ContextMenu.MenuItems(3).PerformClick()

      ' Wales now sorts after Spain, so France's whole branch moves behind Spain with its
      ' children, giving sequences 2, 3 and 4.
      Assert.Equal("Europe:0 Spain:1 Wales:2 Lyon:3 Paris:4", Rows("TreeID = 1 AND SubTree = 1"))
      Assert.Equal(2, l_Changed.ID)
      Assert.Equal("Wales", l_Changed.Text)
   End Sub

   <Fact>
   Public Sub ValueSetSelectsTheNodeThatValueGetGives()
      Dim l_Tree = NewTree(True)

      l_Tree.ValueSet("7", True)
      Assert.Equal(7, l_Tree.ValueGet())
      Assert.Equal("Asia", Tabs(l_Tree).SelectedTab.Text)
      l_Tree.ValueSet("3", True)
      Assert.Equal(3, l_Tree.ValueGet())
      l_Tree.ValueSet("", True)
      Assert.Equal(-1, l_Tree.ValueGet())
   End Sub

   <Fact>
   Public Sub GetBranchSQLSelectsExactlyTheNodeAndItsDescendants()
      Dim l_Tree = NewTree(True)
      Dim i_Min, i_Max As Integer

      ' France sits at sequence 1 and its last descendant, Paris, at 3. Those bounds come back
      ' through the ByRef arguments, and the returned condition can be used directly in Rows.
      Dim s_SQL = l_Tree.GetBranchSQL(2, i_Min, i_Max)

      Assert.Equal("France:1 Lyon:2 Paris:3", Rows(s_SQL))
      Assert.Equal(1, i_Min)
      Assert.Equal(3, i_Max)
   End Sub

   <Fact>
   Public Sub DeletingANodeRemovesItsBranchAndClosesTheGap()
      Dim l_Tree = NewTree(True)
      Dim l_Before As DataTree.DataTree.DeleteNodeEventArgs = Nothing
      AddHandler l_Tree.BeforeNodeDelete, Sub(s, e) l_Before = e
      l_Tree.ValueSet("2", True)

      TreeOf(l_Tree, "Europe").ContextMenu.MenuItems(4).PerformClick()

      ' The event reports the branch as a sequence range within one subtree. NewOwnerID is -1.
      Assert.Equal("PC_DTNodes.TreeID = 1 AND PC_DTNodes.SubTree = 1 AND PC_DTNodes.SqncNum BETWEEN 1 AND 3", l_Before.BranchSQL)
      Assert.Equal(-1, l_Before.NewOwnerID)
      Dim l_IDs As New XmlDocument
      l_IDs.LoadXml(l_Before.SubIDsXML)
      ' IDs 2, 3 and 4 are sorted as text, so the order in which the XML lists them does not
      ' matter.
      Assert.Equal({"2", "3", "4"}, l_IDs.SelectNodes("/*/Data/ID").Cast(Of XmlNode).Select(Function(n) n.InnerText).OrderBy(Function(x) x))
      ' Removing three rows moves Spain from sequence 4 to 1. Asia's rows keep their numbers.
      Assert.Equal("Europe:0 Spain:1 Asia:0 Japan:1", Rows("TreeID = 1"))
      Assert.Equal({"Spain"}, TreeOf(l_Tree, "Europe").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
   End Sub

   <Fact>
   Public Sub ACancelledDeleteLeavesTheBranch()
      Dim l_Tree = NewTree(True)
      Dim s_SQL As String = ""
      ' The branch SQL is still supplied to a handler that cancels. Paris has no children, so it
      ' covers only sequence 3.
      AddHandler l_Tree.BeforeNodeDelete, Sub(s, e)
                                             s_SQL = e.BranchSQL
                                             e.Cancel = True
                                          End Sub
      l_Tree.ValueSet("3", True)

      TreeOf(l_Tree, "Europe").ContextMenu.MenuItems(4).PerformClick()

      Assert.Equal("Paris:3", Rows(s_SQL))
      Assert.Equal("Europe:0 France:1 Lyon:2 Paris:3 Spain:4 Asia:0 Japan:1", Rows("TreeID = 1"))
   End Sub

   ' As the co-ordinates picker uses it: the data is edited through EditData and shown through
   ' FormatLabel, and only the Select menu chooses a node.
   <Fact>
   Public Sub EditedDataIsSavedShownAndGivenBySelect()
      Dim l_Tree = NewTree(True)
      Dim l_Selected As DataTree.DataTree.SelectNodeEventArgs = Nothing
      ' With both menus included, node-menu item 0 is Select and item 1 is Edit.
      l_Tree.IncludeSelectMenu = True
      l_Tree.IncludeEditMenu = True
      AddHandler l_Tree.EditData, Sub(s, e) e.Data = "<Data><CoOrd LAT=""48.9"" /></Data>"
      AddHandler l_Tree.FormatLabel, Sub(s, e) e.Label &= If(e.Data = "", "", " (48.9)")
      AddHandler l_Tree.Selected, Sub(s, e) l_Selected = e
      l_Tree.ValueSet("3", True)

      TreeOf(l_Tree, "Europe").ContextMenu.MenuItems(1).PerformClick()
      ' Moving the tree view's selection to Spain does not raise Selected.
      TreeOf(l_Tree, "Europe").SelectedNode = TreeOf(l_Tree, "Europe").Nodes(1)
      Assert.Null(l_Selected)
      l_Tree.ValueSet("3", True)
      TreeOf(l_Tree, "Europe").ContextMenu.MenuItems(0).PerformClick()

      Assert.Equal("<Data><CoOrd LAT=""48.9"" /></Data>", Rows2("SELECT Data FROM PC_DTNodes WHERE ID = 3"))
      ' FormatLabel adds " (48.9)" to the shown label of a node with data, but Selected reports
      ' the bare label "Paris".
      Assert.Equal("Paris (48.9)", TreeOf(l_Tree, "Europe").SelectedNode.Text)
      Assert.Equal(3, l_Selected.ID)
      Assert.Equal("Paris", l_Selected.Text)
      Assert.Equal("<Data><CoOrd LAT=""48.9"" /></Data>", l_Selected.Data)
   End Sub

   <Fact>
   Public Sub DeletingASubtreeRemovesItsTabAndAllItsNodes()
      Dim l_Tree = NewTree(True)
      Dim s_SQL As String = ""
      AddHandler l_Tree.BeforeSubTreeDelete, Sub(s, e) s_SQL = e.SubTreeSQL
      ' Called only to make Europe the selected tab, so that tab-menu item 2 deletes that subtree.
      TreeOf(l_Tree, "Europe")

      Tabs(l_Tree).ContextMenu.MenuItems(2).PerformClick()

      Assert.Equal("PC_DTNodes.TreeID = 1 AND PC_DTNodes.SubTree = 1", s_SQL)
      Assert.Equal("Asia:0 Japan:1", Rows("TreeID = 1"))
      Assert.Equal({"Asia"}, Tabs(l_Tree).TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
   End Sub

   Private Function NewTreeInfo() As XmlDocument
      Dim l_Info As New XmlDocument
      l_Info.LoadXml("<Data Prefix=""PC_"" TreeID=""-1"" Name="""" SubTreeName="""" NodeName="""" Category=""I"" />")
      Return l_Info
   End Function

   <Fact>
   Public Sub SaveTreeMakesTheTreeNamedInTheDialog()
      Answer("btnOK", "txtName", "Cameras", "txtSubTree", "Make", "txtNode", "Model")
      Dim l_Saved = DataTree.DataTree.SaveTree(NewTreeInfo(), Catalogue.DBParams(ms_File), Nothing)

      Assert.Equal("4", l_Saved.DocumentElement.GetAttribute("TreeID"))
      Assert.Equal("Cameras|Make|Model|I", Rows2("SELECT Name, SubTreeName, NodeName, Category FROM PC_DTTrees WHERE TreeID = 4"))
   End Sub

   <Fact>
   Public Sub SaveTreeCancelledMakesNoTree()
      Answer("btnClose")
      Dim l_Saved = DataTree.DataTree.SaveTree(NewTreeInfo(), Catalogue.DBParams(ms_File), Nothing)

      ' Closing the dialog leaves TreeID at -1 and adds no row.
      Assert.Equal("-1", l_Saved.DocumentElement.GetAttribute("TreeID"))
      Assert.Equal("3", Rows2("SELECT COUNT(*) FROM PC_DTTrees"))
   End Sub

   Private Function Rows2(ByVal s_SQL As String) As String
      ' Joins the first row's fields with "|", so it throws when the query returns no row.
      Return String.Join("|", Catalogue.Table(ms_File, s_SQL).Rows(0).ItemArray)
   End Function

   ' The program's tree delete: the user confirms in a message box, then the tree and its nodes go.
   <Fact>
   Public Sub DeleteRemovesTheWholeTreeWhenTheUserConfirms()
      Dim l_Tree = NewTree(True)
      Dim s_SQL As String = ""
      AddHandler l_Tree.BeforeTreeDelete, Sub(s, e) s_SQL = e.SubTreeSQL
      ' "Yes" matches the message box's button by its caption.
      Answer("Yes")

      Assert.True(l_Tree.Delete())

      ' The whole-tree condition has no SubTree term.
      Assert.Equal("PC_DTNodes.TreeID = 1", s_SQL)
      Assert.Equal("", Rows("TreeID = 1"))
      Assert.Equal("0", Rows2("SELECT COUNT(*) FROM PC_DTTrees WHERE TreeID = 1"))
      Assert.Equal(0, Tabs(l_Tree).TabPages.Count)
   End Sub

   <Fact>
   Public Sub ListTreesListsTheCataloguesImageTrees()
      Dim l_Doc As New XmlDocument
      l_Doc.LoadXml(DataTree.DataTree.ListTrees("PC_", "I", Catalogue.DBParams(ms_File)))

      Assert.Equal({"Locations", "Subjects"}, l_Doc.SelectNodes("/*/Data/Name").Cast(Of XmlNode).Select(Function(n) n.InnerText))
      Assert.Equal("1", l_Doc.SelectSingleNode("/*/Data[Name='Locations']/TreeID").InnerText)
   End Sub

   <Fact>
   Public Sub MvDataTreeAddsTheSelectedNodeToItsGrid()
      Licences.Grant(GetType(DataTree.DataTree), GetType(mvDataTree.mvDataTree), GetType(DataGrid.DataGrid))
      Catalogue.Run(ms_File, mcs_Seed)
      Dim l_Form As New Form
      Dim l_MV As New mvDataTree.mvDataTree
      mo_Controls.Add(l_Form)
      l_Form.Controls.Add(l_MV)
      l_Form.Show()
      l_MV.LoadTree("PC_", "Locations", Catalogue.DBParams(ms_File), "Region", "Location", "ID", "Label")

      Dim l_Europe = TreeOf(l_MV.Controls.OfType(Of DataTree.DataTree).First, "Europe")
      l_Europe.SelectedNode = l_Europe.Nodes(1)
      l_Europe.SelectedNode = l_Europe.Nodes(0).Nodes(1)
      l_Europe.SelectedNode = l_Europe.Nodes(0)

      ' The grid's XML root is the name given, in upper case. Spain, then Paris, then France are
      ' selected: Spain fills ID1/Text1, the second-level Paris fills ID2/Text2 of the same row,
      ' and France starts row 2.
      Dim l_Row = l_MV.GetXML("Places").SelectSingleNode("/PLACES/Row")
      Assert.Equal({"5", "Spain", "3", "Paris"}, {"ID1", "Text1", "ID2", "Text2"}.Select(Function(f) l_Row(f).InnerText))
      Assert.Equal("France", l_MV.GetXML("Places").SelectSingleNode("/PLACES/Row[2]/Text1").InnerText)
   End Sub

End Class
