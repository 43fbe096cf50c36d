' The sync: the main window's Sync button (cmdSync_Click) on a device folder made through
' 001 from stubs/dssce/device-schema.sql and a desktop database made from stubs/OleDb/desktop-schema.sql.
' The licence checks stay in force, so each sync starts behind them: the window is set up as its
' Verify button leaves it after the licence check (the user checked, the time increment read), and
' the program's pipe is one opened without a licence.
Imports System.IO
Imports System.Reflection
Imports BillQuickCE2008
Imports Dallerex.DesktopSqlCe
Imports Mono.Data.Sqlite

<Collection("frmMain")>
Public Class SyncTests
    Implements IDisposable

    Private ReadOnly ms_Dir As String = Path.Combine(Path.GetTempPath(), "sync-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly ms_Desktop As String = Path.Combine(ms_Dir, "BillQuick.mdb")

    ' A company with two users (EMP1 with the password "pw"), projects that the rules accept (P1,
    ' P3 with fee schedules) and reject (P2 completed, P4 over its contract limit), taxed activities
    ' and expenses (A4 with no minimum hours), and groups for the Filters tab.
    Private Const DESKTOP_ROWS As String =
        "INSERT INTO WebUsers VALUES ('EMP1', 'ENT');" &
        "INSERT INTO Employee (EmployeeID, EmpFName, EmpMI, EmpLName, IsSub, Status, EmpBillRate, EmpCostRate, OverHeadFactor) VALUES" &
        " ('EMP1', 'Ann', 'B', 'Cole', 0, 'Active', 100, 40, 1.5), ('EMP2', 'Bob', '', 'Dunn', 1, NULL, 90, 35, 1)," &
        " ('EMP3', 'Cy', '', 'Eads', 0, 'Inactive', 80, 30, 1);" &
        "INSERT INTO EmployeeGroup VALUES ('EG1', 'Field'); INSERT INTO EmployeeGroupDetail VALUES ('EG1', 'EMP2');" &
        "INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, EmployeeID, StopatLimit, ProjectConAmt," &
        " Calc_TotalLaborBillAmtWOExtra, Calc_TotNonReimbExpCost, FSID, FSExpID) VALUES" &
        " ('P1', 'Bridge', 'Active', 'EMP1', 0, 0, 0, 0, NULL, NULL), ('P2', 'Tower', 'Completed', 'EMP1', 0, 0, 0, 0, NULL, NULL)," &
        " ('P3', 'Road', 'Active', 'EMP1', 0, 0, 0, 0, 'FS1', 'FSE1'), ('P4', 'Dam', 'Active', 'EMP2', 1, 1000, 900, 200, NULL, NULL);" &
        "INSERT INTO ProjectGroup VALUES ('PG1', 'Roads'); INSERT INTO ProjectGroupDetail VALUES ('PG1', 'P3');" &
        "INSERT INTO Activity (ActivityID, ActivityDescription, ActivityBillable, AC_MinHours, isInActive, Tax1_Rate) VALUES" &
        " ('A1', 'Survey', 1, 1, 0, 5), ('A2', 'Drafting', 0, 0.5, 0, 0), ('A3', 'Old', 1, 0, 1, 0), ('A4', 'Filing', 0, NULL, 0, 0);" &
        "INSERT INTO ActivityGroup VALUES ('AG1', 'Office'); INSERT INTO ActivityGroupDetail VALUES ('AG1', 'A2');" &
        "INSERT INTO FeeScheduleDetail (FSID, ActivityID, EmployeeID, FSBillRate, FSCostRate, FSOTMulti) VALUES ('FS1', 'A2', 'EMP1', 150, 60, 1.5);" &
        "INSERT INTO Expense (ExpID, ExpDescription, ExpBillable, ExpCost, isInActive, Tax1_Rate, ExpMarkup, IsProduct) VALUES" &
        " ('X1', 'Mileage', 1, 0.5, 0, 10, 10, 0), ('X2', 'Meals', 0, 25, 0, 0, 0, 1);" &
        "INSERT INTO ExpenseGroup VALUES ('XG1', 'Travel'); INSERT INTO ExpenseGroupDetail VALUES ('XG1', 'X2');" &
        "INSERT INTO FeeScheduleDetailExp (FSExpID, ExpID, EmployeeID, ExpCost, FSExpMarkup) VALUES ('FSE1', 'X2', 'EMP1', 30, 20);"

    Public Sub New()
        Directory.CreateDirectory(ms_Dir)
        Environment.SetEnvironmentVariable("DSSCE_DEVICE_DIR", Path.Combine(ms_Dir, "device"))
        gp_Desktop(File.ReadAllText(gf_Stub("OleDb/desktop-schema.sql")) & DESKTOP_ROWS)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SqliteConnection.ClearAllPools()
        Directory.Delete(ms_Dir, True)
    End Sub

    Private Sub gp_Desktop(ByVal ps_Sql As String)
        Using l_Cn As New SqliteConnection("Data Source=" & ms_Desktop)
            l_Cn.Open()
            Using l_Cmd As New SqliteCommand(ps_Sql, l_Cn)
                l_Cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>The rows of a query on the desktop database (or, with pb_Device, on the device
    ''' database through 001), each row as its values joined by "|", the rows by " / ".</summary>
    Private Function gf_Rows(ByVal ps_Sql As String, Optional ByVal pb_Device As Boolean = False) As String
        Dim l_Table As New DataTable
        If pb_Device Then
            Using l_Pipe As New Pipe()
                l_Pipe.OpenRAPI()
                Dim l_Db As New SqlCeDatabase(l_Pipe, "\My Documents\BQCEDB9.sdf")
                Assert.True(l_Db.Open())
                Call New SqlCeDataAdapter(ps_Sql, New SqlCeConnection(l_Db)).Fill(l_Table)
                l_Db.Close()
            End Using
        Else
            Using l_Cn As New SqliteConnection("Data Source=" & ms_Desktop)
                Call New SqliteDataAdapter(ps_Sql, l_Cn).Fill(l_Table)
            End Using
        End If
        Return String.Join(" / ", l_Table.Rows.Cast(Of DataRow).Select(
            Function(r) String.Join("|", r.ItemArray.Select(Function(v) Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))))
    End Function

    ''' <summary>Shows the main window as a user at the screen (gf_AsUser), sets it up as its Verify button
    ''' leaves it behind the licence check, hands the program a pipe without licence (or the licensed one
    ''' its Load made), lets p_Setup tick the boxes and clicks Sync (then, given p_Again, runs it and
    ''' clicks once more in the same window). Message boxes are answered (closed) and returned as
    ''' "caption: text".</summary>
    Private Function fp_Sync(ByVal p_Setup As Action(Of frmMain), Optional ByVal pb_Security As Boolean = True,
                             Optional ByVal pb_Licensed As Boolean = False, Optional ByVal p_Again As Action(Of frmMain) = Nothing) As List(Of String)
        gp_Desktop("DELETE FROM SecurityTable; INSERT INTO SecurityTable VALUES ('SUPERVISOR', 0, '" & gf_crypt("E", "BRINOMEX", "sup") & "|" & If(pb_Security, "1", "0") & "')," &
                   " ('EMP1', 0, '" & gf_crypt("E", "BRINOMEX", "pw") & "|1');")
        Return gf_AsUser(
            Sub()
                Declares.gf_SaveRegSetting("CE08", "GENERAL", "Load_Wizard", "1")
                Declares.gf_SaveRegSetting("CE08", "GENERAL", "DBPATH", "")
                Declares.gf_SaveRegSetting("CE08", "GENERAL", "CHKSQLSERVER", "0")
                Declares.gf_SaveRegSetting("CE08", "GENERAL", "LASTSYNC_DB", "")
                m_cnGlobal = Nothing
                objMain = New frmMain()
                objMain.Show()
                ' what the Verify button does on both sides of the licence check
                objMain.txtDataPath.Text = ms_Desktop
                mblGProc.gs_ConnectString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ms_Desktop
                gp_cnGlobal(False)
                objMain.txtUserID.Text = "EMP1"
                objMain.txtPwd.Text = "pw"
                For Each ls_Method As String In {"fp_CheckUser", "fp_TimeIncr"}
                    Dim l_Method As MethodInfo = GetType(frmMain).GetMethod(ls_Method, BindingFlags.NonPublic Or BindingFlags.Instance)
                    l_Method.Invoke(objMain, If(l_Method.GetParameters().Length = 0, Nothing, New Object() {"EMP1", "pw"}))
                Next
                objMain.cmdSync.Enabled = True
                If Not pb_Licensed Then m_pipe = New Pipe()
                p_Setup(objMain)
                objMain.cmdSync.PerformClick()
                If p_Again IsNot Nothing Then
                    p_Again(objMain)
                    objMain.cmdSync.PerformClick()
                End If
                objMain.Close()
                ' closing saved this desktop database as the one to verify on the next start
                Declares.gf_SaveRegSetting("CE08", "GENERAL", "DBPATH", "")
                m_cnGlobal = Nothing
            End Sub, pb_Caption:=True)
    End Function

    Private Shared Sub gp_Steps(ByVal pfrm As frmMain, ByVal pb_TE As Boolean, ByVal pb_EE As Boolean, ByVal pb_P2D As Boolean)
        pfrm.chkSyncTEFromD2PC.Checked = pb_TE
        pfrm.chkSyncEEFromD2PC.Checked = pb_EE
        pfrm.chkSyncP2D.Checked = pb_P2D
    End Sub

    <Fact>
    Public Sub TimeEntriesComeToThePCThroughTheRules()
        gp_CreateDevice(
            "INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDescription, ProjectName, TEBillRate, TECostRate, aHours, TEHours," &
            " StartTime, StopTime, TESendStatus, TEPosted, TEBillable, TEXtraWork, IsSub, TEOT, TEMemo, TEDate) VALUES" &
            " (1, 'EMP1', 'P1', 'A1', 'Survey east', 'Bridge', '100', '40', '7.1', '7.1', 480, 906, NULL, 0, 1, 0, 0, 0, 'Site visit', '12/14/2026')," &
            " (2, 'EMP1', 'P2', 'A1', 'Late', 'Tower', '100', '40', '1', '1', NULL, NULL, '0', 0, 1, 0, 0, 0, NULL, '12/14/2026')," &
            " (3, 'EMP1', 'P3', 'A2', 'Plans', 'Road', '100', '40', '2', '2', NULL, NULL, '0', 0, 1, 0, 0, 0, '', '12/15/2026')," &
            " (4, 'EMP1', 'P4', 'A1', 'Over', 'Dam', '100', '40', '1', '1', NULL, NULL, '0', 0, 1, 0, 0, 0, NULL, '12/15/2026')," &
            " (5, 'EMP1', 'P1', 'ZZ', 'Unknown', 'Bridge', '100', '40', '1', '1', NULL, NULL, '0', 0, 1, 0, 0, 0, NULL, '12/15/2026')," &
            " (6, 'EMP2', 'P1', 'A1', 'Not mine', 'Bridge', '90', '35', '1', '1', NULL, NULL, NULL, 0, 1, 0, 0, 0, NULL, '12/15/2026')," &
            " (7, 'EMP1', 'P1', 'A1', 'Sent', 'Bridge', '100', '40', '3', '3', NULL, NULL, '1', 0, 1, 0, 0, 0, NULL, '12/13/2026')," &
            " (8, 'EMP1', 'P3', 'A2', 'Night', 'Road', '100', '40', '1', '1', NULL, NULL, '0', 0, 1, 0, 0, 1, NULL, '12/15/2026')," &
            " (9, 'EMP1', 'P1', 'A4', 'Short', 'Bridge', '100', '40', '0.2', '0.2', NULL, NULL, '0', 0, 1, 0, 0, 0, NULL, '12/15/2026')," &
            " (10, 'EMP1', 'P3', 'A1', 'Markup', 'Road', '100', '40', '2', '2', NULL, NULL, '0', 0, 1, 0, 0, 0, NULL, '12/15/2026')," &
            " (11, 'EMP1', 'P3', 'A4', 'Night filing', 'Road', '100', '40', '1', '1', NULL, NULL, '0', 0, 1, 0, 0, 1, NULL, '12/15/2026');")
        ' fee schedule lines without a bill rate: one for EMP1's group with a bill rate markup (10), one for EMP1 with an overtime multiplier (11)
        gp_Desktop("INSERT INTO EmployeeGroupDetail VALUES ('EG2', 'EMP1');" &
                   "INSERT INTO FeeScheduleDetail (FSID, ActivityID, EGID, FSBRMarkup) VALUES ('FS1', 'A1', 'EG2', 1.2);" &
                   "INSERT INTO FeeScheduleDetail (FSID, ActivityID, EmployeeID, FSOTMulti) VALUES ('FS1', 'A4', 'EMP1', 2);")

        Dim ls_Boxes As List(Of String) = fp_Sync(
            Sub(f)
                gp_Steps(f, True, False, False)
                f.chkValidateTE.Checked = True
                f.chkUseRules.Checked = True
                f.chkDeleteTE.Checked = True
                f.chkFlagTE.Checked = True
                f.cmbFlagNum.Text = "2"
            End Sub)

        Assert.Empty(ls_Boxes)
        ' 1: hours rounded up to the quarter, taxed by its activity; 3: rates from the fee schedule,
        ' 8 (overtime) times its overtime multiplier; 9 keeps its hours, its activity having no minimum;
        ' 10 and 11 take the employee's bill rate times the line's markup or overtime multiplier
        Assert.Equal("EMP1|P1|A1|Survey east|12/14/2026 00:00:00|True|7.25|7.25|40|100|Site visit|True|5|True|False|True|480|906|False / " &
                     "EMP1|P1|A4|Short|12/15/2026 00:00:00|True|0.25|0.25|40|100||False|0|False|False|True|||False / " &
                     "EMP1|P3|A1|Markup|12/15/2026 00:00:00|True|2|2|40|120||False|5|True|False|True|||False / " &
                     "EMP1|P3|A2|Plans|12/15/2026 00:00:00|True|2|2|60|150||False|0|False|False|True|||False / " &
                     "EMP1|P3|A2|Night|12/15/2026 00:00:00|True|1|1|90|225||False|0|False|False|True|||True / " &
                     "EMP1|P3|A4|Night filing|12/15/2026 00:00:00|True|1|1|40|200||False|0|False|False|True|||True",
                     gf_Rows("SELECT EmployeeID, ProjectID, ActivityID, TEDescription, TEDate, TEBill, TEHours, aHours, TECostRate," &
                             " TEBillRate, TEMemo, TEMemoExists, TETax1, TETaxFlag, TEFlag1, TEFlag2, StartTime, stopTime, TEOT FROM TimeEntry ORDER BY ProjectID, TEOT, ActivityID"))
        Assert.Equal("6", gf_Rows("SELECT COUNT(DISTINCT TEID) FROM TimeEntry WHERE TEID LIKE '%-%-%-%-%'"))
        ' rejected by the rules (2 completed, 4 over its limit) and the check (5); 6 is another user's
        Assert.Equal("2|F / 4|F / 5|F / 6| / 7|1", gf_Rows("SELECT TEID, TESendStatus FROM TimeEntry ORDER BY TEID", True))
    End Sub

    <Fact>
    Public Sub ExpenseEntriesComeToThePCPricedByTheRules()
        gp_CreateDevice(
            "INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDescription, ProjectName, ELCost, ELChgAmt, ELUnits, Reimbursable," &
            " ELSendStatus, ELPosted, ELBillable, IsSub, ELpaid, ELMemo, ELDate) VALUES" &
            " (1, 'EMP1', 'P1', 'X1', 'Miles', 'Bridge', '20', '20', '3', 1, NULL, 0, 1, 0, 0, 'Trip', '12/14/2026')," &
            " (2, 'EMP1', 'P2', 'X1', 'Late', 'Tower', '20', '20', '1', 1, '0', 0, 1, 0, 0, NULL, '12/14/2026')," &
            " (3, 'EMP1', 'P3', 'X2', 'Meals', 'Road', '25', '50', '2', 0, '0', 0, 1, 0, 0, NULL, '12/15/2026')," &
            " (4, 'EMP2', 'P1', 'X2', 'Not mine', 'Bridge', '25', '25', '1', 0, NULL, 0, 1, 0, 0, NULL, '12/15/2026')," &
            " (5, 'EMP1', 'P1', 'MILAGE', 'Typo', 'Bridge', '20', '20', '1', 1, NULL, 0, 1, 0, 0, NULL, '12/15/2026')," &
            " (6, 'EMP1', 'P9', 'X1', 'Gone', 'Pier', '20', '20', '1', 1, NULL, 0, 1, 0, 0, NULL, '12/15/2026')," &
            " (7, 'EMP1', 'P3', 'X1', 'Miles road', 'Road', '0.5', '5', '10', 1, NULL, 0, 1, 0, 0, NULL, '12/15/2026')," &
            " (8, 'EMP1', 'P1', 'X2', 'Parking', 'Bridge', '25', '', '', 0, NULL, 0, 1, 0, 0, NULL, '12/15/2026');")
        gp_Desktop("INSERT INTO FeeScheduleDetailExp (FSExpID, ExpID, EmployeeID, ExpCost) VALUES ('FSE1', 'X1', 'EMP1', 0.6);")

        Dim ls_Boxes As List(Of String) = fp_Sync(
            Sub(f)
                gp_Steps(f, False, True, False)
                f.chkValidateTE.Checked = True
                f.chkUseRules.Checked = True
                f.chkDeleteEXp.Checked = False
            End Sub)

        Assert.Empty(ls_Boxes)
        ' 1: cost x units, marked up 10% and taxed 10% by the expense; 3: cost and markup from the
        ' project's expense fee schedule; 7: cost and taxes (none) from it, its markup being empty the expense's;
        ' 8, saved on the device without units, counts one unit
        Assert.Equal("EMP1|P1|X1|Miles|12/14/2026 00:00:00|True|20|72.6|3|Trip|True|True|10|10|True|False / " &
                     "EMP1|P1|X2|Parking|12/15/2026 00:00:00|True|25|25|1||False|False|0|0|False|True / " &
                     "EMP1|P3|X1|Miles road|12/15/2026 00:00:00|True|0.6|6.6|10||False|True|0|10|False|False / " &
                     "EMP1|P3|X2|Meals|12/15/2026 00:00:00|True|30|72|2||False|False|0|20|False|True",
                     gf_Rows("SELECT EmployeeID, ProjectID, ExpID, ELDescription, ELDate, ELBillable, ELcost, ELChgAmt, ELUnits," &
                             " ELMemo, ELMemoFlag, Reimbursable, ELTax1, ELMarkup, ELTaxFlag, IsProduct FROM ExpenseLog WHERE ELID LIKE '%-%-%-%-%' ORDER BY ProjectID, ExpID"))
        ' sent ones marked '1', the rejected ones (2, completed project; 5, 6 unknown expense, project) 'F'; another user's stays unsent
        Assert.Equal("1|1 / 2|F / 3|1 / 4| / 5|F / 6|F / 7|1 / 8|1", gf_Rows("SELECT ELID, ELSendStatus FROM ExpenseLog ORDER BY ELID", True))
    End Sub

    ''' <summary>The device's master tables after a sync, one "table: rows" line each.</summary>
    Private Function fp_DeviceLists() As String
        Return "Activity: " & gf_Rows("SELECT ActivityID, ActivityDescription, ActivityBillable, AC_MinHours FROM Activity ORDER BY 1", True) & vbLf &
               "Expense: " & gf_Rows("SELECT ExpID, ExpenseDescription, ExpenseBillable, Cost FROM Expense ORDER BY 1", True) & vbLf &
               "Employee: " & gf_Rows("SELECT EmployeeID, EmpName, EmpCostRate, EmpBillRate, IsSub, OverHeadFactor FROM Employee ORDER BY 1", True) & vbLf &
               "Project: " & gf_Rows("SELECT ProjectID, ProjectName FROM Project ORDER BY 1", True)
    End Function

    <Fact>
    Public Sub DesktopListsReplaceTheDevicesAsTheFiltersSelect()
        gp_CreateDevice("INSERT INTO Activity VALUES ('OLD', 'Gone', 0, 0); INSERT INTO Project VALUES ('P9', 'Gone');")

        ' activities From..To, expenses by group, active employees, the user's own active projects
        Assert.Empty(fp_Sync(
            Sub(f)
                gp_Steps(f, False, False, True)
                f.optFromAC.Checked = True : f.cmbACFrom.Text = "A1" : f.cmbACto.Text = "A2"
                f.OptGroupExp.Checked = True : f.cmbGpExpFrom.Text = "XG1" : f.CmbGroupExpTO.Text = "XG1"
                f.OptAllEmp.Checked = True
                f.chkPMOnly.Checked = True : f.chkInActProj.Checked = False
            End Sub, pb_Security:=False))
        Assert.Equal("Activity: A1|Survey|True|1 / A2|Drafting|False|0.5" & vbLf &
                     "Expense: X2|Meals|False|25" & vbLf &
                     "Employee: EMP1|Ann B Cole|40|100|False|1.5 / EMP2|Bob  Dunn|35|90|True|1" & vbLf &
                     "Project: P1|Bridge / P3|Road", fp_DeviceLists())

        ' active activities, expenses From..To, employees by group, all projects with inactive ones
        Assert.Empty(fp_Sync(
            Sub(f)
                gp_Steps(f, False, False, True)
                f.OptAllAC.Checked = True
                f.OptFromEx.Checked = True : f.CmbExpFrom.Text = "X1" : f.CmbExpTO.Text = "X1"
                f.optGroupEmp.Checked = True : f.cmbEmpGPFrom.Text = "EG1" : f.cmbEmpGPTo.Text = "EG1"
                f.optAllProject.Checked = True : f.chkPMOnly.Checked = False : f.chkInActProj.Checked = True
            End Sub, pb_Security:=False))
        Assert.Equal("Activity: A1|Survey|True|1 / A2|Drafting|False|0.5 / A4|Filing|False|0" & vbLf &
                     "Expense: X1|Mileage|True|0.5" & vbLf &
                     "Employee: EMP2|Bob  Dunn|35|90|True|1" & vbLf &
                     "Project: P1|Bridge / P2|Tower / P3|Road / P4|Dam", fp_DeviceLists())

        ' activities and projects by group, all active expenses; with security on, a user who may not see others' entries
        ' gets only himself, whatever the employee filter
        Assert.Empty(fp_Sync(
            Sub(f)
                gp_Steps(f, False, False, True)
                f.optGroupAC.Checked = True : f.cmbACGPFrom.Text = "AG1" : f.cmbACGPTo.Text = "AG1"
                f.optAllExp.Checked = True
                f.optGroupEmp.Checked = True : f.cmbEmpGPFrom.Text = "EG1" : f.cmbEmpGPTo.Text = "EG1"
                f.optGroupProj.Checked = True : f.cmbProjectGPFrom.Text = "PG1" : f.cmbProjectGPTo.Text = "PG1"
                f.chkPMOnly.Checked = False
            End Sub))
        Assert.Equal("Activity: A2|Drafting|False|0.5" & vbLf &
                     "Expense: X1|Mileage|True|0.5 / X2|Meals|False|25" & vbLf &
                     "Employee: EMP1|Ann B Cole|40|100|False|1.5" & vbLf &
                     "Project: P3|Road", fp_DeviceLists())
    End Sub

    Private Const ONE_ENTRY As String =
        "INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEHours, aHours, TESendStatus, TEPosted, TEBillable, TEXtraWork, IsSub, TEOT, TEDate)" &
        " VALUES (1, 'EMP1', 'P1', 'A1', '2', '2', '0', 0, 1, 0, 0, 0, '12/14/2026');"
    Private Const ONE_EXPENSE As String =
        "INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELCost, ELUnits, ELSendStatus, ELPosted, ELBillable, IsSub, Reimbursable, ELDate)" &
        " VALUES (1, 'EMP1', 'P1', 'X1', '20', '1', '0', 0, 1, 0, 1, '12/14/2026');"

    <Fact>
    Public Sub SyncFailuresAreReportedAndLoseNoEntry()
        ' the program's own pipe carries a licence, which the device refuses
        gp_CreateDevice(ONE_ENTRY)
        Dim ls_Boxes As List(Of String) = fp_Sync(Sub(f) gp_Steps(f, True, False, False), pb_Licensed:=True)
        Assert.Equal(1, ls_Boxes.Count)
        Assert.StartsWith("gp_OpenConnectionCE: ", ls_Boxes(0))
        Assert.Contains("icen", ls_Boxes(0))
        Assert.Equal("", Declares.gf_GetRegSetting("CE08", "GENERAL", "LASTSYNC_DB", ""))
        Assert.Equal("1|0", gf_Rows("SELECT TEID, TESendStatus FROM TimeEntry", True))

        ' no device database; once it is there, the next click reaches it
        Dim ls_Device As String = Path.Combine(ms_Dir, "device", "My Documents", "BQCEDB9.sdf")
        File.Move(ls_Device, ls_Device & ".away")
        Assert.Equal({"gp_OpenConnectionCE: Cannot open database \My Documents\BQCEDB9.sdf"}, fp_Sync(
            Sub(f) gp_Steps(f, True, False, False),
            p_Again:=Sub(f)
                         Assert.Equal("", Declares.gf_GetRegSetting("CE08", "GENERAL", "LASTSYNC_DB", ""))
                         Assert.Equal("0", gf_Rows("SELECT COUNT(*) FROM TimeEntry"))
                         File.Move(ls_Device & ".away", ls_Device)
                     End Sub))
        Assert.Equal("P1|2", gf_Rows("SELECT ProjectID, TEHours FROM TimeEntry"))

        ' a device database without the TimeEntry table: its read is reported, and the expense entries still come
        File.Delete(ls_Device)
        gp_CreateDevice("DROP TABLE TimeEntry;" & ONE_EXPENSE)
        Dim ls_Read As List(Of String) = fp_Sync(Sub(f) gp_Steps(f, True, True, False))
        Assert.Equal(1, ls_Read.Count)
        Assert.StartsWith("fp_GetTimeEntriesFromPPC: no such table: TimeEntry", ls_Read(0))
        Assert.Equal("X1|20", gf_Rows("SELECT ExpID, ELcost FROM ExpenseLog"))

        ' a desktop database that refuses the new entries: each import stops at the message, and the
        ' entries stay on the device unsent
        gp_Desktop("CREATE TRIGGER TE_Locked BEFORE INSERT ON TimeEntry BEGIN SELECT RAISE(ABORT, 'TimeEntry is locked'); END;" &
                   "CREATE TRIGGER EL_Locked BEFORE INSERT ON ExpenseLog BEGIN SELECT RAISE(ABORT, 'ExpenseLog is locked'); END;")
        File.Delete(ls_Device)
        gp_CreateDevice(ONE_ENTRY & ONE_EXPENSE)
        Assert.Equal({"Error: TimeEntry is locked", "Error: ExpenseLog is locked"}, fp_Sync(
            Sub(f)
                gp_Steps(f, True, True, False)
                f.chkDeleteTE.Checked = True : f.chkDeleteEXp.Checked = True
            End Sub, p_Again:=Sub(f) gp_Steps(f, False, True, False)))
        Assert.Equal("1|0", gf_Rows("SELECT TEID, TESendStatus FROM TimeEntry", True))
        Assert.Equal("1|0", gf_Rows("SELECT ELID, ELSendStatus FROM ExpenseLog", True))
    End Sub

    <Fact>
    Public Sub SyncWithNothingToSendEndsQuietly()
        ' the second click finds the entry sent by the first one gone from the device
        gp_CreateDevice(ONE_ENTRY)
        Assert.Empty(fp_Sync(Sub(f)
                                 gp_Steps(f, True, True, False)
                                 f.chkDeleteTE.Checked = True
                             End Sub,
                             p_Again:=Sub(f) Declares.gf_SaveRegSetting("CE08", "GENERAL", "LASTSYNC_DB", "")))
        Assert.Equal(ms_Desktop, Declares.gf_GetRegSetting("CE08", "GENERAL", "LASTSYNC_DB", ""))
        Assert.Equal("1|0", gf_Rows("SELECT (SELECT COUNT(*) FROM TimeEntry), (SELECT COUNT(*) FROM ExpenseLog)"))
        Assert.Equal("", gf_Rows("SELECT TEID FROM TimeEntry", True))
    End Sub

End Class
