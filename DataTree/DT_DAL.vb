Option Explicit On 

Imports System.Data
Imports AppFrame.AF_Utils

''' <summary>
''' DT_DAL stores trees in two tables. DTNodes holds the nodes and DTTrees holds the tree headers,
''' and both table names get the Prefix value from the request XML in front of them. DataRead turns
''' one process ID into one command through GetCmd and runs it. DataWrite sends each ID to a helper,
''' and some helpers chain several GetCmd commands inside one transaction.
''' </summary>
Friend Class DT_DAL
	Inherits AF_DAL

	''' <summary>
	''' The connection string or parameter text goes unchanged to the AF_DAL base constructor.
	''' </summary>
	Public Sub New(ByVal s_DBParams As String)
        MyBase.New(s_DBParams)
	End Sub

#Region " - - - - - Properties: "
#End Region

#Region " - - - - - Public Methods: "

	''' <summary>
	''' Builds the command for processID from the XML in Vals, logs it, and returns the string that
	''' GetData produces for it through p_DoCommand.
	''' </summary>
	Public Overrides Function DataRead(ByVal processID As Integer, ByVal Vals As String) As String
        Dim Cmd As IDbCommand

		If processID <= DT_ProcessIdentifiers.PIMin Or _
		 processID >= DT_ProcessIdentifiers.PIMax Then
		End If

        Cmd = GetCmd(processID, Vals)
        p_DebugCommand(Cmd)
        Dim s : s = p_DoCommand(Cmd)
        Cmd = Nothing
        Return s
	End Function

    ''' <summary>
    ''' Each write process ID maps to one helper, and xmlReturn receives that helper's result. An ID
    ''' with no Case leaves xmlReturn as the caller passed it. Label_Update and Node_DataUpdate go
    ''' through p_SaveData_1, which opens its own transaction. Tree_Delete goes through
    ''' p_SaveData_2, which does not. ConnectionDetails is passed on only to p_Tree_Save.
    ''' </summary>
    Public Overrides Sub DataWrite(ByVal processID As Integer, ByVal Vals As String, ByRef xmlReturn As String, Optional ByRef ConnectionDetails As AF_DAL.clsConnectionDetails = Nothing)
		If processID <= DT_ProcessIdentifiers.PIMin Or _
			processID >= DT_ProcessIdentifiers.PIMax Then
		End If

        Select Case processID
            Case DT_ProcessIdentifiers.DT_PI_SubTree_Save
                xmlReturn = p_Save_SubTree(Vals)
            Case DT_ProcessIdentifiers.DT_PI_Node_Save
                xmlReturn = p_Save_Node(Vals)
            Case DT_ProcessIdentifiers.DT_PI_Node_Delete
                xmlReturn = p_Node_Delete(Vals)
            Case DT_ProcessIdentifiers.DT_PI_Node_Reposition
                xmlReturn = p_Node_Reposition(Vals)
            Case DT_ProcessIdentifiers.DT_PI_Tree_Delete
                xmlReturn = p_SaveData_2(processID, Vals)
            Case DT_ProcessIdentifiers.DT_PI_Label_Update, DT_ProcessIdentifiers.DT_PI_Node_DataUpdate
                xmlReturn = p_SaveData_1(processID, Vals)
            Case DT_ProcessIdentifiers.DT_PI_Label_Resequence
                xmlReturn = p_LabelResequence(Vals)
            Case DT_ProcessIdentifiers.DT_PI_Tree_Save
                xmlReturn = p_Tree_Save(Vals, ConnectionDetails)
        End Select
    End Sub

#End Region

#Region " - - - - - Private methods: "

    ''' <summary>
    ''' Builds the command for either a process ID or a sub-process ID. The two enums use ranges
    ''' that do not overlap, so one Select can serve both. Parameters are positional "?" markers, so
    ''' the order of the AddParameter calls must match the order of the markers in the SQL. A name
    ''' given to a parameter does not place it. An ID with no Case returns a command with no text.
    ''' </summary>
    Protected Function GetCmd(ByVal processID As Integer, ByVal Vals As String) As IDbCommand
        Dim Cmd As IDbCommand
        Dim xDoc As New Xml.XmlDocument
        Dim sPrefix As String

        Cmd = MyBase.GetCmd()
        sPrefix = ""

        Cmd.CommandType = CommandType.Text

        ' For DT_SPI_PassThrough, Vals is raw SQL rather than XML. LoadXml then throws, the Catch
        ' swallows it and sPrefix stays empty. The PassThrough Case never reads xDoc, so this does
        ' no harm there.
        Try
            xDoc.LoadXml(Vals)
            sPrefix = GetXMLAttribute(xDoc.ChildNodes(0), "Prefix", "", "")
        Catch
        End Try

        Select Case processID
            Case DT_ProcessIdentifiers.DT_PI_BranchIDs_Read
                ' The text of the BranchSQL element becomes the whole WHERE clause as it stands,
                ' so the caller decides which node IDs are returned.
                Cmd.CommandText = "SELECT ID FROM " & sPrefix & "DTNodes WHERE " & GetXMLText(xDoc.ChildNodes(0), "BranchSQL", True, "", "")

            Case DT_ProcessIdentifiers.DT_PI_GetNodes
                ' Generation 0 rows are the subtree roots: p_Save_SubTree writes them with
                ' Generation 0, and SubTrees_List selects on Generation = 0. This query leaves the
                ' roots out and sorts by subtree, then by sequence, so each subtree's nodes come
                ' back in their stored order.
                Cmd.CommandText = "SELECT ID, ParentID, Label, SqncNum, Generation, SubTree, Data FROM " & sPrefix & "DTNodes" & _
                 " WHERE TreeID = ? AND Generation <> 0" & _
                 " ORDER BY Subtree, SqncNum"
                AddParameter(Cmd, "@TreeID", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "TreeID", "", ""))

            Case DT_ProcessIdentifiers.DT_PI_Label_Update
                Cmd.CommandText = "UPDATE " & sPrefix & "DTNodes SET Label = ? WHERE TreeID = ? AND ID = ? "
                AddParameter(Cmd, "@Label", DA_DataTypes.DA_DataType_VarChar, GetXMLAttribute(xDoc.ChildNodes(0), "Label", "", ""))
                AddParameter(Cmd, "@TreeID", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "TreeID", "", ""))
                AddParameter(Cmd, "@ID", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "ID", "", ""))

            Case DT_ProcessIdentifiers.DT_PI_Node_DataUpdate
                Cmd.CommandText = "UPDATE " & sPrefix & "DTNodes SET Data = ? WHERE TreeID = ? AND ID = ? "
                AddParameter(Cmd, "@Data", DA_DataTypes.DA_DataType_Text, GetXMLAttribute(xDoc.ChildNodes(0), "Data", "", ""))
                AddParameter(Cmd, "@TreeID", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "TreeID", "", ""))
                AddParameter(Cmd, "@ID", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "ID", "", ""))

            Case DT_ProcessIdentifiers.DT_PI_Node_Delete
                ' Deletes every node matched by the caller's BranchSQL. p_Node_Delete then closes
                ' the gap this leaves in the sequence numbers.
                Cmd.CommandText = "DELETE * FROM " & sPrefix & "DTNodes WHERE " & GetXMLText(xDoc.ChildNodes(0), "BranchSQL", True, "", "")

            Case DT_ProcessIdentifiers.DT_PI_SubTree_Read
                Cmd.CommandText = "SELECT SubTree FROM " & sPrefix & "DTNodes WHERE TreeID = ? AND ID = ? "
                AddParameter(Cmd, "@TreeID", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "TreeID", "", ""))
                AddParameter(Cmd, "@ID", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "ID", "", ""))

            Case DT_ProcessIdentifiers.DT_PI_SubTrees_List
                ' This lists only the root rows (Generation 0) of a tree, one per subtree.
                Cmd.CommandText = "SELECT ID, Label, SubTree FROM " & sPrefix & "DTNodes" & _
                 " WHERE TreeID = ? AND Generation = 0" & _
                 " ORDER BY Label"
                AddParameter(Cmd, "@TreeID", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "TreeID", "", ""))

            Case DT_ProcessIdentifiers.DT_PI_Tree_Delete
                Cmd.CommandText = "DELETE * FROM " & sPrefix & "DTTrees WHERE TreeID = ?"
                AddParameter(Cmd, "@TreeID", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "TreeID", "", ""))

            Case DT_ProcessIdentifiers.DT_PI_TreeID_Read
                Cmd.CommandText = "SELECT TreeID FROM " & sPrefix & "DTTrees WHERE Name = ?"
                AddParameter(Cmd, "@Name", DA_DataTypes.DA_DataType_VarChar, GetXMLAttribute(xDoc.ChildNodes(0), "Name", "", ""))

            Case DT_ProcessIdentifiers.DT_PI_Trees_List
                Cmd.CommandText = "SELECT TreeID, Name, SubTreeName, NodeName, Category FROM " & sPrefix & "DTTrees" & _
                 " WHERE Category = ? ORDER BY Name"
                AddParameter(Cmd, "Category", DA_DataTypes.DA_DataType_VarChar, GetXMLAttribute(xDoc.ChildNodes(0), "Category", "", ""))

            Case DT_SubProcessIdentifiers.DT_SPI_PassThrough
                ' The whole of Vals runs as the SQL text. The helpers below build that text
                ' themselves by joining strings.
                Cmd.CommandText = Vals

            Case DT_SubProcessIdentifiers.DT_SPI_SubTree_Save_0
                ' Adds a subtree root. Its ID and SubTree are each one more than the highest in
                ' the tree, and IIF/ISNULL gives 1 when the tree has no rows yet, because MAX then
                ' yields NULL. For example, a tree with IDs 1 to 7 and SubTrees 1 to 3 gets a new
                ' row with ID 8 and SubTree 4. Data starts as an empty string.
                Cmd.CommandText = "INSERT INTO " & sPrefix & "DTNodes(TreeID, ID, ParentID, Label, SqncNum, Generation, SubTree, Data)" & _
                 " SELECT ?, " & _
                   "IIF(ISNULL(MAX(ID)+1), 1, MAX(ID)+1), " & _
                   "?, ?, ?, ?, " & _
                   "IIF(ISNULL(MAX(SubTree)+1), 1, MAX(SubTree)+1), '' " & _
                   "FROM " & sPrefix & "DTNodes WHERE TreeID = ?"
                ' TreeID is bound twice: once as the inserted value and once for the WHERE clause
                ' that scopes the MAX calls.
                AddParameter(Cmd, "@TreeID1", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "TreeID", "", ""))
                AddParameter(Cmd, "@ParentID", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "ParentID", "", ""))
                AddParameter(Cmd, "@Label", DA_DataTypes.DA_DataType_VarChar, GetXMLAttribute(xDoc.ChildNodes(0), "Label", "", ""))
                AddParameter(Cmd, "@SqncNum", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "SqncNum", "", ""))
                AddParameter(Cmd, "@Generation", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "Generation", "", ""))
                AddParameter(Cmd, "@TreeID2", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "TreeID", "", ""))

            Case DT_SubProcessIdentifiers.DT_SPI_SubTree_Save_1
                ' Sets where an existing row sits in the tree: its parent, sequence and
                ' generation. The label and data stay as they are.
                Cmd.CommandText = "UPDATE " & sPrefix & "DTNodes SET ParentID = ?, SqncNum = ?, Generation = ?" & _
                 " WHERE" & vbTab & "ID = ? AND TreeID = ?"
                AddParameter(Cmd, "@ParentID", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "ParentID", "", ""))
                AddParameter(Cmd, "@SqncNum", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "SqncNum", "", ""))
                AddParameter(Cmd, "@Generation", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "Generation", "", ""))
                AddParameter(Cmd, "@ID", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "ID", "", ""))
                AddParameter(Cmd, "@TreeID", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "TreeID", "", ""))

            Case DT_SubProcessIdentifiers.DT_SPI_GetNewID
                ' Finds the row that was just inserted by matching ParentID, SqncNum, Generation
                ' and TreeID. The save helpers put random values into the first three before
                ' inserting, so that this match finds the new row and its generated ID.
                Cmd.CommandText = "SELECT ID, SubTree FROM " & sPrefix & "DTNodes" & _
                 " WHERE ParentID = ? AND SqncNum = ? AND Generation = ? AND TreeID = ?"
                AddParameter(Cmd, "@ParentID", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "ParentID", "", ""))
                AddParameter(Cmd, "@SqncNum", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "SqncNum", "", ""))
                AddParameter(Cmd, "@Generation", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "Generation", "", ""))
                AddParameter(Cmd, "@TreeID", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "TreeID", "", ""))

            Case DT_SubProcessIdentifiers.DT_SPI_Node_Save_0
                ' Same ID rule as SubTree_Save_0. Here the caller supplies SubTree and Data,
                ' because the node joins a subtree that already exists.
                Cmd.CommandText = "INSERT INTO " & sPrefix & "DTNodes(TreeID, ID, ParentID, Label, SqncNum, Generation, SubTree, Data)" & _
                 " SELECT ?, " & _
                   "IIF(ISNULL(MAX(ID)+1), 1, MAX(ID)+1), " & _
                   "?, ?, ?, ?, " & _
                   "?, ? " & _
                   "FROM " & sPrefix & "DTNodes WHERE TreeID = ?"
                AddParameter(Cmd, "@TreeID1", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "TreeID", "", ""))
                AddParameter(Cmd, "@ParentID", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "ParentID", "", ""))
                AddParameter(Cmd, "@Label", DA_DataTypes.DA_DataType_VarChar, GetXMLAttribute(xDoc.ChildNodes(0), "Label", "", ""))
                AddParameter(Cmd, "@SqncNum", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "SqncNum", "", ""))
                AddParameter(Cmd, "@Generation", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "Generation", "", ""))
                AddParameter(Cmd, "@SubTree", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "SubTree", "", ""))
                AddParameter(Cmd, "@Data", DA_DataTypes.DA_DataType_Text, GetXMLAttribute(xDoc.ChildNodes(0), "Data", "", ""))
                AddParameter(Cmd, "@TreeID2", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "TreeID", "", ""))

            Case DT_SubProcessIdentifiers.DT_SPI_Resequence
                ' Opens a free slot in a subtree. Every node at or after SqncNum moves up by one.
                ' For example, SqncNum 3 with nodes 1 to 5 turns nodes 3, 4 and 5 into 4, 5 and 6,
                ' and slot 3 is left free.
                Cmd.CommandText = "UPDATE " & sPrefix & "DTNodes SET SqncNum = SqncNum + 1" & _
                 " WHERE TreeID = ? AND SubTree = ? AND SqncNum >= ?"
                AddParameter(Cmd, "@TreeID", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "TreeID", "", ""))
                AddParameter(Cmd, "@SubTree", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "SubTree", "", ""))
                AddParameter(Cmd, "@SqncNum", DA_DataTypes.DA_DataType_Integer, GetXMLAttribute(xDoc.ChildNodes(0), "SqncNum", "", ""))

            Case DT_SubProcessIdentifiers.DT_SPI_Tree_Update
                ' Writes the final header values for a tree. p_Tree_Save uses it both for new rows
                ' and for rows that already exist.
                Cmd.CommandText = "UPDATE " & sPrefix & "DTTrees SET Name = ?, SubTreeName = ?, NodeName = ?, Category = ?" & _
                 " WHERE TreeID = ?"
                AddParameter(Cmd, "@Name", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xDoc.ChildNodes(0), "Name", True, "", ""))
                AddParameter(Cmd, "@SubTreeName", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xDoc.ChildNodes(0), "SubTreeName", True, "", ""))
                AddParameter(Cmd, "@NodeName", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xDoc.ChildNodes(0), "NodeName", True, "", ""))
                AddParameter(Cmd, "@Category", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xDoc.ChildNodes(0), "Category", True, "", ""))
                AddParameter(Cmd, "@TreeID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xDoc.ChildNodes(0), "TreeID", True, "", ""))
        End Select

        xDoc = Nothing

        GetCmd = Cmd
        Cmd = Nothing
    End Function

	''' <summary>
	''' Logs and runs the command through GetData and returns its string result. Any exception is
	''' thrown again to the caller, so rollback is handled by the transactional helpers.
	''' </summary>
	Private Function p_DoCommand(ByVal Cmd As IDbCommand) As Object
		Dim sTemp As String
        Try
            p_DebugCommand(Cmd)
            sTemp = GetData(Cmd)
        Catch eX As Exception
            Throw eX
        End Try

        p_DoCommand = sTemp
	End Function

	''' <summary>
	''' All of this runs in one transaction. First the label is updated: p_SaveData_2 opens no
	''' transaction of its own, so that update runs inside this one. Then p_Shuffle moves the
	''' sequence block oldMin..oldMax to newMin..newMax. On failure everything rolls back and the
	''' exception is thrown again. On success the result is an empty string.
	''' </summary>
	Private Function p_LabelResequence(ByVal s_Params As String)
		Dim xDoc As New Xml.XmlDocument
		Dim sError As String
		Dim iMaxNewSqnc As Integer
		Dim iMinNewSqnc As Integer
		Dim iMaxOldSqnc As Integer
		Dim iMinOldSqnc As Integer
		Dim iSubTree As Integer
		Dim iTreeID As Integer
		Dim s_Prefix As String

		xDoc.LoadXml(s_Params)
		sError = ""

		Try
			Me.BeginTransaction()

			s_Prefix = GetXMLText(xDoc.ChildNodes(0), "Prefix", True, "", "")
			' These values are assigned straight to Integer variables. Text that is not numeric or
			' is empty throws here, and the transaction rolls back.
			iTreeID = GetXMLText(xDoc.ChildNodes(0), "TreeID", True, "", "")
			iSubTree = GetXMLText(xDoc.ChildNodes(0), "SubTree", True, "", "")
			p_SaveData_2(DT_ProcessIdentifiers.DT_PI_Label_Update, s_Params)
			iMinOldSqnc = GetXMLText(xDoc.ChildNodes(0), "oldMinSqnc", True, "", "")
			iMaxOldSqnc = GetXMLText(xDoc.ChildNodes(0), "oldMaxSqnc", True, "", "")
			iMinNewSqnc = GetXMLText(xDoc.ChildNodes(0), "newMinSqnc", True, "", "")
			iMaxNewSqnc = GetXMLText(xDoc.ChildNodes(0), "newMaxSqnc", True, "", "")

			p_Shuffle(s_Prefix, iTreeID, iSubTree, iMinOldSqnc, iMaxOldSqnc, iMinNewSqnc, iMaxNewSqnc)

			xDoc = Nothing

			Me.CommitTransaction("")
		Catch eX As Exception
			sError = ""
			Me.RollbackTransaction()
            Throw eX
        End Try

		p_LabelResequence = sError
	End Function

	''' <summary>
	''' Deletes the nodes that BranchSQL selects. If the XML gives a SubTree, it then moves the
	''' later nodes down to close the gap. This method opens no transaction, so the two statements
	''' commit separately unless the caller has one open.
	''' </summary>
	Private Function p_Node_Delete(ByVal s_Params As String)
		Dim xDoc As New Xml.XmlDocument
		Dim Cmd As IDbCommand
		Dim sError As String
		Dim iTotal As Integer
		Dim iMaxSqnc As Integer
		Dim iMinSqnc As Integer
		Dim iSubTree As Integer
		Dim iTreeID As Integer
		Dim s_Prefix As String
		Dim s_Update As String

		xDoc.LoadXml(s_Params)
		sError = ""

		Try
			p_SaveData_2(DT_ProcessIdentifiers.DT_PI_Node_Delete, s_Params)
			' The default of "-1" means "no SubTree given", and then the renumbering step is
			' skipped.
			iSubTree = GetXMLText(xDoc.ChildNodes(0), "SubTree", True, "-1", "")

			If iSubTree <> -1 Then
				iMinSqnc = GetXMLText(xDoc.ChildNodes(0), "MinSqnc", True, "", "")
				iMaxSqnc = GetXMLText(xDoc.ChildNodes(0), "MaxSqnc", True, "", "")
				' iTotal is the number of sequence slots removed. For example, MinSqnc 4 and
				' MaxSqnc 6 give 3, so the rows at 7 and 8 become 4 and 5.
				iTotal = (iMaxSqnc - iMinSqnc) + 1
				s_Prefix = GetXMLText(xDoc.ChildNodes(0), "Prefix", True, "", "")
				iTreeID = GetXMLText(xDoc.ChildNodes(0), "TreeID", True, "", "")
				s_Update = "UPDATE " & s_Prefix & "DTNodes SET SqncNum = SqncNum - " & iTotal & _
				 " WHERE TreeID = " & iTreeID & " AND SubTree = " & iSubTree & _
				 " AND SqncNum > " & iMaxSqnc
			End If

			If iSubTree <> -1 Then
				' s_Update is built only under the same iSubTree check, so it always has a value
				' when it runs here.
				Cmd = GetCmd(DT_SubProcessIdentifiers.DT_SPI_PassThrough, s_Update)
                p_DoCommand(Cmd)
			End If

			Cmd = Nothing
			xDoc = Nothing
		Catch eX As Exception
			sError = ""
            Throw eX
        End Try

		p_Node_Delete = sError
	End Function

	''' <summary>
	''' Moves a run of NumNodes nodes that starts at OldSqnc to a new place. It runs three steps in
	''' one transaction: shift the block's generations, re-parent the node with the given ID, then
	''' move the block's sequence numbers. A failure rolls back and the exception is thrown again.
	''' </summary>
	Private Function p_Node_Reposition(ByVal s_Params As String)
		Dim xDoc As New Xml.XmlDocument
		Dim Cmd As IDbCommand
		Dim sError As String
		Dim s_Sql As String
		Dim s_Parent As String
		Dim s_Prefix As String
		Dim i_Gen As Integer
		Dim i_OldGen As Integer
		Dim i_NewGen As Integer
		Dim i_NumNodes As Integer
		Dim i_OldSqnc As Integer
		Dim i_NewSqnc As Integer
		Dim i_ID As Integer
		Dim i_SubTree As Integer
		Dim i_TreeID As Integer

		xDoc.LoadXml(s_Params)
		sError = ""
		Try
			Me.BeginTransaction()

			s_Prefix = GetXMLText(xDoc.ChildNodes(0), "Prefix", True, "", "")
			i_TreeID = GetXMLText(xDoc.ChildNodes(0), "TreeID", True, "", "")
			i_SubTree = GetXMLText(xDoc.ChildNodes(0), "SubTree", True, "", "")
			i_ID = GetXMLText(xDoc.ChildNodes(0), "ID", True, "", "")
			i_OldSqnc = GetXMLText(xDoc.ChildNodes(0), "OldSqnc", True, "", "")
			i_NewSqnc = GetXMLText(xDoc.ChildNodes(0), "NewSqnc", True, "", "")
			i_NumNodes = GetXMLText(xDoc.ChildNodes(0), "NumNodes", True, "", "")
			i_OldGen = GetXMLText(xDoc.ChildNodes(0), "OldGen", True, "", "")
			i_NewGen = GetXMLText(xDoc.ChildNodes(0), "NewGen", True, "", "")
			' The amount by which every generation in the block changes. For example, OldGen 3 and
			' NewGen 1 give 2, so each node in the block moves up two generations.
			i_Gen = i_OldGen - i_NewGen

			' BETWEEN includes both ends, so the block runs from OldSqnc to OldSqnc + NumNodes -
			' 1. For example, OldSqnc 5 with NumNodes 3 covers 5 to 7. Both this update and the
			' next select rows by the old positions, so they must run before p_Shuffle renumbers
			' the block.
			s_Sql = "UPDATE " & s_Prefix & "DTNodes SET Generation = Generation - " & i_Gen & _
			 " WHERE TreeID = " & i_TreeID & " AND SubTree = " & i_SubTree & _
			 " AND SqncNum BETWEEN " & i_OldSqnc & " AND " & (i_OldSqnc + i_NumNodes) - 1

			Cmd = GetCmd(DT_SubProcessIdentifiers.DT_SPI_PassThrough, s_Sql)
            p_DoCommand(Cmd)

			' Update new parent of Root
			s_Parent = GetXMLText(xDoc.ChildNodes(0), "ParentID", True, "", "")
			' CInt throws if ParentID is not numeric, which rolls back the generation update
			' above.
			s_Sql = "UPDATE " & s_Prefix & "DTNodes SET ParentID = " & CInt(s_Parent) & _
			 " WHERE TreeID = " & i_TreeID & " AND ID = " & i_ID
			Cmd = GetCmd(DT_SubProcessIdentifiers.DT_SPI_PassThrough, s_Sql)
            p_DoCommand(Cmd)

            p_Shuffle(s_Prefix, i_TreeID, i_SubTree, i_OldSqnc, i_OldSqnc + i_NumNodes - 1, i_NewSqnc, i_NewSqnc + i_NumNodes - 1)
            xDoc = Nothing
			Cmd = Nothing

			Me.CommitTransaction("")
		Catch eX As Exception
			sError = ""
			Cmd = Nothing
			Me.RollbackTransaction()
            Throw eX
        End Try

		p_Node_Reposition = sError
	End Function

	''' <summary>
	''' Creates a new subtree root. It inserts a row with random ParentID, SqncNum and Generation,
	''' finds the new row through GetNewID, and then sets those three columns to 0 so that it counts
	''' as a root. It returns the GetNewID result XML, which holds the new ID and SubTree. On
	''' failure it shows the error in a message box, rolls back and returns an empty string, without
	''' throwing again.
	''' </summary>
	Private Function p_Save_SubTree(ByVal s_Params As String) As String
		Dim xDoc As New Xml.XmlDocument
		Dim Cmd As IDbCommand
		Dim Rand As Random
		Dim ID As Object
		Dim sDummy As String
		Dim sXML As String
		Dim sSqnc As String
		Dim sTotal As String

		xDoc.LoadXml(s_Params)

		' The random numbers mark the inserted row so that GetNewID can find it. They exist only
		' for the time between the insert and the final update.
		Rand = New Random
		sDummy = CStr(Rand.Next)
		sTotal = CStr(Rand.Next)
		sSqnc = CStr(Rand.Next)
		SetXMLAttribute(xDoc.ChildNodes(0), "ParentID", sDummy)
		SetXMLAttribute(xDoc.ChildNodes(0), "SqncNum", sSqnc)
		SetXMLAttribute(xDoc.ChildNodes(0), "Generation", sTotal)

		Try
			Me.BeginTransaction()

			Cmd = GetCmd(DT_SubProcessIdentifiers.DT_SPI_SubTree_Save_0, xDoc.InnerXml)
            p_DebugCommand(Cmd)
            sDummy = p_DoCommand(Cmd)
            Cmd = Nothing

			Cmd = GetCmd(DT_SubProcessIdentifiers.DT_SPI_GetNewID, xDoc.InnerXml)
            p_DebugCommand(Cmd)
            sXML = p_DoCommand(Cmd)

			xDoc.LoadXml(sXML)
			' Takes the ID from the first child of the result's root, which holds the first
			' matching row.
			ID = GetXMLText(xDoc.ChildNodes(0).ChildNodes(0), "ID", False, "", "")

			' Reloads the original request so that the random markers are gone before the root
			' values are written.
			xDoc.LoadXml(s_Params)
			SetXMLAttribute(xDoc.ChildNodes(0), "ID", ID)
			SetXMLAttribute(xDoc.ChildNodes(0), "ParentID", "0")
			SetXMLAttribute(xDoc.ChildNodes(0), "SqncNum", "0")
			' Generation 0 is what SubTrees_List and GetNodes use to tell a root from other nodes.
			SetXMLAttribute(xDoc.ChildNodes(0), "Generation", "0")

			Cmd = Nothing
			Cmd = GetCmd(DT_SubProcessIdentifiers.DT_SPI_SubTree_Save_1, xDoc.InnerXml)
            p_DebugCommand(Cmd)
            p_DoCommand(Cmd)
            Cmd = Nothing

			xDoc = Nothing
			Rand = Nothing

			Me.CommitTransaction("")
		Catch eX As Exception
			sXML = ""
			System.Windows.Forms.MessageBox.Show(eX.Message)
			Me.RollbackTransaction()
		End Try

		p_Save_SubTree = sXML
    End Function

    ''' <summary>
    ''' Saves one node. If the XML has no ID (default -1), it opens a slot at SqncNum, inserts the
    ''' node with random markers, and reads back its generated ID. In both cases it then sets
    ''' ParentID, SqncNum and Generation from the request. For a new node it returns the GetNewID
    ''' XML. For an existing node sXML is never assigned. Errors are shown, rolled back and not
    ''' thrown again.
    ''' </summary>
    Private Function p_Save_Node(ByVal s_Params As String) As String
        Dim xDoc As New Xml.XmlDocument
        Dim xDoc2 As New Xml.XmlDocument
        Dim i_NewID As Integer
        Dim ID As Integer
        Dim Cmd As IDbCommand
        Dim Rand As Random
        Dim sDummy As String
        Dim sXML As String
        Dim sSqnc As String
        Dim sTotal As String

        xDoc.LoadXml(s_Params)
        ' xDoc keeps the real values for the resequence and the final update. xDoc2 carries the
        ' random markers that are used only for the insert and the lookup.
        xDoc2.LoadXml(s_Params)

        Rand = New Random
        sDummy = CStr(Rand.Next)
        sTotal = CStr(Rand.Next)
        sSqnc = CStr(Rand.Next)

        ID = GetXMLText(xDoc.ChildNodes(0), "ID", True, CStr(-1), "")
        If ID = -1 Then
            SetXMLAttribute(xDoc2.ChildNodes(0), "ParentID", sDummy)
            SetXMLAttribute(xDoc2.ChildNodes(0), "SqncNum", sSqnc)
            SetXMLAttribute(xDoc2.ChildNodes(0), "Generation", sTotal)
        End If

        Try
            Me.BeginTransaction()

            If ID = -1 Then
                ' The slot at the requested SqncNum must be free before the insert. Otherwise the
                ' final update would give the new node the same sequence number as an existing
                ' sibling.
                Cmd = GetCmd(DT_SubProcessIdentifiers.DT_SPI_Resequence, xDoc.InnerXml)
                p_DebugCommand(Cmd)
                sDummy = p_DoCommand(Cmd)
                Cmd = Nothing

                Cmd = GetCmd(DT_SubProcessIdentifiers.DT_SPI_Node_Save_0, xDoc2.InnerXml)
                p_DebugCommand(Cmd)
                sDummy = p_DoCommand(Cmd)
                Cmd = Nothing

                Cmd = GetCmd(DT_SubProcessIdentifiers.DT_SPI_GetNewID, xDoc2.InnerXml)
                p_DebugCommand(Cmd)
                sXML = p_DoCommand(Cmd)
                xDoc2.LoadXml(sXML)
                i_NewID = GetXMLText(xDoc2.ChildNodes(0).ChildNodes(0), "ID", False, "", "")
                ' The ID is copied into xDoc, so the update below targets the new row with the
                ' real position values.
                SetXMLAttribute(xDoc.ChildNodes(0), "ID", i_NewID)
            End If

            Cmd = Nothing
            Cmd = GetCmd(DT_SubProcessIdentifiers.DT_SPI_SubTree_Save_1, xDoc.InnerXml)
            p_DebugCommand(Cmd)
            sDummy = p_DoCommand(Cmd)
            Cmd = Nothing

            xDoc2 = Nothing
            Rand = Nothing
            xDoc = Nothing

            Me.CommitTransaction("")
        Catch eX As Exception
            sXML = ""
            System.Windows.Forms.MessageBox.Show(eX.Message)
            Me.RollbackTransaction()
        End Try

        p_Save_Node = sXML
    End Function

	''' <summary>
	''' Runs the single GetCmd command for processID in its own transaction. A failure rolls back
	''' and the exception is thrown again.
	''' </summary>
	Private Function p_SaveData_1(ByVal processID As DT_ProcessIdentifiers, ByVal vals As String) As String
		Dim Cmd As IDbCommand
		Dim xDoc As New Xml.XmlDocument
		Dim s_Result As String

		xDoc.LoadXml(vals)
		Cmd = GetCmd(processID, vals)
        p_DebugCommand(Cmd)

		Try
			Me.BeginTransaction()
            s_Result = p_DoCommand(Cmd)
            Cmd = Nothing
			Me.CommitTransaction("")
		Catch eX As Exception
            Me.RollbackTransaction()
            Throw eX
        End Try

		xDoc = Nothing
		p_SaveData_1 = s_Result
	End Function

	''' <summary>
	''' Like p_SaveData_1 but without a transaction. When p_LabelResequence calls it, it runs
	''' between that method's Begin and Commit.
	''' </summary>
	Private Function p_SaveData_2(ByVal processID As DT_ProcessIdentifiers, ByVal vals As String) As String
		Dim Cmd As IDbCommand
		Dim xDoc As New Xml.XmlDocument
		Dim s_Result As String

		xDoc.LoadXml(vals)
		Cmd = GetCmd(processID, vals)
        p_DebugCommand(Cmd)

		Try
			s_Result = p_DoCommand(Cmd)
			Cmd = Nothing
		Catch eX As Exception
            Throw eX
        End Try

		xDoc = Nothing
		p_SaveData_2 = s_Result
	End Function

	''' <summary>
	''' Moves the block oldMin..oldMax so that it starts at newMin. The nodes in between shift the
	''' other way to fill the space. It works in three updates and negates values for a while, so
	''' rows already moved fall outside the BETWEEN ranges that follow. This relies on sequence
	''' numbers being non-negative. If the minimums are equal, nothing happens.
	''' </summary>
	Private Sub p_Shuffle(ByVal s_Prefix As String, ByVal i_TreeID As Integer, ByVal i_SubTree As Integer, ByVal i_OldMinSqnc As Integer, ByVal i_OldMaxSqnc As Integer, ByVal i_NewMinSqnc As Integer, ByVal i_NewMaxSqnc As Integer)
		Dim Cmd As IDbCommand
		Dim i_Offset As Integer
		Dim i_AbsOffset As Integer
		Dim i_Total As Integer
		Dim i_NewMin As Integer
		Dim i_NewMax As Integer
		Dim s_Sql As String

		' Worked example, moving up: old block 5 to 7, new block 2 to 4. This gives offset 3 and
		' total 3. The displaced rows 2 to 4 become -5 to -7, the block becomes 2 to 4, and
		' flipping the sign turns -5 to -7 into 5 to 7.
		i_Offset = i_OldMinSqnc - i_NewMinSqnc
		i_AbsOffset = System.Math.Abs(i_Offset)
		i_Total = (i_OldMaxSqnc - i_OldMinSqnc) + 1

		If i_NewMinSqnc <> i_OldMinSqnc Then
			If i_NewMinSqnc < i_OldMinSqnc Then
				i_NewMin = i_NewMinSqnc
				i_NewMax = i_OldMinSqnc - 1
			Else
				i_NewMax = i_NewMaxSqnc
				i_NewMin = i_OldMaxSqnc + 1
                ' Moving down: old block 2 to 4, new block 5 to 7. Offset and total are both -3.
                ' The displaced rows 5 to 7 become -2 to -4, the block 2 to 4 becomes 5 to 7, and
                ' the sign flip turns -2 to -4 into 2 to 4.
                i_Total = i_Total * -1
			End If

			s_Sql = "UPDATE " & s_Prefix & "DTNodes SET SqncNum = -1 * (SqncNum + " & i_Total & _
			 ") WHERE TreeID = " & i_TreeID & " AND SubTree = " & i_SubTree & _
			 " AND SqncNum BETWEEN " & i_NewMin & " AND " & i_NewMax
			Cmd = GetCmd(DT_SubProcessIdentifiers.DT_SPI_PassThrough, s_Sql)
            p_DoCommand(Cmd)

			s_Sql = "UPDATE " & s_Prefix & "DTNodes SET SqncNum = SqncNum - " & i_Offset & _
			 " WHERE TreeID = " & i_TreeID & " AND SubTree = " & i_SubTree & _
			 " AND SqncNum BETWEEN " & i_OldMinSqnc & " AND " & i_OldMaxSqnc
			Cmd = GetCmd(DT_SubProcessIdentifiers.DT_SPI_PassThrough, s_Sql)
            p_DoCommand(Cmd)

			' This restores the sign of the displaced rows parked by the first update. The block
			' itself was never made negative.
			s_Sql = "UPDATE " & s_Prefix & "DTNodes SET SqncNum = SqncNum * -1" & _
			 " WHERE TreeID = " & i_TreeID & " AND SubTree = " & i_SubTree & _
			 " AND SqncNum < 0"
			Cmd = GetCmd(DT_SubProcessIdentifiers.DT_SPI_PassThrough, s_Sql)
			p_DoCommand(Cmd)
		End If
	End Sub

    ''' <summary>
    ''' Creates or updates a DTTrees row. If ConnectionDetails is Nothing, it runs in its own
    ''' transaction and swallows errors. Otherwise it uses the caller's connection and throws any
    ''' error again after setting the result. It returns the request element with TreeID filled in,
    ''' or an empty string on failure.
    ''' </summary>
    Private Function p_Tree_Save(ByVal s_Data As String, ByRef ConnectionDetails As AF_DAL.clsConnectionDetails) As String
        Dim myDoc As Xml.XmlDocument
        Dim myNode As Xml.XmlNode
        Dim cmd As IDbCommand
        Dim s_SQL As String
        Dim s_Name As String
        Dim s_Prefix As String
        Dim s_SubTree As String
        Dim s_Node As String
        Dim s_Category As String
        Dim i_TreeID As Integer
        Dim sNewID As String
        Dim myTempName As String
        Dim myDocTmp As Xml.XmlDocument
        Dim myException As Exception = Nothing

        Try
            If ConnectionDetails Is Nothing Then Me.BeginTransaction()

            myDoc = New Xml.XmlDocument
            myDoc.LoadXml(s_Data)
            ' The shallow clone keeps the element and its attributes but none of its child nodes.
            ' Setting TreeID on it therefore does not change myDoc.
            myNode = myDoc.ChildNodes(0).CloneNode(False)
            i_TreeID = GetXMLText(myNode, "TreeID", True, "", "")
            s_Name = GetXMLText(myNode, "Name", True, "", "")
            s_SubTree = GetXMLText(myNode, "SubTree", True, "", "")
            s_Node = GetXMLText(myNode, "Node", True, "", "")
            s_Prefix = GetXMLText(myNode, "Prefix", True, "", "")
            s_Category = GetXMLText(myNode, "Category", True, "", "")

            ' A TreeID of -1 means a new tree. The row is first inserted under a temporary name so
            ' that its generated TreeID can be found again. The header's other columns hold the
            ' text ? until DT_SPI_Tree_Update writes the real values below.
            If i_TreeID = -1 Then
                ' The temporary name is the hash code of the current time, which is an integer. It
                ' is spliced into the SQL as a literal.
                myTempName = CStr(Now.GetHashCode)
                s_SQL = "INSERT INTO " & s_Prefix & "DTTrees(Name, SubTreeName, NodeName, Category)" & _
                 " VALUES(" & myTempName & ", ""?"", ""?"", ""?"")"
                cmd = GetCmd(DT_SubProcessIdentifiers.DT_SPI_PassThrough, s_SQL)
                GetData(cmd, ConnectionDetails)
                ' MAX picks the newest row if the same temporary name happens to exist more than
                ' once.
                s_SQL = "SELECT MAX(TreeID) AS NewTreeID FROM " & s_Prefix & "DTTrees WHERE Name = """ & myTempName & """"
                cmd = Nothing
                cmd = GetCmd(DT_SubProcessIdentifiers.DT_SPI_PassThrough, s_SQL)
                sNewID = GetData(cmd, ConnectionDetails)
                myDocTmp = New Xml.XmlDocument
                myDocTmp.LoadXml(sNewID)
                i_TreeID = GetXMLText(myDocTmp.ChildNodes(0).ChildNodes(0), "NewTreeID", False, "", "")
                SetXMLAttribute(myNode, "TreeID", i_TreeID)
                myDocTmp = Nothing
            End If

            cmd = GetCmd(DT_SubProcessIdentifiers.DT_SPI_Tree_Update, myNode.OuterXml)
            GetData(cmd, ConnectionDetails)

            sNewID = myNode.OuterXml

            myDoc = Nothing
            myNode = Nothing
            cmd = Nothing

            If ConnectionDetails Is Nothing Then Me.CommitTransaction("")
        Catch eX As Exception
            If ConnectionDetails Is Nothing Then
                Me.RollbackTransaction()
            Else
                ' The exception is kept and thrown after the result is assigned, so a caller that
                ' supplies its own connection can roll back itself.
                myException = eX
            End If
            sNewID = ""
        End Try

        p_Tree_Save = sNewID

        If Not (myException Is Nothing) Then
            Throw myException
        End If
    End Function
#End Region

#Region " - - - - - Internal enumeration:  "

	''' <summary>
	''' The ordinary process IDs lie strictly between PIMin and PIMax. Both DataRead and DataWrite
	''' take them.
	''' </summary>
	Friend Enum DT_ProcessIdentifiers
		PIMin = 0
		DT_PI_Label_Resequence = 1
		DT_PI_Label_Update = 2
		DT_PI_BranchIDs_Read = 3
		DT_PI_GetNodes = 4
		DT_PI_Node_DataUpdate = 5
		DT_PI_Node_Delete = 6
		DT_PI_Node_Reposition = 7
		DT_PI_Node_Save = 8
		DT_PI_SubTree_Read = 9
		DT_PI_SubTrees_List = 10
		DT_PI_SubTree_Save = 11
		DT_PI_TreeID_Read = 12
        DT_PI_Tree_Save = 13
		DT_PI_Tree_Delete = 14
		DT_PI_Trees_List = 15
		PIMax = 16
	End Enum

	''' <summary>
	''' The sub-process IDs start above PIMax, so they never collide with DT_ProcessIdentifiers
	''' inside GetCmd's single Select. Only the private helpers of this class use them.
	''' </summary>
	Private Enum DT_SubProcessIdentifiers
		SPIMin = 17
		DT_SPI_GetNewID = 18
		DT_SPI_Node_Save_0 = 19
		DT_SPI_PassThrough = 20
		DT_SPI_Resequence = 21
		DT_SPI_SubTree_Save_0 = 22
		DT_SPI_SubTree_Save_1 = 23
		DT_SPI_Tree_Update = 24
		SPIMax = 25
	End Enum
#End Region

End Class
