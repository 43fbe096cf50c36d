Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Data.OleDb

Module Declares

    Public gs_MinTimeInc As String

    ''' <summary>
    ''' Win32 INI-file calls in their ANSI forms. For GetPrivateProfileString the caller must pass
    ''' lpReturnedString already filled to nSize characters, because the API writes into that buffer
    ''' and returns the number of characters copied.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer


    ' Purpose: Retrieves settings from registry
    Public Function gf_GetRegSetting(ByVal AppName As String, _
                                     ByVal SectionName As String, _
                                     ByVal KeyName As String, _
                                     Optional ByVal DefaultValue As String = "", _
                                     Optional ByVal UseLocalMachine As Boolean = False) As Object

        Dim TheSetting As String
        Dim objSetting As RegistryKey
        Dim sAppPath As String
        Dim theKey As String
        '
        ' Get the key.
        theKey = KeyName.Trim

        ' Open the key.

        If UseLocalMachine Then
            sAppPath = "SOFTWARE\" & AppName & "\" & _
                          SectionName.Trim
            objSetting = Registry.LocalMachine.OpenSubKey( _
                        sAppPath)
        Else
            sAppPath = "SOFTWARE\BRINOMEX\" & AppName & "\" & _
                          SectionName.Trim
            objSetting = Registry.CurrentUser.OpenSubKey( _
                        sAppPath)
        End If
        ' If the return value is null, then the key was not
        ' previously saved to the registry. Return the default
        ' value to the calling procedure.
        If objSetting Is Nothing Then
            gf_GetRegSetting = DefaultValue
        Else
            ' If the key exists but the value is missing, GetValue's second argument also yields
            ' DefaultValue. The result is trimmed, so stored padding is dropped.
            TheSetting = objSetting.GetValue(theKey, _
                                             DefaultValue)

            ' Return the value to the calling procedure.
            Dim strTmp As String

            strTmp = TheSetting.Trim

            If objSetting Is Nothing = False Then objSetting.Close()

            gf_GetRegSetting = strTmp
        End If

    End Function


    ''' <summary>
    ''' Opens or creates the CurrentUser path that gf_GetRegSetting reads when UseLocalMachine is
    ''' False, and stores KeyValue converted to a string. Any failure is only shown in a message box
    ''' and is never raised to the caller.
    ''' </summary>
    Public Sub gf_SaveRegSetting(ByRef AppName As String, ByRef SectionName As String, ByRef KeyName As String, ByRef KeyValue As Object)
        Dim sAppPath As String
        Dim theKey As String
        Dim TheValue As String
        Try

            sAppPath = "SOFTWARE\BRINOMEX\" & AppName & "\" & _
                          SectionName.Trim
            Dim objSetting As RegistryKey
            objSetting = Registry.CurrentUser.CreateSubKey( _
                         sAppPath)
            theKey = KeyName.Trim
            TheValue = KeyValue
            objSetting.SetValue(theKey, TheValue)
            objSetting.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' BufferString is the full subkey path below HKEY_CURRENT_USER and is created if absent.
    ''' Unlike gf_SaveRegSetting there is no error handling, so registry failures propagate.
    ''' </summary>
    Public Sub gp_WritetoReg(ByRef BufferString As String, ByRef TheKey As String, ByRef TheKeyValue As String)
        '''''''''''''''''''''''''''''''''''''''''''""
        'Write To Reg
        '''''''''''''''''''''''''''''''''''''''''''
        Dim objSetting As RegistryKey
        objSetting = Registry.CurrentUser.CreateSubKey(BufferString)
        objSetting.SetValue(TheKey, TheKeyValue)
        objSetting.Close()
    End Sub

    ''' <summary>
    ''' Reads a setting from the BQSTable database table over the shared cnGlobal connection instead
    ''' of the registry. The row name is AppName_KeyName: AppName "Bill" with KeyName "Rate" looks
    ''' up "Bill_Rate". KeyName BQDBPASSWORD or an empty AppName uses KeyName alone.
    ''' </summary>
    Public Function gf_GetSettings(ByRef AppName As String, ByRef KeyName As String) As String
        On Error Resume Next
        Dim os_sql As String
        Dim cmdCustom As OleDbCommand
        Dim ls_ParamName As String

        Dim l_ckError As Boolean = False
        gp_cnGlobal(True)
        If KeyName = "BQDBPASSWORD" Or AppName = "" Then
            ls_ParamName = KeyName & ""

        Else
            ls_ParamName = AppName & "_" & KeyName

        End If
        os_sql = "SELECT ParamValue FROM BQSTable " & _
                 "WHERE ParamName = ?"
        cmdCustom = New OleDbCommand(os_sql, cnGlobal)
        ' Clearing os_sql before the query matters under On Error Resume Next: if ExecuteScalar
        ' fails, the function returns an empty string instead of the SQL text.
        os_sql = ""
        cmdCustom.Parameters.AddWithValue("@ParamName", ls_ParamName)
        ' Appending an empty string turns the Nothing returned for a missing row into "" before
        ' trimming.
        os_sql = cmdCustom.ExecuteScalar() & ""

        cmdCustom.Dispose()

        gf_GetSettings = os_sql.Trim()
    End Function

    ''' <summary>
    ''' Same as gp_WritetoReg, but under HKEY_LOCAL_MACHINE, which usually requires write rights to
    ''' that hive.
    ''' </summary>
    Public Sub gp_WritetoRegMac(ByRef BufferString As String, ByRef TheKey As String, ByRef TheKeyValue As String)
        '''''''''''''''''''''''''''''''''''''''''''""
        'Write To Reg
        '''''''''''''''''''''''''''''''''''''''''''
        Dim objSetting As RegistryKey
        objSetting = Registry.LocalMachine.CreateSubKey(BufferString)
        objSetting.SetValue(TheKey, TheKeyValue)
        objSetting.Close()
    End Sub
    ''' <summary>
    ''' The default applies only when the subkey itself is absent. When the subkey exists but lacks
    ''' the value, GetValue's result is returned as is.
    ''' </summary>
    Public Function gf_GetfromReg(ByRef keybuffer As String, ByRef KeyValue As String, Optional ByVal defaultValue As String = "") As String
        'If the value is not in the registry, Null is returned.
        Dim objkey As RegistryKey
        Dim keyvalData As String = ""
        objkey = Registry.CurrentUser.OpenSubKey(keybuffer)
        If objkey Is Nothing Then
            If defaultValue <> "" Then
                keyvalData = defaultValue
            End If
        Else
            keyvalData = objkey.GetValue(KeyValue)
        End If
        If Not objkey Is Nothing Then objkey.Close()
        gf_GetfromReg = keyvalData
    End Function

End Module
