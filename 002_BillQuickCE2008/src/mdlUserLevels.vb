Imports BQTimeLock90Net

Module mdlUserLevels

    Public gs_UserLevel(45) As String
    Public gi_TimeEntrySec(17) As Byte

    Public gs_Password, gs_AppPath As String
    Public gb_CancelPressed As Boolean
    Public gs_UserID As String
    Private Elpost, ElBill, ELRem As String
    Public allowTE, AllowEE As Boolean
    ''' <summary>
    ''' Each holds "N" when its settings field is "0" and "F" otherwise, as set by
    ''' gp_SetModuleSettings for module 8.
    ''' </summary>
    Public ShowCostBill, AllowPost, AllowBill As String

    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef hpvDest As String, ByRef hpvSource As String, ByVal cbCopy As Integer)
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer


    ''' <summary>
    ''' Loads one module's rights for a user and applies them through gp_SetModuleSettings. A
    ''' trimmed, case-insensitive SUPERVISOR skips the database and gets all-"1" defaults. Anyone
    ''' else gets the stored SecurityTable row, or the restricted "H" defaults when the lookup
    ''' returns any nonzero code.
    ''' </summary>
    Public Sub gp_fillSecurityArrays(ByVal UserID As String, ByVal ModuleID As Short)

        Dim li_ModuleID As Short
        Dim ls_UL_Settings, errs As String
        Dim result As Integer
        Dim IsAdmin As Boolean

        On Error Resume Next

        li_ModuleID = ModuleID
        If UCase(UserID.Trim()) = "SUPERVISOR" Then
            IsAdmin = True
        End If

        If IsAdmin Then
            ls_UL_Settings = gf_getDefaultSecuritySettings(UserID, "S", li_ModuleID)
            gp_SetModuleSettings(li_ModuleID, ls_UL_Settings)
        Else
            result = gf_getSecuritySettings(li_ModuleID, UserID.Trim(), ls_UL_Settings, errs, True)
            ' For module 0 the stored row starts with the password before the first "|", so that
            ' segment is removed: "pw|1|0" becomes "1|0".
            If li_ModuleID = 0 Then
                If ls_UL_Settings.IndexOf("|") <> -1 Then
                    ls_UL_Settings = ls_UL_Settings.Remove(0, ls_UL_Settings.IndexOf("|") + 1)
                End If
            End If
            If result = 0 Then
                gp_SetModuleSettings(li_ModuleID, ls_UL_Settings)
            Else
                ls_UL_Settings = gf_getDefaultSecuritySettings(UserID, "H", li_ModuleID)
                gp_SetModuleSettings(li_ModuleID, ls_UL_Settings)
            End If
        End If

    End Sub

    ' ------------------------------------------------------------
    ' Purpose: store string values of current estimate record
    ' password restriction to use for items for current Estimate record.
    '
    ' ------------------------------------------------------------
    Public gs_TempUserID, gs_TempPassword As String
    ' ------------------------------------------------------------
    ' Purpose: store string value if security is ON or OFF
    '
    ' ------------------------------------------------------------
    Public gs_SecurityOn As String

    ' ------------------------------------------------------------
    ' Purpose: Sets Module Settings from a string, so you don't have to
    '          be in the actual module. Doesn't work for Inventory
    ' ------------------------------------------------------------
    Public ls_Setting_Read() As String
    ''' <summary>
    ''' Only module IDs 8 and 10 are acted on; any other ID leaves the globals unchanged. Fields are
    ''' read by position after splitting on "|". Module 8 needs at least 16 fields (index 15) and
    ''' module 10 needs 10 (index 9). A shorter string raises an index error that is shown in a
    ''' message box.
    ''' </summary>
    Public Sub gp_SetModuleSettings(ByVal intModuleID As Integer, ByVal settings As String)

        Try

            If intModuleID = 8 Then
                ls_Setting_Read = Split(settings, "|")

                If ls_Setting_Read(15) = "0" Then
                    ShowCostBill = "N"
                Else
                    ShowCostBill = "F"
                End If

                If ls_Setting_Read(6) = "0" Then
                    AllowPost = "N"
                Else
                    AllowPost = "F"
                End If

                If ls_Setting_Read(7) = "0" Then
                    AllowBill = "N"
                Else
                    AllowBill = "F"
                End If

                ' Fields 3 and 4 are compared with the number 0, not the text "0", so non-numeric
                ' text raises a conversion error that the Catch below reports.
                If ls_Setting_Read(4) = 0 Then
                    gb_AllUsersTEs = False
                Else
                    gb_AllUsersTEs = True
                End If

                If ls_Setting_Read(3) = 0 Then
                    allowTE = False
                Else
                    allowTE = True
                End If

                ' With the "H" defaults (only field 3 is "1"), all three flags are "N", allowTE
                ' becomes True, gb_AllUsersTEs is False and the joined string is "N|N|N".
                gs_TCJoinSecurity = ShowCostBill & "|" & AllowPost & "|" & AllowBill

            ElseIf intModuleID = 10 Then
                ls_Setting_Read = Split(settings, "|")

                If ls_Setting_Read(6) = "0" Then
                    Elpost = "N"
                Else
                    Elpost = "F"
                End If

                If ls_Setting_Read(7) = "0" Then
                    ElBill = "N"
                Else
                    ElBill = "F"
                End If

                If ls_Setting_Read(9) = "0" Then
                    ELRem = "N"
                Else
                    ELRem = "F"
                End If

                If ls_Setting_Read(4) = 0 Then
                    gb_AllUsersEEs = False
                Else
                    gb_AllUsersEEs = True
                End If

                If ls_Setting_Read(3) = 0 Then
                    AllowEE = False
                Else
                    AllowEE = True
                End If

                gs_ElJoinSecurity = Elpost & "|" & ElBill & "|" & ELRem

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ' Purpose: reads a user's SecurityTable settings for a module; 0 = found (for module 0 also:
    '          the password matches gs_TempPassword when the user is the one logging in)
    Public Function gf_getSecuritySettings(ByVal ModuleID As Short, ByVal UserID As String, ByRef Settings As String, ByRef ErrMsg As String, ByVal DecryptPwd As Boolean) As Short
        Dim lcmd_Select As OleDb.OleDbCommand
        Dim lo_Result As Object
        Dim ls_Pwd As String
        Try
            gp_cnGlobal(True)
            lcmd_Select = New OleDb.OleDbCommand("SELECT Settings FROM SecurityTable WHERE ModuleID=? AND EmployeeID=?;", cnGlobal)
            lcmd_Select.Parameters.AddWithValue("@ModuleID", ModuleID)
            lcmd_Select.Parameters.AddWithValue("@EmployeeID", UserID)
            lo_Result = lcmd_Select.ExecuteScalar()
            lcmd_Select.Dispose()
            If lo_Result Is Nothing OrElse IsDBNull(lo_Result) Then
                ErrMsg = "No security settings for " & UserID
                Return 1
            End If
            Settings = CStr(lo_Result)
            If ModuleID <> 0 Then Return 0
            ' Guarantees a separator, so a row without one is treated as password only: "abc"
            ' becomes "abc|", giving password "abc".
            If InStr(Settings, "|") = 0 Then Settings = Settings & "|"
            ls_Pwd = Left(Settings, InStr(Settings, "|") - 1)
            If DecryptPwd Then ls_Pwd = Trim(gf_crypt("D", "BRINOMEX", ls_Pwd))
            ' Rebuilds the row with the processed password in front of the original remainder, so
            ' callers get plaintext in the first field when DecryptPwd is True.
            Settings = ls_Pwd & Mid(Settings, InStr(Settings, "|"))
            ' The password is checked only for the user now logging in (gs_TempUserID). An empty
            ' stored password always fails, and the comparison ignores case. On success the
            ' temporary credentials become gs_UserID and gs_Password.
            If UCase(Trim(UserID)) = UCase(Trim(gs_TempUserID)) Then
                If ls_Pwd = "" Or UCase(ls_Pwd) <> UCase(gs_TempPassword & "") Then
                    ErrMsg = "Password is incorrect"
                    Return 2
                End If
                gs_UserID = gs_TempUserID
                gs_Password = gs_TempPassword
            End If
            Return 0
        Catch ex As Exception
            ErrMsg = ex.Message
            Return -1
        End Try
    End Function

    ' Purpose: the settings a module gets when a user has none stored: "S" (supervisor) all rights,
    '          any other level only entering own time and expenses
    Public Function gf_getDefaultSecuritySettings(ByVal UserID As String, ByVal UserLevel As String, ByVal ModuleID As Short) As String
        Dim ls_Flags(19) As String
        Dim li_Index As Integer
        For li_Index = 0 To 19
            ' Index 3 is "1" at every level, and the other indexes are "1" only for level "S". The
            ' result always has 20 fields: level "H" gives "0|0|0|1|0|…" with 19 separators.
            If UserLevel = "S" Or li_Index = 3 Then ls_Flags(li_Index) = "1" Else ls_Flags(li_Index) = "0"
        Next
        gf_getDefaultSecuritySettings = Join(ls_Flags, "|")
    End Function

    ' Purpose: take Source data Src and Cryption Key to crypt or decrypt to 
    Public Function gf_crypt(ByRef Action As String, ByRef Key As String, ByRef Src As String)
        Dim sTmp As String
        Dim keyLen As Short
        Dim keyPos As Short
        Dim offset As Short
        Dim srcPos As Short
        Dim strSrcChar As Short
        Dim srcAsc As Short

        sTmp = ""
        keyLen = Key.Length

        If Action = "E" Then
            Randomize()
            ' A new random offset is drawn on each call, so encrypting the same text twice gives
            ' different output.
            offset = Rnd() * 10000 Mod 255 + 1
            sTmp = Right("0" & Hex(offset), 2)

            For srcPos = 1 To Len(Src)
                ' Mod 255 wraps large codes: code 250 with offset 10 gives 260 Mod 255 = 5.
                strSrcChar = (Asc(Mid(Src, srcPos, 1)) + offset) Mod 255
                If keyPos < keyLen Then
                    keyPos = keyPos + 1
                Else
                    keyPos = 1
                End If
                strSrcChar = strSrcChar Xor Asc(Mid(Key, keyPos, 1))

                sTmp = sTmp & Right("0" & Hex(strSrcChar), 2)
                offset = strSrcChar
            Next srcPos
        ElseIf Action = "D" Then
            offset = Val("&H" & Left(Src, 2))

            For srcPos = 3 To Len(Src) Step 2
                strSrcChar = Val("&H" & Trim(Mid(Src, srcPos, 2)))
                If keyPos < keyLen Then
                    keyPos = keyPos + 1
                Else
                    keyPos = 1
                End If
                srcAsc = strSrcChar Xor Asc(Mid(Key, keyPos, 1))

                ' Undoes the shift. Continuing the example, 5 is not above 10, so 255 + 5 - 10 =
                ' 250. Code 65 with offset 10 was stored as 75, which decodes as 75 - 10 = 65.
                If srcAsc <= offset Then
                    srcAsc = 255 + srcAsc - offset
                Else
                    srcAsc = srcAsc - offset
                End If
                sTmp = sTmp & Chr(srcAsc)
                offset = strSrcChar
            Next srcPos
        End If

        gf_crypt = sTmp

    End Function


    '---
    Public Const EXPIRE_TERM As Short = 90
    '---
    Public gi_PassedSecurity As Short

    Public gi_keycheck As Short
    Public gi_chkKey As Boolean
    Public gs_ExpDate As String
    Public gs_RegKey As String
    ''' <summary>
    ''' These match VB MsgBox style sums: 64 is information with OK, 36 is question with Yes/No (32
    ''' + 4), 16 is critical with OK, and 20 is critical with Yes/No (16 + 4).
    ''' </summary>
    Public Const msgInfoOK As Short = 64
    Public Const msgQYN As Short = 36
    Public Const msgCOK As Short = 16
    Public Const msgCYN As Short = 20
End Module
