' Stand-in for BQUserManagment90, the user management library of the program (compiled into the
' program as source, because it takes the program's OleDbConnection). It holds only the members
' the program calls: frmUserManagment, a small dialog that lists the employees of the desktop
' database and makes them CE users with a password, and clsUserManagment.
' A CE user is a WebUsers row (EmployeeID, Misc1 = product code + version + "E", e.g. "CE08E");
' the password is the part before the first "|" of the user's SecurityTable row for module 0,
' encrypted with the program's gf_crypt, as the program's login checks read it back.
Imports System.Data.OleDb

Namespace Global.BQUserManagment90

    Public Class frmUserManagment
        Inherits System.Windows.Forms.Form

        Public connectionString As String
        Public gs_prodVersion As String
        Public gsHelpFilePath As String
        Public gsDwData As Integer
        Public gs_ProdCode As String

        Private WithEvents lvwEmployees As New ListView
        Private WithEvents txtUserPwd As New TextBox
        Private WithEvents cmdAssign As New Button
        Private WithEvents cmdRemove As New Button
        Private WithEvents cmdClose As New Button
        Private fcn_Desktop As OleDbConnection

        Public Sub New()
            Dim lbl_Pwd As New Label
            Text = "User Management"
            ClientSize = New Size(420, 330)
            StartPosition = FormStartPosition.CenterParent
            lvwEmployees.SetBounds(10, 10, 400, 240)
            lvwEmployees.View = View.Details
            lvwEmployees.FullRowSelect = True
            lvwEmployees.MultiSelect = False
            lvwEmployees.Columns.Add("Employee ID", 110)
            lvwEmployees.Columns.Add("Name", 200)
            lvwEmployees.Columns.Add("CE User", 70)
            lbl_Pwd.SetBounds(10, 262, 70, 20)
            lbl_Pwd.Text = "Password:"
            txtUserPwd.SetBounds(80, 260, 130, 20)
            txtUserPwd.PasswordChar = "*"c
            cmdAssign.SetBounds(220, 258, 90, 24)
            cmdAssign.Text = "&Assign"
            cmdRemove.SetBounds(320, 258, 90, 24)
            cmdRemove.Text = "&Remove"
            cmdClose.SetBounds(320, 296, 90, 24)
            cmdClose.Text = "&Close"
            cmdClose.DialogResult = DialogResult.Cancel
            CancelButton = cmdClose
            Controls.AddRange(New Control() {lvwEmployees, lbl_Pwd, txtUserPwd, cmdAssign, cmdRemove, cmdClose})
        End Sub

        Private ReadOnly Property fs_Misc1() As String
            Get
                Return gs_ProdCode & gs_prodVersion & "E"
            End Get
        End Property

        Private Sub frmUserManagment_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            Try
                fcn_Desktop = New OleDbConnection(connectionString)
                fcn_Desktop.Open()
                fp_FillList()
            Catch ex As Exception
                MessageBox.Show(ex.Message, "User Management", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        Private Sub frmUserManagment_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
            If Not fcn_Desktop Is Nothing Then fcn_Desktop.Close()
        End Sub

        Private Sub fp_FillList()
            Dim lcmd_Select As New OleDbCommand("SELECT Employee.EmployeeID, EmpFName, EmpLName, WebUsers.EmployeeID AS CEUser " & _
                "FROM Employee LEFT JOIN WebUsers ON (Employee.EmployeeID = WebUsers.EmployeeID AND WebUsers.Misc1 = ?) " & _
                "ORDER BY Employee.EmployeeID;", fcn_Desktop)
            lcmd_Select.Parameters.AddWithValue("@Misc1", fs_Misc1)
            Dim lrdr_Employees As OleDbDataReader = lcmd_Select.ExecuteReader()
            lvwEmployees.Items.Clear()
            While lrdr_Employees.Read()
                Dim litm_Employee As ListViewItem = lvwEmployees.Items.Add(lrdr_Employees("EmployeeID") & "")
                litm_Employee.SubItems.Add(Trim(lrdr_Employees("EmpFName") & " " & lrdr_Employees("EmpLName")))
                litm_Employee.SubItems.Add(IIf(IsDBNull(lrdr_Employees("CEUser")), "", "Yes"))
            End While
            lrdr_Employees.Close()
            lcmd_Select.Dispose()
        End Sub

        Private Function fp_Execute(ByVal ps_SQL As String, ByVal ParamArray pValues() As Object) As Object
            Dim lcmd_Command As New OleDbCommand(ps_SQL, fcn_Desktop)
            For Each lo_Value As Object In pValues
                lcmd_Command.Parameters.AddWithValue("?", lo_Value)
            Next
            If ps_SQL.StartsWith("SELECT") Then fp_Execute = lcmd_Command.ExecuteScalar() Else fp_Execute = lcmd_Command.ExecuteNonQuery()
            lcmd_Command.Dispose()
        End Function

        Private Sub cmdAssign_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAssign.Click
            Dim ls_EmployeeID, ls_Settings As String
            Dim lo_Settings As Object
            If lvwEmployees.SelectedItems.Count = 0 Or Trim(txtUserPwd.Text) = "" Then
                MessageBox.Show("Select an employee and enter a password.", "User Management")
                Exit Sub
            End If
            Try
                ls_EmployeeID = lvwEmployees.SelectedItems(0).Text
                fp_Execute("DELETE FROM WebUsers WHERE EmployeeID = ? AND Misc1 = ?;", ls_EmployeeID, fs_Misc1)
                fp_Execute("INSERT INTO WebUsers (EmployeeID, Misc1) VALUES (?, ?);", ls_EmployeeID, fs_Misc1)
                lo_Settings = fp_Execute("SELECT Settings FROM SecurityTable WHERE ModuleID = 0 AND EmployeeID = ?;", ls_EmployeeID)
                ls_Settings = "|0"
                If Not (lo_Settings Is Nothing OrElse IsDBNull(lo_Settings)) AndAlso InStr(lo_Settings, "|") > 0 Then
                    ls_Settings = Mid(lo_Settings, InStr(lo_Settings, "|"))
                End If
                fp_Execute("DELETE FROM SecurityTable WHERE ModuleID = 0 AND EmployeeID = ?;", ls_EmployeeID)
                fp_Execute("INSERT INTO SecurityTable (EmployeeID, ModuleID, Settings) VALUES (?, 0, ?);", ls_EmployeeID, Global.BillQuickCE2008.mblGProc.DoEncrypt(Trim(txtUserPwd.Text)) & ls_Settings)
                txtUserPwd.Text = ""
                fp_FillList()
            Catch ex As Exception
                MessageBox.Show(ex.Message, "User Management", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        Private Sub cmdRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRemove.Click
            If lvwEmployees.SelectedItems.Count = 0 Then Exit Sub
            Try
                fp_Execute("DELETE FROM WebUsers WHERE EmployeeID = ? AND Misc1 = ?;", lvwEmployees.SelectedItems(0).Text, fs_Misc1)
                fp_FillList()
            Catch ex As Exception
                MessageBox.Show(ex.Message, "User Management", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

    End Class

    Public Class clsUserManagment
        Private ms_AppKey, ms_ConnectString As String
        Private mcn_Connection As OleDbConnection

        Public Sub New(ByVal AppKey As String, ByVal ConnectString As String, ByVal Connection As OleDbConnection)
            ms_AppKey = AppKey
            ms_ConnectString = ConnectString
            mcn_Connection = Connection
        End Sub
    End Class

End Namespace
