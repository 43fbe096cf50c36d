' Validates a database chosen on the startup form and the connection to it. It reads the version
' number from the Miscellaneous table, lists SQL Server catalogs that hold a BQSTable, and tests
' whether the server connection opens. The form's server, user, password, database combo and
' Windows-authentication box feed every connection string built here. isValidDB also stores its
' string in the shared gs_ConnectString and reopens the shared cnGlobal, the connection
' gf_checkversionst queries after calling gp_cnGlobal(True). A populate flag gates catalog
' listing: editing the server name clears it, and the database drop-down fills the list only while
' it is not True.
Imports System.IO
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports BQUserManagment90.CreateNewUser
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports BQTimeLock90Net.TimeLockRegLic
Imports System.Data.SqlTypes

Partial Public Class FrmStartUp
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"

    ''' <summary>
    ''' Its text goes into the connection string only when the Windows-authentication box is
    ''' unchecked.
    ''' </summary>
    Public WithEvents txtPassword As System.Windows.Forms.TextBox
    ''' <summary>
    ''' When checked, connection strings use Integrated Security = SSPI and carry no user ID or
    ''' password.
    ''' </summary>
    Public WithEvents chkUseWinAuth As System.Windows.Forms.CheckBox

#End Region

    ''' <summary>
    ''' Returns a Short: True, which converts to -1, only when Miscellaneous reports version 9.00,
    ''' and 0 in every other case, including handled errors; filetocheck appears only in messages.
    ''' </summary>
    Public Function gf_checkversionst(ByRef filetocheck As String) As Short
        Dim ls_VersionNum As String
        Dim ls_Message As String
        On Error GoTo Err_gf_checkversionst
        Dim lc_cmd As OleDbCommand = New OleDbCommand
        ' cnGlobal must be usable before the command below is bound to it.
        gp_cnGlobal(True)
        'keep the connection active 

        Dim lr_DataReader As OleDbDataReader

        With lc_cmd
            .Connection = cnGlobal
            .CommandType = CommandType.Text
            .CommandText = "SELECT Miscellaneous.VersionNum From Miscellaneous;"
            ' Create a OleDbDataReader and execute the SelectCommand.
            lr_DataReader = .ExecuteReader()
        End With
        ' With several rows the last row's value wins for both the local and the shared
        ' gs_VersionNum; with no rows ls_VersionNum stays Nothing, the Trim below raises an error,
        ' and the handler's generic message branch reports it.
        While lr_DataReader.Read()
            ls_VersionNum = lr_DataReader("versionNum")
            gs_VersionNum = lr_DataReader("versionNum")
        End While
        lr_DataReader.Close()
        lr_DataReader = Nothing
        lc_cmd.Dispose()
        lc_cmd = Nothing

        ls_Message = "BillQuick has detected that the data file: " & vbLf & vbLf
        ls_Message = ls_Message & filetocheck & vbLf & vbLf
        ls_Message = ls_Message & "needs to be updated to the current version. BillQuick " & vbLf
        ls_Message = ls_Message & "can not open this file unless the file is updated. " & vbLf
        ls_Message = ls_Message & vbLf
        ls_Message = ls_Message & "Would you like to update this file? " & vbLf
        ls_Message = ls_Message & vbLf & vbLf
        ' Trim lets a stored value such as " 9.00 " match. The listed older versions get a
        ' conversion message and leave the default result of 0, 9.00 returns at once, and anything
        ' else gets an incorrect-version message.
        Select Case ls_VersionNum.Trim
            Case "2.00", "2.01", "2.02", "2.03", "2.04", "2.06", "3.00", "4.00", "5.00", "6.00", "7.00", "8.00"
                MsgBox("Database indicates version number: " & ls_VersionNum.Trim & vbCrLf & _
                " You need to convert your Database file to BillQuick 2006 version." & vbCrLf & _
                " Please contact your Software vendor", MsgBoxStyle.Exclamation, "Unknown Version")
            Case "9.00"
                gf_checkversionst = True
                Exit Function
            Case Else
                gf_checkversionst = 0
                MsgBox("Database indicates incorrect version number: " & ls_VersionNum.Trim & _
                ". Please contact your Software vendor", MsgBoxStyle.Exclamation, "Unknown Version")
        End Select
        GoTo Exit_gf_checkversionst

' The result is forced to 0 first, then a message is picked by error number; each Resume to the
' exit label clears the active error before the function ends.
Err_gf_checkversionst:
        gf_checkversionst = 0
        If Err.Number = 3356 Then
            ls_Message = " An error was detected while trying to open the data file." & vbLf
            ls_Message = ls_Message & " Seems like the data file is open Exclusively by another user" & vbLf
            ls_Message = ls_Message & " Error reported by Data Engine is:" & vbLf
            ls_Message = ls_Message & ErrorToString(Err.Number)
            MsgBox(ls_Message, MsgBoxStyle.Exclamation, "WARNING")
            Resume Exit_gf_checkversionst
        End If

        If Err.Number = -2147467259 Then
            ls_Message = " BillQuick Can not locate your data file.." & vbLf
            ls_Message = ls_Message & " File Name: " & filetocheck & vbLf
            MsgBox(ls_Message, MsgBoxStyle.Exclamation, "WARNING")
            Resume Exit_gf_checkversionst
        End If
        If Err.Number = -2147217865 Then
            'File could not be found (possibly network path is invalid)
            Resume Exit_gf_checkversionst
        End If

        ' 3356 was handled above, so in practice this test only excludes 3024, which falls through
        ' without a message and keeps the 0 result.
        If Err.Number <> 3356 And Err.Number <> 3024 Then
            ls_Message = " BillQuick eTools Can not open your data file.." & vbLf
            ls_Message = ls_Message & " File Name: " & filetocheck & vbLf
            ls_Message = ls_Message & " Error reported by Data Engine is:" & vbLf
            ls_Message = ls_Message & ErrorToString(Err.Number) & vbLf
            MsgBox(ls_Message, MsgBoxStyle.Exclamation, "WARNING")
            Resume Exit_gf_checkversionst
        End If
Exit_gf_checkversionst:
        On Error Resume Next
    End Function

    ''' <summary>
    ''' Fills cmbDatabase with catalogs on the named server that contain a table called BQSTable,
    ''' skipping the named system and sample catalogs and any whose upper-cased name ends in ARK; it
    ''' does nothing unless both server name and user ID are filled in.
    ''' </summary>
    Private Sub fp_populateDBNames()
        Dim ls_CatalogName As String
        Dim lt_DBSchema As DataTable
        Dim lt_BQSTable As DataTable
        Dim li_LoopCtrl As Int16

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        If txtServerName.Text.Trim = "" Then
            Exit Sub
        End If

        If txtUserID.Text.Trim = "" Then
            Exit Sub
        End If
        Dim lc_cnSQLserver As OleDbConnection = New OleDbConnection
        ' From here on, errors do not jump; a failure is left in Err and checked once after Open.
        On Error Resume Next
        With lc_cnSQLserver

            ' With Windows authentication the Initial Catalog is left empty; SQL authentication
            ' uses whatever catalog is currently typed in the combo.
            If chkUseWinAuth.Checked Then
                .ConnectionString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text.Trim & _
                    ";Initial Catalog=" & _
                    ";Integrated Security = SSPI;"

            Else
                .ConnectionString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text & _
                ";Initial Catalog=" & cmbDatabase.Text.Trim & _
                ";User ID=" & txtUserID.Text.Trim & _
                ";Password=" & txtPassword.Text.Trim & _
                ""
            End If
            .Open()
        End With
        ' Any failure in the block above, such as an unknown server or a rejected login, leaves
        ' Err.Number nonzero; the routine then shows the number and description and returns before
        ' the list is cleared.
        If Err.Number Then
            System.Windows.Forms.Cursor.Current = Cursors.Default
            MsgBox("Error Occurred:" & Err.Number & Chr(13) & Chr(10) & Err.Description, MsgBoxStyle.Information, "Message")
            lc_cnSQLserver.Close()
            lc_cnSQLserver = Nothing
            Exit Sub
        End If

        ' ServerVersion is a string such as "08.00...", so this is a string comparison: "06.50..."
        ' sorts before "07" and is refused, while "08.00..." passes.
        If lc_cnSQLserver.ServerVersion < "07" Then
            System.Windows.Forms.Cursor.Current = Cursors.Default
            MsgBox("BillQuick requires server version 7.0 or better", MsgBoxStyle.Information, "Message")
            lc_cnSQLserver.Close()
            lc_cnSQLserver = Nothing
            Exit Sub
        End If

        ' A restriction array holding a single Nothing applies no filter, so every catalog the
        ' login can see is returned.
        lt_DBSchema = lc_cnSQLserver.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Catalogs, New Object() {Nothing})
        cmbDatabase.Items.Clear()
        For li_LoopCtrl = 0 To lt_DBSchema.Rows.Count - 1
            ls_CatalogName = lt_DBSchema.Rows(li_LoopCtrl)("CATALOG_NAME").ToString
            ls_CatalogName = ls_CatalogName.ToUpper
            ' Names were upper-cased just above, so "master" or "Northwind" are excluded as well
            ' as the upper-case spellings.
            If (ls_CatalogName.Substring(ls_CatalogName.Length - 3) <> "ARK") And (ls_CatalogName <> "MASTER") And _
                (ls_CatalogName <> "MSDB") And (ls_CatalogName <> "MODEL") And (ls_CatalogName <> "PUBS") And _
                (ls_CatalogName <> "NORTHWIND") Then
                ' Restrictions are catalog, schema, table name and table type; only catalog and
                ' table name are fixed, so a BQSTable in any schema qualifies the catalog.
                lt_BQSTable = lc_cnSQLserver.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, New Object() {ls_CatalogName, Nothing, "BQSTable", Nothing})
                If lt_BQSTable.Rows.Count > 0 Then
                    ' The catalog name is added in its original case, not the upper-cased copy
                    ' used for filtering.
                    cmbDatabase.Items.Add(lt_DBSchema.Rows(li_LoopCtrl)("CATALOG_NAME").ToString)
                End If
                lt_BQSTable = Nothing
            End If
        Next li_LoopCtrl
        lt_DBSchema = Nothing
        lc_cnSQLserver.Close()
        lc_cnSQLserver = Nothing
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub
    ''' <summary>
    ''' Builds the same connection and runs the same two checks as fp_populateDBNames, returning
    ''' False after a message on either failure and True otherwise; it neither lists catalogs nor
    ''' touches the combo.
    ''' </summary>
    Private Function ff_ValidateConnectivity() As Boolean
        Dim lc_cnSQLserver As OleDbConnection = New OleDbConnection
        On Error Resume Next
        With lc_cnSQLserver

            If chkUseWinAuth.Checked Then
                .ConnectionString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text.Trim & _
                    ";Initial Catalog=" & _
                    ";Integrated Security = SSPI;"

            Else
                .ConnectionString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text & _
                ";Initial Catalog=" & cmbDatabase.Text.Trim & _
                ";User ID=" & txtUserID.Text.Trim & _
                ";Password=" & txtPassword.Text.Trim & _
                ""
            End If
            .Open()
        End With
        If Err.Number Then
            System.Windows.Forms.Cursor.Current = Cursors.Default
            MsgBox("Error Occurred:" & Err.Number & Chr(13) & Chr(10) & Err.Description, MsgBoxStyle.Information, "Message")
            lc_cnSQLserver.Close()
            lc_cnSQLserver = Nothing
            Return False
        End If

        If lc_cnSQLserver.ServerVersion < "07" Then
            System.Windows.Forms.Cursor.Current = Cursors.Default
            MsgBox("BillQuick requires SQL Server version 7.0 or better", MsgBoxStyle.Information, "Message")
            lc_cnSQLserver.Close()
            lc_cnSQLserver = Nothing
            Return False
        End If

        ' The test connection is only a probe and is closed before returning.
        lc_cnSQLserver.Close()
        lc_cnSQLserver = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Builds gs_ConnectString from the form, opens cnGlobal with it and returns True only when
    ''' VersionNum is exactly "9.00", untrimmed unlike gf_checkversionst. Errors go to the handler,
    ''' which for two error numbers sets up the stored database password and may retry; other errors
    ''' show a message and return False.
    ''' </summary>
    Private Function isValidDB() As Boolean
        On Error GoTo Err_isValidDB
        Dim ls_Message As String
        Dim loopcount As Integer
        Dim strCatName As String
        Dim sql As String
        Dim lc_cmd2 As OleDbCommand
        Dim ls_VersionNum As String
        Dim ls_BQDBPwd As String


        If chkUseWinAuth.Checked Then
            gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text.Trim & _
                ";Initial Catalog=" & cmbDatabase.Text.Trim & _
                ";Integrated Security = SSPI;"
        Else
            gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text & _
                    ";Initial Catalog=" & cmbDatabase.Text.Trim & _
                    ";User ID=" & txtUserID.Text.Trim & _
                    ";Password=" & txtPassword.Text.Trim & _
                    ""
        End If
        strCatName = cmbDatabase.Text.Trim

' OpenCn is also the retry target the handler jumps back to after rewriting gs_ConnectString. An
' open cnGlobal is closed first because an OleDbConnection's ConnectionString can only be changed
' while it is closed.
OpenCn:
        If cnGlobal Is Nothing Then
            cnGlobal = New OleDbConnection(gs_ConnectString)
            cnGlobal.Open()
        Else
            If cnGlobal.State = ConnectionState.Open Then
                cnGlobal.Close()
            End If
            If cnGlobal.State = ConnectionState.Closed Then
                cnGlobal.ConnectionString = gs_ConnectString
                cnGlobal.Open()
            End If
        End If

        Dim lc_cmd As OleDbCommand = New OleDbCommand("SELECT Miscellaneous.VersionNum From Miscellaneous;", cnGlobal)
        ' ExecuteScalar returns the first column of the first row; with no rows it returns
        ' Nothing, which compares as an empty string and so gives False below.
        ls_VersionNum = lc_cmd.ExecuteScalar
        lc_cmd.Dispose()

        If ls_VersionNum = "9.00" Then Return True
        Return False

Err_isValidDB:
        ' loopcount counts entries into this path: the first four raise it from 0 to 4, and the
        ' fifth returns False, so retries through OpenCn cannot repeat forever.
        If Err.Number = -2147217843 Or Err.Number = 5 Then 'invalid password
            If loopcount > 3 Then
                Return False
            End If
            loopcount = loopcount + 1
            ' Resuming to the next label ends the active error, so a failure in the recovery code
            ' below re-enters this handler instead of escaping.
            Resume Err_isValidDB2
Err_isValidDB2:
222:            If chkUseWinAuth.Checked Then
                gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text & _
                    ";Initial Catalog=" & cmbDatabase.Text.Trim & _
                    ";Integrated Security = SSPI;"
            Else
                gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text & _
                ";Initial Catalog=" & cmbDatabase.Text.Trim & _
                ";User ID=" & txtUserID.Text.Trim & _
                ";Password=" & txtPassword.Text.Trim & _
                ""
            End If
            ' lc_Cn1 is a separate connection from cnGlobal, opened with the form's credentials
            ' again, and used only to read and write the BQDBPassword row of BQSTable.
            Dim lc_Cn1 As New OleDbConnection(gs_ConnectString)
            lc_Cn1.Open()

            Dim lc_cmd3 As New OleDbCommand
            With lc_cmd3
                .Connection = lc_Cn1
                .CommandType = CommandType.Text
                ' When no BQDBPassword row exists, ExecuteScalar yields Nothing, which fails the
                ' <> "" test and leads to the insert path further down.
                .CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName = 'BQDBPassword';"
                ls_BQDBPwd = .ExecuteScalar
            End With
            lc_cmd3.Dispose()
            lc_cmd3 = Nothing
            If ls_BQDBPwd <> "" Then 'found existing user password; use it.
                gs_DBPassword = Trim(ls_BQDBPwd)
                gs_DBPassword = DoDecrypt(gs_DBPassword)
                If gs_DBPassword = "" Then 'error while decrypting
                    gs_DBPassword = InputBox("Please enter password for BillQuickSQL User", "User Password")
                    ' The typed password is encrypted and then decrypted again, so gs_DBPassword
                    ' holds what a later DoDecrypt of the stored value yields; the encrypted form
                    ' is written both to the SQLsaPwd registry value and to the BQSTable row.
                    Dim ls_encPwd As String = DoEncrypt(gs_DBPassword)
                    gs_DBPassword = DoDecrypt(ls_encPwd)
                    gp_WritetoReg("Software\BRINOMEX\CE08", "SQLsaPwd", ls_encPwd)
                    sql = "UPDATE BQSTable SET ParamValue = ? WHERE ParamName = 'BQDBPassword'"
                    Dim lc_cmd1 As New OleDbCommand
                    With lc_cmd1
                        .CommandText = sql
                        .Connection = lc_Cn1
                        ' OleDb binds ? placeholders by position, so the parameter name is not
                        ' matched against the SQL; If(..., "") gives the parameter an empty string
                        ' when DoEncrypt returns Nothing.
                        .Parameters.AddWithValue("@ParamValue", If(ls_encPwd, ""))
                        .ExecuteNonQuery()
                    End With
                    lc_cmd1 = Nothing
                Else 'Succesfully decrypted the password
                    gs_DBPassword = InputBox("Please enter password for BillQuickSQL User", "User Password")
                    Dim ls_encPwd As String = DoEncrypt(gs_DBPassword)
                    gs_DBPassword = DoDecrypt(ls_encPwd)
                    gp_WritetoReg("Software\BRINOMEX\CE08", "SQLsaPwd", ls_encPwd)
                    sql = "UPDATE BQSTable SET ParamValue = ? WHERE ParamName = 'BQDBPassword'"
                    Dim lc_cmd1 As New OleDbCommand
                    With lc_cmd1
                        .CommandText = sql
                        .Connection = lc_Cn1
                        .Parameters.AddWithValue("@ParamValue", If(ls_encPwd, ""))
                        .ExecuteNonQuery()
                    End With
                    lc_cmd1 = Nothing
                End If
                ' Once the row is updated, the connection string is rebuilt: SQL authentication
                ' logs in with the fixed user ID written in the string and the decrypted password,
                ' while Windows authentication takes gs_ServerName and gs_InitialCatalog instead
                ' of the form fields.
                Err.Clear()
                If chkUseWinAuth.Checked Then
                    gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & gs_ServerName & _
                        ";Initial Catalog=" & gs_InitialCatalog & _
                        ";Integrated Security = SSPI;"
                Else
                    gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text & _
                    ";Initial Catalog=" & cmbDatabase.Text.Trim & _
                    ";User ID=BillQuickSQL" & _
                    ";Password=" & gs_DBPassword & _
                    ""
                End If
                lc_Cn1.Close()
                ' This jumps back to OpenCn to retry the open and version check with the new
                ' string; a further failure re-enters the handler and counts against loopcount.
                GoTo OpenCn
            End If
            ' This is reached only when no password row exists: the typed password is encrypted,
            ' saved to the registry and inserted as a new BQSTable row.
            gs_DBPassword = InputBox("Please enter password for BillQuickSQL User", "User Password")
            Dim ls_encPwd1 As String = DoEncrypt(gs_DBPassword)
            gs_DBPassword = DoDecrypt(ls_encPwd1)
            gp_WritetoReg("Software\BRINOMEX\CE08", "SQLsaPwd", ls_encPwd1)
            sql = "INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('BQDBPassword', ?)"
            lc_cmd2 = New OleDbCommand
            With lc_cmd2
                .CommandText = sql
                .Connection = lc_Cn1
                .Parameters.AddWithValue("@ParamValue", If(ls_encPwd1, ""))
                .ExecuteNonQuery()
            End With

            ' gs_ConnectString is reset to the form's own credentials, and the function exits
            ' without retrying, so this first-time path returns False.
            If chkUseWinAuth.Checked Then
                gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text & _
                    ";Initial Catalog=" & cmbDatabase.Text.Trim & _
                    ";Integrated Security = SSPI;"
            Else
                gs_ConnectString = "Provider=SQLOLEDB;Data Source=" & txtServerName.Text & _
                ";Initial Catalog=" & cmbDatabase.Text.Trim & _
                ";User ID=" & txtUserID.Text.Trim & _
                ";Password=" & txtPassword.Text.Trim & _
                ""
            End If
            lc_cmd2 = Nothing
            Err.Clear()
            ' Only lc_Cn1 is closed here; cnGlobal is left as it was.
            If lc_Cn1.State = ConnectionState.Open Then
                lc_Cn1.Close()
            End If
            Exit Function
        End If
        ' Every other error number lands here with the result forced to False; each recognized
        ' number shows its message and resumes at the final label.
        isValidDB = False
        If Err.Number = 3356 Then
            ls_Message = " An error was detected while trying to open the data file." & vbLf
            ls_Message = ls_Message & " Seems like the data file is open Exclusively by another user" & vbLf
            ls_Message = ls_Message & " Error reported by Data Engine is:" & vbLf
            ls_Message = ls_Message & ErrorToString(Err.Number)
            MsgBox(ls_Message, MsgBoxStyle.Exclamation, "WARNING")
            Resume Err_isValidDB1
        End If

        If Err.Number = -2147467259 Then
            ' The message names gs_ServerName, the shared value, rather than the text in
            ' txtServerName.
            ls_Message = " BillQuick CE can not locate your database on [" & gs_ServerName & _
                "] SQL Server.." & vbLf
            MsgBox(ls_Message, MsgBoxStyle.Exclamation, "WARNING")
            Resume Err_isValidDB1
        End If
        If Err.Number = -2147217865 Then
            'File could not be found (possibly network path is invalid)
            Resume Err_isValidDB1
        End If

        ' As in gf_checkversionst, 3024 matches none of the tests and ends the function without a
        ' message.
        If Err.Number <> 3356 And Err.Number <> 3024 Then
            ls_Message = " BillQuick CE can not open your database.." & vbLf
            ls_Message = ls_Message & "Error reported by Data Engine is:" & vbLf
            ls_Message = ls_Message & ErrorToString(Err.Number) & vbLf
            MsgBox(ls_Message, MsgBoxStyle.Exclamation, "WARNING")
            Resume Err_isValidDB1
        End If
Err_isValidDB1:
        On Error Resume Next
    End Function

    ''' <summary>
    ''' Any edit to the server name clears populate, so the next drop-down of the database combo
    ''' connects to the new server and reloads the list.
    ''' </summary>
    Private Sub cmbServerName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtServerName.TextChanged
        populate = False
    End Sub

    ''' <summary>
    ''' Loading on drop-down, rather than when the form opens, means the server name and credentials
    ''' typed so far are the ones used.
    ''' </summary>
    Private Sub cmbDatabaseName_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDatabase.DropDown
        If Me.populate = True Then Exit Sub
        fp_populateDBNames()
        Return
    End Sub
    ''' <summary>
    ''' gs_DBPwd is given a fixed value first, even when validation is then skipped. The key goes to
    ''' gf_ValidateLicKey only when the key box is non-empty and the database location for the
    ''' chosen mode is set: the catalog name in SQL Server mode, otherwise the trimmed data path.
    ''' </summary>
    Private Sub TxtLicenceKey_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLicKey.Leave
        Dim ls_DBPath As String
        gs_DBPwd = "admin"
        If chkSQLServer.Checked Then
            ls_DBPath = cmbDatabase.Text
            If ls_DBPath = "" Then Exit Sub
        Else
            ls_DBPath = Trim(txtDataPath.Text)
            If ls_DBPath = "" Then Exit Sub
        End If
        If txtLicKey.Text = "" Then Exit Sub
        gf_ValidateLicKey(txtLicKey.Text)
    End Sub

End Class
