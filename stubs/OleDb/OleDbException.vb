' Stand-in for System.Data.OleDb.OleDbException, which Mono does not implement: an error of the
' stand-in's SQLite database, carrying SQLite's message and an OLE DB error code as ErrorCode.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbException
        Inherits DbException

        Friend Const DB_E_ERRORSINCOMMAND As Integer = &H80040E14

        Friend Sub New(ByVal message As String, ByVal errorCode As Integer)
            MyBase.New(message)
            HResult = errorCode
        End Sub

        ' SQLite's message without its first line, which only names the kind of error.
        Friend Sub New(ByVal inner As SqliteException, Optional ByVal errorCode As Integer = DB_E_ERRORSINCOMMAND)
            MyBase.New(inner.Message.Substring(inner.Message.IndexOf(vbLf) + 1).Trim(), inner)
            HResult = errorCode
        End Sub
    End Class

End Namespace
