' Stand-in for the Jet OLE DB provider (System.Data.OleDb), which Mono does not implement: the Jet
' SQL that the project sends, put in the form SQLite reads. String literals are set aside first,
' so nothing inside them is changed.
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Friend Module JetSql

    Private Const mcs_Mark As Char = ChrW(1)

    ''' <summary>
    ''' Jet's IsNumeric and CDbl for the connection (IIF is SQLite's own).
    ''' </summary>
    Friend Sub AddFunctions(ByVal o_Connection As SqliteConnection)
        o_Connection.CreateFunction(Of Object, Boolean)("IsNumeric", Function(v As Object) Not v Is Nothing AndAlso IsNumeric(v), True)
        o_Connection.CreateFunction(Of Object, Double)("CDbl", Function(v As Object) CDbl(v), True)
    End Sub

    Friend Function Translate(ByVal s_Jet As String) As String
        Dim o_Literals As New List(Of String)
        Dim s As String = p_SetLiteralsAside(s_Jet, o_Literals)

        ' #date# literals, read as Jet reads them (month first); one that is no date is left for
        ' SQLite to refuse.
        s = Regex.Replace(s, "#([^#]+)#", Function(m As Match)
                                              Dim d As Date
                                              If Not Date.TryParse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return m.Value
                                              Return p_Literal(o_Literals, d.ToString("yyyy-MM-dd HH:mm:ss"))
                                          End Function)
        ' Positional parameters, named as OleDbCommand binds them.
        Dim i_Param As Integer = 0
        s = Regex.Replace(s, "\?", Function(m As Match)
                                       i_Param += 1
                                       Return "@p" & i_Param
                                   End Function)
        s = s.Replace("&", "||")
        s = Regex.Replace(s, "\bMid\$?\s*\(", "substr(", RegexOptions.IgnoreCase)
        s = p_IsNull(s)

        ' DELETE T.* FROM T, U WHERE ... / DELETE * FROM T / UPDATE T, U SET ... WHERE ...
        s = Regex.Replace(s, "^\s*DELETE\s+\*\s+FROM\b", "DELETE FROM", RegexOptions.IgnoreCase)
        s = Regex.Replace(s, "^\s*DELETE\s+(\w+)\.\*\s+FROM\s+(.*?)\s+WHERE\s+(.*)$", _
            "DELETE FROM $1 WHERE rowid IN (SELECT $1.rowid FROM $2 WHERE $3)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Dim o_Update As Match = Regex.Match(s, "^\s*UPDATE\s+(\w+)\s*,\s*(.*?)\s+SET\s+(.*?)\s+WHERE\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If o_Update.Success Then
            Dim s_Table As String = o_Update.Groups(1).Value
            s = "UPDATE " & s_Table & " SET " & Regex.Replace(o_Update.Groups(3).Value, "\b" & s_Table & "\.", "", RegexOptions.IgnoreCase) & _
                " WHERE rowid IN (SELECT " & s_Table & ".rowid FROM " & s_Table & ", " & o_Update.Groups(2).Value & " WHERE " & o_Update.Groups(4).Value & ")"
        End If

        s = p_DDL(s, o_Literals)
        Return p_PutLiteralsBack(s, o_Literals)
    End Function

    ''' <summary>
    ''' Jet names an index within its table, SQLite within the file: an index whose name an index of
    ''' another table holds is made as Table_Name, and a constraint is dropped under the name that its
    ''' own table holds it by (none there: the DROP fails, as Jet's does).
    ''' </summary>
    Friend Function IndexNames(ByVal o_Cmd As SqliteCommand) As String
        Dim o As RegexOptions = RegexOptions.IgnoreCase
        Dim m As Match = Regex.Match(o_Cmd.CommandText, "^(\s*CREATE\s+(UNIQUE\s+)?INDEX\s+)(\w+)(\s+ON\s+(\w+).*)$", o Or RegexOptions.Singleline)
        If m.Success Then
            Dim s_Table As String = p_IndexTable(o_Cmd, m.Groups(3).Value)
            If s_Table Is Nothing OrElse String.Compare(s_Table, m.Groups(5).Value, True) = 0 Then Return o_Cmd.CommandText
            Return m.Groups(1).Value & m.Groups(5).Value & "_" & m.Groups(3).Value & m.Groups(4).Value
        End If
        m = Regex.Match(o_Cmd.CommandText, "^DROP INDEX (\w+) ON (\w+)\s*$")
        If Not m.Success Then Return o_Cmd.CommandText
        Dim s_Name As String = m.Groups(2).Value & "_" & m.Groups(1).Value
        If p_IndexTable(o_Cmd, s_Name) Is Nothing And String.Compare(p_IndexTable(o_Cmd, m.Groups(1).Value), m.Groups(2).Value, True) = 0 Then s_Name = m.Groups(1).Value
        Return "DROP INDEX " & s_Name
    End Function

    ''' <summary>
    ''' The parameters (@p1, ...) that an INSERT or UPDATE binds to a DATETIME column: Jet stores
    ''' date text sent for such a column as a date, which sorts as one.
    ''' </summary>
    Friend Function DateParams(ByVal o_Cmd As SqliteCommand) As List(Of String)
        Dim o_Pairs As New List(Of String())
        Dim o As RegexOptions = RegexOptions.IgnoreCase
        Dim m As Match = Regex.Match(o_Cmd.CommandText, "^\s*INSERT\s+INTO\s+(\w+)\s*\(([^)]*)\)\s*VALUES\s*\(([^)]*)\)", o)
        If m.Success Then
            Dim s_Cols() As String = m.Groups(2).Value.Split(","c), s_Values() As String = m.Groups(3).Value.Split(","c)
            For i As Integer = 0 To Math.Min(s_Cols.Length, s_Values.Length) - 1
                o_Pairs.Add(New String() {s_Cols(i).Trim, s_Values(i).Trim})
            Next
        Else
            m = Regex.Match(o_Cmd.CommandText, "^\s*UPDATE\s+(\w+)\s+SET\s", o)
            For Each m_Set As Match In Regex.Matches(o_Cmd.CommandText, "(\w+)\s*=\s*(@p\d+)")
                o_Pairs.Add(New String() {m_Set.Groups(1).Value, m_Set.Groups(2).Value})
            Next
        End If
        Dim o_Names As New List(Of String)
        If Not m.Success Then Return o_Names
        Dim o_DateCols As New List(Of String)
        Using o_Info As SqliteCommand = o_Cmd.Connection.CreateCommand()
            o_Info.Transaction = o_Cmd.Transaction
            o_Info.CommandText = "PRAGMA table_info(" & m.Groups(1).Value & ")"
            Using o_Reader As SqliteDataReader = o_Info.ExecuteReader()
                While o_Reader.Read()
                    If o_Reader.GetString(2).ToUpper().Contains("DATE") Then o_DateCols.Add(o_Reader.GetString(1).ToUpper())
                End While
            End Using
        End Using
        For Each s_Pair() As String In o_Pairs
            If s_Pair(1).StartsWith("@p") AndAlso o_DateCols.Contains(s_Pair(0).ToUpper()) Then o_Names.Add(s_Pair(1))
        Next
        Return o_Names
    End Function

    Private Function p_IndexTable(ByVal o_Cmd As SqliteCommand, ByVal s_Index As String) As String
        Using o_Find As SqliteCommand = o_Cmd.Connection.CreateCommand()
            o_Find.Transaction = o_Cmd.Transaction
            o_Find.CommandText = "SELECT tbl_name FROM sqlite_master WHERE type = 'index' AND name = @name COLLATE NOCASE"
            o_Find.Parameters.AddWithValue("@name", s_Index)
            Return TryCast(o_Find.ExecuteScalar(), String)
        End Using
    End Function

    ''' <summary>
    ''' Replaces each '...' and "..." literal by a mark holding its number; the list keeps each as
    ''' a SQLite literal ('...').
    ''' </summary>
    Private Function p_SetLiteralsAside(ByVal s_Jet As String, ByVal o_Literals As List(Of String)) As String
        Dim sb As New Text.StringBuilder
        Dim i As Integer = 0
        While i < s_Jet.Length
            Dim c As Char = s_Jet(i)
            If c = "'"c Or c = """"c Then
                Dim sv As New Text.StringBuilder
                i += 1
                While i < s_Jet.Length
                    If s_Jet(i) = c Then
                        If i + 1 < s_Jet.Length AndAlso s_Jet(i + 1) = c Then
                            sv.Append(c)
                            i += 1
                        Else
                            Exit While
                        End If
                    Else
                        sv.Append(s_Jet(i))
                    End If
                    i += 1
                End While
                sb.Append(p_Literal(o_Literals, sv.ToString))
            Else
                sb.Append(c)
            End If
            i += 1
        End While
        Return sb.ToString
    End Function

    Private Function p_Literal(ByVal o_Literals As List(Of String), ByVal s_Value As String) As String
        o_Literals.Add("'" & s_Value.Replace("'", "''") & "'")
        Return mcs_Mark & (o_Literals.Count - 1) & mcs_Mark
    End Function

    Private Function p_PutLiteralsBack(ByVal s As String, ByVal o_Literals As List(Of String)) As String
        Return Regex.Replace(s, mcs_Mark & "(\d+)" & mcs_Mark, Function(m As Match) o_Literals(CInt(m.Groups(1).Value)))
    End Function

    ''' <summary>
    ''' The index of the parenthesis that closes the one at i_Open.
    ''' </summary>
    Private Function p_Close(ByVal s As String, ByVal i_Open As Integer) As Integer
        Dim i_Depth As Integer = 0
        For i As Integer = i_Open To s.Length - 1
            If s(i) = "("c Then i_Depth += 1
            If s(i) = ")"c Then
                i_Depth -= 1
                If i_Depth = 0 Then Return i
            End If
        Next
        Return s.Length - 1
    End Function

    ''' <summary>
    ''' Jet's function ISNULL(x) is SQLite's ((x) IS NULL).
    ''' </summary>
    Private Function p_IsNull(ByVal s As String) As String
        Dim m As Match = Regex.Match(s, "\bISNULL\s*\(", RegexOptions.IgnoreCase)
        While m.Success
            Dim i_Open As Integer = m.Index + m.Length - 1
            Dim i_Close As Integer = p_Close(s, i_Open)
            s = s.Substring(0, m.Index) & "((" & p_IsNull(s.Substring(i_Open + 1, i_Close - i_Open - 1)) & ") IS NULL)" & s.Substring(i_Close + 1)
            m = Regex.Match(s, "\bISNULL\s*\(", RegexOptions.IgnoreCase)
        End While
        Return s
    End Function

    ''' <summary>
    ''' Splits at the commas that are outside parentheses.
    ''' </summary>
    Private Function p_SplitList(ByVal s As String) As List(Of String)
        Dim o_Parts As New List(Of String)
        Dim i_Depth, i_Start As Integer
        For i As Integer = 0 To s.Length - 1
            If s(i) = "("c Then i_Depth += 1
            If s(i) = ")"c Then i_Depth -= 1
            If s(i) = ","c And i_Depth = 0 Then
                o_Parts.Add(s.Substring(i_Start, i - i_Start).Trim)
                i_Start = i + 1
            End If
        Next
        o_Parts.Add(s.Substring(i_Start).Trim)
        Return o_Parts
    End Function

    ''' <summary>
    ''' The DDL of the upgrade steps: Jet's column types (text without regard to case), DEFAULT Now(), several columns in one ADD
    ''' COLUMN, DROP CONSTRAINT (Jet's constraints are its indexes), WITH PRIMARY, and a counter
    ''' column that is not the table's key.
    ''' </summary>
    Private Function p_DDL(ByVal s As String, ByVal o_Literals As List(Of String)) As String
        Dim o As RegexOptions = RegexOptions.IgnoreCase
        If Not Regex.IsMatch(s, "^\s*(CREATE|ALTER)\s", o) Then Return s

        s = Regex.Replace(s, "\s+WITH\s+(COMPRESSION|PRIMARY)\b", "", o)
        s = Regex.Replace(s, "\bMEMO\b", "TEXT", o)
        s = Regex.Replace(s, "\bLONG\b", "INTEGER", o)
        ' Jet compares and sorts text without regard to case.
        s = Regex.Replace(s, "\b((VAR)?CHAR\s*\(\s*\d+\s*\)|TEXT\b)", "$1 COLLATE NOCASE", o)
        s = Regex.Replace(s, "\bDEFAULT\s+Now\s*\(\s*\)", "DEFAULT (datetime(" & p_Literal(o_Literals, "now") & ", " & p_Literal(o_Literals, "localtime") & "))", o)
        s = Regex.Replace(s, "^\s*ALTER\s+TABLE\s+(\w+)\s+DROP\s+CONSTRAINT\s+(\w+)", "DROP INDEX $2 ON $1", o)

        Dim m As Match = Regex.Match(s, "^\s*ALTER\s+TABLE\s+(\w+)\s+ADD\s+COLUMN\s+(.*)$", o Or RegexOptions.Singleline)
        If m.Success Then
            ' SQLite adds a NOT NULL column only with a default for the rows already there.
            Dim o_Statements As New List(Of String)
            For Each s_Column As String In p_SplitList(m.Groups(2).Value)
                If Regex.IsMatch(s_Column, "\bNOT\s+NULL\b", o) And Not Regex.IsMatch(s_Column, "\bDEFAULT\b", o) Then
                    If Regex.IsMatch(s_Column, "^\w+\s+(\w*CHAR|TEXT)", o) Then
                        s_Column &= " DEFAULT " & p_Literal(o_Literals, "")
                    Else
                        s_Column &= " DEFAULT 0"
                    End If
                End If
                o_Statements.Add("ALTER TABLE " & m.Groups(1).Value & " ADD COLUMN " & s_Column)
            Next
            Return String.Join("; ", o_Statements.ToArray)
        End If

        m = Regex.Match(s, "^\s*CREATE\s+TABLE\s+(\w+)\s*\((.*)\)\s*$", o Or RegexOptions.Singleline)
        If m.Success Then
            Dim s_Table As String = m.Groups(1).Value
            Dim o_Columns As List(Of String) = p_SplitList(m.Groups(2).Value)
            Dim s_Triggers As String = ""
            For i As Integer = 0 To o_Columns.Count - 1
                Dim c As Match = Regex.Match(o_Columns(i), "^(\w+)\s+(COUNTER|AUTOINCREMENT|IDENTITY)(\s*\(\s*\d+\s*,\s*\d+\s*\))?", o)
                If c.Success Then
                    Dim s_Name As String = c.Groups(1).Value
                    o_Columns(i) = s_Name & " INTEGER" & o_Columns(i).Substring(c.Length)
                    ' A counter that is the table's key is SQLite's rowid; any other is numbered
                    ' by a trigger.
                    If Not Regex.IsMatch(o_Columns(i), "\bPRIMARY\s+KEY\b", o) And _
                       Not Regex.IsMatch(m.Groups(2).Value, "\bPRIMARY\s+KEY\s*\(\s*" & s_Name & "\s*\)", o) Then
                        s_Triggers &= "; CREATE TRIGGER " & s_Table & "_" & s_Name & " AFTER INSERT ON " & s_Table & _
                            " WHEN NEW." & s_Name & " IS NULL BEGIN UPDATE " & s_Table & " SET " & s_Name & _
                            " = (SELECT IFNULL(MAX(" & s_Name & "), 0) + 1 FROM " & s_Table & ") WHERE rowid = NEW.rowid; END"
                    End If
                End If
            Next
            Return "CREATE TABLE " & s_Table & "(" & String.Join(", ", o_Columns.ToArray) & ")" & s_Triggers
        End If
        Return s
    End Function

End Module
