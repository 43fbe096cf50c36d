Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.GroupBox9 = New System.Windows.Forms.GroupBox
        Me.lblAbout = New System.Windows.Forms.LinkLabel
        Me.lnkLatestUpdate = New System.Windows.Forms.LinkLabel
        Me.lblRegister = New System.Windows.Forms.LinkLabel
        Me.txtSupPassword = New System.Windows.Forms.TextBox
        Me.cmdLogin = New System.Windows.Forms.Button
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtAdmin = New System.Windows.Forms.TextBox
        Me.lblNumOfUsers = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.chkUseWinAuth = New System.Windows.Forms.CheckBox
        Me.lblCoName = New System.Windows.Forms.Label
        Me.chkSQLServer = New System.Windows.Forms.CheckBox
        Me.CmdVerify = New System.Windows.Forms.Button
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtSaPwd = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtSaID = New System.Windows.Forms.TextBox
        Me.txtServerName = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.lblServerName = New System.Windows.Forms.Label
        Me.chkRemPwd = New System.Windows.Forms.CheckBox
        Me.txtUserID = New System.Windows.Forms.TextBox
        Me.txtPwd = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbDatabase = New System.Windows.Forms.ComboBox
        Me.txtDataPath = New System.Windows.Forms.TextBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.cmdHelp = New System.Windows.Forms.Button
        Me.txtProgress = New System.Windows.Forms.TextBox
        Me.cmdSync = New System.Windows.Forms.Button
        Me.progBar = New System.Windows.Forms.ProgressBar
        Me.frmrules = New System.Windows.Forms.GroupBox
        Me.chkAutoSync = New System.Windows.Forms.CheckBox
        Me.chkSyncTEFromD2PC = New System.Windows.Forms.CheckBox
        Me.chkSyncEEFromD2PC = New System.Windows.Forms.CheckBox
        Me.chkSysTray = New System.Windows.Forms.CheckBox
        Me.chkValidateTE = New System.Windows.Forms.CheckBox
        Me.chkAutoLoad = New System.Windows.Forms.CheckBox
        Me.chkSyncP2D = New System.Windows.Forms.CheckBox
        Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.chkInActProj = New System.Windows.Forms.CheckBox
        Me.chkPMOnly = New System.Windows.Forms.CheckBox
        Me.cmbProjectGPFrom = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cmbProjectTo = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cmbProjectGPTo = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cmbProjectFrom = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.optGroupProj = New System.Windows.Forms.RadioButton
        Me.optFromProject = New System.Windows.Forms.RadioButton
        Me.optAllProject = New System.Windows.Forms.RadioButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cmbACFrom = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cmbACGPFrom = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cmbACto = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cmbACGPTo = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.optGroupAC = New System.Windows.Forms.RadioButton
        Me.optFromAC = New System.Windows.Forms.RadioButton
        Me.OptAllAC = New System.Windows.Forms.RadioButton
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.GroupBox8 = New System.Windows.Forms.GroupBox
        Me.cmbFlagNum = New System.Windows.Forms.ComboBox
        Me.chkFlagTE = New System.Windows.Forms.CheckBox
        Me.chkDeleteTE = New System.Windows.Forms.CheckBox
        Me.chkUseRules = New System.Windows.Forms.CheckBox
        Me.chkDeleteEXp = New System.Windows.Forms.CheckBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.CmbExpFrom = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cmbGpExpFrom = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.CmbExpTO = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.CmbGroupExpTO = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.OptGroupExp = New System.Windows.Forms.RadioButton
        Me.OptFromEx = New System.Windows.Forms.RadioButton
        Me.optAllExp = New System.Windows.Forms.RadioButton
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.cmbEmpGPTo = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cmbEmpFrom = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cmbEmpGPFrom = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cmbEmpto = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.optGroupEmp = New System.Windows.Forms.RadioButton
        Me.optEmpFrom = New System.Windows.Forms.RadioButton
        Me.OptAllEmp = New System.Windows.Forms.RadioButton
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.UltraTabPageControl1.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.frmrules.SuspendLayout()
        Me.UltraTabPageControl2.SuspendLayout()
        Me.Panel5.SuspendLayout()
        CType(Me.cmbProjectGPFrom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbProjectTo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbProjectGPTo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbProjectFrom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.cmbACFrom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbACGPFrom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbACto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbACGPTo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox8.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.CmbExpFrom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbGpExpFrom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmbExpTO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmbGroupExpTO, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        CType(Me.cmbEmpGPTo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbEmpFrom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbEmpGPFrom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbEmpto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Controls.Add(Me.GroupBox9)
        Me.UltraTabPageControl1.Controls.Add(Me.GroupBox2)
        Me.UltraTabPageControl1.Controls.Add(Me.GroupBox4)
        Me.UltraTabPageControl1.Controls.Add(Me.frmrules)
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(2, 21)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(432, 494)
        '
        'GroupBox9
        '
        Me.GroupBox9.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox9.Controls.Add(Me.lblAbout)
        Me.GroupBox9.Controls.Add(Me.lnkLatestUpdate)
        Me.GroupBox9.Controls.Add(Me.lblRegister)
        Me.GroupBox9.Controls.Add(Me.txtSupPassword)
        Me.GroupBox9.Controls.Add(Me.cmdLogin)
        Me.GroupBox9.Controls.Add(Me.TextBox2)
        Me.GroupBox9.Controls.Add(Me.Label5)
        Me.GroupBox9.Controls.Add(Me.txtAdmin)
        Me.GroupBox9.Controls.Add(Me.lblNumOfUsers)
        Me.GroupBox9.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox9.Location = New System.Drawing.Point(4, 216)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(420, 84)
        Me.GroupBox9.TabIndex = 4
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Licensing and User Management"
        '
        'lblAbout
        '
        Me.lblAbout.BackColor = System.Drawing.Color.Transparent
        Me.lblAbout.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.lblAbout.Location = New System.Drawing.Point(184, 68)
        Me.lblAbout.Name = "lblAbout"
        Me.lblAbout.Size = New System.Drawing.Size(54, 14)
        Me.lblAbout.TabIndex = 1
        Me.lblAbout.TabStop = True
        Me.lblAbout.Text = "&About"
        '
        'lnkLatestUpdate
        '
        Me.lnkLatestUpdate.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.lnkLatestUpdate.Location = New System.Drawing.Point(256, 68)
        Me.lnkLatestUpdate.Name = "lnkLatestUpdate"
        Me.lnkLatestUpdate.Size = New System.Drawing.Size(158, 14)
        Me.lnkLatestUpdate.TabIndex = 16
        Me.lnkLatestUpdate.TabStop = True
        Me.lnkLatestUpdate.Tag = "http://www.vendor.example/userservice/BQCE2008updates.asp?version=9.0.1.0"
        Me.lnkLatestUpdate.Text = "Click here for latest updates."
        Me.lnkLatestUpdate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRegister
        '
        Me.lblRegister.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.lblRegister.Location = New System.Drawing.Point(4, 68)
        Me.lblRegister.Name = "lblRegister"
        Me.lblRegister.Size = New System.Drawing.Size(132, 16)
        Me.lblRegister.TabIndex = 15
        Me.lblRegister.TabStop = True
        Me.lblRegister.Text = "Click here to register."
        Me.lblRegister.Visible = False
        '
        'txtSupPassword
        '
        Me.txtSupPassword.Location = New System.Drawing.Point(125, 21)
        Me.txtSupPassword.Name = "txtSupPassword"
        Me.txtSupPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSupPassword.Size = New System.Drawing.Size(166, 20)
        Me.txtSupPassword.TabIndex = 13
        '
        'cmdLogin
        '
        Me.cmdLogin.BackColor = System.Drawing.SystemColors.Control
        Me.cmdLogin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdLogin.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdLogin.Location = New System.Drawing.Point(297, 18)
        Me.cmdLogin.Name = "cmdLogin"
        Me.cmdLogin.Size = New System.Drawing.Size(111, 28)
        Me.cmdLogin.TabIndex = 14
        Me.cmdLogin.Text = "Assign &Users"
        Me.ToolTip1.SetToolTip(Me.cmdLogin, "Assigns the BillQuick CE Users")
        Me.cmdLogin.UseVisualStyleBackColor = False
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(264, 232)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(120, 20)
        Me.TextBox2.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(6, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(120, 14)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Supervisor Password:"
        '
        'txtAdmin
        '
        Me.txtAdmin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAdmin.Location = New System.Drawing.Point(216, 45)
        Me.txtAdmin.Name = "txtAdmin"
        Me.txtAdmin.Size = New System.Drawing.Size(0, 20)
        Me.txtAdmin.TabIndex = 1
        Me.txtAdmin.Text = "supervisor"
        Me.txtAdmin.Visible = False
        '
        'lblNumOfUsers
        '
        Me.lblNumOfUsers.Location = New System.Drawing.Point(4, 49)
        Me.lblNumOfUsers.Name = "lblNumOfUsers"
        Me.lblNumOfUsers.Size = New System.Drawing.Size(198, 16)
        Me.lblNumOfUsers.TabIndex = 11
        Me.lblNumOfUsers.Text = "No of authorized users:"
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.chkUseWinAuth)
        Me.GroupBox2.Controls.Add(Me.lblCoName)
        Me.GroupBox2.Controls.Add(Me.chkSQLServer)
        Me.GroupBox2.Controls.Add(Me.CmdVerify)
        Me.GroupBox2.Controls.Add(Me.cmdBrowse)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.txtSaPwd)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.txtSaID)
        Me.GroupBox2.Controls.Add(Me.txtServerName)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.lblServerName)
        Me.GroupBox2.Controls.Add(Me.chkRemPwd)
        Me.GroupBox2.Controls.Add(Me.txtUserID)
        Me.GroupBox2.Controls.Add(Me.txtPwd)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.cmbDatabase)
        Me.GroupBox2.Controls.Add(Me.txtDataPath)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox2.Location = New System.Drawing.Point(4, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(420, 210)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Database Info."
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(0, 115)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(126, 18)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "BillQuick CE Login Info : "
        '
        'Label7
        '
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label7.Location = New System.Drawing.Point(122, 123)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(285, 2)
        Me.Label7.TabIndex = 17
        '
        'chkUseWinAuth
        '
        Me.chkUseWinAuth.BackColor = System.Drawing.Color.Transparent
        Me.chkUseWinAuth.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkUseWinAuth.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseWinAuth.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkUseWinAuth.Location = New System.Drawing.Point(80, 88)
        Me.chkUseWinAuth.Name = "chkUseWinAuth"
        Me.chkUseWinAuth.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkUseWinAuth.Size = New System.Drawing.Size(179, 27)
        Me.chkUseWinAuth.TabIndex = 8
        Me.chkUseWinAuth.Text = "Use Windows Authentication"
        Me.ToolTip1.SetToolTip(Me.chkUseWinAuth, "Activates the Required fields for Entering the SQL Server Database")
        Me.chkUseWinAuth.UseVisualStyleBackColor = False
        '
        'lblCoName
        '
        Me.lblCoName.Location = New System.Drawing.Point(12, 188)
        Me.lblCoName.Name = "lblCoName"
        Me.lblCoName.Size = New System.Drawing.Size(326, 18)
        Me.lblCoName.TabIndex = 10
        Me.lblCoName.Text = "Company Name:"
        '
        'chkSQLServer
        '
        Me.chkSQLServer.BackColor = System.Drawing.Color.Transparent
        Me.chkSQLServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSQLServer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSQLServer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSQLServer.Location = New System.Drawing.Point(259, 88)
        Me.chkSQLServer.Name = "chkSQLServer"
        Me.chkSQLServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSQLServer.Size = New System.Drawing.Size(159, 27)
        Me.chkSQLServer.TabIndex = 7
        Me.chkSQLServer.Text = "Use SQL Server Database"
        Me.ToolTip1.SetToolTip(Me.chkSQLServer, "Activates the Required fields for Entering the SQL Server Database")
        Me.chkSQLServer.UseVisualStyleBackColor = False
        '
        'CmdVerify
        '
        Me.CmdVerify.BackColor = System.Drawing.SystemColors.Control
        Me.CmdVerify.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CmdVerify.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CmdVerify.Location = New System.Drawing.Point(325, 160)
        Me.CmdVerify.Name = "CmdVerify"
        Me.CmdVerify.Size = New System.Drawing.Size(83, 29)
        Me.CmdVerify.TabIndex = 12
        Me.CmdVerify.Text = "&Login"
        Me.ToolTip1.SetToolTip(Me.CmdVerify, "Confirms the Data Entered by the User is Valid")
        Me.CmdVerify.UseVisualStyleBackColor = False
        '
        'cmdBrowse
        '
        Me.cmdBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdBrowse.Location = New System.Drawing.Point(382, 64)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(26, 20)
        Me.cmdBrowse.TabIndex = 6
        Me.cmdBrowse.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmdBrowse, "Selects the Data File")
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(0, 68)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(78, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Data File:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSaPwd
        '
        Me.txtSaPwd.Location = New System.Drawing.Point(280, 40)
        Me.txtSaPwd.Name = "txtSaPwd"
        Me.txtSaPwd.Size = New System.Drawing.Size(128, 20)
        Me.txtSaPwd.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(216, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 20)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Password:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSaID
        '
        Me.txtSaID.Location = New System.Drawing.Point(80, 40)
        Me.txtSaID.Name = "txtSaID"
        Me.txtSaID.Size = New System.Drawing.Size(128, 20)
        Me.txtSaID.TabIndex = 2
        '
        'txtServerName
        '
        Me.txtServerName.AcceptsReturn = True
        Me.txtServerName.BackColor = System.Drawing.SystemColors.Window
        Me.txtServerName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtServerName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServerName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtServerName.Location = New System.Drawing.Point(80, 16)
        Me.txtServerName.MaxLength = 0
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtServerName.Size = New System.Drawing.Size(328, 20)
        Me.txtServerName.TabIndex = 1
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(0, 44)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(78, 16)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "SQL User ID:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblServerName
        '
        Me.lblServerName.Location = New System.Drawing.Point(0, 16)
        Me.lblServerName.Name = "lblServerName"
        Me.lblServerName.Size = New System.Drawing.Size(78, 16)
        Me.lblServerName.TabIndex = 0
        Me.lblServerName.Text = "SQL Server:"
        Me.lblServerName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkRemPwd
        '
        Me.chkRemPwd.BackColor = System.Drawing.Color.Transparent
        Me.chkRemPwd.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkRemPwd.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRemPwd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkRemPwd.Location = New System.Drawing.Point(80, 160)
        Me.chkRemPwd.Name = "chkRemPwd"
        Me.chkRemPwd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkRemPwd.Size = New System.Drawing.Size(216, 25)
        Me.chkRemPwd.TabIndex = 11
        Me.chkRemPwd.Text = "Remember User ID and  &Password"
        Me.chkRemPwd.UseVisualStyleBackColor = False
        '
        'txtUserID
        '
        Me.txtUserID.AcceptsReturn = True
        Me.txtUserID.BackColor = System.Drawing.SystemColors.Window
        Me.txtUserID.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtUserID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUserID.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtUserID.Location = New System.Drawing.Point(80, 136)
        Me.txtUserID.MaxLength = 0
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtUserID.Size = New System.Drawing.Size(128, 20)
        Me.txtUserID.TabIndex = 9
        '
        'txtPwd
        '
        Me.txtPwd.AcceptsReturn = True
        Me.txtPwd.BackColor = System.Drawing.SystemColors.Window
        Me.txtPwd.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPwd.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.txtPwd.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPwd.Location = New System.Drawing.Point(280, 136)
        Me.txtPwd.MaxLength = 0
        Me.txtPwd.Name = "txtPwd"
        Me.txtPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPwd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPwd.Size = New System.Drawing.Size(128, 20)
        Me.txtPwd.TabIndex = 10
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(216, 136)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 19)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Password:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(0, 136)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(78, 19)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "User ID:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbDatabase
        '
        Me.cmbDatabase.Location = New System.Drawing.Point(80, 64)
        Me.cmbDatabase.Name = "cmbDatabase"
        Me.cmbDatabase.Size = New System.Drawing.Size(300, 21)
        Me.cmbDatabase.TabIndex = 5
        '
        'txtDataPath
        '
        Me.txtDataPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDataPath.Location = New System.Drawing.Point(80, 64)
        Me.txtDataPath.Name = "txtDataPath"
        Me.txtDataPath.Size = New System.Drawing.Size(296, 20)
        Me.txtDataPath.TabIndex = 4
        '
        'GroupBox4
        '
        Me.GroupBox4.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox4.Controls.Add(Me.cmdHelp)
        Me.GroupBox4.Controls.Add(Me.txtProgress)
        Me.GroupBox4.Controls.Add(Me.cmdSync)
        Me.GroupBox4.Controls.Add(Me.progBar)
        Me.GroupBox4.Location = New System.Drawing.Point(4, 402)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(420, 90)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = " Sync"
        '
        'cmdHelp
        '
        Me.cmdHelp.BackColor = System.Drawing.SystemColors.Control
        Me.cmdHelp.Image = CType(resources.GetObject("cmdHelp.Image"), System.Drawing.Image)
        Me.cmdHelp.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdHelp.Location = New System.Drawing.Point(288, 34)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(62, 49)
        Me.cmdHelp.TabIndex = 24
        Me.cmdHelp.Tag = "http://www.vendor.example"
        Me.cmdHelp.Text = "&Help"
        Me.cmdHelp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdHelp.UseVisualStyleBackColor = False
        '
        'txtProgress
        '
        Me.txtProgress.BackColor = System.Drawing.Color.Gainsboro
        Me.txtProgress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProgress.ForeColor = System.Drawing.Color.Black
        Me.txtProgress.Location = New System.Drawing.Point(8, 34)
        Me.txtProgress.Multiline = True
        Me.txtProgress.Name = "txtProgress"
        Me.txtProgress.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtProgress.Size = New System.Drawing.Size(272, 49)
        Me.txtProgress.TabIndex = 1
        Me.txtProgress.Text = "Data Sync Log Action Report"
        '
        'cmdSync
        '
        Me.cmdSync.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSync.Image = CType(resources.GetObject("cmdSync.Image"), System.Drawing.Image)
        Me.cmdSync.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdSync.Location = New System.Drawing.Point(352, 34)
        Me.cmdSync.Name = "cmdSync"
        Me.cmdSync.Size = New System.Drawing.Size(62, 49)
        Me.cmdSync.TabIndex = 25
        Me.cmdSync.Text = "&Sync"
        Me.cmdSync.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdSync.UseVisualStyleBackColor = False
        '
        'progBar
        '
        Me.progBar.Location = New System.Drawing.Point(8, 17)
        Me.progBar.Name = "progBar"
        Me.progBar.Size = New System.Drawing.Size(408, 10)
        Me.progBar.TabIndex = 0
        '
        'frmrules
        '
        Me.frmrules.BackColor = System.Drawing.Color.Transparent
        Me.frmrules.Controls.Add(Me.chkAutoSync)
        Me.frmrules.Controls.Add(Me.chkSyncTEFromD2PC)
        Me.frmrules.Controls.Add(Me.chkSyncEEFromD2PC)
        Me.frmrules.Controls.Add(Me.chkSysTray)
        Me.frmrules.Controls.Add(Me.chkValidateTE)
        Me.frmrules.Controls.Add(Me.chkAutoLoad)
        Me.frmrules.Controls.Add(Me.chkSyncP2D)
        Me.frmrules.Location = New System.Drawing.Point(4, 301)
        Me.frmrules.Name = "frmrules"
        Me.frmrules.Size = New System.Drawing.Size(420, 98)
        Me.frmrules.TabIndex = 2
        Me.frmrules.TabStop = False
        Me.frmrules.Text = "Rules"
        '
        'chkAutoSync
        '
        Me.chkAutoSync.BackColor = System.Drawing.Color.Transparent
        Me.chkAutoSync.Location = New System.Drawing.Point(237, 77)
        Me.chkAutoSync.Name = "chkAutoSync"
        Me.chkAutoSync.Size = New System.Drawing.Size(175, 18)
        Me.chkAutoSync.TabIndex = 24
        Me.chkAutoSync.Text = "Auto-Sync upon connection"
        Me.chkAutoSync.UseVisualStyleBackColor = False
        Me.chkAutoSync.Visible = False
        '
        'chkSyncTEFromD2PC
        '
        Me.chkSyncTEFromD2PC.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkSyncTEFromD2PC.Location = New System.Drawing.Point(9, 17)
        Me.chkSyncTEFromD2PC.Name = "chkSyncTEFromD2PC"
        Me.chkSyncTEFromD2PC.Size = New System.Drawing.Size(222, 18)
        Me.chkSyncTEFromD2PC.TabIndex = 17
        Me.chkSyncTEFromD2PC.Text = "Sync Time Entries from Device to PC"
        '
        'chkSyncEEFromD2PC
        '
        Me.chkSyncEEFromD2PC.Location = New System.Drawing.Point(9, 37)
        Me.chkSyncEEFromD2PC.Name = "chkSyncEEFromD2PC"
        Me.chkSyncEEFromD2PC.Size = New System.Drawing.Size(222, 18)
        Me.chkSyncEEFromD2PC.TabIndex = 18
        Me.chkSyncEEFromD2PC.Text = "Sync Exp Entries from Device to PC"
        '
        'chkSysTray
        '
        Me.chkSysTray.Location = New System.Drawing.Point(237, 57)
        Me.chkSysTray.Name = "chkSysTray"
        Me.chkSysTray.Size = New System.Drawing.Size(175, 18)
        Me.chkSysTray.TabIndex = 22
        Me.chkSysTray.Text = "Use System Tray"
        Me.ToolTip1.SetToolTip(Me.chkSysTray, resources.GetString("chkSysTray.ToolTip"))
        '
        'chkValidateTE
        '
        Me.chkValidateTE.Location = New System.Drawing.Point(237, 37)
        Me.chkValidateTE.Name = "chkValidateTE"
        Me.chkValidateTE.Size = New System.Drawing.Size(175, 18)
        Me.chkValidateTE.TabIndex = 21
        Me.chkValidateTE.Text = "Validate Data upon Sync"
        '
        'chkAutoLoad
        '
        Me.chkAutoLoad.Location = New System.Drawing.Point(237, 17)
        Me.chkAutoLoad.Name = "chkAutoLoad"
        Me.chkAutoLoad.Size = New System.Drawing.Size(175, 18)
        Me.chkAutoLoad.TabIndex = 20
        Me.chkAutoLoad.Text = "Automatically load on Startup"
        '
        'chkSyncP2D
        '
        Me.chkSyncP2D.Location = New System.Drawing.Point(9, 57)
        Me.chkSyncP2D.Name = "chkSyncP2D"
        Me.chkSyncP2D.Size = New System.Drawing.Size(222, 18)
        Me.chkSyncP2D.TabIndex = 19
        Me.chkSyncP2D.Text = "Sync data from PC to Device"
        '
        'UltraTabPageControl2
        '
        Me.UltraTabPageControl2.Controls.Add(Me.Panel5)
        Me.UltraTabPageControl2.Controls.Add(Me.Panel1)
        Me.UltraTabPageControl2.Controls.Add(Me.Label17)
        Me.UltraTabPageControl2.Controls.Add(Me.Label18)
        Me.UltraTabPageControl2.Controls.Add(Me.Label15)
        Me.UltraTabPageControl2.Controls.Add(Me.Label16)
        Me.UltraTabPageControl2.Controls.Add(Me.Label13)
        Me.UltraTabPageControl2.Controls.Add(Me.Label14)
        Me.UltraTabPageControl2.Controls.Add(Me.Label10)
        Me.UltraTabPageControl2.Controls.Add(Me.Label8)
        Me.UltraTabPageControl2.Controls.Add(Me.GroupBox8)
        Me.UltraTabPageControl2.Controls.Add(Me.Panel2)
        Me.UltraTabPageControl2.Controls.Add(Me.Panel3)
        Me.UltraTabPageControl2.Controls.Add(Me.Label11)
        Me.UltraTabPageControl2.Controls.Add(Me.Label12)
        Me.UltraTabPageControl2.Location = New System.Drawing.Point(-8333, -8667)
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        Me.UltraTabPageControl2.Size = New System.Drawing.Size(432, 494)
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.Transparent
        Me.Panel5.Controls.Add(Me.chkInActProj)
        Me.Panel5.Controls.Add(Me.chkPMOnly)
        Me.Panel5.Controls.Add(Me.cmbProjectGPFrom)
        Me.Panel5.Controls.Add(Me.cmbProjectTo)
        Me.Panel5.Controls.Add(Me.cmbProjectGPTo)
        Me.Panel5.Controls.Add(Me.cmbProjectFrom)
        Me.Panel5.Controls.Add(Me.optGroupProj)
        Me.Panel5.Controls.Add(Me.optFromProject)
        Me.Panel5.Controls.Add(Me.optAllProject)
        Me.Panel5.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.Panel5.Location = New System.Drawing.Point(8, 262)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(410, 91)
        Me.Panel5.TabIndex = 19
        '
        'chkInActProj
        '
        Me.chkInActProj.Location = New System.Drawing.Point(8, 64)
        Me.chkInActProj.Name = "chkInActProj"
        Me.chkInActProj.Size = New System.Drawing.Size(272, 23)
        Me.chkInActProj.TabIndex = 8
        Me.chkInActProj.Text = "Include Inactive Projects."
        '
        'chkPMOnly
        '
        Me.chkPMOnly.Location = New System.Drawing.Point(8, 40)
        Me.chkPMOnly.Name = "chkPMOnly"
        Me.chkPMOnly.Size = New System.Drawing.Size(268, 26)
        Me.chkPMOnly.TabIndex = 7
        Me.chkPMOnly.Text = "Include only those Projects that I manage."
        '
        'cmbProjectGPFrom
        '
        Me.cmbProjectGPFrom.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cmbProjectGPFrom.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.[Default]
        Me.cmbProjectGPFrom.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.cmbProjectGPFrom.Location = New System.Drawing.Point(164, 16)
        Me.cmbProjectGPFrom.Name = "cmbProjectGPFrom"
        Me.cmbProjectGPFrom.Size = New System.Drawing.Size(116, 20)
        Me.cmbProjectGPFrom.TabIndex = 4
        Me.cmbProjectGPFrom.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmbProjectTo
        '
        Me.cmbProjectTo.AutoEdit = False
        Me.cmbProjectTo.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cmbProjectTo.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.[Default]
        Me.cmbProjectTo.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.cmbProjectTo.Location = New System.Drawing.Point(290, 16)
        Me.cmbProjectTo.Name = "cmbProjectTo"
        Me.cmbProjectTo.Size = New System.Drawing.Size(116, 20)
        Me.cmbProjectTo.TabIndex = 5
        Me.cmbProjectTo.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmbProjectGPTo
        '
        Me.cmbProjectGPTo.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cmbProjectGPTo.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.[Default]
        Me.cmbProjectGPTo.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.cmbProjectGPTo.Location = New System.Drawing.Point(290, 16)
        Me.cmbProjectGPTo.Name = "cmbProjectGPTo"
        Me.cmbProjectGPTo.Size = New System.Drawing.Size(116, 20)
        Me.cmbProjectGPTo.TabIndex = 6
        Me.cmbProjectGPTo.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmbProjectFrom
        '
        Me.cmbProjectFrom.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cmbProjectFrom.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.[Default]
        Me.cmbProjectFrom.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.cmbProjectFrom.Location = New System.Drawing.Point(164, 16)
        Me.cmbProjectFrom.Name = "cmbProjectFrom"
        Me.cmbProjectFrom.Size = New System.Drawing.Size(116, 20)
        Me.cmbProjectFrom.TabIndex = 3
        Me.cmbProjectFrom.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'optGroupProj
        '
        Me.optGroupProj.Location = New System.Drawing.Point(113, 16)
        Me.optGroupProj.Name = "optGroupProj"
        Me.optGroupProj.Size = New System.Drawing.Size(54, 19)
        Me.optGroupProj.TabIndex = 2
        Me.optGroupProj.Text = "Group"
        '
        'optFromProject
        '
        Me.optFromProject.Location = New System.Drawing.Point(44, 16)
        Me.optFromProject.Name = "optFromProject"
        Me.optFromProject.Size = New System.Drawing.Size(63, 19)
        Me.optFromProject.TabIndex = 1
        Me.optFromProject.Text = "Project"
        '
        'optAllProject
        '
        Me.optAllProject.Location = New System.Drawing.Point(8, 16)
        Me.optAllProject.Name = "optAllProject"
        Me.optAllProject.Size = New System.Drawing.Size(36, 19)
        Me.optAllProject.TabIndex = 0
        Me.optAllProject.Text = "All"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.cmbACFrom)
        Me.Panel1.Controls.Add(Me.cmbACGPFrom)
        Me.Panel1.Controls.Add(Me.cmbACto)
        Me.Panel1.Controls.Add(Me.cmbACGPTo)
        Me.Panel1.Controls.Add(Me.optGroupAC)
        Me.Panel1.Controls.Add(Me.optFromAC)
        Me.Panel1.Controls.Add(Me.OptAllAC)
        Me.Panel1.Location = New System.Drawing.Point(8, 41)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(410, 40)
        Me.Panel1.TabIndex = 0
        '
        'cmbACFrom
        '
        Me.cmbACFrom.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cmbACFrom.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.[Default]
        Me.cmbACFrom.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmbACFrom.Location = New System.Drawing.Point(164, 14)
        Me.cmbACFrom.Name = "cmbACFrom"
        Me.cmbACFrom.Size = New System.Drawing.Size(116, 20)
        Me.cmbACFrom.TabIndex = 3
        Me.cmbACFrom.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmbACGPFrom
        '
        Me.cmbACGPFrom.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cmbACGPFrom.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.[Default]
        Me.cmbACGPFrom.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmbACGPFrom.Location = New System.Drawing.Point(164, 14)
        Me.cmbACGPFrom.Name = "cmbACGPFrom"
        Me.cmbACGPFrom.Size = New System.Drawing.Size(116, 20)
        Me.cmbACGPFrom.TabIndex = 4
        Me.cmbACGPFrom.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmbACto
        '
        Me.cmbACto.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cmbACto.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.[Default]
        Me.cmbACto.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmbACto.Location = New System.Drawing.Point(290, 14)
        Me.cmbACto.Name = "cmbACto"
        Me.cmbACto.Size = New System.Drawing.Size(116, 20)
        Me.cmbACto.TabIndex = 4
        Me.cmbACto.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmbACGPTo
        '
        Me.cmbACGPTo.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cmbACGPTo.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.[Default]
        Me.cmbACGPTo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmbACGPTo.Location = New System.Drawing.Point(290, 14)
        Me.cmbACGPTo.Name = "cmbACGPTo"
        Me.cmbACGPTo.Size = New System.Drawing.Size(116, 20)
        Me.cmbACGPTo.TabIndex = 6
        Me.cmbACGPTo.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'optGroupAC
        '
        Me.optGroupAC.Location = New System.Drawing.Point(113, 14)
        Me.optGroupAC.Name = "optGroupAC"
        Me.optGroupAC.Size = New System.Drawing.Size(54, 19)
        Me.optGroupAC.TabIndex = 2
        Me.optGroupAC.Text = "Group"
        '
        'optFromAC
        '
        Me.optFromAC.Location = New System.Drawing.Point(44, 14)
        Me.optFromAC.Name = "optFromAC"
        Me.optFromAC.Size = New System.Drawing.Size(72, 19)
        Me.optFromAC.TabIndex = 1
        Me.optFromAC.Text = "Activity"
        '
        'OptAllAC
        '
        Me.OptAllAC.Location = New System.Drawing.Point(8, 14)
        Me.OptAllAC.Name = "OptAllAC"
        Me.OptAllAC.Size = New System.Drawing.Size(36, 19)
        Me.OptAllAC.TabIndex = 0
        Me.OptAllAC.Text = "All"
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.Color.Transparent
        Me.Label17.ForeColor = System.Drawing.Color.RoyalBlue
        Me.Label17.Location = New System.Drawing.Point(16, 245)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(84, 14)
        Me.Label17.TabIndex = 17
        Me.Label17.Text = "Project Details:"
        '
        'Label18
        '
        Me.Label18.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label18.Location = New System.Drawing.Point(101, 253)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(214, 3)
        Me.Label18.TabIndex = 18
        Me.Label18.Text = "Label32"
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.ForeColor = System.Drawing.Color.RoyalBlue
        Me.Label15.Location = New System.Drawing.Point(16, 172)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(88, 14)
        Me.Label15.TabIndex = 7
        Me.Label15.Text = "Employee Data :"
        '
        'Label16
        '
        Me.Label16.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label16.Location = New System.Drawing.Point(101, 180)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(214, 3)
        Me.Label16.TabIndex = 12
        Me.Label16.Text = "Label32"
        '
        'Label13
        '
        Me.Label13.ForeColor = System.Drawing.Color.RoyalBlue
        Me.Label13.Location = New System.Drawing.Point(16, 94)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(84, 14)
        Me.Label13.TabIndex = 4
        Me.Label13.Text = "Expense Code :"
        '
        'Label14
        '
        Me.Label14.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label14.Location = New System.Drawing.Point(101, 102)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(214, 3)
        Me.Label14.TabIndex = 5
        Me.Label14.Text = "Label32"
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.ForeColor = System.Drawing.Color.RoyalBlue
        Me.Label10.Location = New System.Drawing.Point(16, 25)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(76, 14)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "Activity Code :"
        '
        'Label8
        '
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label8.Location = New System.Drawing.Point(101, 33)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(214, 3)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "Label32"
        '
        'GroupBox8
        '
        Me.GroupBox8.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox8.Controls.Add(Me.cmbFlagNum)
        Me.GroupBox8.Controls.Add(Me.chkFlagTE)
        Me.GroupBox8.Controls.Add(Me.chkDeleteTE)
        Me.GroupBox8.Controls.Add(Me.chkUseRules)
        Me.GroupBox8.Controls.Add(Me.chkDeleteEXp)
        Me.GroupBox8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox8.Location = New System.Drawing.Point(8, 355)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(410, 134)
        Me.GroupBox8.TabIndex = 20
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Time and Expense Entry Sync Options"
        '
        'cmbFlagNum
        '
        Me.cmbFlagNum.Items.AddRange(New Object() {"1", "2", "3"})
        Me.cmbFlagNum.Location = New System.Drawing.Point(358, 98)
        Me.cmbFlagNum.Name = "cmbFlagNum"
        Me.cmbFlagNum.Size = New System.Drawing.Size(49, 21)
        Me.cmbFlagNum.TabIndex = 4
        Me.cmbFlagNum.Text = "1"
        '
        'chkFlagTE
        '
        Me.chkFlagTE.Location = New System.Drawing.Point(8, 95)
        Me.chkFlagTE.Name = "chkFlagTE"
        Me.chkFlagTE.Size = New System.Drawing.Size(348, 27)
        Me.chkFlagTE.TabIndex = 3
        Me.chkFlagTE.Text = "Time and Expense copied from device to be flagged using Flag "
        '
        'chkDeleteTE
        '
        Me.chkDeleteTE.Location = New System.Drawing.Point(8, 14)
        Me.chkDeleteTE.Name = "chkDeleteTE"
        Me.chkDeleteTE.Size = New System.Drawing.Size(398, 27)
        Me.chkDeleteTE.TabIndex = 1
        Me.chkDeleteTE.Text = "Delete Time Entries from Device after each Sync."
        '
        'chkUseRules
        '
        Me.chkUseRules.Location = New System.Drawing.Point(8, 68)
        Me.chkUseRules.Name = "chkUseRules"
        Me.chkUseRules.Size = New System.Drawing.Size(398, 27)
        Me.chkUseRules.TabIndex = 0
        Me.chkUseRules.Text = "Replace rates using Project Assigned Rules and Fee Schedule"
        '
        'chkDeleteEXp
        '
        Me.chkDeleteEXp.Location = New System.Drawing.Point(8, 41)
        Me.chkDeleteEXp.Name = "chkDeleteEXp"
        Me.chkDeleteEXp.Size = New System.Drawing.Size(398, 27)
        Me.chkDeleteEXp.TabIndex = 2
        Me.chkDeleteEXp.Text = "Delete Expense Entries form Device after each Sync."
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.Panel2.Controls.Add(Me.CmbExpFrom)
        Me.Panel2.Controls.Add(Me.cmbGpExpFrom)
        Me.Panel2.Controls.Add(Me.CmbExpTO)
        Me.Panel2.Controls.Add(Me.CmbGroupExpTO)
        Me.Panel2.Controls.Add(Me.OptGroupExp)
        Me.Panel2.Controls.Add(Me.OptFromEx)
        Me.Panel2.Controls.Add(Me.optAllExp)
        Me.Panel2.Location = New System.Drawing.Point(8, 114)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(410, 42)
        Me.Panel2.TabIndex = 6
        '
        'CmbExpFrom
        '
        Me.CmbExpFrom.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.CmbExpFrom.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.[Default]
        Me.CmbExpFrom.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CmbExpFrom.Location = New System.Drawing.Point(164, 9)
        Me.CmbExpFrom.Name = "CmbExpFrom"
        Me.CmbExpFrom.Size = New System.Drawing.Size(116, 20)
        Me.CmbExpFrom.TabIndex = 3
        Me.CmbExpFrom.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmbGpExpFrom
        '
        Me.cmbGpExpFrom.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cmbGpExpFrom.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.[Default]
        Me.cmbGpExpFrom.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmbGpExpFrom.Location = New System.Drawing.Point(164, 9)
        Me.cmbGpExpFrom.Name = "cmbGpExpFrom"
        Me.cmbGpExpFrom.Size = New System.Drawing.Size(116, 20)
        Me.cmbGpExpFrom.TabIndex = 4
        Me.cmbGpExpFrom.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'CmbExpTO
        '
        Me.CmbExpTO.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.CmbExpTO.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.[Default]
        Me.CmbExpTO.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CmbExpTO.Location = New System.Drawing.Point(290, 9)
        Me.CmbExpTO.Name = "CmbExpTO"
        Me.CmbExpTO.Size = New System.Drawing.Size(116, 20)
        Me.CmbExpTO.TabIndex = 6
        Me.CmbExpTO.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'CmbGroupExpTO
        '
        Me.CmbGroupExpTO.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.CmbGroupExpTO.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.[Default]
        Me.CmbGroupExpTO.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CmbGroupExpTO.Location = New System.Drawing.Point(290, 9)
        Me.CmbGroupExpTO.Name = "CmbGroupExpTO"
        Me.CmbGroupExpTO.Size = New System.Drawing.Size(116, 20)
        Me.CmbGroupExpTO.TabIndex = 5
        Me.CmbGroupExpTO.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'OptGroupExp
        '
        Me.OptGroupExp.Location = New System.Drawing.Point(113, 9)
        Me.OptGroupExp.Name = "OptGroupExp"
        Me.OptGroupExp.Size = New System.Drawing.Size(54, 19)
        Me.OptGroupExp.TabIndex = 2
        Me.OptGroupExp.Text = "Groups"
        '
        'OptFromEx
        '
        Me.OptFromEx.Location = New System.Drawing.Point(44, 9)
        Me.OptFromEx.Name = "OptFromEx"
        Me.OptFromEx.Size = New System.Drawing.Size(72, 19)
        Me.OptFromEx.TabIndex = 1
        Me.OptFromEx.Text = "Expense"
        '
        'optAllExp
        '
        Me.optAllExp.Location = New System.Drawing.Point(8, 9)
        Me.optAllExp.Name = "optAllExp"
        Me.optAllExp.Size = New System.Drawing.Size(36, 19)
        Me.optAllExp.TabIndex = 0
        Me.optAllExp.Text = "All"
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.Transparent
        Me.Panel3.Controls.Add(Me.cmbEmpGPTo)
        Me.Panel3.Controls.Add(Me.cmbEmpFrom)
        Me.Panel3.Controls.Add(Me.cmbEmpGPFrom)
        Me.Panel3.Controls.Add(Me.cmbEmpto)
        Me.Panel3.Controls.Add(Me.optGroupEmp)
        Me.Panel3.Controls.Add(Me.optEmpFrom)
        Me.Panel3.Controls.Add(Me.OptAllEmp)
        Me.Panel3.Location = New System.Drawing.Point(8, 192)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(410, 44)
        Me.Panel3.TabIndex = 8
        '
        'cmbEmpGPTo
        '
        Me.cmbEmpGPTo.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cmbEmpGPTo.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.[Default]
        Me.cmbEmpGPTo.Location = New System.Drawing.Point(290, 16)
        Me.cmbEmpGPTo.Name = "cmbEmpGPTo"
        Me.cmbEmpGPTo.Size = New System.Drawing.Size(116, 20)
        Me.cmbEmpGPTo.TabIndex = 15
        Me.cmbEmpGPTo.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmbEmpFrom
        '
        Me.cmbEmpFrom.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cmbEmpFrom.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.[Default]
        Me.cmbEmpFrom.Location = New System.Drawing.Point(164, 16)
        Me.cmbEmpFrom.Name = "cmbEmpFrom"
        Me.cmbEmpFrom.Size = New System.Drawing.Size(116, 20)
        Me.cmbEmpFrom.TabIndex = 13
        Me.cmbEmpFrom.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmbEmpGPFrom
        '
        Me.cmbEmpGPFrom.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cmbEmpGPFrom.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.[Default]
        Me.cmbEmpGPFrom.Location = New System.Drawing.Point(164, 16)
        Me.cmbEmpGPFrom.Name = "cmbEmpGPFrom"
        Me.cmbEmpGPFrom.Size = New System.Drawing.Size(116, 20)
        Me.cmbEmpGPFrom.TabIndex = 14
        Me.cmbEmpGPFrom.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmbEmpto
        '
        Me.cmbEmpto.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cmbEmpto.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.[Default]
        Me.cmbEmpto.Location = New System.Drawing.Point(290, 16)
        Me.cmbEmpto.Name = "cmbEmpto"
        Me.cmbEmpto.Size = New System.Drawing.Size(116, 20)
        Me.cmbEmpto.TabIndex = 16
        Me.cmbEmpto.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'optGroupEmp
        '
        Me.optGroupEmp.BackColor = System.Drawing.Color.Transparent
        Me.optGroupEmp.Location = New System.Drawing.Point(113, 16)
        Me.optGroupEmp.Name = "optGroupEmp"
        Me.optGroupEmp.Size = New System.Drawing.Size(54, 19)
        Me.optGroupEmp.TabIndex = 11
        Me.optGroupEmp.Text = "Group"
        Me.optGroupEmp.UseVisualStyleBackColor = False
        '
        'optEmpFrom
        '
        Me.optEmpFrom.BackColor = System.Drawing.Color.Transparent
        Me.optEmpFrom.Location = New System.Drawing.Point(44, 16)
        Me.optEmpFrom.Name = "optEmpFrom"
        Me.optEmpFrom.Size = New System.Drawing.Size(72, 19)
        Me.optEmpFrom.TabIndex = 10
        Me.optEmpFrom.Text = "Employee"
        Me.optEmpFrom.UseVisualStyleBackColor = False
        '
        'OptAllEmp
        '
        Me.OptAllEmp.BackColor = System.Drawing.Color.Transparent
        Me.OptAllEmp.Location = New System.Drawing.Point(8, 16)
        Me.OptAllEmp.Name = "OptAllEmp"
        Me.OptAllEmp.Size = New System.Drawing.Size(40, 19)
        Me.OptAllEmp.TabIndex = 9
        Me.OptAllEmp.Text = "All"
        Me.OptAllEmp.UseVisualStyleBackColor = False
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.ForeColor = System.Drawing.Color.RoyalBlue
        Me.Label11.Location = New System.Drawing.Point(168, 15)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(116, 19)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "From"
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.ForeColor = System.Drawing.Color.RoyalBlue
        Me.Label12.Location = New System.Drawing.Point(296, 15)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(116, 19)
        Me.Label12.TabIndex = 1
        Me.Label12.Text = "To"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenu = Me.ContextMenu1
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "BillQuick CE 2008"
        Me.NotifyIcon1.Visible = True
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem4, Me.MenuItem5, Me.MenuItem6, Me.MenuItem3, Me.MenuItem7, Me.MenuItem2})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.Text = "&Restore"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 1
        Me.MenuItem4.Text = "&Sync"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 2
        Me.MenuItem5.Text = "-"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 3
        Me.MenuItem6.Text = "&Help"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 4
        Me.MenuItem3.Text = "&About"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 5
        Me.MenuItem7.Text = "-"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 6
        Me.MenuItem2.Text = "&Exit"
        '
        'TabControl1
        '
        Me.TabControl1.BackColorInternal = System.Drawing.Color.Transparent
        Me.TabControl1.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.TabControl1.Controls.Add(Me.UltraTabPageControl1)
        Me.TabControl1.Controls.Add(Me.UltraTabPageControl2)
        Me.TabControl1.Location = New System.Drawing.Point(1, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.TabControl1.ShowTabListButton = Infragistics.Win.DefaultableBoolean.[False]
        Me.TabControl1.Size = New System.Drawing.Size(436, 517)
        Me.TabControl1.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.ButtonsTransparent
        Me.TabControl1.TabIndex = 2
        Me.TabControl1.TabLayoutStyle = Infragistics.Win.UltraWinTabs.TabLayoutStyle.SingleRowSizeToFit
        Me.TabControl1.TabOrientation = Infragistics.Win.UltraWinTabs.TabOrientation.TopLeft
        UltraTab1.Key = "General"
        UltraTab1.TabPage = Me.UltraTabPageControl1
        UltraTab1.Text = "&General"
        UltraTab2.Key = "Filters and more"
        UltraTab2.TabPage = Me.UltraTabPageControl2
        UltraTab2.Text = "&Filters and more"
        Me.TabControl1.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2})
        Me.TabControl1.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.Office2007
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(432, 494)
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(437, 516)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = "BillQuick CE 2008"
        Me.UltraTabPageControl1.ResumeLayout(False)
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.frmrules.ResumeLayout(False)
        Me.UltraTabPageControl2.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        CType(Me.cmbProjectGPFrom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbProjectTo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbProjectGPTo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbProjectFrom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.cmbACFrom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbACGPFrom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbACto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbACGPTo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox8.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.CmbExpFrom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbGpExpFrom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmbExpTO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmbGroupExpTO, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.cmbEmpGPTo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbEmpFrom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbEmpGPFrom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbEmpto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
