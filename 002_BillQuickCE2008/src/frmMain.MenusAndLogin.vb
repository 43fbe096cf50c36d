#Region "Imports"

Imports System.Data.OleDb
Imports BQTimeLock90Net.classNetUtil
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports BQUserManagment90

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When True, fp_SetDisplayVars skips saving the connection, user ID and password keys.
    ''' lblstartUp_LinkClicked sets it during a restart so those values are not written back as the
    ''' form closes.
    ''' </summary>
    Private settings As Boolean
    ''' <summary>
    ''' Time-entry date limit loaded by fp_TimeIncr, defaulting to 365 when the setting is empty.
    ''' </summary>
    Private fi_TEDateLimit As Integer

#Region " Windows Form Designer generated code "

    Friend WithEvents cmbFlagNum As System.Windows.Forms.ComboBox
#End Region

#Region "Drop Down Event"
    ''' <summary>
    ''' Forwards the key event and this combo to gp_ddkeyup. On Error Resume Next swallows any error
    ''' from that helper, as in the other KeyUp handlers here.
    ''' </summary>
    Private Sub cmbACFrom_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbACFrom.KeyUp
        On Error Resume Next
        gp_ddkeyup(e, cmbACFrom, True)
    End Sub
    Private Sub cmbACto_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbACto.KeyUp
        On Error Resume Next
        gp_ddkeyup(e, cmbACto, True)
    End Sub
    Private Sub CmbExpTO_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CmbExpTO.KeyUp
        On Error Resume Next
        ' ActiveControl is passed instead of the combo by name. During KeyUp it is the focused
        ' control, which is the one receiving the key.
        gp_ddkeyup(e, ActiveControl, True)
    End Sub

    Private Sub CmbExpFrom_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CmbExpFrom.KeyUp
        On Error Resume Next
        gp_ddkeyup(e, CmbExpFrom, True)
    End Sub

    Private Sub cmbGpExpFrom_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbGpExpFrom.KeyUp
        On Error Resume Next
        gp_ddkeyup(e, cmbGpExpFrom, True)
    End Sub

    Private Sub CmbGroupExpTO_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CmbGroupExpTO.KeyUp
        On Error Resume Next
        gp_ddkeyup(e, CmbGroupExpTO, True)
    End Sub

#End Region

#Region "Combo Leave"

    Private Sub cmbEmpto_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpto.Leave
        ' Range-pairing rule used by every Leave handler here. When one end of a From/To pair is
        ' filled and the other is blank, the blank end takes the filled value and the range option
        ' is selected. For example, From = "E01" with To blank gives To = "E01" and selects
        ' optEmpFrom. This handler trims the copied value; the others copy the text as is.
        If cmbEmpFrom.Text.Trim <> "" And cmbEmpto.Text.Trim = "" Then
            cmbEmpto.Text = cmbEmpFrom.Text.Trim
            optEmpFrom.Checked = True
        End If
    End Sub
    Private Sub cmbEmpFrom_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpFrom.Leave
        If cmbEmpto.Text.Trim <> "" And cmbEmpFrom.Text.Trim = "" Then
            cmbEmpFrom.Text = cmbEmpto.Text
            optEmpFrom.Checked = True
        End If
    End Sub
    Private Sub cmbEmpGPFrom_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpGPFrom.Leave
        If cmbEmpGPTo.Text.Trim <> "" And cmbEmpGPFrom.Text.Trim = "" Then
            cmbEmpGPFrom.Text = cmbEmpGPTo.Text
            optGroupEmp.Checked = True
        End If
    End Sub
    Private Sub cmbEmpGPTo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpGPTo.Leave
    End Sub
    Private Sub cmbACGPFrom_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbACGPFrom.Leave
        If cmbACGPTo.Text.Trim <> "" And cmbACGPFrom.Text.Trim = "" Then
            cmbACGPFrom.Text = cmbACGPTo.Text
            optGroupAC.Checked = True
        End If
    End Sub

    Private Sub cmbACGPTo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbACGPTo.Leave
        If cmbACGPFrom.Text.Trim <> "" And cmbACGPTo.Text.Trim = "" Then
            cmbACGPTo.Text = cmbACGPFrom.Text
            optGroupAC.Checked = True
        End If
    End Sub

    Private Sub cmbACFrom_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbACFrom.Leave
        If cmbACto.Text.Trim <> "" And cmbACFrom.Text.Trim = "" Then
            cmbACFrom.Text = cmbACto.Text
            optFromAC.Checked = True
        End If
    End Sub
    Private Sub cmbACto_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbACto.Leave
        If cmbACFrom.Text.Trim <> "" And cmbACto.Text.Trim = "" Then
            cmbACto.Text = cmbACFrom.Text
            optFromAC.Checked = True
        End If
    End Sub
    Private Sub CmbExpTO_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbExpTO.Leave
        If CmbExpFrom.Text.Trim <> "" And CmbExpTO.Text.Trim = "" Then
            CmbExpTO.Text = CmbExpFrom.Text
            OptFromEx.Checked = True
        End If
    End Sub

    Private Sub CmbExpFrom_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbExpFrom.Leave
        If CmbExpTO.Text.Trim <> "" And CmbExpFrom.Text.Trim = "" Then
            CmbExpFrom.Text = CmbExpTO.Text
            OptFromEx.Checked = True
        End If
    End Sub

    Private Sub cmbGpExpFrom_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbGpExpFrom.Leave
        If CmbGroupExpTO.Text.Trim <> "" And cmbGpExpFrom.Text.Trim = "" Then
            cmbGpExpFrom.Text = CmbGroupExpTO.Text
            OptGroupExp.Checked = True
        End If
    End Sub

    Private Sub CmbGroupExpTO_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbGroupExpTO.Leave
        If cmbGpExpFrom.Text.Trim <> "" And CmbGroupExpTO.Text.Trim = "" Then
            CmbGroupExpTO.Text = cmbGpExpFrom.Text
            OptGroupExp.Checked = True
        End If
    End Sub

#End Region

#Region "Menu"

    Private Sub ContextMenu1_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextMenu1.Popup

    End Sub

    ''' <summary>
    ''' Shows the form's current caption text as the body of the About message box.
    ''' </summary>
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        MessageBox.Show(Text, "About BillQuick CE 2008", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        ' Runs only while the sync button is enabled. It restores the window first, even from the
        ' tray, and pumps pending messages so the form is painted before the sync handler is
        ' called directly.
        If cmdSync.Enabled Then
            Me.Show()
            Me.WindowState = FormWindowState.Normal
            Application.DoEvents()
            cmdSync_Click(cmdSync, New System.EventArgs)
        End If
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ' With On Error Resume Next, a missing help file or a failed help call is ignored and does
        ' nothing.
        On Error Resume Next
        Dim sHelpPath As String
        sHelpPath = Application.StartupPath

        ' Opens the help file from the application folder at topic ID "13". The same handler also
        ' serves MenuItem6.
        Help.ShowHelp(ActiveControl, sHelpPath & "\BillQuickCE2008.chm", HelpNavigator.TopicId, "13")

    End Sub

    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        cmdHelp_Click(cmdHelp, New EventArgs)
    End Sub

#End Region

#Region "Procedure"

    ''' <summary>
    ''' Loads the time increment and the time-entry date limit from the FRMTIMECARD settings
    ''' section. An empty value falls back to 0.25 and 365 days. Non-empty values are converted
    ''' implicitly from text, so they must parse as numbers.
    ''' </summary>
    Private Sub fp_TimeIncr()
        Dim sVal As String
        sVal = gf_GetSettings("FRMTIMECARD", "TIMEINCR")

        If sVal <> "" Then
            fdbl_TimeIncr = sVal
        Else
            fdbl_TimeIncr = 0.25
        End If

        sVal = gf_GetSettings("FRMTIMECARD", "TEDATELIMIT")

        If sVal <> "" Then
            fi_TEDateLimit = sVal
        Else
            fi_TEDateLimit = 365
        End If
    End Sub

#End Region

#Region "Notify!"

    Private Sub NotifyIcon1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon1.DoubleClick
        Me.Show()
        Me.WindowState = FormWindowState.Normal
    End Sub

#End Region

#Region "Link Labels"

    ''' <summary>
    ''' No Handles clause wires this handler here. It shows the start-up dialog modally. If that
    ''' dialog set restart, the form closes while settings is True, so FormClosing saves only the
    ''' non-connection options, and then frmMain_Load runs again to reload everything. settings is
    ''' cleared on both paths.
    ''' </summary>
    Private Sub lblstartUp_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Dim x As New FrmStartUp
        x.ShowDialog()
        If restart = True Then
            settings = True
            Application.DoEvents()
            Me.Close()
            frmMain_Load(Nothing, Nothing)
            Application.DoEvents()

        End If
        settings = False

    End Sub

    Private Sub lblAbout_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblAbout.LinkClicked
        Dim x As frmsplash = New frmsplash
        If Not x Is Nothing Then
            ' ShowDialog needs a form that is not already visible. The progress label and bar are
            ' hidden and the close button is shown, so the splash form acts as an About box.
            x.Visible = False
            x.lblProgress.Visible = False
            x.pbar.Visible = False
            x.cmdClose.Visible = True

            x.ShowDialog()
        End If
    End Sub

#End Region

#Region "Project Page"

    ''' <summary>
    ''' Project combos follow the same KeyUp and Leave pattern as the account, expense and employee
    ''' combos above.
    ''' </summary>
    Private Sub cmbProjectFrom_KeyUp1(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbProjectFrom.KeyUp
        On Error Resume Next
        gp_ddkeyup(e, Me.cmbProjectFrom, True)
    End Sub

    Private Sub cmbProjectFrom_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbProjectFrom.Leave
        If cmbProjectTo.Text.Trim <> "" And cmbProjectFrom.Text.Trim = "" Then
            cmbProjectFrom.Text = cmbProjectTo.Text
            optFromProject.Checked = True
        End If
    End Sub

    Private Sub cmbProjectGPFrom_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbProjectGPFrom.KeyUp
        On Error Resume Next
        gp_ddkeyup(e, cmbProjectGPFrom, True)

    End Sub

    Private Sub cmbProjectGPFrom_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbProjectGPFrom.Leave
        If cmbProjectGPTo.Text.Trim <> "" And cmbProjectGPFrom.Text.Trim = "" Then
            cmbProjectGPFrom.Text = cmbProjectGPTo.Text
            optGroupProj.Checked = True
        End If
    End Sub

    Private Sub cmbProjectGPTo_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbProjectGPTo.KeyUp
        On Error Resume Next
        gp_ddkeyup(e, cmbProjectGPTo, True)

    End Sub

    Private Sub cmbProjectGPTo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbProjectGPTo.Leave
        If cmbProjectGPFrom.Text.Trim <> "" And cmbProjectGPTo.Text.Trim = "" Then
            cmbProjectGPTo.Text = cmbProjectGPFrom.Text
            optGroupProj.Checked = True
        End If
    End Sub

    Private Sub cmbProjectTo_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbProjectTo.KeyUp
        On Error Resume Next
        gp_ddkeyup(e, cmbProjectTo, True)

    End Sub

    Private Sub cmbProjectTo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbProjectTo.Leave
        If cmbProjectFrom.Text.Trim <> "" And cmbProjectTo.Text.Trim = "" Then
            cmbProjectTo.Text = cmbProjectFrom.Text
            optFromProject.Checked = True
        End If
    End Sub

#End Region

#Region "Screen Props"

    Private Sub cmbFlagNum_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbFlagNum.KeyDown
        ' Marks Delete as handled so the flag-number combo cannot be cleared from the keyboard.
        If e.KeyCode = Keys.Delete Then e.Handled = True

    End Sub


    Private Sub cmbFlagNum_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbFlagNum.KeyPress
        ' Every key except Tab is swallowed and the text is reset to "1". Typing "3", for example,
        ' leaves "1". Tab is let through so focus can still move on.
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii <> System.Windows.Forms.Keys.Tab Then
            KeyAscii = 0
            cmbFlagNum.Text = "1"
        End If
        If KeyAscii = 0 Then
            e.Handled = True
            cmbFlagNum.Text = "1"
        End If

    End Sub


#End Region

#Region "Utilities"

    Private Sub cmdLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLogin.Click
        Dim cmdTemp1 As OleDbCommand
        Dim sSQLSTR As String
        Dim blnIsValid As Boolean = False
        Dim readerTemp As OleDbDataReader

        ' A blank supervisor password stops here before any database access.
        If Trim(txtSupPassword.Text) = "" Then
            MsgBox("Supervisor account password is required to assign License and Users." & Chr(13) & Chr(10) & _
                "Please enter password for supervisor account?", MsgBoxStyle.Information, "BillQuick CE")
            Exit Sub
        End If

        ' Reads the Settings column of the SUPERVISOR row for module 0. That value holds the
        ' encrypted password, then a "|", then the rights text.
        sSQLSTR = "SELECT Settings FROM SecurityTable WHERE ModuleID=0"
        sSQLSTR = sSQLSTR & " AND EmployeeID='SUPERVISOR'"
        ' Opens the shared global connection that the command below uses.
        gp_cnGlobal(True)

        cmdTemp1 = New OleDbCommand(sSQLSTR & ";", cnGlobal)

        Try

            readerTemp = cmdTemp1.ExecuteReader()

            Dim s_Password As String
            Dim s_Right As String
            Dim s_Settings As String
            ' Each returned row is checked. A match on any row sets blnIsValid, and each
            ' non-matching row shows its own message.
            While readerTemp.Read()

                s_Settings = readerTemp.Item("Settings") & ""
                ' The password is the text before the first "|". s_Right keeps the rest, starting
                ' with the "|" itself.
                s_Password = VB.Left(s_Settings, InStr(1, s_Settings, "|") - 1)
                s_Right = VB.Mid(s_Settings, InStr(1, s_Settings, "|"))
                ' Decrypts the password part with gf_crypt in "D" mode. fp_FillDisplayVars uses
                ' the same call for the remembered login password.
                s_Password = gf_crypt("D", "BRINOMEX", s_Password)
                s_Settings = Trim(s_Password) & Trim(s_Right)
                ' The global gs_Password is overwritten with the decrypted supervisor password.
                gs_Password = Trim(s_Password)
                ' A decrypted length of 0 or more than 30 is treated as corrupt. The globals are
                ' cleared and the method exits; Finally still closes the reader.
                If Len(gs_Password) > 30 Or Len(gs_Password) = 0 Then
                    MsgBox("Password is corrupt. Please run FixData Utility. (cmdLogin2)", MsgBoxStyle.Information, "Problem")
                    gs_Password = ""
                    gs_UserID = ""
                    Exit Sub
                End If

                ' The comparison is case-insensitive because both sides are upper-cased.
                If UCase(gs_Password) = UCase(txtSupPassword.Text) Then
                    blnIsValid = True
                Else
                    MsgBox("Passord for supervisor user account is incorrect." & Chr(13) & Chr(10) & _
                       "Please try again to enter correct password for supervisor account.", MsgBoxStyle.Information, "BillQuick CE")
                End If

            End While

            If blnIsValid Then
                ' Only after a match is the user-management dialog opened. It receives the global
                ' connection string, the help file path and fixed product settings.
                Dim frmUserManagmentTemp As New BQUserManagment90.frmUserManagment
                frmUserManagmentTemp.connectionString = gs_ConnectString
                frmUserManagmentTemp.gs_prodVersion = "08"
                frmUserManagmentTemp.gsHelpFilePath = Application.StartupPath & "\BillQuickCE2008.chm"
                frmUserManagmentTemp.gsDwData = 20
                frmUserManagmentTemp.gs_ProdCode = "CE"
                frmUserManagmentTemp.ShowDialog()
            End If

        Catch oExcept As Exception
            MessageBox.Show(oExcept.Message)
            Return
        Finally
            ' Runs on success, on the corrupt-password exit and after an exception, so the reader
            ' never stays open on the global connection.
            If readerTemp IsNot Nothing Then readerTemp.Close()
            readerTemp = Nothing
        End Try

    End Sub

#End Region

#Region "CheckChanged"

#Region "Option Button Changed!"

    'When use windows gets checked, we update the reg key
    Private Sub chkUseWinAuth_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseWinAuth.CheckedChanged
        Dim sVal, sKey, sValToWrite As String
        ' Stores "1" or "0" under UseWinAuth, which fp_FillDisplayVars reads back when SQL Server
        ' mode is on. Windows authentication disables the SQL login fields. Setting Checked during
        ' load also fires this handler, which rewrites the same value.
        If chkUseWinAuth.Checked = True Then
            sKey = "Software\BRINOMEX\CE08"
            sVal = "UseWinAuth"
            sValToWrite = "1"
            gp_WritetoReg(sKey, sVal, sValToWrite)
            txtSaID.Enabled = False
            txtSaPwd.Enabled = False
        Else
            sKey = "Software\BRINOMEX\CE08"
            sVal = "UseWinAuth"
            sValToWrite = "0"
            gp_WritetoReg(sKey, sVal, sValToWrite)
            txtSaID.Enabled = True
            txtSaPwd.Enabled = True
        End If
    End Sub

#End Region

#End Region

    Private Sub lnkLatestUpdate_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkLatestUpdate.LinkClicked
        gp_GetUpdates(True)
    End Sub

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Minimizing hides the form into the tray only when the system-tray option is checked. The
        ' tray tooltip combines the product name with the current caption.
        If Me.WindowState = FormWindowState.Minimized AndAlso Me.chkSysTray.CheckState = System.Windows.Forms.CheckState.Checked Then
            Me.Hide()
            Me.NotifyIcon1.Text = "BillQuick CE 2008 -- " & Me.Text
        End If
    End Sub

    Private Sub chkPMOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPMOnly.CheckedChanged
        ' Checking PM-only clears all three project options, so none is selected.
        ' fp_SetDisplayVars then writes no PR value and the stored one is kept. Unchecking selects
        ' All projects.
        If chkPMOnly.CheckState = CheckState.Checked Then
            optAllProject.Checked = False
            optFromProject.Checked = False
            optGroupProj.Checked = False
        Else
            optAllProject.Checked = True
        End If

    End Sub

End Class
