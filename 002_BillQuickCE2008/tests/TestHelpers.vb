' Helpers that the test classes of this assembly share: a job run as a user at the screen, a file
' under stubs/, and the device database made through 001.
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Dallerex.DesktopSqlCe

Public Module TestHelpers

    ''' <summary>Runs p_Job on an STA thread of its own as a user at the screen: each message box that
    ''' opens is noted (its text, or "caption: text" with pb_Caption) and answered (closed) by one timer,
    ''' and each other open window is handed to p_Window by another timer (so that message boxes that
    ''' p_Window brings up are answered too). A failure of p_Job or p_Window is thrown here.</summary>
    Public Function gf_AsUser(ByVal p_Job As Action, Optional ByVal p_Window As Action(Of Form) = Nothing,
                              Optional ByVal pb_Caption As Boolean = False) As List(Of String)
        Dim ls_Messages As New List(Of String)
        Dim lex_Failure As Exception = Nothing
        Dim lb_InWindow As Boolean
        Dim lth_User As New Thread(
            Sub()
                Dim ltmr_Messages As New System.Windows.Forms.Timer With {.Interval = 100}
                Dim ltmr_Windows As New System.Windows.Forms.Timer With {.Interval = 300}
                AddHandler ltmr_Messages.Tick,
                    Sub()
                        For Each lfrm_Open As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso f.GetType().Name = "MessageBoxForm").ToList()
                            Dim ls_Text As String = lfrm_Open.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(lfrm_Open)
                            ls_Messages.Add(If(pb_Caption, lfrm_Open.Text & ": " & ls_Text, ls_Text))
                            lfrm_Open.Close()
                        Next
                    End Sub
                AddHandler ltmr_Windows.Tick,
                    Sub()
                        If lb_InWindow OrElse p_Window Is Nothing Then Exit Sub
                        lb_InWindow = True
                        Try
                            For Each lfrm_Open As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso f.GetType().Name <> "MessageBoxForm").ToList()
                                p_Window(lfrm_Open)
                            Next
                        Catch ex As Exception
                            lex_Failure = ex
                        End Try
                        lb_InWindow = False
                    End Sub
                ltmr_Messages.Start()
                ltmr_Windows.Start()
                Try
                    p_Job()
                Catch ex As Exception
                    lex_Failure = ex
                End Try
                ltmr_Messages.Stop()
                ltmr_Windows.Stop()
            End Sub)
        lth_User.SetApartmentState(ApartmentState.STA)
        lth_User.Start()
        Assert.True(lth_User.Join(60000), "the job did not end")
        If lex_Failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(lex_Failure).Throw()
        Return ls_Messages
    End Function

    ''' <summary>A file under stubs/, found from the test assembly's folder upwards.</summary>
    Public Function gf_Stub(ByVal ps_Name As String) As String
        Dim ls_Dir As String = Path.GetDirectoryName(GetType(TestHelpers).Assembly.Location)
        Do Until Directory.Exists(Path.Combine(ls_Dir, "stubs"))
            ls_Dir = Path.GetDirectoryName(ls_Dir.TrimEnd("/"c))
        Loop
        Return Path.Combine(ls_Dir, "stubs", ps_Name)
    End Function

    ''' <summary>Creates the device database \My Documents\BQCEDB9.sdf in $DSSCE_DEVICE_DIR through
    ''' 001 on a pipe of its own: SqlCeDatabase.Create, then each statement of device-schema.sql and of ps_Rows.</summary>
    Public Sub gp_CreateDevice(ByVal ps_Rows As String)
        Using l_Pipe As New Pipe()
            l_Pipe.OpenRAPI()
            Dim l_Db As New SqlCeDatabase(l_Pipe, "\My Documents\BQCEDB9.sdf")
            Assert.True(l_Db.Create(False), "device database not created")
            Dim l_Cn As New SqlCeConnection(l_Db)
            For Each ls_Sql As String In (File.ReadAllText(gf_Stub("dssce/device-schema.sql")) & ps_Rows).Split(";"c)
                If ls_Sql.Trim() <> "" Then
                    Using l_Cmd As New SqlCeCommand(ls_Sql, l_Cn)
                        l_Cmd.ExecuteNonQuery()
                    End Using
                End If
            Next
            l_Db.Close()
        End Using
    End Sub

End Module
