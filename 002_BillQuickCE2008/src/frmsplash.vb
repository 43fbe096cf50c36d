''' <summary>
''' Shows the running assembly's file version when loaded, and hides then disposes itself when the
''' close button is clicked.
''' </summary>
Public Class frmsplash

    Private Sub frmsplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Reads the version resource of the assembly's file on disk, not the assembly version.
        Dim appPath As String = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion
        appPath = "Version: " & appPath
        lblVersion.Text = appPath
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Visible = False
        Me.Dispose()
    End Sub
End Class
