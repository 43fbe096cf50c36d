' Stand-in for System.Data.OleDb.OleDbConnection (and OleDbSchemaGuid), which Mono does not
' implement, for the two OLE DB providers that the program names: its desktop database lives in
' SQLite files, reached through Mono.Data.Sqlite.
'   Provider=Microsoft.Jet.OLEDB.4.0: Data Source is the path of a SQLite file (a Windows path has
'   its backslashes turned into slashes).
'   Provider=SQLOLEDB or SQLNCLI: Data Source names a server, the folder of that name in the folder
'   named by the environment variable BQ_SQLSERVER_DIR (default $HOME/BQSQLServer); each catalog of
'   the server is the file <catalog>.db in it. An empty Initial Catalog opens the server alone.
' Passwords, user IDs and Integrated Security are accepted and not checked.
Imports System.Data.Common
Imports System.IO
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbConnection
        Inherits DbConnection

        Friend Const E_FAIL As Integer = &H80004005
        Friend Const DB_SEC_E_AUTH_FAILED As Integer = &H80040E4D
        Private Const CATALOG_EXTENSION As String = ".db"

        Private m_ConnectionString As String = ""
        Private m_Provider As String = ""
        Private m_DataSource As String = ""
        Private m_Catalog As String = ""
        Friend m_Sqlite As SqliteConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString() As String
            Get
                Return m_ConnectionString
            End Get
            Set(ByVal value As String)
                If m_Sqlite IsNot Nothing Then Throw New InvalidOperationException("Not allowed to change the 'ConnectionString' property. The connection's current state is open.")
                m_ConnectionString = If(value, "")
                m_Provider = ""
                m_DataSource = ""
                m_Catalog = ""
                ' Splits on every semicolon, even one inside quotes, and silently skips pieces
                ' without '=', where System.Data.OleDb honours quoted values and throws
                ' ArgumentException on a malformed connection string.
                For Each ls_Pair As String In m_ConnectionString.Split(";"c)
                    Dim li_Equals As Integer = ls_Pair.IndexOf("="c)
                    If li_Equals < 0 Then Continue For
                    Dim ls_Value As String = ls_Pair.Substring(li_Equals + 1).Trim().Trim(""""c)
                    Select Case ls_Pair.Substring(0, li_Equals).Trim().ToLowerInvariant()
                        Case "provider"
                            m_Provider = ls_Value
                        Case "data source", "server"
                            m_DataSource = ls_Value
                        Case "initial catalog", "database"
                            m_Catalog = ls_Value
                    End Select
                Next
            End Set
        End Property

        Friend ReadOnly Property IsJet() As Boolean
            Get
                Return m_Provider.StartsWith("Microsoft.Jet.OLEDB", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        Private ReadOnly Property IsSqlServer() As Boolean
            Get
                Return m_Provider.StartsWith("SQLOLEDB", StringComparison.OrdinalIgnoreCase) OrElse m_Provider.StartsWith("SQLNCLI", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        ' The folder that stands for the server named in Data Source.
        Private ReadOnly Property ServerFolder() As String
            Get
                Dim ls_Root As String = Environment.GetEnvironmentVariable("BQ_SQLSERVER_DIR")
                If String.IsNullOrEmpty(ls_Root) Then ls_Root = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "BQSQLServer")
                Return Path.Combine(ls_Root, m_DataSource.Replace("\"c, "/"c))
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource() As String
            Get
                Return m_DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property Database() As String
            Get
                Return m_Catalog
            End Get
        End Property

        Public Overrides ReadOnly Property State() As ConnectionState
            Get
                Return If(m_Sqlite Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        ' The version of the database engine that the provider stands for: Jet 4.0, or a SQL
        ' Server 2005 for SQLOLEDB.
        Public Overrides ReadOnly Property ServerVersion() As String
            Get
                If m_Sqlite Is Nothing Then Throw New InvalidOperationException("Invalid operation. The connection is closed.")
                Return If(IsJet, "04.00.0000", "09.00.1399")
            End Get
        End Property

        Public Overrides Sub Open()
            Dim ls_File As String
            If m_ConnectionString = "" Then Throw New InvalidOperationException("The ConnectionString property has not been initialized.")
            If m_Sqlite IsNot Nothing Then Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            If IsJet Then
                ls_File = m_DataSource.Replace("\"c, "/"c)
                If Not File.Exists(ls_File) Then Throw New OleDbException("Could not find file '" & m_DataSource & "'.", E_FAIL)
            ElseIf IsSqlServer Then
                If Not Directory.Exists(ServerFolder) Then Throw New OleDbException("[DBNETLIB][ConnectionOpen (Connect()).]SQL Server does not exist or access denied.", E_FAIL)
                If m_Catalog = "" Then
                    ls_File = ":memory:"
                Else
                    ls_File = fp_CatalogFile(m_Catalog)
                    If ls_File Is Nothing Then Throw New OleDbException("Cannot open database """ & m_Catalog & """ requested by the login. The login failed.", DB_SEC_E_AUTH_FAILED)
                End If
            ElseIf m_Provider = "" Then
                Throw New ArgumentException("An OLE DB Provider was not specified in the ConnectionString.  An example would be, 'Provider=SQLOLEDB;'.")
            Else
                Throw New InvalidOperationException("The '" & m_Provider & "' provider is not registered on the local machine.")
            End If
            ' The connection becomes open without a StateChange event, and Close raises none
            ' either, unlike System.Data.OleDb, which raises StateChange on both.
            m_Sqlite = fp_OpenFile(ls_File)
        End Sub

        ' The file of a catalog, its name matched without regard to case as the server matches it;
        ' Nothing when the server has no such catalog.
        Private Function fp_CatalogFile(ByVal ps_Catalog As String) As String
            For Each ls_File As String In Directory.GetFiles(ServerFolder, "*" & CATALOG_EXTENSION)
                If String.Equals(Path.GetFileNameWithoutExtension(ls_File), ps_Catalog, StringComparison.OrdinalIgnoreCase) Then Return ls_File
            Next
            Return Nothing
        End Function

        ' Opens an existing SQLite file, GUIDs kept as text; a file that is no database fails here, as the
        ' provider's Open does.
        Private Shared Function fp_OpenFile(ByVal ps_File As String) As SqliteConnection
            Dim lc_Sqlite As New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = ps_File, .BinaryGUID = False, .FailIfMissing = True}.ConnectionString)
            Try
                lc_Sqlite.Open()
                Using lc_Check As SqliteCommand = lc_Sqlite.CreateCommand()
                    lc_Check.CommandText = "SELECT COUNT(*) FROM sqlite_master"
                    lc_Check.ExecuteScalar()
                End Using
            Catch ex As SqliteException
                lc_Sqlite.Dispose()
                Throw New OleDbException(ex, E_FAIL)
            End Try
            Return lc_Sqlite
        End Function

        Public Overrides Sub Close()
            If m_Sqlite Is Nothing Then Exit Sub
            m_Sqlite.Dispose()
            m_Sqlite = Nothing
        End Sub

        ''' <summary>
        ''' Always throws in this stub, where System.Data.OleDb switches the open connection to the
        ''' named catalog.
        ''' </summary>
        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Throw New NotSupportedException()
        End Sub

        ''' <summary>
        ''' Always throws, so BeginTransaction cannot be used on this connection, unlike
        ''' System.Data.OleDb, which starts a provider transaction.
        ''' </summary>
        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            Throw New NotSupportedException()
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OleDbCommand("", Me)
        End Function

        ' Catalogs: the catalogs of the server (CATALOG_NAME). Tables: the tables and views of a
        ' catalog (restrictions: catalog, schema, table name, table type).
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            Dim lt_Schema As New DataTable()
            If m_Sqlite Is Nothing Then Throw New InvalidOperationException("GetOleDbSchemaTable requires an open and available Connection. The connection's current state is closed.")
            If schema = OleDbSchemaGuid.Catalogs Then
                lt_Schema.TableName = "Catalogs"
                lt_Schema.Columns.Add("CATALOG_NAME", GetType(String))
                lt_Schema.Columns.Add("DESCRIPTION", GetType(String))
                If Not IsSqlServer Then Return lt_Schema
                Dim ls_Files As String() = Directory.GetFiles(ServerFolder, "*" & CATALOG_EXTENSION)
                Array.Sort(ls_Files, StringComparer.OrdinalIgnoreCase)
                For Each ls_File As String In ls_Files
                    If fp_Matches(restrictions, 0, Path.GetFileNameWithoutExtension(ls_File)) Then lt_Schema.Rows.Add(Path.GetFileNameWithoutExtension(ls_File), DBNull.Value)
                Next
            ElseIf schema = OleDbSchemaGuid.Tables Then
                lt_Schema.TableName = "Tables"
                ' Only these five columns; System.Data.OleDb's Tables rowset also has TABLE_GUID,
                ' TABLE_PROPID, DATE_CREATED and DATE_MODIFIED.
                lt_Schema.Columns.Add("TABLE_CATALOG", GetType(String))
                lt_Schema.Columns.Add("TABLE_SCHEMA", GetType(String))
                lt_Schema.Columns.Add("TABLE_NAME", GetType(String))
                lt_Schema.Columns.Add("TABLE_TYPE", GetType(String))
                lt_Schema.Columns.Add("DESCRIPTION", GetType(String))
                Dim lc_Sqlite As SqliteConnection = m_Sqlite
                Dim ls_Catalog As String = m_Catalog
                If IsSqlServer AndAlso fp_Restriction(restrictions, 0) IsNot Nothing Then
                    Dim ls_File As String = fp_CatalogFile(fp_Restriction(restrictions, 0))
                    If ls_File Is Nothing Then Return lt_Schema
                    ls_Catalog = Path.GetFileNameWithoutExtension(ls_File)
                    lc_Sqlite = fp_OpenFile(ls_File)
                End If
                Try
                    Using lc_Tables As SqliteCommand = lc_Sqlite.CreateCommand()
                        lc_Tables.CommandText = "SELECT name, upper(type) FROM sqlite_master WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite%' ORDER BY name"
                        Using lr_Tables As SqliteDataReader = lc_Tables.ExecuteReader()
                            While lr_Tables.Read()
                                ' The schema restriction at index 1 is never checked here, while
                                ' System.Data.OleDb filters rows on it.
                                If fp_Matches(restrictions, 2, lr_Tables.GetString(0)) AndAlso fp_Matches(restrictions, 3, lr_Tables.GetString(1)) Then
                                    lt_Schema.Rows.Add(If(IsJet, Nothing, ls_Catalog), If(IsJet, Nothing, "dbo"), lr_Tables.GetString(0), lr_Tables.GetString(1), Nothing)
                                End If
                            End While
                        End Using
                    End Using
                Finally
                    If lc_Sqlite IsNot m_Sqlite Then lc_Sqlite.Dispose()
                End Try
            Else
                ' Only Catalogs and Tables are served; System.Data.OleDb also answers other
                ' schemas such as Columns, Indexes and Procedures when the provider supports them.
                Throw New ArgumentException("The " & schema.ToString() & " OleDbSchemaGuid is not a supported schema by the '" & m_Provider & "' provider.")
            End If
            Return lt_Schema
        End Function

        Private Shared Function fp_Restriction(ByVal restrictions As Object(), ByVal pi_Index As Integer) As String
            If restrictions Is Nothing OrElse restrictions.Length <= pi_Index OrElse restrictions(pi_Index) Is Nothing OrElse IsDBNull(restrictions(pi_Index)) Then Return Nothing
            Return restrictions(pi_Index).ToString()
        End Function

        ' Names on both kinds of server compare without regard to case.
        Private Shared Function fp_Matches(ByVal restrictions As Object(), ByVal pi_Index As Integer, ByVal ps_Value As String) As Boolean
            Dim ls_Restriction As String = fp_Restriction(restrictions, pi_Index)
            Return ls_Restriction Is Nothing OrElse String.Equals(ls_Restriction, ps_Value, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Catalogs As New Guid("c8b52211-5cf3-11ce-ade5-00aa0044773d")
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
    End Class

End Namespace
