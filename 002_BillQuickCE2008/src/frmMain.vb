' Declares the controls of a Windows Forms window as Friend WithEvents fields, so any part of this
' partial class can bind handlers to them with Handles clauses. Most of the fields are
' Infragistics UltraCombo controls declared in From/To pairs, with labels, panels, check boxes, a
' tooltip and a notification-area icon with its menu. Each field stays Nothing until some code
' assigns it a control.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents chkSysTray As System.Windows.Forms.CheckBox
    Friend WithEvents chkDeleteEXp As System.Windows.Forms.CheckBox
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    ''' <summary>
    ''' NotifyIcon1 shows an icon in the taskbar notification area; assigning a new object to a
    ''' WithEvents field moves any Handles-bound handlers onto it.
    ''' </summary>
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    ''' <summary>
    ''' VB names ignore case, so cmbEmpto and cmbEmpTo name the same field.
    ''' </summary>
    Friend WithEvents cmbEmpto As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cmbEmpFrom As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cmbEmpGPFrom As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cmbEmpGPTo As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmbACGPFrom As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cmbACGPTo As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cmbACFrom As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cmbACto As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    ''' <summary>
    ''' Handles clauses must use these names as spelled, apart from letter case, so the group pair
    ''' is cmbGpExpFrom with CmbGroupExpTO.
    ''' </summary>
    Friend WithEvents CmbExpTO As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents CmbExpFrom As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cmbGpExpFrom As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents CmbGroupExpTO As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents chkInActProj As System.Windows.Forms.CheckBox
    Friend WithEvents chkPMOnly As System.Windows.Forms.CheckBox
    Friend WithEvents cmbProjectGPFrom As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cmbProjectTo As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cmbProjectGPTo As Infragistics.Win.UltraWinGrid.UltraCombo
End Class
