Imports BQTimeLock90Net

Module TimeLockRegLic

#Region "Declarations"
    Public gs_ProdCode As String
    Public gs_ProdFlavor As String
    Public gs_ProdName As String
    Public gs_ProdAppendChars As String
    ''' <summary>
    ''' The value is set to 1 in evaluation cases 999 and 1000 of gf_LicKeyCheck70.
    ''' </summary>
    Public gvi_NumOfPaidCEUsers As Short  '0 means it is an evaluation copy in all otherwise cases the value would be equal to the number of paid users
    Public gs_Lickey As String   'The master license key read from the database

#End Region

#Region "Public functions"
    Declare Function gf_WriteRegKey Lib "BQTimeLock90.dll" (ByVal strRegKey As String, ByVal strProdCode As String, ByVal strAppendChars As String) As Integer
    Declare Function IsRegKeyOK Lib "BQTimeLock90.dll" (ByVal strRegKey As String, ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String) As Integer
    Declare Function IsLicKeyOk Lib "BQTimeLock90.dll" Alias "IsLicKeyOk" (ByVal strLicKey As String, ByVal strNUsers As String, ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String) As Integer

    Public Function gf_CheckTimeLock(ByVal pls_CoName As String, ByVal pls_ProdCode As String, ByVal pls_ProdName As String, ByVal pls_ProdAppendChar As String) As Integer
        Dim li_Rtn As Integer = -1
        Dim oTimeLock As New BQTimeLock

        ' The DLL takes the append characters before the product name, which is the reverse of
        ' this function's parameter order.
        li_Rtn = oTimeLock.CheckTimeLock(pls_CoName, pls_ProdCode, pls_ProdAppendChar, pls_ProdName, gs_AppPath & "\BillQuickCE2008.chm", 3, 0, "", "")

        oTimeLock = Nothing

        gf_CheckTimeLock = li_Rtn
    End Function

    ''' <summary>
    ''' Returns Integer, so True comes back as -1 and False as 0. When no key is stored at all,
    ''' li_ReturnCode stays 0, no assignment is made and the default 0 is returned.
    ''' </summary>
    Public Function gf_CheckLicensing(ByVal pls_Connection As OleDb.OleDbConnection, ByVal pls_CoName As String, ByVal pls_PrimaryProdCode As String, ByVal pls_PrimaryProdName As String, ByVal pls_ProdAppendChar As String) As Integer

        Dim ls_sql As String
        Dim lcmd_SelectOrders As OleDb.OleDbCommand
        Dim li_ReturnCode, lvi_AddlUsers As Integer
        Dim lcmd_ReturnVal As Short
        Dim ls_RowAndCol, ls_Rng As String
        Dim ls_ProdCodeEnt, ls_ProdCodePro, ls_ProdCodeBas, ls_ProdCodeLite As String
        Dim ls_BillQuickCELicKey As Object
        Dim ls_ProdCode As String

        ' These defaults are set before any lookup, so if no edition matches, the globals are left
        ' as Enterprise with 0 paid users.
        gs_ProdFlavor = "ENT"
        gs_ProdCode = pls_PrimaryProdCode & "E"
        gs_ProdName = pls_PrimaryProdName & " Enterprise"
        gs_ProdAppendChars = pls_ProdAppendChar
        gs_Lickey = ""
        gvi_NumOfPaidCEUsers = 0

        '----- Product code for the product for which licensing needs to be checked
        ls_ProdCodeEnt = pls_PrimaryProdCode & "E"
        ls_ProdCodePro = pls_PrimaryProdCode & "P"
        ls_ProdCodeBas = pls_PrimaryProdCode & "B"
        ls_ProdCodeLite = pls_PrimaryProdCode & "L"

        lvi_AddlUsers = 999
        lcmd_ReturnVal = 0
        lcmd_SelectOrders = New OleDb.OleDbCommand
        lcmd_SelectOrders.Connection = pls_Connection

        '----- check for the Enterprise version of the software --------
        lcmd_SelectOrders.CommandText = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & ls_ProdCodeEnt & "';"
        ls_BillQuickCELicKey = lcmd_SelectOrders.ExecuteScalar()
        If ((ls_BillQuickCELicKey Is Nothing) Or (IsDBNull(ls_BillQuickCELicKey))) = False Then
            gs_Lickey = ls_BillQuickCELicKey
        End If
        If gs_Lickey <> "" Then
            lcmd_ReturnVal = 0
            ' The loop probes user counts 0 through 500, up to 501 calls per edition. The first
            ' count the DLL accepts is kept, so it is the lowest matching count. The Short is
            ' passed to a String parameter, so 5 is sent as "5".
            While lcmd_ReturnVal <= 500
                li_ReturnCode = IsLicKeyOk(gs_Lickey, lcmd_ReturnVal, pls_CoName, ls_ProdCodeEnt, gs_ProdAppendChars)
                If li_ReturnCode = 0 Then   'this means we found a valid lic key for some no. of users
                    gvi_NumOfPaidCEUsers = lcmd_ReturnVal 'Save the no. of users for which this license key is valid
                    gs_ProdFlavor = "ENT"
                    gs_ProdCode = ls_ProdCodeEnt
                    gs_ProdName = pls_PrimaryProdName & " Enterprise"
                    gf_CheckLicensing = True
                    Exit Function
                End If  'end of If li_ReturnCode = 0 Then   'this means we found a valid lic key for some no. of users
                lcmd_ReturnVal += 1
            End While   'end of While lcmd_ReturnVal <= 500
        End If

        '----- check for the Pro version of the software --------
        lcmd_SelectOrders.CommandText = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & ls_ProdCodePro & "';"
        ls_BillQuickCELicKey = lcmd_SelectOrders.ExecuteScalar()
        If ((ls_BillQuickCELicKey Is Nothing) Or (IsDBNull(ls_BillQuickCELicKey))) = False Then
            gs_Lickey = ls_BillQuickCELicKey
        End If
        If gs_Lickey <> "" Then
            lcmd_ReturnVal = 0
            While lcmd_ReturnVal <= 500
                li_ReturnCode = IsLicKeyOk(gs_Lickey, lcmd_ReturnVal, pls_CoName, ls_ProdCodePro, gs_ProdAppendChars)
                If li_ReturnCode = 0 Then   'this means we found a valid lic key for some no. of users
                    gvi_NumOfPaidCEUsers = lcmd_ReturnVal 'Save the no. of users for which this license key is valid
                    gs_ProdFlavor = "PRO"
                    gs_ProdCode = ls_ProdCodePro
                    gs_ProdName = pls_PrimaryProdName & " Pro"
                    gf_CheckLicensing = True
                    Exit Function
                End If  'end of If li_ReturnCode = 0 Then   'this means we found a valid lic key for some no. of users
                lcmd_ReturnVal += 1
            End While   'end of While lcmd_ReturnVal <= 500
        End If

        '----- check for Basic version of the software --------
        lcmd_SelectOrders.CommandText = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & ls_ProdCodeBas & "';"
        ls_BillQuickCELicKey = lcmd_SelectOrders.ExecuteScalar()
        If ((ls_BillQuickCELicKey Is Nothing) Or (IsDBNull(ls_BillQuickCELicKey))) = False Then
            gs_Lickey = ls_BillQuickCELicKey
        End If
        If gs_Lickey <> "" Then
            lcmd_ReturnVal = 0
            While lcmd_ReturnVal <= 500
                li_ReturnCode = IsLicKeyOk(gs_Lickey, lcmd_ReturnVal, pls_CoName, ls_ProdCodeBas, gs_ProdAppendChars)
                If li_ReturnCode = 0 Then   'this means we found a valid lic key for some no. of users
                    gvi_NumOfPaidCEUsers = lcmd_ReturnVal 'Save the no. of users for which this license key is valid
                    gs_ProdFlavor = "BAS"
                    gs_ProdCode = ls_ProdCodeBas
                    gs_ProdName = pls_PrimaryProdName & " Basic"
                    gf_CheckLicensing = True ' -1
                    Exit Function
                End If  'end of If li_ReturnCode = 0 Then   'this means we found a valid lic key for some no. of users
                lcmd_ReturnVal += 1
            End While   'end of While lcmd_ReturnVal <= 500
        End If

        'check for user licensing
        If li_ReturnCode <> 0 Then
            gf_CheckLicensing = False
        End If

    End Function

    ''' <summary>
    ''' Returns 0 only when the key validates and the write also returns 0. An invalid key is never
    ''' written, and any failure gives -1.
    ''' </summary>
    Public Function gf_ValidateAndSaveRegKey(ByVal pls_RegistrationKeys As String, ByVal pls_CoName As String, ByVal pls_ProdCode As String, ByVal pls_ProdAppendChar As String) As Integer

        'This function saves the just validated reg keys in the registry

        Dim li_ReturnCode As Integer

        li_ReturnCode = IsRegKeyOK(pls_RegistrationKeys, pls_CoName, pls_ProdCode, pls_ProdAppendChar)

        If li_ReturnCode = 0 Then
            If gf_WriteRegKey(pls_RegistrationKeys, pls_ProdCode, pls_ProdAppendChar) = 0 Then
                gf_ValidateAndSaveRegKey = 0
            Else
                gf_ValidateAndSaveRegKey = -1
            End If
        Else
            gf_ValidateAndSaveRegKey = -1
        End If

    End Function

    ''' <summary>
    ''' Unlike gf_CheckLicensing, this also tries Lite. It sets gs_ProdName to pls_ProdName without
    ''' an edition suffix. An empty pls_LicenseKey means the stored key is used instead.
    ''' </summary>
    Public Function gf_ValidateLicenseKey(ByVal pls_CoName As String, ByVal pls_ProdCode As String, ByVal pls_ProdName As String, ByVal pls_ProdAppendChar As String, ByVal pls_LicenseKey As String) As Boolean

        Dim li_ReturnCode As Integer
        Dim lcmd_ReturnVal As Short
        Dim ls_ProdCode, ls_ProdCodeEnt, ls_ProdCodePro, ls_ProdCodeBas, ls_ProdCodeLite As String

        ' The stored key is looked up under pls_ProdCode as given, with no edition letter
        ' appended.
        If pls_LicenseKey = "" Then
            gs_Lickey = gf_ExecuteQueryScalar("SELECT LicKey FROM BQLicense WHERE ProductCode = '" & pls_ProdCode & "';", Nothing)
        Else
            gs_Lickey = pls_LicenseKey
        End If


        '----- Product code(s) for the product for which license key file needs to be created
        ls_ProdCodeEnt = pls_ProdCode & "E"
        ls_ProdCodeBas = pls_ProdCode & "B"
        ls_ProdCodePro = pls_ProdCode & "P"
        ls_ProdCodeLite = pls_ProdCode & "L"

        If gs_Lickey <> "" Then

            'Enterprise
            lcmd_ReturnVal = 0
            While lcmd_ReturnVal <= 500
                li_ReturnCode = IsLicKeyOk(gs_Lickey, lcmd_ReturnVal, pls_CoName, ls_ProdCodeEnt, "2008V900")

                If li_ReturnCode = 0 Then   'this means we found a valid lic key for some no. of users
                    gvi_NumOfPaidCEUsers = lcmd_ReturnVal
                    gs_ProdCode = ls_ProdCodeEnt
                    gs_ProdName = pls_ProdName
                    gs_ProdFlavor = "ENT"
                    gf_ValidateLicenseKey = True
                    Exit Function
                End If
                lcmd_ReturnVal += 1
            End While   'end of While lcmd_ReturnVal <= 500

            'Pro
            lcmd_ReturnVal = 0
            While lcmd_ReturnVal <= 500
                li_ReturnCode = IsLicKeyOk(gs_Lickey, lcmd_ReturnVal, pls_CoName, ls_ProdCodePro, "2008V900")

                If li_ReturnCode = 0 Then   'this means we found a valid lic key for some no. of users
                    gvi_NumOfPaidCEUsers = lcmd_ReturnVal
                    gs_ProdCode = ls_ProdCodePro
                    gs_ProdName = pls_ProdName
                    gs_ProdFlavor = "PRO"
                    gf_ValidateLicenseKey = True
                    Exit Function
                End If
                lcmd_ReturnVal += 1
            End While   'end of While lcmd_ReturnVal <= 500

            'Basic
            lcmd_ReturnVal = 0
            While lcmd_ReturnVal <= 500
                li_ReturnCode = IsLicKeyOk(gs_Lickey, lcmd_ReturnVal, pls_CoName, ls_ProdCodeBas, "2008V900")

                If li_ReturnCode = 0 Then   'this means we found a valid lic key for some no. of users
                    gvi_NumOfPaidCEUsers = lcmd_ReturnVal
                    gs_ProdCode = ls_ProdCodeBas
                    gs_ProdName = pls_ProdName
                    gs_ProdFlavor = "BAS"
                    gf_ValidateLicenseKey = True
                    Exit Function
                End If
                lcmd_ReturnVal += 1
            End While   'end of While lcmd_ReturnVal <= 500

            'Lite
            lcmd_ReturnVal = 0
            While lcmd_ReturnVal <= 500
                li_ReturnCode = IsLicKeyOk(gs_Lickey, lcmd_ReturnVal, pls_CoName, ls_ProdCodeLite, "2008V900")

                If li_ReturnCode = 0 Then   'this means we found a valid lic key for some no. of users
                    gvi_NumOfPaidCEUsers = lcmd_ReturnVal
                    gs_ProdCode = ls_ProdCodeLite
                    gs_ProdName = pls_ProdName
                    gs_ProdFlavor = "LITE"
                    gf_ValidateLicenseKey = True
                    Exit Function
                End If
                lcmd_ReturnVal += 1
            End While   'end of While lcmd_ReturnVal <= 500

        End If

        '----- If we reach till here we haven't been able to find any valid lic key
        gf_ValidateLicenseKey = False

    End Function

    Public Sub gf_ValidateLicKey(ByVal pobjStrLicensekey As String)
        Dim lobjOleDbCommand As OleDb.OleDbCommand
        Dim lstrSqlString As String
        Dim lobjOleDbDataReader As OleDb.OleDbDataReader
        Dim lobjScalar As Object
        pobjStrLicensekey = Trim(pobjStrLicensekey)
        ' A blank key, including all spaces once trimmed, shows a message and exits without
        ' touching the database.
        If pobjStrLicensekey = "" Then
            MsgBox("Please Enter the Valid License Key", MsgBoxStyle.Critical, "BillQuick CE")
            Exit Sub
        End If

        gp_cnGlobal(True)
        lstrSqlString = "SELECT CoName FROM Company;"
        lobjOleDbCommand = New OleDb.OleDbCommand(lstrSqlString, cnGlobal)

        lobjScalar = lobjOleDbCommand.ExecuteScalar()
        If lobjScalar Is Nothing = False Or IsDBNull(lobjScalar) Then
            Try
                lobjOleDbDataReader = lobjOleDbCommand.ExecuteReader()
                While lobjOleDbDataReader.Read()
                    gs_CoName = lobjOleDbDataReader("CoName") & "" & ""
                End While
            Catch ex As Exception
                MessageBox.Show(ex.Message + vbNewLine + "(" + ex.StackTrace + ")" + vbNewLine)
                ' If the company name cannot be read, validation still runs with an empty name.
                gs_CoName = ""
            Finally
                If lobjOleDbDataReader.IsClosed = False Then
                    lobjOleDbDataReader.Close()
                    lobjOleDbDataReader = Nothing
                End If

            End Try

        Else
            MessageBox.Show("Company Name is blank! Can not validate license key", "Message", MessageBoxButtons.OK)
        End If

        If gf_ValidateLicenseKey(gs_CoName, "CE08", "BillQuick CE 2008", "2008V900", pobjStrLicensekey) = True Then
            ' More employees than paid users sets gi_ForceLogin.
            If gl_NumofEmp > gvi_NumOfPaidCEUsers Then

                gi_ForceLogin = True
            End If
            Dim lobjInt As Long = 0
            Dim lstrProdCode As String
            lstrProdCode = gs_ProdCode

            ' If a row already exists for the matched edition code, its key is updated. Otherwise
            ' a new row is inserted with the paid user count.
            lstrSqlString = "SELECT Count(ProductCode) FROM BQLicense WHERE ProductCode = '" & lstrProdCode & "';"

            lobjOleDbCommand = New OleDb.OleDbCommand(lstrSqlString, cnGlobal)
            lobjInt = lobjOleDbCommand.ExecuteScalar()
            lobjOleDbCommand.Cancel()

            If lobjInt > 0 Then
                ' OleDb binds ? placeholders by position, not by name. Parameters must be added in
                ' placeholder order: LicKey then ProductCode here.
                lstrSqlString = "UPDATE BQLicense SET LicKey = ? WHERE ProductCode = ?;"
                lobjOleDbCommand.Parameters.AddWithValue("@LicKey", gs_Lickey)
                lobjOleDbCommand.Parameters.AddWithValue("@ProductCode", gs_ProdCode)
            ElseIf gs_DataProvider = "JET" Then
                ' Jet needs # around date literals. Other providers get the date as a quoted
                ' string.
                lstrSqlString = "INSERT INTO BQlicense(ProductCode,lickey,NumofUsers,LastUpdated) VALUES(? ,?," & gvi_NumOfPaidCEUsers & ",#" & Now() & "#);"
                ' In the INSERT, ProductCode comes before LicKey, the reverse of the UPDATE.
                lobjOleDbCommand.Parameters.AddWithValue("@ProductCode", gs_ProdCode)
                lobjOleDbCommand.Parameters.AddWithValue("@LicKey", gs_Lickey)
            Else
                lstrSqlString = "INSERT INTO BQlicense(ProductCode,lickey,NumofUsers,LastUpdated) VALUES(? ,?," & gvi_NumOfPaidCEUsers & ",'" & Now() & "');"
                lobjOleDbCommand.Parameters.AddWithValue("@ProductCode", gs_ProdCode)
                lobjOleDbCommand.Parameters.AddWithValue("@LicKey", gs_Lickey)
            End If
            lobjOleDbCommand.CommandText = lstrSqlString
            lobjOleDbCommand.ExecuteNonQuery()
            lobjOleDbCommand = Nothing

        Else
            MessageBox.Show("License key is Invalid.", "Message", MessageBoxButtons.OK)
        End If


    End Sub

#End Region

#Region "Routine to call appropriate Registration/ License key check"

    ''' <summary>
    ''' Licensing runs before the time lock so that gs_ProdCode passed to the time lock is the
    ''' edition just found, or the Enterprise default.
    ''' </summary>
    Public Function gf_LicKeyCheck70(ByRef pCN As OleDb.OleDbConnection) As Integer
        Dim li_ReturnCode, li_TimeLockReturnCode, li_LicReturnCode As Integer

        ' With no company name, nothing is checked: evaluation mode is set and 0 is returned.
        If gs_CoName <> "" Then
            '----- first call the license key check function
            li_LicReturnCode = gf_CheckLicensing(cnGlobal, gs_CoName, "CE08", _
                                                 "BillQuick CE 2008", "2008V900")
            '----- second call the time lock/ eval reg check function
            li_TimeLockReturnCode = gf_CheckTimeLock(gs_CoName, gs_ProdCode, "BillQuick CE 2008", "2008V900")
        Else
            gb_InEvalMode = True
            gf_LicKeyCheck70 = 0
            Exit Function
        End If

        Select Case li_TimeLockReturnCode
            '----- If the program runs succesfully and no more eval tries left (else without error)
            Case 0
                ' Licensing is run again to reset the edition globals. Its return value is not
                ' used.
                li_LicReturnCode = gf_CheckLicensing(cnGlobal, gs_CoName, "CE08", _
                                     "BillQuick CE 2008", "2008V900")
                gb_InEvalMode = False
                gf_LicKeyCheck70 = 0

            ' Codes 999 and 1000 are handled identically: evaluation mode, Enterprise edition, and
            ' at least one user.
            Case 999
                If gvi_NumOfPaidCEUsers = 0 Then
                    gvi_NumOfPaidCEUsers = 1
                End If
                gs_ProdFlavor = "ENT"
                gs_ProdCode = "CE08E"
                gs_ProdName = "BillQuick CE Enterprise"
                gb_InEvalMode = True

                gf_LicKeyCheck70 = 0

            Case 1000
                If gvi_NumOfPaidCEUsers = 0 Then
                    gvi_NumOfPaidCEUsers = 1
                End If
                gs_ProdFlavor = "ENT"
                gs_ProdCode = "CE08E"
                gs_ProdName = "BillQuick CE Enterprise"
                gb_InEvalMode = True

                gf_LicKeyCheck70 = 0

            ' Any other time-lock code is passed back to the caller with evaluation mode on.
            Case Else
                gb_InEvalMode = True

                gf_LicKeyCheck70 = li_TimeLockReturnCode

        End Select

    End Function

#End Region

End Module
