' The keyword index job: DataWords on a new catalogue, through DW_DAL, AF_DAL and the Jet stand-in.
Public Class DataWordsTests
   Implements IDisposable

   ''' <summary>
   ''' Forms created by NewWords, disposed in Dispose.
   ''' </summary>
   Private mo_Forms As New List(Of Form)

   ' A DataWords on a shown form (its Load sets the word separators), bound to the catalogue.
   Private Function NewWords(ByVal s_File As String, ByVal s_Text As String, ByVal i_Owner As Integer) As DataWords.DataWords
      Licences.Grant(GetType(DataWords.DataWords))
      Dim l_Form As New Form
      Dim l_Words As New DataWords.DataWords
      l_Form.Controls.Add(l_Words)
      l_Form.Show()
      mo_Forms.Add(l_Form)
      l_Words.DBTablePrefix = "PC_"
      l_Words.DBParams = Catalogue.DBParams(s_File)
      ' The Words and OwnerID given here are the record's starting state. Later Save calls compare
      ' the new words against them.
      l_Words.Words = s_Text
      l_Words.OwnerID = i_Owner
      Return l_Words
   End Function

   ' Each indexed word with its owners, as "WORD:1,2".
   Private Function Index(ByVal s_File As String) As String
      Dim l_Rows As New List(Of String)
      For Each l_Row As System.Data.DataRow In Catalogue.Table(s_File, "SELECT IndexWord, WordOwners FROM PC_DWKeywords ORDER BY IndexWord").Rows
         ' WordOwners packs each owner as a 4-byte integer, so an 8-byte value gives two owners,
         ' read at offsets 0 and 4.
         Dim l_Bytes = CType(l_Row("WordOwners"), Byte())
         Dim l_Owners As New List(Of String)
         For j = 0 To l_Bytes.Length \ 4 - 1
            l_Owners.Add(CStr(AppFrame.AF_Utils.BytesToInteger(l_Bytes, j * 4)))
         Next
         l_Rows.Add(l_Row("IndexWord") & ":" & String.Join(",", l_Owners))
      Next
      Return String.Join(" ", l_Rows)
   End Function

   <Fact>
   Public Sub SaveIndexesEachWordOnceWithItsOwnersAndRemovesOnlyThatOwner()
      Dim s_File = Catalogue.NewFile()
      Try
         ' The stop word THE keeps "The" out of the index.
         Catalogue.Run(s_File, "INSERT INTO PC_DWStopWords(StopWord) VALUES('THE')")
         Dim l_First = NewWords(s_File, "", 1)
         ' The words are upper-cased, and "alpha" is indexed once although it appears twice.
         l_First.Words = "The alpha beta alpha"
         l_First.Save()
         Dim l_Second = NewWords(s_File, "", 2)
         l_Second.Words = "beta"
         l_Second.Save()
         Assert.Equal("ALPHA:1 BETA:1,2", Index(s_File))

         ' Dropping "beta" from owner 1 removes only that owner from BETA, leaving 2.
         l_First.Words = "The alpha"
         l_First.Save()
         Assert.Equal("ALPHA:1 BETA:2", Index(s_File))
      Finally
         IO.File.Delete(s_File)
      End Try
   End Sub

   <Fact>
   Public Sub ARecordsWordsThatAreNotIndexedAreNotIndexedWhenRemoved()
      Dim s_File = Catalogue.NewFile()
      Try
         ' "gamma gamma" was never saved, so removing it must not create or leave any index rows.
         Dim l_Words = NewWords(s_File, "gamma gamma", 3)
         l_Words.Words = ""
         l_Words.Save()
         Assert.Equal("", Index(s_File))
      Finally
         IO.File.Delete(s_File)
      End Try
   End Sub

   <Fact>
   Public Sub SettingDBParamsAgainKeepsTheStopWords()
      Dim s_File = Catalogue.NewFile()
      Try
         Catalogue.Run(s_File, "INSERT INTO PC_DWStopWords(StopWord) VALUES('AND')")
         Dim l_Words = NewWords(s_File, "", 4)
         ' Assigning DBParams a second time must still leave AND recognised as a stop word.
         l_Words.DBParams = Catalogue.DBParams(s_File)
         l_Words.Words = "delta and"
         l_Words.Save()
         Assert.Equal("DELTA:4", Index(s_File))
      Finally
         IO.File.Delete(s_File)
      End Try
   End Sub

   <Fact>
   Public Sub AReindexKeepsWordsWithAnAmpersand()
      Dim s_File = Catalogue.NewFile()
      Try
         ' The reindex (process 2) as a serialized document, its words escaped in it.
         Dim l_DAL As New DataWords.DW_DAL(Catalogue.DBParams(s_File))
         ' Process 2 receives the words XML-escaped (&amp;). They are stored unescaped: R&D
         ' indexed for owner 6, and AT&T, marked Remove with one exception, written to the
         ' exceptions table.
         l_DAL.DataWrite(2, "<Data Prefix=""PC_"" OwnerID=""6"" HadExceptions=""no"">" &
                            "<Word Text=""R&amp;D"" Process=""Index"" Exceptions=""0""/>" &
                            "<Word Text=""AT&amp;T"" Process=""Remove"" Exceptions=""1""/></Data>", "")
         Assert.Equal("R&D:6", Index(s_File))
         Assert.Equal("AT&T", Catalogue.Table(s_File, "SELECT WordsToStop FROM PC_DWKeywordsExceptions WHERE OwnerID = 6").Rows(0)(0))
      Finally
         IO.File.Delete(s_File)
      End Try
   End Sub

   ''' <summary>
   ''' Disposes every form that NewWords showed. Each test deletes its own file.
   ''' </summary>
   Public Sub Dispose() Implements IDisposable.Dispose
      For Each l_Form In mo_Forms
         l_Form.Dispose()
      Next
   End Sub

End Class
