' Looks up tax rates and markup for activity and expense codes and supports the form's database
' setup controls. Each lookup fills a named table in the shared dataset dsGeneral and copies
' non-zero rates into form-level fields, setting a flag to -1 when any rate is non-zero.
' fp_ExpFeeSchedCheck then overwrites the expense fields from fee schedule detail rows that match
' the current schedule, expense and employee, either directly or through groups. The database part
' lists server catalogs that hold a BQSTable table, checks a chosen database by its version
' number, and lets the user browse for a data path. All results pass through shared fields such as
' gs_ConnectString, gs_DBPassword, cnGlobal and the rate fields, so each call overwrites what an
' earlier call left.
Imports System.Data.OleDb
Imports BQUserManagment90
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Expense markup: fp_GetExpenseTax sets it to the expense's non-zero ExpMarkup or 0, and
    ''' fp_ExpFeeSchedCheck replaces it with FSExpMarkup from any fee schedule row where that column
    ''' is not null.
    ''' </summary>
    Public fd_ExpMarkup As Double
    ''' <summary>
    ''' 0 while no expense rate applies and -1 once any of the three expense rates is non-zero; the
    ''' markup never changes it.
    ''' </summary>
    Public fd_ELTaxFlag As Integer
    ''' <summary>
    ''' ExpCost of the last matching fee schedule row, held as text; concatenating with "" turns a
    ''' null cost into an empty string.
    ''' </summary>
    Public fs_Cost As String

    ''' <summary>
    ''' fd_ExpMarkup cmdBrowse_Click runs this button's Click handler through PerformClick, so
    ''' verification follows every browse.
    ''' </summary>
    Friend WithEvents CmdVerify As System.Windows.Forms.Button

    ''' <summary>
    ''' Loads the ACTIVITY row for pActID into the "Activity1" table and copies its minimum hours
    ''' and three tax rates from the first row. For example, Tax1_Rate 0.05, a null Tax2_Rate and a
    ''' zero Tax3_Rate give fd_Tax1_Rate 0.05, the other two "0", and fd_TETaxFlag -1. When no row
    ''' is found, only the flag is reset and the rate fields keep the previous activity's values.
    ''' </summary>
    Public Sub fp_GetActivityTax(ByVal pActID As String)
        '*** FUNCTION: Get any taxes associated with this code
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        fd_TETaxFlag = 0.0#

        Dim sQuery As String = "SELECT * FROM ACTIVITY WHERE ActivityID = ?"
        Dim adpDetailsT As New OleDbDataAdapter(sQuery, cnGlobal)
        ' OleDb binds ? placeholders by position, so the parameter name is only a label; a null id
        ' is sent as an empty string.
        adpDetailsT.SelectCommand.Parameters.AddWithValue("@ActivityID", If(pActID, ""))

        ' Clearing first keeps Fill from adding this activity's rows beside the previous lookup's,
        ' which would let Rows(0) still be the earlier activity.
        If dsGeneral.Tables("Activity1") IsNot Nothing Then
            dsGeneral.Tables("Activity1").Clear()
        End If

        adpDetailsT.Fill(dsGeneral, "Activity1")

        adpDetailsT.Dispose()

        'CLEAR THE FEES BEFORE THE RECALCULATE RESULT IN COST FEE
        If dsGeneral.Tables("Activity1").Rows.Count > 0 Then
            ' Only the first returned row is read, even if the query returns more than one.
            With dsGeneral.Tables("Activity1")
                ' fd_AC_MinHours is only overwritten by a non-zero value; a null or zero minimum
                ' leaves the 0 that each entry starts with.
                If Not IsDBNull(.Rows(0).Item("AC_MinHours")) Then
                    If .Rows(0).Item("AC_MinHours") <> 0 Then
                        fd_AC_MinHours = .Rows(0).Item("AC_MinHours")
                    End If
                End If
                ' Each rate is reset before its check, so a null or zero column never keeps the
                ' previous activity's rate.
                fd_Tax1_Rate = "0"
                If Not IsDBNull(.Rows(0).Item("Tax1_Rate")) Then
                    If .Rows(0).Item("Tax1_Rate") <> 0 Then
                        fd_Tax1_Rate = .Rows(0).Item("Tax1_Rate")
                        fd_TETaxFlag = -1
                    End If
                End If
                fd_Tax2_Rate = "0"
                If Not IsDBNull(.Rows(0).Item("Tax2_Rate")) Then
                    If .Rows(0).Item("Tax2_Rate") <> 0 Then
                        fd_Tax2_Rate = .Rows(0).Item("Tax2_Rate")
                        fd_TETaxFlag = -1
                    End If
                End If
                fd_Tax3_Rate = "0"
                If Not IsDBNull(.Rows(0).Item("Tax3_Rate")) Then
                    If .Rows(0).Item("Tax3_Rate") <> 0 Then
                        fd_Tax3_Rate = .Rows(0).Item("Tax3_Rate")
                        fd_TETaxFlag = -1
                    End If
                End If
            End With
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Same pattern as fp_GetActivityTax, for the Expense row of pExpID in the "Expense" table. It
    ''' fills the three expense rate fields and fd_ExpMarkup and sets fd_ELTaxFlag to -1 when any
    ''' rate is non-zero. If no row matches, every field except the flag keeps its previous value.
    ''' </summary>
    Public Sub fp_GetExpenseTax(ByVal pExpID As String)
        '*** FUNCTION: Get any taxes associated with this code
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        fd_ELTaxFlag = 0

        Dim sQuery As String = "SELECT * FROM Expense WHERE ExpID = ?"
        Dim adpDetailsT As New OleDbDataAdapter(sQuery, cnGlobal)
        adpDetailsT.SelectCommand.Parameters.AddWithValue("@ExpID", If(pExpID, ""))

        ' Cleared for the same reason as "Activity1": without it, Rows(0) could belong to an
        ' earlier expense.
        If dsGeneral.Tables("Expense") IsNot Nothing Then
            dsGeneral.Tables("Expense").Clear()
        End If

        adpDetailsT.Fill(dsGeneral, "Expense")

        adpDetailsT.Dispose()

        'CLEAR THE FEES BEFORE THE RECALCULATE RESULT IN COST FEE
        If dsGeneral.Tables("Expense").Rows.Count > 0 Then
            With dsGeneral.Tables("Expense")
                fd_Tax1_RateExp = CDbl("0")
                If Not IsDBNull(.Rows(0).Item("Tax1_Rate")) Then
                    If .Rows(0).Item("Tax1_Rate") <> 0 Then
                        fd_Tax1_RateExp = .Rows(0).Item("Tax1_Rate")
                        fd_ELTaxFlag = -1
                    End If
                End If
                fd_Tax2_RateExp = CDbl("0")
                If Not IsDBNull(.Rows(0).Item("Tax2_Rate")) Then
                    If .Rows(0).Item("Tax2_Rate") <> 0 Then
                        fd_Tax2_RateExp = .Rows(0).Item("Tax2_Rate")
                        fd_ELTaxFlag = -1
                    End If
                End If
                fd_Tax3_RateExp = CDbl("0")
                If Not IsDBNull(.Rows(0).Item("Tax3_Rate")) Then
                    If .Rows(0).Item("Tax3_Rate") <> 0 Then
                        fd_Tax3_RateExp = .Rows(0).Item("Tax3_Rate")
                        fd_ELTaxFlag = -1
                    End If
                End If
                ' The markup is read like a rate, but a non-zero markup alone leaves fd_ELTaxFlag
                ' at 0.
                fd_ExpMarkup = CDbl("0")
                If Not IsDBNull(.Rows(0).Item("ExpMarkup")) Then
                    If .Rows(0).Item("ExpMarkup") <> 0 Then
                        fd_ExpMarkup = .Rows(0).Item("ExpMarkup")
                    End If
                End If
            End With
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Replaces the expense cost, markup and tax fields with values from the fee schedule
    ''' fs_CurrProjFS when one of its detail rows fits both the expense and the employee. A project
    ''' for which gf_IsProjectTaxExempted returns True gets all rates zeroed and the flag cleared,
    ''' whatever the schedule holds. If no detail row matches, the fields keep whatever earlier
    ''' calls left.
    ''' </summary>
    Public Sub fp_ExpFeeSchedCheck(ByRef empID As String, ByRef ProjID As String, ByRef ExpID As String, ByRef fs_CurrProjFS As String)
        Dim odrExp As OleDbDataReader
        Dim cmdExpenseFS As New OleDbCommand()
        Dim sFSQuery As String
        '*** FUNCTION: To find the tax for a exp,activity,reset of parent cost/fee
        Dim sQuery As String = "SELECT * FROM Expense WHERE ExpID = ?"
        Dim adpDetailsT As New OleDbDataAdapter(sQuery, cnGlobal)
        adpDetailsT.SelectCommand.Parameters.AddWithValue("@ExpID", If(ExpID, ""))
        If dsGeneral.Tables("Expense2") IsNot Nothing Then
            dsGeneral.Tables("Expense2").Clear()
        End If

        ' The "Expense2" row is only counted, to decide whether to search the fee schedule at all;
        ' none of its columns are read here.
        adpDetailsT.Fill(dsGeneral, "Expense2")
        adpDetailsT.Dispose()
        Try
            gp_cnGlobal(True)
            'CLEAR THE FEES BEFORE THE RECALCULATE RESULT IN COST FEE
            If dsGeneral.Tables("Expense2").Rows.Count > 0 Then
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                sFSQuery = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
                sFSQuery &= "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID, "
                sFSQuery &= "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
                ' A detail row qualifies when its ExpID matches, or its XGID group contains the
                ' expense, and when its EmployeeID matches, or its EGID group contains the
                ' employee. The LEFT JOINs keep detail rows that have no group, so a direct match
                ' still qualifies.
                sFSQuery &= " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
                sFSQuery &= "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
                sFSQuery &= "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                sFSQuery &= "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                sFSQuery &= "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                sFSQuery &= " WHERE ((FSExpID = ?) "
                sFSQuery &= " AND ((fsd.ExpID = ? OR "
                sFSQuery &= "ExpenseGroupDetail.ExpID = ?) AND "
                sFSQuery &= "(fsd.EmployeeID = ? OR "
                sFSQuery &= "EmployeeGroupDetail.EmployeeID = ?)));"


                With cmdExpenseFS
                    .CommandType = CommandType.Text
                    .Connection = cnGlobal
                    .CommandText = sFSQuery
                    ' The order must follow the ? placeholders: schedule, direct expense, group
                    ' expense, direct employee, group employee. ExpID and empID are each bound
                    ' twice.
                    .Parameters.AddWithValue("@FSExpID", If(fs_CurrProjFS, ""))
                    .Parameters.AddWithValue("@ExpID", Trim(ExpID))
                    .Parameters.AddWithValue("@GroupExpID", Trim(ExpID))
                    .Parameters.AddWithValue("@EmployeeID", Trim(empID))
                    .Parameters.AddWithValue("@GroupEmployeeID", Trim(empID))
                    ' The timeout comes from a stored setting with "90" as the default and is
                    ' converted from text to the property's integer type.
                    .CommandTimeout = gf_GetRegSetting("BQ90", "GENERAL", "CommandTimeOut", "90", False)

                    odrExp = .ExecuteReader()
                End With

                ' Every matching row overwrites the same fields, so the last row read wins. With
                ' no ORDER BY, the database decides which row that is, for instance when an
                ' employee matches both directly and through a group.
                While odrExp.Read
                    objMain.fs_Cost = odrExp.Item("ExpCost") & ""
                    ' A null markup leaves the expense's own, as a null cost leaves the entry's.
                    If Not IsDBNull(odrExp.Item("FSExpMarkup")) Then objMain.fd_ExpMarkup = odrExp.Item("FSExpMarkup")
                    If gf_IsProjectTaxExempted(ProjID) Then
                        fd_Tax1_RateExp = 0.0#
                        fd_Tax2_RateExp = 0.0#
                        fd_Tax3_RateExp = 0.0#
                        fd_ELTaxFlag = 0
                    Else
                        ' The flag is reset for each row, so only the rates of the row read last
                        ' decide it.
                        fd_ELTaxFlag = 0
                        fd_Tax1_RateExp = 0.0#
                        If Not IsDBNull(odrExp.Item("Tax1_Rate")) Then
                            If odrExp.Item("Tax1_Rate") <> 0 Then
                                fd_Tax1_RateExp = odrExp.Item("Tax1_Rate")
                                fd_ELTaxFlag = -1
                            End If
                        End If
                        fd_Tax2_RateExp = 0.0#
                        If Not IsDBNull(odrExp.Item("Tax2_Rate")) Then
                            If odrExp.Item("Tax2_Rate") <> 0 Then
                                fd_Tax2_RateExp = odrExp.Item("Tax2_Rate")
                                fd_ELTaxFlag = -1
                            End If
                        End If
                        fd_Tax3_RateExp = 0.0#
                        If Not IsDBNull(odrExp.Item("Tax3_Rate")) Then
                            If odrExp.Item("Tax3_Rate") <> 0 Then
                                fd_Tax3_RateExp = odrExp.Item("Tax3_Rate")
                                fd_ELTaxFlag = -1
                            End If
                        End If

                    End If
                End While
            End If

        Catch ex As Exception
            ' Errors are reported and not rethrown, so the fields keep whatever values were set
            ' before the failure.
            gp_ExceptionHandler(ex, False)
        Finally
            ' The reader is closed and the command disposed whether the query ran, failed or was
            ' never executed.
            If odrExp IsNot Nothing Then
                odrExp.Close()
            End If
            cmdExpenseFS.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Checked switches the form to server mode, with server name, login and database list usable.
    ''' Unchecked switches it back to a file path and the browse button.
    ''' </summary>
    Private Sub chkSQLServer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSQLServer.CheckedChanged
        If chkSQLServer.CheckState = CheckState.Checked Then
            txtServerName.Enabled = True
            txtSaID.Enabled = True
            txtSaPwd.Enabled = True
            cmbDatabase.Visible = True
            txtDataPath.Visible = False
            cmdBrowse.Visible = False
        Else
            txtServerName.Enabled = False
            txtSaID.Enabled = False
            txtSaPwd.Enabled = False
            cmbDatabase.Visible = False
            txtDataPath.Visible = True
            cmdBrowse.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Fills the database list when it drops down. It connects to the server with the entered login
    ''' or Windows authentication, rejects servers below major version 7, and lists only catalogs
    ''' that contain a BQSTable table. Each failure shows a message and returns before the list is
    ''' rebuilt.
    ''' </summary>
    Private Sub cmbDatabase_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDatabase.DropDown
        ' The server name and admin ID are required even when Windows authentication is chosen.
        If txtServerName.Text = "" Or txtSaID.Text = "" Then
            System.Windows.Forms.MessageBox.Show("Server Name or admin ID can not be blank", "WARNING", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If


        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Dim con As New OleDbConnection()
        Dim lp1 As Int16
        Dim sDBName As String
        Dim sd_Table As DataTable
        Dim sd_Table2 As DataTable

        gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text.Trim & ";Initial Catalog=;User ID=" & txtSaID.Text.Trim & ";Password=" & txtSaPwd.Text.Trim & ";"

        If chkUseWinAuth.Checked = True Then
            gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text & ";Initial Catalog=" & cmbDatabase.Text.Trim & ";Integrated Security = SSPI;"
        Else
            gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text.Trim & ";Initial Catalog=" & cmbDatabase.Text.Trim & ";User ID=" & txtSaID.Text.Trim & ";Password=" & txtSaPwd.Text.Trim()
        End If

        ' With Resume Next, a failed Open does not throw; the Err checks below decide what happens
        ' next.
        On Error Resume Next
        With con
            ' Set the data source and provider to use the 
            ' Data Shaping service to open the connection.
            .ConnectionString = gs_ConnectString
            .Open()
        End With

        ' One error number clears the list and reports a missing database; any other non-zero
        ' number is shown with its description.
        If Err.Number = 5 Then
            'Can not open Database or database not there
            Me.cmbDatabase.Items.Clear()
            MsgBox("Unable to find the database", MsgBoxStyle.Information, "Database not found.")
            con.Close()
            con = Nothing
            Exit Sub
        ElseIf Err.Number <> 0 Then
            System.Windows.Forms.Cursor.Current = Cursors.Default
            MsgBox("Error Occurred:" & Err.Number & vbNewLine & Err.Description, MsgBoxStyle.Information, "Message")
            con.Close()
            con = Nothing
            Exit Sub
        Else
            ' ServerVersion is text, so this is a string comparison on its leading characters: a
            ' value starting "06" fails and one starting "08" passes.
            If con.ServerVersion >= "07" Then
            Else
                System.Windows.Forms.Cursor.Current = Cursors.Default
                MsgBox("BillQuick requires server version 7.0 or better", MsgBoxStyle.Information, "Message")
                con.Close()
                con = Nothing
                Exit Sub
            End If
        End If

        'get list of database on server
        sd_Table = con.GetOleDbSchemaTable(OleDbSchemaGuid.Catalogs, New Object() {Nothing})

        Me.cmbDatabase.Items.Clear()

        For lp1 = 0 To sd_Table.Rows.Count - 1
            sDBName = sd_Table.Rows(lp1)("CATALOG_NAME").ToString
            sDBName = sDBName.ToUpper
            ' Names ending in "ARK" and the listed system and sample databases are skipped; the
            ' comparison uses the upper-cased name.
            If sDBName.Substring(sDBName.Length - 3) = "ARK" Or sDBName = "MASTER" Or sDBName = "MSDB" Or sDBName = "MODEL" Or sDBName = "PUBS" Or sDBName = "NORTHWIND" Then
            Else
                'open all tables for selected database
                sd_Table2 = con.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {sDBName, Nothing, "BQSTable", Nothing})
                ' The Tables restrictions are catalog, schema, table name and type, so this finds
                ' BQSTable in any schema. The name added keeps its original case, not the
                ' upper-cased copy.
                If sd_Table2.Rows.Count > 0 Then
                    Me.cmbDatabase.Items.Add(sd_Table.Rows(lp1)("CATALOG_NAME").ToString)
                End If
                sd_Table2 = Nothing

            End If
        Next
        sd_Table = Nothing

        con.Close()
        con = Nothing
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Points cnGlobal at the chosen database and returns True only when Miscellaneous.VersionNum
    ''' is exactly "9.00". For two listed error numbers, it reads the stored BQSTable password
    ''' through a separate connection, prompts for a new one, saves it encrypted, and jumps back to
    ''' Retry. Every other error returns False, some after a message.
    ''' </summary>
    Private Function isValidDB() As Boolean

        On Error GoTo ErrHand
        Dim conTmp As OleDbConnection
        Dim sMsg As String

        Dim con_cnt As Integer

        gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text.Trim & ";Initial Catalog=" & cmbDatabase.Text.Trim & ";User ID=BillQuickSQL;Password=" & gs_DBPassword

        Dim objUser As Object

        If chkUseWinAuth.Checked = True Then
            gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text & ";Initial Catalog=" & cmbDatabase.Text.Trim & ";Integrated Security = SSPI;"
        Else
            gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text.Trim & ";Initial Catalog=" & cmbDatabase.Text.Trim & ";User ID=" & txtSaID.Text.Trim & ";Password=" & txtSaPwd.Text.Trim()
        End If

        objUser = New clsUserManagment("BQ90", gs_ConnectString, cnGlobal)

        Dim szSql As String
        Dim vUserCount As String
        szSql = "SELECT Miscellaneous.VersionNum From Miscellaneous"

' Re-entered after a password has been set, using the connection string rebuilt in the handler.
Retry:
        ' An OleDbConnection's ConnectionString can only be changed while closed, so an open
        ' cnGlobal is closed first.
        If (cnGlobal.State = ConnectionState.Open) Then
            cnGlobal.Close()
        End If
        With cnGlobal
            .ConnectionString = gs_ConnectString
            .Open()
        End With
        Dim cmd As New OleDbCommand(szSql, cnGlobal)
        vUserCount = cmd.ExecuteScalar()
        cmd.Dispose()
        ' This is an exact text match, so a value such as "9.0" returns False.
        If vUserCount = "9.00" Then
            Return True
        Else
            Return False
        End If

ErrHand:
        ' con_cnt limits recovery: the first four such errors run it, and the fifth returns False.
        If Err.Number = -2147217843 Or Err.Number = 5 Then

            If con_cnt > 3 Then
                Return False
            End If
            con_cnt = con_cnt + 1
            ' Resume 222 clears the error state and continues at label 222, so an error during
            ' recovery comes back to ErrHand.
            Resume 222
222:
            gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text & ";Initial Catalog=" & cmbDatabase.Text & ";User ID= BillQuickGuest ;Password=<guest-password>"
            If chkUseWinAuth.Checked = True Then
                gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text & ";Initial Catalog=" & cmbDatabase.Text.Trim & ";Integrated Security = SSPI;"
            Else
                gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text.Trim & ";Initial Catalog=" & cmbDatabase.Text.Trim & ";User ID=" & txtSaID.Text.Trim & ";Password=" & txtSaPwd.Text.Trim()
            End If

            ' A separate connection, so the stored password can be read and written without
            ' touching cnGlobal.
            conTmp = New OleDbConnection(gs_ConnectString)
            conTmp.Open()
            Dim comSql As New OleDbCommand

            Dim szSQLUpdatePwd As String
            Dim szPwd As String
            Dim comUpdate As OleDbCommand

            With comSql
                .Connection = conTmp
                .CommandType = CommandType.Text
                ' The password is kept encrypted in the BQSTable row whose ParamName is
                ' 'BQDBPassword'.
                .CommandText = "Select ParamValue from BQSTable where ParamName = 'BQDBPassword';"
                szPwd = .ExecuteScalar
            End With
            comSql.Dispose()
            comSql = Nothing
            ' A stored value leads to a prompt, an UPDATE and a retry; no stored value leads to an
            ' INSERT and a return of False with no retry.
            If szPwd <> "" Then
                gs_DBPassword = Trim(szPwd)
                gs_DBPassword = DoDecrypt(gs_DBPassword)
                If gs_DBPassword = "" Then
                    gs_DBPassword = InputBox("Please enter password for BillQuickSQL User", "User Password")
                    ' Encrypting and then decrypting leaves gs_DBPassword as the round-tripped
                    ' text that matches what is stored in the registry and the table.
                    szPwd = DoEncrypt(gs_DBPassword)
                    gs_DBPassword = DoDecrypt(szPwd)
                    gp_WritetoReg("Software\BRINOMEX\CE08", "SQLsaPwd", szPwd)
                    szSQLUpdatePwd = "UPDATE BQSTable SET ParamValue = ? WHERE ParamName = '" & "BQDBPassword" & "'"
                    comUpdate = New OleDbCommand
                    With comUpdate
                        .CommandText = szSQLUpdatePwd
                        .Connection = conTmp
                        .Parameters.AddWithValue("@ParamValue", If(szPwd, ""))
                        .ExecuteNonQuery()
                    End With
                    comUpdate = Nothing
                Else
                    gs_DBPassword = InputBox("Please enter password for BillQuickSQL User", "User Password")
                    szPwd = DoEncrypt(gs_DBPassword)
                    gs_DBPassword = DoDecrypt(szPwd)
                    gp_WritetoReg("Software\BRINOMEX\CE08", "SQLsaPwd", szPwd)
                    szSQLUpdatePwd = "UPDATE BQSTable SET ParamValue = ? WHERE ParamName = '" & "BQDBPassword" & "'"
                    comUpdate = New OleDbCommand
                    With comUpdate
                        .CommandText = szSQLUpdatePwd
                        .Connection = conTmp
                        .Parameters.AddWithValue("@ParamValue", If(szPwd, ""))
                        .ExecuteNonQuery()
                    End With
                    comUpdate = Nothing
                End If
                Err.Clear()

                If chkUseWinAuth.Checked = True Then
                    gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text & ";Initial Catalog=" & cmbDatabase.Text.Trim & ";Integrated Security = SSPI;"
                Else
                    ' Under SQL authentication, the retry logs in with the fixed login and the new
                    ' password instead of the admin ID.
                    gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text.Trim & ";Initial Catalog=" & cmbDatabase.Text.Trim & ";User ID=BillQuickSQL;Password=" & gs_DBPassword
                End If
                conTmp.Close()
                ' Each pass through here has already raised con_cnt, so the loop ends at the limit
                ' checked above.
                GoTo Retry


            Else
                ' No stored row yet, so the prompted password is inserted as a new BQSTable row.
                gs_DBPassword = InputBox("Please enter password for BillQuickSQL User", "User Password")
                szPwd = DoEncrypt(gs_DBPassword)
                gs_DBPassword = DoDecrypt(szPwd)
                gp_WritetoReg("Software\BRINOMEX\CE08", "SQLsaPwd", szPwd)
                szSQLUpdatePwd = "INSERT INTO BQSTable" & " (ParamName, ParamValue) VALUES (" _
             & "'BQDBPassword'," _
             & "?)"

                Dim cmdInsert As New OleDbCommand
                With cmdInsert
                    .CommandText = szSQLUpdatePwd
                    .Connection = conTmp
                    .Parameters.AddWithValue("@ParamValue", If(szPwd, ""))
                    .ExecuteNonQuery()
                End With
                If chkUseWinAuth.Checked = True Then
                    gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text & ";Initial Catalog=" & cmbDatabase.Text.Trim & ";Integrated Security = SSPI;"
                Else
                    gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text.Trim & ";Initial Catalog=" & cmbDatabase.Text.Trim & ";User ID=" & txtSaID.Text.Trim & ";Password=" & txtSaPwd.Text.Trim()
                End If
                cmdInsert = Nothing
            End If

            Err.Clear()


            ' conTmp is closed here only on the INSERT path; the retry path closed it before
            ' jumping.
            If conTmp.State = ConnectionState.Open Then
                conTmp.Close()
                conTmp = Nothing
            End If

            Return False
        Else
            ' Any other error leaves the result False and falls through to the message checks
            ' below.
            isValidDB = False
        End If
        ' Resume LeaveNow clears the error and ends in a False return; each listed number gets its
        ' own message, and one number returns silently.
        If Err.Number = 3356 Then
            sMsg = " An error was detected while trying to open the data file." & vbLf
            sMsg = sMsg & " Seems like the data file is open Exclusively by another user" & vbLf
            sMsg = sMsg & " Error reported by Data Engine is:" & vbLf & ErrorToString(Err.Number)
            MsgBox(sMsg, MsgBoxStyle.Exclamation, "WARNING")
            Resume LeaveNow
        End If
        If Err.Number = -2147467259 Then
            sMsg = " BillQuick CE can not locate your database on [" & gs_ServerName & "] SQL Server.." & vbLf
            MsgBox(sMsg, MsgBoxStyle.Exclamation, "WARNING")
            Resume LeaveNow
        End If



        If Err.Number = -2147217865 Then
            Resume LeaveNow
        End If
        ' Any remaining number other than the two listed gets a generic message. A 3024 error
        ' skips every message and returns False.
        If Err.Number <> 3356 And Err.Number <> 3024 Then
            sMsg = "BillQuick CE can not open your database.." & vbLf
            sMsg = sMsg & "Error reported by Data Engine is:" & vbLf
            sMsg = sMsg & ErrorToString(Err.Number) & vbLf
            MsgBox(sMsg, MsgBoxStyle.Exclamation, "WARNING")
            Resume LeaveNow
        End If

' Resume Next makes sure nothing on the way out raises another error.
LeaveNow:
        On Error Resume Next
        Return False
    End Function

    ''' <summary>
    ''' Puts the path from displayDialog into txtDataPath when one is returned. It then disables
    ''' cmdSync and runs the verify button's handler, even when no path came back.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        Try

            Dim sPath As String = ""

            sPath = displayDialog(True)

            If sPath <> "" Then
                Me.txtDataPath.Text = sPath
            End If
            gp_cnGlobal(False)

            Me.cmdSync.Enabled = False
            CmdVerify.PerformClick()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
