' Runs the sync between the desktop BillQuick database and the device, and works out the hours and
' rates for time entries. cmdSync_Click checks permissions and the user, and warns when the target
' database differs from the one stored in the registry. It then runs the checked steps in a fixed
' order: time entries from the device, expense entries from the device, then data from the PC to
' the device. Each step is logged to txtProgress and advances progBar. ff_RedoHours rounds hours
' up to the increment in fdbl_TimeIncr. fp_FeeSchedCheck reads the activity and fee schedule
' through cnGlobal into the shared dsGeneral data set, and leaves its results in fs_BillRate,
' fs_CostRate and the tax and minimum-hours fields for the caller to read.
Option Strict Off
Option Explicit On
Imports Dallerex.DesktopSqlCe

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Bill rate produced by fp_FeeSchedCheck, kept as a string. That method assigns it only on
    ''' some paths, so otherwise it keeps whatever it held before the call.
    ''' </summary>
    Public fs_BillRate As String
    ''' <summary>
    ''' Cost rate produced by fp_FeeSchedCheck, with the same rule: paths that do not assign it
    ''' leave the earlier value.
    ''' </summary>
    Public fs_CostRate As String
    ''' <summary>
    ''' Rounding increment in hours for ff_RedoHours. A value of 0 leaves hours unchanged, a value
    ''' up to 0.01 gives two-decimal formatting, and anything larger rounds the fraction up to a
    ''' whole multiple.
    ''' </summary>
    Private fdbl_TimeIncr As Double

    Friend WithEvents progBar As System.Windows.Forms.ProgressBar
    Friend WithEvents chkSyncP2D As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Running sync log. Each message is appended with vbCrLf and the caret is moved to the end, so
    ''' ScrollToCaret keeps the newest line in view.
    ''' </summary>
    Friend WithEvents txtProgress As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Runs the sync steps that the check boxes select. Every Exit Sub below still passes through
    ''' Finally, which re-enables the button, calls gp_OpenConnectionCE(False) and
    ''' gp_cnGlobal(False), and writes the closing log lines. So even a refused or cancelled sync
    ''' ends with "Data Transfer completed" in the log.
    ''' </summary>
    Private Sub cmdSync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSync.Click
        Try
            Cursor.Current = Cursors.WaitCursor
            ' Kept off while the sync runs; Finally turns it back on along every exit path.
            cmdSync.Enabled = False
            'This sub first check the configuration 
            If txtUserID.Text <> "" Then
                ' Either missing permission stops the sync, because Not allowTE Or Not AllowEE is
                ' true when at least one of them is False. The check is skipped entirely when the
                ' user ID box is empty.
                If Not allowTE Or Not AllowEE Then
                    MessageBox.Show("You dont have permission to enter Time or Expense Entries .", "BillQuick Security", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' No permission to do any work at all, get out of here
                    txtProgress.Text = ""
                    Exit Sub
                End If
            End If
            ' Estables connection to Deskop / network database
            Call gp_cnGlobal(True)
            ' Runs after gp_cnGlobal(True). On failure the form is restored from minimized or
            ' maximized, so the message and the focus moved to the user ID box can be seen.
            If Not fp_CheckUser(txtUserID.Text, txtPwd.Text) Then
                If Me.WindowState <> FormWindowState.Normal Then Me.WindowState = FormWindowState.Normal
                MsgBox("To allow data sync with your BillQuick database, you need to provide a user name and password.", MsgBoxStyle.Information, "Message")
                txtUserID.Focus()
                txtProgress.Text = ""
                Exit Sub
            End If
            Dim strLastDB As String
            Dim strCurrentDB As String
            strLastDB = ""
            strCurrentDB = ""
            ' LASTSYNC_DB holds the SQL Server database name or the data file path from the last
            ' run that reached the save below. An empty value, as on a first sync, skips the
            ' comparison.
            strLastDB = gf_GetRegSetting("CE08", "GENERAL", "LASTSYNC_DB", "", False)
            If strLastDB <> "" Then
                ' chkSQLServer decides which control names the current database, the same choice
                ' used when the value is saved below.
                If chkSQLServer.CheckState = CheckState.Checked Then
                    strCurrentDB = cmbDatabase.Text
                Else
                    strCurrentDB = txtDataPath.Text
                End If
                ' This is a plain string comparison, so the same file written as a different path
                ' string also raises the warning.
                If strLastDB <> strCurrentDB Then
                    If MsgBox("It seems you have pointed the BillQuick CE 2008 to sync with different database then you synced before, " & _
                              "Doing this can cause data inconsistency in your BillQuick data file. Do you want to continue?", _
                              MsgBoxStyle.YesNo, "Message") = MsgBoxResult.No Then
                        ' Answering No leaves the registry value as it was, since the save below
                        ' is never reached.
                        Exit Sub
                    End If
                End If
            End If
            ' Reset progress bar and text to 0 at the beginning
            progBar.Value = 0
            txtProgress.Text = ""
            txtProgress.Text = "Sync operation starts at : " & Now & vbCrLf
            txtProgress.SelectionStart = Len(txtProgress.Text)
            txtProgress.ScrollToCaret()
            ' Then the routine checks each box individually
            ' As it goes through each check, the screen is refreshed and messages are 
            ' displayed showing what the routine is working on.

            If chkSyncTEFromD2PC.CheckState = CheckState.Checked Then
                ' Download from PPC, copy to temp table then pass thru for valid data
                txtProgress.Text = txtProgress.Text & "Downloading from Device..." & vbCrLf
                txtProgress.SelectionStart = Len(txtProgress.Text)
                txtProgress.ScrollToCaret()
                ' progBar steps are 5 to 15 for time entries, 20 to 30 for expense entries, 35 to
                ' 95 for the PC-to-device copy, and 100 at the end. A skipped step leaves the bar
                ' where the previous one stopped.
                progBar.Value = 5
                Try
                    txtProgress.Text = txtProgress.Text & "Starting to Copy TimeEntries from Device to PC ..." & vbCrLf
                    txtProgress.SelectionStart = Len(txtProgress.Text)
                    txtProgress.ScrollToCaret()
                    progBar.Value = 10
                    ' A False result ends the whole sync. The later steps and the LASTSYNC_DB save
                    ' are skipped, though Finally still runs.
                    If Not fp_GetTimeEntriesFromPPC() Then Exit Sub
                    txtProgress.Text = txtProgress.Text & "Copying TimeEntries from Device to PC Completed." & vbCrLf
                    txtProgress.SelectionStart = Len(txtProgress.Text)
                    txtProgress.ScrollToCaret()
                    progBar.Value = 15
                Catch ceexp As SqlCeException
                    ' A SQL CE failure shows only the stack trace, then gp_OpenConnectionCE(False)
                    ' is called. If that returns False the sync stops; otherwise it goes on to the
                    ' next checked step.
                    MsgBox(ceexp.StackTrace.ToString(), MsgBoxStyle.Critical, "fp_GetTimeEntriesFromPPC")
                    If Not gp_OpenConnectionCE(False) Then Exit Sub
                Catch ex As Exception
                    ' Any other exception is reported and the sync carries on with the next
                    ' checked step.
                    MsgBox(ex.StackTrace.ToString(), MsgBoxStyle.Critical, "fp_GetTimeEntriesFromPPC")
                End Try
            End If

            If chkSyncEEFromD2PC.CheckState = CheckState.Checked Then
                ' Download from PPC, copy to temp table then pass thru for valid data
                txtProgress.Text = txtProgress.Text & "Downloading from Device..." & vbCrLf
                txtProgress.SelectionStart = Len(txtProgress.Text)
                txtProgress.ScrollToCaret()
                progBar.Value = 20
                Try
                    txtProgress.Text = txtProgress.Text & "Starting to Copy Expense Entries from Device to PC ..." & vbCrLf
                    txtProgress.SelectionStart = Len(txtProgress.Text)
                    txtProgress.ScrollToCaret()
                    progBar.Value = 25
                    ' Same rule as for time entries: False stops every later step and the registry
                    ' save.
                    If Not fp_GetExpenseLogEntriesFromPPC() Then Exit Sub
                    txtProgress.Text = txtProgress.Text & "Starting to Copy Expense Entries from Device to PC ..." & vbCrLf
                    txtProgress.SelectionStart = Len(txtProgress.Text)
                    txtProgress.ScrollToCaret()
                    progBar.Value = 30
                Catch ceexp As SqlCeException
                    MsgBox(ceexp.StackTrace.ToString(), MsgBoxStyle.Critical, "fp_GetExpenseLogEntriesFromPPC")
                    If Not gp_OpenConnectionCE(False) Then Exit Sub
                Catch ex As Exception
                    MsgBox(ex.StackTrace.ToString(), MsgBoxStyle.Critical, "fp_GetExpenseLogEntriesFromPPC")
                End Try
            End If

            If chkSyncP2D.CheckState = CheckState.Checked Then
                ' Copy data from PC to PPC
                Try
                    txtProgress.Text = txtProgress.Text & "Starting to Copy Data from PC to Device ..." & vbCrLf
                    txtProgress.SelectionStart = Len(txtProgress.Text)
                    txtProgress.ScrollToCaret()
                    progBar.Value = 35
                    ' Its return value is not checked, so only an exception marks this step as
                    ' failed.
                    fp_CopyDataFromDesktopToPPC()
                    txtProgress.Text = txtProgress.Text & "Copying Data from PC to Device Completed." & vbCrLf
                    txtProgress.SelectionStart = Len(txtProgress.Text)
                    txtProgress.ScrollToCaret()
                    progBar.Value = 95
                Catch ceexp As SqlCeException
                    MsgBox(ceexp.StackTrace.ToString(), MsgBoxStyle.Critical, "fp_CopyDataFromDesktopToPPC")
                    If Not gp_OpenConnectionCE(False) Then Exit Sub
                Catch ex As Exception
                    MsgBox(ex.StackTrace.ToString(), MsgBoxStyle.Critical, "fp_CopyDataFromDesktopToPPC")
                Finally
                End Try
            End If
            ' Saved whenever the run reaches this point, including runs where a step's exception
            ' was handled by that step's own Catch. This is the value the mismatch check above
            ' compares against next time.
            If chkSQLServer.CheckState = CheckState.Checked Then
                gf_SaveRegSetting("CE08", "GENERAL", "LASTSYNC_DB", cmbDatabase.Text)
            Else
                gf_SaveRegSetting("CE08", "GENERAL", "LASTSYNC_DB", txtDataPath.Text)
            End If
            txtProgress.Text = txtProgress.Text & "Data Transfer about to complete ..." & vbCrLf
            txtProgress.SelectionStart = Len(txtProgress.Text)
            txtProgress.ScrollToCaret()
            progBar.Value = 100
        Catch ex As Exception
            ' Exceptions outside the per-step handlers land here, such as those from the user or
            ' registry checks. When this happens before the save above, LASTSYNC_DB is not
            ' updated.
            MsgBox(ex.StackTrace.ToString(), MsgBoxStyle.Critical, "cmdSync")
            txtProgress.Text = txtProgress.Text & "Errors encountered during the Sync Process." & vbCrLf
            txtProgress.SelectionStart = Len(txtProgress.Text)
            txtProgress.ScrollToCaret()
            progBar.Value = 100
        Finally
            Cursor.Current = Cursors.Default
            cmdSync.Enabled = True
            ' Runs along every exit path. That includes the permission exit, which happens before
            ' gp_cnGlobal(True), so these calls are made then too.
            Call gp_OpenConnectionCE(False)
            Call gp_cnGlobal(False)
            txtProgress.Text = txtProgress.Text & "Data Transfer completed" & vbCrLf
            txtProgress.SelectionStart = Len(txtProgress.Text)
            txtProgress.ScrollToCaret()
            progBar.Value = 100
            ' Set to 100 and then straight back to 0, so the bar is empty once the button is
            ' usable again.
            progBar.Value = 0
            txtProgress.Text = txtProgress.Text & "Sync operation ends at : " & Now & vbCrLf
            txtProgress.SelectionStart = Len(txtProgress.Text)
            txtProgress.ScrollToCaret()
        End Try

    End Sub

    ''' <summary>
    ''' Rounds hours up to the next multiple of fdbl_TimeIncr and returns an Object. That is the
    ''' input unchanged when the increment is 0, a string from Format when it is at most 0.01, and
    ''' otherwise a Double. hours is ByRef but never written. Under On Error Resume Next a failing
    ''' statement is skipped, and the result is set to hours first, so an early error still returns
    ''' the input.
    ''' </summary>
    Public Function ff_RedoHours(ByRef hours As Double) As Object

        On Error Resume Next
        Dim tempHours As Object
        Dim tempIntHours As Double
        Dim tempDecHours As Double
        Dim dblIncrHundredths As Double
        Dim tempCheck As Double
        Dim strWork As String
        Dim dblWork As Double
        Dim dblWork2 As Double
        Dim intWholeIncrs As Integer

        ff_RedoHours = hours

        If fdbl_TimeIncr = 0 Then

            tempHours = hours

        ElseIf fdbl_TimeIncr <= 0.01 Then

            ' Format rounds to two decimals, for example 3.456 gives "3.46".
            tempHours = Format(hours, "#####.##")

        Else

            tempHours = Int(hours)
            tempDecHours = hours - Int(hours)
            ' The fraction is rounded to hundredths first. With a 0.5 increment, 7.004 gives 0.00
            ' and stays 7, while 7.999 gives 1.00: two whole increments, and 100 Mod 50 = 0, so
            ' the result is 7 + 1.0 = 8.
            tempDecHours = Format(tempDecHours, "####0.00")
            ' intWholeIncrs is the count of whole increments in the fraction. With a 0.5 increment, 7.25
            ' gives fraction 0.25, intWholeIncrs 0 and 25 Mod 50 = 25, so the fraction becomes (0 + 1) * 0.5
            ' and the result is 7.5. For 7.5, intWholeIncrs is 1 and 50 Mod 50 = 0, so it stays 7.5.
            intWholeIncrs = Int(Str(tempDecHours / fdbl_TimeIncr))
            dblIncrHundredths = (100 * fdbl_TimeIncr)
            dblWork = 100 * tempDecHours
            dblWork2 = Int(dblWork)
            ' Mod needs whole hundredths, so both sides go through Int. Increments up to 0.01 took
            ' the branch above, so Int(dblIncrHundredths) is at least 1 here and Mod never divides
            ' by 0. With 0.25 and 3.1, the fraction is 10 hundredths and 10 Mod 25 = 10, so the
            ' fraction becomes 0.25 and the result is 3.25.
            tempCheck = Int(dblWork2) Mod Int(dblIncrHundredths)

            If tempCheck = 0 Then

                tempDecHours = intWholeIncrs * fdbl_TimeIncr

            Else

                tempDecHours = (intWholeIncrs + 1) * fdbl_TimeIncr

            End If

            ' The whole-hour part is kept as is. Only the fraction changes, and it reaches a full
            ' 1.0 in cases like 7.999 above.
            tempHours = tempHours + tempDecHours

        End If

        ff_RedoHours = tempHours

    End Function

    ''' <summary>
    ''' Works out the rates for an employee, an activity (AC) and a fee schedule (FS). It writes
    ''' them into fs_BillRate, fs_CostRate, fd_AC_MinHours and the tax fields rather than returning
    ''' them; OT = -1 selects the overtime paths. When no ACTIVITY row matches AC, nothing runs
    ''' after the tax flag reset and the rate fields keep their earlier values. The ByRef arguments
    ''' are read but never assigned.
    ''' </summary>
    Public Sub fp_FeeSchedCheck(ByRef empID As String, ByRef ProjID As String, ByRef AC As String, ByRef FS As String, ByRef OT As Short, ByRef AC_RateSwitch As Boolean)

        Dim sSql As String
        Dim dbThis As OleDb.OleDbDataAdapter
        Dim fs_BillType As String
        Dim fd_BillUnits As Double
        Dim fs_CostType As String
        Dim fd_CostUnits As Double

        Cursor.Current = Cursors.WaitCursor
        ' Reset on every call. A non-zero value in any of the three tax rates sets it to -1 below.
        fd_TETaxFlag = 0

        ' Get activity600 details
        sSql = "SELECT * FROM ACTIVITY WHERE ActivityID = ?"
        dbThis = New OleDb.OleDbDataAdapter(sSql, cnGlobal)
        ' The & "" turns a Nothing AC into an empty string before it is bound.
        dbThis.SelectCommand.Parameters.AddWithValue("?", AC & "")
        ' dsGeneral is shared, and Fill adds rows to a table that already exists. Without Clear,
        ' Rows(0) could be a row left from an earlier call.
        If dsGeneral.Tables("Activity") IsNot Nothing Then dsGeneral.Tables("Activity").Clear()
        dbThis.Fill(dsGeneral, "Activity")
        dbThis.Dispose()

        If dsGeneral.Tables("Activity").Rows.Count > 0 Then

            With dsGeneral.Tables("Activity")
                If Not IsDBNull(.Rows(0)("AC_MinHours")) Then
                    ' A null or zero minimum leaves fd_AC_MinHours at the 0 each entry starts with.
                    If .Rows(0)("AC_MinHours") <> 0 Then fd_AC_MinHours = .Rows(0)("AC_MinHours")
                End If
                ' Each tax rate is reset to "0" first, so a null or zero value leaves "0" rather
                ' than the previous activity's rate.
                fd_Tax1_Rate = "0"
                If Not IsDBNull(.Rows(0)("Tax1_Rate")) Then
                    If .Rows(0)("Tax1_Rate") <> 0 Then
                        fd_Tax1_Rate = .Rows(0)("Tax1_Rate")
                        fd_TETaxFlag = -1
                    End If
                End If
                fd_Tax2_Rate = "0"
                If Not IsDBNull(.Rows(0)("Tax2_Rate")) Then
                    If .Rows(0)("Tax2_Rate") <> 0 Then
                        fd_Tax2_Rate = .Rows(0)("Tax2_Rate")
                        fd_TETaxFlag = -1
                    End If
                End If
                fd_Tax3_Rate = "0"
                If Not IsDBNull(.Rows(0)("Tax3_Rate")) Then
                    If .Rows(0)("Tax3_Rate") <> 0 Then
                        fd_Tax3_Rate = .Rows(0)("Tax3_Rate")
                        fd_TETaxFlag = -1
                    End If
                End If
                ' With the switch on, the activity's own rates become the starting values. A null
                ' rate becomes "" through & "", which the no-fee-schedule branch below does not
                ' treat as "0".
                If AC_RateSwitch = True Then
                    fs_BillRate = .Rows(0)("AC_BillRate") & ""
                    fs_CostRate = .Rows(0)("AC_CostRate") & ""
                End If
            End With
            ' Is there a fee schedule?

            sSql = "SELECT fsd.FSID, fsd.ActivityID, fsd.FSBillRate, fsd.FSCostRate, fsd.FSOTMulti, "
            ' Selects fee schedule lines for FS that match the activity directly or through an
            ' activity group, and the employee directly or through an employee group. Employee
            ' joins to the group member and Employee_1 to the line's own employee. Positions in
            ' this SELECT list fix the column numbers 13 and 17 used below, so reordering it
            ' changes which rates are read.
            sSql = sSql & "fsd.EmployeeID, fsd.FSDirectMulti, fsd.EGID, fsd.AGID, fsd.FSBRMarkup, fsd.FSMinHours, "
            sSql = sSql & "ActivityGroupDetail.ActivityID , EmployeeGroupDetail.EmployeeID, "
            sSql = sSql & "Employee.EmpBillRate, Employee.EmpCostRate, Employee.EmpOTCostRate, "
            sSql = sSql & "Employee.EmpOTBillRate, Employee_1.EmpBillRate, Employee_1.EmpOTCostRate "
            sSql = sSql & " FROM Employee RIGHT JOIN (((FeeScheduleDetail AS fsd LEFT JOIN ActivityGroupDetail "
            sSql = sSql & "ON fsd.AGID = ActivityGroupDetail.AGID) LEFT JOIN EmployeeGroupDetail ON "
            sSql = sSql & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
            sSql = sSql & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
            sSql = sSql & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
            ' There is no ORDER BY, so when several lines match, Rows(0) below is whichever row
            ' the database returns first.
            sSql = sSql & " WHERE ((FSID = ?) "
            sSql = sSql & " AND ((fsd.ActivityID = ? OR "
            sSql = sSql & "ActivityGroupDetail.ActivityID = ?) AND "
            sSql = sSql & "(fsd.EmployeeID = ? OR "
            sSql = sSql & "EmployeeGroupDetail.EmployeeID = ?)));"

            dbThis = New OleDb.OleDbDataAdapter(sSql, cnGlobal)
            ' OleDb binds ? markers by position, so values must be added in this order: FS, the
            ' activity twice, then the employee twice.
            dbThis.SelectCommand.Parameters.AddWithValue("?", FS & "")
            dbThis.SelectCommand.Parameters.AddWithValue("?", Trim(AC))
            dbThis.SelectCommand.Parameters.AddWithValue("?", Trim(AC))
            dbThis.SelectCommand.Parameters.AddWithValue("?", Trim(empID))
            dbThis.SelectCommand.Parameters.AddWithValue("?", Trim(empID))
            If dsGeneral.Tables("FS") IsNot Nothing Then dsGeneral.Tables("FS").Clear()
            dbThis.Fill(dsGeneral, "FS")
            dbThis.Dispose()
            ' When no fee schedule line matches, the code falls back to the employee's own rates.
            If dsGeneral.Tables("FS").Rows.Count = 0 Then
                'This code is for EE without EG -- EID directly assigned to AID, but FS still ff_GetRefCode EG records
                sSql = "SELECT EmpBillRate, EmpCostRate FROM EMPLOYEE WHERE EmployeeID = ?"
                dbThis = New OleDb.OleDbDataAdapter(sSql, cnGlobal)
                dbThis.SelectCommand.Parameters.AddWithValue("?", empID & "")
                If dsGeneral.Tables("Employee") IsNot Nothing Then dsGeneral.Tables("Employee").Clear()
                dbThis.Fill(dsGeneral, "Employee")
                dbThis.Dispose()
                ' Under Option Strict Off, OT is compared with "-1" as a number. So overtime
                ' entries get no employee rate here and the rate fields keep their current values.
                If dsGeneral.Tables("Employee").Rows.Count > 0 And OT <> "-1" Then  'No OT or No AC Rate Switch or not drct bill and FS Bill n Cost rate are 0
                    ' With the switch on and activity rates "0" and "0", the employee's rates
                    ' replace them. A "" from a null activity rate, or any non-zero rate, keeps
                    ' the activity's rates.
                    If AC_RateSwitch = False Or (fs_BillRate = "0" And fs_CostRate = "0") Then 'Bill n Cost rate @ fs level are 0
                        fs_BillRate = dsGeneral.Tables("Employee").Rows(0)("EmpBillRate")
                        fs_CostRate = dsGeneral.Tables("Employee").Rows(0)("EmpCostRate")
                    End If
                End If  'If dsGeneral.Rows.Count > 0 Then
            Else
                With dsGeneral.Tables("FS")
                    Dim fs_MinHours As String
                    Dim fs_BRMarkup As String
                    Dim fs_DirectMulti As String
                    Dim fs_Cost As String
                    Dim fs_Bill As String
                    Dim fs_OTMulti As String

                    fs_Bill = .Rows(0)("FSBillRate") & ""
                    fs_Cost = .Rows(0)("FSCostRate") & ""
                    fs_OTMulti = .Rows(0)("FSOTMulti") & ""
                    fs_DirectMulti = .Rows(0)("FSDirectMulti") & ""
                    fs_BRMarkup = .Rows(0)("FSBRMarkup") & ""
                    fs_MinHours = .Rows(0)("FSMinHours") & ""
                    ' A bill rate on the fee schedule line takes precedence over the activity or
                    ' employee rate.
                    If fs_Bill <> "" Then 'overide the rate applied at the assignment level
                        Select Case OT
                            Case -1 'OT
                                If fs_OTMulti <> "" And fs_OTMulti <> "0" Then
                                    Dim fs_EmployeeBillRate As String
                                    fs_EmployeeBillRate = .Rows(0)("FSBillRate") & ""
                                    If fs_EmployeeBillRate = "" Then fs_EmployeeBillRate = .Rows(0)("Employee_1.EmpBillRate")
                                    ' For example, FSBillRate 100 and FSOTMulti 1.5 give 150. The
                                    ' string and the field are multiplied as numbers and the
                                    ' product is stored back as a string.
                                    fs_BillRate = fs_EmployeeBillRate * .Rows(0)("FSOTMulti")
                                    Dim fs_EmployeeCostRate As String
                                    fs_EmployeeCostRate = .Rows(0)("FSCostRate") & ""
                                    If fs_EmployeeCostRate = "" Then fs_EmployeeCostRate = .Rows(0)("Employee_1.EmpOTCostRate") & ""
                                    fs_EmployeeCostRate = Trim(fs_EmployeeCostRate) & ""
                                    ' When FSCostRate and the employee's overtime cost rate are
                                    ' both null, the cost rate is left as it was.
                                    If fs_EmployeeCostRate <> "" Then
                                        fs_CostRate = fs_EmployeeCostRate * .Rows(0)("FSOTMulti")
                                    End If
                                Else 'no OT
                                    ' Overtime without a usable multiplier (blank or "0") takes
                                    ' the plain fee schedule rates. A null FSCostRate leaves
                                    ' fs_CostRate unchanged.
                                    fs_BillRate = .Rows(0)("FSBillRate")
                                    If IsDBNull(.Rows(0)("FSCostRate")) = False Then fs_CostRate = .Rows(0)("FSCostRate")
                                End If  'if OT
                            Case Else
                                fs_BillRate = .Rows(0)("FSBillRate")
                                If IsDBNull(.Rows(0)("FSCostRate")) = False Then fs_CostRate = .Rows(0)("FSCostRate")
                        End Select
                    Else 'Fee Schedule Bill rate is blank
                        ' Here a multiplier of "0" is accepted, unlike in the branch above, and it
                        ' yields a bill rate of 0.
                        If OT = -1 And fs_OTMulti <> "" Then
                            Dim fs_EmployeeBillRate As String
                            fs_EmployeeBillRate = .Rows(0)("FSBillRate") & ""
                            ' The employee's bill rate is that of the line's own employee (Employee_1, column 17) or,
                            ' on a line for an employee group, of the member (Employee, column 13): Jet names these
                            ' columns Employee_1.EmpBillRate and Employee.EmpBillRate, SQL Server EmpBillRate1 and EmpBillRate.
                            If fs_EmployeeBillRate = "" Then fs_EmployeeBillRate = IIf(IsDBNull(.Rows(0)(17)), .Rows(0)(13), .Rows(0)(17))
                            fs_BillRate = fs_EmployeeBillRate * .Rows(0)("FSOTMulti")
                            Dim fs_EmployeeCostRate As String
                            fs_EmployeeCostRate = .Rows(0)("FSCostRate") & ""
                            If fs_EmployeeCostRate = "" Then fs_EmployeeCostRate = .Rows(0)("Employee_1.EmpOTCostRate") & ""
                            fs_EmployeeCostRate = Trim(fs_EmployeeCostRate) & ""
                            If fs_EmployeeCostRate <> "" Then
                                fs_CostRate = fs_EmployeeCostRate * .Rows(0)("FSOTMulti")
                            End If
                        Else '2nd level fs override
                            ' FSBRMarkup multiplies the employee's bill rate, for example 80 ×
                            ' 1.25 = 100. Only when it is blank is FSDirectMulti applied to
                            ' EmpCostRate, which is the group member's cost rate taken from
                            ' Employee.
                            If fs_BRMarkup <> "" Then
                                fs_BillRate = IIf(IsDBNull(.Rows(0)(17)), .Rows(0)(13), .Rows(0)(17)) * .Rows(0)("FSBRMarkup")
                            Else
                                If fs_DirectMulti <> "" Then
                                    fs_BillRate = .Rows(0)("EmpCostRate") * .Rows(0)("FSDirectMulti")
                                End If
                            End If
                            ' When neither a markup nor a direct multiplier is set, the bill rate
                            ' keeps its earlier value and only the cost rate may change here.
                            If IsDBNull(.Rows(0)("FSCostRate")) = False Then fs_CostRate = .Rows(0)("FSCostRate")
                        End If  ' OT
                    End If  ' fs_Bill <> ""
                End With
            End If 'dsFS.Rows.Count = 0 Then
        End If ' If dsGeneral.Rows.Count > 0 Then  'no records in ACTIVITY

    End Sub

End Class
