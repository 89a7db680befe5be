Imports System.Data
Imports System.IO

' The upgrade job: PC_DAL's Upgrade brings a catalogue made before p_Upgrade_2_0_2 up to date.
Public Class UpgradeTests

   ' The tables that the upgrade steps change, as they stood before the first step, with a few rows.
   Private Const mcs_OldCatalogue As String =
      "CREATE TABLE PC_Images(ImageNum INTEGER NOT NULL PRIMARY KEY, CmrID INTEGER, LensID INTEGER, FilmID INTEGER, fSID INTEGER, SSID INTEGER, " &
      "  StrobeID INTEGER, LcnID INTEGER, ImageDate DATETIME, DateIsEstimate BIT, ImageTime DATETIME, TimeIsEstimate BIT, Title VARCHAR(255), Rating INTEGER, " &
      "  Keywords TEXT, Notes TEXT, ImagePath VARCHAR(255), ImageVolume VARCHAR(50), CreatorID INTEGER, FLength INTEGER, RotationAngle INTEGER, Thumbnail BLOB);" &
      "CREATE TABLE PC_Films(FilmID INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT, MfrID INTEGER NOT NULL, FilmDsc VARCHAR(50) NOT NULL);" &
      "CREATE TABLE PC_Portfolios(PFID INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT, PFDsc VARCHAR(100) NOT NULL);" &
      "CREATE TABLE PC_PFImages(PFID INTEGER NOT NULL, ImageNum INTEGER NOT NULL, CONSTRAINT PK_PFImages PRIMARY KEY (PFID, ImageNum));" &
      "CREATE TABLE PC_DTNodes(Name VARCHAR(50) NOT NULL, ID INTEGER NOT NULL, ParentID INTEGER, Label VARCHAR(100), SqncNum INTEGER, Generation INTEGER, SubTree INTEGER);" &
      "CREATE UNIQUE INDEX PrimaryKey ON PC_DTNodes(Name, ID);" &
      "CREATE INDEX NameKey ON PC_DTNodes(Name);" &
      "CREATE TABLE PC_PhotoShoots(PSID INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT, Title VARCHAR(100) NOT NULL);" &
      "INSERT INTO PC_Images VALUES(7, 1, 1, 1, 1, 1, 1, 2, '2004-07-10 00:00:00', 0, '1899-12-30 12:00:00', 1, 'Harbour', 50, '', '', '', '', 1, 50, 0, NULL);" &
      "INSERT INTO PC_Films(MfrID, FilmDsc) VALUES(1, 'Velvia');" &
      "INSERT INTO PC_Portfolios(PFDsc) VALUES('Coast');" &
      "INSERT INTO PC_PFImages VALUES(1, 7);" &
      "INSERT INTO PC_DTNodes VALUES('Locations', 1, 0, 'Australia', 1, 1, 1);" &
      "INSERT INTO PC_DTNodes VALUES('Locations', 2, 1, 'Sydney', 1, 2, 0);" &
      "INSERT INTO PC_DTNodes VALUES('Subjects', 1, 0, 'Sea', 1, 1, 0);"

   Private Shared Function Rows(ByVal s_DataBase As String, ByVal s_SQL As String) As IEnumerable(Of String)
      ' Each row's values are joined with single spaces, and an empty or NULL value adds nothing,
      ' so a row whose last column is empty ends in a space. ToList makes the rows a list before
      ' they are compared.
      Return Catalogue.Table(s_DataBase, s_SQL).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)).ToList()
   End Function

   ' Every table's definition and rows, to compare two states of a catalogue.
   Private Shared Function Dump(ByVal s_DataBase As String) As String
      Dim l_Text As New Text.StringBuilder
      ' Ordering by name gives the same text for the same state. Indexes are listed with their
      ' definitions, and only tables have their rows added.
      For Each l_Object As DataRow In Catalogue.Table(s_DataBase, "SELECT type, name, sql FROM sqlite_master ORDER BY name").Rows
         l_Text.AppendLine(String.Join("|", l_Object.ItemArray))
         If CStr(l_Object("type")) = "table" Then
            ' Each table's rows go on lines of their own, so any changed value, added row or
            ' removed row changes the dump.
            l_Text.AppendLine(String.Join(vbLf, Rows(s_DataBase, "SELECT * FROM " & CStr(l_Object("name")))))
         End If
      Next
      Return l_Text.ToString
   End Function

   ''' <summary>
   ''' Runs the upgrade on the catalogue that TestRegistry registered under the root. The caller
   ''' must have set that registry up first.
   ''' </summary>
   Private Shared Sub Upgrade()
      Dim l_DAL As New PC_DAL(StartTests.TestRegistry.Root)
      ' The upgrade process identifier with two empty arguments is the call that sets off the
      ' upgrade steps.
      l_DAL.DataWrite(PC_DAL.PC_ProcessIdentifiers.PC_PI_Upgrade, "", "")
      ' Detach is called at the end of each run, before the catalogue is dumped again or upgraded
      ' a second time.
      l_DAL.Detach()
   End Sub

   <Fact>
   Public Sub UpgradeBringsAnOldCatalogueUpToDateOnce()
      ' A fresh GUID in "N" form (32 hex digits, no dashes) gives each run its own file.
      Dim l_DataBase = Path.Combine(Path.GetTempPath(), "PhotoCatOld" & Guid.NewGuid.ToString("N") & ".db")
      ' The file is built from the old schema and rows, so the upgrade finds the state that came
      ' before its first step.
      Catalogue.Run(l_DataBase, mcs_OldCatalogue)
      Try
         ' The Using sits inside the Try, so the registry root is removed before the Finally
         ' deletes the file.
         Using l_Registry As New StartTests.TestRegistry(l_DataBase)
            Upgrade()

            ' New columns, filled for the rows that were there.
            Assert.Equal({"1"}, Rows(l_DataBase, "SELECT Sqnc FROM PC_PFImages"))
            Assert.Equal({"1"}, Rows(l_DataBase, "SELECT FSpeedID FROM PC_Films"))
            ' There are seven columns. The new ID columns read 1 and Width and ImageSize read 0
            ' for the old row, and the empty ExtraData leaves the trailing space.
            Assert.Equal({"1 1 1 1 0 0 "}, Rows(l_DataBase, "SELECT MeterID, PModeID, FSyncID, FSpeedID, Width, ImageSize, ExtraData FROM PC_Images"))
            Assert.Equal({"Coast "}, Rows(l_DataBase, "SELECT PFDsc, Notes FROM PC_Portfolios"))
            ' Seeded rows of the new tables.
            Assert.Equal({"?ISO/ASA"}, Rows(l_DataBase, "SELECT Description FROM PC_FilmSpeeds WHERE FSpeedID = 1"))
            ' These are the numbers of seeded rows in the meter settings (5), program modes (14)
            ' and flash sync (8) tables.
            Assert.Equal({"5 14 8"}, Rows(l_DataBase, "SELECT (SELECT COUNT(*) FROM PC_MeterSettings), (SELECT COUNT(*) FROM PC_ProgramModes), (SELECT COUNT(*) FROM PC_FlashSync)"))
            ' The two tree names come from the old nodes' Name values, and Co-Ordinates is added
            ' as the third tree, with category C.
            Assert.Equal({"1 Locations I", "2 Subjects I", "3 Co-Ordinates C"}, Rows(l_DataBase, "SELECT TreeID, Name, Category FROM PC_DTTrees ORDER BY TreeID"))
            ' The tree nodes moved from their Name to their TreeID.
            Assert.Equal({"1 1 Australia ", "1 2 Sydney ", "2 1 Sea "}, Rows(l_DataBase, "SELECT TreeID, ID, Label, Data FROM PC_DTNodes ORDER BY TreeID, ID"))
            ' The Name column is gone, and the nodes are keyed by TreeID instead.
            Assert.DoesNotContain("Name", Catalogue.Table(l_DataBase, "SELECT * FROM PC_DTNodes").Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
            ' New tables, and the photo shoots gone.
            Assert.Equal({"0"}, Rows(l_DataBase, "SELECT COUNT(*) FROM PC_FilmRolls, PC_CustomDataSets, PC_CustomData, PC_CustomImageData, PC_ImageMVCD, PC_IRDetails, PC_LBEImages, PC_LBEntries, PC_LogBooks"))
            ' An empty result means sqlite_master no longer has the table.
            Assert.Empty(Rows(l_DataBase, "SELECT name FROM sqlite_master WHERE name = 'PC_PhotoShoots'"))

            ' A second run finds every step done and changes nothing.
            Dim l_Before = Dump(l_DataBase)
            ' Running the upgrade again must leave every definition and row as the first run left
            ' them.
            Upgrade()
            Assert.Equal(l_Before, Dump(l_DataBase))
         End Using
      Finally
         File.Delete(l_DataBase)
      End Try
   End Sub

   <Fact>
   Public Sub UpgradeFindsTheShippedCatalogueDone()
      ' NewFile gives a catalogue in its current form, so every upgrade step should find itself
      ' already done.
      Dim l_DataBase = Catalogue.NewFile()
      Using l_Registry As New StartTests.TestRegistry(l_DataBase)
         Dim l_Before = Dump(l_DataBase)
         Upgrade()
         Assert.Equal(l_Before, Dump(l_DataBase))
      End Using
      ' The file is deleted after the Using block ends, once the registry root that points at it
      ' has been removed.
      File.Delete(l_DataBase)
   End Sub

End Class
