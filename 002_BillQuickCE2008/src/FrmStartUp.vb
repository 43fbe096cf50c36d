' A Windows Forms form whose controls include radio-button choices between a SQL Server and an
' Access database, text boxes for company, user and key details, and eight tab pages driven by an
' Infragistics toolbar. The constructor has to call InitializeComponent before it touches any
' control, because every control field here stays Nothing until then. After that it disables the
' Finish and Previous toolbar tools, shows label A, bolds the welcome label, and restores three
' database-selection options from stored settings through gf_GetRegSetting. Dispose releases the
' designer's component container and then hands off to the base form.
Partial Public Class FrmStartUp
    Inherits System.Windows.Forms.Form

    Private populate As Boolean
    Private dataChangecancel As Boolean
    ''' <summary>
    ''' Because these fields are declared WithEvents, any handler in the partial class that uses a
    ''' Handles clause binds automatically to whatever control the field holds. Assigning a new
    ''' control to the field moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkSQLServer As System.Windows.Forms.RadioButton
    Friend WithEvents optOpenAccess As System.Windows.Forms.RadioButton
    Private blnDb_Version As Boolean

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents Label9 As System.Windows.Forms.Label
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents _LblHeading_8 As System.Windows.Forms.Label
    Public WithEvents _lblStep_8 As System.Windows.Forms.Label
    Public WithEvents TxtRegistKey As System.Windows.Forms.TextBox
    Public WithEvents Label35 As System.Windows.Forms.Label
    Public WithEvents Label34 As System.Windows.Forms.Label
    Public WithEvents Label31 As System.Windows.Forms.Label
    Public WithEvents Label32 As System.Windows.Forms.Label
    Public WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Public WithEvents txtCoName As System.Windows.Forms.TextBox
    Public WithEvents _LblHeading_0 As System.Windows.Forms.Label
    Public WithEvents _LblPrompt_0 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents GrpSQL As System.Windows.Forms.GroupBox
    Friend WithEvents GrpAccess As System.Windows.Forms.GroupBox
    Friend WithEvents cmdbrowse As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtServerName As System.Windows.Forms.ComboBox
    Friend WithEvents cmbDatabase As System.Windows.Forms.ComboBox
    Friend WithEvents txtDataPath As System.Windows.Forms.TextBox
    Public WithEvents txtLicKey As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents cmdMoveToE As System.Windows.Forms.Button
    Friend WithEvents cmdUpdateUsers As System.Windows.Forms.Button
    Friend WithEvents CmdMovetoWU As System.Windows.Forms.Button
    Friend WithEvents GroupBox11 As System.Windows.Forms.GroupBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtAdmin As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtPasswordAdmin As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents cmbCEUsers As System.Windows.Forms.ComboBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents ChkDetectDatabase As System.Windows.Forms.CheckBox
    Friend WithEvents txtPassID As System.Windows.Forms.TextBox
    ''' <summary>
    ''' There are eight page controls here, one per tab of tabStartupWiz. They become usable only
    ''' after InitializeComponent has created them and added them to the tab control.
    ''' </summary>
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl2 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl3 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl4 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl5 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl6 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl7 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl8 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    ''' <summary>
    ''' The constructor looks up this toolbar manager's tools by string key. Each key used there
    ''' must match a tool that InitializeComponent registered.
    ''' </summary>
    Friend WithEvents TB As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents FrmStartUp_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents _FrmStartUp_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _FrmStartUp_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _FrmStartUp_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _FrmStartUp_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents A As System.Windows.Forms.Label
    Friend WithEvents lblWelcome As System.Windows.Forms.Label
    Friend WithEvents lblCoName As System.Windows.Forms.Label
    Friend WithEvents lblLR As System.Windows.Forms.Label
    Friend WithEvents lblFinish As System.Windows.Forms.Label
    Friend WithEvents B As System.Windows.Forms.Label
    Friend WithEvents C As System.Windows.Forms.Label
    Friend WithEvents D As System.Windows.Forms.Label
    Friend WithEvents E As System.Windows.Forms.Label
    Friend WithEvents F As System.Windows.Forms.Label
    Friend WithEvents G As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseType As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseName As System.Windows.Forms.Label
    Friend WithEvents lblLogin As System.Windows.Forms.Label
    Friend WithEvents cmdLogin As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblUserManagement As System.Windows.Forms.Label
    Friend WithEvents H As System.Windows.Forms.Label
    Friend WithEvents tabStartupWiz As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents btnLoginUM As System.Windows.Forms.Button

    Private Shared m_vb6FormDefInstance As FrmStartUp
    Private Shared m_InitializingDefInstance As Boolean

    ''' <summary>
    ''' The order of steps matters. InitializeComponent creates TB, the labels and the option
    ''' controls, so every statement after it relies on those objects already existing.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Finish and Previous start disabled, so the form opens with neither of those toolbar
        ' actions available. Code elsewhere must enable them again.
        TB.Tools("kFinish").SharedProps.Enabled = False
        TB.Tools("kPrevious").SharedProps.Enabled = False

        A.Visible = True
        ' This replaces the designer's font with 8.5-point bold Arial, with the size measured in
        ' points. The final argument is the GDI character-set byte that the Font constructor
        ' requires.
        lblWelcome.Font = New System.Drawing.Font("Arial", 8.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))

        'Add any initialization after the InitializeComponent() call

        ChkDetectDatabase.CheckState = gf_GetRegSetting("CE08", "GENERAL", "DetectDatabaseAutomatically", "1", False)
        ' These two lines read settings under the same two section names as the check-box line
        ' above. Checked is a Boolean while the fallback arguments are the strings "False" and
        ' "True", so the value passed in is converted to Boolean when it is assigned. If both
        ' radio buttons share a container, setting optOpenAccess last means it overrides
        ' chkSQLServer when both come back True.
        chkSQLServer.Checked = gf_GetRegSetting("CE08", "GENERAL", "optSQLServerChecked", "False", False)
        optOpenAccess.Checked = gf_GetRegSetting("CE08", "GENERAL", "optOpenAccessDB", "True", False)

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only when Dispose is called explicitly. It is False when called from
        ' finalization, and in that case the managed components must not be touched because they
        ' may already have been collected.
        If disposing Then
            ' The Nothing check covers forms where the designer never created the container, so
            ' Dispose does not fail on such a form.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base call runs in both cases, so the form's own window handle and child controls are
        ' released whether or not the component container existed.
        MyBase.Dispose(disposing)
    End Sub
End Class
