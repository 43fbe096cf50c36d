Imports Microsoft.VisualBasic.FileIO
Imports System.Windows.Forms.Keys
Imports System.Data.SqlClient
Imports System.Security.AccessControl
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Environment
Imports Infragistics.Win.UltraWinToolbars
Imports System.Data.OleDb


Partial Public Class FrmStartUp
    Inherits System.Windows.Forms.Form

#Region "Start Up Options"



    ''' <summary>
    ''' Registration is tried only after a company name is known, which gp_GetCompanyInfo fills from
    ''' the Company table. An empty key box leaves quietly. Any exception from the licence or key
    ''' calls is caught and shown in a message box rather than escaping the Leave event.
    ''' </summary>
    Private Sub TxtRegistKey_Leave(ByVal sender As Object, ByVal eventArgs As System.EventArgs) Handles TxtRegistKey.Leave
        Try
            If gs_CoName <> "" Then
                If TxtRegistKey.Text = "" Then Exit Sub
                ' Only a result of -1 from gf_CheckLicensing leads to the registration attempt.
                ' Any other value shows the licensing warning below.
                If gf_CheckLicensing(cnGlobal, gs_CoName, "CE08", "BillQuick CE 2008", "2008V900") = -1 Then
                    ' A return of 0 from gf_ValidateAndSaveRegKey is treated as success, and every
                    ' other value is reported as a failure. The key is trimmed before it is passed
                    ' in.
                    If gf_ValidateAndSaveRegKey(Trim(TxtRegistKey.Text), gs_CoName, gs_ProdCode, gs_ProdAppendChars) = 0 Then
                        MsgBox("Registered succesfully!", MsgBoxStyle.Exclamation, "Message")
                    Else
                        MsgBox("Registration failed!", MsgBoxStyle.Exclamation, "Warning")
                    End If
                Else
                    MsgBox("In order to Register this product, you need to be license this product. Please provide correct license keys.", MsgBoxStyle.Exclamation, "Warning")
                End If
            Else
                MsgBox("You must first enter a company name info in your BillQuick.", MsgBoxStyle.Exclamation, "Warning")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Settings are written to the CE08 GENERAL registry section on every close except one that
    ''' came through btnCancel_Click, which sets dataChangecancel first. The SQL Server branch
    ''' stores server, database name, user ID and password. The Access branch blanks SQLSERVER and
    ''' stores the file path in the same DBPATH value.
    ''' </summary>
    Private Sub FrmStartUp_Closed(ByVal sender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed

        If dataChangecancel = False Then
            If chkSQLServer.Checked = True Then
                gf_SaveRegSetting("CE08", "GENERAL", "SQLSERVER", txtServerName.Text)
                gf_SaveRegSetting("CE08", "GENERAL", "DBPATH", cmbDatabase.Text)
                gf_SaveRegSetting("CE08", "GENERAL", "SaID", txtUserID.Text)
                gf_SaveRegSetting("CE08", "GENERAL", "SaPWD", txtPassword.Text)
                gf_SaveRegSetting("CE08", "GENERAL", "optSQLServerChecked", chkSQLServer.Checked)
            Else
                gf_SaveRegSetting("CE08", "GENERAL", "SQLSERVER", "")
                gf_SaveRegSetting("CE08", "GENERAL", "DBPATH", txtDataPath.Text)
                gf_SaveRegSetting("CE08", "GENERAL", "optOpenAccessDB", optOpenAccess.Checked)
            End If
            gf_SaveRegSetting("CE08", "GENERAL", "LICKEY", Trim(txtLicKey.Text))
            gf_SaveRegSetting("CE08", "GENERAL", "Load_Wizard", "1")

            If chkSQLServer.Checked = True Then
                gf_SaveRegSetting("CE08", "GENERAL", "CHKSQLSERVER", "1")
            Else
                gf_SaveRegSetting("CE08", "GENERAL", "CHKSQLSERVER", "0")
            End If

            ' The password is run through gf_crypt in "E" mode with the same key that the login
            ' code uses in "D" mode to read SecurityTable settings.
            gf_SaveRegSetting("CE08", "GENERAL", "PWD", gf_crypt("E", "BRINOMEX", Trim(txtPassID.Text)))

            'Always set programs to remember passwords
            gf_SaveRegSetting("CE08", "GENERAL", "REMPASS", "1")

            gf_SaveRegSetting("CE08", "GENERAL", "UID", cmbCEUsers.Text)

            gf_SaveRegSetting("CE08", "GENERAL", "DetectDatabaseAutomatically", ChkDetectDatabase.CheckState)

        End If
    End Sub

#End Region

#Region "Finish Button Sub"
    ''' <summary>
    ''' Finish sets restart before closing. Because dataChangecancel is left False, the Closed
    ''' handler then saves the wizard's settings. DoEvents lets pending window messages run before
    ''' the form closes.
    ''' </summary>
    Private Sub btnFinish_Click()
        restart = True
        Application.DoEvents()
        Me.Close()

    End Sub
#End Region

#Region "Help button Sub"
    Private Sub btnHelp_Click()
        ' Errors are ignored, so a missing help file or a failed ShowHelp leaves the wizard as it
        ' is. The help file is looked for next to the executable and opened at topic ID 4.
        On Error Resume Next
        Dim HelpFilePath As String
        'set HTML help filepath
        HelpFilePath = System.Windows.Forms.Application.StartupPath
        System.Windows.Forms.Help.ShowHelp(Me.ActiveControl, HelpFilePath & "\BillQuickCE2008.chm", System.Windows.Forms.HelpNavigator.TopicId, "4")

    End Sub
#End Region

    ''' <summary>
    ''' Maps each toolbar button key to its wizard handler. A key not listed here does nothing.
    ''' </summary>
    Private Sub TB_ToolClick(ByVal sender As Object, ByVal eventArgs As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles TB.ToolClick
        Select Case CType(eventArgs, ToolEventArgs).Tool.Key
            Case "kHelp"
                btnHelp_Click()
            Case "kCancel"
                btnCancel_Click()
            Case "kPrevious"
                btnPrevious_Click()
            Case "kNext"
                btnNext_Click()
            Case "kFinish"
                btnFinish_Click()
        End Select
    End Sub

    ''' <summary>
    ''' Opens the user management form only when the typed password matches the one stored for that
    ''' employee in SecurityTable under ModuleID 0. The early exit happens only when both the name
    ''' and the password boxes are blank. A blank name with a password still runs the query.
    ''' </summary>
    Private Sub btnLoginUM_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnLoginUM.Click

        Dim cmdLogin As OleDbCommand
        Dim rsTemp As OleDbDataReader
        Dim isPwFound As Boolean = False

        If UCase(Trim(txtAdmin.Text)) <> "SUPERVISOR" And Trim(txtAdmin.Text) = "" And Trim(txtPasswordAdmin.Text) = "" Then
            Exit Sub
        Else
            ' gs_TempUserID gets the upper-cased name, while the query parameter below takes the
            ' name as typed.
            gs_TempUserID = UCase(Trim(txtAdmin.Text))
            gs_TempPassword = Trim(txtPasswordAdmin.Text)
        End If

        Dim lcSQL As String

        lcSQL = "SELECT Settings FROM SecurityTable WHERE ModuleID=0"
        lcSQL = lcSQL & " AND EmployeeID=?"

        gp_cnGlobal(True)

        cmdLogin = New OleDbCommand(lcSQL & ";", cnGlobal)
        cmdLogin.Parameters.AddWithValue("@EmployeeID", Trim(txtAdmin.Text))

        Try
            rsTemp = cmdLogin.ExecuteReader()
            While rsTemp.Read
                Dim sSettings As String
                Dim TestPwd As String
                ' Settings holds the encrypted password, then a "|" and the rest, and & "" turns a
                ' DBNull into an empty string. For "xyz|ABC", TestPwd becomes "xyz" and sRight
                ' becomes "|ABC", keeping the bar. With no bar, InStr gives 0, Left receives -1
                ' and throws, and the Catch shows the message.
                sSettings = rsTemp!Settings & ""

                'TestPwd is the encrypted Password
                TestPwd = Strings.Left(sSettings, InStr(1, sSettings, "|") - 1)

                'sRight is the part from the separator on
                Dim sRight As String
                sRight = Mid(sSettings, InStr(1, sSettings, "|"))

                TestPwd = gf_crypt("D", "BRINOMEX", TestPwd)
                sSettings = Trim(TestPwd) & Trim(sRight)

                'set the gs_password
                gs_Password = Trim(TestPwd)

                ' Beginning of Password validation
                If Len(gs_Password) > 30 Or Len(gs_Password) = 0 Then
                    ' A decrypted password that is empty or longer than 30 characters counts as
                    ' corrupt. The globals are cleared and the sub ends, and Finally still closes
                    ' the reader.
                    MsgBox("Password is corrupt. Please run FixData Utility. (cmdLogin2)", MsgBoxStyle.Information, "Problem")
                    gs_Password = ""
                    gs_UserID = ""
                    Exit Sub
                End If

                'Compares Login Password to Database Password
                If UCase(gs_Password) = UCase(gs_TempPassword) Then
                    ' The comparison ignores case on both sides. Each non-matching row shows its
                    ' own message, and a later matching row still sets isPwFound.
                    isPwFound = True
                    gs_UserID = gs_TempUserID
                    gs_Password = gs_TempPassword
                Else
                    MsgBox("Not a valid supervisor user." & vbCrLf & "Enter valid Supervisor user name and password?", MsgBoxStyle.Information, "BillQuick CE")
                End If
            End While

            If isPwFound Then

                'Set the help fileath for context perform

                Dim HelpFilePath As String

                HelpFilePath = System.Windows.Forms.Application.StartupPath

                ' The user management form receives the shared connection string and fixed product
                ' values. ShowDialog blocks until that form closes.
                Dim frm = New BQUserManagment90.frmUserManagment
                frm.connectionString = mblGProc.gs_ConnectString
                frm.gs_prodVersion = "08"
                frm.gsHelpFilePath = HelpFilePath & "\BillQuickCE2008.cfm"
                frm.gsDwData = 20
                frm.gs_ProdCode = "CE"
                frm.ShowDialog()
            End If

        Catch e1 As Exception
            MessageBox.Show(e1.Message)
        Finally
            If rsTemp IsNot Nothing Then rsTemp.Close()
            rsTemp = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' The choice is stored under UseWinAuth for FrmStartUp_Load to restore. The user ID and
    ''' password boxes are disabled because the Windows authentication connection strings use
    ''' Integrated Security instead of them.
    ''' </summary>
    Private Sub chkUseWinAuth_CheckedChanged(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkUseWinAuth.CheckedChanged

        If chkUseWinAuth.Checked = True Then
            gp_WritetoReg("Software\BRINOMEX\CE08", "UseWinAuth", "1")
            txtUserID.Enabled = False
            txtPassword.Enabled = False
        Else
            gp_WritetoReg("Software\BRINOMEX\CE08", "UseWinAuth", "0")
            txtUserID.Enabled = True
            txtPassword.Enabled = True
        End If


    End Sub

End Class
