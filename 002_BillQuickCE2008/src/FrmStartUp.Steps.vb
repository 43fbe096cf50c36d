Option Strict Off
Option Explicit On
Imports System.IO
Imports Infragistics.Win.UltraWinGrid
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Infragistics.Win

Partial Public Class FrmStartUp
    Inherits System.Windows.Forms.Form
#Region "Upgraded ActiveX Designer Variables"
    ''' <summary>
    ''' Returns one shared form instance, creating it on first use and again whenever the previous
    ''' one has been disposed. m_InitializingDefInstance is True only while that constructor runs.
    ''' The setter replaces the instance outright, so a later Get returns whatever was assigned
    ''' unless it has since been disposed.
    ''' </summary>
    Public Shared Property DefInstance() As FrmStartUp
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FrmStartUp()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As FrmStartUp)
            m_vb6FormDefInstance = Value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Moves the wizard forward one tab, chosen by the key of the current tab, from TabPage00
    ''' through TabPage07. At each step the label of the step just left goes back to regular
    ''' Microsoft Sans Serif and the label of the new step becomes bold Arial. Some steps stay on
    ''' the current tab when their check fails.
    ''' </summary>
    Private Sub btnNext_Click()
        Dim cmdTemp As OleDbCommand 'ADODB.Command
        Dim sSQL As String
        Dim TempRS As OleDbDataReader 'ADODB.Recordset
        Dim sTabKey As String
        sTabKey = tabStartupWiz.SelectedTab.Key
        Select Case sTabKey
            Case "TabPage00"
                tabStartupWiz.SelectedTab = tabStartupWiz.Tabs("TabPage01")
                ' Previous becomes available once the wizard leaves the first page.
                ' btnPrevious_Click disables it again on the way back to TabPage00.
                TB.Tools("kPrevious").SharedProps.Enabled = True
                B.Visible = True

                lblWelcome.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                lblDatabaseType.Font = New Font("Arial", 8.5!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
            Case "TabPage01"
                C.Visible = True

                lblDatabaseType.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                lblDatabaseName.Font = New Font("Arial", 8.5!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))

                ' With neither database type chosen, the message is shown and the wizard stays on
                ' TabPage01, although the label fonts have already moved on to the next step.
                ' gs_DataProvider is set to "JET" or "SQL" only once a type is picked.
                If optOpenAccess.Checked = False And chkSQLServer.Checked = False Then
                    MessageBox.Show("Please select one option to proceed", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    If optOpenAccess.Checked = True Then
                        tabStartupWiz.SelectedTab = tabStartupWiz.Tabs("TabPage02")
                        gs_DataProvider = "JET"

                        ' Auto-detect first reads the CE08 DBPATH value that FrmStartUp_Closed
                        ' saves. Only when that is blank does it fall back to the Database value
                        ' under the BQ90 key.
                        If ChkDetectDatabase.CheckState = CheckState.Checked Then

                            txtDataPath.Text = gf_GetRegSetting("CE08", "GENERAL", "DBPATH", "", False)

                            If Trim(txtDataPath.Text) = "" Then
                                txtDataPath.Text = gf_GetfromReg("Software\BRINOMEX\BQ90", "Database", "")
                            End If
                        End If

                        GrpAccess.Visible = True
                        GrpSQL.Visible = False

                    Else
                        If chkSQLServer.Checked = True Then
                            tabStartupWiz.SelectedTab = tabStartupWiz.Tabs("TabPage02")
                            gs_DataProvider = "SQL"
                            '----------------------------------------------
                            If ChkDetectDatabase.CheckState = CheckState.Checked Then
                                ' All four SQL fields come from the settings FrmStartUp_Closed
                                ' saved. Only the database name has a fallback, the InitialCatalog
                                ' value under the BQ90 key.
                                cmbDatabase.Text = gf_GetRegSetting("CE08", "GENERAL", "DBPATH", "", False)
                                txtServerName.Text = gf_GetRegSetting("CE08", "GENERAL", "SQLSERVER", "", False)
                                txtUserID.Text = gf_GetRegSetting("CE08", "GENERAL", "SaID", "", False)
                                txtPassword.Text = gf_GetRegSetting("CE08", "GENERAL", "SaPWD", "", False)
                                If cmbDatabase.Text = "" Then
                                    cmbDatabase.Text = gf_GetfromReg("Software\BRINOMEX\BQ90", "InitialCatalog", "")
                                End If
                            End If
                            '-----------------------------------------
                            GrpSQL.Visible = True
                            GrpAccess.Visible = False
                        End If
                    End If
                End If
            Case "TabPage02"
                D.Visible = True
                lblDatabaseName.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                lblCoName.Font = New Font("Arial", 8.5!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))

                ' gp_GetDBInfost opens and checks the chosen database first. For Access it may
                ' disable Next, which the check just below reads. For SQL Server it sets
                ' blnDb_Version. A False value leaves the wizard here with no further message,
                ' since gp_GetDBInfost has already shown one. A blank database name returns
                ' without touching blnDb_Version, so an earlier value then decides.
                gp_GetDBInfost()
                '-------------------------------------
                If chkSQLServer.Checked = False Then
                    ' For Access, Next must still be enabled and the path must be non-empty before
                    ' the company name is loaded and TabPage03 is shown.
                    If TB.Tools("kNext").SharedProps.Enabled = True Then
                        If txtDataPath.Text.Trim() <> "" Then
                            tabStartupWiz.SelectedTab = tabStartupWiz.Tabs("TabPage03")
                            gp_GetCompanyInfo()

                        Else
                            MessageBox.Show("Please select the database!", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    Else
                        MessageBox.Show("Please specify the correct database!", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Else
                    If blnDb_Version = True Then
                        If cmbDatabase.Text.Trim() <> "" Then
                            tabStartupWiz.SelectedTab = tabStartupWiz.Tabs("TabPage03")
                            gp_GetCompanyInfo()
                        Else
                            MessageBox.Show("Please select the database!", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End If

                End If
            Case "TabPage03"
                E.Visible = True

                lblCoName.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                lblLR.Font = New Font("Arial", 8.5!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))

                tabStartupWiz.SelectedTab = tabStartupWiz.Tabs("TabPage04")
            Case "TabPage04"
                F.Visible = True

                lblLR.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                lblLogin.Font = New Font("Arial", 8.5!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))

                ' Fills the user list with distinct employee IDs whose Misc1 begins with CE08,
                ' read over the shared connection that gp_cnGlobal(True) prepares.
                sSQL = "SELECT Distinct EmployeeID FROM WebUsers WHERE Misc1 Like 'CE08%'"

                gp_cnGlobal(True)
                cmdTemp = New OleDbCommand(sSQL, cnGlobal)
                cmbCEUsers.Items.Clear()
                TempRS = cmdTemp.ExecuteReader(CommandBehavior.Default)
                While TempRS.Read
                    cmbCEUsers.Items.Add(TempRS("EmployeeID"))
                End While
                TempRS.Close()
                TempRS = Nothing

                cmdTemp = Nothing
                tabStartupWiz.SelectedTab = tabStartupWiz.Tabs("TabPage05")
            Case "TabPage05"
                ' The tab changes before the user check, so a failed fp_CheckCEUser clears the
                ' boxes but the wizard still shows TabPage06. No check runs when no user is
                ' picked.
                tabStartupWiz.SelectedTab = tabStartupWiz.Tabs("TabPage06")
                G.Visible = True

                lblLogin.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

                If cmbCEUsers.Text.Trim() <> "" Then
                    fp_CheckCEUser(cmbCEUsers.Text.Trim, txtPassID.Text.Trim)
                End If
                lblUserManagement.Font = New Font("Arial", 8.5!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
            Case "TabPage06"
                tabStartupWiz.SelectedTab = tabStartupWiz.Tabs("TabPage07")
                H.Visible = True
                lblUserManagement.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                lblFinish.Font = New Font("Arial", 8.5!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                ' On the last page Next is turned off and Finish on. loginSup then sets the user
                ' management controls from the supervisor fields.
                TB.Tools("kNext").SharedProps.Enabled = False
                TB.Tools("kFinish").SharedProps.Enabled = True
                '----------------------------------------------------------
                loginSup()
        End Select
    End Sub
    ''' <summary>
    ''' Returns True when the user is listed in WebUsers for the current product code and passes
    ''' gf_getSecuritySettings. A blank ID returns False at once. A zero count or a failed security
    ''' check shows a message, clears the password box and returns False. gs_TempUserID and
    ''' gs_TempPassword are set from the arguments before any check.
    ''' </summary>
    Private Function fp_CheckCEUser(ByVal uID As String, ByVal Pwd As String) As Boolean
        Dim sMsg As String
        Dim cmdTemp As OleDbCommand 'ADODB.Command
        Dim sNewUserPass As String
        Dim iHitCount As Integer
        Dim sAccessString_Custom As String
        fp_CheckCEUser = True
        sNewUserPass = Pwd.Trim
        gs_TempUserID = Trim(uID)
        gs_TempPassword = sNewUserPass
        If gs_TempUserID = "" Then
            fp_CheckCEUser = False
            Exit Function
        End If
        'ENT-1632 Add Users from Web Users to CE 2008
        gp_cnGlobal(True)
        sAccessString_Custom = " SELECT COUNT(*)"
        sAccessString_Custom = sAccessString_Custom & " FROM WebUsers"
        ' Misc1 must equal gs_ProdCode exactly, and FrmStartUp_Load sets that to "ENT". The & ""
        ' turns a Nothing product code into an empty string, so the parameter always has a value.
        sAccessString_Custom = sAccessString_Custom & " WHERE (((WebUsers.EmployeeID)=?) AND ((WebUsers.Misc1)=?));" 'ENT-1827
        gp_cnGlobal(True)
        cmdTemp = New OleDbCommand(sAccessString_Custom, cnGlobal)
        cmdTemp.Parameters.AddWithValue("EmployeeID", gs_TempUserID)
        cmdTemp.Parameters.AddWithValue("Misc1", gs_ProdCode & "")
        Dim oRes As Object
        oRes = cmdTemp.ExecuteScalar
        ' COUNT(*) returns a single value, so oRes holds the count. Option Strict Off lets it
        ' convert to Integer here.
        iHitCount = oRes
        If Not cmdTemp Is Nothing Then
            cmdTemp.Dispose()
            cmdTemp = Nothing
        End If
        If Not oRes Is Nothing Then
            oRes = Nothing
        End If

        If iHitCount = 0 Then
            sMsg = "You can not login with this user account." & vbNewLine
            sMsg = sMsg & "Either User " & gs_TempUserID & " is not assigned as BillQuick CE 2008 user or password is wrong." & vbNewLine
            sMsg = sMsg & "Please contact your Supervisor or use User Management section" & vbNewLine & "to assign this user as BillQuick CE 2008 user." & vbNewLine & "Thank you."
            MsgBox(sMsg, MsgBoxStyle.Information, "BillQuick CE 2008")
            txtPassID.Text = ""
            cmbCEUsers.Text = ""
            cmbCEUsers.Focus()
            fp_CheckCEUser = False
            Exit Function
        Else
            '-- If BQ Security is On
            If fp_isSecurityOn() = True Then
                gs_SecurityOn = "Y"
            Else
                gs_SecurityOn = "N"
            End If

            Dim rslt As Short
            Dim sSecurity As String
            Dim sLoginErr As String

            ' Any nonzero result from gf_getSecuritySettings counts as a failed login. Zero goes
            ' on to gp_fillSecurityArrays with the arguments 8 and 10.
            rslt = gf_getSecuritySettings(0, gs_TempUserID, sSecurity, sLoginErr, True)
            If rslt <> 0 Then
                MsgBox("Password is Incorrect or No Password specified", MsgBoxStyle.Critical, "BillQuick CE 2008")
                txtPassID.Text = ""
                fp_CheckCEUser = False
                Exit Function
            Else
                gp_fillSecurityArrays(gs_UserID, 8)
                gp_fillSecurityArrays(gs_UserID, 10)
            End If
        End If
    End Function
    ''' <summary>
    ''' Sets the user management controls from the supervisor name and password. A match enables
    ''' cmdUpdateUsers and relabels cmdLogin "Logout". A mismatch re-enables the fields and clears
    ''' the password. It reads SecurityTable the same way as btnLoginUM_Click but opens no form, and
    ''' any error during the read is swallowed by the empty Catch.
    ''' </summary>
    Private Sub loginSup()
        Dim cmdTemp As OleDbCommand 'ADODB.Command
        Dim sSQL As String

        Dim rsTemp As OleDbDataReader 'ADODB.Recordset
        'Check if it is supervisor

        If (UCase(Trim(txtAdmin.Text)) <> "SUPERVISOR") And Trim(txtAdmin.Text) = "" And Trim(txtPasswordAdmin.Text) = "" Then
            ' The controls are reset and the sub left only when both boxes are blank. A non-blank
            ' name or password always goes on to the query.
            cmdUpdateUsers.Enabled = False
            txtAdmin.Enabled = True
            txtPasswordAdmin.Enabled = True
            txtPasswordAdmin.Text = ""
            CmdMovetoWU.Enabled = False

            Exit Sub
        End If

        gs_TempUserID = UCase(Trim(txtAdmin.Text))
        gs_TempPassword = Trim(txtPasswordAdmin.Text)

        sSQL = "SELECT Settings FROM SecurityTable WHERE ModuleID=0"
        sSQL = sSQL & " AND EmployeeID=?"

        gp_cnGlobal(True)
        cmdTemp = New OleDbCommand(sSQL & ";", cnGlobal)
        cmdTemp.Parameters.AddWithValue("EmployeeID", Trim(txtAdmin.Text))

        Try
            rsTemp = cmdTemp.ExecuteReader()
            '----- Check if there are any rows.
            '      Unencrypt it and pull out the password and username
            While rsTemp.Read

                Dim sSettings As String
                Dim sLeft As String

                Dim sRight As String
                sSettings = rsTemp("Settings") & ""

                ' The split matches btnLoginUM_Click: text before the first "|" is decrypted with
                ' gf_crypt in "D" mode, and the part from the "|" on is kept. A value with no "|"
                ' throws here, and the empty Catch absorbs it.
                sLeft = Strings.Left(sSettings, InStr(1, sSettings, "|") - 1)
                sRight = Mid(sSettings, InStr(1, sSettings, "|"))

                sLeft = gf_crypt("D", "BRINOMEX", sLeft)

                sSettings = Trim(sLeft) & Trim(sRight)

                gs_Password = Trim(sLeft)

                If Len(gs_Password) > 30 Or Len(gs_Password) = 0 Then
                    MsgBox("Password is corrupt. Please run FixData Utility. (cmdLogin2)", MsgBoxStyle.Information, "Problem")
                    gs_Password = ""
                    gs_UserID = ""
                    Exit Sub
                End If

                '----- If passwords are equal login.
                '      Else, resubmit the information again.

                If UCase(gs_Password) = UCase(gs_TempPassword) Then
                    ' Password matching ignores case. On success the upper-cased name and the
                    ' typed password become the global login.
                    gs_UserID = gs_TempUserID
                    gs_Password = gs_TempPassword
                    cmdUpdateUsers.Enabled = True
                    cmdLogin.Text = "Logout"
                    txtPasswordAdmin.Enabled = False
                Else
                    cmdLogin.Text = "Login"
                    txtAdmin.Enabled = True
                    txtPasswordAdmin.Enabled = True
                    txtPasswordAdmin.Text = ""
                End If
            End While
        Catch
        Finally
            If rsTemp IsNot Nothing Then rsTemp.Close()
            rsTemp = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Steps back one tab, restoring the label fonts and re-enabling Next where the forward step
    ''' may have turned it off. TabPage00 has no case, so Previous there changes nothing.
    ''' </summary>
    Private Sub btnPrevious_Click()
        Dim sTabKey As String
        sTabKey = tabStartupWiz.SelectedTab.Key
        Select Case sTabKey
            Case "TabPage01"
                B.Visible = False
                lblDatabaseType.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                lblWelcome.Font = New Font("Arial", 8.5!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                ''-------------------------------------------------------------------------
                tabStartupWiz.SelectedTab = tabStartupWiz.Tabs("TabPage00")
                ' Back on the first page, Previous is disabled, Next enabled and Finish disabled.
                TB.Tools("kPrevious").SharedProps.Enabled = False
                TB.Tools("kNext").SharedProps.Enabled = True
                TB.Tools("kFinish").SharedProps.Enabled = False
                ''----------------------------------------------
            Case "TabPage02"
                C.Visible = False
                lblDatabaseName.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                lblDatabaseType.Font = New Font("Arial", 8.5!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                ''-------------------------------------------------------------------------
                TB.Tools("kNext").SharedProps.Enabled = True
                ''-------------------------------------------------------------------------
                tabStartupWiz.SelectedTab = tabStartupWiz.Tabs("TabPage01")
            Case "TabPage03"
                D.Visible = False
                lblCoName.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                lblDatabaseName.Font = New Font("Arial", 8.5!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))

                tabStartupWiz.SelectedTab = tabStartupWiz.Tabs("TabPage02")

            Case "TabPage04"
                E.Visible = False

                lblLR.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                lblCoName.Font = New Font("Arial", 8.5!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))

                tabStartupWiz.SelectedTab = tabStartupWiz.Tabs("TabPage03")
            Case "TabPage05"
                F.Visible = False

                lblLogin.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                lblLR.Font = New Font("Arial", 8.5!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                tabStartupWiz.SelectedTab = tabStartupWiz.Tabs("TabPage04")
            Case "TabPage06"
                tabStartupWiz.SelectedTab = tabStartupWiz.Tabs("TabPage05")
                G.Visible = False

                lblUserManagement.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                lblLogin.Font = New Font("Arial", 8.5!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
            Case "TabPage07"
                tabStartupWiz.SelectedTab = tabStartupWiz.Tabs("TabPage06")
                ' Next is re-enabled because the TabPage06 step of btnNext_Click turned it off.
                ' Finish is left enabled.
                TB.Tools("kNext").SharedProps.Enabled = True
                '----------------------------------------------------------
                H.Visible = False
                lblUserManagement.Font = New Font("Arial", 8.5!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                lblFinish.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                '--------------------------------------------------------
        End Select
    End Sub
    ''' <summary>
    ''' Setting dataChangecancel before Close makes FrmStartUp_Closed skip writing any settings to
    ''' the registry.
    ''' </summary>
    Private Sub btnCancel_Click()
        dataChangecancel = True
        Me.Close()
    End Sub
    Private Sub cmdbrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdbrowse.Click
        Try
            ' Next is re-enabled because gp_GetDBInfost disables it when an Access file fails the
            ' version check. The newly chosen file is checked again on the next press of Next.
            If TB.Tools("kNext").SharedProps.Enabled = False Then
                TB.Tools("kNext").SharedProps.Enabled = True
            End If
            Dim dlgFileOpen As OpenFileDialog

            dlgFileOpen = New OpenFileDialog

            With dlgFileOpen

                dlgFileOpen.Filter = "BillQuick Files(*.mdb)|*.mdb"
                dlgFileOpen.Title = "Open BillQuick Data File"
                dlgFileOpen.InitialDirectory = Application.StartupPath
                dlgFileOpen.DefaultExt = ".mdb"
                dlgFileOpen.ShowDialog()
            End With
            Dim sTemp As String
            ' A cancelled dialog leaves FileName empty, so txtDataPath is blanked and the
            ' TabPage02 step then asks for a database.
            sTemp = dlgFileOpen.FileName
            txtDataPath.Text = sTemp
            dlgFileOpen.Dispose()
            ' cnGlobal is closed after a new file is picked. If cnGlobal is Nothing, the resulting
            ' exception is shown by the Catch.
            cnGlobal.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
    ''' <summary>
    ''' Restores the Windows authentication choice saved by chkUseWinAuth_CheckedChanged, with a
    ''' missing value counted as "0". CInt gives 0 or 1, which map to Unchecked and Checked. A
    ''' change of state here raises CheckedChanged, which writes the value back and enables or
    ''' disables the user ID and password boxes. txtPassword is then enabled and cleared whatever
    ''' the choice.
    ''' </summary>
    Private Sub FrmStartUp_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        gp_SetTabs(Me.tabStartupWiz)
        '----------------
        tabStartupWiz.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.Office2003
        '----------------
        'check for win auth check box

        Dim temp As String
        temp = gf_GetfromReg("Software\BRINOMEX\CE08", "UseWinAuth", "")

        If temp = "" Then
            temp = "0"
        End If
        chkUseWinAuth.CheckState = CInt(temp)

        ' gs_ProdCode is the Misc1 value that fp_CheckCEUser matches WebUsers rows against.
        gs_ProdCode = "ENT"
        txtAdmin.Enabled = True
        txtPassword.Enabled = True
        txtPassword.Text = ""
    End Sub
    ''' <summary>
    ''' Prepares and checks the chosen database, recording the result in blnDb_Version. For SQL
    ''' Server it takes the password saved under SQLsaPwd, decrypted, or "admin" when none is saved,
    ''' and hands off to isValidDB. For Access it builds a Jet connection string from the file path
    ''' and the password gf_GetPwd returns, and gf_checkversion2 then decides. A zero result
    ''' disables Next.
    ''' </summary>
    Private Sub gp_GetDBInfost()
        Dim sDBDSN As String
        Dim sDBName As String

        If chkSQLServer.Checked = True Then
            sDBName = MyTrim(cmbDatabase.Text)

            If sDBName = "" Then
                Exit Sub
            End If

            gs_DBPwd = gf_GetfromReg("Software\BRINOMEX\CE08", "SQLsaPwd", "")

            If gs_DBPwd = "" Then
                gs_DBPwd = "admin"
            Else
                gs_DBPwd = DoDecrypt(gs_DBPwd)
            End If
            gs_DBPassword = gs_DBPwd
            ' isValidDB opens cnGlobal on the chosen catalog and, on a login failure, can prompt
            ' for and store a new database password.
            blnDb_Version = isValidDB()

            If blnDb_Version = False Then
                MsgBox("The BillQuick Database file is of incorrect version " & vbNewLine & "or Database file is Corrupted or Database is Missing", MsgBoxStyle.Information, "Information")
                Exit Sub
            End If
            Exit Sub
        End If

        sDBDSN = Trim(txtDataPath.Text)
        gs_TempDBDir = sDBDSN

        If sDBDSN = "" Then
            Exit Sub
        End If
        gs_DBPwd = "admin"

        gs_DBPwd = gf_GetPwd(sDBDSN)

        ' The Jet string puts the file path in Data Source and the password in Jet OLEDB:Database
        ' Password. gs_ConnectString is built before CheckPassword and gf_checkversion2 run.
        gs_ConnectString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDBDSN & _
                  ";Jet OLEDB:Database Password=" & gs_DBPwd

        CheckPassword(sDBDSN)
        If gf_checkversion2(sDBDSN) = 0 Then
            blnDb_Version = False
        Else
            blnDb_Version = True
        End If
        If blnDb_Version = False Then
            TB.Tools("kNext").SharedProps.Enabled = False
        End If
        Exit Sub

    End Sub

    ''' <summary>
    ''' Loads the company name into gs_CoName and txtCoName over the shared connection. With several
    ''' Company rows the last one read wins, and &amp; "" turns a DBNull into an empty string. On an
    ''' error the message and stack trace are shown and gs_CoName is cleared, which makes
    ''' TxtRegistKey_Leave refuse registration.
    ''' </summary>
    Public Sub gp_GetCompanyInfo()
        Dim cmdTemp As OleDbCommand 'ADODB.Command

        Dim rsTemp As OleDbDataReader 'ADODB.Recordset
        gp_cnGlobal(True)
        cmdTemp = New OleDbCommand("SELECT * FROM Company;", cnGlobal)

        Try
            rsTemp = cmdTemp.ExecuteReader
            While rsTemp.Read
                gs_CoName = rsTemp("CoName") & ""
            End While
            txtCoName.Text = gs_CoName

        Catch ex As Exception
            MessageBox.Show(ex.Message & vbNewLine & "(" & ex.StackTrace & ")" & vbNewLine)
            gs_CoName = ""


        Finally
            ' The reader is closed only if it was created and is still open.
            If rsTemp IsNot Nothing AndAlso Not rsTemp.IsClosed Then
                rsTemp.Close()
                rsTemp = Nothing
            End If
        End Try

    End Sub

End Class
