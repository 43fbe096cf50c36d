Option Strict Off
Option Explicit On

Imports System.Data.SqlServerCe
Imports System.Data.SqlClient

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinListView
Imports System.Runtime.InteropServices
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Shared


Imports System.Windows.Forms.DialogResult
Imports System
Imports Microsoft.Win32
Imports System.IO
Imports Infragistics.Win.UltraWinGrid
Imports DradeZa.BQSecurityProd
Imports Dallerex.DesktopSqlCe


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    
#Region "System Events"

   
    ''' <summary>
    ''' WM_QUERYENDSESSION is noted before base processing, so the FormClosing that Windows shutdown
    ''' triggers can see systemShutdown.
    ''' </summary>
    Protected Overloads Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = WM_QUERYENDSESSION Then
            systemShutdown = True
        End If
        MyBase.WndProc(m)
    End Sub


    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' On Error Resume Next lets every cleanup step run even if an earlier one fails, for
        ' example when m_pipe was never created because its set-up failed during load.
        On Error Resume Next
        dsGeneral.Dispose()

        ' Closes the CE connection, the pipe and the global connection, then hides the tray icon
        ' so it does not remain after the process ends.
        gp_OpenConnectionCE(False)
        m_pipe.Close()
        m_pipe.Dispose()


        gp_cnGlobal(False)
        NotifyIcon1.Visible = False

        System.Windows.Forms.Application.DoEvents()
    End Sub
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' A shutdown-triggered close resets the flag and sets choice. Settings are saved on every
        ' close, whether or not a shutdown caused it.
        If systemShutdown = True Then
            systemShutdown = False
            choice = True

        End If
        fp_SetDisplayVars()

    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '

        Try
            gp_SetTabs(TabControl1)

            ' gs_ProdCode is assigned just before the product-code test below, so that test
            ' compares against this value.
            TimeLockRegLic.gs_ProdCode = "ENT"

            ' The INI path is set here. ff_WriteSettings uses it when fp_SetDisplayVars saves on
            ' close.
            gs_SettingsPath = Application.StartupPath & "\BQCESQL.ini"
            ' Any exception in fp_FillDisplayVars, such as a non-numeric registry value reaching
            ' CInt, jumps to the outer Catch and skips the rest of load.
            fp_FillDisplayVars()

            If UCase(TimeLockRegLic.gs_ProdCode) = "CE08E" Then
                Me.Text = "Data Sync Ver [E] " & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion
                ' In the E edition, the SQL Server check box chooses between server mode (server,
                ' login and database list) and file mode (data path).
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
                    chkSQLServer.Enabled = True   ' for testing - set to false at production
                End If
            Else
                ' Any other product code uses file mode. The caption comes from the executing
                ' assembly's file version.
                Me.Text = "Data Sync Ver " & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion
                txtServerName.Enabled = False
                txtSaID.Enabled = False
                txtSaPwd.Enabled = False
                cmbDatabase.Visible = False
                txtDataPath.Visible = True
                chkSQLServer.Enabled = True  ' for testing - set to false at production
            End If
            If gb_InEvalMode Then lblRegister.Visible = True

            ' Initialize the pipe control
            Try
                ' The pipe is created inside its own empty Catch, so a failure there leaves load
                ' running with m_pipe possibly unset.
                m_pipe = New Pipe
                m_pipe.License = New License("Jane Developer", "YOUR-LICENSE-KEY")
            Catch
            End Try

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        
    End Sub

#End Region


#Region " Procedures "
    
    Private Sub fp_FillDisplayVars()
        Dim sMsg As String
        ' CHKSQLSERVER decides whether DBPATH fills the SQL database combo or the file data path.
        ' The SQL login fields and the Windows-auth flag are loaded only in SQL mode.
        chkSQLServer.CheckState = Val(gf_GetRegSetting("CE08", "GENERAL", "CHKSQLSERVER", "0"))
        If chkSQLServer.CheckState = System.Windows.Forms.CheckState.Checked Then
            cmbDatabase.Text = gf_GetRegSetting("CE08", "GENERAL", "DBPATH")
            txtServerName.Text = gf_GetRegSetting("CE08", "GENERAL", "SQLSERVER")
            txtSaID.Text = gf_GetRegSetting("CE08", "GENERAL", "SaID")
            txtSaPwd.Text = gf_GetRegSetting("CE08", "GENERAL", "SaPWD")
            chkUseWinAuth.Checked = Val(gf_GetfromReg("Software\BRINOMEX\CE08", "UseWinAuth", "0"))
        Else
            txtDataPath.Text = gf_GetRegSetting("CE08", "GENERAL", "DBPATH")
            txtServerName.Text = ""
        End If

        ' An empty data path falls back to the Database value under the BQ60 key.
        If txtDataPath.Text = "" Then txtDataPath.Text = gf_GetfromReg("Software\BRINOMEX\BQ60", "Database")

        txtUserID.Text = gf_GetRegSetting("CE08", "GENERAL", "UID")
        ' The remembered password is decrypted with the same gf_crypt key that fp_SetDisplayVars
        ' uses to encrypt it.
        txtPwd.Text = gf_crypt("D", "BRINOMEX", gf_GetRegSetting("CE08", "GENERAL", "PWD"))
        chkSysTray.CheckState = CInt(gf_GetRegSetting("CE08", "GENERAL", "SYSTRAY", "0"))

        chkRemPwd.CheckState = CInt(gf_GetRegSetting("CE08", "GENERAL", "REMPASS", "0"))
        chkSyncP2D.CheckState = CInt(gf_GetRegSetting("CE08", "GENERAL", "PToD", "1"))
        chkSyncTEFromD2PC.CheckState = CInt(gf_GetRegSetting("CE08", "GENERAL", "DToP", "1"))
        chkValidateTE.CheckState = CInt(gf_GetRegSetting("CE08", "GENERAL", "VALTE", "0"))

        chkAutoLoad.CheckState = CInt(gf_GetRegSetting("CE08", "GENERAL", "AUTO", "0"))
        chkAutoSync.CheckState = CInt(gf_GetRegSetting("CE08", "GENERAL", "SYNC", "0"))
        chkSyncEEFromD2PC.CheckState = CInt(gf_GetRegSetting("CE08", "GENERAL", "SYNCEL", "0"))

        ' SYSTRAY is read a second time with default "1". This later read is the one that stays.
        chkSysTray.CheckState = CInt(gf_GetRegSetting("CE08", "GENERAL", "SYSTRAY", "1"))
        'check 3 group of the frame as they are not in array
        sMsg = gf_GetRegSetting("CE08", "GENERAL", "AC", "0")
        ' Each option group is stored as "0" for All, "1" for a From/To range and "2" for a group
        ' range. Any other value falls back to All.
        Select Case sMsg
            Case "0"
                OptAllAC.Checked = True
            Case "1"
                optFromAC.Checked = True
            Case "2"
                optGroupAC.Checked = True
            Case Else
                OptAllAC.Checked = True
        End Select

        cmbACFrom.Text = gf_GetRegSetting("CE08", "GENERAL", "cmbACFrom")
        cmbACGPFrom.Text = gf_GetRegSetting("CE08", "GENERAL", "cmbACGPFrom")
        cmbACto.Text = gf_GetRegSetting("CE08", "GENERAL", "cmbACTo")
        cmbACGPTo.Text = gf_GetRegSetting("CE08", "GENERAL", "cmbACGPTo")

        sMsg = gf_GetRegSetting("CE08", "GENERAL", "EXP", "0")
        Select Case sMsg
            Case "0"
                optAllExp.Checked = True
            Case "1"
                OptFromEx.Checked = True
            Case "2"
                OptGroupExp.Checked = True
            Case Else
                optAllExp.Checked = True
        End Select

        CmbExpFrom.Text = gf_GetRegSetting("CE08", "GENERAL", "cmbExpFrom")
        cmbGpExpFrom.Text = gf_GetRegSetting("CE08", "GENERAL", "cmbExpGPFrom")
        CmbExpTO.Text = gf_GetRegSetting("CE08", "GENERAL", "cmbExpTo")
        CmbGroupExpTO.Text = gf_GetRegSetting("CE08", "GENERAL", "cmbExpGPTo")

        sMsg = gf_GetRegSetting("CE08", "GENERAL", "EM", "0")
        Select Case sMsg
            Case "0"
                OptAllEmp.Checked = True
            Case "1"
                optEmpFrom.Checked = True
            Case "2"
                optGroupEmp.Checked = True
            Case Else
                OptAllEmp.Checked = True
        End Select

        cmbEmpFrom.Text = gf_GetRegSetting("CE08", "GENERAL", "cmbEmpFrom")
        cmbEmpGPFrom.Text = gf_GetRegSetting("CE08", "GENERAL", "cmbEmpGPFrom")
        cmbEmpto.Text = gf_GetRegSetting("CE08", "GENERAL", "cmbEmpTo")
        cmbEmpGPTo.Text = gf_GetRegSetting("CE08", "GENERAL", "cmbEmpGPTo")
        sMsg = gf_GetRegSetting("CE08", "GENERAL", "PR", "0")
        Select Case sMsg
            Case "0"
                optAllProject.Checked = True
            Case "1"
                optFromProject.Checked = True
            Case "2"
                optGroupProj.Checked = True
            Case Else
                optAllProject.Checked = True
        End Select

        cmbProjectFrom.Text = gf_GetRegSetting("CE08", "GENERAL", "cmbProjectFrom")
        cmbProjectGPFrom.Text = gf_GetRegSetting("CE08", "GENERAL", "cmbProjectGPFrom")
        cmbProjectTo.Text = gf_GetRegSetting("CE08", "GENERAL", "cmbProjectTo")
        cmbProjectGPTo.Text = gf_GetRegSetting("CE08", "GENERAL", "cmbProjectGPTo")

        ' The PM-only box is set after the project options. If PI is 1, its CheckedChanged handler
        ' clears those options.
        chkPMOnly.CheckState = CInt(gf_GetRegSetting("CE08", "GENERAL", "PI", "0"))
        chkInActProj.CheckState = CInt(gf_GetRegSetting("CE08", "GENERAL", "INACTPROJ", "0"))
        chkUseRules.CheckState = CInt(gf_GetRegSetting("CE08", "GENERAL", "RULES", "1"))

        chkDeleteTE.CheckState = CInt(gf_GetRegSetting("CE08", "GENERAL", "DEL", "1"))
        chkDeleteEXp.CheckState = CInt(gf_GetRegSetting("CE08", "GENERAL", "DELEL", "1"))
        chkFlagTE.CheckState = CInt(gf_GetRegSetting("CE08", "GENERAL", "FLAG", "0"))
        cmbFlagNum.Text = gf_GetRegSetting("CE08", "GENERAL", "FNUM", "1")
        txtAdmin.Text = gf_GetRegSetting("CE08", "GENERAL", "SUID")


        ' A configured database or data path triggers verification through CmdVerify_Click.
        ' Without one the form enters evaluation mode and disables registration. In file mode it
        ' also disables sync and login.
        If chkSQLServer.CheckState = CheckState.Checked Then
            If cmbDatabase.Text <> "" Then
                CmdVerify_Click(CmdVerify, New System.EventArgs)
            Else
                gb_InEvalMode = True
                lblRegister.Enabled = False
            End If
        Else
            If txtDataPath.Text <> "" Then
                CmdVerify_Click(CmdVerify, New System.EventArgs)
            Else
                gb_InEvalMode = True
                lblRegister.Enabled = False
                cmdSync.Enabled = False
                cmdLogin.Enabled = False
            End If
        End If


    End Sub

    Private Sub fp_SetDisplayVars()
        Dim i As Short
        ' The window position is saved only in the Normal state, so minimized or maximized
        ' coordinates are never stored.
        If Me.WindowState = System.Windows.Forms.FormWindowState.Normal Then
            gf_SaveRegSetting("CE08", "GENERAL", "TOP", Me.Top)

            gf_SaveRegSetting("CE08", "GENERAL", "LEFT", Me.Left)
        End If

        ' The connection, user ID and password keys are skipped while a restart is in progress;
        ' see lblstartUp_LinkClicked.
        If Not settings Then

            If chkSQLServer.CheckState = CheckState.Checked Then
                gf_SaveRegSetting("CE08", "GENERAL", "SQLSERVER", txtServerName.Text)
                gf_SaveRegSetting("CE08", "GENERAL", "DBPATH", cmbDatabase.Text)
                gf_SaveRegSetting("CE08", "GENERAL", "SaID", txtSaID.Text)
                gf_SaveRegSetting("CE08", "GENERAL", "SaPWD", txtSaPwd.Text)
            Else
                gf_SaveRegSetting("CE08", "GENERAL", "SQLSERVER", "")
                gf_SaveRegSetting("CE08", "GENERAL", "DBPATH", txtDataPath.Text)
            End If

            gf_SaveRegSetting("CE08", "GENERAL", "CHKSQLSERVER", chkSQLServer.CheckState)
            ' The SQL Server choice is also written to the INI file through ff_WriteSettings.
            i = ff_WriteSettings("SETUP", "CHKSQLSERVER", CStr(chkSQLServer.CheckState), gs_SettingsPath)

            'Userid
            gf_SaveRegSetting("CE08", "GENERAL", "UID", txtUserID.Text)
            'the password can be encrypted

            If chkRemPwd.CheckState = CheckState.Checked Then
                ' The password is stored encrypted only when Remember Password is checked.
                ' Otherwise the stored value is blanked.
                gf_SaveRegSetting("CE08", "GENERAL", "PWD", gf_crypt("E", "BRINOMEX", Trim(txtPwd.Text)))
            Else
                gf_SaveRegSetting("CE08", "GENERAL", "PWD", "")
            End If

            gf_SaveRegSetting("CE08", "GENERAL", "REMPASS", chkRemPwd.CheckState)
        End If

        gf_SaveRegSetting("CE08", "GENERAL", "SYSTRAY", chkSysTray.CheckState)
        gf_SaveRegSetting("CE08", "GENERAL", "PToD", chkSyncP2D.CheckState)
        gf_SaveRegSetting("CE08", "GENERAL", "DToP", chkSyncTEFromD2PC.CheckState)
        gf_SaveRegSetting("CE08", "GENERAL", "VALTE", chkValidateTE.CheckState)

        gf_SaveRegSetting("CE08", "GENERAL", "AUTO", chkAutoLoad.CheckState)
        gf_SaveRegSetting("CE08", "GENERAL", "SYNC", chkAutoSync.CheckState)
        gf_SaveRegSetting("CE08", "GENERAL", "SYNCEL", chkSyncEEFromD2PC.CheckState)

        'check 3 group of the frame as they are not in array
        If OptAllAC.Checked Then gf_SaveRegSetting("CE08", "GENERAL", "AC", "0")
        If optFromAC.Checked Then gf_SaveRegSetting("CE08", "GENERAL", "AC", "1")
        If optGroupAC.Checked Then gf_SaveRegSetting("CE08", "GENERAL", "AC", "2")

        gf_SaveRegSetting("CE08", "GENERAL", "cmbACFrom", cmbACFrom.Text)
        gf_SaveRegSetting("CE08", "GENERAL", "cmbACGPFrom", cmbACGPFrom.Text)
        gf_SaveRegSetting("CE08", "GENERAL", "cmbACTo", cmbACto.Text)
        gf_SaveRegSetting("CE08", "GENERAL", "cmbACGPTo", cmbACGPTo.Text)

        If optAllExp.Checked Then gf_SaveRegSetting("CE08", "GENERAL", "EXP", "0")
        If OptFromEx.Checked Then gf_SaveRegSetting("CE08", "GENERAL", "EXP", "1")
        If OptGroupExp.Checked Then gf_SaveRegSetting("CE08", "GENERAL", "EXP", "2")

        gf_SaveRegSetting("CE08", "GENERAL", "cmbExpFrom", CmbExpFrom.Text)
        gf_SaveRegSetting("CE08", "GENERAL", "cmbExpGPFrom", cmbGpExpFrom.Text)
        gf_SaveRegSetting("CE08", "GENERAL", "cmbExpTo", CmbExpTO.Text)
        gf_SaveRegSetting("CE08", "GENERAL", "cmbExpGPTo", CmbGroupExpTO.Text)

        If OptAllEmp.Checked Then gf_SaveRegSetting("CE08", "GENERAL", "EM", "0")
        If optEmpFrom.Checked Then gf_SaveRegSetting("CE08", "GENERAL", "EM", "1")
        If optGroupEmp.Checked Then gf_SaveRegSetting("CE08", "GENERAL", "EM", "2")

        gf_SaveRegSetting("CE08", "GENERAL", "cmbEmpFrom", cmbEmpFrom.Text)
        gf_SaveRegSetting("CE08", "GENERAL", "cmbEmpGPFrom", cmbEmpGPFrom.Text)
        gf_SaveRegSetting("CE08", "GENERAL", "cmbEmpTo", cmbEmpto.Text)
        gf_SaveRegSetting("CE08", "GENERAL", "cmbEmpGPTo", cmbEmpGPTo.Text)

        If optAllProject.Checked Then gf_SaveRegSetting("CE08", "GENERAL", "PR", "0")
        If optFromProject.Checked Then gf_SaveRegSetting("CE08", "GENERAL", "PR", "1")
        If optGroupProj.Checked Then gf_SaveRegSetting("CE08", "GENERAL", "PR", "2")

        gf_SaveRegSetting("CE08", "GENERAL", "cmbProjectFrom", cmbProjectFrom.Text)
        gf_SaveRegSetting("CE08", "GENERAL", "cmbProjectGPFrom", cmbProjectGPFrom.Text)
        gf_SaveRegSetting("CE08", "GENERAL", "cmbProjectTo", cmbProjectTo.Text)
        gf_SaveRegSetting("CE08", "GENERAL", "cmbProjectGPTo", cmbProjectGPTo.Text)

        gf_SaveRegSetting("CE08", "GENERAL", "PI", chkPMOnly.CheckState)
        gf_SaveRegSetting("CE08", "GENERAL", "INACTPROJ", chkInActProj.CheckState)
        gf_SaveRegSetting("CE08", "GENERAL", "RULES", chkUseRules.CheckState)

        gf_SaveRegSetting("CE08", "GENERAL", "DEL", chkDeleteTE.CheckState)
        gf_SaveRegSetting("CE08", "GENERAL", "DELEL", chkDeleteEXp.CheckState)
        gf_SaveRegSetting("CE08", "GENERAL", "FLAG", chkFlagTE.CheckState)
        gf_SaveRegSetting("CE08", "GENERAL", "FNUM", cmbFlagNum.Text)
        gf_SaveRegSetting("CE08", "GENERAL", "SUID", txtAdmin.Text)

    End Sub


    ''' <summary>
    ''' Wraps WritePrivateProfileString to write one key under a section of the given INI file. Any
    ''' return value other than 1 shows a warning, and that value is returned untyped to the caller.
    ''' </summary>
    Private Function ff_WriteSettings(ByVal Form As String, ByVal item As String, ByVal value As String, ByVal path As String)
        Dim result As Object
        result = WritePrivateProfileString(Form, item, value, path)
        If result <> 1 Then MsgBox("An error has occurred. Settings may not have been saved.", MsgBoxStyle.Exclamation, "WARNING")
        Return result
    End Function
#End Region
End Class
