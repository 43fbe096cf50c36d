Partial Public Class FrmStartUp
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmStartUp))
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab5 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab6 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab7 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab8 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("kUTlbWizards")
        Dim ButtonTool6 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("kHelp")
        Dim ButtonTool8 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("kCancel")
        Dim ButtonTool9 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("kPrevious")
        Dim ButtonTool10 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("kNext")
        Dim ButtonTool11 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("kFinish")
        Dim ButtonTool12 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("kHelp")
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool13 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("kCancel")
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool14 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("kPrevious")
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool15 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("kNext")
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool7 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("kFinish")
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.chkSQLServer = New System.Windows.Forms.RadioButton
        Me.optOpenAccess = New System.Windows.Forms.RadioButton
        Me.ChkDetectDatabase = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.UltraTabPageControl3 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.GrpSQL = New System.Windows.Forms.GroupBox
        Me.chkUseWinAuth = New System.Windows.Forms.CheckBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.cmbDatabase = New System.Windows.Forms.ComboBox
        Me.txtServerName = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.txtUserID = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.GrpAccess = New System.Windows.Forms.GroupBox
        Me.cmdbrowse = New System.Windows.Forms.Button
        Me.txtDataPath = New System.Windows.Forms.TextBox
        Me.UltraTabPageControl4 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.Label24 = New System.Windows.Forms.Label
        Me.txtCoName = New System.Windows.Forms.TextBox
        Me._LblHeading_0 = New System.Windows.Forms.Label
        Me._LblPrompt_0 = New System.Windows.Forms.Label
        Me.UltraTabPageControl5 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.TxtRegistKey = New System.Windows.Forms.TextBox
        Me.Label35 = New System.Windows.Forms.Label
        Me.txtLicKey = New System.Windows.Forms.TextBox
        Me.Label34 = New System.Windows.Forms.Label
        Me.Label31 = New System.Windows.Forms.Label
        Me.Label32 = New System.Windows.Forms.Label
        Me.Label33 = New System.Windows.Forms.Label
        Me.UltraTabPageControl6 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.cmbCEUsers = New System.Windows.Forms.ComboBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtPassID = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.UltraTabPageControl8 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.Label20 = New System.Windows.Forms.Label
        Me.txtPasswordAdmin = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.txtAdmin = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.btnLoginUM = New System.Windows.Forms.Button
        Me.UltraTabPageControl7 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.Label59 = New System.Windows.Forms.Label
        Me.Label58 = New System.Windows.Forms.Label
        Me.Label57 = New System.Windows.Forms.Label
        Me.Label56 = New System.Windows.Forms.Label
        Me.Label55 = New System.Windows.Forms.Label
        Me.Label54 = New System.Windows.Forms.Label
        Me.Label52 = New System.Windows.Forms.Label
        Me.Label51 = New System.Windows.Forms.Label
        Me.Label50 = New System.Windows.Forms.Label
        Me.Label49 = New System.Windows.Forms.Label
        Me._LblHeading_8 = New System.Windows.Forms.Label
        Me._lblStep_8 = New System.Windows.Forms.Label
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.cmdLogin = New System.Windows.Forms.Button
        Me.cmdMoveToE = New System.Windows.Forms.Button
        Me.cmdUpdateUsers = New System.Windows.Forms.Button
        Me.CmdMovetoWU = New System.Windows.Forms.Button
        Me.GroupBox11 = New System.Windows.Forms.GroupBox
        Me.tabStartupWiz = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.FrmStartUp_Fill_Panel = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.A = New System.Windows.Forms.Label
        Me.lblWelcome = New System.Windows.Forms.Label
        Me.lblDatabaseType = New System.Windows.Forms.Label
        Me.lblDatabaseName = New System.Windows.Forms.Label
        Me.lblCoName = New System.Windows.Forms.Label
        Me.lblLR = New System.Windows.Forms.Label
        Me.lblLogin = New System.Windows.Forms.Label
        Me.lblUserManagement = New System.Windows.Forms.Label
        Me.lblFinish = New System.Windows.Forms.Label
        Me.B = New System.Windows.Forms.Label
        Me.C = New System.Windows.Forms.Label
        Me.D = New System.Windows.Forms.Label
        Me.E = New System.Windows.Forms.Label
        Me.F = New System.Windows.Forms.Label
        Me.G = New System.Windows.Forms.Label
        Me.H = New System.Windows.Forms.Label
        Me._FrmStartUp_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.TB = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._FrmStartUp_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._FrmStartUp_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._FrmStartUp_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.UltraTabPageControl1.SuspendLayout()
        Me.UltraTabPageControl2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.UltraTabPageControl3.SuspendLayout()
        Me.GrpSQL.SuspendLayout()
        Me.GrpAccess.SuspendLayout()
        Me.UltraTabPageControl4.SuspendLayout()
        Me.UltraTabPageControl5.SuspendLayout()
        Me.UltraTabPageControl6.SuspendLayout()
        Me.UltraTabPageControl8.SuspendLayout()
        Me.UltraTabPageControl7.SuspendLayout()
        CType(Me.tabStartupWiz, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabStartupWiz.SuspendLayout()
        Me.FrmStartUp_Fill_Panel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.TB, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Controls.Add(Me.Label9)
        Me.UltraTabPageControl1.Controls.Add(Me.Label8)
        Me.UltraTabPageControl1.Controls.Add(Me.Label7)
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(0, 0)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(442, 318)
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label9.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label9.Location = New System.Drawing.Point(16, 107)
        Me.Label9.Name = "Label9"
        Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label9.Size = New System.Drawing.Size(408, 61)
        Me.Label9.TabIndex = 50
        Me.Label9.Tag = ""
        Me.Label9.Text = "This interview walks you through the set up process of BillQuick CE. You can sele" & _
            "ct a BillQuick database, assign CE users and more."
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label8.Location = New System.Drawing.Point(16, 64)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(400, 24)
        Me.Label8.TabIndex = 49
        Me.Label8.Tag = ""
        Me.Label8.Text = "Thank you for choosing BillQuick CE 2008."
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.Font = New System.Drawing.Font("Arial", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(0, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(456, 32)
        Me.Label7.TabIndex = 47
        Me.Label7.Tag = "1000"
        Me.Label7.Text = "Welcome !"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'UltraTabPageControl2
        '
        Me.UltraTabPageControl2.Controls.Add(Me.GroupBox1)
        Me.UltraTabPageControl2.Controls.Add(Me.ChkDetectDatabase)
        Me.UltraTabPageControl2.Controls.Add(Me.Label2)
        Me.UltraTabPageControl2.Controls.Add(Me.Label1)
        Me.UltraTabPageControl2.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        Me.UltraTabPageControl2.Size = New System.Drawing.Size(442, 318)
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.chkSQLServer)
        Me.GroupBox1.Controls.Add(Me.optOpenAccess)
        Me.GroupBox1.Location = New System.Drawing.Point(19, 157)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(405, 118)
        Me.GroupBox1.TabIndex = 53
        Me.GroupBox1.TabStop = False
        '
        'chkSQLServer
        '
        Me.chkSQLServer.BackColor = System.Drawing.Color.Transparent
        Me.chkSQLServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSQLServer.Location = New System.Drawing.Point(44, 63)
        Me.chkSQLServer.Name = "chkSQLServer"
        Me.chkSQLServer.Size = New System.Drawing.Size(323, 20)
        Me.chkSQLServer.TabIndex = 8
        Me.chkSQLServer.Text = "Open an existing SQL Data File."
        Me.chkSQLServer.UseVisualStyleBackColor = True
        '
        'optOpenAccess
        '
        Me.optOpenAccess.BackColor = System.Drawing.Color.Transparent
        Me.optOpenAccess.Checked = True
        Me.optOpenAccess.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optOpenAccess.Location = New System.Drawing.Point(44, 33)
        Me.optOpenAccess.Name = "optOpenAccess"
        Me.optOpenAccess.Size = New System.Drawing.Size(323, 20)
        Me.optOpenAccess.TabIndex = 7
        Me.optOpenAccess.TabStop = True
        Me.optOpenAccess.Text = "Open an existing Access Data File."
        Me.optOpenAccess.UseVisualStyleBackColor = True
        '
        'ChkDetectDatabase
        '
        Me.ChkDetectDatabase.BackColor = System.Drawing.Color.Transparent
        Me.ChkDetectDatabase.Checked = True
        Me.ChkDetectDatabase.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkDetectDatabase.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.ChkDetectDatabase.Location = New System.Drawing.Point(63, 131)
        Me.ChkDetectDatabase.Name = "ChkDetectDatabase"
        Me.ChkDetectDatabase.Size = New System.Drawing.Size(352, 30)
        Me.ChkDetectDatabase.TabIndex = 52
        Me.ChkDetectDatabase.Text = "Automatically detect BillQuick database."
        Me.ChkDetectDatabase.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label2.Location = New System.Drawing.Point(16, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(408, 72)
        Me.Label2.TabIndex = 51
        Me.Label2.Tag = ""
        Me.Label2.Text = resources.GetString("Label2.Text")
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(424, 32)
        Me.Label1.TabIndex = 50
        Me.Label1.Tag = "1000"
        Me.Label1.Text = "Database Type"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'UltraTabPageControl3
        '
        Me.UltraTabPageControl3.Controls.Add(Me.Label12)
        Me.UltraTabPageControl3.Controls.Add(Me.Label11)
        Me.UltraTabPageControl3.Controls.Add(Me.GrpSQL)
        Me.UltraTabPageControl3.Controls.Add(Me.GrpAccess)
        Me.UltraTabPageControl3.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl3.Name = "UltraTabPageControl3"
        Me.UltraTabPageControl3.Size = New System.Drawing.Size(442, 318)
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label12.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label12.Location = New System.Drawing.Point(16, 48)
        Me.Label12.Name = "Label12"
        Me.Label12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label12.Size = New System.Drawing.Size(384, 32)
        Me.Label12.TabIndex = 53
        Me.Label12.Tag = ""
        Me.Label12.Text = "Select the existing database you want to use for BillQuick CE."
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label11.Font = New System.Drawing.Font("Arial", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label11.Location = New System.Drawing.Point(0, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label11.Size = New System.Drawing.Size(440, 32)
        Me.Label11.TabIndex = 51
        Me.Label11.Tag = "1000"
        Me.Label11.Text = "Database Name"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GrpSQL
        '
        Me.GrpSQL.BackColor = System.Drawing.Color.Transparent
        Me.GrpSQL.Controls.Add(Me.chkUseWinAuth)
        Me.GrpSQL.Controls.Add(Me.Label5)
        Me.GrpSQL.Controls.Add(Me.cmbDatabase)
        Me.GrpSQL.Controls.Add(Me.txtServerName)
        Me.GrpSQL.Controls.Add(Me.Label4)
        Me.GrpSQL.Controls.Add(Me.txtPassword)
        Me.GrpSQL.Controls.Add(Me.txtUserID)
        Me.GrpSQL.Controls.Add(Me.Label6)
        Me.GrpSQL.Controls.Add(Me.Label10)
        Me.GrpSQL.Location = New System.Drawing.Point(16, 104)
        Me.GrpSQL.Name = "GrpSQL"
        Me.GrpSQL.Size = New System.Drawing.Size(408, 160)
        Me.GrpSQL.TabIndex = 17
        Me.GrpSQL.TabStop = False
        Me.GrpSQL.Text = "BillQuick SQL Server Database"
        '
        'chkUseWinAuth
        '
        Me.chkUseWinAuth.Location = New System.Drawing.Point(153, 128)
        Me.chkUseWinAuth.Name = "chkUseWinAuth"
        Me.chkUseWinAuth.Size = New System.Drawing.Size(191, 26)
        Me.chkUseWinAuth.TabIndex = 21
        Me.chkUseWinAuth.Text = "Use Windows Authentication"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(3, 72)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(104, 16)
        Me.Label5.TabIndex = 18
        Me.Label5.Text = "Password:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbDatabase
        '
        Me.cmbDatabase.Location = New System.Drawing.Point(110, 96)
        Me.cmbDatabase.Name = "cmbDatabase"
        Me.cmbDatabase.Size = New System.Drawing.Size(240, 21)
        Me.cmbDatabase.TabIndex = 3
        '
        'txtServerName
        '
        Me.txtServerName.Location = New System.Drawing.Point(110, 24)
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.Size = New System.Drawing.Size(242, 21)
        Me.txtServerName.TabIndex = 0
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(3, 95)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(104, 17)
        Me.Label4.TabIndex = 20
        Me.Label4.Text = "Database Name:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(110, 72)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(240, 20)
        Me.txtPassword.TabIndex = 2
        '
        'txtUserID
        '
        Me.txtUserID.Location = New System.Drawing.Point(110, 48)
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.Size = New System.Drawing.Size(240, 20)
        Me.txtUserID.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(3, 24)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(104, 16)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "Server Name:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(3, 48)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(104, 16)
        Me.Label10.TabIndex = 15
        Me.Label10.Text = "User ID:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GrpAccess
        '
        Me.GrpAccess.BackColor = System.Drawing.Color.Transparent
        Me.GrpAccess.Controls.Add(Me.cmdbrowse)
        Me.GrpAccess.Controls.Add(Me.txtDataPath)
        Me.GrpAccess.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GrpAccess.Location = New System.Drawing.Point(16, 104)
        Me.GrpAccess.Name = "GrpAccess"
        Me.GrpAccess.Size = New System.Drawing.Size(408, 160)
        Me.GrpAccess.TabIndex = 52
        Me.GrpAccess.TabStop = False
        Me.GrpAccess.Text = "BillQuick Access Database"
        '
        'cmdbrowse
        '
        Me.cmdbrowse.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdbrowse.Image = CType(resources.GetObject("cmdbrowse.Image"), System.Drawing.Image)
        Me.cmdbrowse.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdbrowse.Location = New System.Drawing.Point(328, 96)
        Me.cmdbrowse.Name = "cmdbrowse"
        Me.cmdbrowse.Size = New System.Drawing.Size(64, 48)
        Me.cmdbrowse.TabIndex = 3
        Me.cmdbrowse.Text = "&Browse"
        Me.cmdbrowse.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'txtDataPath
        '
        Me.txtDataPath.BackColor = System.Drawing.SystemColors.Menu
        Me.txtDataPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDataPath.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDataPath.Location = New System.Drawing.Point(6, 72)
        Me.txtDataPath.Name = "txtDataPath"
        Me.txtDataPath.ReadOnly = True
        Me.txtDataPath.Size = New System.Drawing.Size(386, 20)
        Me.txtDataPath.TabIndex = 2
        '
        'UltraTabPageControl4
        '
        Me.UltraTabPageControl4.Controls.Add(Me.Label24)
        Me.UltraTabPageControl4.Controls.Add(Me.txtCoName)
        Me.UltraTabPageControl4.Controls.Add(Me._LblHeading_0)
        Me.UltraTabPageControl4.Controls.Add(Me._LblPrompt_0)
        Me.UltraTabPageControl4.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl4.Name = "UltraTabPageControl4"
        Me.UltraTabPageControl4.Size = New System.Drawing.Size(442, 318)
        '
        'Label24
        '
        Me.Label24.BackColor = System.Drawing.Color.Transparent
        Me.Label24.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label24.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label24.Location = New System.Drawing.Point(16, 47)
        Me.Label24.Name = "Label24"
        Me.Label24.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label24.Size = New System.Drawing.Size(408, 72)
        Me.Label24.TabIndex = 99
        Me.Label24.Tag = ""
        Me.Label24.Text = resources.GetString("Label24.Text")
        '
        'txtCoName
        '
        Me.txtCoName.AcceptsReturn = True
        Me.txtCoName.BackColor = System.Drawing.SystemColors.Window
        Me.txtCoName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCoName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCoName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCoName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCoName.Location = New System.Drawing.Point(16, 176)
        Me.txtCoName.MaxLength = 95
        Me.txtCoName.Name = "txtCoName"
        Me.txtCoName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCoName.Size = New System.Drawing.Size(408, 20)
        Me.txtCoName.TabIndex = 95
        '
        '_LblHeading_0
        '
        Me._LblHeading_0.BackColor = System.Drawing.Color.Transparent
        Me._LblHeading_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._LblHeading_0.Font = New System.Drawing.Font("Arial", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._LblHeading_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._LblHeading_0.Location = New System.Drawing.Point(0, 0)
        Me._LblHeading_0.Name = "_LblHeading_0"
        Me._LblHeading_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._LblHeading_0.Size = New System.Drawing.Size(432, 32)
        Me._LblHeading_0.TabIndex = 98
        Me._LblHeading_0.Tag = "1000"
        Me._LblHeading_0.Text = "Company Name"
        Me._LblHeading_0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_LblPrompt_0
        '
        Me._LblPrompt_0.BackColor = System.Drawing.Color.Transparent
        Me._LblPrompt_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._LblPrompt_0.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._LblPrompt_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._LblPrompt_0.Location = New System.Drawing.Point(16, 152)
        Me._LblPrompt_0.Name = "_LblPrompt_0"
        Me._LblPrompt_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._LblPrompt_0.Size = New System.Drawing.Size(368, 17)
        Me._LblPrompt_0.TabIndex = 97
        Me._LblPrompt_0.Text = "Enter your Company Name:"
        '
        'UltraTabPageControl5
        '
        Me.UltraTabPageControl5.Controls.Add(Me.TxtRegistKey)
        Me.UltraTabPageControl5.Controls.Add(Me.Label35)
        Me.UltraTabPageControl5.Controls.Add(Me.txtLicKey)
        Me.UltraTabPageControl5.Controls.Add(Me.Label34)
        Me.UltraTabPageControl5.Controls.Add(Me.Label31)
        Me.UltraTabPageControl5.Controls.Add(Me.Label32)
        Me.UltraTabPageControl5.Controls.Add(Me.Label33)
        Me.UltraTabPageControl5.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl5.Name = "UltraTabPageControl5"
        Me.UltraTabPageControl5.Size = New System.Drawing.Size(442, 318)
        '
        'TxtRegistKey
        '
        Me.TxtRegistKey.AcceptsReturn = True
        Me.TxtRegistKey.BackColor = System.Drawing.SystemColors.Window
        Me.TxtRegistKey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtRegistKey.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtRegistKey.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtRegistKey.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtRegistKey.Location = New System.Drawing.Point(40, 231)
        Me.TxtRegistKey.MaxLength = 95
        Me.TxtRegistKey.Name = "TxtRegistKey"
        Me.TxtRegistKey.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtRegistKey.Size = New System.Drawing.Size(360, 20)
        Me.TxtRegistKey.TabIndex = 119
        '
        'Label35
        '
        Me.Label35.BackColor = System.Drawing.Color.Transparent
        Me.Label35.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label35.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label35.Location = New System.Drawing.Point(40, 211)
        Me.Label35.Name = "Label35"
        Me.Label35.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label35.Size = New System.Drawing.Size(265, 17)
        Me.Label35.TabIndex = 120
        Me.Label35.Text = "Enter Registration Key:"
        '
        'txtLicKey
        '
        Me.txtLicKey.AcceptsReturn = True
        Me.txtLicKey.BackColor = System.Drawing.SystemColors.Window
        Me.txtLicKey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLicKey.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLicKey.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLicKey.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLicKey.Location = New System.Drawing.Point(40, 175)
        Me.txtLicKey.MaxLength = 95
        Me.txtLicKey.Name = "txtLicKey"
        Me.txtLicKey.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLicKey.Size = New System.Drawing.Size(360, 20)
        Me.txtLicKey.TabIndex = 117
        '
        'Label34
        '
        Me.Label34.BackColor = System.Drawing.Color.Transparent
        Me.Label34.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label34.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label34.Location = New System.Drawing.Point(40, 155)
        Me.Label34.Name = "Label34"
        Me.Label34.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label34.Size = New System.Drawing.Size(265, 17)
        Me.Label34.TabIndex = 118
        Me.Label34.Text = "Enter License Key:"
        '
        'Label31
        '
        Me.Label31.BackColor = System.Drawing.Color.Transparent
        Me.Label31.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label31.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label31.Location = New System.Drawing.Point(16, 104)
        Me.Label31.Name = "Label31"
        Me.Label31.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label31.Size = New System.Drawing.Size(400, 41)
        Me.Label31.TabIndex = 115
        Me.Label31.Tag = ""
        Me.Label31.Text = "If you are evaluating BillQuick CE, please leave the fields blank and continue to" & _
            " the next step.  "
        '
        'Label32
        '
        Me.Label32.BackColor = System.Drawing.Color.Transparent
        Me.Label32.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label32.Font = New System.Drawing.Font("Arial", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label32.Location = New System.Drawing.Point(0, 0)
        Me.Label32.Name = "Label32"
        Me.Label32.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label32.Size = New System.Drawing.Size(432, 32)
        Me.Label32.TabIndex = 114
        Me.Label32.Tag = "1000"
        Me.Label32.Text = "License and Registration"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label33
        '
        Me.Label33.BackColor = System.Drawing.Color.Transparent
        Me.Label33.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label33.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label33.Location = New System.Drawing.Point(16, 40)
        Me.Label33.Name = "Label33"
        Me.Label33.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label33.Size = New System.Drawing.Size(400, 56)
        Me.Label33.TabIndex = 113
        Me.Label33.Tag = ""
        Me.Label33.Text = "If you have purchased  BillQuick CE, please enter the license key and registratio" & _
            "n key below. Be sure to enter them exactly as they appear on the email you recei" & _
            "ved."
        '
        'UltraTabPageControl6
        '
        Me.UltraTabPageControl6.Controls.Add(Me.cmbCEUsers)
        Me.UltraTabPageControl6.Controls.Add(Me.Label16)
        Me.UltraTabPageControl6.Controls.Add(Me.txtPassID)
        Me.UltraTabPageControl6.Controls.Add(Me.Label3)
        Me.UltraTabPageControl6.Controls.Add(Me.Label18)
        Me.UltraTabPageControl6.Controls.Add(Me.Label19)
        Me.UltraTabPageControl6.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl6.Name = "UltraTabPageControl6"
        Me.UltraTabPageControl6.Size = New System.Drawing.Size(442, 318)
        '
        'cmbCEUsers
        '
        Me.cmbCEUsers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCEUsers.Location = New System.Drawing.Point(120, 120)
        Me.cmbCEUsers.Name = "cmbCEUsers"
        Me.cmbCEUsers.Size = New System.Drawing.Size(232, 21)
        Me.cmbCEUsers.Sorted = True
        Me.cmbCEUsers.TabIndex = 119
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label16.Font = New System.Drawing.Font("Arial", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label16.Location = New System.Drawing.Point(0, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label16.Size = New System.Drawing.Size(416, 32)
        Me.Label16.TabIndex = 118
        Me.Label16.Tag = "1000"
        Me.Label16.Text = "Login"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtPassID
        '
        Me.txtPassID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPassID.Location = New System.Drawing.Point(120, 152)
        Me.txtPassID.Name = "txtPassID"
        Me.txtPassID.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassID.Size = New System.Drawing.Size(232, 20)
        Me.txtPassID.TabIndex = 61
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(46, 156)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 13)
        Me.Label3.TabIndex = 60
        Me.Label3.Text = "Password:"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.BackColor = System.Drawing.Color.Transparent
        Me.Label18.Location = New System.Drawing.Point(56, 124)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(46, 13)
        Me.Label18.TabIndex = 58
        Me.Label18.Text = "User ID:"
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.Color.Transparent
        Me.Label19.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(8, 56)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(416, 56)
        Me.Label19.TabIndex = 57
        Me.Label19.Text = "BillQuick CE users can login to sync data between the Device and PC. Please enter" & _
            " the User ID and Password ."
        '
        'UltraTabPageControl8
        '
        Me.UltraTabPageControl8.Controls.Add(Me.Label20)
        Me.UltraTabPageControl8.Controls.Add(Me.txtPasswordAdmin)
        Me.UltraTabPageControl8.Controls.Add(Me.Label14)
        Me.UltraTabPageControl8.Controls.Add(Me.txtAdmin)
        Me.UltraTabPageControl8.Controls.Add(Me.Label15)
        Me.UltraTabPageControl8.Controls.Add(Me.Label13)
        Me.UltraTabPageControl8.Controls.Add(Me.btnLoginUM)
        Me.UltraTabPageControl8.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl8.Name = "UltraTabPageControl8"
        Me.UltraTabPageControl8.Size = New System.Drawing.Size(442, 318)
        '
        'Label20
        '
        Me.Label20.BackColor = System.Drawing.Color.Transparent
        Me.Label20.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label20.Font = New System.Drawing.Font("Arial", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label20.Location = New System.Drawing.Point(0, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label20.Size = New System.Drawing.Size(424, 32)
        Me.Label20.TabIndex = 76
        Me.Label20.Tag = "3000"
        Me.Label20.Text = "User Management"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtPasswordAdmin
        '
        Me.txtPasswordAdmin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPasswordAdmin.Location = New System.Drawing.Point(120, 147)
        Me.txtPasswordAdmin.Name = "txtPasswordAdmin"
        Me.txtPasswordAdmin.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPasswordAdmin.Size = New System.Drawing.Size(232, 20)
        Me.txtPasswordAdmin.TabIndex = 56
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Location = New System.Drawing.Point(62, 149)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(56, 13)
        Me.Label14.TabIndex = 55
        Me.Label14.Text = "Password:"
        '
        'txtAdmin
        '
        Me.txtAdmin.BackColor = System.Drawing.Color.AliceBlue
        Me.txtAdmin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAdmin.Location = New System.Drawing.Point(120, 120)
        Me.txtAdmin.Name = "txtAdmin"
        Me.txtAdmin.ReadOnly = True
        Me.txtAdmin.Size = New System.Drawing.Size(232, 20)
        Me.txtAdmin.TabIndex = 54
        Me.txtAdmin.Text = "Supervisor"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Location = New System.Drawing.Point(44, 124)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(74, 13)
        Me.Label15.TabIndex = 53
        Me.Label15.Text = "Supervisor ID:"
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(8, 56)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(416, 56)
        Me.Label13.TabIndex = 52
        Me.Label13.Text = "Supervisor ID and Password allows you to assign the BillQuick CE Users. Please ent" & _
            "er the supervisor password."
        '
        'btnLoginUM
        '
        Me.btnLoginUM.BackColor = System.Drawing.SystemColors.Control
        Me.btnLoginUM.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLoginUM.Image = CType(resources.GetObject("btnLoginUM.Image"), System.Drawing.Image)
        Me.btnLoginUM.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnLoginUM.Location = New System.Drawing.Point(300, 179)
        Me.btnLoginUM.Name = "btnLoginUM"
        Me.btnLoginUM.Size = New System.Drawing.Size(55, 44)
        Me.btnLoginUM.TabIndex = 3
        Me.btnLoginUM.Text = "Login"
        Me.btnLoginUM.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnLoginUM.UseVisualStyleBackColor = False
        '
        'UltraTabPageControl7
        '
        Me.UltraTabPageControl7.Controls.Add(Me.Label59)
        Me.UltraTabPageControl7.Controls.Add(Me.Label58)
        Me.UltraTabPageControl7.Controls.Add(Me.Label57)
        Me.UltraTabPageControl7.Controls.Add(Me.Label56)
        Me.UltraTabPageControl7.Controls.Add(Me.Label55)
        Me.UltraTabPageControl7.Controls.Add(Me.Label54)
        Me.UltraTabPageControl7.Controls.Add(Me.Label52)
        Me.UltraTabPageControl7.Controls.Add(Me.Label51)
        Me.UltraTabPageControl7.Controls.Add(Me.Label50)
        Me.UltraTabPageControl7.Controls.Add(Me.Label49)
        Me.UltraTabPageControl7.Controls.Add(Me._LblHeading_8)
        Me.UltraTabPageControl7.Controls.Add(Me._lblStep_8)
        Me.UltraTabPageControl7.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl7.Name = "UltraTabPageControl7"
        Me.UltraTabPageControl7.Size = New System.Drawing.Size(442, 318)
        '
        'Label59
        '
        Me.Label59.BackColor = System.Drawing.Color.Transparent
        Me.Label59.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label59.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label59.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label59.Location = New System.Drawing.Point(200, 256)
        Me.Label59.Name = "Label59"
        Me.Label59.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label59.Size = New System.Drawing.Size(129, 24)
        Me.Label59.TabIndex = 86
        Me.Label59.Tag = "3001"
        Me.Label59.Text = "www.vendor-site.example"
        '
        'Label58
        '
        Me.Label58.BackColor = System.Drawing.Color.Transparent
        Me.Label58.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label58.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label58.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label58.Location = New System.Drawing.Point(200, 232)
        Me.Label58.Name = "Label58"
        Me.Label58.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label58.Size = New System.Drawing.Size(129, 24)
        Me.Label58.TabIndex = 85
        Me.Label58.Tag = "3001"
        Me.Label58.Text = "sales@vendor-site.example"
        '
        'Label57
        '
        Me.Label57.BackColor = System.Drawing.Color.Transparent
        Me.Label57.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label57.Location = New System.Drawing.Point(200, 208)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(152, 24)
        Me.Label57.TabIndex = 84
        Me.Label57.Text = "(555) 010-0001"
        '
        'Label56
        '
        Me.Label56.BackColor = System.Drawing.Color.Transparent
        Me.Label56.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label56.Location = New System.Drawing.Point(200, 184)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(152, 24)
        Me.Label56.TabIndex = 83
        Me.Label56.Text = "(555) 010-0002"
        '
        'Label55
        '
        Me.Label55.BackColor = System.Drawing.Color.Transparent
        Me.Label55.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label55.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label55.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label55.Location = New System.Drawing.Point(200, 160)
        Me.Label55.Name = "Label55"
        Me.Label55.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label55.Size = New System.Drawing.Size(129, 24)
        Me.Label55.TabIndex = 82
        Me.Label55.Tag = "3001"
        Me.Label55.Text = "support@vendor-site.example"
        '
        'Label54
        '
        Me.Label54.BackColor = System.Drawing.Color.Transparent
        Me.Label54.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label54.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label54.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label54.Location = New System.Drawing.Point(200, 136)
        Me.Label54.Name = "Label54"
        Me.Label54.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label54.Size = New System.Drawing.Size(129, 24)
        Me.Label54.TabIndex = 81
        Me.Label54.Tag = "3001"
        Me.Label54.Text = "(555) 010-0003"
        '
        'Label52
        '
        Me.Label52.BackColor = System.Drawing.Color.Transparent
        Me.Label52.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label52.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label52.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label52.Location = New System.Drawing.Point(64, 256)
        Me.Label52.Name = "Label52"
        Me.Label52.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label52.Size = New System.Drawing.Size(129, 24)
        Me.Label52.TabIndex = 79
        Me.Label52.Tag = "3001"
        Me.Label52.Text = "BillQuick Web Site:"
        '
        'Label51
        '
        Me.Label51.BackColor = System.Drawing.Color.Transparent
        Me.Label51.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label51.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label51.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label51.Location = New System.Drawing.Point(64, 184)
        Me.Label51.Name = "Label51"
        Me.Label51.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label51.Size = New System.Drawing.Size(129, 24)
        Me.Label51.TabIndex = 78
        Me.Label51.Tag = "3001"
        Me.Label51.Text = "Sales:   "
        '
        'Label50
        '
        Me.Label50.BackColor = System.Drawing.Color.Transparent
        Me.Label50.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label50.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label50.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label50.Location = New System.Drawing.Point(64, 136)
        Me.Label50.Name = "Label50"
        Me.Label50.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label50.Size = New System.Drawing.Size(129, 24)
        Me.Label50.TabIndex = 77
        Me.Label50.Tag = "3001"
        Me.Label50.Text = "Technical Support: "
        '
        'Label49
        '
        Me.Label49.BackColor = System.Drawing.Color.Transparent
        Me.Label49.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label49.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label49.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label49.Location = New System.Drawing.Point(4, 88)
        Me.Label49.Name = "Label49"
        Me.Label49.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label49.Size = New System.Drawing.Size(428, 40)
        Me.Label49.TabIndex = 76
        Me.Label49.Tag = "3001"
        Me.Label49.Text = "Please note down the following important contact information:"
        '
        '_LblHeading_8
        '
        Me._LblHeading_8.BackColor = System.Drawing.Color.Transparent
        Me._LblHeading_8.Cursor = System.Windows.Forms.Cursors.Default
        Me._LblHeading_8.Font = New System.Drawing.Font("Arial", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._LblHeading_8.ForeColor = System.Drawing.SystemColors.ControlText
        Me._LblHeading_8.Location = New System.Drawing.Point(0, 0)
        Me._LblHeading_8.Name = "_LblHeading_8"
        Me._LblHeading_8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._LblHeading_8.Size = New System.Drawing.Size(432, 32)
        Me._LblHeading_8.TabIndex = 75
        Me._LblHeading_8.Tag = "3000"
        Me._LblHeading_8.Text = "Finish!"
        Me._LblHeading_8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        '_lblStep_8
        '
        Me._lblStep_8.BackColor = System.Drawing.Color.Transparent
        Me._lblStep_8.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblStep_8.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblStep_8.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lblStep_8.Location = New System.Drawing.Point(4, 40)
        Me._lblStep_8.Name = "_lblStep_8"
        Me._lblStep_8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblStep_8.Size = New System.Drawing.Size(428, 48)
        Me._lblStep_8.TabIndex = 74
        Me._lblStep_8.Tag = "3001"
        Me._lblStep_8.Text = "Thank you for taking time to complete the BillQuick CE interview. To update your " & _
            "information, please click the Finish button."
        '
        'TextBox2
        '
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox2.Location = New System.Drawing.Point(245, 25)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBox2.Size = New System.Drawing.Size(94, 20)
        Me.TextBox2.TabIndex = 2
        '
        'cmdLogin
        '
        Me.cmdLogin.BackColor = System.Drawing.Color.GhostWhite
        Me.cmdLogin.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdLogin.Image = CType(resources.GetObject("cmdLogin.Image"), System.Drawing.Image)
        Me.cmdLogin.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdLogin.Location = New System.Drawing.Point(348, 16)
        Me.cmdLogin.Name = "cmdLogin"
        Me.cmdLogin.Size = New System.Drawing.Size(55, 44)
        Me.cmdLogin.TabIndex = 3
        Me.cmdLogin.Text = "&Login"
        Me.cmdLogin.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdLogin.UseVisualStyleBackColor = False
        '
        'cmdMoveToE
        '
        Me.cmdMoveToE.BackColor = System.Drawing.Color.GhostWhite
        Me.cmdMoveToE.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdMoveToE.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmdMoveToE.Location = New System.Drawing.Point(170, 221)
        Me.cmdMoveToE.Name = "cmdMoveToE"
        Me.cmdMoveToE.Size = New System.Drawing.Size(74, 30)
        Me.cmdMoveToE.TabIndex = 9
        Me.cmdMoveToE.Text = "< &Remove "
        Me.cmdMoveToE.UseVisualStyleBackColor = False
        '
        'cmdUpdateUsers
        '
        Me.cmdUpdateUsers.BackColor = System.Drawing.Color.GhostWhite
        Me.cmdUpdateUsers.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdUpdateUsers.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmdUpdateUsers.Image = CType(resources.GetObject("cmdUpdateUsers.Image"), System.Drawing.Image)
        Me.cmdUpdateUsers.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdUpdateUsers.Location = New System.Drawing.Point(170, 176)
        Me.cmdUpdateUsers.Name = "cmdUpdateUsers"
        Me.cmdUpdateUsers.Size = New System.Drawing.Size(74, 30)
        Me.cmdUpdateUsers.TabIndex = 8
        Me.cmdUpdateUsers.Text = "&Save"
        Me.cmdUpdateUsers.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdUpdateUsers.UseVisualStyleBackColor = False
        '
        'CmdMovetoWU
        '
        Me.CmdMovetoWU.BackColor = System.Drawing.Color.SlateGray
        Me.CmdMovetoWU.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdMovetoWU.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdMovetoWU.Location = New System.Drawing.Point(170, 137)
        Me.CmdMovetoWU.Name = "CmdMovetoWU"
        Me.CmdMovetoWU.Size = New System.Drawing.Size(74, 30)
        Me.CmdMovetoWU.TabIndex = 7
        Me.CmdMovetoWU.Text = "&Add >"
        Me.CmdMovetoWU.UseVisualStyleBackColor = False
        '
        'GroupBox11
        '
        Me.GroupBox11.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox11.Location = New System.Drawing.Point(248, 82)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New System.Drawing.Size(162, 218)
        Me.GroupBox11.TabIndex = 6
        Me.GroupBox11.TabStop = False
        Me.GroupBox11.Text = "BillQuick CE Users"
        '
        'tabStartupWiz
        '
        Me.tabStartupWiz.BackColorInternal = System.Drawing.Color.Transparent
        Me.tabStartupWiz.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.tabStartupWiz.Controls.Add(Me.UltraTabPageControl1)
        Me.tabStartupWiz.Controls.Add(Me.UltraTabPageControl2)
        Me.tabStartupWiz.Controls.Add(Me.UltraTabPageControl3)
        Me.tabStartupWiz.Controls.Add(Me.UltraTabPageControl4)
        Me.tabStartupWiz.Controls.Add(Me.UltraTabPageControl5)
        Me.tabStartupWiz.Controls.Add(Me.UltraTabPageControl6)
        Me.tabStartupWiz.Controls.Add(Me.UltraTabPageControl7)
        Me.tabStartupWiz.Controls.Add(Me.UltraTabPageControl8)
        Me.tabStartupWiz.Location = New System.Drawing.Point(192, 2)
        Me.tabStartupWiz.Name = "tabStartupWiz"
        Me.tabStartupWiz.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.tabStartupWiz.ShowTabListButton = Infragistics.Win.DefaultableBoolean.[False]
        Me.tabStartupWiz.Size = New System.Drawing.Size(442, 318)
        Me.tabStartupWiz.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.Wizard
        Me.tabStartupWiz.TabIndex = 53
        Me.tabStartupWiz.TabOrientation = Infragistics.Win.UltraWinTabs.TabOrientation.TopLeft
        UltraTab1.Key = "TabPage00"
        UltraTab1.TabPage = Me.UltraTabPageControl1
        UltraTab1.Text = "TabPage00"
        UltraTab2.Key = "TabPage01"
        UltraTab2.TabPage = Me.UltraTabPageControl2
        UltraTab2.Text = "TabPage01"
        UltraTab3.Key = "TabPage02"
        UltraTab3.TabPage = Me.UltraTabPageControl3
        UltraTab3.Text = "TabPage02"
        UltraTab4.Key = "TabPage03"
        UltraTab4.TabPage = Me.UltraTabPageControl4
        UltraTab4.Text = "TabPage03"
        UltraTab5.Key = "TabPage04"
        UltraTab5.TabPage = Me.UltraTabPageControl5
        UltraTab5.Text = "TabPage04"
        UltraTab6.Key = "TabPage05"
        UltraTab6.TabPage = Me.UltraTabPageControl6
        UltraTab6.Text = "TabPage05"
        UltraTab7.Key = "TabPage06"
        UltraTab7.TabPage = Me.UltraTabPageControl8
        UltraTab7.Text = "TabPage06"
        UltraTab8.Key = "TabPage07"
        UltraTab8.TabPage = Me.UltraTabPageControl7
        UltraTab8.Text = "TabPage07"
        Me.tabStartupWiz.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3, UltraTab4, UltraTab5, UltraTab6, UltraTab7, UltraTab8})
        Me.tabStartupWiz.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.Office2007
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(442, 318)
        '
        'FrmStartUp_Fill_Panel
        '
        Me.FrmStartUp_Fill_Panel.Controls.Add(Me.Panel1)
        Me.FrmStartUp_Fill_Panel.Controls.Add(Me.tabStartupWiz)
        Me.FrmStartUp_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.FrmStartUp_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmStartUp_Fill_Panel.Location = New System.Drawing.Point(0, 45)
        Me.FrmStartUp_Fill_Panel.Name = "FrmStartUp_Fill_Panel"
        Me.FrmStartUp_Fill_Panel.Size = New System.Drawing.Size(636, 321)
        Me.FrmStartUp_Fill_Panel.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.Panel1.Controls.Add(Me.A)
        Me.Panel1.Controls.Add(Me.lblWelcome)
        Me.Panel1.Controls.Add(Me.lblDatabaseType)
        Me.Panel1.Controls.Add(Me.lblDatabaseName)
        Me.Panel1.Controls.Add(Me.lblCoName)
        Me.Panel1.Controls.Add(Me.lblLR)
        Me.Panel1.Controls.Add(Me.lblLogin)
        Me.Panel1.Controls.Add(Me.lblUserManagement)
        Me.Panel1.Controls.Add(Me.lblFinish)
        Me.Panel1.Controls.Add(Me.B)
        Me.Panel1.Controls.Add(Me.C)
        Me.Panel1.Controls.Add(Me.D)
        Me.Panel1.Controls.Add(Me.E)
        Me.Panel1.Controls.Add(Me.F)
        Me.Panel1.Controls.Add(Me.G)
        Me.Panel1.Controls.Add(Me.H)
        Me.Panel1.Location = New System.Drawing.Point(0, 1)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(192, 319)
        Me.Panel1.TabIndex = 54
        '
        'A
        '
        Me.A.Image = CType(resources.GetObject("A.Image"), System.Drawing.Image)
        Me.A.Location = New System.Drawing.Point(16, 28)
        Me.A.Name = "A"
        Me.A.Size = New System.Drawing.Size(28, 14)
        Me.A.TabIndex = 1
        Me.A.Visible = False
        '
        'lblWelcome
        '
        Me.lblWelcome.AutoSize = True
        Me.lblWelcome.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWelcome.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblWelcome.Location = New System.Drawing.Point(48, 26)
        Me.lblWelcome.Name = "lblWelcome"
        Me.lblWelcome.Size = New System.Drawing.Size(52, 13)
        Me.lblWelcome.TabIndex = 0
        Me.lblWelcome.Text = "Welcome"
        '
        'lblDatabaseType
        '
        Me.lblDatabaseType.AutoSize = True
        Me.lblDatabaseType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatabaseType.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblDatabaseType.Location = New System.Drawing.Point(48, 54)
        Me.lblDatabaseType.Name = "lblDatabaseType"
        Me.lblDatabaseType.Size = New System.Drawing.Size(80, 13)
        Me.lblDatabaseType.TabIndex = 0
        Me.lblDatabaseType.Text = "Database Type"
        '
        'lblDatabaseName
        '
        Me.lblDatabaseName.AutoSize = True
        Me.lblDatabaseName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatabaseName.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblDatabaseName.Location = New System.Drawing.Point(48, 80)
        Me.lblDatabaseName.Name = "lblDatabaseName"
        Me.lblDatabaseName.Size = New System.Drawing.Size(84, 13)
        Me.lblDatabaseName.TabIndex = 0
        Me.lblDatabaseName.Text = "Database Name"
        '
        'lblCoName
        '
        Me.lblCoName.AutoSize = True
        Me.lblCoName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoName.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblCoName.Location = New System.Drawing.Point(48, 106)
        Me.lblCoName.Name = "lblCoName"
        Me.lblCoName.Size = New System.Drawing.Size(82, 13)
        Me.lblCoName.TabIndex = 0
        Me.lblCoName.Text = "Company Name"
        '
        'lblLR
        '
        Me.lblLR.AutoSize = True
        Me.lblLR.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLR.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblLR.Location = New System.Drawing.Point(48, 132)
        Me.lblLR.Name = "lblLR"
        Me.lblLR.Size = New System.Drawing.Size(132, 13)
        Me.lblLR.TabIndex = 0
        Me.lblLR.Text = "Licensing and Registration"
        '
        'lblLogin
        '
        Me.lblLogin.AutoSize = True
        Me.lblLogin.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLogin.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblLogin.Location = New System.Drawing.Point(48, 158)
        Me.lblLogin.Name = "lblLogin"
        Me.lblLogin.Size = New System.Drawing.Size(33, 13)
        Me.lblLogin.TabIndex = 0
        Me.lblLogin.Text = "Login"
        '
        'lblUserManagement
        '
        Me.lblUserManagement.AutoSize = True
        Me.lblUserManagement.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserManagement.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblUserManagement.Location = New System.Drawing.Point(48, 184)
        Me.lblUserManagement.Name = "lblUserManagement"
        Me.lblUserManagement.Size = New System.Drawing.Size(94, 13)
        Me.lblUserManagement.TabIndex = 0
        Me.lblUserManagement.Text = "User Management"
        '
        'lblFinish
        '
        Me.lblFinish.AutoSize = True
        Me.lblFinish.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFinish.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblFinish.Location = New System.Drawing.Point(50, 212)
        Me.lblFinish.Name = "lblFinish"
        Me.lblFinish.Size = New System.Drawing.Size(34, 13)
        Me.lblFinish.TabIndex = 0
        Me.lblFinish.Text = "Finish"
        '
        'B
        '
        Me.B.Image = CType(resources.GetObject("B.Image"), System.Drawing.Image)
        Me.B.Location = New System.Drawing.Point(16, 54)
        Me.B.Name = "B"
        Me.B.Size = New System.Drawing.Size(28, 14)
        Me.B.TabIndex = 1
        Me.B.Visible = False
        '
        'C
        '
        Me.C.Image = CType(resources.GetObject("C.Image"), System.Drawing.Image)
        Me.C.Location = New System.Drawing.Point(16, 80)
        Me.C.Name = "C"
        Me.C.Size = New System.Drawing.Size(28, 14)
        Me.C.TabIndex = 1
        Me.C.Visible = False
        '
        'D
        '
        Me.D.Image = CType(resources.GetObject("D.Image"), System.Drawing.Image)
        Me.D.Location = New System.Drawing.Point(16, 106)
        Me.D.Name = "D"
        Me.D.Size = New System.Drawing.Size(28, 14)
        Me.D.TabIndex = 1
        Me.D.Visible = False
        '
        'E
        '
        Me.E.Image = CType(resources.GetObject("E.Image"), System.Drawing.Image)
        Me.E.Location = New System.Drawing.Point(16, 132)
        Me.E.Name = "E"
        Me.E.Size = New System.Drawing.Size(28, 14)
        Me.E.TabIndex = 1
        Me.E.Visible = False
        '
        'F
        '
        Me.F.Image = CType(resources.GetObject("F.Image"), System.Drawing.Image)
        Me.F.Location = New System.Drawing.Point(16, 158)
        Me.F.Name = "F"
        Me.F.Size = New System.Drawing.Size(28, 14)
        Me.F.TabIndex = 1
        Me.F.Visible = False
        '
        'G
        '
        Me.G.Image = CType(resources.GetObject("G.Image"), System.Drawing.Image)
        Me.G.Location = New System.Drawing.Point(16, 184)
        Me.G.Name = "G"
        Me.G.Size = New System.Drawing.Size(28, 14)
        Me.G.TabIndex = 1
        Me.G.Visible = False
        '
        'H
        '
        Me.H.Image = CType(resources.GetObject("H.Image"), System.Drawing.Image)
        Me.H.Location = New System.Drawing.Point(18, 214)
        Me.H.Name = "H"
        Me.H.Size = New System.Drawing.Size(28, 14)
        Me.H.TabIndex = 1
        Me.H.Visible = False
        '
        '_FrmStartUp_Toolbars_Dock_Area_Left
        '
        Me._FrmStartUp_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FrmStartUp_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._FrmStartUp_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._FrmStartUp_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FrmStartUp_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 45)
        Me._FrmStartUp_Toolbars_Dock_Area_Left.Name = "_FrmStartUp_Toolbars_Dock_Area_Left"
        Me._FrmStartUp_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 321)
        Me._FrmStartUp_Toolbars_Dock_Area_Left.ToolbarsManager = Me.TB
        '
        'TB
        '
        Me.TB.DesignerFlags = 0
        Me.TB.DockWithinContainer = Me
        Me.TB.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.TB.LockToolbars = True
        Me.TB.MdiMergeable = False
        Me.TB.Office2007UICompatibility = False
        Me.TB.ShowFullMenusDelay = 500
        Me.TB.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        UltraToolbar1.FloatingSize = New System.Drawing.Size(948, 32)
        ButtonTool6.InstanceProps.IsFirstInGroup = True
        UltraToolbar1.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool6, ButtonTool8, ButtonTool9, ButtonTool10, ButtonTool11})
        UltraToolbar1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.CaptionPlacement = Infragistics.Win.TextPlacement.Far
        UltraToolbar1.Settings.FillEntireRow = Infragistics.Win.DefaultableBoolean.[True]
        UltraToolbar1.Text = "TB"
        Me.TB.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        Me.TB.ToolbarSettings.ToolDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
        Appearance2.Image = CType(resources.GetObject("Appearance1.Image"), Object)
        Appearance2.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance2.ImageVAlign = Infragistics.Win.VAlign.Top
        Appearance2.TextHAlignAsString = "Center"
        Appearance2.TextVAlignAsString = "Bottom"
        ButtonTool12.SharedProps.AppearancesSmall.Appearance = Appearance2
        ButtonTool12.SharedProps.Caption = "&Help"
        ButtonTool12.SharedProps.Category = "Buttons"
        Appearance3.Image = CType(resources.GetObject("Appearance2.Image"), Object)
        Appearance3.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance3.ImageVAlign = Infragistics.Win.VAlign.Top
        Appearance3.TextHAlignAsString = "Center"
        Appearance3.TextVAlignAsString = "Bottom"
        ButtonTool13.SharedProps.AppearancesSmall.Appearance = Appearance3
        ButtonTool13.SharedProps.Caption = "Can&cel"
        Appearance4.Image = CType(resources.GetObject("Appearance3.Image"), Object)
        Appearance4.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance4.ImageVAlign = Infragistics.Win.VAlign.Top
        Appearance4.TextHAlignAsString = "Center"
        Appearance4.TextVAlignAsString = "Bottom"
        ButtonTool14.SharedProps.AppearancesSmall.Appearance = Appearance4
        ButtonTool14.SharedProps.Caption = "&Previous"
        ButtonTool14.SharedProps.Category = "Buttons"
        Appearance5.Image = CType(resources.GetObject("Appearance4.Image"), Object)
        Appearance5.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance5.ImageVAlign = Infragistics.Win.VAlign.Top
        Appearance5.TextHAlignAsString = "Center"
        Appearance5.TextVAlignAsString = "Bottom"
        ButtonTool15.SharedProps.AppearancesSmall.Appearance = Appearance5
        ButtonTool15.SharedProps.Caption = "&Next"
        ButtonTool15.SharedProps.Category = "Buttons"
        Appearance1.Image = CType(resources.GetObject("Appearance5.Image"), Object)
        Appearance1.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance1.ImageVAlign = Infragistics.Win.VAlign.Top
        Appearance1.TextHAlignAsString = "Center"
        Appearance1.TextVAlignAsString = "Bottom"
        ButtonTool7.SharedProps.AppearancesSmall.Appearance = Appearance1
        ButtonTool7.SharedProps.Caption = "&Finish"
        ButtonTool7.SharedProps.Category = "Buttons"
        ButtonTool7.SharedProps.Enabled = False
        Me.TB.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool12, ButtonTool13, ButtonTool14, ButtonTool15, ButtonTool7})
        '
        '_FrmStartUp_Toolbars_Dock_Area_Right
        '
        Me._FrmStartUp_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FrmStartUp_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._FrmStartUp_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._FrmStartUp_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FrmStartUp_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(636, 45)
        Me._FrmStartUp_Toolbars_Dock_Area_Right.Name = "_FrmStartUp_Toolbars_Dock_Area_Right"
        Me._FrmStartUp_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 321)
        Me._FrmStartUp_Toolbars_Dock_Area_Right.ToolbarsManager = Me.TB
        '
        '_FrmStartUp_Toolbars_Dock_Area_Top
        '
        Me._FrmStartUp_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FrmStartUp_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._FrmStartUp_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._FrmStartUp_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FrmStartUp_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._FrmStartUp_Toolbars_Dock_Area_Top.Name = "_FrmStartUp_Toolbars_Dock_Area_Top"
        Me._FrmStartUp_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(636, 45)
        Me._FrmStartUp_Toolbars_Dock_Area_Top.ToolbarsManager = Me.TB
        '
        '_FrmStartUp_Toolbars_Dock_Area_Bottom
        '
        Me._FrmStartUp_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FrmStartUp_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._FrmStartUp_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._FrmStartUp_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FrmStartUp_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 366)
        Me._FrmStartUp_Toolbars_Dock_Area_Bottom.Name = "_FrmStartUp_Toolbars_Dock_Area_Bottom"
        Me._FrmStartUp_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(636, 0)
        Me._FrmStartUp_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.TB
        '
        'FrmStartUp
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(636, 366)
        Me.ControlBox = False
        Me.Controls.Add(Me.FrmStartUp_Fill_Panel)
        Me.Controls.Add(Me._FrmStartUp_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._FrmStartUp_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._FrmStartUp_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._FrmStartUp_Toolbars_Dock_Area_Bottom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmStartUp"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BillQuick CE Startup Interview"
        Me.UltraTabPageControl1.ResumeLayout(False)
        Me.UltraTabPageControl2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.UltraTabPageControl3.ResumeLayout(False)
        Me.GrpSQL.ResumeLayout(False)
        Me.GrpSQL.PerformLayout()
        Me.GrpAccess.ResumeLayout(False)
        Me.GrpAccess.PerformLayout()
        Me.UltraTabPageControl4.ResumeLayout(False)
        Me.UltraTabPageControl4.PerformLayout()
        Me.UltraTabPageControl5.ResumeLayout(False)
        Me.UltraTabPageControl5.PerformLayout()
        Me.UltraTabPageControl6.ResumeLayout(False)
        Me.UltraTabPageControl6.PerformLayout()
        Me.UltraTabPageControl8.ResumeLayout(False)
        Me.UltraTabPageControl8.PerformLayout()
        Me.UltraTabPageControl7.ResumeLayout(False)
        CType(Me.tabStartupWiz, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabStartupWiz.ResumeLayout(False)
        Me.FrmStartUp_Fill_Panel.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.TB, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
