' Stand-in for the Jet OLE DB provider (System.Data.OleDb), which Mono does not implement: the
' data adapter. Fill runs the select command (or any INSERT, UPDATE, DELETE or DDL) and loads its
' rows as Jet does: columns typed from their declared types, NULL left as DBNull, so that
' DataSet.GetXml leaves NULL columns out and gives binary columns as Base64.
Imports Microsoft.Data.Sqlite

Public Class OleDbDataAdapter
    Private me_SelectCommand As OleDbCommand

    Public Property SelectCommand() As OleDbCommand
        Get
            Return me_SelectCommand
        End Get
        Set(ByVal Value As OleDbCommand)
            me_SelectCommand = Value
        End Set
    End Property

    ''' <summary>
    ''' A statement that gives no columns adds no table, so GetXml gives "&lt;NewDataSet /&gt;".
    ''' </summary>
    Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
        Dim o_Rows As New List(Of Object())
        Dim e_Types() As Type
        Dim s_Names() As String
        Dim o_Reader As SqliteDataReader = CType(me_SelectCommand.ExecuteReader, SqliteDataReader)
        Try
            ReDim e_Types(o_Reader.FieldCount - 1)
            ReDim s_Names(o_Reader.FieldCount - 1)
            For i As Integer = 0 To o_Reader.FieldCount - 1
                e_Types(i) = p_ColumnType(o_Reader, i)
                s_Names(i) = o_Reader.GetName(i)
            Next
            While o_Reader.FieldCount > 0 AndAlso o_Reader.Read
                Dim o_Values(o_Reader.FieldCount - 1) As Object
                o_Reader.GetValues(o_Values)
                o_Rows.Add(o_Values)
            End While
            ' Closing runs the statements after the first (an ADD COLUMN of several columns).
            o_Reader.Close()
        Catch ex As SqliteException
            ' The reader lets go of the file before the error goes on.
            Try
                o_Reader.Dispose()
            Catch
            End Try
            Throw New OleDbException(ex)
        End Try
        If e_Types.Length = 0 Then Return 0

        ' A column whose values do not all fit its type (an IIF giving a number on one row and
        ' text on another) is text, as Jet types it.
        Dim o_Table As DataTable = dataSet.Tables.Add(srcTable)
        For i As Integer = 0 To e_Types.Length - 1
            For Each o_Values As Object() In o_Rows
                If p_Value(o_Values(i), e_Types(i)) Is Nothing Then e_Types(i) = GetType(String)
            Next
            o_Table.Columns.Add(s_Names(i), e_Types(i))
        Next
        For Each o_Values As Object() In o_Rows
            Dim o_Row As DataRow = o_Table.NewRow
            For i As Integer = 0 To e_Types.Length - 1
                o_Row(i) = p_Value(o_Values(i), e_Types(i))
            Next
            o_Table.Rows.Add(o_Row)
        Next
        Return o_Rows.Count
    End Function

    ''' <summary>
    ''' The .NET type Jet gives a column of this declared type; an expression (no declared type)
    ''' keeps the type SQLite gives its value.
    ''' </summary>
    Private Function p_ColumnType(ByVal o_Reader As SqliteDataReader, ByVal i As Integer) As Type
        Dim s_Type As String = o_Reader.GetDataTypeName(i).ToUpper
        If s_Type.Contains("DATE") Or s_Type.Contains("TIME") Then Return GetType(DateTime)
        If s_Type.Contains("BIT") Or s_Type.Contains("YESNO") Or s_Type.Contains("BOOL") Or s_Type.Contains("LOGICAL") Then Return GetType(Boolean)
        If s_Type.Contains("BLOB") Or s_Type.Contains("BINARY") Or s_Type.Contains("IMAGE") Or s_Type.Contains("OLE") Then Return GetType(Byte())
        If s_Type.Contains("CHAR") Or s_Type.Contains("TEXT") Or s_Type.Contains("MEMO") Then Return GetType(String)
        If s_Type.Contains("BYTE") Or s_Type = "TINYINT" Then Return GetType(Byte)
        If s_Type.Contains("INT") Or s_Type.Contains("LONG") Or s_Type.Contains("COUNTER") Then Return GetType(Integer)
        If s_Type.Contains("SINGLE") Then Return GetType(Single)
        If s_Type.Contains("REAL") Or s_Type.Contains("FLOA") Or s_Type.Contains("DOUB") Or s_Type.Contains("NUMERIC") Or s_Type.Contains("DECIMAL") Or s_Type.Contains("CURRENCY") Then Return GetType(Double)
        Return o_Reader.GetFieldType(i)
    End Function

    ''' <summary>
    ''' The value as the column's type, DBNull as it is, or Nothing if it does not fit.
    ''' </summary>
    Private Function p_Value(ByVal o_Value As Object, ByVal e_Type As Type) As Object
        If o_Value Is DBNull.Value Then Return o_Value
        Try
            If e_Type Is GetType(String) Then
                If TypeOf o_Value Is Byte() Then Return Text.Encoding.UTF8.GetString(CType(o_Value, Byte()))
                Return Convert.ToString(o_Value, Globalization.CultureInfo.InvariantCulture)
            End If
            If e_Type Is GetType(DateTime) Then Return CDate(o_Value)
            If e_Type Is GetType(Boolean) Then Return CBool(o_Value)
            If e_Type Is GetType(Byte()) Then
                If TypeOf o_Value Is Byte() Then Return o_Value
                Return Text.Encoding.UTF8.GetBytes(CStr(o_Value))
            End If
            If TypeOf o_Value Is Double AndAlso e_Type IsNot GetType(Double) AndAlso e_Type IsNot GetType(Single) _
                AndAlso CDbl(o_Value) <> Math.Floor(CDbl(o_Value)) Then Return Nothing
            Return Convert.ChangeType(o_Value, e_Type, Globalization.CultureInfo.InvariantCulture)
        Catch ex As InvalidCastException
            Return Nothing
        Catch ex As FormatException
            Return Nothing
        Catch ex As OverflowException
            Return Nothing
        End Try
    End Function
End Class
