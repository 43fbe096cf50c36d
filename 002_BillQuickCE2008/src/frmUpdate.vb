''' <summary>
''' Dialog that offers updates: Download hides itself, calls gp_GetUpdates(False), then closes and
''' disposes; Close only closes; the link opens its stored target.
''' </summary>
Public Class frmUpdate
    Inherits System.Windows.Forms.Form

    Private Sub cmdDownload_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDownload.Click
        ' Hidden before the call, so the form stays out of view while gp_GetUpdates runs.
        Me.Visible = False
        'download 'em
        gp_GetUpdates(False)
        'shut down this form

        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' The link target comes from the label's Tag, which Process.Start hands to the shell.
        System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo(sender.Tag))
    End Sub
End Class
