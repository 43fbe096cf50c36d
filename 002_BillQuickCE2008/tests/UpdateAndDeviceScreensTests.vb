' The update check and download (gp_GetUpdates through a local HTTP server reached
' with http_proxy, as the program is tried), and the device screens frmTimeEntry and frmExpLog on a
' device database made through 001 from stubs/dssce/device-schema.sql, over the program's device
' connection (m_cnGlobal) and a pipe opened without licence.
Imports System.IO
Imports System.Net
Imports System.Threading
Imports BillQuickCE2008
Imports Dallerex.DesktopSqlCe

<Collection("frmMain")>
Public Class UpdateAndDeviceScreensTests
    Implements IDisposable

    Private ReadOnly ms_Dir As String = Path.Combine(Path.GetTempPath(), "update-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(ms_Dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        gp_OpenConnectionCE(False)
        m_cnGlobal = Nothing
        If m_pipe IsNot Nothing Then m_pipe.Dispose()
        m_pipe = Nothing
        ' A new user has no update waiting to be installed on exit.
        Declares.gp_WritetoReg("Software\BRINOMEX\CE08", "RunUpdate", "0")
        Directory.Delete(ms_Dir, True)
    End Sub

    ''' <summary>Runs p_Job as a user at the screen (gf_AsUser) in the device's culture (en-US); message
    ''' boxes are answered (closed) and returned as "caption: text".</summary>
    Private Shared Function gf_OnUiThread(ByVal p_Job As Action) As List(Of String)
        Return gf_AsUser(
            Sub()
                Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
                p_Job()
            End Sub, pb_Caption:=True)
    End Function

    ''' <summary>A plain HTTP server on 127.0.0.1 answering, as a proxy would, the absolute URLs that
    ''' it is sent with the file of their path, until it is stopped.</summary>
    Private Shared Function gf_Serve(ByVal p_Files As Dictionary(Of String, Byte())) As Sockets.TcpListener
        Dim l_Listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        l_Listener.Start()
        Dim lth_Server As New Thread(
            Sub()
                Try
                    Do
                        Using l_Client As Sockets.TcpClient = l_Listener.AcceptTcpClient(), l_Stream As Stream = l_Client.GetStream()
                            Dim l_Reader As New StreamReader(l_Stream)
                            Dim ls_Url As String = l_Reader.ReadLine().Split(" "c)(1)
                            Do While l_Reader.ReadLine() <> ""
                            Loop
                            Dim lb_Body As Byte() = Nothing
                            Dim ls_Status As String = If(p_Files.TryGetValue(New Uri(ls_Url).AbsolutePath, lb_Body), "200 OK", "404 Not Found")
                            Dim lb_Head As Byte() = Text.Encoding.ASCII.GetBytes("HTTP/1.0 " & ls_Status & vbCrLf & "Content-Length: " & If(lb_Body Is Nothing, 0, lb_Body.Length) & vbCrLf & vbCrLf)
                            l_Stream.Write(lb_Head, 0, lb_Head.Length)
                            If lb_Body IsNot Nothing Then l_Stream.Write(lb_Body, 0, lb_Body.Length)
                        End Using
                    Loop
                Catch ex As Exception   ' stopped
                End Try
            End Sub) With {.IsBackground = True}
        lth_Server.Start()
        Return l_Listener
    End Function

    ''' <summary>The update list as the code reads it: a label line, then the value line, for major,
    ''' minor, build, update URL, RunUpdate, message, version, version info, changelog URL and the
    ''' three notes.</summary>
    Private Shared Function gf_UpdateList(ByVal p_Version As Version) As Byte()
        Dim ls_Values As String() = {p_Version.Major, p_Version.Minor, p_Version.Build, "http://updates.example/UserService/CEUpdate.exe", "0",
                                     "Update", p_Version.ToString(), p_Version.ToString(), "http://updates.example/log.htm", "Faster sync", "Rules", "None"}
        Return Text.Encoding.ASCII.GetBytes(String.Concat(ls_Values.Select(Function(v, i) "Item" & i & vbCrLf & v & vbCrLf)))
    End Function

    <Fact>
    Public Sub UpdateCheckOffersOnlyANewerVersionAndTheDialogDownloadsIt()
        Dim l_Version As Version = GetType(frmUpdate).Assembly.GetName().Version
        Dim l_Files As New Dictionary(Of String, Byte()) From {
            {"/UserService/BQCE2008Updates.txt", gf_UpdateList(l_Version)}, {"/UserService/CEUpdate.exe", Guid.NewGuid().ToByteArray()}}
        Dim l_Server As Sockets.TcpListener = gf_Serve(l_Files)
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & CType(l_Server.LocalEndpoint, IPEndPoint).Port)
        WebRequest.DefaultWebProxy = WebRequest.GetSystemWebProxy()
        gs_AppPath = ms_Dir
        Dim ls_Boxes As List(Of String) = gf_OnUiThread(
            Sub()
                gp_GetUpdates(True)
                Assert.Empty(Application.OpenForms.OfType(Of frmUpdate)())
                l_Files("/UserService/BQCE2008Updates.txt") = gf_UpdateList(New Version(l_Version.Major, l_Version.Minor + 1, 0))
                gp_GetUpdates(True)
                Dim lfrm_Update As frmUpdate = Application.OpenForms.OfType(Of frmUpdate)().Single()
                Assert.Contains("Your Current Version is " & l_Version.ToString(3) & vbLf & "Upgrade Version available = " & l_Version.Major & "." & (l_Version.Minor + 1) & ".0", lfrm_Update.txtMessage.Text)
                lfrm_Update.cmdDownload.PerformClick()
            End Sub)
        l_Server.Stop()
        Assert.Equal({"Message: Download completed successfully!"}, ls_Boxes)
        Assert.Equal(l_Files("/UserService/CEUpdate.exe"), File.ReadAllBytes(Path.Combine(ms_Dir, "CEUpdate.exe")))
        ' Sub Main offers to Shell the downloaded file on exit while RunUpdate is "1".
        Assert.Equal("1", Declares.gf_GetfromReg("Software\BRINOMEX\CE08", "RunUpdate"))
    End Sub

    ''' <summary>Makes the device database in a device folder of this test and hands the program a
    ''' pipe opened without licence.</summary>
    Private Sub gp_Device()
        Environment.SetEnvironmentVariable("DSSCE_DEVICE_DIR", ms_Dir)
        gp_CreateDevice("INSERT INTO Employee VALUES ('E01', 'Ann Cole', 40, 95, 0, 1.5);" &
                "INSERT INTO Project VALUES ('P100', 'Harbour Bridge'); INSERT INTO Activity VALUES ('DES', 'Design', 1, 0.25);" &
                "INSERT INTO Expense VALUES ('MIL', 'Mileage', 1, 0.55)")
        m_pipe = New Pipe()
        m_pipe.OpenRAPI()
        m_cnGlobal = Nothing
    End Sub

    Private Shared Function gf_Row(ByVal ps_Sql As String) As String
        Dim l_Table As DataTable = gf_GetDataTable(ps_Sql)
        Return String.Join(" / ", l_Table.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
    End Function

    <Fact>
    Public Sub TimeEntrySavedReloadedUpdatedAndDeletedOnTheDevice()
        gp_Device()
        Assert.Equal({"Error: Time Entry Save: Not enough storage", "BillQuick CE 2008: A-Hrs and B-Hrs need to be numeric values.",
                      "Message: Description is too long"}, gf_OnUiThread(
            Sub()
                Dim lfrm_TE As New frmTimeEntry()
                lfrm_TE.Show()
                ' The lists fill, and picking in them looks up the rates, project name and activity.
                lfrm_TE.lstEmp.SelectedIndex = 0
                lfrm_TE.lstProject.SelectedIndex = 0
                lfrm_TE.lstActivity.SelectedIndex = 0
                lfrm_TE.cboStartTime.SelectedIndex = 37
                lfrm_TE.cboEndTime.SelectedIndex = 45
                lfrm_TE.txtNotes.Text = "Site visit"
                ' A save that the device refuses, and hours that are no number, keep the entry on screen.
                gf_ExecuteNonQuery("CREATE TRIGGER TE_Full BEFORE INSERT ON TimeEntry BEGIN SELECT RAISE(ABORT, 'Not enough storage'); END")
                lfrm_TE.mnuSave.PerformClick()
                Assert.True(lfrm_TE.Visible)
                gf_ExecuteNonQuery("DROP TRIGGER TE_Full")
                lfrm_TE.txtBHrs.Text = ""
                lfrm_TE.txtAhrs.Text = "2 h"
                lfrm_TE.mnuSave.PerformClick()
                Assert.True(lfrm_TE.Visible)
                Assert.Equal("0", gf_Row("SELECT COUNT(*) FROM TimeEntry"))
                lfrm_TE.txtAhrs.Text = "2"
                lfrm_TE.mnuSave.PerformClick()
                Assert.Equal("1|E01|P100|DES|Design|Harbour Bridge|95|60|2|2|540|660|0|False|True|False|False|False|Site visit",
                             gf_Row("SELECT TEID, EmployeeID, ProjectID, ActivityID, TEDescription, ProjectName, TEBillRate, TECostRate, aHours, TEHours, StartTime, StopTime, TESendStatus, TEPosted, TEBillable, TEXtraWork, IsSub, TEOT, TEMemo FROM TimeEntry"))
                lfrm_TE.TEID = 1
                lfrm_TE.fp_DisplayTEEntry()
                Assert.Equal({"9:00 AM", "11:00 AM", "2", "Site visit"}, {lfrm_TE.cboStartTime.Text, lfrm_TE.cboEndTime.Text, lfrm_TE.txtAhrs.Text, lfrm_TE.txtNotes.Text})
                lfrm_TE.txtNotes.Text = "Site visit, report"
                lfrm_TE.mnuSave.PerformClick()
                Assert.Equal("1|Site visit, report|540", gf_Row("SELECT TEID, TEMemo, StartTime FROM TimeEntry"))
                ' A refused update keeps the entry to mend; one with both times cleared, or shown blank, stores none.
                lfrm_TE.TEID = 1
                lfrm_TE.fp_DisplayTEEntry()
                lfrm_TE.txtDescription.Text = New String("x"c, 101)
                lfrm_TE.mnuSave.PerformClick()
                Assert.Equal(1, lfrm_TE.TEID)
                lfrm_TE.txtDescription.Text = "Design"
                lfrm_TE.cboStartTime.SelectedIndex = -1
                lfrm_TE.cboEndTime.SelectedIndex = -1
                lfrm_TE.txtAhrs.Text = "2"
                lfrm_TE.mnuSave.PerformClick()
                lfrm_TE.TEID = 1
                lfrm_TE.fp_DisplayTEEntry()
                Assert.Equal({"", "", "2"}, {lfrm_TE.cboStartTime.Text, lfrm_TE.cboEndTime.Text, lfrm_TE.txtAhrs.Text})
                lfrm_TE.mnuSave.PerformClick()
                Assert.Equal("1|1|1|2", gf_Row("SELECT TEID, StartTime IS NULL, StopTime IS NULL, aHours FROM TimeEntry"))
                lfrm_TE.TEID = 1
                lfrm_TE.mnuDelete.PerformClick()
                Assert.Equal("", gf_Row("SELECT TEID FROM TimeEntry"))
                ' The ID after 32767 is 32768.
                gf_ExecuteNonQuery("INSERT INTO TimeEntry (TEID) VALUES (32767)")
                lfrm_TE.TEID = 0
                lfrm_TE.mnuSave.PerformClick()
                Assert.Equal("32768", gf_Row("SELECT MAX(TEID) FROM TimeEntry"))
                lfrm_TE.Dispose()
            End Sub))
    End Sub

    <Fact>
    Public Sub ExpenseEntrySavedReloadedAndDeletedOnTheDevice()
        gp_Device()
        Assert.Equal({"BillQuick CE 2008: Cost and Units need to be numeric values."}, gf_OnUiThread(
            Sub()
                Dim lfrm_EL As New frmExpLog()
                lfrm_EL.Show()
                lfrm_EL.lstEmp.SelectedIndex = 0
                lfrm_EL.lstProject.SelectedIndex = 0
                lfrm_EL.txtELUnits.Text = "120 km"
                lfrm_EL.lstExpense.SelectedIndex = 0
                lfrm_EL.mnuSave.PerformClick()
                Assert.Equal("0", gf_Row("SELECT COUNT(*) FROM ExpenseLog"))
                lfrm_EL.txtELUnits.Text = "120"
                lfrm_EL.mnuSave.PerformClick()
                Assert.Equal("1|E01|P100|MIL|Mileage|Harbour Bridge|0.55|66|120|0|True",
                             gf_Row("SELECT ELID, EmployeeID, ProjectID, ExpID, ELDescription, ProjectName, ELCost, ELChgAmt, ELUnits, ELSendStatus, ELBillable FROM ExpenseLog"))
                lfrm_EL.ELID = 1
                lfrm_EL.fnDisplayELEntry()
                Assert.Equal({"MIL", "66"}, {lfrm_EL.txtExpense.Text, lfrm_EL.txtELChgAmt.Text})
                lfrm_EL.mnuDelete.PerformClick()
                Assert.Equal("", gf_Row("SELECT ELID FROM ExpenseLog"))
                ' The ID after 32767 is 32768.
                gf_ExecuteNonQuery("INSERT INTO ExpenseLog (ELID) VALUES (32767)")
                lfrm_EL.mnuSave.PerformClick()
                Assert.Equal("32768", gf_Row("SELECT MAX(ELID) FROM ExpenseLog"))
                lfrm_EL.Dispose()
            End Sub))
    End Sub

End Class
