Partial Class frmTimeEntry
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents labelPlaceHolder As System.Windows.Forms.Label
    Friend WithEvents lblEmpID As System.Windows.Forms.Label
    Friend WithEvents lblProjID As System.Windows.Forms.Label
    Friend WithEvents lblActID As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents txtAhrs As System.Windows.Forms.TextBox
    Friend WithEvents txtBHrs As System.Windows.Forms.TextBox
    Friend WithEvents chkVendor As System.Windows.Forms.CheckBox
    Friend WithEvents chkBillable As System.Windows.Forms.CheckBox
    Friend WithEvents chkApproved As System.Windows.Forms.CheckBox
    Friend WithEvents lblAHrs As System.Windows.Forms.Label
    Friend WithEvents lblBHrs As System.Windows.Forms.Label
    Friend WithEvents chkExtra As System.Windows.Forms.CheckBox
    Friend WithEvents chkOT As System.Windows.Forms.CheckBox
    Friend WithEvents lblPName As System.Windows.Forms.Label
    Friend WithEvents lblProjName As System.Windows.Forms.Label
    Friend WithEvents lblDesc As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents lblNotes As System.Windows.Forms.Label
    Friend WithEvents lblTimer As System.Windows.Forms.Label
    Friend WithEvents cmdTimerStop As System.Windows.Forms.Button
    Friend WithEvents cmdTimerRun As System.Windows.Forms.Button
    Friend WithEvents cmdTimerPause As System.Windows.Forms.Button
    Friend WithEvents txtBR As System.Windows.Forms.TextBox
    Friend WithEvents lblCR As System.Windows.Forms.Label
    Friend WithEvents lblBR As System.Windows.Forms.Label
    Friend WithEvents txtCR As System.Windows.Forms.TextBox
    Friend WithEvents picEmp As System.Windows.Forms.PictureBox
    Friend WithEvents lstProject As System.Windows.Forms.ListBox
    Friend WithEvents lstEmp As System.Windows.Forms.ListBox
    Friend WithEvents picProject As System.Windows.Forms.PictureBox
    Friend WithEvents picActivity As System.Windows.Forms.PictureBox
    Friend WithEvents lstActivity As System.Windows.Forms.ListBox
    Public WithEvents txtActvity As System.Windows.Forms.TextBox
    Public WithEvents txtProject As System.Windows.Forms.TextBox
    Public WithEvents txtEmpID As System.Windows.Forms.TextBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuAction As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSave As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents mnuClone As System.Windows.Forms.MenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboStartTime As System.Windows.Forms.ComboBox
    Friend WithEvents cboEndTime As System.Windows.Forms.ComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
#Region "Designer"
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTimeEntry))
        Me.lblEmpID = New System.Windows.Forms.Label
        Me.lblProjID = New System.Windows.Forms.Label
        Me.lblDate = New System.Windows.Forms.Label
        Me.lblActID = New System.Windows.Forms.Label
        Me.lblAHrs = New System.Windows.Forms.Label
        Me.lblBHrs = New System.Windows.Forms.Label
        Me.txtAhrs = New System.Windows.Forms.TextBox
        Me.txtBHrs = New System.Windows.Forms.TextBox
        Me.chkVendor = New System.Windows.Forms.CheckBox
        Me.chkBillable = New System.Windows.Forms.CheckBox
        Me.chkApproved = New System.Windows.Forms.CheckBox
        Me.chkExtra = New System.Windows.Forms.CheckBox
        Me.chkOT = New System.Windows.Forms.CheckBox
        Me.lblPName = New System.Windows.Forms.Label
        Me.lblProjName = New System.Windows.Forms.Label
        Me.lblDesc = New System.Windows.Forms.Label
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.txtNotes = New System.Windows.Forms.TextBox
        Me.lblNotes = New System.Windows.Forms.Label
        Me.lblTimer = New System.Windows.Forms.Label
        Me.cmdTimerStop = New System.Windows.Forms.Button
        Me.cmdTimerRun = New System.Windows.Forms.Button
        Me.cmdTimerPause = New System.Windows.Forms.Button
        Me.txtBR = New System.Windows.Forms.TextBox
        Me.lblCR = New System.Windows.Forms.Label
        Me.lblBR = New System.Windows.Forms.Label
        Me.txtCR = New System.Windows.Forms.TextBox
        Me.picEmp = New System.Windows.Forms.PictureBox
        Me.lstActivity = New System.Windows.Forms.ListBox
        Me.lstProject = New System.Windows.Forms.ListBox
        Me.lstEmp = New System.Windows.Forms.ListBox
        Me.picProject = New System.Windows.Forms.PictureBox
        Me.picActivity = New System.Windows.Forms.PictureBox
        Me.txtActvity = New System.Windows.Forms.TextBox
        Me.txtProject = New System.Windows.Forms.TextBox
        Me.txtEmpID = New System.Windows.Forms.TextBox
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuAction = New System.Windows.Forms.MenuItem
        Me.mnuDelete = New System.Windows.Forms.MenuItem
        Me.mnuClone = New System.Windows.Forms.MenuItem
        Me.mnuCancel = New System.Windows.Forms.MenuItem
        Me.mnuSave = New System.Windows.Forms.MenuItem
        Me.labelPlaceHolder = New System.Windows.Forms.Label
        Me.cboStartTime = New System.Windows.Forms.ComboBox
        Me.cboEndTime = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblEmpID
        '
        Me.lblEmpID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblEmpID.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblEmpID.Location = New System.Drawing.Point(-1, 28)
        Me.lblEmpID.Name = "lblEmpID"
        Me.lblEmpID.Size = New System.Drawing.Size(50, 14)
        Me.lblEmpID.Text = "Emp ID:"
        Me.lblEmpID.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblProjID
        '
        Me.lblProjID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblProjID.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblProjID.Location = New System.Drawing.Point(-1, 52)
        Me.lblProjID.Name = "lblProjID"
        Me.lblProjID.Size = New System.Drawing.Size(50, 14)
        Me.lblProjID.Text = "Proj ID:"
        Me.lblProjID.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblDate
        '
        Me.lblDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblDate.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblDate.Location = New System.Drawing.Point(-1, 4)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(50, 14)
        Me.lblDate.Text = "Date:"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblActID
        '
        Me.lblActID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblActID.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblActID.Location = New System.Drawing.Point(-1, 78)
        Me.lblActID.Name = "lblActID"
        Me.lblActID.Size = New System.Drawing.Size(50, 14)
        Me.lblActID.Text = "Act ID:"
        Me.lblActID.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblAHrs
        '
        Me.lblAHrs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblAHrs.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblAHrs.Location = New System.Drawing.Point(-1, 132)
        Me.lblAHrs.Name = "lblAHrs"
        Me.lblAHrs.Size = New System.Drawing.Size(50, 14)
        Me.lblAHrs.Text = "A-Hrs:"
        Me.lblAHrs.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblBHrs
        '
        Me.lblBHrs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblBHrs.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblBHrs.Location = New System.Drawing.Point(126, 132)
        Me.lblBHrs.Name = "lblBHrs"
        Me.lblBHrs.Size = New System.Drawing.Size(36, 14)
        Me.lblBHrs.Text = "B-Hrs:"
        '
        'txtAhrs
        '
        Me.txtAhrs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtAhrs.Location = New System.Drawing.Point(50, 130)
        Me.txtAhrs.Name = "txtAhrs"
        Me.txtAhrs.Size = New System.Drawing.Size(72, 19)
        Me.txtAhrs.TabIndex = 5
        '
        'txtBHrs
        '
        Me.txtBHrs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtBHrs.Location = New System.Drawing.Point(160, 130)
        Me.txtBHrs.Name = "txtBHrs"
        Me.txtBHrs.Size = New System.Drawing.Size(72, 19)
        Me.txtBHrs.TabIndex = 6
        '
        'chkVendor
        '
        Me.chkVendor.Enabled = False
        Me.chkVendor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.chkVendor.Location = New System.Drawing.Point(188, 80)
        Me.chkVendor.Name = "chkVendor"
        Me.chkVendor.Size = New System.Drawing.Size(48, 16)
        Me.chkVendor.TabIndex = 15
        Me.chkVendor.Text = "Sub"
        '
        'chkBillable
        '
        Me.chkBillable.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.chkBillable.Location = New System.Drawing.Point(188, 4)
        Me.chkBillable.Name = "chkBillable"
        Me.chkBillable.Size = New System.Drawing.Size(48, 16)
        Me.chkBillable.TabIndex = 11
        Me.chkBillable.Text = "Bill"
        '
        'chkApproved
        '
        Me.chkApproved.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.chkApproved.Location = New System.Drawing.Point(188, 22)
        Me.chkApproved.Name = "chkApproved"
        Me.chkApproved.Size = New System.Drawing.Size(47, 16)
        Me.chkApproved.TabIndex = 12
        Me.chkApproved.Text = "Aprv"
        '
        'chkExtra
        '
        Me.chkExtra.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.chkExtra.Location = New System.Drawing.Point(188, 42)
        Me.chkExtra.Name = "chkExtra"
        Me.chkExtra.Size = New System.Drawing.Size(46, 16)
        Me.chkExtra.TabIndex = 13
        Me.chkExtra.Text = "Xtra"
        '
        'chkOT
        '
        Me.chkOT.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.chkOT.Location = New System.Drawing.Point(188, 60)
        Me.chkOT.Name = "chkOT"
        Me.chkOT.Size = New System.Drawing.Size(46, 16)
        Me.chkOT.TabIndex = 14
        Me.chkOT.Text = "O.T."
        '
        'lblPName
        '
        Me.lblPName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblPName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblPName.Location = New System.Drawing.Point(-1, 154)
        Me.lblPName.Name = "lblPName"
        Me.lblPName.Size = New System.Drawing.Size(50, 14)
        Me.lblPName.Text = "Name:"
        Me.lblPName.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblProjName
        '
        Me.lblProjName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblProjName.ForeColor = System.Drawing.Color.Blue
        Me.lblProjName.Location = New System.Drawing.Point(52, 154)
        Me.lblProjName.Name = "lblProjName"
        Me.lblProjName.Size = New System.Drawing.Size(178, 14)
        Me.lblProjName.Text = "<Project name here>"
        '
        'lblDesc
        '
        Me.lblDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblDesc.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblDesc.Location = New System.Drawing.Point(-1, 174)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(50, 14)
        Me.lblDesc.Text = "Desc:"
        Me.lblDesc.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtDescription
        '
        Me.txtDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtDescription.Location = New System.Drawing.Point(50, 172)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(184, 19)
        Me.txtDescription.TabIndex = 7
        Me.txtDescription.WordWrap = False
        '
        'txtNotes
        '
        Me.txtNotes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtNotes.Location = New System.Drawing.Point(50, 198)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(184, 22)
        Me.txtNotes.TabIndex = 8
        '
        'lblNotes
        '
        Me.lblNotes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblNotes.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblNotes.Location = New System.Drawing.Point(-1, 196)
        Me.lblNotes.Name = "lblNotes"
        Me.lblNotes.Size = New System.Drawing.Size(50, 14)
        Me.lblNotes.Text = "Memo:"
        Me.lblNotes.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTimer
        '
        Me.lblTimer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblTimer.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTimer.Location = New System.Drawing.Point(40, 252)
        Me.lblTimer.Name = "lblTimer"
        Me.lblTimer.Size = New System.Drawing.Size(108, 16)
        Me.lblTimer.Text = "Timer ==>"
        Me.lblTimer.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdTimerStop
        '
        Me.cmdTimerStop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdTimerStop.Location = New System.Drawing.Point(154, 250)
        Me.cmdTimerStop.Name = "cmdTimerStop"
        Me.cmdTimerStop.Size = New System.Drawing.Size(24, 18)
        Me.cmdTimerStop.TabIndex = 15
        Me.cmdTimerStop.Text = "X"
        '
        'cmdTimerRun
        '
        Me.cmdTimerRun.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdTimerRun.Location = New System.Drawing.Point(182, 250)
        Me.cmdTimerRun.Name = "cmdTimerRun"
        Me.cmdTimerRun.Size = New System.Drawing.Size(24, 18)
        Me.cmdTimerRun.TabIndex = 16
        Me.cmdTimerRun.Text = ">"
        '
        'cmdTimerPause
        '
        Me.cmdTimerPause.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdTimerPause.Location = New System.Drawing.Point(208, 250)
        Me.cmdTimerPause.Name = "cmdTimerPause"
        Me.cmdTimerPause.Size = New System.Drawing.Size(24, 18)
        Me.cmdTimerPause.TabIndex = 17
        Me.cmdTimerPause.Text = "||"
        '
        'txtBR
        '
        Me.txtBR.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtBR.Location = New System.Drawing.Point(50, 224)
        Me.txtBR.Name = "txtBR"
        Me.txtBR.Size = New System.Drawing.Size(58, 19)
        Me.txtBR.TabIndex = 9
        '
        'lblCR
        '
        Me.lblCR.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblCR.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblCR.Location = New System.Drawing.Point(114, 226)
        Me.lblCR.Name = "lblCR"
        Me.lblCR.Size = New System.Drawing.Size(59, 14)
        Me.lblCR.Text = "Cost Rate:"
        Me.lblCR.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblBR
        '
        Me.lblBR.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblBR.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblBR.Location = New System.Drawing.Point(-1, 226)
        Me.lblBR.Name = "lblBR"
        Me.lblBR.Size = New System.Drawing.Size(50, 14)
        Me.lblBR.Text = "Bill Rate:"
        Me.lblBR.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtCR
        '
        Me.txtCR.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtCR.Location = New System.Drawing.Point(176, 224)
        Me.txtCR.Name = "txtCR"
        Me.txtCR.Size = New System.Drawing.Size(58, 19)
        Me.txtCR.TabIndex = 10
        '
        'picEmp
        '
        Me.picEmp.Image = CType(resources.GetObject("picEmp.Image"), System.Drawing.Image)
        Me.picEmp.Location = New System.Drawing.Point(166, 24)
        Me.picEmp.Name = "picEmp"
        Me.picEmp.Size = New System.Drawing.Size(20, 20)
        Me.picEmp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'lstActivity
        '
        Me.lstActivity.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lstActivity.Location = New System.Drawing.Point(52, 96)
        Me.lstActivity.Name = "lstActivity"
        Me.lstActivity.Size = New System.Drawing.Size(124, 2)
        Me.lstActivity.TabIndex = 3
        Me.lstActivity.Visible = False
        '
        'lstProject
        '
        Me.lstProject.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lstProject.Location = New System.Drawing.Point(52, 70)
        Me.lstProject.Name = "lstProject"
        Me.lstProject.Size = New System.Drawing.Size(124, 2)
        Me.lstProject.TabIndex = 2
        Me.lstProject.Visible = False
        '
        'lstEmp
        '
        Me.lstEmp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lstEmp.Location = New System.Drawing.Point(52, 44)
        Me.lstEmp.Name = "lstEmp"
        Me.lstEmp.Size = New System.Drawing.Size(124, 2)
        Me.lstEmp.TabIndex = 1
        Me.lstEmp.Visible = False
        '
        'picProject
        '
        Me.picProject.Image = CType(resources.GetObject("picProject.Image"), System.Drawing.Image)
        Me.picProject.Location = New System.Drawing.Point(166, 50)
        Me.picProject.Name = "picProject"
        Me.picProject.Size = New System.Drawing.Size(20, 20)
        Me.picProject.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'picActivity
        '
        Me.picActivity.Image = CType(resources.GetObject("picActivity.Image"), System.Drawing.Image)
        Me.picActivity.Location = New System.Drawing.Point(166, 76)
        Me.picActivity.Name = "picActivity"
        Me.picActivity.Size = New System.Drawing.Size(20, 20)
        Me.picActivity.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'txtActvity
        '
        Me.txtActvity.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtActvity.Location = New System.Drawing.Point(50, 76)
        Me.txtActvity.Name = "txtActvity"
        Me.txtActvity.Size = New System.Drawing.Size(115, 19)
        Me.txtActvity.TabIndex = 2
        '
        'txtProject
        '
        Me.txtProject.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtProject.Location = New System.Drawing.Point(50, 50)
        Me.txtProject.Name = "txtProject"
        Me.txtProject.Size = New System.Drawing.Size(115, 19)
        Me.txtProject.TabIndex = 1
        '
        'txtEmpID
        '
        Me.txtEmpID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtEmpID.Location = New System.Drawing.Point(50, 24)
        Me.txtEmpID.Name = "txtEmpID"
        Me.txtEmpID.Size = New System.Drawing.Size(115, 19)
        Me.txtEmpID.TabIndex = 0
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.mnuAction)
        '
        'mnuAction
        '
        Me.mnuAction.MenuItems.Add(Me.mnuDelete)
        Me.mnuAction.MenuItems.Add(Me.mnuClone)
        Me.mnuAction.MenuItems.Add(Me.mnuCancel)
        Me.mnuAction.MenuItems.Add(Me.mnuSave)
        Me.mnuAction.Text = "Action"
        '
        'mnuDelete
        '
        Me.mnuDelete.Text = "Delete"
        '
        'mnuClone
        '
        Me.mnuClone.Text = "Clone"
        '
        'mnuCancel
        '
        Me.mnuCancel.Text = "Cancel"
        '
        'mnuSave
        '
        Me.mnuSave.Text = "Save"
        '
        'labelPlaceHolder
        '
        Me.labelPlaceHolder.Location = New System.Drawing.Point(50, 2)
        Me.labelPlaceHolder.Name = "labelPlaceHolder"
        Me.labelPlaceHolder.Size = New System.Drawing.Size(104, 16)
        Me.labelPlaceHolder.Text = "DatePlaceHolder"
        '
        'cboStartTime
        '
        Me.cboStartTime.Location = New System.Drawing.Point(50, 102)
        Me.cboStartTime.Name = "cboStartTime"
        Me.cboStartTime.Size = New System.Drawing.Size(74, 23)
        Me.cboStartTime.TabIndex = 3
        '
        'cboEndTime
        '
        Me.cboEndTime.Location = New System.Drawing.Point(160, 102)
        Me.cboEndTime.Name = "cboEndTime"
        Me.cboEndTime.Size = New System.Drawing.Size(74, 23)
        Me.cboEndTime.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(-1, 106)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 14)
        Me.Label1.Text = "Start:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(132, 106)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 14)
        Me.Label2.Text = "Stop:"
        '
        'frmTimeEntry
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ClientSize = New System.Drawing.Size(240, 274)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cboEndTime)
        Me.Controls.Add(Me.cboStartTime)
        Me.Controls.Add(Me.labelPlaceHolder)
        Me.Controls.Add(Me.cmdTimerStop)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.lblProjName)
        Me.Controls.Add(Me.lblPName)
        Me.Controls.Add(Me.chkOT)
        Me.Controls.Add(Me.chkExtra)
        Me.Controls.Add(Me.chkApproved)
        Me.Controls.Add(Me.chkBillable)
        Me.Controls.Add(Me.chkVendor)
        Me.Controls.Add(Me.txtBHrs)
        Me.Controls.Add(Me.txtAhrs)
        Me.Controls.Add(Me.lblEmpID)
        Me.Controls.Add(Me.lblProjID)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.lblActID)
        Me.Controls.Add(Me.lblAHrs)
        Me.Controls.Add(Me.lblBHrs)
        Me.Controls.Add(Me.lblDesc)
        Me.Controls.Add(Me.txtNotes)
        Me.Controls.Add(Me.lblNotes)
        Me.Controls.Add(Me.lblTimer)
        Me.Controls.Add(Me.cmdTimerRun)
        Me.Controls.Add(Me.cmdTimerPause)
        Me.Controls.Add(Me.txtBR)
        Me.Controls.Add(Me.lblCR)
        Me.Controls.Add(Me.lblBR)
        Me.Controls.Add(Me.txtCR)
        Me.Controls.Add(Me.txtActvity)
        Me.Controls.Add(Me.picProject)
        Me.Controls.Add(Me.lstEmp)
        Me.Controls.Add(Me.txtProject)
        Me.Controls.Add(Me.picEmp)
        Me.Controls.Add(Me.lstProject)
        Me.Controls.Add(Me.txtEmpID)
        Me.Controls.Add(Me.lstActivity)
        Me.Controls.Add(Me.picActivity)
        Me.Controls.Add(Me.Label2)
        Me.Menu = Me.MainMenu1
        Me.Name = "frmTimeEntry"
        Me.Text = "Time Entry"
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
