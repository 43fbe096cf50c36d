' Holds part of the main form: a file picker for BillQuick data files, two menu handlers, a check
' box that adds or clears a logon entry in the registry, and the filter panel. The filter panel
' covers activities, expenses, employees and projects. For each kind, a set of radio buttons
' chooses between a pair of item-range drop-downs and a pair of group-range drop-downs, and only
' the chosen pair is made visible. Each drop-down's InitializeLayout handler sets its colour
' scheme, captions and column widths when its data is bound. Several KeyUp handlers pass
' keystrokes to the shared gp_ddkeyup routine.
#Region " Imports "

Imports VB = Microsoft.VisualBasic
Imports System.data
Imports System.Data.SqlServerCe
Imports System.IO
Imports Microsoft.Win32
Imports System.Windows.Forms

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTabControl

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " OPEN NEW DATABASE "

#Region " PROCEDURES "

    ''' <summary>
    ''' Shows a modal open-file dialog for .mdb files and returns the chosen full path. Pass True
    ''' when opening an existing file and False when naming a new one. The result of ShowDialog is
    ''' not checked, so a cancelled dialog returns the dialog's empty FileName rather than a path.
    ''' </summary>
    Private Function displayDialog(ByVal chkFile As Boolean) As String

        'DECLARE A LOCAL VARIABLE.
        Dim mstrName As String
        'Open File Dialog Control.......
        Dim fd As New System.Windows.Forms.OpenFileDialog

        ' The filter lists only .mdb files, so other file types are not offered in the dialog.
        fd.Filter = "BillQuick Files(*.mdb)|*.mdb"
        ' The same dialog serves both the open and the create cases, and only its title and the
        ' existence check differ between them.
        If chkFile = True Then
            fd.Title = "Open BillQuick Data File"
        Else
            fd.Title = "New BillQuick Data File"
        End If

        ' Browsing starts in the folder the executable was launched from.
        fd.InitialDirectory = Application.StartupPath


        ' When True, the dialog refuses a name that does not exist on disk. When False, the user
        ' may type a new file name.
        fd.CheckFileExists = chkFile 'Set whether to check if file to check is available or not
        ' If the user types a name with no extension, the dialog adds .mdb. For example, "Sales"
        ' becomes "Sales.mdb".
        fd.DefaultExt = ".mdb"
        ' The call blocks until the user closes the dialog. FileName is read afterwards, whatever
        ' button was used.
        fd.ShowDialog()
        mstrName = ""
        'Set the selected file path into string
        mstrName = fd.FileName
        'Dispose used memory
        fd.Dispose()
        ' The path is copied into the return value before the function ends, so the disposed
        ' dialog is never touched again.
        displayDialog = mstrName

    End Function

#End Region

#End Region

    Private Sub chkAutoSync_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Sets the form-level flag choice before calling Close, so the flag is already True when the
    ''' form's closing events run.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        choice = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Show comes first so that a hidden form becomes visible. Resetting WindowState then restores
    ''' it if it was minimised.
    ''' </summary>
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Me.Show()
        Me.WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>
    ''' Keeps the Windows Run key entry named CE08 in step with the check box. Windows starts
    ''' programs listed under that key at logon.
    ''' </summary>
    Private Sub chkAutoLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoLoad.Click



        Dim newVal As String
        Dim ValueName As String
        Dim subkeyStr As String


        ' Ticking the box writes the executable's full path. For example, a gs_AppPath of "C:\App"
        ' gives "C:\App\BillQuickCEPC4.exe".
        If chkAutoLoad.CheckState = CheckState.Checked Then

            subkeyStr = "SOFTWARE\MICROSOFT\WINDOWS\CurrentVersion\Run"
            ValueName = "CE08"
            newVal = gs_AppPath + "\BillQuickCEPC4.exe"
            gp_WritetoRegMac(subkeyStr, ValueName, newVal)


        Else
            ' Here the data passed is an empty string.
            subkeyStr = "SOFTWARE\MICROSOFT\WINDOWS\CurrentVersion\Run"
            ValueName = "CE08"
            ' Unticking does not delete the value. It overwrites the same value name with empty
            ' data, so the entry stays in place with no command.
            newVal = ""
            gp_WritetoRegMac(subkeyStr, ValueName, newVal)
        End If

    End Sub

    ''' <summary>
    ''' Sets the tool tip to the box's current text, so a data path longer than the box can still be
    ''' read in full. Any error is suppressed by On Error Resume Next.
    ''' </summary>
    Private Sub txtDataPath_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDataPath.MouseEnter
        On Error Resume Next
        ToolTip1.SetToolTip(txtDataPath, txtDataPath.Text.ToString)

    End Sub

    ''' <summary>
    ''' CheckedChanged fires both for the radio button being cleared and for the one being set. The
    ''' sender.Checked guard lets only the newly selected button change the drop-downs. Checked is
    ''' read through late binding on the sender object.
    ''' </summary>
    Private Sub optGroupAC_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optGroupAC.CheckedChanged
        If sender.Checked Then
            ' Choosing activity groups shows the group-range pair and hides the single-activity
            ' pair, so only one range is visible at a time.
            If optGroupAC.Checked = True Then
                cmbACGPFrom.Visible = True
                cmbACGPTo.Visible = True
                cmbACFrom.Visible = False
                cmbACto.Visible = False
            Else
                cmbACGPFrom.Visible = False
                cmbACGPTo.Visible = False
                cmbACFrom.Visible = True
                cmbACto.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selecting a From/To activity range shows the single-activity drop-downs and hides the group
    ''' drop-downs.
    ''' </summary>
    Private Sub optFromAC_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optFromAC.CheckedChanged
        If sender.Checked Then
            If optFromAC.Checked = True Then
                cmbACGPFrom.Visible = False
                cmbACGPTo.Visible = False
                cmbACFrom.Visible = True
                cmbACto.Visible = True
            Else
                cmbACGPFrom.Visible = True
                cmbACGPTo.Visible = True
                cmbACFrom.Visible = False
                cmbACto.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selecting all activities gives the same visibility as the From/To option: the
    ''' single-activity pair is shown and the group pair is hidden.
    ''' </summary>
    Private Sub OptAllAC_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptAllAC.CheckedChanged
        If sender.Checked Then
            If OptAllAC.Checked = True Then
                cmbACGPFrom.Visible = False
                cmbACGPTo.Visible = False
                cmbACFrom.Visible = True
                cmbACto.Visible = True
            Else
                cmbACGPFrom.Visible = True
                cmbACGPTo.Visible = True
                cmbACFrom.Visible = False
                cmbACto.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selecting all expenses shows the single-expense From/To drop-downs and hides the
    ''' expense-group pair. The guard on sender.Checked has the same purpose as in the activity
    ''' handlers.
    ''' </summary>
    Private Sub optAllExp_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optAllExp.CheckedChanged
        If sender.Checked Then
            If optAllExp.Checked = True Then
                CmbExpFrom.Visible = True
                cmbGpExpFrom.Visible = False
                CmbGroupExpTO.Visible = False
                CmbExpTO.Visible = True
            Else
                CmbExpFrom.Visible = False
                cmbGpExpFrom.Visible = True
                CmbGroupExpTO.Visible = True
                CmbExpTO.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selecting a From/To expense range gives the same layout as all expenses: single items are
    ''' shown and groups are hidden.
    ''' </summary>
    Private Sub OptFromEx_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptFromEx.CheckedChanged
        If sender.Checked Then
            If OptFromEx.Checked = True Then
                CmbExpFrom.Visible = True
                cmbGpExpFrom.Visible = False
                CmbGroupExpTO.Visible = False
                CmbExpTO.Visible = True
            Else
                CmbExpFrom.Visible = False
                cmbGpExpFrom.Visible = True
                CmbGroupExpTO.Visible = True
                CmbExpTO.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selecting expense groups swaps the pairs, showing cmbGpExpFrom and CmbGroupExpTO and hiding
    ''' the single-expense drop-downs.
    ''' </summary>
    Private Sub OptGroupExp_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptGroupExp.CheckedChanged
        If sender.Checked Then
            If OptGroupExp.Checked = True Then
                CmbExpFrom.Visible = False
                cmbGpExpFrom.Visible = True
                CmbGroupExpTO.Visible = True
                CmbExpTO.Visible = False
            Else
                CmbExpFrom.Visible = True
                cmbGpExpFrom.Visible = False
                CmbGroupExpTO.Visible = False
                CmbExpTO.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selecting all employees shows the single-employee pair and hides the employee-group pair.
    ''' </summary>
    Private Sub OptAllEmp_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptAllEmp.CheckedChanged
        If sender.Checked Then
            If OptAllEmp.Checked = True Then
                cmbEmpGPFrom.Visible = False
                cmbEmpGPTo.Visible = False
                cmbEmpFrom.Visible = True
                cmbEmpto.Visible = True
            Else
                cmbEmpGPFrom.Visible = True
                cmbEmpGPTo.Visible = True
                cmbEmpFrom.Visible = False
                cmbEmpto.Visible = False
            End If
        End If
    End Sub

    Private Sub optEmpFrom_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optEmpFrom.CheckedChanged
        If sender.Checked Then
            If OptAllEmp.Checked = True Then
                cmbEmpGPFrom.Visible = True
                cmbEmpGPTo.Visible = True
                cmbEmpFrom.Visible = False
                cmbEmpto.Visible = False
            Else
                cmbEmpGPFrom.Visible = False
                cmbEmpGPTo.Visible = False
                cmbEmpFrom.Visible = True
                cmbEmpto.Visible = True
            End If
        End If
    End Sub

    Private Sub optGroupEmp_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optGroupEmp.CheckedChanged
        If sender.Checked Then
            If OptAllEmp.Checked = True Then
                cmbEmpGPFrom.Visible = False
                cmbEmpGPTo.Visible = False
                cmbEmpFrom.Visible = True
                cmbEmpto.Visible = True
            Else
                cmbEmpGPFrom.Visible = True
                cmbEmpGPTo.Visible = True
                cmbEmpFrom.Visible = False
                cmbEmpto.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selecting all projects shows the single-project pair and hides the project-group pair.
    ''' </summary>
    Private Sub optAllProject_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optAllProject.CheckedChanged
        If sender.Checked Then
            If optAllProject.Checked = True Then
                cmbProjectGPFrom.Visible = False
                cmbProjectGPTo.Visible = False
                cmbProjectFrom.Visible = True
                cmbProjectTo.Visible = True
                ' Choosing all projects also clears chkPMOnly, so that box is not left ticked
                ' after this option is picked.
                chkPMOnly.CheckState = CheckState.Unchecked
            Else
                cmbProjectGPFrom.Visible = True
                cmbProjectGPTo.Visible = True
                cmbProjectFrom.Visible = False
                cmbProjectTo.Visible = False

            End If
        End If
    End Sub

    Private Sub optFromProject_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optFromProject.CheckedChanged
        If sender.Checked Then
            If optFromProject.Checked = True Then
                cmbProjectGPFrom.Visible = False
                cmbProjectGPTo.Visible = False
                cmbProjectFrom.Visible = True
                cmbProjectTo.Visible = True
                ' The From/To project option also clears chkPMOnly when it becomes selected.
                chkPMOnly.CheckState = CheckState.Unchecked
            Else
                cmbProjectGPFrom.Visible = False
                cmbProjectGPTo.Visible = False
                cmbProjectFrom.Visible = True
                cmbProjectTo.Visible = True

            End If
        End If
    End Sub

    Private Sub optGroupProj_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optGroupProj.CheckedChanged
        If sender.Checked Then
            If optFromProject.Checked = True Then
                cmbProjectGPFrom.Visible = True
                cmbProjectGPTo.Visible = True
                cmbProjectFrom.Visible = False
                cmbProjectTo.Visible = False
                chkPMOnly.CheckState = CheckState.Unchecked
            Else
                cmbProjectGPFrom.Visible = True
                cmbProjectGPTo.Visible = True
                cmbProjectFrom.Visible = False
                cmbProjectTo.Visible = False

            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs when the drop-down's data is bound. The column keys must match the bound column names
    ''' exactly, or the lookup in the band fails.
    ''' </summary>
    Private Sub CmbExpFrom_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles CmbExpFrom.InitializeLayout
        gp_SetColorScheme(sender, False, False, True, True, 10)
        ' Band 0 is the top-level list of the drop-down. Widths are in pixels, so ID plus
        ' description gives a 320-pixel-wide list.
        With e.Layout.Bands(0)
            .Columns("ExpID").Header.Caption = "ID"
            .Columns("ExpID").Width = 100
            .Columns("ExpDescription").Header.Caption = "Description"
            .Columns("ExpDescription").Width = 220
        End With
        ' fp_SetGridlayout receives the same event arguments after the captions and widths are set
        ' here.
        fp_SetGridlayout(e)
    End Sub

    ''' <summary>
    ''' Mirrors CmbExpFrom's layout, so the From and To expense lists look the same.
    ''' </summary>
    Private Sub CmbExpTO_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles CmbExpTO.InitializeLayout
        gp_SetColorScheme(sender, False, False, True, True, 10)
        With e.Layout.Bands(0)
            .Columns("ExpID").Header.Caption = "ID"
            .Columns("ExpID").Width = 100
            .Columns("ExpDescription").Header.Caption = "Description"
            .Columns("ExpDescription").Width = 220
        End With
        fp_SetGridlayout(e)
    End Sub

    ''' <summary>
    ''' Shows five employee columns, 430 pixels wide in total. IsSub is drawn as a check box with a
    ''' centred header.
    ''' </summary>
    Private Sub cmbEmpFrom_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles cmbEmpFrom.InitializeLayout
        gp_SetColorScheme(sender, False, False, True, True, 10)
        With e.Layout.Bands(0)
            .Columns("EmployeeID").Header.Caption = "ID"
            .Columns("EmployeeID").Width = 100
            .Columns("EmpFName").Header.Caption = "First Name"
            .Columns("EmpFName").Width = 90
            .Columns("EmpLName").Header.Caption = "Last Name"
            .Columns("EmpLName").Width = 90
            .Columns("EmpTitle").Header.Caption = "Title"
            .Columns("EmpTitle").Width = 90
            .Columns("IsSub").Header.Caption = "IsSub"
            .Columns("IsSub").Width = 60
            .Columns("IsSub").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
            .Columns("IsSub").Header.Appearance.TextHAlign = Infragistics.Win.HAlign.Center
        End With
        fp_SetGridlayout(e)
    End Sub

    ''' <summary>
    ''' Mirrors cmbEmpFrom's layout, so the two employee range lists match column for column.
    ''' </summary>
    Private Sub cmbEmpto_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles cmbEmpto.InitializeLayout
        gp_SetColorScheme(sender, False, False, True, True, 10)
        With e.Layout.Bands(0)
            .Columns("EmployeeID").Header.Caption = "ID"
            .Columns("EmployeeID").Width = 100
            .Columns("EmpFName").Header.Caption = "First Name"
            .Columns("EmpFName").Width = 90
            .Columns("EmpLName").Header.Caption = "Last Name"
            .Columns("EmpLName").Width = 90
            .Columns("EmpTitle").Header.Caption = "Title"
            .Columns("EmpTitle").Width = 90
            .Columns("IsSub").Header.Caption = "IsSub"
            .Columns("IsSub").Width = 60
            .Columns("IsSub").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
            .Columns("IsSub").Header.Appearance.TextHAlign = Infragistics.Win.HAlign.Center
        End With
        fp_SetGridlayout(e)
    End Sub

    ''' <summary>
    ''' Sets the project list to an ID column and a name column, using the same 100 and 220 pixel
    ''' widths as the other single-item lists.
    ''' </summary>
    Private Sub cmbProjectFrom_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles cmbProjectFrom.InitializeLayout
        gp_SetColorScheme(sender, False, False, True, True, 10)
        With e.Layout.Bands(0)
            .Columns("ProjectID").Header.Caption = "ID"
            .Columns("ProjectID").Width = 100
            .Columns("ProjectName").Header.Caption = "Project Name"
            .Columns("ProjectName").Width = 220
        End With
        fp_SetGridlayout(e)
    End Sub

    ''' <summary>
    ''' Mirrors cmbProjectFrom's layout for the upper end of the project range.
    ''' </summary>
    Private Sub cmbProjectTo_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles cmbProjectTo.InitializeLayout
        gp_SetColorScheme(sender, False, False, True, True, 10)
        With e.Layout.Bands(0)
            .Columns("ProjectID").Header.Caption = "ID"
            .Columns("ProjectID").Width = 100
            .Columns("ProjectName").Header.Caption = "Project Name"
            .Columns("ProjectName").Width = 220
        End With
        fp_SetGridlayout(e)
    End Sub

    ''' <summary>
    ''' Sets the activity list to an ID column and a description column, then applies the shared
    ''' grid layout.
    ''' </summary>
    Private Sub cmbACFrom_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles cmbACFrom.InitializeLayout
        gp_SetColorScheme(sender, False, False, True, True, 10)
        With e.Layout.Bands(0)
            .Columns("ActivityID").Header.Caption = "ID"
            .Columns("ActivityID").Width = 100
            .Columns("ActivityDescription").Header.Caption = "Description"
            .Columns("ActivityDescription").Width = 220
        End With
        fp_SetGridlayout(e)
    End Sub

    ''' <summary>
    ''' Mirrors cmbACFrom's layout for the upper end of the activity range.
    ''' </summary>
    Private Sub cmbACto_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles cmbACto.InitializeLayout
        gp_SetColorScheme(sender, False, False, True, True, 10)
        With e.Layout.Bands(0)
            .Columns("ActivityID").Header.Caption = "ID"
            .Columns("ActivityID").Width = 100
            .Columns("ActivityDescription").Header.Caption = "Description"
            .Columns("ActivityDescription").Width = 220
        End With
        fp_SetGridlayout(e)
    End Sub

    ''' <summary>
    ''' Activity-group layout. Unlike the single-item drop-downs, this handler does not call
    ''' fp_SetGridlayout, so only the colour scheme and the captions and widths set here apply.
    ''' </summary>
    Private Sub cmbACGPFrom_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles cmbACGPFrom.InitializeLayout
        gp_SetColorScheme(sender, False, False, True, True, 10)
        With e.Layout.Bands(0)
            .Columns("AGID").Header.Caption = "ID"
            .Columns("AGID").Width = 100
            .Columns("AGDesc").Header.Caption = "Description"
            .Columns("AGDesc").Width = 220
        End With
    End Sub

    ''' <summary>
    ''' Mirrors cmbACGPFrom, and it also leaves out the fp_SetGridlayout call.
    ''' </summary>
    Private Sub cmbACGPTo_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles cmbACGPTo.InitializeLayout
        gp_SetColorScheme(sender, False, False, True, True, 10)
        With e.Layout.Bands(0)
            .Columns("AGID").Header.Caption = "ID"
            .Columns("AGID").Width = 100
            .Columns("AGDesc").Header.Caption = "Description"
            .Columns("AGDesc").Width = 220
        End With
    End Sub

    ''' <summary>
    ''' The expense-group drop-downs read XGID and XGName. Unlike the other group drop-downs, they
    ''' do call fp_SetGridlayout.
    ''' </summary>
    Private Sub cmbGpExpFrom_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles cmbGpExpFrom.InitializeLayout
        gp_SetColorScheme(sender, False, False, True, True, 10)
        With e.Layout.Bands(0)
            .Columns("XGID").Header.Caption = "ID"
            .Columns("XGID").Width = 100
            .Columns("XGName").Header.Caption = "Description"
            .Columns("XGName").Width = 220
        End With
        fp_SetGridlayout(e)
    End Sub

    ''' <summary>
    ''' Mirrors cmbGpExpFrom's layout for the upper end of the expense-group range.
    ''' </summary>
    Private Sub CmbGroupExpTO_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles CmbGroupExpTO.InitializeLayout
        gp_SetColorScheme(sender, False, False, True, True, 10)
        With e.Layout.Bands(0)
            .Columns("XGID").Header.Caption = "ID"
            .Columns("XGID").Width = 100
            .Columns("XGName").Header.Caption = "Description"
            .Columns("XGName").Width = 220
        End With
        fp_SetGridlayout(e)
    End Sub

    ''' <summary>
    ''' Employee-group layout, using EGID and EGName. Like the activity-group drop-downs, it skips
    ''' fp_SetGridlayout.
    ''' </summary>
    Private Sub cmbEmpGPFrom_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles cmbEmpGPFrom.InitializeLayout
        gp_SetColorScheme(sender, False, False, True, True, 10)
        With e.Layout.Bands(0)
            .Columns("EGID").Header.Caption = "ID"
            .Columns("EGID").Width = 100
            .Columns("EGName").Header.Caption = "Description"
            .Columns("EGName").Width = 220
        End With
    End Sub

    ''' <summary>
    ''' Mirrors cmbEmpGPFrom's layout for the upper end of the employee-group range.
    ''' </summary>
    Private Sub cmbEmpGPTo_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles cmbEmpGPTo.InitializeLayout
        gp_SetColorScheme(sender, False, False, True, True, 10)
        With e.Layout.Bands(0)
            .Columns("EGID").Header.Caption = "ID"
            .Columns("EGID").Width = 100
            .Columns("EGName").Header.Caption = "Description"
            .Columns("EGName").Width = 220
        End With
    End Sub

    ''' <summary>
    ''' Project-group layout, using PGID and PGName, without the fp_SetGridlayout call.
    ''' </summary>
    Private Sub cmbProjectGPFrom_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles cmbProjectGPFrom.InitializeLayout
        gp_SetColorScheme(sender, False, False, True, True, 10)
        With e.Layout.Bands(0)
            .Columns("PGID").Header.Caption = "ID"
            .Columns("PGID").Width = 100
            .Columns("PGName").Header.Caption = "Description"
            .Columns("PGName").Width = 220
        End With
    End Sub

    ''' <summary>
    ''' Mirrors cmbProjectGPFrom's layout for the upper end of the project-group range.
    ''' </summary>
    Private Sub cmbProjectGPTo_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles cmbProjectGPTo.InitializeLayout
        gp_SetColorScheme(sender, False, False, True, True, 10)
        With e.Layout.Bands(0)
            .Columns("PGID").Header.Caption = "ID"
            .Columns("PGID").Width = 100
            .Columns("PGName").Header.Caption = "Description"
            .Columns("PGName").Width = 220
        End With
    End Sub

    ''' <summary>
    ''' Forwards the key event and its own drop-down to gp_ddkeyup with True. On Error Resume Next
    ''' swallows any error raised there, so typing in the box carries on.
    ''' </summary>
    Private Sub cmbEmpto_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbEmpto.KeyUp
        On Error Resume Next
        gp_ddkeyup(e, cmbEmpto, True)
    End Sub

    ''' <summary>
    ''' Same forwarding for the lower end of the employee range.
    ''' </summary>
    Private Sub cmbEmpFrom_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbEmpFrom.KeyUp
        On Error Resume Next
        gp_ddkeyup(e, cmbEmpFrom, True)
    End Sub

    ''' <summary>
    ''' Same forwarding for the employee-group From drop-down.
    ''' </summary>
    Private Sub cmbEmpGPFrom_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbEmpGPFrom.KeyUp
        On Error Resume Next
        gp_ddkeyup(e, cmbEmpGPFrom, True)
    End Sub

    ''' <summary>
    ''' Same forwarding for the employee-group To drop-down.
    ''' </summary>
    Private Sub cmbEmpGPTo_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbEmpGPTo.KeyUp
        On Error Resume Next
        gp_ddkeyup(e, cmbEmpGPTo, True)
    End Sub

    ''' <summary>
    ''' Same forwarding for the activity-group From drop-down. Only the employee and activity
    ''' drop-downs listed here get a KeyUp handler in this part of the form.
    ''' </summary>
    Private Sub cmbACGPFrom_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbACGPFrom.KeyUp
        On Error Resume Next
        gp_ddkeyup(e, cmbACGPFrom, True)
    End Sub

    ''' <summary>
    ''' Same forwarding for the activity-group To drop-down, with errors suppressed in the same way.
    ''' </summary>
    Private Sub cmbACGPTo_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbACGPTo.KeyUp
        On Error Resume Next
        gp_ddkeyup(e, cmbACGPTo, True)
    End Sub

End Class
