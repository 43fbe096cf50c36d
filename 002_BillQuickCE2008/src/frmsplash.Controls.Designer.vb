Partial Public Class frmsplash
    Inherits System.Windows.Forms.Form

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


End Class
