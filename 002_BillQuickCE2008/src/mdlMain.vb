Module mdlMain
    Public m_ConnString As String = "data Source=\My Documents\BQCEDB9.sdf"
    Public m_cnGlobal As Dallerex.DesktopSqlCe.SqlCeConnection
    Public m_pipe As Dallerex.DesktopSqlCe.Pipe
    Public objMain As frmMain

    Public Const SM_REMOTESESSION As Long = &H1000
    Declare Function GetSystemMetrics Lib "User32" _
            (ByVal metric As Int32) As Int64

    Sub Main()
        Application.EnableVisualStyles()
        If PrevInstance() = True Then Exit Sub

        If objMain Is Nothing Then
            objMain = New frmMain()
        End If
        gs_AppPath = Application.ExecutablePath.Substring(0, Application.ExecutablePath.LastIndexOf("\"))

        Application.Run(objMain)

        On Error Resume Next
        gp_OpenConnectionCE(False)
        gp_cnGlobal(False)

        Dim strSubkey As String = "Software\BRINOMEX\CE08"
        Dim strEntry As String = "RunUpdate"
        If gf_GetfromReg(strSubkey, strEntry, "0") = "1" Then
            If MsgBox("Would you like to install the recently downloaded update?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Question") = MsgBoxResult.Yes Then
                Shell(gs_AppPath & "\CEUpdate.exe", vbMaximizedFocus, False)
                strSubkey = "Software\BRINOMEX\CE08"
                strEntry = "RunUpdate"
                gp_WritetoReg(strSubkey, strEntry, "0")
            End If
        End If
        Application.Exit()
    End Sub

    Function PrevInstance() As Boolean
        Try
            Select Case Environment.OSVersion.Platform
                Case System.PlatformID.Win32Windows
                    Dim osMinorVersion As Integer = Environment.OSVersion.Version.Minor
                    If osMinorVersion = 0 OrElse osMinorVersion = 10 OrElse osMinorVersion = 90 Then
                        If System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName).Length > 1 Then
                            Return True
                        Else
                            Return False
                        End If
                    End If
            End Select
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
