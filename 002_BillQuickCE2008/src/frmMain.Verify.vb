' Validates a chosen data source, either a SQL Server database picked in a combo or a Jet database
' file path, and then prepares the sync screen around it. CmdVerify_Click drives the flow: it
' resolves the database password into shared globals, checks the data version, loads the company
' name and runs the license check. It then sets the title and control states, optionally validates
' the typed user, and finally fills the lookup combos. The steps share module-level state such as
' cnGlobal, gs_CoName, gs_DBPwd and GS_PRODCODE, so the password globals must be set before
' validation and gs_CoName must be loaded before registration. cmdValidate_Click repeats only the
' validation part, without the license, user or combo steps.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32.Registry
Imports System.Data.OleDb
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Records whether the last verification found a usable database; CmdVerify_Click sets it in
    ''' both branches and fills the combos and calls fp_TimeIncr only when it is True.
    ''' </summary>
    Dim blnDb_Version As Boolean

    ''' <summary>
    ''' Login and SQL Server connection inputs; throughout this form chkSQLServer decides whether
    ''' cmbDatabase or txtDataPath is the active data source.
    ''' </summary>
    Public WithEvents txtPwd As System.Windows.Forms.TextBox
    Public WithEvents txtUserID As System.Windows.Forms.TextBox
    Public WithEvents txtServerName As System.Windows.Forms.TextBox
    Public WithEvents chkSQLServer As System.Windows.Forms.CheckBox
    Friend WithEvents txtSaPwd As System.Windows.Forms.TextBox
    Friend WithEvents txtSaID As System.Windows.Forms.TextBox
    Friend WithEvents lblNumOfUsers As System.Windows.Forms.Label
    Friend WithEvents lblCoName As System.Windows.Forms.Label
    Friend WithEvents cmdSync As System.Windows.Forms.Button


    ''' <summary>
    ''' Verifies the selected data source and unlocks the rest of the form. Each failed step (empty
    ''' selection, bad version, license result of 1) exits early, so later steps can assume a valid
    ''' database and a loaded gs_CoName.
    ''' </summary>
    Private Sub CmdVerify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdVerify.Click
        Dim lngReturn As Integer

        Dim sTemp As String

        ' SQL Server branch: the database name comes from cmbDatabase rather than from the path
        ' box.
        If chkSQLServer.CheckState = System.Windows.Forms.CheckState.Checked Then
            sTemp = mblGProc.MyTrim(cmbDatabase.Text)
            If sTemp = "" Then
                MsgBox("Select the BillQuick Database File", MsgBoxStyle.Information, "BillQuick CE")
                Exit Sub
            Else
                cmdSync.Enabled = True
            End If


            ' The stored password is read through gf_GetfromReg with an empty default; an empty
            ' result falls back to a fixed default, otherwise the stored value is passed through
            ' DoDecrypt before use.
            Dim sAppSection As String = "Software\BRINOMEX\CE08"
            Dim sKey As String = "SQLsaPwd"
            mblGProc.gs_DBPwd = gf_GetfromReg(sAppSection, sKey, "")

            If mblGProc.gs_DBPwd = "" Then
                mblGProc.gs_DBPwd = "admin"
            Else
                mblGProc.gs_DBPwd = mblGProc.DoDecrypt(mblGProc.gs_DBPwd)
            End If
            ' Both password globals end up holding the same resolved value, so code reading either
            ' one sees it.
            mblGProc.gs_DBPassword = mblGProc.gs_DBPwd

            ' isValidDB runs after the password globals are assigned, so it sees the value just
            ' resolved; on failure both sync and login are disabled.
            blnDb_Version = isValidDB()
            If blnDb_Version = False Then
                MsgBox("The BillQuick Database file is of incorrect version or " & vbCrLf & _
                        "Database file is Corrupted or Database is Missing")
                cmdSync.Enabled = False
                cmdLogin.Enabled = False
                Exit Sub
            Else
                ' The company name must be loaded here because lblRegister_LinkClicked refuses to
                ' register when gs_CoName is empty.
                gp_GetCompanyInfo()
                lblCoName.Text = "Company Name : " & gs_CoName
                lblRegister.Enabled = True
            End If

        Else

            ' Jet branch: the path is copied into gs_TempDBDir before the empty check, so an empty
            ' path still overwrites that global.
            sTemp = Trim(txtDataPath.Text)
            'Check for the Valid Company File.
            gs_TempDBDir = sTemp
            If sTemp = "" Then
                MsgBox("Select the BillQuick Database File", MsgBoxStyle.Information, "BillQuick CE")
                Exit Sub
            Else
                cmdSync.Enabled = True

                cmdLogin.Enabled = True
            End If

            ' The password comes from gf_GetPwd for this file and is appended to the Jet 4.0
            ' connection string after "Jet OLEDB:Database Password=", with the trimmed path as the
            ' Data Source.
            gs_DBPwd = gf_GetPwd(sTemp)
            gs_ConnectString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sTemp & ";Jet OLEDB:Database Password=" & gs_DBPwd

            CheckPassword(sTemp)
            ' gf_checkversion2 returning 0 marks the file as unusable; any other value counts as
            ' valid. Unlike the SQL branch, no message is shown here on failure.
            If gf_checkversion2(sTemp) = 0 Then
                blnDb_Version = False
            Else
                blnDb_Version = True
            End If

            If blnDb_Version = False Then
                cmdSync.Enabled = False
                cmdLogin.Enabled = False
                Exit Sub
            Else
                gp_GetCompanyInfo()
                lblCoName.Text = "Company Name : " & gs_CoName
            End If
        End If

        ' Reached only with a valid database. The license check runs on cnGlobal, and a return
        ' value of 1 shuts the application down.
        lblRegister.Enabled = True
        gb_InEvalMode = False
        'Validate the version
        lngReturn = gf_LicKeyCheck70(cnGlobal)
        ' Application.Exit closes the forms but still returns to this handler, so Exit Sub is
        ' needed to stop the remaining setup from running.
        If lngReturn = 1 Then
            Application.Exit()

            Exit Sub
        End If


        ' The user count is shown as whatever gvi_NumOfPaidCEUsers holds after the license check.
        lblNumOfUsers.Text = "Number of Authorized Users  : " & gvi_NumOfPaidCEUsers

        'Update the form title with Version Information
        If UCase(GS_PRODCODE) = "CE08E" Then
            ' UCase makes the "CE08E" comparison case-insensitive. That product code gets an [E]
            ' tag plus the executing assembly's file version, and its SQL Server inputs follow the
            ' checkbox; other codes only change the title.
            Text = "Data Sync Ver [E] " & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion

            If chkSQLServer.CheckState = System.Windows.Forms.CheckState.Checked Then
                txtServerName.Enabled = True
                txtSaID.Enabled = True
                txtSaPwd.Enabled = True

                cmbDatabase.Visible = True
                txtDataPath.Visible = False
                ' The checkbox stays enabled in both states so the user can switch sources and
                ' verify again.
                chkSQLServer.Enabled = True

            Else

                txtServerName.Enabled = False
                txtSaID.Enabled = False
                txtSaPwd.Enabled = False

                cmbDatabase.Visible = False
                txtDataPath.Visible = True
                chkSQLServer.Enabled = True
            End If
        Else


            Text = "Data Sync Ver " & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion

        End If

        ' The user check runs only when an ID was typed, and its return value is ignored.
        ' fp_CheckUser reports failures itself through message boxes and by disabling cmdSync.
        If MyTrim(txtUserID.Text) <> "" Then
            fp_CheckUser(txtUserID.Text, txtPwd.Text)
        End If

        ' Both branches above exit when blnDb_Version is False, so here it is always True; the
        ' combos are filled only on this path.
        If blnDb_Version Then
            fp_combofill()
            fp_TimeIncr()
        End If
    End Sub


    '----------------------------------------------------------------------------------------------------
    ' May 13, 2006: Code to Update the Users in CE 2005 Data Files into Server
    ' Fixed Issue# 1750 & 1721
    '----------------------------------------------------------------------------------------------------

    Private Sub cmdUpdateUsers_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        'Problem#1750:
        Try
            ' Removes every WebUsers row whose Misc1 equals the current product code.
            ' ExecuteScalar returns the first column of the first matching row, or Nothing when no
            ' row matches, so the delete runs only if at least one such row exists.
            Dim tmcmd As Data.OleDb.OleDbCommand
            Dim objTemp As Object
            Dim sSQL As String

            tmcmd = New System.Data.OleDb.OleDbCommand("SELECT * FROM WebUsers WHERE Misc1 = ?;", cnGlobal)
            tmcmd.Parameters.AddWithValue("?", GS_PRODCODE)
            objTemp = tmcmd.ExecuteScalar()

            If (objTemp Is Nothing) Or IsDBNull(objTemp) Then
            Else
                'Delete all the ce users having same product code
                sSQL = "DELETE FROM WebUsers WHERE Misc1 = ?;"
                ' The command keeps its single positional parameter, so the DELETE reuses the same
                ' product-code filter without adding it again.
                tmcmd.CommandText = sSQL
                tmcmd.ExecuteNonQuery()

            End If
            tmcmd.Dispose()

            txtSaPwd.Text = ""
            MsgBox("Data updated successfully.", MsgBoxStyle.Information, " BillQuick CE 2005")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    '----------------------------------------------------------------------------------------------------
    ' May 13, 2006:End of Code to Update the Users in CE 2005 Data Files into Server
    '----------------------------------------------------------------------------------------------------

    Private Function fp_CheckUser(ByVal uID As String, ByVal Pwd As String) As Boolean
        ' Checks that the user is assigned to this product and that the security settings accept
        ' them. It returns True only when every check passes; each early Exit Function returns the
        ' default False. The trimmed ID and password are stored in gs_TempUserID and
        ' gs_TempPassword before any check, so those globals are set even when the check fails.
        Dim bValid As Boolean
        Dim sSql As String
        Dim sSecurity As String
        Dim cmd As OleDbCommand
        Dim obj As Object
        Dim iCount As Integer
        Dim intLogin As Short
        Dim sUserID, sPassword As String
        Dim sErrMsg As String
        Dim sLoginErr As String
        bValid = True
        sUserID = uID
        sPassword = Pwd.Trim
        gs_TempUserID = Trim(sUserID)
        gs_TempPassword = sPassword
        '---------------------------------------------------------------------------------------
        If gs_TempUserID = "" Then

            bValid = False
            Exit Function
        End If
        '----------------------------------------------------------------
        'Check Whether the User is Assigned to BillQuickCE08
        '----------------------------------------------------------------
        sSql = " SELECT COUNT(*)"
        ' Counts the WebUsers rows linking this employee ID to the product code. A count of 0,
        ' such as an ID assigned only to another product, rejects the login. The positional ?
        ' parameters bind in the order they are added: employee ID first, then product code.
        sSql = sSql & " FROM WebUsers"
        sSql = sSql & " WHERE (((WebUsers.EmployeeID)=?) AND ((WebUsers.Misc1)= ?));"
        ' The shared connection is prepared before the command is built on cnGlobal.
        gp_cnGlobal(True)
        cmd = New OleDbCommand(sSql, cnGlobal)
        cmd.Parameters.AddWithValue("?", gs_TempUserID)
        cmd.Parameters.AddWithValue("?", GS_PRODCODE)
        obj = cmd.ExecuteScalar
        iCount = CInt(obj)
        If Not cmd Is Nothing Then
            cmd.Dispose()
            cmd = Nothing
        End If
        If Not obj Is Nothing Then
            obj = Nothing
        End If

        ' On rejection sync is disabled, both input boxes are cleared and focus returns to the
        ' user ID box, so the user can retype at once.
        If iCount = 0 Then
            cmdSync.Enabled = False
            sErrMsg = "You can not login with this user account." & ControlChars.NewLine
            sErrMsg = sErrMsg & "'" & gs_TempUserID & "' user account is not assigned as BillQuick CE 2008 user." & ControlChars.NewLine
            sErrMsg = sErrMsg & "Click on Licensing to assign this user account as BillQuick CE 2008 user."

            MsgBox(sErrMsg, MsgBoxStyle.Critical, "BillQuick CE 2008")
            txtPwd.Text = ""
            txtUserID.Text = ""
            txtUserID.Focus()
            bValid = False
            Exit Function
        End If

        ' gs_SecurityOn is set to "Y" or "N" before gf_getSecuritySettings runs for the temporary
        ' user ID. Any nonzero result from that call is treated as a password failure.
        If fp_isSecurityOn() Then gs_SecurityOn = "Y" Else gs_SecurityOn = "N"

        intLogin = gf_getSecuritySettings(0, gs_TempUserID, sSecurity, sLoginErr, True)

        If intLogin <> 0 Then ' password error
            MsgBox("Password is Incorrect or No Password specified", MsgBoxStyle.Critical, "BillQuick CE 2008")
            txtPwd.Text = ""
            bValid = False
            cmdSync.Enabled = False
            Exit Function

        Else
            ' On success the security arrays are filled for gs_UserID with the arguments 8 and 10.
            gp_fillSecurityArrays(gs_UserID, 8)
            gp_fillSecurityArrays(gs_UserID, 10)

        End If
        Return bValid
    End Function
    ''' <summary>
    ''' Shared grid setup for InitializeLayout handlers: rows are read-only and cannot be deleted,
    ''' and a click selects the whole row. Header clicks sort by one column at a time, headers are
    ''' bold and left-aligned, and the row selector column is hidden.
    ''' </summary>
    Sub fp_SetGridlayout(ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs)
        '=====================================================================
        'Method Name : fp_SetGridlayout
        'Commerts :Set the grid layout property
        '=====================================================================

        With e.Layout.Override
            'Set the grid layout property
            .AllowDelete = Infragistics.Win.DefaultableBoolean.False
            .AllowUpdate = Infragistics.Win.DefaultableBoolean.False
            .CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
            .HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Left
            .HeaderAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
            .HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortSingle
            .RowSelectors = Infragistics.Win.DefaultableBoolean.False
        End With

    End Sub
    ''' <summary>
    ''' Loads lookup lists into paired From/To combos for employees, employee groups, projects,
    ''' project groups, activity groups, activities, expenses and expense groups. One command and
    ''' one adapter are reused by swapping CommandText, and each result becomes a named table in one
    ''' DataSet that is bound to both combos of its pair. Employees, projects, activities and
    ''' expenses are limited to active rows or rows whose status or flag is null, and every list is
    ''' sorted by its ID.
    ''' </summary>
    Private Sub fp_combofill()
        '=====================================================================
        'Method Name : fp_combofill
        'Commerts :fill the combo
        '=====================================================================


        Dim sSql As String
        Dim dsCombo As New DataSet
        Dim cmd As New OleDb.OleDbCommand
        Dim dAdp As OleDb.OleDbDataAdapter

        Try
            ' The shared connection is prepared first because the command is bound to cnGlobal.
            gp_cnGlobal(True)
            dAdp = New OleDb.OleDbDataAdapter
            With cmd
                .CommandType = CommandType.Text
                .Connection = cnGlobal
            End With
            ' DoEvents between queries lets the form repaint while the lists load.
            Application.DoEvents()

            'Populate the employee Id combo 
            sSql = "SELECT EmployeeID, EmpLName, EmpFName, EmpTitle,IsSub FROM Employee WHERE (Status='Active' or Status is null) ORDER BY EmployeeID;"
            cmd.CommandText = sSql
            dAdp.SelectCommand = cmd


            ' dsCombo is new on each call, so these guards clear only a table that already exists
            ' under that name; otherwise Fill creates the table.
            If Not dsCombo.Tables("Employee") Is Nothing Then dsCombo.Tables("Employee").Clear()
            dAdp.Fill(dsCombo, "Employee")

            Me.cmbEmpFrom.DataSource = dsCombo.Tables("Employee")
            Me.cmbEmpto.DataSource = dsCombo.Tables("Employee")
            Application.DoEvents()
            'Populate the employee group 
            sSql = "SELECT EGID, EGName FROM EmployeeGroup ORDER BY EGID;"

            cmd.CommandText = sSql
            dAdp.SelectCommand = cmd

            If Not dsCombo.Tables("EmployeeGroup") Is Nothing Then dsCombo.Tables("EmployeeGroup").Clear()
            dAdp.Fill(dsCombo, "EmployeeGroup")

            Me.cmbEmpGPFrom.DataSource = dsCombo.Tables("EmployeeGroup")
            Me.cmbEmpGPTo.DataSource = dsCombo.Tables("EmployeeGroup")

            'Populate the ProjectId Combos
            sSql = "SELECT ProjectID,ProjectName FROM Project WHERE ProjectStatus = 'Active' or ProjectStatus Is NULL ORDER BY ProjectID; "
            cmd.CommandText = sSql
            dAdp.SelectCommand = cmd

            If Not dsCombo.Tables("Project") Is Nothing Then dsCombo.Tables("Project").Clear()
            dAdp.Fill(dsCombo, "Project")

            Me.cmbProjectFrom.DataSource = dsCombo.Tables("Project")
            Me.cmbProjectTo.DataSource = dsCombo.Tables("Project")
            Application.DoEvents()

            'Populate the ProjectGroup Combos
            sSql = "SELECT PGID,PGName FROM ProjectGroup ORDER BY PGID;"
            cmd.CommandText = sSql
            dAdp.SelectCommand = cmd

            If Not dsCombo.Tables("ProjectGroup") Is Nothing Then dsCombo.Tables("ProjectGroup").Clear()
            dAdp.Fill(dsCombo, "ProjectGroup")

            Me.cmbProjectGPFrom.DataSource = dsCombo.Tables("ProjectGroup")
            Me.cmbProjectGPTo.DataSource = dsCombo.Tables("ProjectGroup")
            Application.DoEvents()


            'Populate the Activity Group Combos
            sSql = "SELECT AGID,AGdesc FROM ActivityGroup ORDER BY AGID;"
            cmd.CommandText = sSql
            dAdp.SelectCommand = cmd

            If Not dsCombo.Tables("ActivityGroup") Is Nothing Then dsCombo.Tables("Employee").Clear()
            dAdp.Fill(dsCombo, "ActivityGroup")

            Me.cmbACGPFrom.DataSource = dsCombo.Tables("ActivityGroup")
            Me.cmbACGPTo.DataSource = dsCombo.Tables("ActivityGroup")


            'Populate the Activity Combos
            sSql = "SELECT ActivityID,ActivityDescription FROM Activity WHERE isInActive = 0 OR isInActive Is NULL ORDER BY ActivityID;"
            cmd.CommandText = sSql
            dAdp.SelectCommand = cmd

            If Not dsCombo.Tables("Activity") Is Nothing Then dsCombo.Tables("Activity").Clear()
            dAdp.Fill(dsCombo, "Activity")

            Me.cmbACFrom.DataSource = dsCombo.Tables("Activity")
            Me.cmbACto.DataSource = dsCombo.Tables("Activity")
            Application.DoEvents()

            'Populate the Expense ID combos

            sSql = "SELECT ExpID,ExpDescription FROM Expense WHERE isInActive = 0 OR isInActive Is NULL ORDER BY ExpID;"
            cmd.CommandText = sSql
            dAdp.SelectCommand = cmd
            If Not dsCombo.Tables("Expense") Is Nothing Then dsCombo.Tables("Expense").Clear()
            dAdp.Fill(dsCombo, "Expense")

            Me.CmbExpFrom.DataSource = dsCombo.Tables("Expense")
            Me.CmbExpTO.DataSource = dsCombo.Tables("Expense")
            Application.DoEvents()


            'Populate the Expense Group combos

            sSql = "SELECT XGID,XGName FROM ExpenseGroup ORDER BY XGID;"
            cmd.CommandText = sSql
            dAdp.SelectCommand = cmd
            If Not dsCombo.Tables("ExpenseGroup") Is Nothing Then dsCombo.Tables("ExpenseGroup").Clear()
            ' Fill names this table "Expensegroup", yet the "ExpenseGroup" lookups below still
            ' find it, because DataTableCollection falls back to a case-insensitive match when
            ' only one table fits.
            dAdp.Fill(dsCombo, "Expensegroup")

            Me.cmbGpExpFrom.DataSource = dsCombo.Tables("ExpenseGroup")
            Me.CmbGroupExpTO.DataSource = dsCombo.Tables("ExpenseGroup")
            Application.DoEvents()


        Catch excep As Exception
            ' A failing query shows its message and skips the remaining lists; combos bound before
            ' the failure keep their data.
            MessageBox.Show(excep.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            dAdp.Dispose()
            cmd.Dispose()
            cmd = Nothing
            dsCombo.Dispose()
            dsCombo = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Reads the Company table into gs_CoName; with several rows the last one read wins, and a null
    ''' CoName becomes an empty string through the concatenation with "". On error the message and
    ''' stack trace are shown and gs_CoName is cleared, which later blocks registration.
    ''' </summary>
    Public Sub gp_GetCompanyInfo()
        gp_cnGlobal(True)
        Dim cmdTemp As New OleDb.OleDbCommand("SELECT * FROM Company", cnGlobal)
        Dim rsTemp As OleDb.OleDbDataReader

        Try
            rsTemp = cmdTemp.ExecuteReader()

            While rsTemp.Read()
                gs_CoName = rsTemp("CoName") & ""
            End While
        Catch exp As Exception
            MessageBox.Show(exp.Message & vbCrLf & "(" & exp.StackTrace & ")" & vbCrLf)
            gs_CoName = ""
        Finally
            ' The reader is closed in Finally because an open DataReader keeps the shared
            ' connection busy for other commands.
            If rsTemp IsNot Nothing AndAlso rsTemp.IsClosed = False Then
                rsTemp.Close()
                rsTemp = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Moves focus to the first input of the selected tab: txtUserID on tab 0, OptAllAC on tab 1
    ''' and txtAdmin on tab 2; any other tab leaves focus unchanged.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Validate the Tab
        Select Case Me.TabControl1.SelectedTab.Index
            Case 0
                txtUserID.Focus()
            Case 1
                OptAllAC.Focus()
            Case 2
                txtAdmin.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' Registration needs a company name and a passing gf_CheckLicensing result for this product
    ''' before a key is requested. An empty or cancelled input box yields "" and ends silently.
    ''' gf_ValidateAndSaveRegKey returning -1 means failure, and any other value counts as success.
    ''' </summary>
    Private Sub lblRegister_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblRegister.LinkClicked

        Try
            Dim sUserRegKey As String
            Dim sPrompt As String
            Dim lRetVal As Integer

            If gs_CoName <> "" Then
                gp_cnGlobal(True)
                If gf_CheckLicensing(cnGlobal, gs_CoName, "CE08", "BillQuick CE 2008", "2008V900") = True Then
                    ' display prompt
                    sPrompt = "Company Name: " & gs_CoName & vbLf
                    sPrompt = sPrompt & "Enter registration code:"
                    ' show input box
                    sUserRegKey = InputBox(sPrompt, "Registration Key")
                    sUserRegKey = Trim(sUserRegKey)
                    If sUserRegKey = "" Then Exit Sub
                    lRetVal = gf_ValidateAndSaveRegKey(sUserRegKey, gs_CoName, GS_PRODCODE, GS_ProdAppendChars)
                    If lRetVal = -1 Then
                        ' Registration failed
                        MsgBox("Registration failed! Please try again.", MsgBoxStyle.Exclamation, "BillQuick CE")
                    Else
                        ' Successfully Registered
                        MsgBox("Registered succesfully! Thank you.", MsgBoxStyle.Exclamation, "BillQuick CE")
                    End If
                Else
                    MsgBox("Licensing cannot be validated! Before registering this product, you need to license it." & vbCrLf & vbCrLf & "Please click on Licensing button to launch Licensing screen." & vbCrLf, MsgBoxStyle.Exclamation, "Warning")
                    Exit Sub
                End If
            Else
                MsgBox("Your data file does not have company name. You must first enter a company name information in your data file using BillQuick application.", MsgBoxStyle.Exclamation, "Warning")
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the data-source validation of CmdVerify_Click but skips company info, the license
    ''' check, user validation and combo filling; on success it only enables registration and sets
    ''' the title and controls.
    ''' </summary>
    Private Sub cmdValidate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sTemp As String
        Dim bValid As Boolean

        sTemp = Trim(txtDataPath.Text)

        ' sTemp is read from the path box before the mode is known; only the file branch uses it.
        If chkSQLServer.CheckState = System.Windows.Forms.CheckState.Checked Then
            If Trim(cmbDatabase.Text) = "" Then
                MsgBox("Select the BillQuick Database File", MsgBoxStyle.Critical, "BillQuick CE")
                Exit Sub
            End If

            Dim sAppSection As String = "Software\BRINOMEX\CE08"
            Dim sKey As String = "SQLsaPwd"
            mblGProc.gs_DBPwd = gf_GetfromReg(sAppSection, sKey, "")

            If mblGProc.gs_DBPwd = "" Then
                mblGProc.gs_DBPwd = "admin"
            Else
                mblGProc.gs_DBPwd = mblGProc.DoDecrypt(mblGProc.gs_DBPwd)
            End If
            mblGProc.gs_DBPassword = mblGProc.gs_DBPwd


            bValid = isValidDB()
            If bValid = False Then
                MsgBox(" The BillQuick Database file is of incorrect version or Database file is Corrupted")
                Exit Sub
            End If

        Else
            If sTemp = "" Then
                MsgBox("Select the BillQuick Database File", MsgBoxStyle.Critical, "BillQuick CE")
                Exit Sub
            End If

            gs_DBPwd = gf_GetPwd(sTemp)

            gs_ConnectString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sTemp & ";Jet OLEDB:Database Password=" & gs_DBPwd

            CheckPassword(sTemp)
            If gf_checkversion2(sTemp) = 0 Then
                bValid = False
            Else
                bValid = True
            End If

            If bValid = False Then
                MsgBox(" The BillQuick Database file is of incorrect version or Database file is Corrupted")
                Exit Sub
            End If

        End If

        lblRegister.Enabled = True

        'Update the form title with Version Information
        If UCase(GS_PRODCODE) = "ENT" Then
            ' Product code "ENT" gets the same SQL Server control toggling that CE08E gets in
            ' CmdVerify_Click. Any other code forces file-path mode and disables the checkbox, so
            ' the user cannot switch sources. Both title variants use the "[e]" tag.
            Text = "Data Sync Ver [e] " & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion

            If chkSQLServer.CheckState = System.Windows.Forms.CheckState.Checked Then
                txtServerName.Enabled = True
                txtSaID.Enabled = True
                txtSaPwd.Enabled = True
                cmbDatabase.Visible = True
                txtDataPath.Visible = False
                chkSQLServer.Enabled = True
            Else
                txtServerName.Enabled = False
                txtSaID.Enabled = False
                txtSaPwd.Enabled = False
                cmbDatabase.Visible = False
                txtDataPath.Visible = True
                chkSQLServer.Enabled = True
            End If
        Else

            Text = "Data Sync Ver [e] " & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion
            txtServerName.Enabled = False
            txtSaID.Enabled = False
            txtSaPwd.Enabled = False

            cmbDatabase.Visible = False
            txtDataPath.Visible = True
            chkSQLServer.Enabled = False
        End If


    End Sub
End Class
