' Test helper: a new catalogue database, as the README makes one, for the data tests.
'   Dim s_File = Catalogue.NewFile()                 ' a new SQLite file from PhotoCat/PhotoCat.sql
'   Dim s_Params = Catalogue.DBParams(s_File)        ' <Params Provider="Jet" ... DataBase="file" ... />,
'                                                    ' as frmDataSources gives it: for New XX_DAL(s_Params),
'                                                    ' DataWords.DBParams and the like
'   Catalogue.Register(regKey, "Production", s_File) ' stores it where New AF_DAL(regKey, runMode) reads it
'   ...                                              ' (HKLM\regKey\DataSources, value = the run mode's word)
'   Catalogue.Unregister(regKey, "Production")       ' in a Finally: removes the value Register wrote
'   Catalogue.Run(s_File, sql) / Catalogue.Table(s_File, sql) set up and read rows beside the program.
Imports Microsoft.Data.Sqlite
Imports Microsoft.Win32

Public Module Catalogue

    Private Function Open(ByVal s_File As String) As SqliteConnection
        SQLitePCL.raw.SetProvider(New SQLitePCL.SQLite3Provider_sqlite3())
        Dim o_Connection As New SqliteConnection("Data Source=" & s_File & ";Pooling=False")
        o_Connection.Open()
        Return o_Connection
    End Function

    Public Function NewFile() As String
        Dim s_File = IO.Path.Combine(IO.Path.GetTempPath(), "PhotoCat" & Guid.NewGuid.ToString("N") & ".db")
        Run(s_File, IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PhotoCat.sql")))
        Return s_File
    End Function

    Public Function DBParams(ByVal s_File As String) As String
        Return "<Params Provider=""Jet"" Server="""" DataBase=""" & Security.SecurityElement.Escape(s_File) & """ UserName="""" Password="""" />"
    End Function

    Public Sub Register(ByVal s_RegKey As String, ByVal s_RunMode As String, ByVal s_File As String)
        Using l_Key = Registry.LocalMachine.CreateSubKey(s_RegKey & "\DataSources")
            l_Key.SetValue(s_RunMode, DBParams(s_File))
        End Using
    End Sub

    Public Sub Unregister(ByVal s_RegKey As String, ByVal s_RunMode As String)
        Using l_Key = Registry.LocalMachine.CreateSubKey(s_RegKey & "\DataSources")
            l_Key.DeleteValue(s_RunMode, False)
        End Using
    End Sub

    Public Sub Run(ByVal s_File As String, ByVal s_SQL As String)
        Using l_Connection = Open(s_File), l_Cmd = l_Connection.CreateCommand()
            l_Cmd.CommandText = s_SQL
            l_Cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Table(ByVal s_File As String, ByVal s_SQL As String) As System.Data.DataTable
        Dim l_Table As New System.Data.DataTable
        Using l_Connection = Open(s_File), l_Cmd = l_Connection.CreateCommand()
            l_Cmd.CommandText = s_SQL
            l_Table.Load(l_Cmd.ExecuteReader())
        End Using
        Return l_Table
    End Function

End Module
