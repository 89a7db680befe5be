' Provides a licensed user control that shows text in a rich text box and lets the user mark each
' word as indexed or stopped for one owner record, colouring words to show their state. Setting
' DBParams opens the data layer and loads the global stop-word list. Setting OwnerID then loads
' that owner's exceptions and indexes the current text to snapshot which words were indexed.
' Toolbar buttons change the exception dictionaries for the word at the caret, and Save re-indexes
' the text and sends the data layer an XML list of words to index or stop, worked out against that
' snapshot. Word and Words hold one parsed word and the list of them.
Imports System.ComponentModel
Imports System.Xml
Imports AppFrame
Imports AppFrame.AF_DAL
Imports AppFrame.AF_Utils
Imports PeldeRex

<LicenseProvider(GetType(ConquestLicenseProvider))> _
Partial Public Class DataWords
    Inherits PeldeRex.VALTETIAControl

#Region "Variables"

    Private me_Licence As ConquestLicenseProvider.ConquestLicence
    ''' <summary>
    ''' Data layer; Nothing until DBParams gets a non-empty value, and p_LoadExceptions,
    ''' p_LoadStopWords and Save all call through it without a check.
    ''' </summary>
    Private me_DAL As DW_DAL = Nothing
    ''' <summary>
    ''' Minimum control size in pixels; the Resize handler never lets the control shrink below it.
    ''' </summary>
    Private mci_MinWidth As Integer = 154
    Private mci_MinHeight As Integer = 181
    ''' <summary>
    ''' Words parsed by the last p_IndexWords run, in text order, duplicates included.
    ''' </summary>
    Private me_AllWords As New Words
    ''' <summary>
    ''' Snapshot of the words indexed when OwnerID was last applied, kept in step by Save so the
    ''' next save only sends changes.
    ''' </summary>
    Private me_OriginalIndexedWords As New Specialized.StringDictionary '-> key = Upper, value = Original
    ''' <summary>
    ''' Global stop words this owner has chosen to index, shown blue and underlined.
    ''' </summary>
    Private me_StopWordsToIndex As New Specialized.StringDictionary
    ''' <summary>
    ''' Ordinary words this owner has chosen not to index, shown red.
    ''' </summary>
    Private me_WordsToStop As New Specialized.StringDictionary
    ''' <summary>
    ''' Global stop-word list for the table prefix, filled from the data layer when DBParams is set.
    ''' </summary>
    Private me_StopWords As New Specialized.StringDictionary
    ''' <summary>
    ''' Word-separator characters, built in the Load handler; p_GetWord needs this filled, so words
    ''' can only be parsed after Load.
    ''' </summary>
    Private ms_Punctuation As String
    Private ms_DBTablePrefix As String = ""
    ''' <summary>
    ''' -1 means no owner; only values of zero or more load exceptions.
    ''' </summary>
    Private mi_OwnerID As Integer = -1
    Private mb_HadExceptions As Boolean '-> Flags if words need to be read when Word set
    Private ms_Text As String = ""

#End Region

#Region "Constructor"

    Public Sub New()

        ' Casts the control to RegInfo to record an application number and check time before the
        ' licence check below.
        With CType(Me, RegInfo)
            .ApplicationNumber = CUInt(5)
            .CheckDate = Now()
        End With

        ' LicenseManager.Validate throws a LicenseException if the provider grants no licence, so
        ' construction fails without one.
        me_Licence = CType(LicenseManager.Validate(GetType(DataWords), Me), ConquestLicenseProvider.ConquestLicence)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Table prefix sent with every data-layer request; set it before DBParams, because that setter
    ''' loads stop words using the prefix.
    ''' </summary>
    Public Property DBTablePrefix() As String
        Get
            DBTablePrefix = ms_DBTablePrefix
        End Get
        Set(ByVal s_Prefix As String)
            ms_DBTablePrefix = s_Prefix
        End Set
    End Property

    ''' <summary>
    ''' Plain text of the editor; setting it neither colours nor indexes anything, so set it before
    ''' OwnerID if the snapshot should reflect it.
    ''' </summary>
    <Browsable(False)> _
    Public Property Words() As String
        Get
            Words = rtbDW.Text
        End Get
        Set(ByVal s_Words As String)
            rtbDW.Text = s_Words
        End Set
    End Property

    <Browsable(False)> _
    Public Property DBParams() As String
        Get
            If me_DAL Is Nothing Then
                DBParams = ""
            Else
                DBParams = me_DAL.DBParams
            End If
        End Get
        Set(ByVal s_DBParams As String)
            ' An existing data layer is detached before being replaced, so each assignment leaves
            ' at most one DW_DAL held.
            If Not me_DAL Is Nothing Then
                me_DAL.Detach()
                me_DAL = Nothing
            End If

            ' An empty string leaves no data layer, while stop words already loaded stay in
            ' me_StopWords.
            If s_DBParams.Length > 0 Then
                me_DAL = New DW_DAL(s_DBParams)
                p_LoadStopWords()
            End If
        End Set
    End Property

    <Browsable(False)> _
    Public Property OwnerID() As Integer
        Get
            OwnerID = mi_OwnerID
        End Get
        Set(ByVal i_OwnerID As Integer)
            ' Re-assigning the same ID does nothing, so it neither reloads exceptions nor resets
            ' the snapshot.
            If mi_OwnerID = i_OwnerID Then Exit Property
            mi_OwnerID = i_OwnerID

            ' Needs DBParams set first, since loading exceptions reads through me_DAL.
            If mi_OwnerID >= 0 Then
                'Load exceptions and index original text
                p_LoadExceptions(mi_OwnerID)
                p_IndexWords(True)
            End If
        End Set
    End Property

    <Browsable(True), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Overrides Property Text() As String
        Get
            Text = MyBase.Text
        End Get
        Set(ByVal s_Text As String)
            MyBase.Text = s_Text
            ' Mirrors the control text into the caption label.
            lblCaption.Text = s_Text
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Re-parses the text, then writes one XML document of words to index or stop relative to
    ''' me_OriginalIndexedWords, updating that snapshot as it goes. For example, take snapshot {CAT,
    ''' DOG}, text "cat the", and THE a stop word marked to index. THE is sent as index with the
    ''' stop-to-index exception, DOG as stop with no preference, and CAT not at all.
    ''' </summary>
    Public Sub Save(Optional ByRef ConnectionDetails As clsConnectionDetails = Nothing)
        Dim dict_ToWriteIndex As Specialized.StringDictionary = New Specialized.StringDictionary()
        Dim i_SWType As Integer
        Dim s_HadExceptions As String
        Dim s_Value As String
        Dim s_XML As String

        'Create dictionary of tag to remove = OrigindexText - CurrentIndexedText(to_index)
        'Index current text
        p_IndexWords(False)
        ' Starts as every snapshot word; whatever is left after the loop is a word no longer
        ' present in the text.
        For Each s_Value In me_OriginalIndexedWords.Values
            dict_ToWriteIndex.Add(s_Value.ToUpper, s_Value)
        Next

        ' Sent as yes or no; this is the value from the last load or save, not one reflecting this
        ' save's changes.
        If mb_HadExceptions = True Then
            s_HadExceptions = "yes"
        Else
            s_HadExceptions = "no"
        End If

        'Build xml containing tags to remove and stopwords to index 
        s_XML = "<Data Prefix=""" & ms_DBTablePrefix & """ OwnerID=""" & CStr(mi_OwnerID) & _
                        """ HadExceptions=""" & s_HadExceptions & """ >"
        ' Only words whose state differs from the snapshot produce an element; a repeated word is
        ' sent once because its first occurrence already updates the snapshot.
        For Each w_Word As Word In me_AllWords
            s_Value = CType(me_OriginalIndexedWords(w_Word.Text.ToUpper), String)
            If w_Word.IndexThis Then
                ' A word still indexed is no word to remove.
                dict_ToWriteIndex.Remove(w_Word.Text.ToUpper)
                ' Newly indexed word: a stop word is sent with the word-to-index exception, any
                ' other word with no preference.
                If s_Value Is Nothing Then
                    If w_Word.IsStopWord Then
                        i_SWType = DW_DAL.SWEXC_WORDTOINDEX
                    Else
                        i_SWType = DW_DAL.SWEXC_NOPREFERENCE
                    End If

                    ' Word text can't contain <, >, & or quotes, since those are separators, so it
                    ' goes into the attribute as is.
                    s_XML &= "<Word Text=""" & w_Word.Text.ToUpper & """ Process=""" & DW_DAL.PROCESS_INDEX & _
                              """ Exceptions=""" & CStr(i_SWType) & """/>"
                    me_OriginalIndexedWords.Add(w_Word.Text.ToUpper, w_Word.Text)
                End If
            Else
                ' Newly stopped word: an ordinary word gets the word-to-stop exception, a stop
                ' word no preference.
                If Not s_Value Is Nothing Then
                    If Not w_Word.IsStopWord Then
                        i_SWType = DW_DAL.SWEXC_WORDTOSTOP
                    Else
                        i_SWType = DW_DAL.SWEXC_NOPREFERENCE
                    End If

                    s_XML &= "<Word Text=""" & w_Word.Text.ToUpper & """ Process=""" & DW_DAL.PROCESS_STOP & _
                              """ Exceptions=""" & CStr(i_SWType) & """/>"
                    me_OriginalIndexedWords.Remove(w_Word.Text.ToUpper)
                    dict_ToWriteIndex.Remove(w_Word.Text.ToUpper)
                End If
            End If
        Next

        ' Words indexed before but gone from the text are stopped with no exception.
        For Each s_Value In dict_ToWriteIndex.Values
            s_XML &= "<Word Text=""" & s_Value.ToUpper & """ Process=""" & DW_DAL.PROCESS_STOP & _
                                         """ Exceptions=""" & CStr(DW_DAL.SWEXC_NOPREFERENCE) & """/>"
            me_OriginalIndexedWords.Remove(s_Value.ToUpper)
        Next

        s_XML &= "</Data>"

        Try
            Call me_DAL.DataWrite(DW_DAL.DW_ProcessIdentifiers.DW_PI_ReIndex, s_XML, "", ConnectionDetails)
        Catch e As Exception
            Throw e
        End Try

        ' Recomputed only after the write returns, so the next save reports whether this owner now
        ' has exceptions.
        mb_HadExceptions = (me_StopWordsToIndex.Count > 0 Or me_WordsToStop.Count > 0)

        dict_ToWriteIndex.Clear()
        dict_ToWriteIndex = Nothing
    End Sub

#End Region

#Region "EventHandlers"

    ''' <summary>
    ''' Clamps to the minimum size and lays out children: editor 4 px narrower and 31 px shorter
    ''' than the panel, caption 84 px narrower. E.g. a 100x300 size becomes 154x300 with a 150x269
    ''' editor.
    ''' </summary>
    Private Sub DataWords_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim i_Height As Integer
        Dim i_Width As Integer

        i_Width = Math.Max(mci_MinWidth, Me.Size.Width)
        i_Height = Math.Max(mci_MinHeight, Me.Size.Height)
        pnlDW.Size = New Size(i_Width, i_Height)
        rtbDW.Size = New Size(i_Width - 4, i_Height - 31)
        lblCaption.Size = New Size(i_Width - 80 - 4, lblCaption.Size.Height)
        ' Writing the clamped size back may raise Resize again, but that pass finds the size
        ' already at or above the minimum and sets the same values.
        Me.Size = New Size(i_Width, i_Height)
    End Sub

    Private Sub DataWords_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer

        'Build list of punctuation
        ms_Punctuation = " !@#$%^&*()_=+\|`~,./<>?;':""[]{}1234567890"
        ' Adds control characters 0-31, so tabs and line breaks also end a word, as do the digits
        ' and symbols above.
        For i = 0 To 31
            ms_Punctuation &= Chr(i)
        Next

    End Sub

    Private Sub tbrDW_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbrDW.ButtonClick
        Dim s_ToolTipText As String = e.Button.ToolTipText

        ' Buttons are told apart by tooltip text, so renaming a tooltip silently disables its
        ' action.
        Select Case s_ToolTipText
            Case "Index Word"
                Call p_TurnIndexOn()
            Case "Stop Word"
                Call p_TurnIndexOff()
            Case "Index Words"
                Call p_IndexWords(False)
        End Select
    End Sub

#End Region

#Region "PrivateMeths"

    ''' <summary>
    ''' Scans left one character at a time for a separator, then searches right for the next,
    ''' returning inclusive word bounds through the ByRef arguments. E.g. text "ab cd" and start 4
    ''' give start 3, end 4 and "cd". In "ab, cd" with start 3, both that character and the one
    ''' before are separators, so end becomes 2 and the result is empty.
    ''' </summary>
    Private Function p_GetWord(ByRef rtbToCheck As System.Windows.Forms.RichTextBox, _
                                ByRef i_StartPos As Integer, ByRef i_EndPos As Integer, _
                                Optional ByVal b_SelectWord As Boolean = False) As String
        Dim i_FoundPos As Integer
        Dim i_Pos As Integer

        'Find next punctuation char before current position
        i_Pos = i_StartPos - 1
        i_FoundPos = -1
        While i_Pos >= 0 And i_FoundPos = -1
            ' Find over a one-character range tests only position i_Pos, returning it or -1.
            i_FoundPos = rtbToCheck.Find(ms_Punctuation.ToCharArray, i_Pos, i_Pos + 1)
            i_Pos -= 1
        End While

        If i_FoundPos = -1 Then
            '-> Reached start of string
            i_StartPos = 0
        Else
            i_StartPos = i_FoundPos + 1
        End If

        'Find next punctuation char after end of word
        i_FoundPos = rtbToCheck.Find(ms_Punctuation.ToCharArray, i_FoundPos + 1)
        If i_FoundPos = -1 Then
            '-> Reached end of string of no punc characters found
            i_EndPos = rtbToCheck.Text.Length - 1
        Else
            '-> punc char found, reduce by 1 
            i_EndPos = i_FoundPos - 1
        End If

        If b_SelectWord Then
            rtbToCheck.SelectionStart = i_StartPos
            rtbToCheck.SelectionLength = i_EndPos - i_StartPos + 1
            p_GetWord = rtbToCheck.SelectedText
        Else
            p_GetWord = rtbToCheck.Text.Substring(i_StartPos, i_EndPos - i_StartPos + 1)
        End If
    End Function

    ''' <summary>
    ''' Builds a Word for each word in the text, styles it through p_SetWordAttributes, and restores
    ''' the user's selection afterwards; with b_OriginalText it also rebuilds the snapshot of
    ''' indexed words.
    ''' </summary>
    Private Sub p_IndexWords(Optional ByVal b_OriginalText As Boolean = False)
        Dim i_End As Integer
        Dim i_Selend As Integer
        Dim i_SelPos As Integer
        Dim i_Start As Integer
        Dim i_Pos As Integer
        Dim t_Word As Word
        Dim s_Word As String

        'Index all words and set fonts
        If b_OriginalText Then
            me_OriginalIndexedWords.Clear()
        End If

        me_AllWords.Clear()
        i_End = rtbDW.Text.Length
        ' Empty text leaves both lists cleared and skips restoring the selection.
        If i_End = 0 Then Exit Sub

        '-> Save Position of selected text before starting
        i_Pos = 0
        i_Start = 0
        i_SelPos = rtbDW.SelectionStart
        i_Selend = rtbDW.SelectionLength

        While i_Pos < i_End
            ' Here i_Pos comes back as the word's start and i_Start as its end.
            s_Word = p_GetWord(rtbDW, i_Pos, i_Start)

            ' Empty results come from runs of separators and are skipped.
            If s_Word.Length > 0 Then

                t_Word = New Word()
                t_Word.Text = s_Word
                Call p_SetWordAttributes(t_Word, i_Pos, i_Start)
                me_AllWords.Add(t_Word)
                If b_OriginalText And t_Word.IndexThis Then me_OriginalIndexedWords(t_Word.Text.ToUpper) = t_Word.Text
            End If

            ' Jumps past the separator that ended the word: after "ab" in "ab cd" (end 1) the next
            ' scan starts at 3. Inside a run of separators each pass yields an empty word and
            ' moves one character on.
            i_Pos = i_Start + 2
        End While

        ' Styling moved the selection to each word, so it is put back here.
        rtbDW.SelectionStart = i_SelPos
        rtbDW.SelectionLength = i_Selend
    End Sub

    ''' <summary>
    ''' StringDictionary returns Nothing for a missing key, so this and the two checks below are
    ''' case-insensitive membership tests.
    ''' </summary>
    Private Function p_IsIndexedStopWord(ByVal s_CheckWord As String) As Boolean
        p_IsIndexedStopWord = Not me_StopWordsToIndex(s_CheckWord.ToUpper) Is Nothing
    End Function

    Private Function p_IsStopWord(ByVal s_CheckWord As String) As Boolean
        p_IsStopWord = Not me_StopWords(s_CheckWord.ToUpper) Is Nothing
    End Function

    Private Function p_IsWordToStop(ByVal s_CheckWord As String) As Boolean
        p_IsWordToStop = Not me_WordsToStop(s_CheckWord.ToUpper) Is Nothing
    End Function

    ''' <summary>
    ''' Replaces both exception dictionaries with the owner's lists, read from the data layer as
    ''' '|'-separated text. Entries are trimmed and blanks dropped. A word listed twice in one list
    ''' makes StringDictionary.Add throw.
    ''' </summary>
    Private Sub p_LoadExceptions(ByVal i_OwnerID As Object)
        Dim i As Integer
        Dim s_Aws As String
        Dim doc_XML As XmlDocument
        Dim s_Read As String
        Dim s_Select As String
        Dim s_WordsToIndex() As String
        Dim s_WordsToStop() As String

        me_WordsToStop.Clear()
        me_StopWordsToIndex.Clear()

        s_Select = "<Data Prefix=""" & ms_DBTablePrefix & """ OwnerID=""" & i_OwnerID & """ />"
        s_Aws = me_DAL.DataRead(DW_DAL.DW_ProcessIdentifiers.DW_PI_Exceptions_List, s_Select)

        doc_XML = New XmlDocument()
        Call doc_XML.LoadXml(s_Aws)
        ' Both lists are read from the first child of the response's first node.
        s_Read = GetXMLText(doc_XML.ChildNodes(0).ChildNodes(0), "WordsToStop", False, "", "")
        s_WordsToStop = s_Read.Split("|"c)
        s_Read = GetXMLText(doc_XML.ChildNodes(0).ChildNodes(0), "StopWordsToIndex", False, "", "")
        s_WordsToIndex = s_Read.Split("|"c)
        For i = 0 To s_WordsToStop.Length - 1
            s_WordsToStop(i) = s_WordsToStop(i).Trim
            If s_WordsToStop(i).Length > 0 Then Call me_WordsToStop.Add(s_WordsToStop(i).ToUpper, s_WordsToStop(i))
        Next

        For i = 0 To s_WordsToIndex.Length - 1
            s_WordsToIndex(i) = s_WordsToIndex(i).Trim
            If s_WordsToIndex(i).Length > 0 Then Call me_StopWordsToIndex.Add(s_WordsToIndex(i).ToUpper, s_WordsToIndex(i))
        Next

        mb_HadExceptions = (me_StopWordsToIndex.Count > 0 Or me_WordsToStop.Count > 0)
    End Sub

    ''' <summary>
    ''' Each child of the response's first node is one stop word; a word appearing twice makes Add
    ''' throw.
    ''' </summary>
    Private Sub p_LoadStopWords()
        Dim node_Word As XmlNode
        Dim doc_XML As XmlDocument
        Dim s_Aws As String
        Dim s_Select As String

        '<Data Prefix="prefix" />
        s_Select = "<Data Prefix=""" & ms_DBTablePrefix & """ />"
        s_Aws = me_DAL.DataRead(DW_DAL.DW_ProcessIdentifiers.DW_PI_StopWords_List, s_Select)
        me_StopWords.Clear()

        doc_XML = New XmlDocument()
        Call doc_XML.LoadXml(s_Aws)
        For Each node_Word In doc_XML.ChildNodes(0).ChildNodes
            me_StopWords.Add(node_Word.InnerText.ToUpper, node_Word.InnerText)
        Next

        doc_XML = Nothing
    End Sub

    ''' <summary>
    ''' Classifies one word from the lookup dictionaries and paints its range. Stop words are black
    ''' and regular, or blue and underlined if the owner indexes them. Other words are red if the
    ''' owner stops them, otherwise blue. Only stop words get an explicit font style, and the range
    ''' is left selected.
    ''' </summary>
    Private Sub p_SetWordAttributes(ByVal e_Word As Word, ByVal i_Start As Integer, ByVal i_End As Integer)
        rtbDW.SelectionStart = i_Start
        rtbDW.SelectionLength = i_End - i_Start + 1

        With e_Word
            If p_IsStopWord(.Text) Then
                '-> Word is a stop word, byt may have been marked as indexed
                .IsStopWord = True
                If p_IsIndexedStopWord(.Text) Then
                    rtbDW.SelectionColor = Color.Blue
                    rtbDW.SelectionFont = New Font(rtbDW.SelectionFont, FontStyle.Underline)
                    .IndexThis = True
                Else
                    rtbDW.SelectionColor = Color.Black
                    rtbDW.SelectionFont = New Font(rtbDW.SelectionFont, FontStyle.Regular)
                    .IndexThis = False
                End If
            Else
                If p_IsWordToStop(.Text) Then
                    rtbDW.SelectionColor = Color.Red
                    .IndexThis = False
                    .IsStopWord = False
                Else
                    '-> normal word
                    rtbDW.SelectionColor = Color.Blue
                    .IndexThis = True
                    .IsStopWord = False
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Stops the word at the caret: a stop word loses its index exception and turns black, any
    ''' other word gains a stop exception and turns red. Only dictionaries and colours change;
    ''' me_AllWords catches up on the next indexing.
    ''' </summary>
    Private Sub p_TurnIndexOff()
        Dim i_End As Integer
        Dim i_Start As Integer
        Dim s_Word As String

        '-> Search BACKWARD for punctuation char
        i_Start = rtbDW.SelectionStart
        s_Word = p_GetWord(rtbDW, i_Start, i_End)

        rtbDW.SelectionStart = i_Start
        rtbDW.SelectionLength = i_End - i_Start + 1
        If p_IsStopWord(s_Word) Then
            '-> Stopword paint black
            If p_IsIndexedStopWord(s_Word) Then me_StopWordsToIndex.Remove(s_Word.ToUpper)
            rtbDW.SelectionColor = Color.Black
            rtbDW.SelectionFont = New Font(rtbDW.SelectionFont, FontStyle.Regular)
        Else
            '-> Normal word paint red
            If Not p_IsWordToStop(s_Word) Then me_WordsToStop.Add(s_Word.ToUpper, s_Word)
            rtbDW.SelectionColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' A stop word gains an index exception and is underlined, while any other word loses its stop
    ''' exception; both turn blue. The word is upper-cased first, so the stored value is upper case.
    ''' </summary>
    Private Sub p_TurnIndexOn()
        Dim i_End As Integer
        Dim i_Start As Integer
        Dim s_Word As String

        '-> Search BACKWARD for punctuation char
        i_Start = rtbDW.SelectionStart
        s_Word = p_GetWord(rtbDW, i_Start, i_End).ToUpper

        'Set fonts etc
        rtbDW.SelectionStart = i_Start
        rtbDW.SelectionLength = i_End - i_Start + 1
        rtbDW.SelectionColor = Color.Blue
        If p_IsStopWord(s_Word) Then
            If Not p_IsIndexedStopWord(s_Word) Then Call me_StopWordsToIndex.Add(s_Word.ToUpper, s_Word)
            rtbDW.SelectionFont = New Font(rtbDW.SelectionFont, FontStyle.Underline)
        Else
            ' Remove with the upper-cased word still matches, since StringDictionary keys are
            ' case-insensitive.
            If p_IsWordToStop(s_Word) Then me_WordsToStop.Remove(s_Word)
        End If
    End Sub

#End Region

End Class

''' <summary>
''' Holds one parsed word with the flags p_SetWordAttributes sets: whether it is a stop word and
''' whether it is indexed.
''' </summary>
Friend Class Word
    Private mb_IndexThis As Boolean
    Private mb_IsStopWord As Boolean
    Private mi_Frequency As Integer
    Private ms_Text As String
#Region "Properties"

    Public Property IndexThis() As Boolean
        Get
            IndexThis = mb_IndexThis
        End Get
        Set(ByVal b_IndexThis As Boolean)
            mb_IndexThis = b_IndexThis
        End Set
    End Property

    Public Property IsStopWord() As Boolean
        Get
            IsStopWord = mb_IsStopWord
        End Get
        Set(ByVal b_IsStopWord As Boolean)
            mb_IsStopWord = b_IsStopWord
        End Set
    End Property

    Public Property Frequency() As Integer
        Get
            Frequency = mi_Frequency
        End Get
        Set(ByVal i_Frequency As Integer)
            mi_Frequency = i_Frequency
        End Set
    End Property

    Public Property Text() As String
        Get
            Text = ms_Text
        End Get
        Set(ByVal s_Text As String)
            ms_Text = s_Text
        End Set
    End Property

#End Region

End Class

''' <summary>
''' Typed list of Word objects behind me_AllWords, iterated by Save in text order.
''' </summary>
Friend Class Words
    Inherits CollectionBase

#Region "Properties"

    Default Public Property Item(ByVal Index As Integer) As Word
        Get
            Return CType(InnerList(Index), Word)
        End Get
        Set(ByVal Value As Word)
            InnerList(Index) = Value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Appends straight to InnerList, so CollectionBase's insert hooks don't run.
    ''' </summary>
    Public Function Add(ByRef e_Word As Word) As Object
        InnerList.Add(e_Word)
    End Function

#End Region

End Class
