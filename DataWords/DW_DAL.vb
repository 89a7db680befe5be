''' <summary>
''' Maintains a keyword index and per-owner exception lists in database tables whose names can carry
''' a checked prefix. DataRead and DataWrite take a numeric process id and a small XML string. Reads
''' build a parameterised SQL command in GetCmd and return what GetData yields, while the only
''' write, reindexing, goes to p_ReIndex. p_ReIndex walks the submitted words and reads each
''' DWKeywords row through GetCmd and GetData. It adds or removes the owner in the row's sorted,
''' Base64-packed owner list, inserts, updates or deletes the row, then records the owner's
''' exception words. Phonetic codes come from p_Metaphone, and p_ReIndex commits or rolls back its
''' own transaction only when no connection details are passed in.
''' </summary>
Public Class DW_DAL
    Inherits AppFrame.AF_DAL

    ''' <summary>
    ''' The connection parameter string goes unchanged to the AF_DAL base constructor.
    ''' </summary>
    Public Sub New(ByVal s_DBParams As String)
        MyBase.new(s_DBParams)
    End Sub

#Region "Process, SubProcess Enumerations"
    ''' <summary>
    ''' Public process ids for DataRead and DataWrite: with PIMin at 0 the members take 1, 2 and 3,
    ''' and PIMax is 4, one past the last.
    ''' </summary>
    Friend Enum DW_ProcessIdentifiers As Integer            ' Major categories of processes
        PIMin = 0
        DW_PI_Exceptions_List                               ' Get the list of exceptions
        DW_PI_ReIndex                                       ' Reindex the record(s)
        DW_PI_StopWords_List                                ' Get list of StopWords

        PIMax
    End Enum

    ''' <summary>
    ''' Internal steps used only by p_ReIndex. Starting at SPIMin = 5 puts the members at 6 to 12,
    ''' above every DW_ProcessIdentifiers value, so GetCmd can switch on one integer holding either
    ''' kind without two cases colliding.
    ''' </summary>
    Private Enum DW_SubProcessIdentifiers As Integer        ' Subcategories of processes for each major category 
        SPIMin = 5

        DW_SPI_WordIndex_Delete                             ' Delete a row of Index table
        DW_SPI_WordIndex_ExcDelete                          ' Delete a row of Exceptions table
        DW_SPI_WordIndex_ExcInsert                          ' Insert into Exceptions
        DW_SPI_WordIndex_ExcUpdate                          ' Update a row of Exceptions table
        DW_SPI_WordIndex_Insert                             ' Insert a row into Index table
        DW_SPI_WordIndex_Read                               ' Read a row of Index table
        DW_SPI_WordIndex_Update                             ' Update a row of Index table

        SPIMax
    End Enum

    ' A word's Exceptions value and Process, as p_ReIndex reads them.
    Friend Const SWEXC_NOPREFERENCE As Integer = 0
    ''' <summary>
    ''' p_ReIndex tests the Exceptions number against the literals 1 and 2, not these constants, so
    ''' a change here does not reach that test.
    ''' </summary>
    Friend Const SWEXC_WORDTOSTOP As Integer = 1
    Friend Const SWEXC_WORDTOINDEX As Integer = 2
    ''' <summary>
    ''' The Select Case in p_ReIndex matches the literals "Index" and "Remove", which equal these
    ''' values; only the test for a not-yet-indexed word uses PROCESS_INDEX itself.
    ''' </summary>
    Friend Const PROCESS_INDEX As String = "Index"
    Friend Const PROCESS_STOP As String = "Remove"
#End Region

    ''' <summary>
    ''' Entry point for all data reads
    ''' </summary>
    Public Overrides Function DataRead(ByVal processID As Integer, ByVal Vals As String) As String

        Dim cmd As IDbCommand
        Dim s_Return As String

        If processID <= DW_ProcessIdentifiers.PIMin Or processID >= DW_ProcessIdentifiers.PIMax Then

        End If

        ' GetCmd parses Vals for the table prefix and any key, so Vals must be well-formed XML
        ' whose first node carries the attributes the chosen query needs.
        cmd = GetCmd(processID, Vals)
        s_Return = GetData(cmd)

        cmd = Nothing
        Return s_Return

    End Function

    ''' <summary>
    ''' Entry point for all DB Writes.
    ''' </summary>
    ''' <param name="processID">Identifies the process to follow</param>
    ''' <param name="Vals">Serialized XmlDoc</param>
    Public Overrides Sub DataWrite(ByVal processID As Integer, ByVal Vals As String, ByRef xmlReturn As String, Optional ByRef ConnectionDetails As AppFrame.AF_DAL.clsConnectionDetails = Nothing)

        If processID <= DW_ProcessIdentifiers.PIMin Or processID >= DW_ProcessIdentifiers.PIMax Then

        End If

        ' Only DW_PI_ReIndex is handled; any other id leaves xmlReturn as the caller passed it.
        Select Case processID

            Case DW_ProcessIdentifiers.DW_PI_ReIndex

                xmlReturn = p_ReIndex(Vals, ConnectionDetails)

        End Select

    End Sub

    ''' <summary>Add all of the parameters et al for commands returning XML Doc</summary>
    ''' <param name="processID">
    ''' Identifies the process to follow
    ''' </param>
    ''' <param name="Vals">
    ''' Serialized XmlDoc
    ''' </param>
    ''' <returns>IDbCommand</returns>
    Protected Function GetCmd(ByVal processID As Integer, ByVal Vals As String) As IDbCommand

        Dim xmlIn As New Xml.XmlDocument
        Dim cmd As IDbCommand
        Dim s_TabPrefix As String

        cmd = MyBase.GetCmd()
        ' Every query here is inline SQL with positional ? markers, so the AddParameter calls must
        ' follow the order of the markers in the text, as in the update cases where the SET values
        ' come before the WHERE key.
        cmd.CommandType = CommandType.Text

        xmlIn.LoadXml(Vals)
        ' The prefix is spliced into the SQL text, not bound as a parameter, so p_TablePrefix
        ' first limits it to letters, digits, underscore and dot; a prefix of dbo. gives
        ' dbo.DWKeywords, and Nothing gives the plain table names.
        s_TabPrefix = p_TablePrefix(AppFrame.AF_Utils.GetXMLAttribute(xmlIn.ChildNodes(0), "Prefix"))

        Select Case processID

            Case DW_ProcessIdentifiers.DW_PI_Exceptions_List

                ' Returns the owner's two pipe-joined exception strings as p_ReIndex stores them.
                cmd.CommandText = "SELECT WordsToStop, StopWordsToIndex " & _
                                  "FROM " & s_TabPrefix & "DWKeywordsExceptions " & _
                                  "WHERE OwnerID = ?"
                AddParameter(cmd, "@Owner", DA_DataTypes.DA_DataType_Integer, AppFrame.AF_Utils.GetXMLAttribute(xmlIn.ChildNodes(0), "OwnerID"))

            Case DW_ProcessIdentifiers.DW_PI_StopWords_List

                ' Takes no parameter, yet Vals is still parsed above for the prefix, so it must be
                ' valid XML even here.
                cmd.CommandText = "SELECT StopWord " & _
                                  "FROM " & s_TabPrefix & _
                                  "DWStopWords ORDER BY StopWord"

            Case DW_SubProcessIdentifiers.DW_SPI_WordIndex_Delete

                ' Used when the last owner is taken out of a word, so no row is kept with an empty
                ' owner list.
                cmd.CommandText = "DELETE FROM " & s_TabPrefix & "DWKeywords " & _
                                    "WHERE IndexWord = ?"
                AddParameter(cmd, "@IndexWord", DA_DataTypes.DA_DataType_VarChar, AppFrame.AF_Utils.GetXMLAttribute(xmlIn.ChildNodes(0), "IndexWord"))

            Case DW_SubProcessIdentifiers.DW_SPI_WordIndex_ExcDelete

                ' Removes the owner's exceptions row when a reindex leaves that owner with no
                ' exception words.
                cmd.CommandText = "DELETE FROM " & s_TabPrefix & "DWKeywordsExceptions " & _
                                    "WHERE OwnerID = ?"
                AddParameter(cmd, "@OwnerID", DA_DataTypes.DA_DataType_Integer, AppFrame.AF_Utils.GetXMLAttribute(xmlIn.ChildNodes(0), "OwnerID"))

            Case DW_SubProcessIdentifiers.DW_SPI_WordIndex_ExcInsert

                cmd.CommandText = "INSERT INTO " & s_TabPrefix & _
                                    "DWKeywordsExceptions(OwnerID, WordsToStop, StopWordsToIndex) VALUES(?,?,?)"
                AddParameter(cmd, "@OwnerID", DA_DataTypes.DA_DataType_Integer, AppFrame.AF_Utils.GetXMLAttribute(xmlIn.ChildNodes(0), "OwnerID"))
                AddParameter(cmd, "@WordsToStop", DA_DataTypes.DA_DataType_VarChar, AppFrame.AF_Utils.GetXMLAttribute(xmlIn.ChildNodes(0), "WordsToStop"))
                AddParameter(cmd, "@StopWordsToIndex", DA_DataTypes.DA_DataType_VarChar, AppFrame.AF_Utils.GetXMLAttribute(xmlIn.ChildNodes(0), "StopWordsToIndex"))

            Case DW_SubProcessIdentifiers.DW_SPI_WordIndex_ExcUpdate

                ' Parameters follow the marker order: the two lists, then OwnerID for the WHERE
                ' clause.
                cmd.CommandText = "UPDATE " & s_TabPrefix & _
                                    "DWKeywordsExceptions SET WordsToStop = ?, StopWordsToIndex = ?" & _
                                    "WHERE OWnerID = ?"
                AddParameter(cmd, "@WordsToStop", DA_DataTypes.DA_DataType_VarChar, AppFrame.AF_Utils.GetXMLAttribute(xmlIn.ChildNodes(0), "WordsToStop"))
                AddParameter(cmd, "@StopWordsToIndex", DA_DataTypes.DA_DataType_VarChar, AppFrame.AF_Utils.GetXMLAttribute(xmlIn.ChildNodes(0), "StopWordsToIndex"))
                AddParameter(cmd, "@OwnerID", DA_DataTypes.DA_DataType_Integer, AppFrame.AF_Utils.GetXMLAttribute(xmlIn.ChildNodes(0), "OwnerID"))

            Case DW_SubProcessIdentifiers.DW_SPI_WordIndex_Insert

                ' Creates the row for a word not yet indexed; WordOwners arrives as Base64 in the
                ' XML attribute and is decoded below to raw bytes, four per owner.
                cmd.CommandText = "INSERT INTO " & s_TabPrefix & _
                                    "DWKeywords(IndexWord, MetaPhone, WordOwners) " & _
                                    "VALUES(?, ?, ?)"
                AddParameter(cmd, "@IndexWord", DA_DataTypes.DA_DataType_VarChar, AppFrame.AF_Utils.GetXMLAttribute(xmlIn.ChildNodes(0), "IndexWord"))
                AddParameter(cmd, "@MetaPhone", DA_DataTypes.DA_DataType_VarChar, AppFrame.AF_Utils.GetXMLAttribute(xmlIn.ChildNodes(0), "Metaphone"))


                Dim s_WordOwners As String = AppFrame.AF_Utils.GetXMLAttribute(xmlIn.ChildNodes(0), "WordOwners")
                ' FromBase64String throws on text that is not valid Base64, so the attribute must
                ' hold what Convert.ToBase64String produced; two owners are 8 bytes and 12 Base64
                ' characters.
                Dim arr_WordOwners As Byte() = Convert.FromBase64String(s_WordOwners)
                AddParameter(cmd, "@WordOwners", DA_DataTypes.DA_DataType_Image, arr_WordOwners)

            Case DW_SubProcessIdentifiers.DW_SPI_WordIndex_Read

                ' p_ReIndex treats an empty result from this read as a word not yet indexed, and
                ' otherwise takes WordOwners from the first row.
                cmd.CommandText = "SELECT IndexWord, Metaphone, WordOwners FROM " & _
                                  s_TabPrefix & "DWKeywords WHERE IndexWord = ?"
                AddParameter(cmd, "@IndexWord", DA_DataTypes.DA_DataType_VarChar, AppFrame.AF_Utils.GetXMLAttribute(xmlIn.ChildNodes(0), "IndexWord"))


            Case DW_SubProcessIdentifiers.DW_SPI_WordIndex_Update

                ' Rewrites both MetaPhone and WordOwners; markers and parameters run MetaPhone,
                ' WordOwners, IndexWord.
                cmd.CommandText = "UPDATE " & s_TabPrefix & "DWKeywords " & _
                                    "SET MetaPhone = ?, WordOwners = ? WHERE IndexWord = ?"
                AddParameter(cmd, "@MetaPhone", DA_DataTypes.DA_DataType_VarChar, AppFrame.AF_Utils.GetXMLAttribute(xmlIn.ChildNodes(0), "Metaphone"))

                Dim s_WordOwners As String = AppFrame.AF_Utils.GetXMLAttribute(xmlIn.ChildNodes(0), "WordOwners")
                Dim arr_WordOwners As Byte() = Convert.FromBase64String(s_WordOwners)
                AddParameter(cmd, "@WordOwners", DA_DataTypes.DA_DataType_Image, arr_WordOwners)

                AddParameter(cmd, "@IndexWord", DA_DataTypes.DA_DataType_VarChar, AppFrame.AF_Utils.GetXMLAttribute(xmlIn.ChildNodes(0), "IndexWord"))

            ' Any other id, including DW_PI_ReIndex, gets no command text from this method.
            Case Else

        End Select

        xmlIn = Nothing
        GetCmd = cmd
        cmd = Nothing

    End Function

    ''' <summary>
    ''' Applies one owner's reindex request. The first node of the input gives Prefix, OwnerID and
    ''' HadExceptions, and each of its child nodes is a word with Text, Process and Exceptions
    ''' values. Returns the string from the last GetData call, or an empty string after a failure on
    ''' its own transaction.
    ''' </summary>
    Private Function p_ReIndex(ByVal s_Data As String, ByRef ConnectionDetails As AppFrame.AF_DAL.clsConnectionDetails) As String

        Dim xmlRoot As New Xml.XmlDocument
        Dim xmlKeyWord As Xml.XmlNode
        Dim xmlReturn As New Xml.XmlDocument
        Dim s_Return As String
        Dim cmd As IDbCommand
        Dim oError As Exception = Nothing
        Dim i, j As Integer
        Dim iMatch As Integer
        ' Four-byte scratch buffer reused to pack each owner id when the list is rebuilt.
        Dim arr_Integer(3) As Byte
        Dim s_SearchVal As String
        Dim s_WordOwners As String
        Dim s_Metaphone As String

        ' Parsing happens before the Try, so malformed input throws straight to the caller and no
        ' transaction is begun.
        xmlRoot.LoadXml(s_Data)
        Try
            ' With no ConnectionDetails this method owns the transaction. It begins, commits or
            ' rolls back, and swallows errors. With details supplied it does none of these and
            ' rethrows, leaving the outcome to the caller.
            If ConnectionDetails Is Nothing Then
                BeginTransaction()
            End If

            Dim s_Prefix As String = AppFrame.AF_Utils.GetXMLText(xmlRoot.ChildNodes(0), "Prefix")
            ' A non-numeric OwnerID throws here, inside the Try, and takes the failure path.
            Dim owner_ID As Integer = CType(AppFrame.AF_Utils.GetXMLText(xmlRoot.ChildNodes(0), "OwnerID"), Integer)
            ' HadExceptions says whether the owner already has an exceptions row; it is compared
            ' with "yes" exactly, so any other text, including "Yes", counts as no row.
            Dim s_DidExceptions As String = AppFrame.AF_Utils.GetXMLText(xmlRoot.ChildNodes(0), "HadExceptions")
            Dim s_Exceptions_Increment As String = ""
            Dim s_StopWords_Increment As String = ""
            For Each xmlKeyWord In xmlRoot.ChildNodes(0).ChildNodes
                Dim s_IndexWord As String = AppFrame.AF_Utils.GetXMLText(xmlKeyWord, "Text")
                Dim s_Process As String = AppFrame.AF_Utils.GetXMLText(xmlKeyWord, "Process")
                Dim i_Exceptions As Integer = CType(AppFrame.AF_Utils.GetXMLText(xmlKeyWord, "Exceptions"), Integer)
                Dim wordOwners As Integer()

                Dim byteWordOwners As Byte()

                ' Every word is first sorted into an exception list, whatever its Process. For
                ' example, alpha and beta with 1 and the with 2 give WordsToStop alpha|beta and
                ' StopWordsToIndex the. Other values add nothing.
                If i_Exceptions = 1 Then
                    If s_Exceptions_Increment.Length = 0 Then
                        s_Exceptions_Increment = s_IndexWord
                    Else
                        s_Exceptions_Increment = s_Exceptions_Increment & "|" & s_IndexWord
                    End If
                ElseIf i_Exceptions = 2 Then
                    If s_StopWords_Increment.Length = 0 Then
                        s_StopWords_Increment = s_IndexWord
                    Else
                        s_StopWords_Increment = s_StopWords_Increment & "|" & s_IndexWord
                    End If
                End If
                ' The word is escaped because it sits inside an XML attribute that GetCmd parses
                ' back.
                s_SearchVal = "<Data Prefix=" & """" & s_Prefix & """" & " IndexWord=" & """" & System.Security.SecurityElement.Escape(s_IndexWord) & """" & " />"
                cmd = GetCmd(DW_SubProcessIdentifiers.DW_SPI_WordIndex_Read, s_SearchVal)
                s_Return = GetData(cmd, ConnectionDetails)
                xmlReturn.LoadXml(s_Return)

                ' An empty result means the word is not indexed yet, so a word to index is inserted
                ' with this owner as its only entry; a word to remove is left alone.
                If (xmlReturn.ChildNodes(0).ChildNodes.Count = 0) And s_Process = PROCESS_INDEX Then
                    ' A single owner packs into four bytes, whose Base64 form is eight characters.
                    ReDim byteWordOwners(3)
                    AppFrame.AF_Utils.IntegerToBytes(byteWordOwners, owner_ID)
                    s_WordOwners = Convert.ToBase64String(byteWordOwners)
                    ' The phonetic code is capped at six characters here, not at p_Metaphone's
                    ' default of four.
                    s_Metaphone = p_Metaphone(s_IndexWord, 6)

                    ' The metaphone holds only capital letters and the digit 0, and Base64 text
                    ' has no quote or ampersand, so neither value needs escaping in the attribute.
                    s_SearchVal = "<Data Prefix=" & """" & s_Prefix & """" & " IndexWord=" & """" & System.Security.SecurityElement.Escape(s_IndexWord) & """" _
                        & " Metaphone=" & """" & s_Metaphone & """"
                    s_SearchVal &= " WordOwners=" & """" & s_WordOwners & """ />"
                    cmd = GetCmd(DW_SubProcessIdentifiers.DW_SPI_WordIndex_Insert, s_SearchVal)
                    s_Return = GetData(cmd, ConnectionDetails)
                ElseIf xmlReturn.ChildNodes(0).ChildNodes.Count > 0 Then
                    ' The stored blob is cut into 4-byte integers; an empty blob gives an empty
                    ' array, and trailing bytes short of four are dropped by the integer division.
                    Dim s_ExceptionsWordOwners As String = AppFrame.AF_Utils.GetXMLText(xmlReturn.ChildNodes(0).ChildNodes(0), "WordOwners", False)
                    byteWordOwners = Convert.FromBase64String(s_ExceptionsWordOwners)
                    ReDim wordOwners(((byteWordOwners.Length) \ 4) - 1)
                    For j = 0 To wordOwners.Length - 1
                        wordOwners(j) = AppFrame.AF_Utils.BytesToInteger(byteWordOwners, j * 4)
                    Next
                    ' BinarySearch needs the list in ascending order, which the insertion below
                    ' keeps; a miss returns the bitwise complement of the index where the owner
                    ' belongs.
                    iMatch = Array.BinarySearch(wordOwners, owner_ID)


                    Select Case s_Process

                        Case "Remove"
                            ' Shifts the later owners down one slot, then drops the last: removing
                            ' 8 from 3, 8, 12 copies 12 over 8 and trims to 3, 12. An owner not in
                            ' the list changes nothing.
                            If iMatch >= 0 Then
                                If iMatch < wordOwners.Length - 1 Then
                                    Array.Copy(wordOwners, iMatch + 1, wordOwners, iMatch, wordOwners.Length - (iMatch + 1))
                                End If
                                ReDim Preserve wordOwners(wordOwners.Length - 2)
                            End If

                        Case "Index"
                            ' Adding 10 to 3, 8, 12: the search gives -3 and Not makes it 2. The
                            ' array grows to four, 12 moves up to slot 3 and 10 fills slot 2,
                            ' giving 3, 8, 10, 12. An owner already present is left as is.
                            If iMatch < 0 Then
                                iMatch = Not iMatch
                                ReDim Preserve wordOwners(wordOwners.Length)
                                If iMatch < wordOwners.Length - 1 Then
                                    Array.Copy(wordOwners, iMatch, wordOwners, iMatch + 1, (wordOwners.Length) - iMatch - 1)
                                End If
                                wordOwners(iMatch) = owner_ID
                            End If

                    End Select
                    ' An emptied list deletes the whole row instead of storing zero owners.
                    If wordOwners.Length = 0 Then
                        s_SearchVal = "<Data Prefix=" & """" & s_Prefix & """" & " IndexWord=" & """" & System.Security.SecurityElement.Escape(s_IndexWord) & """" & " />"
                        cmd = GetCmd(DW_SubProcessIdentifiers.DW_SPI_WordIndex_Delete, s_SearchVal)
                        s_Return = GetData(cmd, ConnectionDetails)
                        xmlReturn.LoadXml(s_Return)

                    Else
                        ' Repacks each owner into four bytes at offset j*4, the layout
                        ' BytesToInteger read above, so three owners make twelve bytes.
                        ReDim byteWordOwners(((wordOwners.Length) * 4) - 1)
                        For j = 0 To wordOwners.Length - 1
                            AppFrame.AF_Utils.IntegerToBytes(arr_Integer, wordOwners(j))
                            For i = 0 To 3
                                byteWordOwners(j * 4 + i) = arr_Integer(i)
                            Next

                        Next
                        s_WordOwners = Convert.ToBase64String(byteWordOwners)
                        ' The metaphone is recomputed on every update, so an existing row's code
                        ' is rewritten in the six-character form.
                        s_Metaphone = p_Metaphone(s_IndexWord, 6)
                        s_SearchVal = "<Data Prefix=" & """" & s_Prefix & """" & " IndexWord=" & """" & System.Security.SecurityElement.Escape(s_IndexWord) & """" _
                            & " Metaphone=" & """" & s_Metaphone & """"
                        s_SearchVal &= " WordOwners=" & """" & s_WordOwners & """ />"
                        cmd = GetCmd(DW_SubProcessIdentifiers.DW_SPI_WordIndex_Update, s_SearchVal)
                        s_Return = GetData(cmd, ConnectionDetails)
                    End If
                    byteWordOwners = Nothing
                    wordOwners = Nothing
                End If
            Next
            ' Once all words are done, the exceptions row is brought in line. If a row already
            ' exists, empty lists delete it and otherwise both lists are overwritten; with no row,
            ' one is inserted only when a list is non-empty.
            If s_DidExceptions = "yes" Then
                If s_StopWords_Increment.Length = 0 And s_Exceptions_Increment.Length = 0 Then
                    s_SearchVal = "<Data Prefix=" & """" & s_Prefix & """" & " OwnerID=" & """" & owner_ID & """ />"
                    cmd = GetCmd(DW_SubProcessIdentifiers.DW_SPI_WordIndex_ExcDelete, s_SearchVal)
                    s_Return = GetData(cmd, ConnectionDetails)
                Else
                    s_SearchVal = "<Data Prefix=" & """" & s_Prefix & """" & " OwnerID=" & """" & owner_ID & """" _
                        & " WordsToStop=" & """" & System.Security.SecurityElement.Escape(s_Exceptions_Increment) & """" & " StopWordsToIndex=" & """" & System.Security.SecurityElement.Escape(s_StopWords_Increment) & """ />"
                    cmd = GetCmd(DW_SubProcessIdentifiers.DW_SPI_WordIndex_ExcUpdate, s_SearchVal)
                    s_Return = GetData(cmd, ConnectionDetails)
                End If
            Else
                If s_StopWords_Increment.Length > 0 Or s_Exceptions_Increment.Length > 0 Then
                    s_SearchVal = "<Data Prefix=" & """" & s_Prefix & """" & " OwnerID=" & """" & owner_ID & """" _
                        & " WordsToStop=" & """" & System.Security.SecurityElement.Escape(s_Exceptions_Increment) & """" & " StopWordsToIndex=" & """" & System.Security.SecurityElement.Escape(s_StopWords_Increment) & """ />"
                    cmd = GetCmd(DW_SubProcessIdentifiers.DW_SPI_WordIndex_ExcInsert, s_SearchVal)
                    s_Return = GetData(cmd, ConnectionDetails)
                End If
            End If
            If ConnectionDetails Is Nothing Then
                CommitTransaction("")
            End If

        Catch ex As Exception
            ' On failure the result is an empty string; with its own transaction the exception
            ' goes no further.
            s_Return = ""
            If ConnectionDetails Is Nothing Then
                RollbackTransaction()
            Else
                oError = ex
            End If
        End Try

        xmlRoot = Nothing
        xmlReturn = Nothing
        xmlKeyWord = Nothing
        p_ReIndex = s_Return
        ' oError is set only when ConnectionDetails was supplied, so only then does the error
        ' reach the caller.
        If Not oError Is Nothing Then
            Throw oError
        End If

    End Function


    ''' <summary>
    ''' Builds an uppercase phonetic key by walking the word left to right and mapping letters or
    ''' letter groups to sound codes, with 0 for TH. The loop stops once the key reaches
    ''' i_MetaLength, but X adds KS in one step, so a key can run one character past it. An empty
    ''' word yields an empty key.
    ''' </summary>
    Private Function p_Metaphone(ByVal s_Word As String, Optional ByVal i_MetaLength As Integer = 4) As String

        s_Word = s_Word.ToUpper
        Dim s_Return As String = ""
        Dim i_WordPos As Integer
        Dim i_CharsLeft As Integer

        Dim s_CharThis As String
        Dim s_CharNext As String
        Dim s_CharOver As String
        Dim s_Chars_Mid_2 As String

        If s_Word.Length >= 1 Then
            s_CharThis = s_Word.Substring(0, 1)
        Else
            s_CharThis = ""
        End If
        If s_Word.Length >= 2 Then
            s_CharNext = s_Word.Substring(1, 1)
        Else
            s_CharNext = ""
        End If
        i_WordPos = 0

        ' Initial AE, GN, KN, PN and WR drop their first letter, so KNIGHT is coded from NIGHT and
        ' gives NT. s_CharThis and s_CharNext still hold the original first two letters for the
        ' next two tests.
        If (s_Word.Length >= 2) And (((s_CharThis = "A") And (s_CharNext = "E")) Or ((s_CharThis = "G") And (s_CharNext = "N")) Or ((s_CharThis = "K") And (s_CharNext = "N")) Or ((s_CharThis = "P") And (s_CharNext = "N")) Or ((s_CharThis = "W") And (s_CharNext = "R"))) Then
            s_Word = s_Word.Remove(0, 1)
        End If

        If ((s_Word.Length >= 1)) And (s_CharThis = "X") Then
            ' Replace with start 1 and count 1 changes only the leading X, so a word beginning
            ' with X is coded as if it began with S.
            s_Word = Replace(s_Word, "X", "S", 1, 1)
        End If

        ' Initial WH loses its H, so WHITE is coded from WITE and gives WT.
        If (s_Word.Length >= 2) And ((s_CharThis = "W") And (s_CharNext = "H")) Then
            s_Word = s_Word.Remove(1, 1)
        End If

        While (s_Return.Length < i_MetaLength) And (i_WordPos < s_Word.Length)
            Dim s_CharMinus1 As String
            Dim s_CharMinus2 As String
            Dim s_CharMinus3 As String

            ' The surrounding letters are read afresh on each pass because the position can jump
            ' by one, two or three.
            If i_WordPos > 0 Then
                s_CharMinus1 = s_Word.Substring(i_WordPos - 1, 1)
            Else
                s_CharMinus1 = ""
            End If
            If i_WordPos > 1 Then
                s_CharMinus2 = s_Word.Substring(i_WordPos - 2, 1)
            Else
                s_CharMinus2 = ""
            End If
            If i_WordPos > 2 Then
                s_CharMinus3 = s_Word.Substring(i_WordPos - 3, 1)
            Else
                s_CharMinus3 = ""
            End If


            s_CharThis = s_Word.Substring(i_WordPos, 1)
            If (i_WordPos + 1) < s_Word.Length Then
                s_CharNext = s_Word.Substring(i_WordPos + 1, 1)
            Else
                s_CharNext = ""
            End If
            If (i_WordPos + 2) < s_Word.Length Then
                s_CharOver = s_Word.Substring(i_WordPos + 2, 1)
            Else
                s_CharOver = ""
            End If
            If (i_WordPos + 3) < s_Word.Length Then
                s_Chars_Mid_2 = s_Word.Substring(i_WordPos + 3, 1)
            Else
                s_Chars_Mid_2 = ""
            End If

            i_CharsLeft = s_Word.Length - i_WordPos  ' Length of the remainder of word, including current char

            ' A vowel is kept only as the first letter: APPLE gives A, skips the first of the
            ' doubled P, then adds P and L, making APL.
            If p_IsVowel(s_CharThis) Then
                If i_WordPos = 0 Then s_Return = s_Return & s_CharThis
                i_WordPos += 1
            ElseIf (Not (s_CharThis = "C")) And (s_CharThis = s_CharNext) Then
                i_WordPos += 1
            Else
                Select Case s_CharThis

                    Case "B"
                        ' B after M as the last letter is silent, so THUMB gives 0M.
                        If (Not (i_WordPos = 0)) And (s_CharMinus1 = "M") And (i_WordPos = s_Word.Length - 1) Then
                            i_WordPos += 1
                        Else
                            s_Return = s_Return & "B"
                            i_WordPos += 1
                        End If

                    Case "C"
                        If (i_CharsLeft >= 3) And (s_CharNext = "I") And (s_CharOver = "A") Then
                            s_Return = s_Return & "X"
                            i_WordPos += 3
                        ElseIf (i_CharsLeft >= 2) And (s_CharNext = "H") And ((i_WordPos = 0) Or ((i_WordPos > 0) And (Not (s_CharMinus1 = "S")))) Then
                            s_Return = s_Return & "X"
                            i_WordPos += 2
                        ElseIf (i_CharsLeft >= 2) And ((s_CharNext = "E") Or (s_CharNext = "I") Or (s_CharNext = "Y")) Then
                            If (i_WordPos = 0) Or ((i_WordPos > 0) And (Not (s_CharMinus1 = "S"))) Then s_Return = s_Return & "S"
                            i_WordPos += 2
                        Else
                            s_Return = s_Return & "K"
                            i_WordPos += 1
                        End If

                    Case "D"
                        ' DGE, DGI and DGY become J and consume all three letters; any other D is
                        ' T.
                        If (i_CharsLeft >= 3) And (s_CharNext = "G") And ((s_CharOver = "E") Or (s_CharOver = "I") Or (s_CharOver = "Y")) Then
                            s_Return = s_Return & "J"
                            i_WordPos += 3
                        Else
                            s_Return = s_Return & "T"
                            i_WordPos += 1
                        End If

                    Case "G"
                        ' A final GH is silent when B or D stands at position 0 or H stands three
                        ' back, and gives F otherwise, so TOUGH gives TF. GH before a vowel gives
                        ' K and consumes all three letters; before anything else GH is silent.
                        If (i_CharsLeft >= 2) And (s_CharNext = "H") Then
                            If i_CharsLeft = 2 Then
                                If ((i_WordPos = 3) And ((s_CharMinus3 = "B") Or (s_CharMinus3 = "D"))) Or ((i_WordPos > 3) And (s_CharMinus3 = "H")) Or ((i_WordPos > 4) And (s_CharMinus3 = "H")) Then
                                    i_WordPos += 2
                                Else
                                    s_Return = s_Return & "F"
                                    i_WordPos += 2
                                End If
                            Else
                                If p_IsVowel(s_CharOver) Then
                                    s_Return = s_Return & "K"
                                    i_WordPos += 3
                                Else
                                    i_WordPos += 2
                                End If
                            End If
                        ElseIf (i_CharsLeft >= 2) And ((s_CharNext = "E") Or (s_CharNext = "I") Or (s_CharNext = "Y")) And (Not (s_CharMinus1 = "G")) Then
                            s_Return = s_Return & "J"
                            i_WordPos += 2
                        ElseIf ((i_CharsLeft = 2) And (s_CharNext = "N")) Or ((i_CharsLeft = 4) And (s_CharNext = "N") And (s_CharOver = "E") And (s_Chars_Mid_2 = "D")) Then
                            i_WordPos += 1
                        Else
                            s_Return = s_Return & "K"
                            i_WordPos += 1
                        End If

                    Case "H"
                        ' H after a vowel is silent at the end or before a consonant. After C, G,
                        ' P, S or T it is silent, since those pairs were coded or skipped by their
                        ' first letter. Otherwise it is H.
                        If (i_WordPos > 0) And p_IsVowel(s_CharMinus1) Then
                            If (i_CharsLeft = 1) Or ((i_CharsLeft > 1) And (Not p_IsVowel(s_CharNext))) Then
                                i_WordPos += 1
                            Else
                                s_Return = s_Return & "H"
                                i_WordPos += 1
                            End If
                        ElseIf (i_WordPos > 0) And ((s_CharMinus1 = "C") Or (s_CharMinus1 = "G") Or (s_CharMinus1 = "P") Or (s_CharMinus1 = "S") Or (s_CharMinus1 = "T")) Then
                            i_WordPos += 1
                        Else
                            s_Return = s_Return & "H"
                            i_WordPos += 1
                        End If

                    Case "K"
                        ' K after C is silent, since that C was already coded as K.
                        If (i_WordPos > 0) And (s_CharMinus1 = "C") Then
                            i_WordPos += 1
                        Else
                            s_Return = s_Return & "K"
                            i_WordPos += 1
                        End If

                    Case "P"
                        ' PH becomes F and consumes both letters.
                        If (i_CharsLeft >= 2) And (s_CharNext = "H") Then
                            s_Return = s_Return & "F"
                            i_WordPos += 2
                        Else
                            s_Return = s_Return & "P"
                            i_WordPos += 1
                        End If

                    Case "Q"
                        s_Return = s_Return & "K"
                        i_WordPos += 1

                    Case "S"
                        ' SH, SIA and SIO become X, consuming two or three letters.
                        If (i_CharsLeft >= 2) And (s_CharNext = "H") Then
                            s_Return = s_Return & "X"
                            i_WordPos += 2
                        ElseIf (i_CharsLeft >= 3) And (s_CharNext = "I") And ((s_CharOver = "A") Or (s_CharOver = "O")) Then
                            s_Return = s_Return & "X"
                            i_WordPos += 3
                        Else
                            s_Return = s_Return & "S"
                            i_WordPos += 1
                        End If

                    Case "T"
                        ' TH becomes 0, and TIA and TIO become X. T before CH is silent so the CH
                        ' alone codes as X, and WATCH gives WX.
                        If (i_CharsLeft >= 2) And (s_CharNext = "H") Then
                            s_Return = s_Return & "0"
                            i_WordPos += 2
                        ElseIf (i_CharsLeft >= 3) And (s_CharNext = "I") And ((s_CharOver = "A") Or (s_CharOver = "O")) Then
                            s_Return = s_Return & "X"
                            i_WordPos += 3
                        ElseIf (i_CharsLeft >= 3) And (s_CharNext = "C") And (s_CharOver = "H") Then
                            i_WordPos += 1
                        Else
                            s_Return = s_Return & "T"
                            i_WordPos += 1
                        End If

                    Case "V"
                        s_Return = s_Return & "F"
                        i_WordPos += 1

                    Case "W"
                        ' W and Y are coded only before a vowel, and then consume that vowel too;
                        ' otherwise they are silent.
                        If (i_CharsLeft >= 2) And p_IsVowel(s_CharNext) Then
                            s_Return = s_Return & "W"
                            i_WordPos += 2
                        Else
                            i_WordPos += 1
                        End If

                    Case "X"
                        s_Return = s_Return & "KS"
                        i_WordPos += 1

                    Case "Y"
                        If (i_CharsLeft >= 2) And p_IsVowel(s_CharNext) Then
                            s_Return = s_Return & "Y"
                            i_WordPos += 2
                        Else
                            i_WordPos += 1
                        End If

                    Case "Z"
                        s_Return = s_Return & "S"
                        i_WordPos += 1

                    Case "F", "J", "L", "M", "N", "R"
                        s_Return = s_Return & s_CharThis
                        i_WordPos += 1

                    ' Every consonant from A to Z has a case above, so only other characters such
                    ' as digits, spaces or accented letters reach here, and they add nothing.
                    Case Else
                        i_WordPos += 1

                End Select
            End If

        End While

        p_Metaphone = s_Return

    End Function

    ''' <summary>
    ''' Nothing counts as no prefix. Otherwise the prefix comes back unchanged when every character
    ''' is a letter, digit, underscore or dot, and any other character throws ArgumentException
    ''' naming Vals, the XML the prefix came in. An empty string passes through as empty.
    ''' </summary>
    Private Function p_TablePrefix(ByVal s_Prefix As String) As String

        If s_Prefix Is Nothing Then Return ""
        For Each c As Char In s_Prefix
            If Not (Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "."c) Then
                Throw New ArgumentException("Invalid table prefix.", "Vals")
            End If
        Next
        Return s_Prefix

    End Function

    ''' <summary>
    ''' Uppercases first so case does not matter; Y is not a vowel here, and an empty string is not
    ''' a vowel.
    ''' </summary>
    Private Function p_IsVowel(ByVal s_Char As String) As Boolean

        s_Char = s_Char.ToUpper

        p_IsVowel = ((s_Char = "A") Or (s_Char = "E") Or (s_Char = "I") Or (s_Char = "O") Or (s_Char = "U"))

    End Function


End Class
