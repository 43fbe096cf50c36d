Option Strict Off
Option Explicit On

Imports System.Data.OleDb

''' <summary>
''' Holds the program's shared state and helper routines: connection strings and the shared OleDb
''' connection, the signed-in user's security levels, licence-key arithmetic, password-file
''' handling, update checks and small control-styling routines. Most routines read and write the
''' module-level fields instead of taking arguments. gs_ConnectString must be set before
''' gp_cnGlobal, gf_checkversion2 or gf_ExecuteQueryScalar open cnGlobal, and gp_ReadEmpSec expects
''' cnGlobal to be open already. Password and security strings go through gf_crypt with mode "E" or
''' "D" and one fixed key; DoEncrypt and DoDecrypt wrap it in retry loops. gp_GetUpdates gets a text
''' manifest through gf_GetWebDoc, compares it with the running file's version, and then either
''' downloads an installer or shows an RTF message form.
''' </summary>
Module mblGProc
    ''' <summary>
    ''' This is the ANSI import of the Windows sound call; passing SND_ASYNC (1) as uFlags makes it
    ''' return while the sound is still playing.
    ''' </summary>
    Public Declare Function sndPlaySound Lib "WINMM.DLL" Alias "sndPlaySoundA" (ByVal lpszSoundName As String, ByVal uFlags As Integer) As Integer
    Public Const SND_ASYNC As Short = &H1
    Public gs_directory As String
    Public gs_backupdir As String
    Public gs_DBName As String
    Public gs_DBDir As String
    Public Const GI_TOTAL_SEC_MODULES As Short = 41
    ''' <summary>
    ''' This is the registry key name that CheckPassword passes to gf_SaveRegSetting when it stores
    ''' a re-entered password.
    ''' </summary>
    Public Const CEREGKEY As String = "CE08"
    Public Const TLKEY As String = "2008V900"
    Public choice As Boolean = False
    ''' <summary>
    ''' 96 is the standard Windows logical DPI, so this starting value corresponds to 100% display
    ''' scaling.
    ''' </summary>
    Public gi_CurrentDpi As Short = 96

    Public gb_SecurityOn As Boolean = False
    Public gb_InEvalMode As Boolean = False
    Public cn As OleDbConnection
    Public gb_AllUsersTEs As Boolean
    Public gb_AllUsersEEs As Boolean
    Public restart As Boolean
    Public cnCE As OleDbConnection
    Public gs_TCJoinSecurity As String
    Public gs_ElJoinSecurity As String
    Public rsTxt As System.Data.DataTable
    Public rsTxtEl As System.Data.DataTable
    Public gs_ConnectStringCE As String
    Public gs_ConnectString As String
    Public gl_CursorLocation As Integer
    Public gl_ConnectTimeout As Integer
    Public gl_ConnectMode As Integer
    Public gs_Provider As String
    Public gs_ServerName As String
    Public gs_InitialCatalog As String
    Public gi_ForceLogin As Integer
    Public gs_DataProvider As String
    Public Num_of_open_Cn As Short
    Public gs_DBPwd As String
    ''' <summary>
    ''' A nonzero bFailIfExists makes the Win32 copy fail instead of overwriting an existing target
    ''' file.
    ''' </summary>
    Public Declare Function CopyFile Lib "kernel32" Alias "CopyFileA" (ByVal lpExistingFileName As String, ByVal lpNewFileName As String, ByVal bFailIfExists As Integer) As Integer
    Public Declare Function DeleteFile Lib "kernel32" Alias "DeleteFileA" (ByVal lpFileName As String) As Integer
    Public gs_DBPassword As String
    Public gs_TempDBDir As String
    Public gl_BQUsers As Long
    Public gs_LicKeyENT As String
    Public gs_CoName As String
    Public gl_NumofEmp As Short
    Public gs_SettingsPath As String
    Public gs_TLKey As String
    Public gs_TLKeySQL As String
    Public gs_VersionNum As String

    Public gs_CoAddress As String = ""
    Public gs_CoEmail As String = ""
    Public gs_CoAddress2 As String = ""
    ''' <summary>
    ''' Created when the module loads, but gp_cnGlobal(False) sets it to Nothing, so every routine
    ''' that opens it must handle both Nothing and a closed connection.
    ''' </summary>
    Public cnGlobal As New OleDbConnection

    Public gb_LoginFailed As Boolean = False

    ''' <summary>
    ''' Tests gs_ConnectString by opening and closing a throwaway connection. On success, execution
    ''' falls through the label with Err.Number 0 and nothing else happens. Only error number 5
    ''' leads to the prompt. No return value is ever assigned, so callers always receive Nothing.
    ''' </summary>
    Public Function CheckPassword(ByRef filetocheck As String) As Object
        Dim cnTemp As New OleDbConnection
        Dim xfilename, sTypedPwd, sEncPwd As String
        Dim swPwdFile As System.IO.StreamWriter
        On Error GoTo hell

        cnTemp.Close()
        With cnTemp
            .ConnectionString = gs_ConnectString
            .Open()
        End With
        cnTemp.Close()
hell:
        If Err.Number() = 5 Then
            'prompt user for password
            xfilename = Left(filetocheck, Len(filetocheck) - 3) & "PWD"
            sTypedPwd = InputBox("Invalid Password Please retype your password", "Invalid Password", 0)
            sEncPwd = Trim(sTypedPwd)
            sEncPwd = DoEncrypt(sEncPwd)
            ' If the encrypted form comes back empty, the routine leaves before writing the file,
            ' the registry setting or the connection string.
            If sEncPwd = "" Then
                Exit Function
            End If
            ' Passing False for append overwrites any existing password file with the single
            ' encrypted line.
            swPwdFile = New IO.StreamWriter(xfilename, False, System.Text.Encoding.Default)
            swPwdFile.WriteLine(sEncPwd)
            swPwdFile.Close()
            gf_SaveRegSetting(CEREGKEY, "GENERAL", "PWD", sEncPwd)

            ' The rebuilt string uses the plain typed password rather than the encrypted one, and
            ' it points at gs_TempDBDir. It only affects later connections, because this routine
            ' does not try to open again.
            gs_ConnectString = "Provider=Microsoft.Jet.OLEDB.4.0;" _
            & "Data Source=" & gs_TempDBDir & ";Jet OLEDB:Database Password=" & sTypedPwd
        End If
        cnTemp.Close()
    End Function

    ''' <summary>
    ''' With True, opens cnGlobal only when it is Nothing or closed. An already-open connection is
    ''' kept as it is even if gs_ConnectString has changed since. With False, closes it and sets it
    ''' to Nothing. On any failure, the stack trace is shown and the connection is discarded, so the
    ''' next open call builds a new one.
    ''' </summary>
    Public Sub gp_cnGlobal(ByVal OpenCnFlag As Boolean)
        Try
            If OpenCnFlag Then
                If cnGlobal Is Nothing Then
                    cnGlobal = New OleDbConnection(gs_ConnectString)
                    cnGlobal.Open()
                ElseIf cnGlobal.State = ConnectionState.Closed Then
                    ' A connection string can only be assigned while the connection is closed, so
                    ' reopening here is where a changed gs_ConnectString takes effect.
                    cnGlobal.ConnectionString = gs_ConnectString
                    cnGlobal.Open()
                End If
            Else
                If Not cnGlobal Is Nothing Then
                    If cnGlobal.State <> ConnectionState.Closed Then cnGlobal.Close()
                    cnGlobal = Nothing
                End If
            End If
        Catch ex As Exception
            ' The inner Try below discards cnGlobal even after a failed open, and any error raised
            ' while closing it is ignored.
            MessageBox.Show(ex.StackTrace.ToString(), "gp_cnGlobal", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Try
                If Not cnGlobal Is Nothing Then
                    If cnGlobal.State <> ConnectionState.Closed Then cnGlobal.Close()
                    cnGlobal = Nothing
                End If
            Catch ex1 As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Unlike Trim, which strips only spaces, this strips every character whose code is 32 or lower
    ''' (tabs, CR, LF and other control characters) from both ends.
    ''' </summary>
    Function MyTrim(ByVal inString As String) As String
        MyTrim = MyRTrim(MyLTrim(inString))
    End Function
    ''' <summary>
    ''' Scans backwards past characters with codes up to 32. For "ab  ", Index goes 4, 3, 2 and the
    ''' result is "ab". Empty input and all-blank input both leave the return value at Nothing.
    ''' </summary>
    Function MyRTrim(ByVal inString As String) As String
        Dim Index As Long
        Index = Len(inString)
        If Index > 0 Then
            Do While Asc(Mid(inString, Index, 1)) <= 32
                Index = Index - 1
                If Index = 0 Then Exit Function 'inString is all white space
            Loop
            MyRTrim = Left(inString, Index)
        End If
    End Function
    ''' <summary>
    ''' Scans forwards past characters with codes up to 32. For "  ab", Length is 4 and Index goes
    ''' 1, 2, 3, so Mid from position 3 returns "ab". Empty input returns Nothing.
    ''' </summary>
    Function MyLTrim(ByVal inString As String) As String
        Dim Index, Length As Long
        Length = Len(inString)
        If Length > 0 Then
            Index = 1
            Do While Asc(Mid(inString, Index, 1)) <= 32
                Index = Index + 1
                If Index = Length Then Exit Function 'inString is all white space
            Loop
            MyLTrim = Mid(inString, Index)
        End If
    End Function

    ''' <summary>
    ''' Reads the first line of the password file that sits next to the database and returns it
    ''' decrypted. FileName is ByRef, so the caller's variable is trimmed as a side effect.
    ''' </summary>
    Function gf_GetPwd(ByRef FileName As String) As String
        Dim iptr As Short, sGetPwd As String, iCount As Short
        Dim sPwd As String
        Dim sCheck As String
        Dim PwdFile As String

        FileName = MyTrim(FileName)

        ' String.Replace is case-sensitive and replaces every occurrence, so only lowercase "mdb"
        ' is changed; "CO.MDB" would stay as it is.
        PwdFile = FileName.Replace("mdb", "pwd")

        iptr = FreeFile()
        ' From here on, failures do not raise errors; only the file-not-found code 53 is checked,
        ' immediately after the open.
        On Error Resume Next
        FileOpen(iptr, PwdFile, OpenMode.Input)
        If Err.Number = 53 Then
            'File not found - create file with pwd of Admin 
            sGetPwd = "57FA E3EE5 5"
            gf_GetPwd = gf_crypt("D", "BRINOMEX", sGetPwd)
            iptr = FreeFile()
            FileOpen(iptr, PwdFile, OpenMode.Output)
            PrintLine(iptr, sGetPwd)
            FileClose(iptr)
            Exit Function
        End If
        sGetPwd = LineInput(iptr)
        sPwd = gf_crypt("D", "BRINOMEX", sGetPwd)
        ' A blank decryption counts as corruption. The password is reset, re-encrypted until a
        ' round trip matches, written back and returned.
        If Trim(sPwd) = "" Then
            'password is corrupted reset to admin
            sPwd = "admin"
            Do
                sGetPwd = gf_crypt("E", "BRINOMEX", sPwd)
                sCheck = gf_crypt("D", "BRINOMEX", sGetPwd)
                If sCheck <> sPwd Then
                    iCount = iCount + 1
                    ' After more than 100 mismatched round trips, the error is shown but the last
                    ' encrypted attempt is still written to the file.
                    If iCount > 100 Then
                        MsgBox("Error encrypting Password", MsgBoxStyle.Critical, "Error")
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
            Loop
            iptr = FreeFile()
            FileOpen(iptr, PwdFile, OpenMode.Output)
            PrintLine(iptr, sGetPwd)
            FileClose(iptr)
            gf_GetPwd = sPwd
            Exit Function
        End If
        FileClose(iptr)
        gf_GetPwd = sPwd
    End Function


    ''' <summary>
    ''' Loads the security string for an employee: the password in the first pipe-separated field,
    ''' then one level character per later field into gs_UserLevel(0 to 45). Because of the LEFT
    ''' JOIN, an employee with no Passwords row still yields a row, with a null uPassword.
    ''' </summary>
    Public Sub gp_ReadEmpSec(ByVal EmpID As String)

        Dim Rtnstr As String
        Dim Numpos, StartPos, EndPos As Integer
        Dim i As Integer
        Dim iLevel As Integer
        Dim tmpstr1 As String
        Dim tmpSec As String
        Dim strSQL As String
        Dim rs As OleDbDataReader
        Dim cm As OleDbCommand
        Dim tmpObj As Object
        Try
            'the user name has been verified; read the rest in
            strSQL = "SELECT  Passwords.uPassword,Employee.EmployeeID "
            strSQL = strSQL & "FROM Employee LEFT JOIN Passwords ON Employee.EmployeeID = Passwords.UserID "
            strSQL = strSQL & "WHERE (((Employee.EmployeeID)=?)); "
            cm = New OleDbCommand(strSQL, cnGlobal)
            cm.Parameters.AddWithValue("@EmployeeID", Trim(EmpID))
            ' ExecuteScalar returns uPassword from the first row. It is Nothing when no employee
            ' matches and DBNull when the employee has no Passwords row.
            tmpObj = cm.ExecuteScalar()
            ' Is binds tighter than Not, so this is true whenever a row came back, and the reader
            ' then fetches the same value again.
            If Not tmpObj Is Nothing Or IsDBNull(tmpObj) Then
                rs = cm.ExecuteReader()
                While rs.Read
                    Rtnstr = rs!uPassword & ""
                End While
            End If

            ' With no row or no stored password, SUPERVISOR receives the built-in full-access
            ' string. Any other ID jumps to the label, leaving gs_Password and gs_UserLevel as
            ' they were.
            If tmpObj Is Nothing Or IsDBNull(tmpObj) Then
                If UCase(EmpID) = "SUPERVISOR" Then
                    Rtnstr = "SUPERVISOR|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|N|N|Y"
                Else
                    GoTo crap
                End If

            Else
                ' An existing but empty password field gives a non-supervisor the built-in default
                ' string, which is not encrypted, so no decryption is needed.
                If Trim(Rtnstr) = "" Then
                    Rtnstr = UCase(EmpID) & "|L|L|F|N|N|N|L|F|N|N|N|L|L|N|N|N|L|L|L|F|L|F|L|L|N|N|F|L|L|F|F|F|F|L|F|F|F|F|F|F|F|L|F|L|N|N|Y"
                Else
                    'decrypt then place correct info into sections
                    rs.Close()

                    rs = Nothing
                    cm.Dispose()
                    Rtnstr = gf_crypt("D", "BRINOMEX", Rtnstr)
                End If
            End If
            ' The loop runs again only after a corrupted string has been replaced by a built-in
            ' default, so the replacement is then parsed by the same steps.
            Do
                Numpos = InStr(1, Rtnstr, "|")
                If Numpos > 0 Then
                    gs_Password = Left(Rtnstr, Numpos - 1)
                Else
                    tmpstr1 = "Password is corrupted for employee '" & EmpID & "'.Please "
                    tmpstr1 = tmpstr1 & "fix the password using BillQuick or remove it from the employee table"
                    MsgBox(tmpstr1, MsgBoxStyle.Information, "Problem")
                    If UCase(EmpID) = "SUPERVISOR" Then
                        Rtnstr = "SUPERVISOR|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|N|N|Y"
                        Continue Do
                    Else
                        Rtnstr = UCase(EmpID) & "|L|L|F|N|N|N|L|F|N|N|N|L|L|N|N|N|L|L|L|F|L|F|L|L|N|N|F|L|L|F|F|F|F|L|F|F|F|F|F|F|F|L|F|L|N|N|Y"
                        Continue Do
                    End If
                End If
                ' A password field longer than 30 characters, or an empty one, counts as
                ' corruption.
                If Len(gs_Password) > 30 Or Len(gs_Password) = 0 Then
                    tmpstr1 = "Password is corrupted for employee '" & EmpID & "'.Please "
                    tmpstr1 = tmpstr1 & "fix the password using BillQuick or remove it from the employee table"
                    MsgBox(tmpstr1, MsgBoxStyle.Information, "Problem")
                    If UCase(EmpID) = "SUPERVISOR" Then
                        Rtnstr = "SUPERVISOR|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|F|N|N|Y"
                    Else
                        Rtnstr = UCase(EmpID) & "|L|L|F|N|N|N|L|F|N|N|N|L|L|N|N|N|L|L|L|F|L|F|L|L|N|N|F|L|L|F|F|F|F|L|F|F|F|F|F|F|F|L|F|L|N|N|Y"
                    End If
                    Continue Do
                Else
                    ' Each pass stores the character right after the current pipe, but only if
                    ' another pipe follows. For "PW|F|L|N": level(0) = "F", level(1) = "L", then
                    ' no pipe is found for i = 2. The fill loop then runs from 1, where only
                    ' levels 30 to 45 get defaults for non-supervisors, so levels 2 to 29 keep
                    ' their earlier values, and tmpSec receives "N".
                    For i = 0 To 45
                        StartPos = InStr(Numpos + 1, Rtnstr, "|")
                        If StartPos Then
                            gs_UserLevel(i) = Mid(Rtnstr, Numpos + 1, 1)
                            EndPos = Numpos
                            Numpos = StartPos
                        Else
                            For iLevel = i - 1 To 45
                                If UCase(EmpID) = "SUPERVISOR" Then
                                    gs_UserLevel(iLevel) = "F" 'set the user permissions to full
                                Else
                                    Select Case iLevel
                                        ' Level 30 copies whatever level 29 holds at that moment,
                                        ' which may be parsed, left over from before, or just
                                        ' defaulted in this pass.
                                        Case 30 'custom fields
                                            gs_UserLevel(iLevel) = gs_UserLevel(29)
                                        Case 31, 32, 36, 37, 38, 39, 40, 42
                                            gs_UserLevel(iLevel) = "F"
                                        Case 41, 43
                                            gs_UserLevel(iLevel) = "L"
                                        Case 44, 45
                                            gs_UserLevel(iLevel) = "N"
                                    End Select
                                End If
                            Next
                            Exit For
                        End If
                    Next
                    ' After the loop, Numpos points at the last pipe used, and the single
                    ' character after it goes into the local tmpSec.
                    StartPos = InStr(Numpos + 1, Rtnstr, "|")
                    tmpSec = Mid(Rtnstr, Numpos + 1, 1)
                    Exit Do
                End If
            Loop
' The unknown-employee jump lands here, skipping all parsing.
crap:
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            If Not rs Is Nothing Then rs.Close()
            If Not cm Is Nothing Then cm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Encrypts with up to 101 attempts. Null characters are stripped from the result and from its
    ''' decryption, and the attempt is kept once the round trip equals the input. If no attempt
    ''' matches, the last one is returned anyway. Nothing is treated as "".
    ''' </summary>
    Function DoEncrypt(ByVal StringPassed As String) As String
        Dim Rtnstr As String
        Dim String2 As String
        Dim i As Integer

        If StringPassed Is Nothing Then StringPassed = ""

        Rtnstr = ""
        String2 = ""
        For i = 0 To 100
            Rtnstr = gf_crypt("E", "BRINOMEX", StringPassed) ' encrypt the string
            Rtnstr = Rtnstr.Replace(vbNullChar, "")
            String2 = gf_crypt("D", "BRINOMEX", Rtnstr) 'decrypt it
            String2 = String2.Replace(vbNullChar, "")
            If String2 = StringPassed Then Exit For 'this encryption went ok
        Next
        DoEncrypt = Rtnstr
    End Function
    ''' <summary>
    ''' Decrypts, strips null characters, re-encrypts, and accepts the result once decrypting that
    ''' re-encryption gives the same text. After 101 attempts, the last decryption is returned
    ''' regardless.
    ''' </summary>
    Function DoDecrypt(ByVal StringPassed As String) As String
        Dim Rtnstr As String
        Dim String2 As String
        Dim i As Integer
        If StringPassed Is Nothing Then StringPassed = ""

        Rtnstr = ""
        String2 = ""
        For i = 0 To 100
            Rtnstr = gf_crypt("D", "BRINOMEX", StringPassed) ' decrypt the string
            Rtnstr = Rtnstr.Replace(vbNullChar, "")

            String2 = gf_crypt("E", "BRINOMEX", Rtnstr) 'encrypt it
            String2 = String2.Replace(vbNullChar, "")
            If Rtnstr = gf_crypt("D", "BRINOMEX", String2) Then Exit For 'this encryption went ok
        Next
        DoDecrypt = Rtnstr
    End Function
    ''' <summary>
    ''' Builds a licence key from the character codes of the uppercased, trimmed company name plus a
    ''' fixed suffix, and from a user count scaled by product type.
    ''' </summary>
    Function gfs_GeneratedKey(ByVal coname As String, ByVal numOfusers As String, ByVal ProdCode As String) As String
        Dim i As Short, j As Short
        Dim keyStr As String
        Dim char1, char2, isum, imin, imax, inumEmp As Short
        Dim char1st, char2nd, strsum, strmin, strmax As String
        Dim Num, MStr As String
        Dim TLKey As String

        coname = UCase(coname)
        coname = Trim(coname)

        coname = coname & "BILLQUICKCE5"

        j = Len(coname)

        If j = 0 Then gfs_GeneratedKey = "" : Exit Function

        For i = 1 To j
            ' Mid takes i characters here, but Asc reads only the first of them, so each pass uses
            ' the i-th character's code.
            Num = Mid(coname, i, i)
            char1 = Asc(Num)
            If i = 1 Then imin = char1 : imax = char1
            If imin > char1 Then imin = char1
            If imax < char1 Then imax = char1
            isum = isum + char1
        Next i
        char2 = imax + imin
        char1 = imax - imin

        ' "ENT" encodes n users as n*47+32 and any other code uses n*44+29, capped at 32767. For 5
        ' users that gives 267 and 249 respectively.
        If UCase(ProdCode) = "ENT" Then
            If Val(Trim(numOfusers)) * 47 + 32 < 32767 Then
                inumEmp = Val(Trim(numOfusers)) * 47 + 32 ' for lic key purposes
            Else
                inumEmp = 32767
            End If
        ElseIf Val(Trim(numOfusers)) * 44 + 29 < 32767 Then
            inumEmp = Val(Trim(numOfusers)) * 44 + 29 ' for lic key purposes
        Else
            inumEmp = 32767
        End If

        char1st = Trim(Str(imin))
        strsum = Trim(Str(isum))
        strmax = Trim(Str(inumEmp))
        strmin = Trim(Str(imax))
        char2nd = Trim(Str(char2))
        MStr = Trim(Str(char1))

        ' The layout is min code & sum, "-", encoded count, "-", max code & encoded count &
        ' (max+min) & (max-min). With min 32, sum 900, max 89 and 5 "ENT" users, the key is
        ' "32900-267-8926712157". strmax holds the encoded count and strmin holds the maximum.
        gfs_GeneratedKey = char1st & strsum & "-" & strmax & "-" & strmin & strmax & char2nd & MStr

    End Function
    ''' <summary>
    ''' Recovers the user count from the field between the first two hyphens, reversing
    ''' gfs_GeneratedKey's scaling. LicKey is ByRef and gets trimmed. Note that "REG" selects 44/29
    ''' while every other code selects 47/32, whereas the generator tests for "ENT".
    ''' </summary>
    Function gfs_getNumofUsers(ByRef LicKey As String, ByVal ProdCode As String) As String

        Dim strlen1 As Short
        Dim lenth3 As Short
        Dim pos2 As Short
        Dim iSum As Short
        Dim Str1 As String
        Dim charStr As String

        LicKey = Trim(LicKey)

        If LicKey = "" Then
            gfs_getNumofUsers = "1"
            Exit Function
        End If

        pos2 = InStr(LicKey, "-")
        lenth3 = InStr(pos2 + 1, LicKey, "-")

        ' If either hyphen is missing, or the key is empty, the result defaults to one user.
        If pos2 = 0 Or lenth3 = 0 Then gfs_getNumofUsers = "1" : Exit Function

        strlen1 = lenth3 - pos2
        charStr = Mid(LicKey, pos2 + 1, strlen1 - 1)

        ' Capping the magnitude keeps the Short assignment below from overflowing on a long digit
        ' run.
        If Math.Abs(Val(charStr)) > Short.MaxValue Then charStr = "32767"

        iSum = Val(charStr)

        If UCase(ProdCode) = "REG" Then
            iSum = iSum - 29
            ' / gives a Double, and the assignment back to Short rounds to the nearest value (ties
            ' go to even), so (250-29)/44 = 5.02 becomes 5. From "32900-267-...", ENT gives
            ' (267-32)/47 = 5.
            iSum = iSum / 44
        Else
            iSum = iSum - 32
            iSum = iSum / 47
        End If

        ' Anything below 1 becomes 1. Str adds a leading space for non-negative numbers, so the
        ' function returns " 5", not "5".
        If iSum < 1 Then iSum = 1
        Str1 = Str(iSum)
        gfs_getNumofUsers = Str1

    End Function
    Public Function fp_isSecurityOn() As Boolean
        Dim tmpstr1 As String
        Dim tmpstr2 As String
        Dim tmpstr3 As String
        Dim Ret As Short
        Dim apos As Short
        Ret = 0
        tmpstr1 = "SUPERVISOR"
        ' tmpstr2 and tmpstr3 are filled through ByRef by gf_getSecuritySettings. Security counts
        ' as on only when the character after the first pipe of tmpstr2 is "1". If there is no
        ' pipe, InStr gives 0 and the first character is read.
        Ret = gf_getSecuritySettings(0, tmpstr1, tmpstr2, tmpstr3, True)
        If Ret = 0 Then  'got the user info
            apos = InStr(tmpstr2, "|")
            If apos < 0 Then fp_isSecurityOn = False
            tmpstr1 = Mid(tmpstr2, apos + 1, 1)
            If CDbl(tmpstr1) = 1 Then
                fp_isSecurityOn = True
            Else
                fp_isSecurityOn = False
            End If
        Else
            fp_isSecurityOn = False
        End If
    End Function


    ' Purpose   : Makes US Date Regardless of the Windows system Date Settings
    Function MakeUSDATE(ByVal inDate As Date) As String
        On Error Resume Next
        ' Month, day and year are joined in that order whatever the culture, without zero padding;
        ' any error yields the fixed fallback string.
        MakeUSDATE = inDate.Month & "/" & inDate.Day & "/" & inDate.Year
        If Err.Number Then MakeUSDATE = "01/01/100"
    End Function
    ''' <summary>
    ''' Compares the version in the downloaded manifest with the running file's version. On a newer
    ''' release, and only when the manifest's RunUpdate field is not "1", either the installer is
    ''' downloaded (MessageOnly False) or an RTF notice is shown (MessageOnly True). Errors are
    ''' skipped by Resume Next throughout.
    ''' </summary>
    Public Sub gp_GetUpdates(Optional ByVal MessageOnly As Boolean = False)
        On Error Resume Next
        Dim xURL As String
        Dim strArray() As String
        Dim Major, Minor, build As String
        Dim webMajor, webMinor, webBuild As String
        Dim strUpdateURL, strChangelogURL, strInfoWhatsNew, strInfoEnhance, strInfoKnownIssues As String
        Dim strUpdateMsg As String
        Dim VersionInfo, VersionInWeb As String
        Dim strCurrentVersion, strNewVersion As String
        Dim strLogs As String
        Dim RunUpdate As String
        Dim Tried2006URL As Boolean = False
        Dim frmupdateMSG As frmUpdate

        xURL = ""
        strLogs = ""

        xURL = gf_GetWebDoc("http://updates.example/UserService/BQCE2008Updates.txt")
ChkNewRelease:

        xURL = xURL.Replace(ChrW(10), "")  'gratuitous cleanup

        ' After the LF characters are removed, lines are split on CR and only the odd indices 1 to
        ' 23 are read as values. A manifest with fewer lines raises index errors that are skipped,
        ' leaving those fields Nothing.
        strArray = xURL.Split(ChrW(13))
        If UBound(strArray) > 0 Then
            webMajor = strArray(1) : webMinor = strArray(3) : webBuild = strArray(5)
            strUpdateURL = strArray(7) : RunUpdate = strArray(9) : strUpdateMsg = strArray(11)
            VersionInWeb = strArray(13) : VersionInfo = strArray(15) : strChangelogURL = strArray(17)
            strInfoWhatsNew = strArray(19) : strInfoEnhance = strArray(21) : strInfoKnownIssues = strArray(23)
        End If

        ' These are the file version parts of the running assembly, converted to strings through
        ' Option Strict Off.
        Major = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart
        Minor = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart
        build = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileBuildPart

        ' Version compares major, then minor, then build, so 9.0.12 counts as newer than 9.0.9.
        If New Version(CInt(webMajor), CInt(webMinor), CInt(webBuild)) > New Version(CInt(Major), CInt(Minor), CInt(build)) Then
            'There is a newer release therfore inform the users
            If RunUpdate <> "1" Then
                'display the update form
                xURL = ""
                If Not MessageOnly Then
                    ' The eighth argument turns on ShowProgress, so gf_GetWebDoc saves the
                    ' response as CEUpdate.exe instead of returning its text.
                    xURL = gf_GetWebDoc(strUpdateURL, , , , , , , True)
                Else
                    strNewVersion = webMajor & "." & webMinor & "." & webBuild
                    strCurrentVersion = Major & "." & Minor & "." & build
                    strLogs = "{\rtf1\ansi\ansicpg1252\deff0\deflang1033{\fonttbl{\f0\fnil\fcharset0 Arial;}{\f1\fnil Arial;}}"
                    strLogs = strLogs & "\viewkind4\uc1\pard\b\fs24 There is a free update available for BillQuick CE 2008. \b0\fs20 We recommend "
                    strLogs = strLogs & "that you download it now. Updates are provided to you via Internet by BRINOMEX Software Inc., "
                    strLogs = strLogs & "based on the most requested features and known problems.\par"
                    strLogs = strLogs & "\par "
                    strLogs = strLogs & "Your Current Version is\b\fs24  \fs20 " & strCurrentVersion & "\par"
                    strLogs = strLogs & "\fs24 Upgrade Version available = " & strNewVersion & "\b0\i\f1\par"
                    strLogs = strLogs & "\b\i0\f0\par"
                    strLogs = strLogs & "\ul What is New in this Version?\par"
                    strLogs = strLogs & "\ulnone\b0\fs20 " & strInfoWhatsNew & "\par"
                    strLogs = strLogs & "\par"
                    strLogs = strLogs & "\ulnone\b0\fs20 " & strInfoEnhance & "\par"
                    strLogs = strLogs & "\par"
                    strLogs = strLogs & "\ulnone\b0\fs20 " & strInfoKnownIssues & "\par"
                    strLogs = strLogs & "\par"
                    strLogs = strLogs & "\b For detailed list of changes, click on the log file below.\par"
                    strLogs = strLogs & "\par"
                    strLogs = strLogs & "}"
                    frmupdateMSG = New frmUpdate
                    frmupdateMSG.txtMessage.Rtf = strLogs
                    ' The changelog address is stored in the link's Tag for the form to use.
                    frmupdateMSG.LinkLabel1.Tag = strChangelogURL
                    frmupdateMSG.Show()
                    frmupdateMSG.BringToFront()

                End If
            End If
            ' Leaving here skips the "latest version" message, including when RunUpdate is "1".
            Exit Sub
        Else
            If Tried2006URL Then
                xURL = gf_GetWebDoc("http://updates.example/UserService/CE2006Updates_18.txt")
                Tried2006URL = False
                GoTo ChkNewRelease
            End If
        End If


        ' The confirmation appears only on a user-requested check; a MessageOnly check stays
        ' silent when no update is found.
        If Not MessageOnly Then
            MsgBox("You are using the latest version of BillQuick CE 2008.", MsgBoxStyle.Information, "Message")
        End If
    End Sub
    ''' <summary>
    ''' Performs a GET with a 5000 ms timeout, optionally through a proxy with credentials, where
    ''' the domain is added only when one is given. Normally it returns the body as text. With
    ''' ShowProgress, it streams the body into CEUpdate.exe and returns "Done". On any exception it
    ''' offers to open the manual download page and returns Nothing.
    ''' </summary>
    Public Function gf_GetWebDoc(ByVal URL As String, Optional ByVal UseProxy As Boolean = False, Optional ByVal ProxyAddress As String = "", _
                                     Optional ByVal ProxyPort As Integer = 0, Optional ByVal UserName As String = "", _
                                     Optional ByVal PassWord As String = "", _
                                     Optional ByVal Domain As String = "", _
                                     Optional ByVal ShowProgress As Boolean = False) As String
        'Purpose :Downloads a web document (file) from @URL
        'Purpose : Retirieves the contents of a file from the internet

        Try
            Dim ByteBuf(999) As Byte
            Dim ByteCount As Integer
            Dim FS As IO.FileStream
            Dim sStream As IO.Stream
            Dim MyWebRequest As System.Net.WebRequest
            Dim mwresponse As System.Net.WebResponse
            Dim strHTML As String
            Dim MyReader As IO.StreamReader
            Dim Proxy As System.Net.WebProxy
            Dim pb_frm As msgForm
            MyWebRequest = System.Net.WebRequest.Create(URL)
            If UseProxy Then
                Proxy = New System.Net.WebProxy(ProxyAddress, ProxyPort)
                If Domain <> "" Then
                    Proxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord, Domain)
                Else
                    Proxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord)
                End If
                MyWebRequest.Proxy = Proxy
            End If
            MyWebRequest.Method = "GET"
            MyWebRequest.Timeout = 5000
            mwresponse = MyWebRequest.GetResponse()
            If ShowProgress Then
                ' RunUpdate is set to "0" before the download and to "1" only after it finishes,
                ' so a cancelled or failed download leaves "0".
                gp_WritetoReg("Software\BRINOMEX\CE08", "RunUpdate", "0")
                ' FileMode.Create overwrites any CEUpdate.exe already present in gs_AppPath.
                FS = New IO.FileStream(gs_AppPath & "\CEUpdate.exe", IO.FileMode.Create)
                sStream = mwresponse.GetResponseStream
                pb_frm = New msgForm
                pb_frm.cmdCancel.Visible = True
                pb_frm.Text1.Visible = False
                pb_frm.pbconv.Visible = False
                pb_frm.Text2.Text = "Downloading Update:"
                pb_frm.Show()
                pb_frm.pbProg.Maximum = mwresponse.ContentLength
                gb_CancelPressed = False
                Do
                    ' The body is read in chunks of up to 1000 bytes, the buffer size, and a read
                    ' of 0 bytes ends the loop.
                    ByteCount = sStream.Read(ByteBuf, 0, 1000)
                    FS.Write(ByteBuf, 0, ByteCount)
                    ' The progress value is clamped so that it never exceeds Maximum, even when
                    ' more bytes arrive than ContentLength announced.
                    If (pb_frm.pbProg.Value + ByteCount) <= pb_frm.pbProg.Maximum Then
                        pb_frm.pbProg.Value += ByteCount
                    Else
                        pb_frm.pbProg.Value = pb_frm.pbProg.Maximum
                    End If
                    pb_frm.txtProg.Text = "Downloading " & CInt(pb_frm.pbProg.Value / 1024) & _
                                          "kb of " & CInt(mwresponse.ContentLength / 1024) & _
                                          "kb"
                    ' DoEvents lets the progress form handle a Cancel click, which sets
                    ' gb_CancelPressed before the next check.
                    Application.DoEvents()
                    ' Cancelling clears the flag and jumps to the cleanup, skipping the "1"
                    ' registry write and the success message.
                    If gb_CancelPressed = True Then gb_CancelPressed = False : GoTo DoneCatch
                Loop Until ByteCount = 0
                pb_frm.pbProg.Value = pb_frm.pbProg.Maximum
                gp_WritetoReg("Software\BRINOMEX\CE08", "RunUpdate", "1")
                pb_frm.Close()
                pb_frm = Nothing
                MsgBox("Download completed successfully!", MsgBoxStyle.Information, "Message")
DoneCatch:
                sStream.Close()
                FS.Close()
                ' The form is already Nothing after a completed download, so it is closed here
                ' only on the cancel path.
                If Not IsNothing(pb_frm) Then
                    pb_frm.Close()
                    pb_frm = Nothing
                End If
                strHTML = "Done"
            Else
                ' The text path decodes the body as UTF-7, not UTF-8.
                MyReader = New IO.StreamReader(mwresponse.GetResponseStream, System.Text.Encoding.UTF7)
                strHTML = MyReader.ReadToEnd
                MyReader.Close()
            End If
            gf_GetWebDoc = strHTML

        Catch ex As Exception
            If MessageBox.Show("An unknown error occured while trying to download the update" & vbCrLf & _
                                        "Would You like to manually download this update from BRINOMEX Website ?", _
                                        "Update Download Error", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                Dim psi As New System.Diagnostics.ProcessStartInfo("http://updates.example/SupportPages/download_support.htm")
                Process.Start(psi)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Runs a query and returns its first value as text, or "" for a blank query, for no row, or
    ''' for any error, because Resume Next skips the failing ToString. Without pCN, it opens
    ''' cnGlobal and leaves it open afterwards.
    ''' </summary>
    Public Function gf_ExecuteQueryScalar(ByVal pString As String, Optional ByRef pCN As OleDbConnection = Nothing) As String
        Dim strReturn As String = ""
        If pString.Trim = "" Then Return strReturn
        On Error Resume Next

        If pCN Is Nothing Then
            gp_cnGlobal(True)
        End If
        Dim cmd As New OleDb.OleDbCommand

        With cmd
            If pCN Is Nothing Then .Connection = cnGlobal Else .Connection = pCN
            .CommandType = CommandType.Text
            ' The timeout in seconds comes from the registry under "CE90", with "90" used when the
            ' setting is missing.
            .CommandTimeout = gf_GetRegSetting("CE90", "GENERAL", "CommandTimeOut", "90", False)
            .CommandText = pString
        End With
        Dim obj As Object = cmd.ExecuteScalar()
        strReturn = obj.ToString
        cmd = Nothing
        Return strReturn
    End Function


    Public Function gf_IsProjectTaxExempted(ByVal strProjectID As String) As Boolean
        Try
            ' Doubling single quotes keeps an apostrophe in the ID inside the SQL literal.
            Dim strSQL As String = "SELECT NoTax FROM Project WHERE ProjectID='" & strProjectID.Trim().Replace("'", "''") & "';"
            ' A missing project gives "", which CBool rejects. The Catch swallows that error and
            ' the function returns its default, False.
            Return CBool(gf_ExecuteQueryScalar(strSQL))
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' Makes the same version check as gf_checkversionst, but opens cnGlobal itself from
    ''' gs_ConnectString.
    ''' </summary>
    Public Function gf_checkversion2(ByRef filetocheck As String) As Short
        'to check the version#
        Dim ls_VersionNum As String
        ' The return type is Short, so the True assigned for "9.00" arrives as -1, and every other
        ' outcome gives 0; callers should test for nonzero.
        Dim ls_Message As String
        On Error GoTo Err_gf_checkversion2
        Dim lc_cmd As OleDbCommand = New OleDbCommand
        ' This uses the same close-and-reopen of cnGlobal as isValidDB, so the connection
        ' string must already be in gs_ConnectString.
        If cnGlobal Is Nothing Then
            cnGlobal = New OleDbConnection(gs_ConnectString)
            cnGlobal.Open()
        Else
            ' Closing an open connection first makes the reopen below apply the current
            ' gs_ConnectString.
            If cnGlobal.State = ConnectionState.Open Then
                cnGlobal.Close()
            End If
            If cnGlobal.State = ConnectionState.Closed Then
                cnGlobal.ConnectionString = gs_ConnectString
                cnGlobal.Open()
            End If
        End If
        'keep the connection active 

        Dim lr_DataReader As OleDbDataReader

        With lc_cmd
            .Connection = cnGlobal
            .CommandType = CommandType.Text
            .CommandText = "SELECT Miscellaneous.VersionNum FROM Miscellaneous;"
            ' Create a OleDbDataReader and execute the SelectCommand.
            lr_DataReader = .ExecuteReader()
        End With
        ' If Miscellaneous holds several rows, the last one read wins, and it is also kept in
        ' gs_VersionNum for other code.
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
        ' Trim() returns "" for Nothing, so an empty Miscellaneous table lands in Case Else
        ' here rather than in the error handler.
        Select Case Trim(ls_VersionNum)
            ' "3.00" and "4.00" are not listed here, so those versions fall to Case Else.
            Case "2.00", "2.01", "2.02", "2.03", "2.04", "2.06", "5.00", "6.00", "7.00", "8.00"
                MsgBox("Database indicates version number: " & Trim(ls_VersionNum) & vbCrLf & _
                " You need to convert your Database file to Ver 6.0 Please contact your Software vendor", _
                MsgBoxStyle.Exclamation, "Unknown Version")
            Case "9.00"
                gf_checkversion2 = True
                Exit Function
            Case Else
                gf_checkversion2 = 0
                MsgBox("Database indicates incorrect version number: " & Trim(ls_VersionNum) & _
                ". Please contact your Software vendor", MsgBoxStyle.Exclamation, "Unknown Version")
        End Select
        GoTo Exit_gf_checkversion2

Err_gf_checkversion2:
        gf_checkversion2 = 0
        ' Error 3356 gets a specific message before returning 0.
        If Err.Number = 3356 Then
            ls_Message = " An error was detected while trying to open the data file." & vbLf
            ls_Message = ls_Message & " Seems like the data file is open Exclusively by another user" & vbLf
            ls_Message = ls_Message & " Error reported by Data Engine is:" & vbLf
            ls_Message = ls_Message & ErrorToString(Err.Number)
            MsgBox(ls_Message, MsgBoxStyle.Exclamation, "WARNING")
            Resume Exit_gf_checkversion2
        End If

        ' Unlike gf_checkversionst, this error returns 0 without showing a message.
        If Err.Number = -2147467259 Then
            Resume Exit_gf_checkversion2
        End If
        If Err.Number = -2147217865 Then
            'File could not be found (possibly network path is invalid)
            Resume Exit_gf_checkversion2
        End If

        ' Any remaining error other than 3024 gets a generic message; 3024 falls through to the
        ' exit label and returns 0 silently.
        If Err.Number <> 3356 And Err.Number <> 3024 Then
            ls_Message = " BillQuick CE  Can not open your data file.." & vbLf
            ls_Message = ls_Message & " File Name: " & filetocheck & vbLf
            ls_Message = ls_Message & " Error reported by Data Engine is:" & vbLf
            ls_Message = ls_Message & ErrorToString(Err.Number) & vbLf
            MsgBox(ls_Message, MsgBoxStyle.Exclamation, "WARNING")
            gf_checkversion2 = 0
            Exit Function
        End If
Exit_gf_checkversion2:
        On Error Resume Next
    End Function

    ' Purpose: makes a value safe inside a quoted SQL literal
    Public Function gf_CleanString(ByVal pv_Value As Object) As String
        ' Concatenating "" turns Nothing into an empty string before the single quotes are
        ' doubled.
        gf_CleanString = (pv_Value & "").Replace("'", "''")
    End Function

    ' Purpose: reports an error to the user
    Public Sub gp_ExceptionHandler(ByVal ex As Exception, ByVal pb_ShowStack As Boolean)
        Dim ls_Message As String = ex.Message
        ' The stack trace is appended only on request, so the usual dialog shows just the message.
        If pb_ShowStack Then ls_Message = ls_Message & vbCrLf & ex.StackTrace
        MessageBox.Show(ls_Message, "BillQuick CE 2008", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ' Purpose: gives a tab control the program's look
    Public Sub gp_SetTabs(ByVal pTab As Infragistics.Win.UltraWinTabControl.UltraTabControl)
        ' The Office 2007 style is applied, and the tab list button is hidden.
        pTab.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.Office2007
        pTab.ShowTabListButton = Infragistics.Win.DefaultableBoolean.False
    End Sub

    ' Purpose: gives a drop-down the program's colours and font (size in points)
    Public Sub gp_SetColorScheme(ByVal pCtl As Object, ByVal pb_Bold As Boolean, ByVal pb_Italic As Boolean, ByVal pb_WindowBack As Boolean, ByVal pb_WindowText As Boolean, ByVal pi_FontSize As Integer)
        ' pCtl is late-bound, so any control with Font, BackColor and ForeColor works. The new
        ' font keeps the current family but takes its size from pi_FontSize and its style only
        ' from the two flags, so any existing underline or strikeout is dropped.
        Dim l_Style As FontStyle = FontStyle.Regular
        Dim l_Font As Font = pCtl.Font
        If pb_Bold Then l_Style = l_Style Or FontStyle.Bold
        If pb_Italic Then l_Style = l_Style Or FontStyle.Italic
        If pb_WindowBack Then pCtl.BackColor = SystemColors.Window
        If pb_WindowText Then pCtl.ForeColor = SystemColors.WindowText
        pCtl.Font = New Font(l_Font.FontFamily, pi_FontSize, l_Style)
    End Sub

    ' Purpose: keys shared by the drop-downs: Enter moves to the next control, Delete clears the choice
    Public Sub gp_ddkeyup(ByVal e As KeyEventArgs, ByVal pCtl As Object, ByVal pb_EnterMovesOn As Boolean)
        Select Case e.KeyCode
            Case Keys.Enter
                ' The arguments mean forward, tab stops only, include nested controls, and wrap
                ' past the last control. Keys other than Enter and Delete are ignored.
                If pb_EnterMovesOn Then pCtl.FindForm().SelectNextControl(pCtl, True, True, True, True)
            Case Keys.Delete
                pCtl.Text = ""
        End Select
    End Sub

End Module
