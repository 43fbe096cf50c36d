' The start: Sub Main shows the setup wizard while Load_Wizard is "0" and then the main
' window; with Load_Wizard "1" it goes straight to the main window. Run with HOME set to a temp
' folder, so the registry is private to the run.

Public Class StartTests

    ''' <summary>Runs Sub Main as a user at the screen (gf_AsUser) who answers each window as a user
    ''' would (Cancel on the wizard, close on the main window) and notes its type; no message box opens.</summary>
    Private Function fp_RunMain() As List(Of String)
        Dim ls_Seen As New List(Of String)
        Assert.Empty(gf_AsUser(
            Sub()
                BillQuickCE2008.mdlMain.objMain = Nothing
                BillQuickCE2008.mdlMain.Main()
            End Sub,
            Sub(lfrm_Open)
                ls_Seen.Add(lfrm_Open.GetType().Name)
                Dim ltsb_Cancel = lfrm_Open.Controls.Cast(Of Control).SelectMany(Function(c) c.Controls.OfType(Of ToolStrip)()) _
                    .SelectMany(Function(s) s.Items.OfType(Of ToolStripButton)()).FirstOrDefault(Function(b) b.Text = "Can&cel")
                If ltsb_Cancel IsNot Nothing Then ltsb_Cancel.PerformClick() Else lfrm_Open.Close()
            End Sub))
        Return ls_Seen
    End Function

    <Fact>
    Public Sub NewUserGetsTheWizardThenTheMainWindow()
        BillQuickCE2008.Declares.gf_SaveRegSetting("CE08", "GENERAL", "Load_Wizard", "0")
        Assert.Equal(New String() {"FrmStartUp", "frmMain"}, fp_RunMain())
        ' Cancel saves nothing, so the wizard comes back on the next start.
        Assert.Equal("0", BillQuickCE2008.Declares.gf_GetRegSetting("CE08", "GENERAL", "Load_Wizard", "0"))
    End Sub

    <Fact>
    Public Sub SetUpUserGoesStraightToTheMainWindow()
        BillQuickCE2008.Declares.gf_SaveRegSetting("CE08", "GENERAL", "Load_Wizard", "1")
        Assert.Equal(New String() {"frmMain"}, fp_RunMain())
    End Sub

End Class
