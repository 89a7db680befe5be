' Maps numbered requests from the PhotoCat front end onto SQL against an OLE DB database and
' returns each result as the XML text that the base class's GetData produces. DataRead and
' DataWrite choose a route by process ID. Simple cases become one parameterised command built in
' GetCmd. The multi-step saves and removals for images, logbooks, portfolios, custom data sets and
' searches run in private p_ routines that call GetCmd and p_DoCommand repeatedly, mostly inside
' one transaction. Search state is kept in mi_SearchID and mb_HasDoneKeywords, so an owner search
' must be saved just before the search that uses it, and thumbnail pages read the rows that the
' last search stored.
Option Explicit On 

Imports System.Data
Imports AppFrame.AF_Utils
Imports OleDb
Imports System.Xml
Imports Microsoft.Win32
Imports System.Security.Cryptography.CryptoStream
Imports System.Security.Cryptography


''' <summary>
''' Relies on AF_DAL for the command object, GetData, the transaction calls and p_DebugCommand. This
''' class only chooses and builds the SQL, and sets the order of the steps.
''' </summary>
Public Class PC_DAL
	Inherits AppFrame.AF_DAL

	''' <summary>
	''' Holds the ID under which the current search's rows sit in PC_SearchResults and
	''' PC_OwnerSearch, or -1 when no search is active. p_LoadThumbnails pages through the rows
	''' stored under this ID.
	''' </summary>
	Private mi_SearchID As Integer = -1
	''' <summary>
	''' p_OwnerSearchSave sets this so that the next p_DoSearch keeps mi_SearchID and the owner rows
	''' already saved under it. Every p_DoSearch call clears it again at the end.
	''' </summary>
	Private mb_HasDoneKeywords As Boolean = False

	''' <summary>
	''' The registry key and the global run mode go unchanged to the base constructor.
	''' </summary>
	Public Sub New(ByVal regKey As String)
		MyBase.new(regKey, PC_Main.g_RunMode)
	End Sub 'New

	''' <summary>
	''' Returns the XML text for a read request. Three IDs need several statements and go to their
	''' own routines. Every other ID is turned into a single command by GetCmd and run through
	''' p_DoCommand. Vals holds whatever that route reads: an XML element for most IDs, a FROM
	''' clause or the word CloseSearch for a search, and nothing at all for the List IDs that take
	''' no parameters.
	''' </summary>
	Public Overrides Function DataRead(ByVal processID As Integer, ByVal Vals As String) As String

		'Ensure that a valid processId is passed.

		If processID <= PC_ProcessIdentifiers.PIMin Or processID >= PC_ProcessIdentifiers.PIMax Then
		End If

		'Some read commands are not generic SELECT commands. Handle these first.

		Select Case processID
			' Vals carries PFID and an optional MaxImageNum. The portfolio runs as a search, so it
			' replaces whatever search rows were current.
			Case PC_ProcessIdentifiers.PC_PI_PFolio_Show
				Return p_ShowPortfolio(Vals)
			' Vals is a SQL fragment that starts at FROM, or the literal CloseSearch, which ends
			' the current search.
			Case PC_ProcessIdentifiers.PC_PI_Search
				Return p_DoSearch(Vals)
			' Vals carries the Sequence number at which the 20-row page starts. It should be taken
			' from the MinSequence and MaxSequence that the last search returned.
			Case PC_ProcessIdentifiers.PC_PI_Thumbnails_Load
				Return p_LoadThumbnails(Vals)
			Case Else
				'Carry on
		End Select

		'Fetch the command associated with this processID

		Dim m_Cmd As IDbCommand

		m_Cmd = GetCmd(processID, Vals)

		'Run the command.

		Dim s_Return As String = p_DoCommand(m_Cmd)
		m_Cmd = Nothing
		Return s_Return
	End Function

	''' <summary>
	''' Runs a write request and passes its XML result back through xmlReturn. The cases that do not
	''' assign xmlReturn leave in it whatever the caller put there. These are OwnerSearch_Save,
	''' Test, Image_Update, Upgrade and the three Remove routines for logbooks, entries and release
	''' details. ConnectionDetails reaches only the two IDs routed to p_SaveData_2.
	''' </summary>
	Public Overrides Sub DataWrite(ByVal processID As Integer, ByVal Vals As String, ByRef xmlReturn As String, Optional ByRef ConnectionDetails As AppFrame.AF_DAL.clsConnectionDetails = Nothing)

		'Ensure that a valid processId is passed.

		If processID <= PC_ProcessIdentifiers.PIMin Or processID >= PC_ProcessIdentifiers.PIMax Then
		End If

		'Some write commands require special processing.

		Select Case processID
			' Vals holds the set as the first child of its root element. All of the set's values
			' and every image link to them are removed with it.
			Case PC_ProcessIdentifiers.PC_PI_CustomDataSet_Remove
				xmlReturn = p_CustomDataSet_Remove(Vals)
			' A CDSID of -1 creates the set, and the reply then carries the new ID as NewCDSID.
			Case PC_ProcessIdentifiers.PC_PI_CustomDataSet_Save
				xmlReturn = p_CustomDataSet_Save(Vals)
			' Only prepares the owner list for the next PC_PI_Search. The routine's result is not
			' kept.
			Case PC_ProcessIdentifiers.PC_PI_OwnerSearch_Save
				p_OwnerSearchSave(Vals)
			' An Index of -1 places the image after the highest sequence number in the portfolio.
			Case PC_ProcessIdentifiers.PC_PI_PFolio_AddImage
				xmlReturn = p_PFAddImage(Vals)
			' Saves the header and, when Rename is N, also replaces the whole image list with the
			' children of the root.
			Case PC_ProcessIdentifiers.PC_PI_PFolio_Save
				xmlReturn = p_PortFolio_Save(Vals)
			Case PC_ProcessIdentifiers.PC_PI_PFolio_Delete
				xmlReturn = p_PortFolio_Delete(Vals)
			Case PC_ProcessIdentifiers.PC_PI_Test
				p_Test(PC_ProcessIdentifiers.PC_PI_Test, Vals)
			' An ImageNum of new asks for the next free number, and the reply holds the number
			' used.
			Case PC_ProcessIdentifiers.PC_PI_Image_Insert
				xmlReturn = p_ImageInsert(Vals)
			' Rewrites the image row and replaces its custom data and tree links. xmlReturn keeps
			' the value it came in with.
			Case PC_ProcessIdentifiers.PC_PI_Image_Update
				p_ImageUpdate(Vals)
			' An LBID of -1 creates a logbook. The reply is the logbook read back from the
			' database, or LBID -1 on the one database error the routine handles.
			Case PC_ProcessIdentifiers.PC_PI_LB_Save
				xmlReturn = p_LogBook_Save(Vals)



			' An EntryNum of -1 adds the entry under the next free number in that logbook.
			Case PC_ProcessIdentifiers.PC_PI_LBE_Save
				xmlReturn = p_LBEntry_Save(Vals)
			' Applies the schema steps in order. Each step stops at its first failing statement
			' and the next step runs.
			Case PC_ProcessIdentifiers.PC_PI_Upgrade
				p_UpgradeDB()


			' The LBID -1 marker that p_LogBook_Remove returns on its handled error does not reach
			' xmlReturn, because the result is discarded here.
			Case PC_ProcessIdentifiers.PC_PI_LB_Remove
				p_LogBook_Remove(Vals)

			Case PC_ProcessIdentifiers.PC_PI_LBE_Remove
				p_LBEntry_Remove(Vals)

			' These run through p_SaveData_2, in the caller's transaction when one is given. Every ID not listed goes
			' through p_SaveData_1, which wraps its single command in one.
			Case PC_ProcessIdentifiers.PC_PI_ImageMVCD_Remove, _
				PC_ProcessIdentifiers.PC_PI_Location_SetNew
				xmlReturn = p_SaveData_2(processID, Vals, ConnectionDetails)


			' A CopyNum of -1 adds the next copy number for the image.
			Case PC_ProcessIdentifiers.PC_PI_RD_Save
				xmlReturn = p_ReleaseDetails_Save(Vals)
			Case PC_ProcessIdentifiers.PC_PI_RD_Remove
				p_ReleaseDetails_Remove(Vals)

			' Every remaining ID, including all the simple Insert and Update IDs built in GetCmd,
			' runs as one command in its own transaction.
			Case Else

				xmlReturn = p_SaveData_1(processID, Vals)
		End Select


	End Sub

	''' <summary>
	''' Builds one command for a public ID or an internal step ID, reading parameter values from the
	''' first node of the XML in Vals. The placeholders are positional ? marks, so OLE DB binds the
	''' parameters in the order they are added, not by their @ names. Any edit to a statement must
	''' keep the column list and the AddParameter calls in the same order. Step IDs start at 98 and
	''' public IDs end at 96, so the two enums can share this Select without a clash.
	''' </summary>
	Protected Function GetCmd(ByVal processID As Integer, ByVal Vals As String) As IDbCommand

		Dim m_Cmd As IDbCommand
		Dim xmlDoc As New XmlDocument

		' Starts from the base class's command, and only its text, type and parameters are set
		' here.
		m_Cmd = MyBase.GetCmd()
		m_Cmd.CommandType = CommandType.Text
		' For PassThrough, Vals is raw SQL that does not parse as XML, and the parse error is
		' swallowed. That case never reads xmlDoc, and neither do the List cases that take no
		' parameters, so both work with non-XML or empty Vals.
		Try
			xmlDoc.LoadXml(Vals)
		Catch
			'Ignore errors
		End Try

		Select Case processID

			' All three tables are inner-joined, so a camera is listed only when both its type row
			' and its manufacturer row exist.
			Case PC_ProcessIdentifiers.PC_PI_Cameras_List
				m_Cmd.CommandText = "SELECT CmrID, M.MfrID, MfrDsc, CT.CmrTypeID, CmrTypeDsc, SerialNo " & _
				"FROM PC_Cameras C, PC_CameraTypes CT, PC_Manufacturers M WHERE" & _
				"	CT.CmrTypeID = C.CmrTypeID AND M.MfrID = CT.MfrID ORDER BY MfrDsc, CmrTypeDsc, SerialNo"

			' The camera ID is left to the database, and only the type and the serial number are
			' supplied.
			Case PC_ProcessIdentifiers.PC_PI_Cameras_Insert
				m_Cmd.CommandText = "INSERT INTO PC_Cameras(CmrTypeID, SerialNo) VALUES(?, ?)"
				AddParameter(m_Cmd, "@CmrTypeID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "CmrTypeID", False, "", ""))
				AddParameter(m_Cmd, "@SerialNo", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "SerialNo", False, "", ""))

			' Parameters follow the SET order, and the key comes last to match the WHERE clause.
			Case PC_ProcessIdentifiers.PC_PI_Cameras_Update
				m_Cmd.CommandText = "UPDATE PC_Cameras SET CmrTypeID = ?, SerialNo = ? WHERE	CmrID = ? "
				AddParameter(m_Cmd, "@CmrTypeID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "CmrTypeID", False, "", ""))
				AddParameter(m_Cmd, "@SerialNo", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "SerialNo", False, "", ""))
				AddParameter(m_Cmd, "@CmrID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "CmrID", False, "", ""))

			' Same columns as PC_PI_CmrTypes_List, narrowed to one manufacturer whose MfrID is
			' taken from the root's attributes.
			Case PC_ProcessIdentifiers.PC_PI_CmrTypes_ForMfr_List
				m_Cmd.CommandText = "SELECT CmrTypeID, CT.MfrID, MfrDsc, CmrTypeDsc " & _
				"FROM PC_CameraTypes CT, PC_Manufacturers M WHERE	M.MfrID = CT.MfrID AND CT.MfrID = ?" & _
				" ORDER BY CmrTypeDsc"
				AddParameter(m_Cmd, "@MfrID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "MfrID", True, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_CmrTypes_Insert
				m_Cmd.CommandText = "INSERT INTO PC_CameraTypes(MfrID, CmrTypeDsc) VALUES(?,?)"
				AddParameter(m_Cmd, "@MfrID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "MfrID", False, "", ""))
				AddParameter(m_Cmd, "@CmrTypeDsc", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "CmrTypeDsc", False, "", ""))

			' Unsorted, unlike the other lists, so rows come back in whatever order the database
			' returns them.
			Case PC_ProcessIdentifiers.PC_PI_CmrTypes_List
				m_Cmd.CommandText = "SELECT CmrTypeID, CT.MfrID, MfrDsc, CmrTypeDsc " & _
				"FROM PC_CameraTypes CT, PC_Manufacturers M WHERE	M.MfrID = CT.MfrID"

			Case PC_ProcessIdentifiers.PC_PI_CmrTypes_Update
				m_Cmd.CommandText = "UPDATE PC_CameraTypes SET MfrID = ?, CmrTypeDsc = ? " & _
				"WHERE CmrTypeID = ?"
				AddParameter(m_Cmd, "@MfrID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "MfrID", False, "", ""))
				AddParameter(m_Cmd, "@CmrTypeDsc", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "CmrTypeDsc", False, "", ""))
				AddParameter(m_Cmd, "@CmrTypeID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "CmrTypeID", False, "", ""))

			' Only Name is supplied, and CreatorID is generated by the database.
			Case PC_ProcessIdentifiers.PC_PI_Creators_Insert
				m_Cmd.CommandText = "INSERT INTO PC_ImageCreators(Name) VALUES(?)"
				AddParameter(m_Cmd, "@Name", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Name", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_Creators_List
				m_Cmd.CommandText = "SELECT CreatorID, Name FROM PC_ImageCreators ORDER BY Name"

			Case PC_ProcessIdentifiers.PC_PI_Creators_Update
				m_Cmd.CommandText = "UPDATE PC_ImageCreators SET Name = ? WHERE CreatorID = ?"
				AddParameter(m_Cmd, "@Name", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Name", False, "", ""))
				AddParameter(m_Cmd, "@CreatorID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "CreatorID", False, "", ""))

			' Adds one value to an existing set. The set row itself is written by
			' p_CustomDataSet_Save.
			Case PC_ProcessIdentifiers.PC_PI_CustomData_Insert
				m_Cmd.CommandText = "INSERT INTO PC_CustomData(CDSID, DataValue) VALUES(?,?)"
				AddParameter(m_Cmd, "@CDSID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "CDSID", False, "", ""))
				AddParameter(m_Cmd, "@DataValue", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "DataValue", False, "", ""))

			' Lists one set's values alphabetically by DataValue.
			Case PC_ProcessIdentifiers.PC_PI_CustomData_List
				m_Cmd.CommandText = "SELECT CDID, CDSID, DataValue FROM PC_CustomData WHERE CDSID = ? ORDER BY DataValue"
				AddParameter(m_Cmd, "@CDSID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "CDSID", True, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_CustomData_Update
				m_Cmd.CommandText = "UPDATE PC_CustomData SET DataValue = ? WHERE CDID = ?"
				AddParameter(m_Cmd, "@DataValue", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "DataValue", False, "", ""))
				AddParameter(m_Cmd, "@CDID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "CDID", False, "", ""))

			' CDSTypeID comes back with each set so the caller can tell the kinds of set apart.
			Case PC_ProcessIdentifiers.PC_PI_CustomDataSets_List
				m_Cmd.CommandText = "SELECT CDSID, Label, CDSTypeID FROM PC_CustomDatasets ORDER BY Label"

			' Gives one row per custom value linked to the image, together with the set that value
			' belongs to, by joining each link to its value.
			Case PC_ProcessIdentifiers.PC_PI_CustomImageData_Read
				m_Cmd.CommandText = "SELECT CDSID, CID.CDID FROM PC_CustomImageData CID, PC_CustomData CD WHERE CD.CDID = CID.CDID AND ImageNum = ?"
				AddParameter(m_Cmd, "@ImageNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", True, "", ""))

			' FSpeedID ties a film to a row in PC_FilmSpeeds, the table p_Upgrade_2_0_3 creates
			' and seeds.
			Case PC_ProcessIdentifiers.PC_PI_Film_Insert
				m_Cmd.CommandText = "INSERT INTO PC_Films(MfrID, FilmDsc, FSpeedID) VALUES(?, ?, ?)"
				AddParameter(m_Cmd, "@MfrID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "MfrID", False, "", ""))
				AddParameter(m_Cmd, "@FilmDsc", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "FilmDsc", False, "", ""))
				AddParameter(m_Cmd, "@FSpeedID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FSpeedID", False, "", ""))

			' A film whose manufacturer or speed row is missing drops out of this list because of
			' the inner joins.
			Case PC_ProcessIdentifiers.PC_PI_Film_List
				m_Cmd.CommandText = "SELECT FilmID, F.MfrID, MfrDsc, FilmDsc, F.FSpeedID, FS.Description AS FSpeed" & _
				" FROM PC_Films F, PC_Manufacturers M, PC_FilmSpeeds FS WHERE	M.MfrID = F.MfrID AND FS.FSpeedID = F.FSpeedID ORDER BY MfrDsc, FilmDsc"

			Case PC_ProcessIdentifiers.PC_PI_Film_Update
				m_Cmd.CommandText = "UPDATE PC_Films SET MfrID = ?, FilmDsc = ?, FSpeedID = ? WHERE FilmID = ?"
				AddParameter(m_Cmd, "@MfrID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "MfrID", False, "", ""))
				AddParameter(m_Cmd, "@FilmDsc", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "FilmDsc", False, "", ""))
				AddParameter(m_Cmd, "@FSpeedID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FSpeedID", False, "", ""))
				AddParameter(m_Cmd, "@FilmID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FilmID", False, "", ""))

			' Every field is read as an attribute of the root, and the columns are bound in the
			' order they are listed.
			Case PC_ProcessIdentifiers.PC_PI_FilmRoll_Insert
				m_Cmd.CommandText = "INSERT INTO PC_FilmRolls(CmrID, FilmID, FSpeedID, FileName, RollDate) VALUES(?,?,?,?,?)"
				AddParameter(m_Cmd, "@CmrID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "CmrID", True, "", ""))
				AddParameter(m_Cmd, "@FilmID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FilmID", True, "", ""))
				AddParameter(m_Cmd, "@FSpeedID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FSpeedID", True, "", ""))
				AddParameter(m_Cmd, "@FileName", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "FileName", True, "", ""))
				AddParameter(m_Cmd, "@RollDate", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "RollDate", True, "", ""))

			' p_Upgrade_2_0_3 puts a unique index on FileName, so this returns at most one roll.
			Case PC_ProcessIdentifiers.PC_PI_FilmRoll_Read_ByFile
				m_Cmd.CommandText = "SELECT FRollID, CmrID, FilmID, FSpeedID, FileName, RollDate FROM PC_FilmRolls WHERE FileName = ?"
				AddParameter(m_Cmd, "@FileName", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "FileName", True, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_FilmRoll_Read_ByID
				m_Cmd.CommandText = "SELECT FRollID, CmrID, FilmID, FSpeedID, FileName, RollDate FROM PC_FilmRolls WHERE FRollID = ?"
				AddParameter(m_Cmd, "@FRollID", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "FRollID", True, "", ""))

			' FRollID is bound last because it belongs to the WHERE clause.
			Case PC_ProcessIdentifiers.PC_PI_FilmRoll_Update
				m_Cmd.CommandText = "UPDATE PC_FilmRolls SET CmrID = ?, FilmID = ?, FSpeedID = ?, FileName = ?, RollDate = ? " & _
				"WHERE FRollID = ?"
				AddParameter(m_Cmd, "@CmrID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "CmrID", True, "", ""))
				AddParameter(m_Cmd, "@FilmID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FilmID", True, "", ""))
				AddParameter(m_Cmd, "@FSpeedID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FSpeedID", True, "", ""))
				AddParameter(m_Cmd, "@FileName", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "FileName", True, "", ""))
				AddParameter(m_Cmd, "@RollDate", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "RollDate", True, "", ""))
				AddParameter(m_Cmd, "@FRollID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FRollID", True, "", ""))

			' Only the description is stored. How the speeds are ordered is decided at read time
			' by the List query.
			Case PC_ProcessIdentifiers.PC_PI_FilmSpeed_Insert
				m_Cmd.CommandText = "INSERT INTO PC_FilmSpeeds(Description) VALUES(?)"
				AddParameter(m_Cmd, "@Description", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Description", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_FilmSpeed_List
				' Numeric descriptions sort by value, and any other text sorts as 0, ahead of
				' them. '?ISO/ASA', '50', '100' and '400' come out in that order, whereas a text
				' sort would put '100' before '50'.
				m_Cmd.CommandText = "SELECT FSpeedID, Description FROM PC_FilmSpeeds ORDER BY IIF(IsNumeric(Description), CDbl(Description), 0)"

			Case PC_ProcessIdentifiers.PC_PI_FilmSpeed_Update
				m_Cmd.CommandText = "UPDATE PC_FilmSpeeds SET Description = ? WHERE FSpeedID = ?"
				AddParameter(m_Cmd, "@Description", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Description", False, "", ""))
				AddParameter(m_Cmd, "@FSpeedID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FSpeedID", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_FlashSync_Insert
				m_Cmd.CommandText = "INSERT INTO PC_FlashSync(Description) VALUES(?)"
				AddParameter(m_Cmd, "@Description", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Description", False, "", ""))

			' Sorted as text, so the descriptions order by character, not by any number they
			' contain.
			Case PC_ProcessIdentifiers.PC_PI_FlashSync_List
				m_Cmd.CommandText = "SELECT FSyncID, Description FROM PC_FlashSync ORDER BY Description"

			Case PC_ProcessIdentifiers.PC_PI_FlashSync_Update
				m_Cmd.CommandText = "UPDATE PC_FlashSync SET Description = ? WHERE FSyncID = ?"
				AddParameter(m_Cmd, "@Description", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Description", False, "", ""))
				AddParameter(m_Cmd, "@FSyncID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FSyncID", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_fStop_Insert
				m_Cmd.CommandText = "INSERT INTO PC_fStops(fSDsc) VALUES(?)"
				AddParameter(m_Cmd, "@fSDsc", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "fSDsc", False, "", ""))

			' fSDsc sorts as text, so a value such as 11 comes before 2.8.
			Case PC_ProcessIdentifiers.PC_PI_fStop_List
				m_Cmd.CommandText = "SELECT fSID, fSDsc FROM PC_fStops ORDER BY fSDsc"

			Case PC_ProcessIdentifiers.PC_PI_fStop_Update
				m_Cmd.CommandText = "UPDATE PC_fStops SET fSDsc = ? WHERE fSID = ?"
				AddParameter(m_Cmd, "@fSDsc", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "fSDsc", False, "", ""))
				AddParameter(m_Cmd, "@fSID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "fSID", False, "", ""))

			' Reads the image with the smallest number above the given one. With images 3, 7 and
			' 9, ImageNum 7 gives 9 and ImageNum 9 gives no row, because MIN over no rows is null.
			Case PC_ProcessIdentifiers.PC_PI_Image_Next
				m_Cmd.CommandText = "SELECT ImageNum, CmrID, LensID, FilmID,fSID, SSID, StrobeID, LcnID, ImageDate, DateIsEstimate, ImageTime, TimeIsEstimate, Title, Rating, Keywords, Notes, ImagePath, ImageVolume, Width, Height, XRes, YRes, ImageSize, CreatorID, FLength, RotationAngle, Thumbnail, EComp, FComp, MeterID, PModeID, FSyncID, FSpeedID, ExtraData FROM " & _
				" PC_Images WHERE ImageNum = (SELECT	MIN(ImageNum) FROM PC_Images WHERE ImageNum > ?)"
				AddParameter(m_Cmd, "@ImageNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", True, "", ""))

			' The mirror of Image_Next. With images 3, 7 and 9, ImageNum 7 gives 3 and ImageNum 3
			' gives no row.
			Case PC_ProcessIdentifiers.PC_PI_Image_Previous
				m_Cmd.CommandText = "SELECT ImageNum, CmrID, LensID, FilmID,fSID, SSID, StrobeID, LcnID, ImageDate, DateIsEstimate, ImageTime, TimeIsEstimate, Title, Rating, Keywords, Notes, ImagePath, ImageVolume, Width, Height, XRes, YRes, ImageSize, CreatorID, FLength, RotationAngle, Thumbnail, EComp, FComp, MeterID, PModeID, FSyncID, FSpeedID, ExtraData FROM " & _
				" PC_Images WHERE ImageNum = (SELECT	MAX(ImageNum) FROM PC_Images WHERE ImageNum < ?)"
				AddParameter(m_Cmd, "@ImageNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", True, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_Image_Read
				m_Cmd.CommandText = "SELECT ImageNum, CmrID, LensID, FilmID,fSID, SSID, StrobeID, LcnID, ImageDate, DateIsEstimate, ImageTime, TimeIsEstimate, Title, Rating, Keywords, Notes, ImagePath, ImageVolume, Width, Height, XRes, YRes, ImageSize, CreatorID, FLength, RotationAngle, Thumbnail, EComp, FComp, MeterID, PModeID, FSyncID, FSpeedID, ExtraData FROM " & _
				" PC_Images WHERE ImageNum = ?"
				AddParameter(m_Cmd, "@ImageNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", True, "", ""))

			' Insert and Update share one parameter list. They differ only in where ImageNum goes
			' and in whether the camera columns are included.
			Case PC_ProcessIdentifiers.PC_PI_Image_Update, _
 PC_ProcessIdentifiers.PC_PI_Image_Insert
				' Stays True for inserts, so an insert always writes the thirteen camera columns.
				Dim b_HasCameraData As Boolean = True
				If processID = PC_ProcessIdentifiers.PC_PI_Image_Update Then
					m_Cmd.CommandText = "UPDATE PC_Images SET LcnID = ?, ImageDate = ?, DateIsEstimate = ?, ImageTime = ?, TimeIsEstimate = ?, Title = ?, Rating = ?, KeyWords = ?, Notes = ?, ImagePath = ?, ImageVolume = ?, Width = ?, Height = ?, XRes = ?, YRes = ?, ImageSize = ?, CreatorID = ?, RotationAngle = ?, Thumbnail = ?, ExtraData = ?"
					' Any CameraData value other than yes drops the thirteen camera columns from
					' both the SET list and the parameters, leaving their stored values unchanged.
					Dim s_HasCamData As String = GetXMLText(xmlDoc.ChildNodes(0), "CameraData", True, "yes", "")
					b_HasCameraData = (s_HasCamData = "yes")
					If b_HasCameraData Then
						m_Cmd.CommandText &= ", CmrID = ?, LensID = ?, FilmID = ?, fsID = ?, SSID = ?, StrobeID = ?, FLength = ?, EComp = ?, FComp = ?, MeterID = ?, PModeID = ?, FSyncID = ?, FSpeedID = ?"
					End If
					' WHERE comes last in the text, so the ImageNum parameter is added last, at
					' the end of this Case.
					m_Cmd.CommandText &= " WHERE ImageNum = ?"
				Else
					' Column order is ImageNum, then the shared fields from LcnID to ExtraData,
					' then the camera fields from CmrID to FSpeedID. This is exactly the order in
					' which the parameters below are added.
					m_Cmd.CommandText = "INSERT INTO PC_Images(ImageNum, LcnID, ImageDate, DateIsEstimate, ImageTime, TimeIsEstimate, Title, Rating, KeyWords, Notes, ImagePath, ImageVolume, Width, Height, XRes, YRes, ImageSize, CreatorID, RotationAngle, Thumbnail, ExtraData, CmrID, LensID, FilmID, fSID, SSID, StrobeID, FLength, EComp, FComp, MeterID, PModeID, FSyncID, FSpeedID) VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?) "

					AddParameter(m_Cmd, "@ImageNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", False, "", ""))
				End If

				AddParameter(m_Cmd, "@LcnID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "LcnID", False, "", ""))
				AddParameter(m_Cmd, "@ImageDate", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageDate", False, "", ""))
				AddParameter(m_Cmd, "@DateIsEstimate", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "DateIsEstimate", False, "", ""))
				AddParameter(m_Cmd, "@ImageTime", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageTime", False, "", ""))
				AddParameter(m_Cmd, "@TimeIsEstimate", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "TimeIsEstimate", False, "", ""))
				AddParameter(m_Cmd, "@Title", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Title", False, "", ""))
				AddParameter(m_Cmd, "@Rating", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "Rating", False, "", ""))
				AddParameter(m_Cmd, "@Keywords", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Keywords", False, "", ""))
				AddParameter(m_Cmd, "@Notes", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Notes", False, "", ""))
				AddParameter(m_Cmd, "@ImagePath", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "ImagePath", False, "", ""))
				AddParameter(m_Cmd, "@ImageVolume", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "ImageVolume", False, "", ""))
				AddParameter(m_Cmd, "@Width", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "Width", False, "", ""))
				AddParameter(m_Cmd, "@Height", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "Height", False, "", ""))
				AddParameter(m_Cmd, "@XRes", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "XRes", False, "", ""))
				AddParameter(m_Cmd, "@YRes", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "YRes", False, "", ""))
				AddParameter(m_Cmd, "@ImageSize", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageSize", False, "", ""))
				AddParameter(m_Cmd, "@CreatorID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "CreatorID", False, "", ""))
				AddParameter(m_Cmd, "@RotationAngle", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "RotationAngle", False, "", ""))
				' An empty thumbnail is bound as empty text. Otherwise the Base64 text is decoded
				' and bound as binary image data. Convert.FromBase64String throws on text that is
				' not valid Base64, and that exception leaves GetCmd.
				Dim s_TNail As String = GetXMLText(xmlDoc.ChildNodes(0), "Thumbnail", False, "", "")
				If s_TNail.Length = 0 Then
					AddParameter(m_Cmd, "@Thumbnail", DA_DataTypes.DA_DataType_VarChar, s_TNail)
				Else
					Dim y_TNail() As Byte = Convert.FromBase64String(s_TNail)
					AddParameter(m_Cmd, "@Thumbnail", DA_DataTypes.DA_DataType_Image, y_TNail)
				End If
				AddParameter(m_Cmd, "@ExtraData", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "ExtraData", False, "", ""))
				' Adds the same thirteen columns that were appended to the UPDATE text, in the
				' same order. An insert always reaches this point.
				If b_HasCameraData Then
					AddParameter(m_Cmd, "@CmrID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "CmrID", False, "", ""))
					AddParameter(m_Cmd, "@LensID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "LensID", False, "", ""))
					AddParameter(m_Cmd, "@FilmID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FilmID", False, "", ""))
					AddParameter(m_Cmd, "@fSID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "fSID", False, "", ""))
					AddParameter(m_Cmd, "@SSID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "SSID", False, "", ""))
					AddParameter(m_Cmd, "@StrobeID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "StrobeID", False, "", ""))
					AddParameter(m_Cmd, "@FLength", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FLength", False, "", ""))
					AddParameter(m_Cmd, "@EComp", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "EComp", False, "", ""))
					AddParameter(m_Cmd, "@FComp", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "FComp", False, "", ""))
					AddParameter(m_Cmd, "@MeterID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "MeterID", False, "", ""))
					AddParameter(m_Cmd, "@PModeID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "PModeID", False, "", ""))
					AddParameter(m_Cmd, "@FSyncID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FSyncID", False, "", ""))
					AddParameter(m_Cmd, "@FSpeedID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FSpeedID", False, "", ""))
				End If

				' Binds to the trailing WHERE ImageNum = ? of the UPDATE.
				If processID = PC_ProcessIdentifiers.PC_PI_Image_Update Then
					AddParameter(m_Cmd, "@ImageNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", False, "", ""))
				End If

			Case PC_ProcessIdentifiers.PC_PI_ImageCount_ForLocation
				' BranchSQL is appended as raw SQL after AND, so it must be a complete condition
				' on PC_DTNodes or PC_Images columns. It is not a parameter.
				m_Cmd.CommandText = "SELECT COUNT(*) AS NumImages FROM PC_Images, PC_DTNodes WHERE PC_DTNodes.ID = PC_Images.LcnID AND "
				m_Cmd.CommandText &= GetXMLText(xmlDoc.ChildNodes(0), "BranchSQL", True, "", "")

			Case PC_ProcessIdentifiers.PC_PI_ImageCount_ForMVCD
				' Counts the image-to-node links whose node satisfies BranchSQL. The join uses
				' both TreeID and ID to match the two-column key that p_Upgrade_2_0_7 gives
				' PC_DTNodes.
				m_Cmd.CommandText = "SELECT COUNT(*) AS NumImages FROM PC_ImageMVCD, PC_DTNodes WHERE PC_ImageMVCD.TreeID = PC_DTNodes.TreeID AND PC_DTNodes.ID = PC_ImageMVCD.ID AND " & GetXMLText(xmlDoc.ChildNodes(0), "BranchSQL", True, "", "")

			Case PC_ProcessIdentifiers.PC_PI_ImageMVCD_Remove
				' The fixed text holds no ?, so the @TreeID parameter below can bind only to a ?
				' inside BranchSQL. A BranchSQL without exactly one ? leaves the parameters and
				' placeholders unmatched.
				m_Cmd.CommandText = "DELETE PC_ImageMVCD.* FROM PC_ImageMVCD, PC_DTNodes WHERE PC_ImageMVCD.TreeID = PC_DTNodes.TreeID AND PC_ImageMVCD.ID = PC_DTNodes.ID AND "
				m_Cmd.CommandText &= GetXMLText(xmlDoc.ChildNodes(0), "BranchSQL", True, "", "")
				AddParameter(m_Cmd, "@TreeID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "TreeID", True, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_ImageMVCD_Read
				' Lists the nodes of one tree that are linked to the image, with their labels,
				' ordered by label.
				m_Cmd.CommandText = "SELECT ImageNum, MVCD.ID, Label, SubTree, SqncNum FROM PC_ImageMVCD MVCD, PC_DTNodes DTN WHERE MVCD.ImageNum = ? AND MVCD.TreeID = ?" & _
				" AND DTN.TreeID = MVCD.TreeID AND DTN.ID = MVCD.ID ORDER BY Label"
				AddParameter(m_Cmd, "@ImageNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", True, "", ""))
				AddParameter(m_Cmd, "@TreeID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "TreeID", True, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_Images_Count
				' Counts every image, with no filter.
				m_Cmd.CommandText = "SELECT Count(*) AS NumImages FROM PC_Images"

			Case PC_ProcessIdentifiers.PC_PI_Images_HighestNumber
				' Returns 0 instead of null for an empty table. With images up to 57, it returns
				' 57.
				m_Cmd.CommandText = "SELECT IIF(ISNULL(MAX(ImageNum)), 0, MAX(ImageNum)) AS MaxImageNum FROM PC_Images"

			Case PC_ProcessIdentifiers.PC_PI_Images_ListByPath
				' Orders by the first character of the path, then by volume, then by the full
				' path. Paths are therefore grouped by their first character before their volume
				' is considered.
				m_Cmd.CommandText = "SELECT ImagePath, ImageVolume, ImageNum, Title, Rating  FROM PC_Images ORDER BY Mid$(ImagePath, 1, 1), ImageVolume, ImagePath"

			Case PC_ProcessIdentifiers.PC_PI_KeywordOwners_List
				' IndexWord is matched exactly as given.
				m_Cmd.CommandText = "SELECT WordOwners FROM PC_DWKeywords WHERE IndexWord = ?"
				AddParameter(m_Cmd, "@IndexWord", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "IndexWord", True, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_LB_List
				' Gives only ID and name, for pick lists. PC_PI_LB_Read returns the notes as well.
				m_Cmd.CommandText = "SELECT LBID, Name FROM PC_LogBooks ORDER BY Name"

			Case PC_ProcessIdentifiers.PC_PI_LB_Read
				m_Cmd.CommandText = "SELECT LBID, Name, Notes FROM PC_LogBooks WHERE LBID = ?"
				AddParameter(m_Cmd, "@LBID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "LBID", True, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_LBE_List
				' EntryDate orders first, and entries on the same date are ordered by Title.
				m_Cmd.CommandText = "SELECT LBID, EntryNum, Title, EntryDate, Notes FROM PC_LBEntries WHERE LBID = ? ORDER BY EntryDate, Title"
				AddParameter(m_Cmd, "@LBID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "LBID", True, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_LBE_Image_Remove
				' Removes one image from one entry. Together, the three columns form the key of
				' PC_LBEImages.
				m_Cmd.CommandText = "DELETE FROM PC_LBEImages WHERE LBID = ? AND EntryNum = ? AND ImageNum = ?"
				AddParameter(m_Cmd, "@LBID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "LBID", True, "", ""))
				AddParameter(m_Cmd, "@EntryNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "EntryNum", True, "", ""))
				AddParameter(m_Cmd, "@ImageNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", True, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_LBE_Image_Save
				' Adding an image that the entry already holds breaks that three-column key, and
				' the command fails.
				m_Cmd.CommandText = "INSERT INTO PC_LBEImages(LBID, EntryNum, ImageNum) VALUES(?, ?, ?)"
				AddParameter(m_Cmd, "@LBID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "LBID", True, "", ""))
				AddParameter(m_Cmd, "@EntryNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "EntryNum", True, "", ""))
				AddParameter(m_Cmd, "@ImageNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", True, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_LBE_Images_List
				' Joins to PC_Images so that each row carries the thumbnail and rotation needed to
				' draw the image.
				m_Cmd.CommandText = "SELECT LBID, EntryNum, LBEI.ImageNum, Thumbnail, RotationAngle FROM PC_LBEImages LBEI, PC_Images IM" & _
				" WHERE LBEI.LBID = ? AND LBEI.EntryNum = ?" & _
				" AND IM.ImageNum = LBEI.ImageNum ORDER BY LBEI.ImageNum"
				AddParameter(m_Cmd, "@LBID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "LBID", True, "", ""))
				AddParameter(m_Cmd, "@EntryNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "EntryNum", True, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_Lens_Insert
				' The lens ID is generated by the database, and only type and serial number are
				' supplied.
				m_Cmd.CommandText = "INSERT INTO PC_Lenses(LensTypeID, SerialNo) VALUES(?, ?)"
				AddParameter(m_Cmd, "@LensTypeID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "LensTypeID", False, "", ""))
				AddParameter(m_Cmd, "@SerialNo", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "SerialNo", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_Lens_List
				' FocalLength shows one value for a fixed length and a range otherwise: 50 and 50
				' give 50, while 28 and 70 give 28-70. PC_fStops is joined twice, once through
				' fSIDMin and once through fSIDMax.
				m_Cmd.CommandText = "SELECT LensID, L.LensTypeID, LT.MfrID, MfrDsc, FocalLengthMin, FocalLengthMax, IIF(FocalLengthMin = FocalLengthMax, FocalLengthMin, FocalLengthMin & '-' & FocalLengthMax) AS FocalLength, F1.fSDsc AS fSMin, F2.fSDsc AS fSMax, SerialNo " & _
				"FROM PC_Lenses L, PC_LensTypes LT, PC_Manufacturers M, PC_fStops F1, PC_fStops F2 WHERE	" & _
				"LT.LensTypeID = L.LensTypeID AND M.MfrID = LT.MfrID AND F1.fSID = LT.fSIDMin AND F2.fSID = LT.fSIDMax " & _
				"ORDER BY MfrDsc, FocalLengthMin, FocalLengthMax, F1.fSDsc, F2.fSDsc, SerialNo"

			Case PC_ProcessIdentifiers.PC_PI_Lens_Update
				' Parameters follow the SET order, with LensID last for the WHERE clause.
				m_Cmd.CommandText = "UPDATE PC_Lenses SET LensTypeID = ?, SerialNo = ? WHERE	LensID = ? "
				AddParameter(m_Cmd, "@LensTypeID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "LensTypeID", False, "", ""))
				AddParameter(m_Cmd, "@SerialNo", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "SerialNo", False, "", ""))
				AddParameter(m_Cmd, "@LensID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "LensID", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_LensTypes_ForMfr_List
				' Builds the same FocalLength text as the lens list, for one manufacturer's lens
				' types.
				m_Cmd.CommandText = "SELECT LensTypeID, LT.MfrID, MfrDsc, FocalLengthMin, FocalLengthMax, IIF(FocalLengthMin = FocalLengthMax, FocalLengthMin, " & _
				"FocalLengthMin & '-' & FocalLengthMax) AS FocalLength, fSIDMin, F1.fSDsc AS fSMin, fSIDMax, F2.fSDsc AS fSMax" & _
				" FROM PC_LensTypes LT, PC_Manufacturers M, PC_fStops F1, PC_fStops F2 WHERE	M.MfrID = LT.MfrID AND LT.MfrID = ? AND F1.fSID = LT.fSIDMin AND F2.fSID = LT.fSIDMax ORDER BY FocalLengthMin, FocalLengthMax, F1.fSDsc, F2.fSDsc"
				AddParameter(m_Cmd, "@MfrID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "MfrID", True, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_LensTypes_Insert
				' The elements are read as FocalLengthMin and FocalLengthMax while the parameters
				' are named @FLengthMin and @FLengthMax. Only position decides the binding.
				m_Cmd.CommandText = "INSERT INTO PC_LensTypes(MfrID, FocalLengthMin, FocalLengthMax, fSIDMin, fSIDMax) VALUES(?,?,?,?,?)"
				AddParameter(m_Cmd, "@MfrID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "MfrID", False, "", ""))
				AddParameter(m_Cmd, "@FLengthMin", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FocalLengthMin", False, "", ""))
				AddParameter(m_Cmd, "@FLengthMax", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FocalLengthMax", False, "", ""))
				AddParameter(m_Cmd, "@fSIDMin", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "fSIDMin", False, "", ""))
				AddParameter(m_Cmd, "@fSIDMax", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "fSIDMax", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_LensTypes_Update
				' LensTypeID is bound last because it belongs to the WHERE clause.
				m_Cmd.CommandText = "UPDATE PC_LensTypes SET MfrID = ?, FocalLengthMin = ?, FocalLengthMax = ?, fSIDMin = ?, fSIDMax = ?" & _
				" WHERE LensTypeID = ?"
				AddParameter(m_Cmd, "@MfrID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "MfrID", False, "", ""))
				AddParameter(m_Cmd, "@FLengthMin", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FocalLengthMin", False, "", ""))
				AddParameter(m_Cmd, "@FLengthMax", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "FocalLengthMax", False, "", ""))
				AddParameter(m_Cmd, "@fSIDMin", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "fSIDMin", False, "", ""))
				AddParameter(m_Cmd, "@fSIDMax", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "fSIDMax", False, "", ""))
				AddParameter(m_Cmd, "@LensTypeID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "LensTypeID", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_Location_SetNew
				' The first ? is in the SET clause, so @NewLcnID binds to it. BranchSQL chooses
				' which images move, by the node of their current location, and must add no ? of
				' its own.
				m_Cmd.CommandText = "UPDATE PC_Images, PC_DTNodes SET PC_Images.LcnID = ? WHERE PC_Images.LcnID = PC_DTNodes.ID AND "
				m_Cmd.CommandText &= GetXMLText(xmlDoc.ChildNodes(0), "BranchSQL", True, "", "")
				AddParameter(m_Cmd, "@NewLcnID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "NewLcnID", True, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_MeterSettings_Insert
				' The same Description-only pattern as the other lookup tables.
				m_Cmd.CommandText = "INSERT INTO PC_MeterSettings(Description) VALUES(?)"
				AddParameter(m_Cmd, "@Description", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Description", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_MeterSettings_List
				' Sorted as text by Description.
				m_Cmd.CommandText = "SELECT MeterID, Description FROM PC_MeterSettings ORDER BY Description"

			Case PC_ProcessIdentifiers.PC_PI_MeterSettings_Update
				m_Cmd.CommandText = "UPDATE PC_MeterSettings SET Description = ? WHERE MeterID = ?"
				AddParameter(m_Cmd, "@Description", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Description", False, "", ""))
				AddParameter(m_Cmd, "@MeterID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "MeterID", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_Mfr_Insert
				' MfrID is generated by the database, and only the description is supplied.
				m_Cmd.CommandText = "INSERT INTO PC_Manufacturers(MfrDsc) VALUES(?)"
				AddParameter(m_Cmd, "@MfrDsc", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "MfrDsc", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_Mfr_List
				' Sorted by description, as in every list joined to manufacturers.
				m_Cmd.CommandText = "SELECT MfrID, MfrDsc FROM PC_Manufacturers ORDER BY MfrDsc"

			Case PC_ProcessIdentifiers.PC_PI_Mfr_Update
				m_Cmd.CommandText = "UPDATE PC_Manufacturers SET MfrDsc = ? WHERE MfrID = ?"
				AddParameter(m_Cmd, "@MfrDsc", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "MfrDsc", False, "", ""))
				AddParameter(m_Cmd, "@MfrID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "MfrID", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_PFolio_AddImage
				' Sqnc is read from the Index attribute, which p_PFAddImage fills in when the
				' caller passes -1. PFID and Index are attributes, but ImageNum is read the other
				' way.
				m_Cmd.CommandText = "INSERT INTO PC_PFImages(PFID, ImageNum, Sqnc) VALUES(?,?,?)"
				AddParameter(m_Cmd, "@PFID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "PFID", True, "", ""))
				AddParameter(m_Cmd, "@ImageNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", False, "", ""))
				AddParameter(m_Cmd, "@Sqnc", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "Index", True, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_PFolios_List
				' The correlated subquery gives each portfolio its image count, 0 for an empty
				' one.
				m_Cmd.CommandText = "SELECT PFID, PFDsc, Notes, (SELECT Count(*) FROM PC_PFImages PFI WHERE PFI.PFID = PF.PFID) AS NumImages" & _
				" FROM PC_Portfolios PF ORDER BY PFDsc"

			Case PC_ProcessIdentifiers.PC_PI_ProgramModes_Insert
				m_Cmd.CommandText = "INSERT INTO PC_ProgramModes(Description) VALUES(?)"
				AddParameter(m_Cmd, "@Description", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Description", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_ProgramModes_List
				m_Cmd.CommandText = "SELECT PModeID, Description FROM PC_ProgramModes ORDER BY Description"

			Case PC_ProcessIdentifiers.PC_PI_ProgramModes_Update
				m_Cmd.CommandText = "UPDATE PC_ProgramModes SET Description = ? WHERE PModeID = ?"
				AddParameter(m_Cmd, "@Description", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Description", False, "", ""))
				AddParameter(m_Cmd, "@PModeID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "PModeID", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_RD_List
				' Lists the copies of one image in CopyNum order.
				m_Cmd.CommandText = "SELECT ImageNum, CopyNum, Notes FROM PC_IRDetails WHERE ImageNum = ?" & _
				" ORDER BY CopyNum"
				AddParameter(m_Cmd, "@ImageNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", True, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_SSpeeds_Insert
				' Sqnc is bound as Single, so a value such as 2.5 places a new speed between the
				' speeds with Sqnc 2 and 3 in the list order.
				m_Cmd.CommandText = "INSERT INTO PC_ShutterSpeeds(SSDsc, Sqnc) VALUES(?,?)"
				AddParameter(m_Cmd, "@SSDsc", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "SSDsc", False, "", ""))
				AddParameter(m_Cmd, "@Sqnc", DA_DataTypes.DA_DataType_Single, GetXMLText(xmlDoc.ChildNodes(0), "Sqnc", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_SSpeeds_List
				' Ordered by Sqnc, not by the description text, so the order is the one the user
				' gave.
				m_Cmd.CommandText = "SELECT SSID, SSDsc, Sqnc" & _
				" FROM PC_ShutterSpeeds ORDER BY Sqnc"

			Case PC_ProcessIdentifiers.PC_PI_SSpeeds_Update
				m_Cmd.CommandText = "UPDATE PC_ShutterSpeeds SET SSDsc = ?, Sqnc = ? WHERE SSID = ?"
				AddParameter(m_Cmd, "@SSDsc", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "SSDsc", False, "", ""))
				AddParameter(m_Cmd, "@Sqnc", DA_DataTypes.DA_DataType_Single, GetXMLText(xmlDoc.ChildNodes(0), "Sqnc", False, "", ""))
				AddParameter(m_Cmd, "@SSID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "SSID", False, "", ""))


			Case PC_ProcessIdentifiers.PC_PI_Strobes_Insert
				m_Cmd.CommandText = "INSERT INTO PC_Strobes(StrobeTypeID, SerialNo) VALUES(?, ?)"
				AddParameter(m_Cmd, "@StrobeTypeID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "StrobeTypeID", False, "", ""))
				AddParameter(m_Cmd, "@SerialNo", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "SerialNo", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_Strobes_List
				' Inner joins, as with cameras: a strobe is listed only when its type and
				' manufacturer rows exist.
				m_Cmd.CommandText = "SELECT StrobeID, ST.MfrID, MfrDsc, S.StrobeTypeID, StrobeTypeDsc, SerialNo " & _
				"FROM PC_Strobes S, PC_StrobeTypes ST, PC_Manufacturers M WHERE	" & _
				"ST.StrobeTypeID = S.StrobeTypeID AND M.MfrID = ST.MfrID ORDER BY MfrDsc, StrobeTypeDsc, SerialNo"

			Case PC_ProcessIdentifiers.PC_PI_Strobes_Update
				' StrobeID is bound last because it belongs to the WHERE clause.
				m_Cmd.CommandText = "UPDATE PC_Strobes SET StrobeTypeID = ?, SerialNo = ? WHERE StrobeID = ?"
				AddParameter(m_Cmd, "@StrobeTypeID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "StrobeTypeID", False, "", ""))
				AddParameter(m_Cmd, "@SerialNo", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "SerialNo", False, "", ""))
				AddParameter(m_Cmd, "@StrobeID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "StrobeID", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_STypes_Insert
				' Only the manufacturer and the description are supplied, and StrobeTypeID is
				' generated by the database.
				m_Cmd.CommandText = "INSERT INTO PC_StrobeTypes(MfrID, StrobeTypeDsc) VALUES(?,?)"
				AddParameter(m_Cmd, "@MfrID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "MfrID", False, "", ""))
				AddParameter(m_Cmd, "@StrobeTypeDsc", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "StrobeTypeDsc", False, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_STypes_ForMfr_List
				' Lists one manufacturer's strobe types by description.
				m_Cmd.CommandText = "SELECT StrobeTypeID, ST.MfrID, MfrDsc, StrobeTypeDsc" & _
				" FROM PC_StrobeTypes ST, PC_Manufacturers M WHERE	" & _
				"M.MfrID = ST.MfrID AND ST.MfrID = ? ORDER BY StrobeTypeDsc"
				AddParameter(m_Cmd, "@MfrID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "MfrID", True, "", ""))

			Case PC_ProcessIdentifiers.PC_PI_STypes_Update
				' StrobeTypeID is bound last because it belongs to the WHERE clause.
				m_Cmd.CommandText = "UPDATE PC_StrobeTypes SET MfrID = ?, StrobeTypeDsc = ?" & _
				" WHERE StrobeTypeID = ?"
				AddParameter(m_Cmd, "@MfrID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "MfrID", False, "", ""))
				AddParameter(m_Cmd, "@StrobeTypeDsc", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "StrobeTypeDsc", False, "", ""))
				AddParameter(m_Cmd, "@StrobeTypeID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "StrobeTypeID", False, "", ""))

			Case PC_ProcessStepIndentifiers.PC_PSI_PassThrough
				' Vals is the statement text itself. The p_ routines assemble it, or p_DoSearch
				' takes it from its caller.
				m_Cmd.CommandText = Vals

			Case PC_ProcessStepIndentifiers.PC_PSI_CustomDataSet_Update
				' Used by p_CustomDataSet_Save once a new set knows its real CDSID, so both new
				' and existing sets get the caller's label here.
				m_Cmd.CommandText = "UPDATE PC_CustomDataSets SET Label = ? WHERE CDSID = ?"
				AddParameter(m_Cmd, "@Label", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Label", True, "", ""))
				AddParameter(m_Cmd, "@CDSID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "CDSID", True, "", ""))

			Case PC_ProcessStepIndentifiers.PC_PSI_CustomImageData_Insert
				' Links one image to one custom value. p_Image_SaveCustomData builds the CD
				' element this reads.
				m_Cmd.CommandText = "INSERT INTO PC_CustomImageData(ImageNum, CDID) VALUES(?,?)"
				AddParameter(m_Cmd, "@ImageNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", True, "", ""))
				AddParameter(m_Cmd, "@CDID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "CDID", True, "", ""))

			Case PC_ProcessStepIndentifiers.PC_PSI_ImageMVCD_Insert
				' Links one image to one tree node. p_Image_SaveMVCD builds the MVCD element this
				' reads.
				m_Cmd.CommandText = "INSERT INTO PC_ImageMVCD(ImageNum, TreeID, ID) VALUES(?,?,?)"
				AddParameter(m_Cmd, "@ImageNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", True, "", ""))
				AddParameter(m_Cmd, "@TreeID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "TreeID", True, "", ""))
				AddParameter(m_Cmd, "@ID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ID", True, "", ""))

			Case PC_ProcessStepIndentifiers.PC_PSI_LB_Insert
				' p_LogBook_Save runs this with a temporary Name taken from the clock, so that the
				' new LBID can then be found by that name.
				m_Cmd.CommandText = "INSERT INTO PC_LogBooks(Name, Notes) VALUES(?, ?)"
				AddParameter(m_Cmd, "@Name", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Name", True, "", ""))
				AddParameter(m_Cmd, "@Notes", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Notes", True, "", ""))
			Case PC_ProcessStepIndentifiers.PC_PSI_LB_Update
				' Writes the caller's real Name and Notes, including over the temporary name that
				' a new logbook was given.
				m_Cmd.CommandText = "UPDATE PC_LogBooks SET Name = ?, Notes = ? WHERE LBID = ?"
				AddParameter(m_Cmd, "@Name", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Name", True, "", ""))
				AddParameter(m_Cmd, "@Notes", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Notes", True, "", ""))
				AddParameter(m_Cmd, "@LBID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "LBID", True, "", ""))

			Case PC_ProcessStepIndentifiers.PC_PSI_LBE_Insert
				' EntryNum comes from p_LBEntry_Save and is not generated by the database.
				m_Cmd.CommandText = "INSERT INTO PC_LBEntries(LBID, EntryNum, Title, EntryDate, Notes) VALUES(?, ?, ?, ?, ?)"
				AddParameter(m_Cmd, "@LBID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "LBID", True, "", ""))
				AddParameter(m_Cmd, "@EntryNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "EntryNum", True, "", ""))
				AddParameter(m_Cmd, "@Title", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Title", True, "", ""))
				AddParameter(m_Cmd, "@EntryDate", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "EntryDate", True, "", ""))
				AddParameter(m_Cmd, "@Notes", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Notes", True, "", ""))

			Case PC_ProcessStepIndentifiers.PC_PSI_LBE_Update
				' LBID and EntryNum together identify the entry and are bound last, for the WHERE
				' clause.
				m_Cmd.CommandText = "UPDATE PC_LBEntries SET Title = ?, EntryDate = ?, Notes = ? WHERE LBID = ? AND EntryNum = ?"
				AddParameter(m_Cmd, "@Title", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Title", True, "", ""))
				AddParameter(m_Cmd, "@EntryDate", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "EntryDate", True, "", ""))
				AddParameter(m_Cmd, "@Notes", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Notes", True, "", ""))
				AddParameter(m_Cmd, "@LBID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "LBID", True, "", ""))
				AddParameter(m_Cmd, "@EntryNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "EntryNum", True, "", ""))

			Case PC_ProcessStepIndentifiers.PC_PSI_PFolio_DeleteHeader
				' p_PortFolio_Delete runs ClearItems before this step, so no PC_PFImages rows are
				' left pointing at the removed portfolio.
				m_Cmd.CommandText = "DELETE FROM PC_PortFolios WHERE PFID = ?"
				AddParameter(m_Cmd, "@PFID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "PFID", True, "", ""))

			Case PC_ProcessStepIndentifiers.PC_PSI_PFolio_ClearItems
				' p_PortFolio_Save also uses this to empty a portfolio before it re-adds the
				' images in their new order.
				m_Cmd.CommandText = "DELETE FROM PC_PFImages WHERE PFID = ?"
				AddParameter(m_Cmd, "@PFID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "PFID", True, "", ""))

			Case PC_ProcessStepIndentifiers.PC_PSI_PFolio_SaveHeader
				' PFID is bound last, for the WHERE clause. The XML is the header clone, so its
				' children are not read.
				m_Cmd.CommandText = "UPDATE PC_PortFolios SET PFDsc = ?, Notes = ? WHERE PFID = ?"
				AddParameter(m_Cmd, "@PFDsc", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "PFDsc", True, "", ""))
				AddParameter(m_Cmd, "@Notes", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Notes", True, "", ""))
				AddParameter(m_Cmd, "@PFID", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "PFID", True, "", ""))

			Case PC_ProcessStepIndentifiers.PC_PSI_RD_Insert
				' CopyNum is read from the element that p_ReleaseDetails_Save rewrites with the
				' next free number.
				m_Cmd.CommandText = "INSERT INTO PC_IRDetails(ImageNum, CopyNum, Notes) VALUES(?, ?, ?)"
				AddParameter(m_Cmd, "@ImageNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", True, "", ""))
				AddParameter(m_Cmd, "@CopyNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "CopyNum", False, "", ""))
				AddParameter(m_Cmd, "@Notes", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Notes", False, "", ""))

			Case PC_ProcessStepIndentifiers.PC_PSI_RD_Update
				' Only Notes changes. The row is found by ImageNum and CopyNum.
				m_Cmd.CommandText = "UPDATE PC_IRDetails SET Notes = ? WHERE ImageNum = ? AND CopyNum = ?"
				AddParameter(m_Cmd, "@Notes", DA_DataTypes.DA_DataType_VarChar, GetXMLText(xmlDoc.ChildNodes(0), "Notes", False, "", ""))
				AddParameter(m_Cmd, "@ImageNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", True, "", ""))
				AddParameter(m_Cmd, "@CopyNum", DA_DataTypes.DA_DataType_Integer, GetXMLText(xmlDoc.ChildNodes(0), "CopyNum", False, "", ""))


		End Select
		xmlDoc = Nothing

		GetCmd = m_Cmd
		m_Cmd = Nothing

	End Function

	''' <summary>
	''' Public request numbers. PIMin is 0, so the members count up from 1 in declaration order,
	''' PC_PI_Upgrade is 96 and PIMax is 97. A member inserted in the middle renumbers every member
	''' after it, which matters to anything that keeps the numbers rather than the names.
	''' </summary>
	Public Enum PC_ProcessIdentifiers As Integer
		PIMin = 0

		PC_PI_Cameras_Insert
		PC_PI_Cameras_List
		PC_PI_Cameras_Update
		PC_PI_Creators_Insert
		PC_PI_Creators_List
		PC_PI_Creators_Update
		PC_PI_CmrTypes_ForMfr_List
		PC_PI_CmrTypes_Insert
		PC_PI_CmrTypes_List
		PC_PI_CmrTypes_Update
		PC_PI_CustomData_Insert
		PC_PI_CustomData_List
		PC_PI_CustomData_Update
		PC_PI_CustomDataSet_Remove
		PC_PI_CustomDataSet_Save
		PC_PI_CustomDataSets_List
		PC_PI_CustomImageData_Read
		PC_PI_Film_Insert
		PC_PI_Film_List
		PC_PI_Film_Update
		PC_PI_FilmRoll_Insert
		PC_PI_FilmRoll_Read_ByFile
		PC_PI_FilmRoll_Read_ByID
		PC_PI_FilmRoll_Update
		PC_PI_FilmSpeed_Insert
		PC_PI_FilmSpeed_List
		PC_PI_FilmSpeed_Update
		PC_PI_FlashSync_Insert
		PC_PI_FlashSync_List
		PC_PI_FlashSync_Update
		PC_PI_fStop_Insert
		PC_PI_fStop_List
		PC_PI_fStop_Update
		PC_PI_Image_Insert
		PC_PI_Image_Next
		PC_PI_Image_Previous
		PC_PI_Image_Read
		PC_PI_Image_Update
		PC_PI_ImageCount_ForLocation
		PC_PI_ImageCount_ForMVCD
		PC_PI_ImageMVCD_Remove
		PC_PI_ImageMVCD_Read
		PC_PI_Images_ListByPath
		PC_PI_Images_Count
		PC_PI_Images_HighestNumber
		PC_PI_KeywordOwners_List
		PC_PI_LB_List
		PC_PI_LB_Read
		PC_PI_LB_Remove
		PC_PI_LB_Save
		PC_PI_LBE_List
		PC_PI_LBE_Remove
		PC_PI_LBE_Save
		PC_PI_LBE_Image_Remove
		PC_PI_LBE_Image_Save
		PC_PI_LBE_Images_List
		PC_PI_Lens_Insert
		PC_PI_Lens_List
		PC_PI_Lens_Update
		PC_PI_LensTypes_ForMfr_List
		PC_PI_LensTypes_Insert
		PC_PI_LensTypes_Update
		PC_PI_Location_SetNew
		PC_PI_Mfr_Insert
		PC_PI_Mfr_List
		PC_PI_Mfr_Update
		PC_PI_OwnerSearch_Save
		PC_PI_MeterSettings_Insert
		PC_PI_MeterSettings_List
		PC_PI_MeterSettings_Update
		PC_PI_MVCDSet_Save
		PC_PI_PFolio_AddImage
		PC_PI_PFolio_Delete
		PC_PI_PFolio_Save
		PC_PI_PFolio_Show
		PC_PI_PFolios_List
		PC_PI_ProgramModes_Insert
		PC_PI_ProgramModes_List
		PC_PI_ProgramModes_Update
		PC_PI_RD_List
		PC_PI_RD_Remove
		PC_PI_RD_Save
		PC_PI_Search
		PC_PI_SSpeeds_Insert
		PC_PI_SSpeeds_List
		PC_PI_SSpeeds_Update
		PC_PI_Strobes_Insert
		PC_PI_Strobes_List
		PC_PI_Strobes_Update
		PC_PI_STypes_ForMfr_List
		PC_PI_STypes_Insert
		PC_PI_STypes_List
		PC_PI_STypes_Update
		PC_PI_Test
		PC_PI_Thumbnails_Load
		PC_PI_Upgrade

		PIMax
	End Enum

	''' <summary>
	''' Internal step numbers, private to this class. _PSImin is 97, so PC_PSI_PassThrough is 98 and
	''' PC_PSI_RD_Update is 110, above every public ID. Two more public members would make the
	''' second one 98, the same value as PC_PSI_PassThrough in GetCmd's Select.
	''' </summary>
	Private Enum PC_ProcessStepIndentifiers As Integer
		_PSImin = 97
		PC_PSI_PassThrough
		PC_PSI_CustomImageData_Insert
		PC_PSI_CustomDataSet_Update
		PC_PSI_ImageMVCD_Insert
		PC_PSI_LB_Insert
		PC_PSI_LB_Update
		PC_PSI_LBE_Insert
		PC_PSI_LBE_Update
		PC_PSI_PFolio_DeleteHeader
		PC_PSI_PFolio_ClearItems
		PC_PSI_PFolio_SaveHeader
		PC_PSI_RD_Insert
		PC_PSI_RD_Update

		_PSImax
	End Enum

	''' <summary>
	''' Deletes a custom data set in one transaction, child rows first: image links, then values,
	''' then the set. The CDSID is read from the root's first child and goes through CInt before it
	''' enters the SQL. Returns the result of the last delete. On any failure it shows the message,
	''' rolls back and returns an empty string.
	''' </summary>
	Private Overloads Function p_CustomDataSet_Remove(ByVal s_Data As String) As String

		Try

			BeginTransaction()
			Dim xmlDoc As New XmlDocument
			xmlDoc.LoadXml(s_Data)
			Dim i_CDS As Integer = CInt(GetXMLText(xmlDoc.ChildNodes(0).ChildNodes(0), "CDSID", False, "", ""))
			' The join form deletes only those PC_CustomImageData rows whose value belongs to this
			' set.
			Dim s_SQL As String = "DELETE PC_CustomImageData.* FROM PC_CustomImageData, PC_CustomData WHERE " & _
			"PC_CustomData.CDSID = " & i_CDS & " AND PC_CustomImageData.CDID = PC_CustomData.CDID"
			Dim m_Cmd As IDbCommand = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			Dim s_Return As String = p_DoCommand(m_Cmd)

			' Must follow the link delete, because the link delete finds its rows by joining to
			' these values.
			s_SQL = "DELETE FROM PC_CustomData WHERE CDSID = " & i_CDS
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			s_Return = p_DoCommand(m_Cmd)

			s_SQL = "DELETE FROM PC_CustomDataSets WHERE CDSID = " & i_CDS
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			s_Return = p_DoCommand(m_Cmd)
			xmlDoc = Nothing

			CommitTransaction("")
			Return s_Return

		Catch Ex As Exception
			MessageBox.Show(Ex.Message)
			RollbackTransaction()
			Return ""
		End Try
	End Function


	''' <summary>
	''' Creates or renames a custom data set. CloneNode(False) copies the root's attributes without
	''' its children. For a CDSID of -1, a row is inserted under a temporary numeric label, its ID
	''' is looked up by that label, and the common update step then writes the real label. A new set
	''' returns the lookup XML holding NewCDSID. For an existing set s_Return is never assigned, so
	''' Nothing is returned.
	''' </summary>
	Private Overloads Function p_CustomDataSet_Save(ByVal s_Data As String) As String

		Try

			BeginTransaction()
			Dim xmlDoc As New XmlDocument
			xmlDoc.LoadXml(s_Data)
			Dim xmlName As XmlNode = xmlDoc.ChildNodes(0).CloneNode(False)
			Dim i_CDSID As Integer = CInt(GetXMLText(xmlName, "CDSID", True, "", ""))
			Dim i_CDSType As Integer = CInt(GetXMLText(xmlName, "CDSTypeID", True, "", ""))
			Dim s_Label As String = GetXMLText(xmlName, "Label", True, "", "")
			Dim m_Cmd As IDbCommand = Nothing
			Dim s_SQL As String
			Dim s_Return As String
			If i_CDSID = -1 Then
				'We are inserting a new data set. Insert it with a unique label so we can look it up
				Dim i_UniqueLabel As Integer = Now.GetHashCode
				s_SQL = "INSERT INTO PC_CustomDataSets(Label, CDSTypeID) VALUES(" & i_UniqueLabel & ", " & i_CDSType & ")"
				m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
				p_DoCommand(m_Cmd)
				' MAX returns the highest ID if more than one row carries the same temporary
				' label.
				s_SQL = "SELECT MAX(CDSID) AS NewCDSID FROM PC_CustomDataSets WHERE Label = """ & i_UniqueLabel & """"
				m_Cmd = Nothing
				m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
				s_Return = p_DoCommand(m_Cmd)
				Dim xmlReturn As New XmlDocument
				xmlReturn.LoadXml(s_Return)
				i_CDSID = CInt(GetXMLText(xmlReturn.ChildNodes(0).ChildNodes(0), "NewCDSID", False, "", ""))

				' Puts the new ID on the clone so that the update below targets the new row.
				SetXMLAttribute(xmlName, "CDSID", i_CDSID.ToString)
				xmlReturn = Nothing

			End If
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_CustomDataSet_Update, xmlName.OuterXml)
			p_DoCommand(m_Cmd)
			xmlDoc = Nothing

			xmlName = Nothing
			m_Cmd = Nothing
			CommitTransaction("")
			Return s_Return

		Catch Ex As Exception
			MessageBox.Show(Ex.Message)
			RollbackTransaction()
			Return ""
		End Try
	End Function


	''' <summary>
	''' The one path used to run a built command: it logs the command through p_DebugCommand and
	''' then runs it with the base GetData. The result is typed Object, and callers assign it to
	''' String and rely on implicit conversion of the XML text.
	''' </summary>
	Private Function p_DoCommand(ByVal Cmd As IDbCommand) As Object

		Try

			p_DebugCommand(Cmd)
			Return MyBase.GetData(Cmd)

		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Runs a search and stores its image numbers under mi_SearchID so that p_LoadThumbnails can
	''' page through them. s_SQL starts at FROM, and this method prefixes the column list. Any ::1
	''' in s_SQL is replaced by the search ID, so the clause can join rows keyed by it, such as
	''' PC_OwnerSearch. CloseSearch deletes the current rows, sets mi_SearchID back to -1 and
	''' returns Nothing.
	''' </summary>
	Private Function p_DoSearch(ByVal s_SQL As String) As String

		Dim xmlResults, xmlVals As New XmlDocument
		Dim m_Cmd As IDbCommand
		Dim s_Return As String
		' The previous search's rows are cleared unless an owner search was just saved and a
		' search is about to run. In that case PC_OwnerSearch already holds this search's owners
		' under mi_SearchID, and deleting them would empty the search.
		If mi_SearchID <> -1 And (Not mb_HasDoneKeywords Or s_SQL = "CloseSearch") Then
			Dim s_DeleteSQL As String = "DELETE FROM PC_SearchResults WHERE SearchID = " & mi_SearchID
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_DeleteSQL)
			p_DoCommand(m_Cmd)
			s_DeleteSQL = "DELETE FROM PC_OwnerSearch WHERE SearchID = " & mi_SearchID
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_DeleteSQL)
			p_DoCommand(m_Cmd)
		End If
		If s_SQL <> "CloseSearch" Then

			' On an empty table this returns the fallback date 1 Jan 1900, which is always more
			' than five hours ago, so an empty table is rebuilt.
			Dim s_DeleteSearch As String = "SELECT IIF(ISNULL(MAX(SearchTime)), '1 Jan 1900', MAX(SearchTime)) AS MaxSearchTime FROM PC_SearchResults"
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_DeleteSearch)
			s_Return = p_DoCommand(m_Cmd)
			xmlVals.LoadXml(s_Return)
			' The date is converted from the returned text implicitly, so the parse follows the
			' current culture's date rules.
			Dim d_MaxSearchTime As Date = GetXMLText(xmlVals.ChildNodes(0).ChildNodes(0), "MaxSearchTime", False, "", "")
			' When the newest row is more than five hours old, the table is dropped and recreated
			' rather than emptied, and the new table's AUTOINCREMENT Sequence starts again.
			If DateDiff(DateInterval.Hour, d_MaxSearchTime, Now) > 5 Then
				'The most recent search was more than five hours ago. Delete the table and recreate it.
				s_DeleteSearch = "DROP TABLE PC_SearchResults"
				m_Cmd = Nothing
				m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_DeleteSearch)
				s_Return = p_DoCommand(m_Cmd)

				' Sequence numbers the rows in insert order across all searches. SearchTime
				' defaults to Now() so that the age check above has a value to read. The key on
				' SearchID and ImageNum lets an image appear only once per search.
				s_DeleteSearch = "CREATE TABLE PC_SearchResults(SearchID LONG, ImageNum LONG, Sequence AUTOINCREMENT, SearchTime DATETIME DEFAULT Now(), CONSTRAINT PK_PC_SearchResults PRIMARY KEY(SearchID, ImageNum))"
				m_Cmd = Nothing
				m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_DeleteSearch)
				s_Return = p_DoCommand(m_Cmd)
			End If
			' After p_OwnerSearchSave, the ID it chose is kept so that ::1 joins to the owner rows
			' it inserted. Otherwise each search takes a new ID from the clock.
			If Not mb_HasDoneKeywords Then mi_SearchID = Now.GetHashCode
			' For example, with ID 51234 a clause containing SearchID = ::1 becomes SearchID =
			' 51234.
			s_SQL = s_SQL.Replace("::1", mi_SearchID.ToString)
			' The caller's clause must bring in PC_Images, because the column list names
			' PC_Images.ImageNum.
			Dim s_SearchResults As String = "SELECT PC_Images.ImageNum, Title, Rating " & s_SQL
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SearchResults)
			s_Return = p_DoCommand(m_Cmd)
			xmlResults.LoadXml(s_Return)
			' Rows are stored only when the SELECT found any. An empty result carries no
			' MinSequence or MaxSequence attributes.
			If xmlResults.ChildNodes(0).ChildNodes.Count > 0 Then
				'If we have results then save the image numbers
				s_SearchResults = "INSERT INTO PC_SearchResults(SearchID, ImageNum) SELECT " & mi_SearchID & ", " & _
				"PC_Images.ImageNum " & s_SQL
				m_Cmd = Nothing
				m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SearchResults)
				p_DoCommand(m_Cmd)
				' Sequence keeps counting across searches, so this search's rows need not start at
				' 1. If an earlier search used 1 to 30 and this one stores 45 rows, they get 31 to
				' 75, and the pages then start at 31, 51 and 71.
				s_SearchResults = "SELECT MIN(Sequence) AS MinSequence, MAX(Sequence) AS MaxSequence FROM PC_SearchResults WHERE SearchID = " & mi_SearchID
				m_Cmd = Nothing
				m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SearchResults)
				s_Return = p_DoCommand(m_Cmd)
				xmlVals.LoadXml(s_Return)
				Dim i_MinSeq As Integer = CInt(GetXMLText(xmlVals.ChildNodes(0).ChildNodes(0), "MinSequence", False, "", ""))
				Dim i_MaxSeq As Integer = CInt(GetXMLText(xmlVals.ChildNodes(0).ChildNodes(0), "MaxSequence", False, "", ""))
				' The bounds go on the results root so the caller knows which Sequence values to
				' pass to PC_PI_Thumbnails_Load.
				SetXMLAttribute(xmlResults.ChildNodes(0), "MinSequence", i_MinSeq.ToString)
				SetXMLAttribute(xmlResults.ChildNodes(0), "MaxSequence", i_MaxSeq.ToString)
			End If
			p_DoSearch = xmlResults.OuterXml
		Else
			' With -1 stored, the next search deletes nothing before it starts.
			mi_SearchID = -1
		End If
		' Cleared on every call, so a saved owner list serves only the one search that follows it.
		mb_HasDoneKeywords = False
	End Function

	''' <summary>
	''' Links the image to each custom value listed under the root's CustomData child, one insert
	''' per child, using the child's Value as the CDID. Without a CustomData element nothing is
	''' linked. Runs inside the caller's transaction and returns no value.
	''' </summary>
	Private Function p_Image_SaveCustomData(ByVal s_ImageNum As String, ByVal xmlVals As XmlDocument)

		'Save the custom data values
		'Test for no custom data

		Dim xmlCustomData As XmlNode = xmlVals.ChildNodes(0).SelectSingleNode("CustomData")
		If Not xmlCustomData Is Nothing Then
			Dim m_Cmd As IDbCommand
			For Each xmlCustomCmr As XmlNode In xmlCustomData.ChildNodes
				' The CD element is built as text so that GetCmd can read ImageNum and CDID from
				' its attributes.
				Dim s_Entity As String = "<CD ImageNum=""" & s_ImageNum & """ CDID=""" & GetXMLText(xmlCustomCmr, "Value", False, "", "") & """ />"
				m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_CustomImageData_Insert, s_Entity)
				p_DoCommand(m_Cmd)
			Next
			m_Cmd = Nothing
		End If
	End Function

	''' <summary>
	''' Links the image to tree nodes listed under the root's MVCD child. Each child names a TreeID
	''' and holds items with ID1 and ID2, and each ID other than -1 becomes one PC_ImageMVCD row. An
	''' item with ID1 12 and ID2 -1 adds only node 12. The table key is ImageNum, TreeID and ID, so
	''' the same node given twice for one tree fails the insert and with it the caller's
	''' transaction.
	''' </summary>
	Private Function p_Image_SaveMVCD(ByVal s_ImageNum As String, ByVal xmlVals As XmlDocument)

		Dim m_Cmd As IDbCommand
		Dim xmlMVCData As XmlNode = xmlVals.ChildNodes(0).SelectSingleNode("MVCD")
		If Not xmlMVCData Is Nothing Then
			For Each xmlMVC As XmlNode In xmlMVCData.ChildNodes
				Dim s_TreeID As String = GetXMLText(xmlMVC, "TreeID", True, "", "")
				Dim s_ID As String
				For Each xmlMBO As XmlNode In xmlMVC.ChildNodes
					s_ID = GetXMLText(xmlMBO, "ID1", False, "", "")
					' -1 marks an empty slot in the pair, so nothing is linked for it.
					If s_ID <> "-1" Then
						Dim s_Entity As String = "<MVCD ImageNum=""" & s_ImageNum & """ TreeID=""" & s_TreeID & """ ID=""" & s_ID & """ />"
						m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_ImageMVCD_Insert, s_Entity)
						p_DoCommand(m_Cmd)
					End If
					s_ID = GetXMLText(xmlMBO, "ID2", False, "", "")
					If s_ID <> "-1" Then
						Dim s_Entity As String = "<MVCD ImageNum=""" & s_ImageNum & """ TreeID=""" & s_TreeID & """ ID=""" & s_ID & """ />"
						m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_ImageMVCD_Insert, s_Entity)
						p_DoCommand(m_Cmd)
					End If
				Next
				m_Cmd = Nothing
			Next
		End If
	End Function

	''' <summary>
	''' Inserts an image with its custom data and tree links in one transaction and returns &lt;Data
	''' ImageNum=.../&gt; holding the number used. An ImageNum of new is replaced by the highest
	''' number plus one, or 1 for an empty table, and written back into the ImageNum element so that
	''' GetCmd's INSERT uses it. The number is read before the transaction begins.
	''' </summary>
	Private Function p_ImageInsert(ByVal Vals As String) As String

		Const S_INSERTED As String = "<Data ImageNum=""URLimit"" />"
		Dim b_CanInsert As Boolean = True
		Dim Cmd As IDbCommand
		Dim s_Return As String

		Dim xmlVals As New XmlDocument
		xmlVals.LoadXml(Vals)
		Dim s_ImageNum As String = GetXMLText(xmlVals.ChildNodes(0), "ImageNum", False, "", "")

		If s_ImageNum = "new" Then
			'We need to read the new ImageNum
			Dim s_Cmd As String = "SELECT IIF(ISNULL(MAX(ImageNum)), 1, MAX(ImageNum)+1) AS ImageNum FROM PC_Images"
			Dim m_Cmd As IDbCommand = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_Cmd)
			Dim xmlReturn As New XmlDocument
			s_Return = p_DoCommand(m_Cmd)
			xmlReturn = New XmlDocument
			xmlReturn.LoadXml(s_Return)
			s_ImageNum = GetXMLText(xmlReturn.ChildNodes(0).ChildNodes(0), "ImageNum", False, "", "")
			Dim xmlNewImageNum As XmlNode = xmlVals.ChildNodes(0).SelectSingleNode("ImageNum")
			xmlNewImageNum.InnerText = s_ImageNum
			xmlReturn = Nothing
			' Only numbers allocated here are checked, and an ImageNum supplied by the caller is
			' inserted whatever its value. With 100 images the new number is 101, so an
			' unregistered program inserts nothing and returns S_INSERTED instead.
			If Not PC_Main.gb_IsRegistered And CDbl(s_ImageNum) > 100 Then
				b_CanInsert = False
				s_Return = S_INSERTED
			End If

		End If
		If b_CanInsert Then
			s_Return = "<Data ImageNum=""" & s_ImageNum & """ />"
			' Built after the number is written back, so the INSERT reads the updated XML.
			Cmd = GetCmd(PC_ProcessIdentifiers.PC_PI_Image_Insert, xmlVals.OuterXml)
			Dim s_ReturnThumb As String
			Try
				' The custom data and tree links are written before the commit, so a failure in
				' any of them also rolls back the image row. The exception is then rethrown to the
				' caller.
				BeginTransaction()
				s_ReturnThumb = p_DoCommand(Cmd)
				p_Image_SaveCustomData(s_ImageNum, xmlVals)
				p_Image_SaveMVCD(s_ImageNum, xmlVals)
				Cmd = Nothing
				CommitTransaction(s_Return)
			Catch Ex As Exception
				RollbackTransaction()
				Throw Ex
			End Try
		End If

		xmlVals = Nothing
		p_ImageInsert = s_Return

	End Function


	''' <summary>
	''' Updates an image and replaces its custom data and tree links in one transaction. The main
	''' row is rewritten, every existing link for the image is deleted, and the links in the XML are
	''' inserted again. A missing CustomData or MVCD list therefore leaves the image with no links
	''' of that kind. On failure the transaction is rolled back and the exception rethrown. No value
	''' is returned.
	''' </summary>
	Private Function p_ImageUpdate(ByVal Vals As String) As String

		Dim Cmd As IDbCommand

		Dim xmlVals As New XmlDocument
		xmlVals.LoadXml(Vals)
		Dim s_ImageNum As String = GetXMLText(xmlVals.ChildNodes(0), "ImageNum", False, "", "")
		Cmd = GetCmd(PC_ProcessIdentifiers.PC_PI_Image_Update, xmlVals.OuterXml)
		Try
			BeginTransaction()
			Dim s_ReturnThumb As String = p_DoCommand(Cmd)

			' CInt turns ImageNum into a number before it is concatenated. Non-numeric text throws
			' at this point, and the update is rolled back.
			Dim s_SQL As String = "DELETE FROM PC_CustomImageData WHERE ImageNum = " & CInt(s_ImageNum)
			Cmd = Nothing
			Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(Cmd)
			p_Image_SaveCustomData(s_ImageNum, xmlVals)

			s_SQL = "DELETE FROM PC_ImageMVCD WHERE ImageNum = " & CInt(s_ImageNum)
			Cmd = Nothing
			Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(Cmd)
			p_Image_SaveMVCD(s_ImageNum, xmlVals)
			Cmd = Nothing
			CommitTransaction("<Data ImageNum=""" & s_ImageNum & """ />")
		Catch Ex As Exception
			RollbackTransaction()
			Throw Ex
		End Try
		xmlVals = Nothing

	End Function

	''' <summary>
	''' Deletes one logbook entry and its image links in a transaction, links first. After the
	''' rollback, one specific OleDbException error code is reported as &lt;Data LBID="-1" /&gt;,
	''' and any other OleDbException is rethrown. Exceptions of other types are not caught here. On
	''' success it returns the result of the second delete.
	''' </summary>
	Private Function p_LBEntry_Remove(ByVal s_Data As String) As String

		Dim b_HasDoneUpdate As Boolean = False
		Dim Cmd As IDbCommand
		Dim s_Return As String

		Try

			BeginTransaction()
			Dim s_SQL As String
			Dim xmlDoc As New XmlDocument
			xmlDoc.LoadXml(s_Data)
			Dim i_LBID As Integer = CInt(GetXMLText(xmlDoc.ChildNodes(0), "LBID", True, "", ""))
			Dim i_EntryNum As Integer = CInt(GetXMLText(xmlDoc.ChildNodes(0), "EntryNum", True, "", ""))
			s_SQL = "DELETE FROM PC_LBEImages WHERE LBID = " & i_LBID & " AND EntryNum = " & i_EntryNum
			Cmd = Nothing
			Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			' s_Return is overwritten by the next delete, so only the last result is returned.
			s_Return = p_DoCommand(Cmd)

			s_SQL = "DELETE FROM PC_LBEntries WHERE LBID = " & i_LBID & " AND EntryNum = " & i_EntryNum
			Cmd = Nothing
			Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			s_Return = p_DoCommand(Cmd)


			xmlDoc = Nothing
			Cmd = Nothing

			CommitTransaction("")

		Catch ex As OleDbException
			RollbackTransaction()
			If ex.ErrorCode = -2147467259 Then
				'LogBook not empty
				s_Return = "<Data LBID=""-1"" />"
			Else
				Throw ex
			End If
		End Try
		Return s_Return

	End Function


	''' <summary>
	''' Adds or updates one logbook entry from the root's attributes, since CloneNode(False) drops
	''' the children. An EntryNum of -1 means add. A new entry returns the clone with its EntryNum
	''' filled in, and an update returns the input unchanged. The handled OleDbException code gives
	''' &lt;Data LBID="-1" /&gt;.
	''' </summary>
	Private Function p_LBEntry_Save(ByVal s_Data As String) As String

		Dim b_HasDoneUpdate As Boolean = False
		Dim Cmd As IDbCommand
		Dim s_Return As String

		Try

			BeginTransaction()
			Dim s_SQL As String
			Dim xmlDoc As New XmlDocument
			xmlDoc.LoadXml(s_Data)
			Dim xmlName As XmlNode = xmlDoc.ChildNodes(0).CloneNode(False)
			Dim i_LBID As Integer = CInt(GetXMLText(xmlName, "LBID", True, "", ""))
			Dim i_EntryNum As Integer = CInt(GetXMLText(xmlName, "EntryNum", True, "", ""))
			If i_EntryNum = -1 Then
				b_HasDoneUpdate = True
				' The next number is the highest in this logbook plus one, so entries 1, 2 and 5
				' give 6. For a logbook with no entries, MAX is null and null plus one stays null,
				' which is why 1 is passed as the fallback when NewEN is read.
				s_SQL = "SELECT MAX(EntryNum) + 1 AS NewEN FROM PC_LBEntries WHERE LBID = " & i_LBID
				Cmd = Nothing
				Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
				s_Return = p_DoCommand(Cmd)
				Dim xmlVals As New XmlDocument
				xmlVals.LoadXml(s_Return)
				i_EntryNum = CInt(GetXMLText(xmlVals.ChildNodes(0).ChildNodes(0), "NewEN", False, 1, ""))
				' Writes the number onto the clone so that the insert and the returned XML both
				' carry it.
				SetXMLAttribute(xmlName, "EntryNum", i_EntryNum.ToString)
				Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_LBE_Insert, xmlName.OuterXml)
				p_DoCommand(Cmd)
				s_Return = xmlName.OuterXml
			Else
				Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_LBE_Update, xmlName.OuterXml)
				p_DoCommand(Cmd)
				s_Return = s_Data
			End If
			xmlName = Nothing
			xmlDoc = Nothing
			Cmd = Nothing

			CommitTransaction("")

		Catch ex As OleDbException
			RollbackTransaction()
			If ex.ErrorCode = -2147467259 Then
				'Duplicate name
				s_Return = "<Data LBID=""-1"" />"
			Else
				Throw ex
			End If
		End Try
		Return s_Return

	End Function


	''' <summary>
	''' Returns one page of up to 20 thumbnails from the current search, in the search's order. BETWEEN
	''' includes both ends, so Sequence 41 gives rows 41 to 60.
	''' </summary>
	Private Function p_LoadThumbnails(ByVal s_Params As String) As String

		Dim xmlParams As New XmlDocument
		Dim s_Cmd As IDbCommand
		xmlParams.LoadXml(s_Params)
		Dim i_Start As Integer = CInt(GetXMLText(xmlParams.ChildNodes(0), "Sequence", True, "", ""))
		' Reads the rows stored under mi_SearchID by the last p_DoSearch, and i_Start goes through
		' CInt before concatenation. The page is bounded by Sequence values, not by a row count,
		' so a gap in Sequence makes a page shorter.
		Dim s_SQL As String = "SELECT IM.ImageNum, Thumbnail, RotationAngle FROM PC_Images IM, PC_SearchResults SR" & _
		" WHERE IM.ImageNum = SR.ImageNum AND SR.SearchID = " & _
		mi_SearchID & " AND SR.Sequence BETWEEN " & i_Start & " AND " & _
		(i_Start + 19) & " ORDER BY SR.Sequence"
		Dim s_Return As String
		s_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
		s_Return = p_DoCommand(s_Cmd)
		xmlParams = Nothing
		Return s_Return
	End Function

	''' <summary>
	''' Deletes a logbook with all its entries and their image links in one transaction, children
	''' first: images, entries, then the logbook. The handled OleDbException code gives &lt;Data
	''' LBID="-1" /&gt;, and other OleDbExceptions are rethrown after the rollback.
	''' </summary>
	Private Function p_LogBook_Remove(ByVal s_Data As String) As String

		'Logbook may not be empty

		Dim b_HasDoneUpdate As Boolean = False
		Dim Cmd As IDbCommand
		Dim s_Return As String

		Try

			BeginTransaction()
			Dim s_SQL As String
			Dim xmlDoc As New XmlDocument
			xmlDoc.LoadXml(s_Data)
			Dim i_LBID As Integer = CInt(GetXMLText(xmlDoc.ChildNodes(0), "LBID", True, "", ""))
			s_SQL = "DELETE FROM PC_LBEImages WHERE LBID = " & i_LBID
			Cmd = Nothing
			Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			s_Return = p_DoCommand(Cmd)

			s_SQL = "DELETE FROM PC_LBEntries WHERE LBID = " & i_LBID
			Cmd = Nothing
			Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			s_Return = p_DoCommand(Cmd)

			s_SQL = "DELETE FROM PC_LogBooks WHERE LBID = " & i_LBID
			Cmd = Nothing
			Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			s_Return = p_DoCommand(Cmd)

			xmlDoc = Nothing
			Cmd = Nothing

			CommitTransaction("")

		Catch ex As OleDbException
			RollbackTransaction()
			If ex.ErrorCode = -2147467259 Then
				'LogBook not empty
				s_Return = "<Data LBID=""-1"" />"
			Else
				Throw ex
			End If
		End Try
		Return s_Return

	End Function


	''' <summary>
	''' Creates or updates a logbook. For an LBID of -1, the row is inserted with Name set to a
	''' temporary number from the clock and its LBID is found by that name. The update then writes
	''' the real Name and Notes. A new logbook is read back through DataRead before the commit,
	''' while an existing one returns the clone. The handled OleDbException code gives &lt;Data
	''' LBID="-1" /&gt;.
	''' </summary>
	Private Function p_LogBook_Save(ByVal s_Data As String) As String

		Dim b_HasDoneUpdate As Boolean = False
		Dim Cmd As IDbCommand
		Dim s_Return As String

		Try

			BeginTransaction()
			Dim s_SQL As String
			Dim xmlDoc As XmlDocument
			Dim xmlName As XmlNode
			Dim i_LBID As Integer
			xmlDoc = New XmlDocument
			xmlDoc.LoadXml(s_Data)
			xmlName = xmlDoc.ChildNodes(0).CloneNode(False)
			i_LBID = CInt(GetXMLText(xmlName, "LBID", True, "", ""))
			If i_LBID = -1 Then
				b_HasDoneUpdate = True
				Dim i_UniqueLabel As Integer = Now.GetHashCode
				SetXMLAttribute(xmlName, "Name", i_UniqueLabel.ToString)
				Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_LB_Insert, xmlName.OuterXml)
				p_DoCommand(Cmd)
				' MAX returns the highest LBID if two rows share the temporary name.
				s_SQL = "SELECT MAX(LBID) AS NewLBID FROM PC_LogBooks WHERE Name = """ & i_UniqueLabel & """"
				Cmd = Nothing
				Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
				s_Return = p_DoCommand(Cmd)
				Dim xmlReturn As XmlDocument = New XmlDocument
				xmlReturn.LoadXml(s_Return)
				i_LBID = CInt(GetXMLText(xmlReturn.ChildNodes(0).ChildNodes(0), "NewLBID", False, "", ""))
				xmlName = Nothing
				' Cloning again from the untouched root restores the caller's Name, which
				' SetXMLAttribute overwrote on the first clone.
				xmlName = xmlDoc.ChildNodes(0).CloneNode(False)
				SetXMLAttribute(xmlName, "LBID", i_LBID.ToString)
			End If
			Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_LB_Update, xmlName.OuterXml)
			p_DoCommand(Cmd)
			If b_HasDoneUpdate Then
				' Reads the logbook back inside the open transaction, before CommitTransaction
				' runs.
				s_Return = DataRead(PC_ProcessIdentifiers.PC_PI_LB_Read, xmlName.OuterXml)
			Else
				s_Return = xmlName.OuterXml
			End If
			xmlName = Nothing
			xmlDoc = Nothing
			Cmd = Nothing

			CommitTransaction("")

		Catch ex As OleDbException
			RollbackTransaction()
			If ex.ErrorCode = -2147467259 Then
				'Duplicate name
				s_Return = "<Data LBID=""-1"" />"
			Else
				Throw ex
			End If
		End Try
		Return s_Return

	End Function

	''' <summary>
	''' Starts an owner search. It clears the previous search's rows, takes a new ID from the clock
	''' and inserts one PC_OwnerSearch row per child of the root, each with its OwnerID attribute
	''' passed through CInt. Setting mb_HasDoneKeywords makes the next p_DoSearch keep this ID and
	''' these rows. No transaction is begun here, and nothing is returned.
	''' </summary>
	Private Function p_OwnerSearchSave(ByVal vals As String) As String

		Dim xmlVals As New XmlDocument
		xmlVals.LoadXml(vals)
		If mi_SearchID <> -1 Then
			'Delete search results from last search
			Dim s_DeleteSQL As String = "DELETE FROM PC_SearchResults WHERE SearchID = " & mi_SearchID
			Dim m_Cmd As IDbCommand = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_DeleteSQL)
			p_DoCommand(m_Cmd)
			s_DeleteSQL = "DELETE FROM PC_OwnerSearch WHERE SearchID = " & mi_SearchID
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_DeleteSQL)
			p_DoCommand(m_Cmd)
		End If
		'Start a new owner search

		mi_SearchID = Now.GetHashCode
		Dim xmlVal As XmlNode
		Dim s_SQL As String
		For Each xmlVal In xmlVals.ChildNodes(0).ChildNodes
			' With ID 51234 and a child whose OwnerID is 7, this inserts the pair 51234, 7.
			s_SQL = "INSERT INTO PC_OwnerSearch(SearchID, OwnerID) VALUES(" & mi_SearchID & ", " & CInt(GetXMLText(xmlVal, "OwnerID", True, "", "")) & ")"
			Dim m_Cmd As IDbCommand = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
		Next
		mb_HasDoneKeywords = True

	End Function

	''' <summary>
	''' Adds one image to a portfolio in a transaction. The resolved index is written back as the
	''' Index attribute, which GetCmd reads as Sqnc. Returns an empty string. An OleDbException
	''' rolls back and is rethrown.
	''' </summary>
	Private Function p_PFAddImage(ByVal s_Data As String) As String

		Dim Cmd As IDbCommand

		Try

			BeginTransaction()
			Dim s_SQL As String
			Dim xmlDoc As New XmlDocument
			Dim s_Return As String
			xmlDoc.LoadXml(s_Data)
			Dim i_PFID As Integer = CInt(GetXMLText(xmlDoc.ChildNodes(0), "PFID", True, "", ""))
			Dim s_ImageNum As Integer = CInt(GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", False, "", ""))
			Dim s_Index As String = GetXMLText(xmlDoc.ChildNodes(0), "Index", True, "", "")
			If CDbl(s_Index) = -1 Then
				' An Index of -1 becomes 0 for an empty portfolio and otherwise the highest Sqnc
				' plus one, so Sqnc values 0, 1 and 2 give 3.
				s_SQL = "SELECT IIF(ISNULL(MAX(Sqnc)), 0, MAX(Sqnc)+1) AS MaxSqnc FROM PC_PFImages WHERE PFID = " & i_PFID
				Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
				s_Return = p_DoCommand(Cmd)
				Dim xmlVals As New XmlDocument
				xmlVals.LoadXml(s_Return)
				s_Index = GetXMLText(xmlVals.ChildNodes(0).ChildNodes(0), "MaxSqnc", False, "", "")
				SetXMLAttribute(xmlDoc.ChildNodes(0), "Index", s_Index)
			End If
			Cmd = Nothing
			Cmd = GetCmd(PC_ProcessIdentifiers.PC_PI_PFolio_AddImage, xmlDoc.OuterXml)
			p_DoCommand(Cmd)

			xmlDoc = Nothing
			Cmd = Nothing

			CommitTransaction("")

		Catch ex As OleDbException
			RollbackTransaction()
			Throw ex
		End Try
		p_PFAddImage = ""

	End Function

	''' <summary>
	''' Creates a portfolio or saves an existing one. For a PFID of -1, a row is inserted under a
	''' temporary title from the clock, and its PFID is found by that title and set on the header
	''' clone. The header update then writes the caller's title and notes. Returns the header clone
	''' with its PFID, or &lt;Data PFID="-1" /&gt; on the handled OleDbException code.
	''' </summary>
	Private Function p_PortFolio_Save(ByVal s_Data As String) As String

		Dim Cmd As IDbCommand
		Dim s_Return As String

		Try

			BeginTransaction()
			Dim s_SQL As String
			Dim xmlDoc As New XmlDocument
			Dim xmlName As XmlNode
			xmlDoc.LoadXml(s_Data)
			xmlName = xmlDoc.ChildNodes(0).CloneNode(False)
			Dim i_PFID As Integer = CInt(GetXMLText(xmlName, "PFID", True, "", ""))
			' N is passed as the fallback. Only the value N saves the image list, and any other
			' value saves the header alone and keeps the existing images.
			Dim s_Rename As String = GetXMLText(xmlName, "Rename", True, "N", "")
			If i_PFID = -1 Then
				Dim i_UniqueLabel As Integer = Now.GetHashCode
				s_SQL = "INSERT INTO PC_PortFolios(PFDsc, Notes) VALUES(" & i_UniqueLabel & ", '')"
				Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
				p_DoCommand(Cmd)
				' The lookup goes by the temporary title because the new PFID is not otherwise
				' known here.
				s_SQL = "SELECT MAX(PFID) AS NewPFID FROM PC_PortFolios WHERE PFDsc = """ & i_UniqueLabel & """"
				Cmd = Nothing
				Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
				s_Return = p_DoCommand(Cmd)
				Dim xmlReturn As New XmlDocument
				xmlReturn.LoadXml(s_Return)
				i_PFID = CInt(GetXMLText(xmlReturn.ChildNodes(0).ChildNodes(0), "NewPFID", False, "", ""))
				SetXMLAttribute(xmlName, "PFID", i_PFID.ToString)
			Else
				' For an existing portfolio the images are deleted here and re-added below from
				' the children, so the saved order is the order given. A new portfolio has no
				' images to clear.
				If s_Rename = "N" Then
					Cmd = Nothing
					'Delete all images from the PFolio
					Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PFolio_ClearItems, xmlName.OuterXml)
					p_DoCommand(Cmd)
				End If
			End If
			Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PFolio_SaveHeader, xmlName.OuterXml)
			p_DoCommand(Cmd)
			s_Return = xmlName.OuterXml
			xmlName = Nothing
			If s_Rename = "N" Then
				Dim xmlValue As XmlNode
				' Each child supplies ImageNum and an Index for Sqnc. PFID is set from the header
				' so that GetCmd's AddImage case can read it.
				For Each xmlValue In xmlDoc.ChildNodes(0).ChildNodes
					SetXMLAttribute(xmlValue, "PFID", i_PFID)
					Cmd = Nothing
					Cmd = GetCmd(PC_ProcessIdentifiers.PC_PI_PFolio_AddImage, xmlValue.OuterXml)
					p_DoCommand(Cmd)
				Next
			End If
			xmlDoc = Nothing
			Cmd = Nothing

			CommitTransaction("")

		Catch ex As OleDbException
			RollbackTransaction()
			' p_Upgrade_2_0_7 puts a unique index on PFDsc, so a second portfolio with the same
			' title fails in the header update and the save is rolled back.
			If ex.ErrorCode = -2147467259 Then
				'Duplicate title on update
				s_Return = "<Data PFID=""-1"" />"
			Else
				Throw ex
			End If
		End Try
		p_PortFolio_Save = s_Return

	End Function

	''' <summary>
	''' Deletes a portfolio's images and then the portfolio row, in one transaction. s_Data must
	''' carry PFID as an attribute of its root. Success returns Nothing. Any failure shows the
	''' message, rolls back and returns an empty string.
	''' </summary>
	Private Function p_PortFolio_Delete(ByVal s_Data As String) As String

		Dim Cmd As IDbCommand

		Try

			BeginTransaction()
			Cmd = Nothing
			Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PFolio_ClearItems, s_Data)
			p_DoCommand(Cmd)
			Cmd = Nothing
			Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PFolio_DeleteHeader, s_Data)
			p_DoCommand(Cmd)
			CommitTransaction("")

		Catch Ex As Exception
			MessageBox.Show(Ex.Message)
			RollbackTransaction()
			Return ""
		End Try

	End Function

	''' <summary>
	''' Deletes one PC_IRDetails row, identified by the ImageNum and CopyNum attributes, in a
	''' transaction. The handled OleDbException code gives &lt;Data ImageNum="-1" /&gt;, and other
	''' OleDbExceptions are rethrown after the rollback.
	''' </summary>
	Private Function p_ReleaseDetails_Remove(ByVal s_Data As String) As String

		Dim b_HasDoneUpdate As Boolean = False
		Dim Cmd As IDbCommand
		Dim s_Return As String

		Try

			BeginTransaction()
			Dim s_SQL As String
			Dim xmlDoc As New XmlDocument
			xmlDoc.LoadXml(s_Data)
			Dim i_ImageNum As Integer = CInt(GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", True, "", ""))
			Dim i_CopyNum As Integer = CInt(GetXMLText(xmlDoc.ChildNodes(0), "CopyNum", True, "", ""))
			s_SQL = "DELETE FROM PC_IRDetails WHERE ImageNum = " & i_ImageNum & " AND CopyNum = " & i_CopyNum
			Cmd = Nothing
			Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			s_Return = p_DoCommand(Cmd)

			xmlDoc = Nothing
			Cmd = Nothing

			CommitTransaction("")

		Catch ex As OleDbException
			RollbackTransaction()
			If ex.ErrorCode = -2147467259 Then
				'LogBook entry not empty
				s_Return = "<Data ImageNum=""-1"" />"
			Else
				Throw ex
			End If
		End Try
		Return s_Return

	End Function


	''' <summary>
	''' Adds or updates one PC_IRDetails row and returns &lt;Data CopyNum=.../&gt; holding the
	''' number used. A CopyNum of -1 adds a copy. The handled OleDbException code gives CopyNum -1.
	''' </summary>
	Private Function p_ReleaseDetails_Save(ByVal s_Data As String) As String

		Dim b_HasDoneUpdate As Boolean = False
		Dim Cmd As IDbCommand
		Dim s_Return As String

		Try

			BeginTransaction()
			Dim s_SQL As String
			Dim xmlDoc As New XmlDocument
			xmlDoc.LoadXml(s_Data)
			Dim i_ImageNum As Integer = CInt(GetXMLText(xmlDoc.ChildNodes(0), "ImageNum", True, "", ""))
			Dim i_CopyNum As Integer = CInt(GetXMLText(xmlDoc.ChildNodes(0), "CopyNum", False, "", ""))
			If i_CopyNum = -1 Then
				b_HasDoneUpdate = True
				s_SQL = "SELECT MAX(CopyNum) AS NewCopy FROM PC_IRDetails WHERE ImageNum = " & i_ImageNum
				Cmd = Nothing
				Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
				s_Return = p_DoCommand(Cmd)
				Dim xmlVals As New XmlDocument
				xmlVals.LoadXml(s_Return)
				' An image with no copies yields a null maximum and comes back through the -1
				' fallback as copy 1. Otherwise the next number is the highest plus one, so copies
				' 1 and 2 give 3.
				i_CopyNum = CInt(GetXMLText(xmlVals.ChildNodes(0).ChildNodes(0), "NewCopy", False, "-1", ""))
				If i_CopyNum = -1 Then
					i_CopyNum = 1
				Else
					i_CopyNum = i_CopyNum + 1
				End If
				' The CopyNum element is rewritten so that the insert reads the new number.
				xmlDoc.ChildNodes(0).SelectSingleNode("CopyNum").InnerText = i_CopyNum
				Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_RD_Insert, xmlDoc.OuterXml)
				p_DoCommand(Cmd)
			Else
				Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_RD_Update, xmlDoc.OuterXml)
				p_DoCommand(Cmd)
			End If
			s_Return = "<Data CopyNum=""" & i_CopyNum & """ />"

			xmlDoc = Nothing
			Cmd = Nothing

			CommitTransaction("")

		Catch ex As OleDbException
			RollbackTransaction()
			If ex.ErrorCode = -2147467259 Then
				'Duplicate name
				s_Return = "<Data CopyNum=""-1"" />"
			Else
				Throw ex
			End If
		End Try
		Return s_Return

	End Function

	''' <summary>
	''' Simple commands are handled here
	''' </summary>
	Private Function p_SaveData_1(ByVal processID As PC_ProcessIdentifiers, ByVal vals As String) As String

		Dim Cmd As IDbCommand

		' Parsing here makes malformed XML throw before any transaction starts, because GetCmd
		' swallows parse errors.
		Dim xmlDoc As XmlDocument = New XmlDocument
		xmlDoc.LoadXml(vals)


		Cmd = GetCmd(processID, vals)
		' Logged here and run through GetData directly rather than p_DoCommand, so the command is
		' logged once.
		p_DebugCommand(Cmd)
		Dim s_Return As String

		'Run the command.

		Try
			' Each such write is its own transaction. A failure rolls back and rethrows.
			BeginTransaction()
			s_Return = GetData(Cmd)
			Cmd = Nothing
			CommitTransaction("")
		Catch ex As Exception
			RollbackTransaction()
			Throw ex
		End Try

		xmlDoc = Nothing
		p_SaveData_1 = s_Return
	End Function

	''' <summary>
	''' Same as p_SaveData_1 but without a transaction of its own: the command joins the caller's
	''' ConnectionDetails when given (the tree delete's transaction). DataWrite routes the two BranchSQL
	''' statements here: ImageMVCD_Remove and Location_SetNew.
	''' </summary>
	Private Function p_SaveData_2(ByVal processID As PC_ProcessIdentifiers, ByVal vals As String, ByVal ConnectionDetails As AppFrame.AF_DAL.clsConnectionDetails) As String

		Dim Cmd As IDbCommand

		Dim xmlDoc As XmlDocument = New XmlDocument
		' The same early parse as in p_SaveData_1, so malformed XML fails before the command runs.
		xmlDoc.LoadXml(vals)


		Cmd = GetCmd(processID, vals)
		p_DebugCommand(Cmd)
		Dim s_Return As String

		'Run the command.

		Try
			s_Return = GetData(Cmd, ConnectionDetails)
			Cmd = Nothing
		Catch ex As Exception
			Throw ex
		End Try

		xmlDoc = Nothing
		p_SaveData_2 = s_Return
	End Function


	''' <summary>
	''' Shows a portfolio by running it as a search. Its images go into PC_SearchResults under a new
	''' search ID and are paged through p_LoadThumbnails like any search. IIf evaluates both arms,
	''' so MaxImageNum goes through CInt even when it is absent, and its -1 fallback converts
	''' without error. PFID 5 with MaxImageNum 120 adds AND PF.ImageNum &lt;= 120 after PF.PFID = 5.
	''' </summary>
	Private Function p_ShowPortfolio(ByVal s_Params As String) As String

		Dim s_SQL As String
		Dim xmlParams As New XmlDocument
		xmlParams.LoadXml(s_Params)
		' PFID, and MaxImageNum when given, go through CInt before they are concatenated.
		s_SQL = "FROM PC_PFImages PF, PC_Images WHERE PF.PFID = " & _
		CInt(GetXMLText(xmlParams.ChildNodes(0), "PFID", True, "", "")) & _
		IIf(GetXMLText(xmlParams.ChildNodes(0), "MaxImageNum", True, "-1", "") = "-1", "", " AND PF.ImageNum <= " & CInt(GetXMLText(xmlParams.ChildNodes(0), "MaxImageNum", True, "-1", ""))) & _
		" AND PC_Images.ImageNum = PF.ImageNum ORDER BY PF.Sqnc, PF.ImageNum"
		p_ShowPortfolio = p_DoSearch(s_SQL)

	End Function

	Private Function p_Test(ByVal processID As PC_ProcessIdentifiers, ByVal vals As String) As String

	End Function

	''' <summary>
	''' Runs the schema steps oldest first, and no transaction is started here. Each step catches
	''' any OleDbException, so once a step's first change exists the rest of that step is skipped
	''' and the next step runs. The order is required: p_Upgrade_2_0_7 alters PC_FilmRolls, which
	''' p_Upgrade_2_0_3 creates, and p_Upgrade_2_1_0 alters PC_DTTrees, which p_Upgrade_2_0_7
	''' creates.
	''' </summary>
	Private Function p_UpgradeDB()

		p_Upgrade_2_0_2()
		p_Upgrade_2_0_3()
		p_Upgrade_2_0_5()
		p_Upgrade_2_0_7()
		p_Upgrade_2_0_8()
		p_Upgrade_2_1_0()

	End Function

	''' <summary>
	''' Adds the portfolio sequence column that p_PFAddImage and p_ShowPortfolio use.
	''' </summary>
	Private Function p_Upgrade_2_0_2()
		' If the structure already exists tnis update has already been run.
		Dim s_SQL As String
		Dim m_Cmd As IDbCommand

		Try

			s_SQL = "ALTER TABLE PC_PFImages ADD COLUMN Sqnc INTEGER NOT NULL"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			' All existing rows get Sqnc 1, so within a portfolio their order falls back to
			' ImageNum through ORDER BY PF.Sqnc, PF.ImageNum in p_ShowPortfolio.
			s_SQL = "UPDATE PC_PFImages SET Sqnc = 1"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

		Catch ex As OleDbException
		End Try
		m_Cmd = Nothing

	End Function

	''' <summary>
	''' Creates and seeds the film speed, meter setting, program mode and flash sync lookups,
	''' creates PC_FilmRolls, and adds matching columns to PC_Films and PC_Images. The first row
	''' seeded into each new lookup gets ID 1, which is why the UPDATEs set existing rows to 1.
	''' </summary>
	Private Function p_Upgrade_2_0_3()
		' If the structure already exists tnis update has already been run.
		Dim s_SQL As String
		Dim m_Cmd As IDbCommand

		Try

			' A new IDENTITY column numbers from 1, so '?ISO/ASA', inserted first, becomes
			' FSpeedID 1.
			s_SQL = "CREATE TABLE PC_FilmSpeeds(FSpeedID IDENTITY NOT NULL PRIMARY KEY, Description VARCHAR(50) WITH COMPRESSION NOT NULL)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_FilmSpeeds(Description) VALUES('?ISO/ASA')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_FilmSpeeds(Description) VALUES('50')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_FilmSpeeds(Description) VALUES('64')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_FilmSpeeds(Description) VALUES('100')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_FilmSpeeds(Description) VALUES('200')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_FilmSpeeds(Description) VALUES('400')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_FilmSpeeds(Description) VALUES('800')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_FilmSpeeds(Description) VALUES('1600')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_FilmSpeeds(Description) VALUES('3200')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "ALTER TABLE PC_Films ADD COLUMN FSpeedID INTEGER NOT NULL"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			' Every existing film points to FSpeedID 1, the first speed inserted above.
			s_SQL = "UPDATE PC_Films SET FSpeedID = 1"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "CREATE TABLE PC_FilmRolls(FRollID IDENTITY NOT NULL PRIMARY KEY, FilmID INTEGER NOT NULL, FSpeedID INTEGER NOT NULL, FileName VARCHAR(100) WITH COMPRESSION NOT NULL, RollDate DATETIME NOT NULL)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			' Makes FileName unique, which is what lets PC_PI_FilmRoll_Read_ByFile treat the name
			' as a key.
			s_SQL = "CREATE UNIQUE INDEX AK_FileName ON PC_FilmRolls(FileName)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "CREATE TABLE PC_MeterSettings(MeterID IDENTITY NOT NULL PRIMARY KEY, Description VARCHAR(50) WITH COMPRESSION NOT NULL)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			' 'Unknown' is inserted first and so becomes MeterID 1, the value that existing images
			' are given further down.
			s_SQL = "INSERT INTO PC_MeterSettings(Description) VALUES('Unknown')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_MeterSettings(Description) VALUES('Not Applicable')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_MeterSettings(Description) VALUES('Multi Segment')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_MeterSettings(Description) VALUES('Centre Weighted')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_MeterSettings(Description) VALUES('Spot')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "CREATE TABLE PC_ProgramModes(PModeID IDENTITY NOT NULL PRIMARY KEY, Description VARCHAR(50) WITH COMPRESSION NOT NULL)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			' 'Unknown' again comes first and becomes PModeID 1 for existing images.
			s_SQL = "INSERT INTO PC_ProgramModes(Description) VALUES('Unknown')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_ProgramModes(Description) VALUES('Not Applicable')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_ProgramModes(Description) VALUES('Program')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_ProgramModes(Description) VALUES('Shutter Priority Auto')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_ProgramModes(Description) VALUES('Aperture Priority Auto')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_ProgramModes(Description) VALUES('Manual')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_ProgramModes(Description) VALUES('Custom Program')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_ProgramModes(Description) VALUES('Portrait')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_ProgramModes(Description) VALUES('Portrait/Red-Eye')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_ProgramModes(Description) VALUES('Hyperfocal')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_ProgramModes(Description) VALUES('Landscape')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_ProgramModes(Description) VALUES('Silhouette')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_ProgramModes(Description) VALUES('Sport')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_ProgramModes(Description) VALUES('Close-Up')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "CREATE TABLE PC_FlashSync(FSyncID IDENTITY NOT NULL PRIMARY KEY, Description VARCHAR(50) WITH COMPRESSION NOT NULL)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			' 'Unknown' becomes FSyncID 1, the value that existing images receive below.
			s_SQL = "INSERT INTO PC_FlashSync(Description) VALUES('Unknown')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_FlashSync(Description) VALUES('Not Applicable')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_FlashSync(Description) VALUES('Normal')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_FlashSync(Description) VALUES('Slow')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_FlashSync(Description) VALUES('Rear')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_FlashSync(Description) VALUES('Slow/Rear')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_FlashSync(Description) VALUES('Red-Eye Reduction')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "INSERT INTO PC_FlashSync(Description) VALUES('None')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			' The column is added, filled with 1 and then indexed. The same three steps follow for
			' PModeID, FSyncID and FSpeedID.
			s_SQL = "ALTER TABLE PC_Images ADD COLUMN MeterID INTEGER NOT NULL"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "UPDATE PC_Images SET MeterID = 1"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "CREATE INDEX AK_MeterID ON PC_Images(MeterID)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "ALTER TABLE PC_Images ADD COLUMN PModeID INTEGER NOT NULL"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "UPDATE PC_Images SET PModeID = 1"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "CREATE INDEX AK_PModeID ON PC_Images(PModeID)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "ALTER TABLE PC_Images ADD COLUMN FSyncID INTEGER NOT NULL"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "UPDATE PC_Images SET FSyncID = 1"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "CREATE INDEX AK_FSyncID ON PC_Images(FSyncID)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "ALTER TABLE PC_Images ADD COLUMN FSpeedID INTEGER NOT NULL"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "UPDATE PC_Images SET FSpeedID = 1"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "CREATE INDEX AK_FSpeedID ON PC_Images(FSpeedID)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			' The text columns are filled with empty strings rather than an ID.
			s_SQL = "ALTER TABLE PC_Images ADD COLUMN ExtraData TEXT WITH COMPRESSION NOT NULL"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "UPDATE PC_Images SET ExtraData = ''"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "ALTER TABLE PC_Images ADD COLUMN EComp VARCHAR(5) WITH COMPRESSION NOT NULL"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "UPDATE PC_Images SET EComp = ''"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "ALTER TABLE PC_Images ADD COLUMN FComp VARCHAR(5) WITH COMPRESSION NOT NULL"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "UPDATE PC_Images SET FComp = ''"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

		Catch ex As OleDbException
		End Try
		m_Cmd = Nothing

	End Function
	''' <summary>
	''' Adds the size and resolution columns, set to 0 for existing images, and creates the custom
	''' data tables: sets, the values in each set, and the links from images to values. Indexes go
	''' on the columns the queries join or filter on.
	''' </summary>
	Private Function p_Upgrade_2_0_5()
		' If the structure already exists tnis update has already been run.
		Dim s_SQL As String
		Dim m_Cmd As IDbCommand

		Try

			' One ALTER adds all five columns, so on a database that already has them the first
			' statement fails and the step ends.
			s_SQL = "ALTER TABLE PC_Images ADD COLUMN Width INTEGER NOT NULL, Height INTEGER NOT NULL, XRes INTEGER NOT NULL, YRes INTEGER NOT NULL, ImageSize INTEGER NOT NULL"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "UPDATE PC_Images SET Width = 0, Height = 0, XRes = 0, YRes = 0, ImageSize = 0"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "CREATE TABLE PC_CustomDataSets(CDSID IDENTITY NOT NULL PRIMARY KEY, Label VARCHAR(50) WITH COMPRESSION NOT NULL, CDSTypeID INTEGER NOT NULL)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "CREATE TABLE PC_CustomData(CDID IDENTITY NOT NULL PRIMARY KEY, CDSID INTEGER NOT NULL, DataValue VARCHAR(50) WITH COMPRESSION NOT NULL)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "CREATE INDEX AK_CD_CDSID ON PC_CustomData(CDSID)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "CREATE TABLE PC_CustomImageData(ImageNum INTEGER NOT NULL, CDID INTEGER NOT NULL)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "CREATE INDEX AK_CID_ImageNum ON PC_CustomImageData(ImageNum)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			s_SQL = "CREATE INDEX AK_CID_CDID ON PC_CustomImageData(CDID)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

		Catch ex As OleDbException
		End Try
		m_Cmd = Nothing

	End Function

	''' <summary>
	''' Adds the unique portfolio title index, a camera column on film rolls, and the tree tables.
	''' PC_DTNodes changes from a table keyed by Name to one keyed by TreeID and ID. Rows are tagged
	''' with tree 1 or 2 from their old Name, the old constraints and the Name column are dropped,
	''' and a new primary key is built.
	''' </summary>
	Private Function p_Upgrade_2_0_7()
		' If the structure already exists tnis update has already been run.
		Dim s_SQL As String
		Dim m_Cmd As IDbCommand

		Try

			s_SQL = "CREATE UNIQUE INDEX AK_Name ON PC_Portfolios(PFDsc)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "ALTER TABLE PC_FilmRolls ADD COLUMN CmrID INTEGER NOT NULL"

			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)
			' Existing rolls all point to CmrID 1.
			s_SQL = "UPDATE PC_FilmRolls SET CmrID = 1"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "CREATE TABLE PC_DTTrees(TreeID IDENTITY NOT NULL, Name VARCHAR(50) WITH COMPRESSION NOT NULL, " & _
			"SubTreeName VARCHAR(50) WITH COMPRESSION NOT NULL, NodeName VARCHAR(50) WITH COMPRESSION NOT NULL, " & _
			"CONSTRAINT PK_DTTrees PRIMARY KEY (TreeID))"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "CREATE UNIQUE INDEX NameKey ON PC_DTTrees(Name)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			' TreeIDs are given explicitly so that the UPDATEs below can tag existing nodes 1 for
			' Locations and 2 for Subjects.
			s_SQL = "INSERT INTO PC_DTTrees(TreeID, Name, SubTreeName, NodeName) VALUES(1, 'Locations', 'Region', 'Location')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "INSERT INTO PC_DTTrees(TreeID, Name, SubTreeName, NodeName) VALUES(2, 'Subjects', 'Category', 'Subject')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "ALTER TABLE PC_DTNodes ADD COLUMN TreeID INTEGER NOT NULL"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			' Must run before Name is dropped, because Name is what tells each existing node's
			' tree.
			s_SQL = "UPDATE PC_DTNodes SET TreeID = 1 WHERE Name = 'Locations'"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "UPDATE PC_DTNodes SET TreeID = 2 WHERE Name = 'Subjects'"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "ALTER TABLE PC_DTNodes DROP CONSTRAINT NameKey"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			' The old primary key is dropped before a key with the same name is created on TreeID
			' and ID.
			s_SQL = "ALTER TABLE PC_DTNodes DROP CONSTRAINT PrimaryKey"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "ALTER TABLE PC_DTNodes DROP COLUMN Name"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "CREATE UNIQUE INDEX PrimaryKey ON PC_DTNodes(TreeID, ID) WITH PRIMARY"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			' The key on ImageNum, TreeID and ID lets an image link to a given node only once.
			s_SQL = "CREATE TABLE PC_ImageMVCD(ImageNum INTEGER NOT NULL, TreeID INTEGER NOT NULL, ID INTEGER NOT NULL, " & _
			"CONSTRAINT PK_MVCD PRIMARY KEY (ImageNum, TreeID, ID))"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "CREATE INDEX AK_MVCD_ID ON PC_ImageMVCD(ID)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

		Catch ex As OleDbException
		End Try
		m_Cmd = Nothing

	End Function

	''' <summary>
	''' Adds the portfolio Notes column, set to empty text on existing rows. PC_PI_PFolios_List and
	''' the header save read and write it.
	''' </summary>
	Private Function p_Upgrade_2_0_8()
		' If the structure already exists tnis update has already been run.
		Dim s_SQL As String
		Dim m_Cmd As IDbCommand

		Try

			s_SQL = "ALTER TABLE PC_Portfolios ADD COLUMN Notes MEMO WITH COMPRESSION NOT NULL"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "UPDATE PC_Portfolios Set Notes = ''"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

		Catch ex As OleDbException
		End Try
		m_Cmd = Nothing

	End Function

	''' <summary>
	''' Creates PC_IRDetails, the logbook, entry and entry-image tables, drops PC_PhotoShoots, adds
	''' Data to PC_DTNodes and Category to PC_DTTrees, and inserts a Co-Ordinates tree. The first
	''' statement fails once PC_IRDetails exists, and that ends the step.
	''' </summary>
	Private Function p_Upgrade_2_1_0()
		' If the structure already exists tnis update has already been run.
		Dim s_SQL As String
		Dim m_Cmd As IDbCommand

		Try

			s_SQL = "CREATE TABLE PC_IRDetails(ImageNum INTEGER NOT NULL, " & _
				"CopyNum INTEGER NOT NULL, Notes TEXT WITH COMPRESSION NOT NULL, " & _
				"CONSTRAINT PK_IRDetails PRIMARY KEY (ImageNum, CopyNum))"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			' Nested so that a missing PC_PhotoShoots does not end the step before the logbook
			' tables are created.
			Try
				s_SQL = "DROP TABLE PC_PhotoShoots"
				m_Cmd = Nothing
				m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
				p_DoCommand(m_Cmd)
			Catch Ex2 As OleDbException
				'PC_PhotoShoots did not exist. Nothing to do.
			End Try

			s_SQL = "CREATE TABLE PC_LBEImages(LBID INTEGER NOT NULL, " & _
				"EntryNum INTEGER NOT NULL, ImageNum INTEGER NOT NULL, " & _
				"CONSTRAINT PK_LBEImages PRIMARY KEY (LBID, EntryNum, ImageNum))"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "CREATE TABLE PC_LBEntries(LBID INTEGER NOT NULL, " & _
				"EntryNum INTEGER NOT NULL, Title VARCHAR(100) WITH COMPRESSION NOT NULL, " & _
				"EntryDate DATETIME NOT NULL, Notes TEXT WITH COMPRESSION NOT NULL, " & _
				"CONSTRAINT PK_LBEntries PRIMARY KEY (LBID, EntryNum))"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "CREATE TABLE PC_LogBooks(LBID IDENTITY NOT NULL PRIMARY KEY, " & _
				"Name VARCHAR(150) WITH COMPRESSION NOT NULL, Notes TEXT WITH COMPRESSION NOT NULL)"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "ALTER TABLE PC_DTNodes ADD COLUMN Data MEMO WITH COMPRESSION NOT NULL"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "UPDATE PC_DTNodes SET Data = ''"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			s_SQL = "ALTER TABLE PC_DTTrees ADD COLUMN Category CHAR(1) NOT NULL"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			' Existing trees get category I, and the Co-Ordinates tree inserted next is given C.
			s_SQL = "UPDATE PC_DTTrees SET Category = 'I'"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

			' No TreeID is given, so the IDENTITY column assigns this tree its ID.
			s_SQL = "INSERT INTO PC_DTTrees(Name, SubTreeName, NodeName, Category) VALUES('Co-Ordinates', 'Region', 'Location', 'C')"
			m_Cmd = Nothing
			m_Cmd = GetCmd(PC_ProcessStepIndentifiers.PC_PSI_PassThrough, s_SQL)
			p_DoCommand(m_Cmd)

		Catch ex As OleDbException
		End Try
		m_Cmd = Nothing

	End Function


End Class
