Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports BQTimeLock90Net

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    Private fb_IsConnected As Boolean
    Private fb_IsTimerRunning As Boolean


    ''' <summary>
    ''' Created with the form, so it is never Nothing but starts with no tables.
    ''' </summary>
    Public dsGeneral As New DataSet
    Private RAPI As Boolean
    Public fi_ProjSkipEval As Boolean
    Public fi_ProjSkipELEval As Boolean

    'Tax Variables
    Public fd_Tax1_Rate As Double = 0
    Public fd_Tax2_Rate As Double = 0
    Public fd_Tax3_Rate As Double = 0
    Public fd_TETaxFlag As Double = 0
    Public fd_Tax1_RateExp As Double = 0
    Public fd_Tax2_RateExp As Double = 0
    Public fd_Tax3_RateExp As Double = 0
    ''' <summary>
    ''' The fields without an initializer also start at 0, because that is the Double default.
    ''' </summary>
    Public fd_LaborAmount As Double
    Public fd_TotalSpend As Double
    Public fd_AC_MinHours As Double = 0

    Public fi_IsinSysTray As Short ' 0-Not in SysTray; 1-SysTray Full; 2-SysTray Simple; 3-Close Program

    Public fs_chgAmt As String

    Public frmWiz As FrmStartUp

    'SysTray variables
    Private Shared WM_QUERYENDSESSION As Integer = &H11
    ''' <summary>
    ''' Shared and starts False, so it keeps its value even when DefInstance creates a new form.
    ''' </summary>
    Private Shared systemShutdown As Boolean = False

    Private Shared m_vb6FormDefInstance As frmMain
    Private Shared m_InitializingDefInstance As Boolean
    ''' <summary>
    ''' Shared single-instance accessor. It creates the form on first use and again whenever the
    ''' previous instance has been disposed. A closed form is disposed, so the next call returns a
    ''' fresh form with all fields reset.
    ''' </summary>
    Public Shared Property DefInstance() As frmMain
        Get
            ' A disposed form cannot be shown again, so it is replaced rather than returned.
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                ' The flag stays True only while the constructor runs, and that includes the whole
                ' time the wizard is open.
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New frmMain()
                m_InitializingDefInstance = False
            End If
            ' Assigning to the property name inside Get sets the return value; it does not call
            ' Set.
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As frmMain)
            ' Replaces the shared instance directly and skips the disposed check, so the caller
            ' decides which form later calls receive.
            m_vb6FormDefInstance = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        ' A missing registry value reads as "0", so the wizard runs unless Load_Wizard has been
        ' set to something else.
        If (Declares.gf_GetRegSetting("CE08", "GENERAL", "Load_Wizard", "0", False) = "0") Then
            ' Application.Run blocks until the wizard form closes, so this happens before any
            ' control below exists. Starting a second message loop on a thread that already runs
            ' one throws, so there the wizard is shown as a dialog instead.
            If Application.MessageLoop Then FrmStartUp.DefInstance().ShowDialog() Else Application.Run(FrmStartUp.DefInstance())
        End If

        '__________________Will execute Front End as Child of Wizard if Touch id doesnt exist------

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' This runs after the wizard loop has ended, so frmWiz holds a FrmStartUp created here and
        ' only needs to exist, not be shown.
        If frmWiz Is Nothing Then
            frmWiz = New FrmStartUp
        End If

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose; during finalization only
        ' the base class cleans up.
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents chkRemPwd As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents chkValidateTE As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoLoad As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents chkUseRules As System.Windows.Forms.CheckBox
    Friend WithEvents chkDeleteTE As System.Windows.Forms.CheckBox
    Friend WithEvents chkFlagTE As System.Windows.Forms.CheckBox
    Friend WithEvents frmrules As System.Windows.Forms.GroupBox
    Friend WithEvents chkAutoSync As CheckBox
End Class
