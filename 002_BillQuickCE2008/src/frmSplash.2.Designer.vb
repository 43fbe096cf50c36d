Partial Public Class frmSplash
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblAppName As System.Windows.Forms.Label
    Friend WithEvents lblAppCaption As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblCoName As System.Windows.Forms.Label
    Friend WithEvents lblCopyRights As System.Windows.Forms.Label
    Friend WithEvents pbLoad As System.Windows.Forms.ProgressBar
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSplash))
        Me.lblAppName = New System.Windows.Forms.Label
        Me.lblAppCaption = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.lblCoName = New System.Windows.Forms.Label
        Me.lblCopyRights = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.pbLoad = New System.Windows.Forms.ProgressBar
        Me.lblStatus = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.btnClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblAppName
        '
        Me.lblAppName.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold)
        Me.lblAppName.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.lblAppName.Location = New System.Drawing.Point(13, 5)
        Me.lblAppName.Name = "lblAppName"
        Me.lblAppName.Size = New System.Drawing.Size(198, 22)
        Me.lblAppName.Text = "BillQuick CE 2008"
        Me.lblAppName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblAppCaption
        '
        Me.lblAppCaption.ForeColor = System.Drawing.Color.DimGray
        Me.lblAppCaption.Location = New System.Drawing.Point(32, 44)
        Me.lblAppCaption.Name = "lblAppCaption"
        Me.lblAppCaption.Size = New System.Drawing.Size(168, 32)
        Me.lblAppCaption.Text = "Time and Expense Module for BillQuick 2008"
        Me.lblAppCaption.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(77, 77)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(80, 84)
        '
        'lblCoName
        '
        Me.lblCoName.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblCoName.Location = New System.Drawing.Point(67, 200)
        Me.lblCoName.Name = "lblCoName"
        Me.lblCoName.Size = New System.Drawing.Size(114, 14)
        Me.lblCoName.Text = "Fabrikam Ltd."
        '
        'lblCopyRights
        '
        Me.lblCopyRights.Location = New System.Drawing.Point(51, 216)
        Me.lblCopyRights.Name = "lblCopyRights"
        Me.lblCopyRights.Size = New System.Drawing.Size(150, 16)
        Me.lblCopyRights.Text = "Copyrights (c) 1995, 2008"
        '
        'Label3
        '
        Me.Label3.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label3.Location = New System.Drawing.Point(47, 236)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 16)
        Me.Label3.Text = "http://www.timetracker.example"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label4.Location = New System.Drawing.Point(15, 252)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(211, 16)
        Me.Label4.Text = "Sales: 555  010 0100 or Sales@fabrikam.example"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label5.Location = New System.Drawing.Point(11, 270)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(215, 16)
        Me.Label5.Text = "Support:555 010 0101 Support@fabrikam.example"
        '
        'pbLoad
        '
        Me.pbLoad.Location = New System.Drawing.Point(19, 184)
        Me.pbLoad.Name = "pbLoad"
        Me.pbLoad.Size = New System.Drawing.Size(201, 6)
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(34, 165)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(164, 14)
        Me.lblStatus.Text = "<Loading Status>"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(38, 28)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(150, 16)
        Me.lblVersion.Text = "Version 9.0.1.0"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnClose
        '
        Me.btnClose.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnClose.Location = New System.Drawing.Point(222, -1)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(19, 19)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "X"
        '
        'frmSplash
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.AliceBlue
        Me.ClientSize = New System.Drawing.Size(243, 294)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.pbLoad)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblCopyRights)
        Me.Controls.Add(Me.lblCoName)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblAppCaption)
        Me.Controls.Add(Me.lblAppName)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblVersion)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSplash"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub

End Class
