' Declares the controls of the main form's window as fields of this partial class: combo boxes,
' buttons, text boxes, labels, link labels, check boxes, menu items, radio buttons and tab pages.
' Every field is declared WithEvents, so whenever a control is assigned to a field, any method of
' the class with a matching Handles clause is attached to that control's events, and it is
' detached from the control the field held before.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' UltraCombo is the Infragistics drop-down that lists its items as grid rows rather than as a
    ''' plain list.
    ''' </summary>
    Friend WithEvents cmbProjectFrom As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents lblAbout As System.Windows.Forms.LinkLabel
    ''' <summary>
    ''' These are Public, unlike the Friend fields, so code outside this assembly can also reach
    ''' them.
    ''' </summary>
    Public WithEvents cmdBrowse As System.Windows.Forms.Button
    Public WithEvents txtDataPath As System.Windows.Forms.TextBox
    Public WithEvents cmbDatabase As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Public WithEvents cmdLogin As System.Windows.Forms.Button
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents txtAdmin As System.Windows.Forms.TextBox
    Public WithEvents Label5 As System.Windows.Forms.Label
    ''' <summary>
    ''' When a radio button is checked, Windows Forms clears the others that share its parent
    ''' container, so which of these twelve exclude each other depends on where each one is placed.
    ''' </summary>
    Public WithEvents optGroupEmp As System.Windows.Forms.RadioButton
    Public WithEvents optEmpFrom As System.Windows.Forms.RadioButton
    Public WithEvents OptAllEmp As System.Windows.Forms.RadioButton
    Public WithEvents optGroupAC As System.Windows.Forms.RadioButton
    Public WithEvents optFromAC As System.Windows.Forms.RadioButton
    Public WithEvents OptAllAC As System.Windows.Forms.RadioButton
    Public WithEvents OptFromEx As System.Windows.Forms.RadioButton
    Public WithEvents optAllExp As System.Windows.Forms.RadioButton
    Public WithEvents OptGroupExp As System.Windows.Forms.RadioButton
    Public WithEvents optFromProject As System.Windows.Forms.RadioButton
    Public WithEvents optAllProject As System.Windows.Forms.RadioButton
    Public WithEvents optGroupProj As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' The shared controls page holds controls that appear on every tab of TabControl1, while each
    ''' page control holds the content of a single tab.
    ''' </summary>
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl2 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents TabControl1 As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents chkSyncTEFromD2PC As System.Windows.Forms.CheckBox
    Friend WithEvents chkSyncEEFromD2PC As System.Windows.Forms.CheckBox
    Public WithEvents chkUseWinAuth As System.Windows.Forms.CheckBox
    Friend WithEvents lblRegister As System.Windows.Forms.LinkLabel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents txtSupPassword As System.Windows.Forms.TextBox
    Friend WithEvents lnkLatestUpdate As System.Windows.Forms.LinkLabel
End Class
