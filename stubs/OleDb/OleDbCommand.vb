' Stand-in for the Jet OLE DB provider (System.Data.OleDb), which Mono does not implement: the
' command, its parameters (bound by position to the ? of the Jet SQL), the parameter types and
' the exception. The command runs the project's Jet SQL on SQLite, translated by JetSql.
Imports Microsoft.Data.Sqlite

Public Enum OleDbType
    [Integer] = 3
    [Single] = 4
    TinyInt = 16
    VarChar = 200
    LongVarChar = 201
    LongVarBinary = 205
End Enum

Public Class OleDbParameter
    Private ms_Name As String
    Private mi_Type As OleDbType
    Private me_Direction As ParameterDirection = ParameterDirection.Input
    Private mo_Value As Object

    Public Sub New(ByVal name As String, ByVal dataType As OleDbType)
        ms_Name = name
        mi_Type = dataType
    End Sub

    Public ReadOnly Property ParameterName() As String
        Get
            Return ms_Name
        End Get
    End Property

    ''' <summary>
    ''' Direction is stored but never read, so output parameters are not filled in after execution
    ''' as the real provider fills them.
    ''' </summary>
    Public Property Direction() As ParameterDirection
        Get
            Return me_Direction
        End Get
        Set(ByVal Value As ParameterDirection)
            me_Direction = Value
        End Set
    End Property

    Public Property Value() As Object
        Get
            Return mo_Value
        End Get
        Set(ByVal Value As Object)
            mo_Value = Value
        End Set
    End Property

    ''' <summary>
    ''' The value as Jet would store it: numeric text sent as a number type becomes that number,
    ''' and other text sent as a number type is a date, kept as text in the form of the #date#
    ''' literals (JetSql).
    ''' </summary>
    Friend Function BoundValue() As Object
        If mo_Value Is Nothing Then Return DBNull.Value
        If TypeOf mo_Value Is String AndAlso Not IsNumeric(mo_Value) AndAlso IsDate(mo_Value) AndAlso _
           (mi_Type = OleDbType.Integer Or mi_Type = OleDbType.TinyInt Or mi_Type = OleDbType.Single) Then
            Return CDate(mo_Value).ToString("yyyy-MM-dd HH:mm:ss")
        End If
        If TypeOf mo_Value Is String AndAlso IsNumeric(mo_Value) Then
            Select Case mi_Type
                Case OleDbType.Integer
                    Return CInt(mo_Value)
                Case OleDbType.TinyInt
                    Return CByte(mo_Value)
                Case OleDbType.Single
                    Return CSng(mo_Value)
            End Select
        End If
        Return mo_Value
    End Function
End Class

Public Class OleDbParameterCollection
    Inherits ArrayList
    Implements IDataParameterCollection

    Public Overloads Function Contains(ByVal parameterName As String) As Boolean Implements IDataParameterCollection.Contains
        Return IndexOf(parameterName) >= 0
    End Function

    Public Overloads Function IndexOf(ByVal parameterName As String) As Integer Implements IDataParameterCollection.IndexOf
        For i As Integer = 0 To Count - 1
            If CType(Me(i), OleDbParameter).ParameterName = parameterName Then Return i
        Next
        Return -1
    End Function

    Public Overloads Sub RemoveAt(ByVal parameterName As String) Implements IDataParameterCollection.RemoveAt
        RemoveAt(IndexOf(parameterName))
    End Sub

    Public Property ItemByName(ByVal parameterName As String) As Object Implements IDataParameterCollection.Item
        Get
            Return Me(IndexOf(parameterName))
        End Get
        Set(ByVal Value As Object)
            Me(IndexOf(parameterName)) = Value
        End Set
    End Property
End Class

Public Class OleDbCommand
    Implements IDbCommand

    Private ms_CommandText As String = ""
    Private me_CommandType As CommandType = CommandType.Text
    Private me_Connection As OleDbConnection
    Private me_Transaction As OleDbTransaction
    Private me_Parameters As New OleDbParameterCollection

    Public Property CommandText() As String Implements IDbCommand.CommandText
        Get
            Return ms_CommandText
        End Get
        Set(ByVal Value As String)
            ms_CommandText = Value
        End Set
    End Property

    Public Property CommandType() As CommandType Implements IDbCommand.CommandType
        Get
            Return me_CommandType
        End Get
        Set(ByVal Value As CommandType)
            me_CommandType = Value
        End Set
    End Property

    ''' <summary>
    ''' CommandTimeout is never passed on, so no limit applies, and it starts at 0, whereas the real
    ''' OleDbCommand defaults to 30 seconds.
    ''' </summary>
    Public Property CommandTimeout() As Integer Implements IDbCommand.CommandTimeout

    ''' <summary>
    ''' This starts at None, whereas the real OleDbCommand defaults to Both.
    ''' </summary>
    Public Property UpdatedRowSource() As UpdateRowSource Implements IDbCommand.UpdatedRowSource

    Public Property Connection() As IDbConnection Implements IDbCommand.Connection
        Get
            Return me_Connection
        End Get
        Set(ByVal Value As IDbConnection)
            me_Connection = Value
        End Set
    End Property

    Public Property Transaction() As IDbTransaction Implements IDbCommand.Transaction
        Get
            Return me_Transaction
        End Get
        Set(ByVal Value As IDbTransaction)
            me_Transaction = Value
        End Set
    End Property

    Public ReadOnly Property Parameters() As IDataParameterCollection Implements IDbCommand.Parameters
        Get
            Return me_Parameters
        End Get
    End Property

    ''' <summary>
    ''' The SQLite command for this Jet command: translated text, the parameters named @p1, @p2...
    ''' in the order of the ? they stand for, and the transaction.
    ''' </summary>
    Private Function p_SqliteCommand() As SqliteCommand
        ' With no connection set, this throws NullReferenceException, whereas the real
        ' OleDbCommand throws InvalidOperationException.
        Dim o_Cmd As SqliteCommand = me_Connection.Inner.CreateCommand()
        o_Cmd.CommandText = JetSql.Translate(ms_CommandText)
        If Not me_Transaction Is Nothing Then o_Cmd.Transaction = me_Transaction.Inner
        o_Cmd.CommandText = JetSql.IndexNames(o_Cmd)
        For i As Integer = 0 To me_Parameters.Count - 1
            o_Cmd.Parameters.AddWithValue("@p" & (i + 1), CType(me_Parameters(i), OleDbParameter).BoundValue)
        Next
        For Each s_Name As String In JetSql.DateParams(o_Cmd)
            Dim o_Value As Object = o_Cmd.Parameters(s_Name).Value
            If TypeOf o_Value Is String AndAlso Not IsNumeric(o_Value) AndAlso IsDate(o_Value) Then o_Cmd.Parameters(s_Name).Value = CDate(o_Value).ToString("yyyy-MM-dd HH:mm:ss")
        Next
        Return o_Cmd
    End Function

    Public Function ExecuteReader() As IDataReader Implements IDbCommand.ExecuteReader
        Return ExecuteReader(CommandBehavior.Default)
    End Function

    Public Function ExecuteReader(ByVal behavior As CommandBehavior) As IDataReader Implements IDbCommand.ExecuteReader
        Try
            Return p_SqliteCommand.ExecuteReader(behavior)
        Catch ex As SqliteException
            Throw New OleDbException(ex)
        End Try
    End Function

    Public Function ExecuteNonQuery() As Integer Implements IDbCommand.ExecuteNonQuery
        Try
            Return p_SqliteCommand.ExecuteNonQuery()
        Catch ex As SqliteException
            Throw New OleDbException(ex)
        End Try
    End Function

    Public Function ExecuteScalar() As Object Implements IDbCommand.ExecuteScalar
        Try
            Return p_SqliteCommand.ExecuteScalar()
        Catch ex As SqliteException
            Throw New OleDbException(ex)
        End Try
    End Function

    Public Function CreateParameter() As IDbDataParameter Implements IDbCommand.CreateParameter
        ' The real OleDbCommand returns a new OleDbParameter here instead of throwing.
        Throw New NotSupportedException("Parameters are made with New OleDbParameter(name, type).")
    End Function

    ''' <summary>
    ''' Prepare does nothing here, whereas the real OleDbCommand prepares the command on the data
    ''' source.
    ''' </summary>
    Public Sub Prepare() Implements IDbCommand.Prepare
    End Sub

    ''' <summary>
    ''' Cancel does nothing here, so a running command is never interrupted.
    ''' </summary>
    Public Sub Cancel() Implements IDbCommand.Cancel
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

''' <summary>
''' Every engine error, with the ErrorCode Jet gives them all: 0x80004005 (E_FAIL).
''' </summary>
Public Class OleDbException
    Inherits System.Data.Common.DbException

    Friend Sub New(ByVal ex As Exception)
        MyBase.New(ex.Message, -2147467259)
    End Sub
End Class
