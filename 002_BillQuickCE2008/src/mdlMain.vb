''' <summary>
''' Starts the desktop program, holds the shared device-database connection, and does the shutdown
''' work after the main form closes. Main uses PrevInstance to stop a second copy, runs frmMain
''' until it closes, then closes both the device and desktop connections and offers any pending
''' update flagged in the registry. gp_OpenConnectionCE builds m_cnGlobal over m_pipe once.
''' gf_GetDataTable, gf_ExecuteNonQuery and the transfer routines call it before each use, so the
''' connection stays open between calls until Main closes it.
''' </summary>
Module mdlMain
    Public m_ConnString As String = "data Source=\My Documents\BQCEDB9.sdf"
    Public m_cnGlobal As Dallerex.DesktopSqlCe.SqlCeConnection
    Public m_pipe As Dallerex.DesktopSqlCe.Pipe
    Public objMain As frmMain
    Public SentToTE, SentToEL As Boolean
    'device stopwatch: "ON", "PAUSE" or "STOP"; gtmrTempHrs counts seconds
    Public gbTmrSTATE As String = "STOP"
    Public gbTmrStartTime, gbTmrStopTime As Date
    Public gtmrTempHrs As Double
    Public gs_StartTimeInMin, gs_EndTimeInMin As String

    Public Const SM_REMOTESESSION As Long = &H1000
    Declare Function GetSystemMetrics Lib "User32" _
            (ByVal metric As Int32) As Int64

    Sub Main()
        Application.EnableVisualStyles()
        ' PrevInstance returns True when another process with the same name is running, so the
        ' second copy exits before it creates a form.
        If PrevInstance() = True Then Exit Sub

        If objMain Is Nothing Then
            objMain = New frmMain()
        End If
        gs_AppPath = Application.StartupPath

        ' Application.Run blocks until the main form closes, so everything below runs at shutdown.
        Application.Run(objMain)

        ' Errors are ignored from here on, so a failed close cannot stop the update prompt or
        ' Application.Exit.
        On Error Resume Next
        gp_OpenConnectionCE(False)
        gp_cnGlobal(False)

        Dim strSubkey As String = "Software\BRINOMEX\CE08"
        Dim strEntry As String = "RunUpdate"
        ' A value of "1" marks a downloaded update, and the default "0" covers a missing entry.
        If gf_GetfromReg(strSubkey, strEntry, "0") = "1" Then
            If MsgBox("Would you like to install the recently downloaded update?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Question") = MsgBoxResult.Yes Then
                ' Shell does not wait for the updater. The flag is reset only after a Yes, so
                ' answering No brings the prompt back at the next exit.
                Shell(gs_AppPath & "\CEUpdate.exe", vbMaximizedFocus, False)
                gp_WritetoReg(strSubkey, strEntry, "0")
            End If
        End If
        Application.Exit()
    End Sub

    ' Purpose: opens (True) or closes (False) m_cnGlobal, the device database over m_pipe; True on success
    Public Function gp_OpenConnectionCE(ByVal OpenCnFlag As Boolean) As Boolean
        Try
            If OpenCnFlag Then
                ' The connection object is built once and reused, and later calls reopen it only
                ' when it is closed.
                If m_cnGlobal Is Nothing Then
                    m_cnGlobal = New Dallerex.DesktopSqlCe.SqlCeConnection(New Dallerex.DesktopSqlCe.SqlCeDatabase(m_pipe))
                    m_cnGlobal.ConnectionString = m_ConnString
                End If
                If m_cnGlobal.State = ConnectionState.Closed Then m_cnGlobal.Open()
            ElseIf Not m_cnGlobal Is Nothing Then
                If m_cnGlobal.State <> ConnectionState.Closed Then m_cnGlobal.Close()
            End If
            gp_OpenConnectionCE = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "gp_OpenConnectionCE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            gp_OpenConnectionCE = False
        End Try
    End Function

    ' Purpose: runs a query on the device database; Nothing on failure
    Public Function gf_GetDataTable(ByVal ps_SQL As String) As DataTable
        Dim ldt_Table As New DataTable
        Try
            ' The connection is left open after the fill, so later calls reuse it without
            ' reopening.
            gp_OpenConnectionCE(True)
            Dim lda_Adapter As New Dallerex.DesktopSqlCe.SqlCeDataAdapter(ps_SQL, m_cnGlobal)
            lda_Adapter.Fill(ldt_Table)
            gf_GetDataTable = ldt_Table
        Catch ex As Exception
            MessageBox.Show(ex.Message, "gf_GetDataTable", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            gf_GetDataTable = Nothing
        End Try
    End Function

    ' Purpose: runs a statement on the device database and returns the rows affected
    Public Function gf_ExecuteNonQuery(ByVal ps_SQL As String) As Integer
        Dim lcmd_Command As New Dallerex.DesktopSqlCe.SqlCeCommand
        ' Unlike the other helpers there is no Try, so a failed statement raises to the caller.
        gp_OpenConnectionCE(True)
        lcmd_Command.Connection = m_cnGlobal
        lcmd_Command.CommandText = ps_SQL
        gf_ExecuteNonQuery = lcmd_Command.ExecuteNonQuery()
        lcmd_Command.Dispose()
    End Function

    ''' <summary>
    ''' Returns True when another process with this program's name is running. Any exception leaves
    ''' the function's default False, so start-up goes on.
    ''' </summary>
    Function PrevInstance() As Boolean
        Try
            Select Case Environment.OSVersion.Platform
                Case System.PlatformID.Win32Windows
                    Dim osMinorVersion As Integer = Environment.OSVersion.Version.Minor
                    ' On the Win32Windows platform, minor versions 0, 10 and 90 are Windows 95, 98
                    ' and Me, and these are checked by process name alone, without the
                    ' remote-session test.
                    If osMinorVersion = 0 OrElse osMinorVersion = 10 OrElse osMinorVersion = 90 Then
                        If System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName).Length > 1 Then
                            Return True
                        Else
                            Return False
                        End If
                    End If
            End Select
            ' A nonzero metric means a remote desktop session, where another session's copy can
            ' share the process name, so a second copy is allowed.
            If GetSystemMetrics(SM_REMOTESESSION) Then
                Return False 'remote session so return no previous instance
            End If
            If System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName).Length > 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        End Try
    End Function


End Module
