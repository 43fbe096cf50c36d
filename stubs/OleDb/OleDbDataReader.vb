' Stand-in for System.Data.OleDb.OleDbDataReader, which Mono does not implement: reads the rows of
' an OleDbCommand from SQLite. Values come typed by the columns' declared types (see
' desktop-schema.sql). Like Jet, a Jet connection names result columns that share a name by the
' text written in the select list, such as "Employee_1.EmpBillRate".
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly m_Reader As SqliteDataReader
        Private ReadOnly m_Names As String()

        ''' <summary>
        ''' Column names are fixed here from the first result set, and NextResult does not refresh
        ''' them, unlike the OLE DB reader, so GetName, GetOrdinal and FieldCount keep describing
        ''' the first result. With a Jet connection, only names that occur more than once (ignoring
        ''' case) are replaced by their select-list text. That happens only when the parsed list has
        ''' one item per column, so SELECT * or a list that splits differently keeps SQLite's names.
        ''' </summary>
        Friend Sub New(ByVal pr_Reader As SqliteDataReader, ByVal pb_Jet As Boolean, ByVal ps_Sql As String)
            m_Reader = pr_Reader
            ReDim m_Names(m_Reader.FieldCount - 1)
            ' SQLite tells apart equal names out of a subquery with a suffix such as ":1".
            For li_Column As Integer = 0 To m_Names.Length - 1
                m_Names(li_Column) = Text.RegularExpressions.Regex.Replace(m_Reader.GetName(li_Column), ":\d+$", "")
            Next
            If Not pb_Jet Then Exit Sub
            Dim ls_Items As List(Of String) = fp_SelectList(ps_Sql)
            If ls_Items.Count <> m_Names.Length Then Exit Sub
            Dim ls_Given As String() = CType(m_Names.Clone(), String())
            For li_Column As Integer = 0 To m_Names.Length - 1
                If Array.FindAll(ls_Given, Function(ls_Name) String.Equals(ls_Name, ls_Given(li_Column), StringComparison.OrdinalIgnoreCase)).Length > 1 Then m_Names(li_Column) = ls_Items(li_Column)
            Next
        End Sub

        ' The items of the first select list in the statement, as written.
        Private Shared Function fp_SelectList(ByVal ps_Sql As String) As List(Of String)
            Dim ls_Items As New List(Of String)()
            Dim lm_Select As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(ps_Sql, "^\s*SELECT\s+(DISTINCT\s+)?", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If Not lm_Select.Success Then Return ls_Items
            Dim li_Start As Integer = lm_Select.Length
            Dim li_Depth As Integer = 0
            Dim lb_Quoted As Boolean = False
            For li_Index As Integer = li_Start To ps_Sql.Length - 1
                Dim lc_Char As Char = ps_Sql(li_Index)
                If lc_Char = "'"c Then lb_Quoted = Not lb_Quoted
                If lb_Quoted Then Continue For
                If lc_Char = "("c Then li_Depth += 1
                If lc_Char = ")"c Then li_Depth -= 1
                Dim lb_From As Boolean = Char.IsWhiteSpace(lc_Char) AndAlso Text.RegularExpressions.Regex.IsMatch(ps_Sql.Substring(li_Index), "^\sFROM\s", Text.RegularExpressions.RegexOptions.IgnoreCase)
                If li_Depth = 0 AndAlso (lc_Char = ","c OrElse lb_From) Then
                    ls_Items.Add(ps_Sql.Substring(li_Start, li_Index - li_Start).Trim())
                    li_Start = li_Index + 1
                    If lb_From Then Exit For
                End If
            Next
            Return ls_Items
        End Function

        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return m_Names(ordinal)
        End Function

        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Dim li_Column As Integer = Array.IndexOf(m_Names, name)
            If li_Column < 0 Then li_Column = Array.FindIndex(m_Names, Function(ls_Name) String.Equals(ls_Name, name, StringComparison.OrdinalIgnoreCase))
            If li_Column < 0 Then Throw New IndexOutOfRangeException(name)
            Return li_Column
        End Function

        Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function Read() As Boolean
            Try
                Return m_Reader.Read()
            Catch ex As SqliteException
                Throw New OleDbException(ex)
            End Try
        End Function

        Public Overrides Function NextResult() As Boolean
            Try
                Return m_Reader.NextResult()
            Catch ex As SqliteException
                Throw New OleDbException(ex)
            End Try
        End Function

        Public Overrides Sub Close()
            m_Reader.Close()
        End Sub

        Public Overrides ReadOnly Property IsClosed() As Boolean
            Get
                Return m_Reader.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows() As Boolean
            Get
                Return m_Reader.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount() As Integer
            Get
                Return m_Names.Length
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected() As Integer
            Get
                Return m_Reader.RecordsAffected
            End Get
        End Property

        Public Overrides ReadOnly Property Depth() As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' The schema table is SQLite's own, so its ColumnName values are SQLite's names rather
        ''' than the adjusted ones GetName returns, and its columns follow SQLite rather than OLE
        ''' DB.
        ''' </summary>
        Public Overrides Function GetSchemaTable() As DataTable
            Return m_Reader.GetSchemaTable()
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            Return m_Reader.GetValue(ordinal)
        End Function

        Public Overrides Function GetValues(ByVal values As Object()) As Integer
            Dim li_Count As Integer = Math.Min(values.Length, FieldCount)
            For li_Column As Integer = 0 To li_Count - 1
                values(li_Column) = GetValue(li_Column)
            Next
            Return li_Count
        End Function

        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return m_Reader.IsDBNull(ordinal)
        End Function

        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Return m_Reader.GetFieldType(ordinal)
        End Function

        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Return m_Reader.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return m_Reader.GetBoolean(ordinal)
        End Function

        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return m_Reader.GetByte(ordinal)
        End Function

        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer As Byte(), ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return m_Reader.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return m_Reader.GetChar(ordinal)
        End Function

        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer As Char(), ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return m_Reader.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
            Return m_Reader.GetDateTime(ordinal)
        End Function

        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return m_Reader.GetDecimal(ordinal)
        End Function

        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return m_Reader.GetDouble(ordinal)
        End Function

        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return m_Reader.GetFloat(ordinal)
        End Function

        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return m_Reader.GetGuid(ordinal)
        End Function

        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return m_Reader.GetInt16(ordinal)
        End Function

        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return m_Reader.GetInt32(ordinal)
        End Function

        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return m_Reader.GetInt64(ordinal)
        End Function

        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return m_Reader.GetString(ordinal)
        End Function
    End Class

End Namespace
