' Stand-in for the Jet OLE DB provider (System.Data.OleDb), which Mono does not implement: the
' connection and its transaction. The connection string's Data Source (the DataBase value of the
' data-source dialog) is a SQLite catalogue file, opened through Microsoft.Data.Sqlite on the
' machine's libsqlite3.
Imports Microsoft.Data.Sqlite

Public Class OleDbConnection
    Implements IDbConnection

    Private ms_ConnectionString As String
    Private me_Connection As SqliteConnection

    Shared Sub New()
        SQLitePCL.raw.SetProvider(New SQLitePCL.SQLite3Provider_sqlite3())
    End Sub

    Public Sub New(ByVal connectionString As String)
        Me.ConnectionString = connectionString
    End Sub

    Friend ReadOnly Property Inner() As SqliteConnection
        Get
            Return me_Connection
        End Get
    End Property

    ''' <summary>
    ''' Takes the Jet form "Provider=...;Data Source=file;". The file must exist, as Jet's must.
    ''' </summary>
    Public Property ConnectionString() As String Implements IDbConnection.ConnectionString
        Get
            Return ms_ConnectionString
        End Get
        Set(ByVal Value As String)
            Dim s_File As String = ""
            ' Only Data Source is read, and Provider and every other keyword are ignored, whereas
            ' the real OleDbConnection rejects a string that names no Provider.
            For Each s_Part As String In Value.Split(";"c)
                Dim i As Integer = s_Part.IndexOf("="c)
                If i > 0 AndAlso s_Part.Substring(0, i).Trim.ToUpper = "DATA SOURCE" Then s_File = s_Part.Substring(i + 1).Trim
            Next
            ms_ConnectionString = Value
            Dim o_Builder As New SqliteConnectionStringBuilder
            o_Builder.DataSource = s_File
            o_Builder.Mode = SqliteOpenMode.ReadWrite
            o_Builder.Pooling = False
            me_Connection = New SqliteConnection(o_Builder.ToString)
        End Set
    End Property

    Public ReadOnly Property ConnectionTimeout() As Integer Implements IDbConnection.ConnectionTimeout
        Get
            Return me_Connection.ConnectionTimeout
        End Get
    End Property

    Public ReadOnly Property Database() As String Implements IDbConnection.Database
        Get
            Return me_Connection.DataSource
        End Get
    End Property

    Public ReadOnly Property State() As ConnectionState Implements IDbConnection.State
        Get
            Return me_Connection.State
        End Get
    End Property

    Public Sub Open() Implements IDbConnection.Open
        Try
            me_Connection.Open()
        Catch ex As SqliteException
            Throw New OleDbException(ex)
        End Try
        JetSql.AddFunctions(me_Connection)
    End Sub

    Public Sub Close() Implements IDbConnection.Close
        me_Connection.Close()
    End Sub

    Public Function BeginTransaction() As IDbTransaction Implements IDbConnection.BeginTransaction
        Return New OleDbTransaction(Me, me_Connection.BeginTransaction())
    End Function

    Public Function BeginTransaction(ByVal il As IsolationLevel) As IDbTransaction Implements IDbConnection.BeginTransaction
        Return New OleDbTransaction(Me, me_Connection.BeginTransaction(il))
    End Function

    Public Sub ChangeDatabase(ByVal databaseName As String) Implements IDbConnection.ChangeDatabase
        ' This passes straight to SqliteConnection, which does not support changing database,
        ' whereas OleDbConnection hands the change to the provider.
        me_Connection.ChangeDatabase(databaseName)
    End Sub

    Public Function CreateCommand() As IDbCommand Implements IDbConnection.CreateCommand
        Dim o_Cmd As New OleDbCommand
        o_Cmd.Connection = Me
        Return o_Cmd
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        me_Connection.Dispose()
    End Sub
End Class

Public Class OleDbTransaction
    Implements IDbTransaction

    Private me_Connection As OleDbConnection
    Private me_Transaction As SqliteTransaction

    Friend Sub New(ByVal Connection As OleDbConnection, ByVal Transaction As SqliteTransaction)
        me_Connection = Connection
        me_Transaction = Transaction
    End Sub

    Friend ReadOnly Property Inner() As SqliteTransaction
        Get
            Return me_Transaction
        End Get
    End Property

    Public ReadOnly Property Connection() As IDbConnection Implements IDbTransaction.Connection
        Get
            Return me_Connection
        End Get
    End Property

    Public ReadOnly Property IsolationLevel() As IsolationLevel Implements IDbTransaction.IsolationLevel
        Get
            Return me_Transaction.IsolationLevel
        End Get
    End Property

    Public Sub Commit() Implements IDbTransaction.Commit
        Try
            me_Transaction.Commit()
        Catch ex As SqliteException
            Throw New OleDbException(ex)
        End Try
    End Sub

    Public Sub Rollback() Implements IDbTransaction.Rollback
        me_Transaction.Rollback()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        me_Transaction.Dispose()
    End Sub
End Class
