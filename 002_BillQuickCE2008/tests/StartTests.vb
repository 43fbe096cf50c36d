' Job 13, the start: Sub Main shows the setup wizard while Load_Wizard is "0" and then the main
' window; with Load_Wizard "1" it goes straight to the main window. Run with HOME set to a temp
' folder, so the registry is private to the run.
Imports System.Threading

Public Class StartTests

    ''' <summary>Runs Sub Main on its own thread; a timer in its message loops answers each window
    ''' as a user would (Cancel on the wizard, close on the main window) and notes its type.</summary>
    Private Function fp_RunMain() As List(Of String)
        Dim ls_Seen As New List(Of String)
        Dim lth_Main As New Thread(
            Sub()
                Dim ltmr_User As New System.Windows.Forms.Timer With {.Interval = 500}
                AddHandler ltmr_User.Tick,
                    Sub()
                        For Each lfrm_Open As Form In Application.OpenForms.Cast(Of Form).ToList()
                            If Not lfrm_Open.Visible Then Continue For
                            ls_Seen.Add(lfrm_Open.GetType().Name)
                            Dim ltsb_Cancel = lfrm_Open.Controls.Cast(Of Control).SelectMany(Function(c) c.Controls.OfType(Of ToolStrip)()) _
                                .SelectMany(Function(s) s.Items.OfType(Of ToolStripButton)()).FirstOrDefault(Function(b) b.Text = "Can&cel")
                            If ltsb_Cancel IsNot Nothing Then ltsb_Cancel.PerformClick() Else lfrm_Open.Close()
                        Next
                    End Sub
                ltmr_User.Start()
                BillQuickCE2008.mdlMain.objMain = Nothing
                BillQuickCE2008.mdlMain.Main()
                ltmr_User.Stop()
            End Sub)
        lth_Main.SetApartmentState(ApartmentState.STA)
        lth_Main.Start()
        Assert.True(lth_Main.Join(60000), "Sub Main did not return")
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
