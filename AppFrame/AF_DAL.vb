' Maps Windows Forms controls to named data fields, moves their values to and from XML, and wraps
' database access for SQL Server or Jet OLE DB behind provider-neutral interfaces. Connection
' parameters arrive as XML, either from the registry for a run mode or from a string. Their
' Provider attribute fixes the connection type that GetCmd, AddParameter, GetData and LoadForm
' branch on. Subclasses implement DataRead and DataWrite, building commands with GetCmd and
' AddParameter and running them through GetData. BeginTransaction, CommitTransaction and
' RollbackTransaction share one counted connection and transaction, which GetData picks up while
' it is open.
Imports System.Text
Imports System.Data
Imports System.ComponentModel

Public MustInherit Class AF_DAL
#Region "Enums and User Types"
    ''' <summary>
    ''' The Min and Max markers alias the first and last real run modes, giving a range for bounds
    ''' checks; they add no distinct values.
    ''' </summary>
    Public Enum DA_RunModes
        _DA_RunMode_Min
        DA_RunMode_Production = _DA_RunMode_Min
        DA_RunMode_Training
        DA_RunMode_Test
        DA_RunMode_Develop
        _DA_RunMode_Max = DA_RunMode_Develop
    End Enum
    Public Enum DA_NotifyMessages
        DA_NM_ConnectionString
        _DA_NM_Max = DA_NM_ConnectionString
    End Enum
    ''' <summary>
    ''' Same Min/Max aliasing as the run modes: RS is the minimum and XML the maximum.
    ''' </summary>
    Public Enum DA_DataFormats
        _DA_DataFormat_Min
        DA_DataFormat_RS = _DA_DataFormat_Min
        DA_DataFormat_XML
        _DA_DataFormat_Max = DA_DataFormat_XML
    End Enum
    ''' <summary>
    ''' Provider-neutral parameter types; AddParameter maps each one to a SqlDbType or an OleDbType.
    ''' </summary>
    Public Enum DA_DataTypes
        DA_DataType_Byte
        DA_DataType_Image
        DA_DataType_Integer
        DA_DataType_Single
        DA_DataType_Text
        DA_DataType_VarChar
    End Enum
    ''' <summary>
    ''' Event data for BeforeTransactionCommit and AfterTransactionCommit, carrying the string
    ''' passed to CommitTransaction.
    ''' </summary>
    Public Class DALEventArgs
        Inherits EventArgs
        Private ms_Params As String
        Public ReadOnly Property Params() As String
            Get
                Return ms_Params
            End Get
        End Property
        Public Sub New(ByVal Params As String)
            Me.ms_Params = Params
        End Sub
    End Class
    ''' <summary>
    ''' Snapshot of a connection and its transaction, handed to callers so further commands can run
    ''' on the same transaction; the setters are Friend, so only this assembly fills it and outside
    ''' code can only read it.
    ''' </summary>
    Public Class clsConnectionDetails
        Private me_Connection As IDbConnection, me_Transaction As IDbTransaction
        Friend WriteOnly Property fConnection() As IDbConnection
            Set(ByVal Value As IDbConnection)
                me_Connection = Value
            End Set
        End Property
        Friend WriteOnly Property fTransaction() As IDbTransaction
            Set(ByVal Value As IDbTransaction)
                me_Transaction = Value
            End Set
        End Property
        Public ReadOnly Property Connection() As IDbConnection
            Get
                Return me_Connection
            End Get
        End Property
        Public ReadOnly Property Transaction() As IDbTransaction
            Get
                Return me_Transaction
            End Get
        End Property
    End Class
#End Region

#Region "Member Fields"
    ''' <summary>
    ''' Nesting depth of BeginTransaction calls; only the outermost begin opens the connection, and
    ''' only the call that brings the count back to zero commits or rolls back.
    ''' </summary>
    Private mi_TranCount As Integer = 0
    ''' <summary>
    ''' Set by both constructors to SQL when Provider is SQLSERVER and to OLEDB otherwise, so after
    ''' construction it is never NotSet.
    ''' </summary>
    Private mi_ConnectionType As AF_DAL_Main.DA_ConnectionTypes = AF_DAL_Main.DA_ConnectionTypes.DA_CT_NotSet
    ''' <summary>
    ''' Non-Nothing only between the outermost BeginTransaction and the matching commit or rollback;
    ''' GetConnection and GetData reuse them in that window.
    ''' </summary>
    Private me_Connection As IDbConnection, me_Transaction As IDbTransaction
    ''' <summary>
    ''' Registry of bound controls, looked up by control Name when building, loading and clearing
    ''' forms.
    ''' </summary>
    Private me_FormControls As New FormControls
    '0.99.53 Support for connection strings
    Private me_xmlParams As Xml.XmlDocument
#End Region

#Region "Events"
    ''' <summary>
    ''' Handlers may set Cancel to stop the connection and transaction being opened; the nesting
    ''' count stays raised even then.
    ''' </summary>
    Public Event BeforeTransactionBegin(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    Public Event AfterTransactionCommit(ByVal sender As Object, ByVal e As EventArgs)
    Public Event AfterTransactionBegin(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Raised just before Commit with the parameters string passed to CommitTransaction.
    ''' </summary>
    Public Event BeforeTransactionCommit(ByVal sender As Object, ByVal e As DALEventArgs)
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Loads the parameters for the run mode from the registry under regKey, prompting the user if
    ''' none are stored. The Provider attribute of the first child node is compared
    ''' case-insensitively, so "SqlServer" gives a SQL connection, and any other value or a missing
    ''' attribute gives OLE DB.
    ''' </summary>
    Public Sub New(ByVal regKey As String, ByVal runMode As DA_RunModes)
        me_xmlParams = p_GetConnectionParams(runMode, regKey)
        Dim s1 As String = AF_Utils.GetXMLAttribute(me_xmlParams.ChildNodes(0), "Provider", "", "")
        Select Case s1.ToUpper
            Case "SQLSERVER"
            mi_ConnectionType = AF_DAL_Main.DA_ConnectionTypes.DA_CT_SQL
            Case Else
            mi_ConnectionType = AF_DAL_Main.DA_ConnectionTypes.DA_CT_OLEDB
        End Select
    End Sub
    '0.99.53 Added this constructor to inittialise the ADO class with a set of connection strings
    Public Sub New(ByVal s_DBParams As String)
        ' Takes the parameters XML directly, in the form DBParams returns it, instead of reading
        ' the registry; text that is not valid XML makes LoadXml throw.
        me_xmlParams = New Xml.XmlDocument
        me_xmlParams.LoadXml(s_DBParams)

        ' Same provider choice as the registry constructor.
        Dim s1 As String = AF_Utils.GetXMLAttribute(me_xmlParams.ChildNodes(0), "Provider", "", "")
        Select Case s1.ToUpper
            Case "SQLSERVER"
            mi_ConnectionType = AF_DAL_Main.DA_ConnectionTypes.DA_CT_SQL
            Case Else
            mi_ConnectionType = AF_DAL_Main.DA_ConnectionTypes.DA_CT_OLEDB
        End Select
    End Sub
#End Region

#Region "Data Access Abstractions"
    ''' <summary>
    ''' Implemented by subclasses for each ProcessID, with values and results exchanged as XML
    ''' strings; DataWrite can take ConnectionDetails to join an existing transaction.
    ''' </summary>
    Public MustOverride Function DataRead(ByVal ProcessID As Integer, ByVal xmlVals As String) As String
    Public MustOverride Sub _
    DataWrite(ByVal ProcessID As Integer, ByVal xmlVals As String, ByRef xmlReturn As String, Optional ByRef ConnectionDetails As clsConnectionDetails = Nothing)
    ''' <summary>
    ''' Recursively collects the values of registered controls as one XML element per control, named
    ''' by its DataField; the caller adds the root. Only TabControl pages and GroupBox children are
    ''' descended into, so controls inside other containers are not collected. Types are matched by
    ''' the end of the full type name, so any class whose name ends in TextBox, RichTextBox
    ''' included, takes the TextBox path.
    ''' </summary>
    Private Function p_BuildFormData(ByRef e_Controls As Windows.Forms.Control.ControlCollection) As String
        Dim me_Control As Windows.Forms.Control
        Dim oChild As FormControl
        Dim o_Control As Object
        Dim sb As New StringBuilder, s2 As String
        Dim tp_Child As TabPage
        Dim t_Control As TabControl
        Dim gb_Child As GroupBox

        'Update modified data back in to the data class
        For Each me_Control In e_Controls
            ' The container itself is still looked up below, after its children have been
            ' appended.
            If me_Control.GetType.ToString.EndsWith("TabControl") Then
                t_Control = me_Control
                For Each tp_Child In t_Control.TabPages
                    sb.Append(p_BuildFormData(tp_Child.Controls))
                Next
                t_Control = Nothing
                tp_Child = Nothing
            ElseIf me_Control.GetType.ToString.EndsWith("GroupBox") Then
                gb_Child = me_Control
                sb.Append(p_BuildFormData(gb_Child.Controls))
                gb_Child = Nothing
            End If

            'Now check you have the control
            oChild = me_FormControls.Item(me_Control.Name)
            If Not oChild Is Nothing Then
                sb.Append("<" & oChild.DataField & ">")
                s2 = ""
                ' Custom controls are reached through Object, so members such as ItemData,
                ' ValueGet, GetDataBytes and Words are late bound and resolved at run time, which
                ' needs Option Strict Off.
                If me_Control.GetType.ToString.EndsWith("TextBox") Then
                    s2 = AF_Utils.ConvertXMLChars(me_Control.Text)
                ElseIf me_Control.GetType.ToString.EndsWith("CheckBox") Then
                    'Value saved will be 1 for true, 0 for false
                    o_Control = me_Control
                    ' Writing "1" or "0" matches what LoadForm's late-bound Boolean assignment
                    ' turns back into True or False.
                    If o_Control.checked Then
                        s2 = "1"
                    Else
                        s2 = "0"
                    End If
                ElseIf me_Control.GetType.ToString.EndsWith("DataCombo") Then
                    o_Control = me_Control
                    ' The combo's value is read by the binding's IDField, mirroring ScrollTo in
                    ' LoadForm.
                    s2 = o_Control.ItemData(oChild.IDField)
                ElseIf me_Control.GetType.ToString.EndsWith("DataTree") Then
                    o_Control = me_Control
                    s2 = o_Control.ValueGet
                ElseIf me_Control.GetType.ToString.EndsWith("DataImage") Then
                    o_Control = me_Control
                    s2 = o_Control.GetDataBytes
                ElseIf me_Control.GetType.ToString.EndsWith("DataWords") Then
                    o_Control = me_Control
                    s2 = AF_Utils.ConvertXMLChars(o_Control.Words)
                End If
                ' A registered control of an unmatched type still produces an empty element, e.g.
                ' "<Notes></Notes>".
                sb.Append(s2)
                sb.Append("</" & oChild.DataField & ">")
            End If
        Next
        p_BuildFormData = sb.ToString
        me_Control = Nothing
        oChild = Nothing
        sb = Nothing
    End Function
    ''' <summary>
    ''' Reads the XML parameters for a run mode from the value named Production, Training, Test or
    ''' Development under HKLM\regKey\DataSources. When that value is missing or empty, the
    ''' frmDataSources dialog asks the user, and its result is stored for next time.
    ''' </summary>
    Private Function p_GetConnectionParams(ByVal runMode As DA_RunModes, ByVal regKey As String) As Xml.XmlDocument
        Dim s_Key As String = regKey & "\DataSources"
        Dim rgKey As Microsoft.Win32.RegistryKey
        Dim s1 As String
        Dim s_Params As String
        Dim d1 As New Xml.XmlDocument
        Dim frm1 As frmDataSources
        Select Case runMode
            Case DA_RunModes.DA_RunMode_Production
            s1 = "Production"
            Case DA_RunModes.DA_RunMode_Training
            s1 = "Training"
            Case DA_RunModes.DA_RunMode_Test
            s1 = "Test"
            Case DA_RunModes.DA_RunMode_Develop
            s1 = "Development"
        End Select
        ' CreateSubKey opens the key, or creates it if absent, and returns it writable, which
        ' SetValue below needs; the Finally closes it on every path.
        rgKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(s_Key)
        Try
        s_Params = rgKey.GetValue(s1)
        If Not s_Params Is Nothing AndAlso s_Params.Length > 0 Then
            d1.LoadXml(s_Params)
        Else
            'Call form to get the key information from the user
            frm1 = New frmDataSources
            frm1.ShowDialog()
            s_Params = frm1.Params
            frm1.Dispose()
            frm1 = Nothing
            ' LoadXml runs before SetValue, so text from the dialog that is not valid XML throws
            ' and is never stored.
            d1.LoadXml(s_Params)
            rgKey.SetValue(s1, s_Params)
        End If
        Finally
        rgKey.Close()
        End Try
        p_GetConnectionParams = d1
    End Function
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Builds a connection string from attributes of the parameters' first node and returns the
    ''' connection already open, leaving the caller to close it. For SQLSERVER it uses Server,
    ''' UserName, Password and DataBase; otherwise DataBase is used as the Jet 4.0 data source.
    ''' </summary>
    Private Function p_GetConnection() As IDbConnection
        Dim s_ConnectionString As String
        Dim dbo As IDbConnection
        Dim s1 As String = AF_Utils.GetXMLAttribute(me_xmlParams.ChildNodes(0), "Provider", "", "")
        Select Case s1.ToUpper
            Case "SQLSERVER"
            s_ConnectionString = "Data Source=" & AF_Utils.GetXMLAttribute(me_xmlParams.ChildNodes(0), "Server", "", "") & _
            ";User ID=" & AF_Utils.GetXMLAttribute(me_xmlParams.ChildNodes(0), "UserName", "", "") & _
            ";Password=" & AF_Utils.GetXMLAttribute(me_xmlParams.ChildNodes(0), "Password", "", "") & _
            ";Initial Catalog=" & AF_Utils.GetXMLAttribute(me_xmlParams.ChildNodes(0), "DataBase", "", "") & ";"
            dbo = New SqlClient.SqlConnection(s_ConnectionString)
            Case Else
            s_ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AF_Utils.GetXMLAttribute(me_xmlParams.ChildNodes(0), "DataBase", "", "") & ";"
            dbo = New OleDb.OleDbConnection(s_ConnectionString)
        End Select

        dbo.Open()
        p_GetConnection = dbo
    End Function
    ''' <summary>
    ''' Returns a command of the provider type matching the connection, so parameters from
    ''' AddParameter and the connection from GetConnection fit it.
    ''' </summary>
    Protected Overridable Function GetCmd() As IDbCommand
        '0.83.3
        Select Case mi_ConnectionType
            Case AF_DAL_Main.DA_ConnectionTypes.DA_CT_SQL
            GetCmd = New SqlClient.SqlCommand
            Case Else
            GetCmd = New OleDb.OleDbCommand
        End Select
    End Function
    ''' <summary>
    ''' The full parameters XML, in the form the string constructor accepts.
    ''' </summary>
    Public ReadOnly Property DBParams() As String
        Get
            DBParams = me_xmlParams.InnerXml
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Builds a new snapshot on each read; outside a transaction both members are Nothing, and
    ''' GetData uses a supplied snapshot's Connection and Transaction exactly as given.
    ''' </summary>
    Public ReadOnly Property ConnectionDetails() As clsConnectionDetails
        Get
            Dim o As New clsConnectionDetails
            o.fConnection = me_Connection
            o.fTransaction = me_Transaction
            ConnectionDetails = o
            o = Nothing
        End Get
    End Property
    ''' <summary>
    ''' Breaks each registered binding's link to its control and then empties the registry, so
    ''' BuildFormData, LoadForm and ClearForm find no bindings until SetFieldParams is called again.
    ''' </summary>
    Public Sub Detach()
        'Fullstop processing
        Dim o_Child As FormControl
        Dim de_Child As Object
        Dim de As IDictionaryEnumerator = me_FormControls.GetEnumerator

        While de.MoveNext
            de_Child = de.Current
            'Just remove the refrence to the control
            o_Child = de_Child.value
            o_Child.Control = Nothing
        End While
        de_Child = Nothing
        o_Child = Nothing
        me_FormControls.Clear()
    End Sub


    'Upped for version 0.97
    Public Sub SetFieldParams(ByRef Control As Windows.Forms.Control, ByVal DataField As String, ByVal Flags As String, ByVal Format As String, ByVal UserDescription As String)
        ' Registers a binding; later lookups find it by the control's Name, not by the control
        ' reference.
        me_FormControls.Add(Control, DataField, Flags, Format, UserDescription, "")
    End Sub
    ''' <summary>
    ''' Wraps the collected values in a Data root. For example, a TextBox bound to Title and a
    ''' ticked CheckBox bound to Active give
    ''' "&lt;Data&gt;&lt;Title&gt;…&lt;/Title&gt;&lt;Active&gt;1&lt;/Active&gt;&lt;/Data&gt;", and
    ''' with nothing registered the result is "&lt;Data&gt;&lt;/Data&gt;".
    ''' </summary>
    Public Function BuildFormData(ByRef Form As Windows.Forms.Form) As String
        Dim s As New StringBuilder("<Data>"), s_XML As String

        s.Append(p_BuildFormData(Form.Controls))

        s.Append("</Data>")

        s_XML = s.ToString
        s = Nothing

        BuildFormData = s_XML
    End Function
    'Upped for version 0.97
    Public Sub LoadForm(ByRef e_Controls As Windows.Forms.Control.ControlCollection, ByVal s_xmlData As String)

        ' Fills registered controls from XML shaped like GetData's output, recursing into every
        ' control that has children. A failure on one control, such as an unparsable date, is
        ' caught, and the loop moves on to the next control and leaves the failed one unchanged.
        Dim d1 As New Xml.XmlDocument, n1 As Xml.XmlNode, s1 As String
        Dim tp_Child As TabPage
        Dim t_Control As TabControl
        Dim gb_Child As GroupBox
        Dim l_Control As Windows.Forms.Control
        Dim o_Control As Object
        Dim oChild As FormControl
        Dim oErr As Exception
        Dim dt1 As Date

        d1.LoadXml(s_xmlData)
        ' n1 is the first child of the root. With OLE DB, GetXml puts each row in a Data element
        ' under the dataset root, so n1 is the first row; with SQL it is the first node inside the
        ' Data wrapper.
        n1 = d1.ChildNodes(0).ChildNodes(0)
        For Each l_Control In e_Controls
            Try
                If l_Control.Controls.Count > 0 Then
                    ' The recursive call reparses s_xmlData at each nesting level.
                    LoadForm(l_Control.Controls, s_xmlData)
                End If

                'Check we can find a control for it
                oChild = me_FormControls.Item(l_Control.Name)
                If Not oChild Is Nothing Then
                    'Get the value of the attribute from the node
                    Try
                        '0.99.53 support for connection strings
                        If mi_ConnectionType = AF_DAL_Main.DA_ConnectionTypes.DA_CT_OLEDB Then
                            s1 = n1.SelectSingleNode(oChild.DataField).InnerText
                        Else
                            s1 = AF_Utils.GetXMLAttribute(n1.ChildNodes(0), oChild.DataField, "", "")
                        End If
                    Catch e As Exception
                        s1 = ""
                    End Try

                    'Check for the format
                    If oChild.Format <> "" Then
                        Dim s3 As String = oChild.Format.ToUpper
                        If (s3.IndexOf("DD") > -1 Or s3.IndexOf("MM") > -1) Or s3.IndexOf("YY") > -1 Or s3.IndexOf("HH") > -1 Then
                            ' An empty or non-date value makes ToDateTime throw, and the outer
                            ' Catch absorbs it.
                            dt1 = Convert.ToDateTime(s1)
                            s1 = Format$(dt1, oChild.Format)
                        ElseIf IsNumeric(s1) Then
                            '0.99.55 - need this else if clause
                            s1 = String.Format(oChild.Format, Convert.ToDouble(s1))
                        Else
                            s1 = String.Format(oChild.Format, s1)
                        End If
                    End If

                    'Now update the control
                    If l_Control.GetType.ToString.EndsWith("TextBox") Then
                        l_Control.Text = s1
                    ElseIf l_Control.GetType.ToString.EndsWith("CheckBox") Then
                        o_Control = l_Control
                        ' The late-bound assignment converts the string to Boolean, so "1" and
                        ' "True" tick the box and "0" and "False" clear it; an empty string throws
                        ' and is absorbed.
                        o_Control.checked = s1
                    ElseIf l_Control.GetType.ToString.EndsWith("DataCombo") Then
                        o_Control = l_Control
                        ' DataCombo selects by its IDField value, mirroring ItemData in
                        ' p_BuildFormData.
                        o_Control.ScrollTo(oChild.IDField, s1)
                    ElseIf l_Control.GetType.ToString.EndsWith("DataTree") Then
                        o_Control = l_Control
                        o_Control.ValueSet(s1, True)
                    ElseIf l_Control.GetType.ToString.EndsWith("DataImage") Then
                        o_Control = l_Control
                        o_Control.SetDataBytes(s1)
                    ElseIf l_Control.GetType.ToString.EndsWith("DataWords") Then
                        o_Control = l_Control
                        o_Control.Words = s1
                    End If
                End If
            Catch oErr
            End Try
        Next
        l_Control = Nothing
        oChild = Nothing
        d1 = Nothing
        n1 = Nothing
    End Sub
    ''' <summary>
    ''' Blanks registered TextBoxes and unticks registered CheckBoxes, recursing into every control
    ''' with children; other bound control types keep their values.
    ''' </summary>
    Public Sub ClearForm(ByRef e_Controls As Windows.Forms.Control.ControlCollection)

        Dim tp_Child As TabPage
        Dim t_Control As TabControl
        Dim gb_Child As GroupBox
        Dim l_Control As Windows.Forms.Control
        Dim o_Control As Object
        Dim oChild As FormControl

        For Each l_Control In e_Controls
            If l_Control.Controls.Count > 0 Then
                ClearForm(l_Control.Controls)
            End If

            'Check we can find a control for it
            oChild = me_FormControls.Item(l_Control.Name)
            If Not oChild Is Nothing Then
                'Now update the control
                If l_Control.GetType.ToString.EndsWith("TextBox") Then
                    l_Control.Text = ""
                ElseIf l_Control.GetType.ToString.EndsWith("CheckBox") Then
                    o_Control = l_Control
                    o_Control.Checked = 0
                End If
            End If
        Next
        l_Control = Nothing
        oChild = Nothing
    End Sub
    ''' <summary>
    ''' Runs Cmd and returns XML. Without ConnectionDetails it uses GetConnection and so joins the
    ''' open class transaction if there is one; otherwise it uses the caller's connection and
    ''' transaction.
    ''' </summary>
    Protected Function GetData(ByVal Cmd As IDbCommand, Optional ByRef ConnectionDetails As clsConnectionDetails = Nothing) As String
        Dim fConnection As IDbConnection

        If ConnectionDetails Is Nothing Then
            ' Create and open a new Connection
            fConnection = GetConnection()
        Else
            fConnection = ConnectionDetails.Connection
        End If

        Try
        Cmd.Connection = fConnection
        If ConnectionDetails Is Nothing Then
            If Not me_Transaction Is Nothing Then
                Cmd.Transaction = me_Transaction
            End If
        Else
            Cmd.Transaction = ConnectionDetails.Transaction
        End If

        'Moved for version 0.97
        'Run the Select to populate the Recordset
        Select Case mi_ConnectionType
            Case AF_DAL_Main.DA_ConnectionTypes.DA_CT_SQL
            Dim rs As SqlClient.SqlDataReader

            ' For SQL only the first column of the first row is read and wrapped in Data; no rows
            ' give "<Data />".
            rs = CType(Cmd.ExecuteReader, SqlClient.SqlDataReader)
            Try

            If rs.Read Then
                GetData = "<Data>" & rs.Item(0).ToString & "</Data>"
            Else
                GetData = "<Data />"
            End If

            Finally
            rs.Close()
            End Try
            rs = Nothing
            Case AF_DAL_Main.DA_ConnectionTypes.DA_CT_OLEDB
            Dim da As OleDb.OleDbDataAdapter
            Dim ds As New DataSet()

            ' For OLE DB the whole result fills a DataSet table named Data, and GetXml returns it
            ' under the DataSet's root, with one Data element per row.
            da = New OleDb.OleDbDataAdapter
            da.SelectCommand = Cmd
            Try
                da.Fill(ds, "Data")
            Catch ex As OleDb.OleDbException
                '0.84.8
                Throw ex
            End Try
            Try
                'Now get the XML
                GetData = ds.GetXml
            Catch ex As Exception
                '0.84.8
                'Can't get data returned RS
                GetData = ""
                Throw ex
            End Try
            da = Nothing
            ds = Nothing
        End Select

        ' Leaves the command detached from the connection and transaction after a successful run.
        Cmd.Connection = Nothing
        Cmd.Transaction = Nothing

        Finally
        ' Close our connection if we made one
        ' If we've been passed a transaction, don't close the connection
        If ConnectionDetails Is Nothing AndAlso me_Connection Is Nothing Then
            fConnection.Close()
        End If
        End Try

        fConnection = Nothing

    End Function
    ''' <summary>
    ''' Runs a write command the same way as a read, on the class transaction if one is open, and
    ''' returns whatever XML the command yields.
    ''' </summary>
    Protected Function SaveData(ByVal Cmd As IDbCommand) As String

        SaveData = GetData(Cmd)
    End Function
    ''' <summary>
    ''' Adds an input parameter typed for the current provider. OLE DB binds parameters by position,
    ''' so the call order must match the placeholders; SQL Server binds by name, so Name must match
    ''' the parameter in the command text.
    ''' </summary>
    Protected Sub AddParameter(ByVal Cmd As IDbCommand, ByVal Name As String, ByVal PType As DA_DataTypes, ByVal Value As Object)

        '0.54.11
        Dim i1 As Integer
        ' i1 stays 0 for a value outside the enum, which the parameter constructors read as
        ' SqlDbType.BigInt or OleDbType.Empty.
        Select Case mi_ConnectionType
            Case AF_DAL_Main.DA_ConnectionTypes.DA_CT_SQL
            Select Case PType
                Case DA_DataTypes.DA_DataType_Byte
                i1 = SqlDbType.TinyInt
                Case DA_DataTypes.DA_DataType_Image
                i1 = SqlDbType.Image
                Case DA_DataTypes.DA_DataType_Integer
                i1 = SqlDbType.Int
                Case DA_DataTypes.DA_DataType_Single
                i1 = SqlDbType.Real
                Case DA_DataTypes.DA_DataType_VarChar
                i1 = SqlDbType.VarChar
                Case DA_DataTypes.DA_DataType_Text
                i1 = SqlDbType.Text
            End Select

            Dim o_Param As SqlClient.SqlParameter
            o_Param = New SqlClient.SqlParameter(Name, i1)
            o_Param.Direction = ParameterDirection.Input
            o_Param.Value = Value
            Cmd.Parameters.Add(o_Param)

            Case AF_DAL_Main.DA_ConnectionTypes.DA_CT_OLEDB
            Select Case PType
                Case DA_DataTypes.DA_DataType_Byte
                i1 = OleDb.OleDbType.TinyInt
                Case DA_DataTypes.DA_DataType_Image
                i1 = OleDb.OleDbType.LongVarBinary
                Case DA_DataTypes.DA_DataType_Integer
                i1 = OleDb.OleDbType.Integer
                Case DA_DataTypes.DA_DataType_Single
                i1 = OleDb.OleDbType.Single
                Case DA_DataTypes.DA_DataType_VarChar
                i1 = OleDb.OleDbType.VarChar  '.3
                Case DA_DataTypes.DA_DataType_Text
                i1 = OleDb.OleDbType.LongVarChar  '.3
            End Select

            Dim o_Param As OleDb.OleDbParameter
            o_Param = New OleDb.OleDbParameter(Name, i1)
            o_Param.Direction = ParameterDirection.Input
            o_Param.Value = Value
            Cmd.Parameters.Add(o_Param)
        End Select

    End Sub
    ''' <summary>
    ''' Returns the transaction's open connection while one is active, and otherwise a newly opened
    ''' one that the caller must close.
    ''' </summary>
    Protected Function GetConnection() As IDbConnection
        '0.99.53
        'Reuse the connection if it exists
        If me_Connection Is Nothing Then
            GetConnection = p_GetConnection()
        Else
            GetConnection = me_Connection
        End If
    End Function
    ''' <summary>
    ''' Counted begin. For example, two BeginTransaction calls followed by two CommitTransaction
    ''' calls take the count through 1, 2, 1 and 0; only the first begin opens a transaction, and
    ''' only the last commit commits it.
    ''' </summary>
    Public Sub BeginTransaction()
        Dim c As CancelEventArgs
        Dim e As EventArgs

        mi_TranCount += 1
        If mi_TranCount > 1 Then Exit Sub

        c = New CancelEventArgs
        c.Cancel = False
        RaiseEvent BeforeTransactionBegin(Me, c)
        If Not c.Cancel Then
            Try
            me_Connection = p_GetConnection()
            me_Transaction = me_Connection.BeginTransaction()
            Catch
            If Not me_Connection Is Nothing Then me_Connection.Close()
            me_Connection = Nothing
            me_Transaction = Nothing
            mi_TranCount -= 1
            Throw
            End Try
            RaiseEvent AfterTransactionBegin(Me, e)
            e = Nothing
        End If

        c = Nothing
    End Sub
    ''' <summary>
    ''' Decrements the count and commits only when it reaches zero and a transaction exists. The
    ''' Finally closes and clears the connection even if Commit throws, while AfterTransactionCommit
    ''' is raised only after a successful commit.
    ''' </summary>
    Public Sub CommitTransaction(Optional ByVal s_Params As String = "")
        Dim de As DALEventArgs

        mi_TranCount -= 1
        If mi_TranCount > 0 Then Exit Sub
        If me_Transaction Is Nothing Then Exit Sub

        de = New DALEventArgs(s_Params)
        RaiseEvent BeforeTransactionCommit(Me, de)

        Try
        me_Transaction.Commit()
        Finally
        me_Transaction = Nothing
        me_Connection.Close()
        me_Connection = Nothing
        End Try

        RaiseEvent AfterTransactionCommit(Me, de)

        de = Nothing
    End Sub
    ''' <summary>
    ''' Counts the same way as commit; the rollback happens only when the count reaches zero, after
    ''' which the connection is closed and cleared.
    ''' </summary>
    Public Sub RollbackTransaction()

        mi_TranCount -= 1
        If mi_TranCount > 0 Then Exit Sub
        If me_Transaction Is Nothing Then Exit Sub

        me_Transaction.Rollback()
        me_Transaction = Nothing
        me_Connection.Close()
        me_Connection = Nothing
    End Sub
    Protected Sub p_DebugCommand(ByVal cmd As IDbCommand)

    End Sub
End Class
