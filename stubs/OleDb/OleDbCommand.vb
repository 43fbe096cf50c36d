' Stand-in for System.Data.OleDb.OleDbCommand, which Mono does not implement: runs the command's
' SQL on the connection's SQLite database, with the OLE DB positional ? parameters bound in the
' order they were added (their names are not used). Errors surface as OleDbException.
' Jet SQL that SQLite would reject is rewritten first; the program's SQL needs one such rewrite:
' a Jet #date# literal becomes the text form that the stand-in stores dates in.
Imports System.Data.Common
Imports System.Globalization
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbCommand
        Inherits DbCommand

        Private m_CommandText As String = ""
        Private m_CommandTimeout As Integer = 30
        Private m_CommandType As CommandType = CommandType.Text
        Private m_Connection As OleDbConnection
        Private m_Transaction As DbTransaction
        Private m_UpdatedRowSource As UpdateRowSource = UpdateRowSource.Both
        Private ReadOnly m_Parameters As New OleDbParameterCollection()

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String)
            m_CommandText = cmdText
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            m_CommandText = cmdText
            m_Connection = connection
        End Sub

        Public Overrides Property CommandText() As String
            Get
                Return m_CommandText
            End Get
            Set(ByVal value As String)
                m_CommandText = If(value, "")
            End Set
        End Property

        Public Overrides Property CommandTimeout() As Integer
            Get
                Return m_CommandTimeout
            End Get
            Set(ByVal value As Integer)
                ' A negative timeout is stored as given in this stub, where System.Data.OleDb
                ' throws ArgumentException; the value only reaches the SQLite command when it
                ' runs.
                m_CommandTimeout = value
            End Set
        End Property

        Public Overrides Property CommandType() As CommandType
            Get
                Return m_CommandType
            End Get
            Set(ByVal value As CommandType)
                ' Any value is kept and never read, so StoredProcedure or TableDirect text still
                ' runs as plain SQL, unlike System.Data.OleDb, which builds a procedure call or
                ' table read from it.
                m_CommandType = value
            End Set
        End Property

        Public Shadows Property Connection() As OleDbConnection
            Get
                Return m_Connection
            End Get
            Set(ByVal value As OleDbConnection)
                m_Connection = value
            End Set
        End Property

        Protected Overrides Property DbConnection() As DbConnection
            Get
                Return m_Connection
            End Get
            Set(ByVal value As DbConnection)
                m_Connection = CType(value, OleDbConnection)
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters() As OleDbParameterCollection
            Get
                Return m_Parameters
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection() As DbParameterCollection
            Get
                Return m_Parameters
            End Get
        End Property

        Protected Overrides Property DbTransaction() As DbTransaction
            Get
                Return m_Transaction
            End Get
            Set(ByVal value As DbTransaction)
                m_Transaction = value
            End Set
        End Property

        ''' <summary>
        ''' An auto property that starts False in this stub, where System.Data.OleDb's command
        ''' starts with DesignTimeVisible True.
        ''' </summary>
        Public Overrides Property DesignTimeVisible() As Boolean

        Public Overrides Property UpdatedRowSource() As UpdateRowSource
            Get
                Return m_UpdatedRowSource
            End Get
            Set(ByVal value As UpdateRowSource)
                m_UpdatedRowSource = value
            End Set
        End Property

        ' Statements run to their end inside Execute*, so there is never one left to cancel.
        Public Overrides Sub Cancel()
        End Sub

        ''' <summary>
        ''' Does nothing and checks no connection in this stub, unlike System.Data.OleDb, which
        ''' throws when the connection is not open and otherwise prepares the statement on the
        ''' provider.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OleDbParameter()
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Using lc_Command As SqliteCommand = fp_SqliteCommand("ExecuteNonQuery")
                Try
                    Return lc_Command.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw New OleDbException(ex)
                End Try
            End Using
        End Function

        ' The first column of the first row; Nothing when there is no row.
        Public Overrides Function ExecuteScalar() As Object
            Using lr_Reader As OleDbDataReader = ExecuteReader()
                If lr_Reader.FieldCount > 0 AndAlso lr_Reader.Read() Then Return lr_Reader.GetValue(0)
                Return Nothing
            End Using
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
            Dim lc_Command As SqliteCommand = fp_SqliteCommand("ExecuteReader")
            Try
                Return New OleDbDataReader(lc_Command.ExecuteReader(behavior), m_Connection.IsJet, m_CommandText)
            Catch ex As SqliteException
                lc_Command.Dispose()
                Throw New OleDbException(ex)
            End Try
        End Function

        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Return ExecuteReader(behavior)
        End Function

        Private Function fp_SqliteCommand(ByVal ps_Method As String) As SqliteCommand
            If m_Connection Is Nothing Then Throw New InvalidOperationException(ps_Method & ": Connection property has not been initialized.")
            If m_Connection.State <> ConnectionState.Open Then Throw New InvalidOperationException(ps_Method & " requires an open and available Connection. The connection's current state is closed.")
            If m_CommandText.Trim() = "" Then Throw New InvalidOperationException(ps_Method & ": CommandText property has not been initialized")
            Dim lc_Command As SqliteCommand = m_Connection.m_Sqlite.CreateCommand()
            lc_Command.CommandText = If(m_Connection.IsJet, gf_JetToSqlite(m_CommandText), m_CommandText)
            lc_Command.CommandTimeout = m_CommandTimeout
            For Each lp_Parameter As OleDbParameter In m_Parameters
                If lp_Parameter.Value Is Nothing Then Throw New OleDbException("Parameter ?_" & (lc_Command.Parameters.Count + 1) & " has no default value.", OleDbException.DB_E_ERRORSINCOMMAND)
                lc_Command.Parameters.Add(New SqliteParameter() With {.Value = lp_Parameter.Value})
            Next
            Return lc_Command
        End Function

        ' Jet's #date# literal (outside quotes; read in the current culture, the one the program
        ' writes Now() into it with) becomes a quoted date in the text form that Mono.Data.Sqlite
        ' stores DateTime values in, so both compare alike.
        Private Shared Function gf_JetToSqlite(ByVal ps_Sql As String) As String
            Dim ls_Sql As New Text.StringBuilder()
            Dim lc_Quote As Char = Nothing
            Dim li_Index As Integer = 0
            While li_Index < ps_Sql.Length
                Dim lc_Char As Char = ps_Sql(li_Index)
                Dim li_End As Integer = If(lc_Char = "#"c AndAlso lc_Quote = Nothing, ps_Sql.IndexOf("#"c, li_Index + 1), -1)
                Dim ld_Date As Date
                If li_End > 0 AndAlso Date.TryParse(ps_Sql.Substring(li_Index + 1, li_End - li_Index - 1), CultureInfo.CurrentCulture, DateTimeStyles.None, ld_Date) Then
                    ls_Sql.Append("'" & ld_Date.ToString("yyyy-MM-dd HH:mm:ss.FFFFFFF", CultureInfo.InvariantCulture) & "'")
                    li_Index = li_End + 1
                    Continue While
                End If
                If lc_Quote = Nothing AndAlso (lc_Char = "'"c OrElse lc_Char = """"c OrElse lc_Char = "["c) Then
                    lc_Quote = If(lc_Char = "["c, "]"c, lc_Char)
                ElseIf lc_Char = lc_Quote Then
                    lc_Quote = Nothing
                End If
                ls_Sql.Append(lc_Char)
                li_Index += 1
            End While
            Return ls_Sql.ToString()
        End Function
    End Class

End Namespace
