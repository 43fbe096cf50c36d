Partial Class frmExpLog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExpLog))
        Me.chkReimb = New System.Windows.Forms.CheckBox
        Me.chkSub = New System.Windows.Forms.CheckBox
        Me.chkApproved = New System.Windows.Forms.CheckBox
        Me.chkBillable = New System.Windows.Forms.CheckBox
        Me.lblEmpID = New System.Windows.Forms.Label
        Me.lblProjID = New System.Windows.Forms.Label
        Me.lblDate = New System.Windows.Forms.Label
        Me.lblExpID = New System.Windows.Forms.Label
        Me.txtELDescription = New System.Windows.Forms.TextBox
        Me.lblProjName = New System.Windows.Forms.Label
        Me.lblPName = New System.Windows.Forms.Label
        Me.txtELUnits = New System.Windows.Forms.TextBox
        Me.lblELUnits = New System.Windows.Forms.Label
        Me.lblDesc = New System.Windows.Forms.Label
        Me.txtELNotes = New System.Windows.Forms.TextBox
        Me.lblNotes = New System.Windows.Forms.Label
        Me.txtELChgAmt = New System.Windows.Forms.TextBox
        Me.txtELCost = New System.Windows.Forms.TextBox
        Me.lblELCost = New System.Windows.Forms.Label
        Me.lblChgAmt = New System.Windows.Forms.Label
        Me.lstEmp = New System.Windows.Forms.ListBox
        Me.txtEmpID = New System.Windows.Forms.TextBox
        Me.txtProject = New System.Windows.Forms.TextBox
        Me.lstProject = New System.Windows.Forms.ListBox
        Me.txtExpense = New System.Windows.Forms.TextBox
        Me.lstExpense = New System.Windows.Forms.ListBox
        Me.picEmp = New System.Windows.Forms.PictureBox
        Me.picProject = New System.Windows.Forms.PictureBox
        Me.picExpense = New System.Windows.Forms.PictureBox
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuAction = New System.Windows.Forms.MenuItem
        Me.mnuDelete = New System.Windows.Forms.MenuItem
        Me.mnuClone = New System.Windows.Forms.MenuItem
        Me.mnuCancel = New System.Windows.Forms.MenuItem
        Me.mnuSave = New System.Windows.Forms.MenuItem
        Me.labelPlaceHolder = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'chkReimb
        '
        Me.chkReimb.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.chkReimb.Location = New System.Drawing.Point(168, 106)
        Me.chkReimb.Name = "chkReimb"
        Me.chkReimb.Size = New System.Drawing.Size(54, 20)
        Me.chkReimb.TabIndex = 10
        Me.chkReimb.Text = "Reimb"
        '
        'chkSub
        '
        Me.chkSub.Enabled = False
        Me.chkSub.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.chkSub.Location = New System.Drawing.Point(109, 105)
        Me.chkSub.Name = "chkSub"
        Me.chkSub.Size = New System.Drawing.Size(53, 20)
        Me.chkSub.TabIndex = 8
        Me.chkSub.Text = "Sub"
        '
        'chkApproved
        '
        Me.chkApproved.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.chkApproved.Location = New System.Drawing.Point(168, 124)
        Me.chkApproved.Name = "chkApproved"
        Me.chkApproved.Size = New System.Drawing.Size(52, 20)
        Me.chkApproved.TabIndex = 11
        Me.chkApproved.Text = "Apprv"
        '
        'chkBillable
        '
        Me.chkBillable.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.chkBillable.Location = New System.Drawing.Point(109, 124)
        Me.chkBillable.Name = "chkBillable"
        Me.chkBillable.Size = New System.Drawing.Size(50, 20)
        Me.chkBillable.TabIndex = 9
        Me.chkBillable.Text = "Bill"
        '
        'lblEmpID
        '
        Me.lblEmpID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblEmpID.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblEmpID.Location = New System.Drawing.Point(1, 36)
        Me.lblEmpID.Name = "lblEmpID"
        Me.lblEmpID.Size = New System.Drawing.Size(46, 12)
        Me.lblEmpID.Text = "Emp ID:"
        '
        'lblProjID
        '
        Me.lblProjID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblProjID.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblProjID.Location = New System.Drawing.Point(1, 62)
        Me.lblProjID.Name = "lblProjID"
        Me.lblProjID.Size = New System.Drawing.Size(46, 14)
        Me.lblProjID.Text = "Proj ID:"
        '
        'lblDate
        '
        Me.lblDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblDate.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblDate.Location = New System.Drawing.Point(1, 10)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(46, 14)
        Me.lblDate.Text = "Date:"
        '
        'lblExpID
        '
        Me.lblExpID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblExpID.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblExpID.Location = New System.Drawing.Point(1, 92)
        Me.lblExpID.Name = "lblExpID"
        Me.lblExpID.Size = New System.Drawing.Size(46, 12)
        Me.lblExpID.Text = "Exp ID:"
        '
        'txtELDescription
        '
        Me.txtELDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtELDescription.Location = New System.Drawing.Point(48, 164)
        Me.txtELDescription.Name = "txtELDescription"
        Me.txtELDescription.Size = New System.Drawing.Size(181, 19)
        Me.txtELDescription.TabIndex = 4
        Me.txtELDescription.WordWrap = False
        '
        'lblProjName
        '
        Me.lblProjName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblProjName.ForeColor = System.Drawing.Color.Blue
        Me.lblProjName.Location = New System.Drawing.Point(52, 146)
        Me.lblProjName.Name = "lblProjName"
        Me.lblProjName.Size = New System.Drawing.Size(178, 14)
        Me.lblProjName.Text = "<Project name here>"
        '
        'lblPName
        '
        Me.lblPName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblPName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblPName.Location = New System.Drawing.Point(1, 145)
        Me.lblPName.Name = "lblPName"
        Me.lblPName.Size = New System.Drawing.Size(46, 16)
        Me.lblPName.Text = "Name:"
        '
        'txtELUnits
        '
        Me.txtELUnits.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtELUnits.Location = New System.Drawing.Point(48, 112)
        Me.txtELUnits.Name = "txtELUnits"
        Me.txtELUnits.Size = New System.Drawing.Size(55, 19)
        Me.txtELUnits.TabIndex = 3
        '
        'lblELUnits
        '
        Me.lblELUnits.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblELUnits.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblELUnits.Location = New System.Drawing.Point(1, 118)
        Me.lblELUnits.Name = "lblELUnits"
        Me.lblELUnits.Size = New System.Drawing.Size(46, 14)
        Me.lblELUnits.Text = "Units:"
        '
        'lblDesc
        '
        Me.lblDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblDesc.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblDesc.Location = New System.Drawing.Point(1, 164)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(46, 16)
        Me.lblDesc.Text = "Desc:"
        '
        'txtELNotes
        '
        Me.txtELNotes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtELNotes.Location = New System.Drawing.Point(48, 188)
        Me.txtELNotes.Multiline = True
        Me.txtELNotes.Name = "txtELNotes"
        Me.txtELNotes.Size = New System.Drawing.Size(181, 30)
        Me.txtELNotes.TabIndex = 5
        '
        'lblNotes
        '
        Me.lblNotes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblNotes.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblNotes.Location = New System.Drawing.Point(1, 190)
        Me.lblNotes.Name = "lblNotes"
        Me.lblNotes.Size = New System.Drawing.Size(46, 16)
        Me.lblNotes.Text = "Notes:"
        '
        'txtELChgAmt
        '
        Me.txtELChgAmt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtELChgAmt.Location = New System.Drawing.Point(177, 224)
        Me.txtELChgAmt.Name = "txtELChgAmt"
        Me.txtELChgAmt.ReadOnly = True
        Me.txtELChgAmt.Size = New System.Drawing.Size(52, 19)
        Me.txtELChgAmt.TabIndex = 7
        '
        'txtELCost
        '
        Me.txtELCost.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtELCost.Location = New System.Drawing.Point(48, 224)
        Me.txtELCost.Name = "txtELCost"
        Me.txtELCost.Size = New System.Drawing.Size(52, 19)
        Me.txtELCost.TabIndex = 6
        '
        'lblELCost
        '
        Me.lblELCost.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblELCost.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblELCost.Location = New System.Drawing.Point(1, 226)
        Me.lblELCost.Name = "lblELCost"
        Me.lblELCost.Size = New System.Drawing.Size(46, 14)
        Me.lblELCost.Text = "Cost:"
        '
        'lblChgAmt
        '
        Me.lblChgAmt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblChgAmt.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblChgAmt.Location = New System.Drawing.Point(109, 226)
        Me.lblChgAmt.Name = "lblChgAmt"
        Me.lblChgAmt.Size = New System.Drawing.Size(66, 14)
        Me.lblChgAmt.Text = "Charge Amt:"
        Me.lblChgAmt.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lstEmp
        '
        Me.lstEmp.Location = New System.Drawing.Point(48, 52)
        Me.lstEmp.Name = "lstEmp"
        Me.lstEmp.Size = New System.Drawing.Size(160, 2)
        Me.lstEmp.TabIndex = 1
        Me.lstEmp.Visible = False
        '
        'txtEmpID
        '
        Me.txtEmpID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtEmpID.Location = New System.Drawing.Point(48, 34)
        Me.txtEmpID.Name = "txtEmpID"
        Me.txtEmpID.Size = New System.Drawing.Size(160, 19)
        Me.txtEmpID.TabIndex = 0
        '
        'txtProject
        '
        Me.txtProject.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtProject.Location = New System.Drawing.Point(48, 60)
        Me.txtProject.Name = "txtProject"
        Me.txtProject.Size = New System.Drawing.Size(160, 19)
        Me.txtProject.TabIndex = 1
        '
        'lstProject
        '
        Me.lstProject.Location = New System.Drawing.Point(48, 78)
        Me.lstProject.Name = "lstProject"
        Me.lstProject.Size = New System.Drawing.Size(158, 2)
        Me.lstProject.TabIndex = 2
        Me.lstProject.Visible = False
        '
        'txtExpense
        '
        Me.txtExpense.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtExpense.Location = New System.Drawing.Point(48, 86)
        Me.txtExpense.Name = "txtExpense"
        Me.txtExpense.Size = New System.Drawing.Size(160, 19)
        Me.txtExpense.TabIndex = 2
        '
        'lstExpense
        '
        Me.lstExpense.Location = New System.Drawing.Point(48, 104)
        Me.lstExpense.Name = "lstExpense"
        Me.lstExpense.Size = New System.Drawing.Size(158, 2)
        Me.lstExpense.TabIndex = 3
        Me.lstExpense.Visible = False
        '
        'picEmp
        '
        Me.picEmp.Image = CType(resources.GetObject("picEmp.Image"), System.Drawing.Image)
        Me.picEmp.Location = New System.Drawing.Point(209, 34)
        Me.picEmp.Name = "picEmp"
        Me.picEmp.Size = New System.Drawing.Size(20, 20)
        Me.picEmp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'picProject
        '
        Me.picProject.Image = CType(resources.GetObject("picProject.Image"), System.Drawing.Image)
        Me.picProject.Location = New System.Drawing.Point(209, 60)
        Me.picProject.Name = "picProject"
        Me.picProject.Size = New System.Drawing.Size(20, 20)
        Me.picProject.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'picExpense
        '
        Me.picExpense.Image = CType(resources.GetObject("picExpense.Image"), System.Drawing.Image)
        Me.picExpense.Location = New System.Drawing.Point(209, 86)
        Me.picExpense.Name = "picExpense"
        Me.picExpense.Size = New System.Drawing.Size(20, 20)
        Me.picExpense.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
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
        Me.labelPlaceHolder.Location = New System.Drawing.Point(48, 10)
        Me.labelPlaceHolder.Name = "labelPlaceHolder"
        Me.labelPlaceHolder.Size = New System.Drawing.Size(106, 16)
        Me.labelPlaceHolder.Text = "DatePlaceHolder"
        '
        'frmExpLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ClientSize = New System.Drawing.Size(240, 265)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblProjName)
        Me.Controls.Add(Me.labelPlaceHolder)
        Me.Controls.Add(Me.picEmp)
        Me.Controls.Add(Me.txtExpense)
        Me.Controls.Add(Me.lstExpense)
        Me.Controls.Add(Me.txtProject)
        Me.Controls.Add(Me.lstProject)
        Me.Controls.Add(Me.txtEmpID)
        Me.Controls.Add(Me.lstEmp)
        Me.Controls.Add(Me.chkReimb)
        Me.Controls.Add(Me.chkSub)
        Me.Controls.Add(Me.chkApproved)
        Me.Controls.Add(Me.chkBillable)
        Me.Controls.Add(Me.txtELChgAmt)
        Me.Controls.Add(Me.txtELCost)
        Me.Controls.Add(Me.lblELCost)
        Me.Controls.Add(Me.lblChgAmt)
        Me.Controls.Add(Me.txtELDescription)
        Me.Controls.Add(Me.lblPName)
        Me.Controls.Add(Me.txtELUnits)
        Me.Controls.Add(Me.lblELUnits)
        Me.Controls.Add(Me.lblDesc)
        Me.Controls.Add(Me.txtELNotes)
        Me.Controls.Add(Me.lblNotes)
        Me.Controls.Add(Me.lblEmpID)
        Me.Controls.Add(Me.lblProjID)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.lblExpID)
        Me.Controls.Add(Me.picProject)
        Me.Controls.Add(Me.picExpense)
        Me.Menu = Me.MainMenu1
        Me.Name = "frmExpLog"
        Me.Text = "Expense Log"
        Me.ResumeLayout(False)

    End Sub

#End Region

    Friend WithEvents labelPlaceHolder As System.Windows.Forms.Label
    Friend WithEvents chkApproved As System.Windows.Forms.CheckBox
    Friend WithEvents chkBillable As System.Windows.Forms.CheckBox
    Friend WithEvents lblEmpID As System.Windows.Forms.Label
    Friend WithEvents lblProjID As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblExpID As System.Windows.Forms.Label
    Friend WithEvents chkReimb As System.Windows.Forms.CheckBox
    Friend WithEvents txtELDescription As System.Windows.Forms.TextBox
    Friend WithEvents lblProjName As System.Windows.Forms.Label
    Friend WithEvents lblPName As System.Windows.Forms.Label
    Friend WithEvents txtELUnits As System.Windows.Forms.TextBox
    Friend WithEvents lblELUnits As System.Windows.Forms.Label
    Friend WithEvents lblDesc As System.Windows.Forms.Label
    Friend WithEvents txtELNotes As System.Windows.Forms.TextBox
    Friend WithEvents lblNotes As System.Windows.Forms.Label
    Friend WithEvents txtELChgAmt As System.Windows.Forms.TextBox
    Friend WithEvents txtELCost As System.Windows.Forms.TextBox
    Friend WithEvents lblELCost As System.Windows.Forms.Label
    Friend WithEvents lblChgAmt As System.Windows.Forms.Label
    Friend WithEvents lstEmp As System.Windows.Forms.ListBox
    Friend WithEvents lstProject As System.Windows.Forms.ListBox
    Friend WithEvents lstExpense As System.Windows.Forms.ListBox
    Friend WithEvents picEmp As System.Windows.Forms.PictureBox
    Friend WithEvents picProject As System.Windows.Forms.PictureBox
    Friend WithEvents picExpense As System.Windows.Forms.PictureBox
    Friend WithEvents chkSub As System.Windows.Forms.CheckBox
    Public WithEvents txtEmpID As System.Windows.Forms.TextBox
    Public WithEvents txtProject As System.Windows.Forms.TextBox
    Public WithEvents txtExpense As System.Windows.Forms.TextBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuAction As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSave As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents mnuClone As System.Windows.Forms.MenuItem

End Class
