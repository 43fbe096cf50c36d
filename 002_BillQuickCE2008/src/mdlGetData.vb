' Imports time entries and expense log entries from a device SqlCe database into the desktop OleDb
' database, with one function per table. Each function opens the device connection and reads the
' device rows whose send status is not '1'. When security is on and the all-users switch is off,
' the read is limited to the EmployeeID in txtUserID. It then walks those rows, optionally
' checking that the referenced employee, project, activity or expense exist, and applying project
' rules and tax lookups through methods and fields on objMain. Accepted rows are staged in a
' schema-only DataTable and inserted with one adapter update, while rejected rows are marked 'F'
' on the device. After a successful insert, the remaining unsent device rows are either deleted or
' marked '1', as chosen by a check box on objMain.
Imports BQUserManagment90
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win
Imports Dallerex.DesktopSqlCe

Module mdlGetData

    Private m_conn As SqlCeConnection
    ''' <summary>
    ''' Each import function replaces this with a new SqlCeDataAdapter for its own SELECT, so it
    ''' holds the adapter of the latest device read.
    ''' </summary>
    Private m_adapter As SqlCeDataAdapter
    Private m_dataset As DataSet
    Private m_datatable As DataTable
    Private m_Pipe As Pipe

    ''' <summary>
    ''' Copies unsent device time entries into the desktop TimeEntry table. Returns False when the
    ''' device connection cannot be opened, when the desktop insert fails, or when a caught device
    ''' read error is followed by gp_OpenConnectionCE(False) returning False; otherwise it reaches
    ''' the end and returns True.
    ''' </summary>
    Public Function fp_GetTimeEntriesFromPPC() As Boolean
        'Collect data from PPC and place into TimeEntry table
        Dim l_da As OleDb.OleDbDataAdapter


        Dim l_ds As DataSet
        Dim l_sActivity As String
        Dim l_sProject As String
        Dim l_sEmployee As String
        Dim l_sEmpExists As String
        Dim l_sProjExists As String
        Dim l_sActExists As String
        Dim l_iRec As Integer
        Dim l_sFilter As String

        Dim l_OleDbCommand As New OleDb.OleDbCommand    'Used to check db for data otherwise cannot read data from access
        Dim l_OleSqlCommand As New SqlCeCommand         'used to update TimeEntry Table to show record has been viewed if we cannot update


        'Data validation required
        Dim l_sSkipTEEval As String
        Dim l_sProjectStatus As String
        Dim l_sProjConType As String
        Dim l_sProjConAmt As String
        Dim l_OT As Boolean
        Dim l_stopatlimit As Boolean
        Dim l_sCalc_TotalLaborBillAmtWOExtra As String
        Dim l_sCalc_TotNonReimbExpCost As String
        Dim l_sFSID As String
        Dim l_TEBillRateCatID As String
        Dim l_sBillOrNon As String
        Dim l_Reimburse As Boolean
        Dim l_NonReimburse As Boolean
        Dim l_sg_ACRateSwitchAm As String
        Dim i As Integer
        Dim l_cb As OleDb.OleDbCommandBuilder
        Dim l_dtTimeEntry As DataTable

        Dim l_Row As DataRow
        Dim l_obj As Object
        Dim l_sConLic As String
        Dim l_fUseRulesOnImport As Boolean

        Dim l_sSQL As String
        Dim l_fRejected As Boolean
        Dim l_Param As IDbDataParameter


        ' The device connection must be opened first, because the SqlCe adapter and commands below
        ' all use m_cnGlobal; when this fails neither database is touched.
        If gp_OpenConnectionCE(True) = False Then
            fp_GetTimeEntriesFromPPC = False
            Exit Function
        End If

        l_ds = New DataSet()
        ' Called before cnGlobal is used by the desktop adapter and the lookup command below.
        gp_cnGlobal(True)

        'Open Access DB
        l_dtTimeEntry = New DataTable


        ' WHERE 1=2 matches no row, so Fill loads only the desktop TimeEntry schema; NewRow then
        ' yields rows with exactly the desktop columns, and the table holds nothing but the rows
        ' added in the loop.
        l_da = New OleDb.OleDbDataAdapter("SELECT * FROM TimeEntry WHERE 1=2;", cnGlobal)
        l_da.Fill(l_dtTimeEntry)
        ' The command builder derives an INSERT from the adapter's SELECT; l_cb is not read again,
        ' but without it the Update after the loop would have no command for the added rows.
        l_cb = New OleDb.OleDbCommandBuilder(l_da)
        'open ppc  db
        'build query for TimeEntry table depending on security
        If Not gb_AllUsersTEs And gs_SecurityOn = "Y" Then
            ' When gb_AllUsersTEs is False and security is on, only the entries of the user in
            ' txtUserID are read. The same condition picks the matching delete or mark-sent
            ' statement after the import.
            l_sSQL = "SELECT * FROM TimeEntry WHERE (((TimeEntry.TESendStatus) Is Null) Or (TimeEntry.TESendStatus)<>'1') AND TimeEntry.EmployeeID = '" & Replace(Trim$(objMain.txtUserID.Text), "'", "''") & "';"
        Else
            ' Any status other than '1' is read, including rows marked 'F' by an earlier import,
            ' so rejected entries are checked again on every import.
            l_sSQL = "SELECT * FROM TimeEntry WHERE (((TimeEntry.TESendStatus) Is Null) Or(TimeEntry.TESendStatus)<>'1');"
        End If

        ' Device rows land in the table TETableDevice of the new DataSet; the same DataSet later
        ' also holds the Project rows loaded for each entry.
        m_adapter = New SqlCeDataAdapter(l_sSQL, m_cnGlobal)
        If l_ds.Tables("TETableDevice") IsNot Nothing Then
            l_ds.Tables("TETableDevice").Clear() 'Throw Away old info
        End If

        ' Only SqlCeException, PipeException and ArgumentException are caught; each shows its
        ' message and stack trace and then ends the function with False only if
        ' gp_OpenConnectionCE(False) returns False. Any other exception leaves the function.
        Try
            m_adapter.Fill(l_ds, "TETableDevice")


        Catch sErr As SqlCeException
            MsgBox(sErr.Message & vbCrLf & sErr.StackTrace.ToString, MsgBoxStyle.Critical, "fp_GetTimeEntriesFromPPC")
            If gp_OpenConnectionCE(False) = False Then
                Return False
            End If
        Catch pErr As PipeException
            MsgBox(pErr.Message & vbCrLf & pErr.StackTrace.ToString, MsgBoxStyle.Critical, "fp_GetTimeEntriesFromPPC")
            If gp_OpenConnectionCE(False) = False Then
                Return False
            End If
        Catch pErr As ArgumentException
            MsgBox(pErr.Message & vbCrLf & pErr.StackTrace.ToString, MsgBoxStyle.Critical, "fp_GetTimeEntriesFromPPC")
            If gp_OpenConnectionCE(False) = False Then
                Return False
            End If
        End Try

        ' A read that failed made no table.
        If l_ds.Tables("TETableDevice") IsNot Nothing Then
            ' With zero device rows nothing is inserted and no device status is changed.
            If l_ds.Tables("TETableDevice").Rows.Count > 0 Then
                ' One OleDb command on the desktop connection serves every existence lookup, with
                ' only its CommandText swapped.
                With l_OleDbCommand
                    .Connection = cnGlobal
                    .CommandType = CommandType.Text
                End With

                Dim l_oleexists As OleDb.OleDbDataAdapter

                l_sFilter = ""
                ' Rows are handled in device order. Accepted ones are only staged in l_dtTimeEntry
                ' and reach the desktop at the single Update after the loop, while each rejection
                ' is written to the device at once.
                For l_iRec = 0 To l_ds.Tables("TETableDevice").Rows.Count - 1 'Before we import the record into the access db we must validate the data
                    ' Each entry starts with no minimum (0, no clamp below) until its activity's lookup sets one.
                    objMain.fd_AC_MinHours = 0
                    ' Only with chkValidateTE checked are IDs, date and hours checked; with it
                    ' cleared every device row is staged unless chkUseRules is checked and a
                    ' project rule sends it to the rejection label.
                    If objMain.chkValidateTE.CheckState = System.Windows.Forms.CheckState.Checked Then

                        'Employee ID
                        l_sFilter = "SELECT * FROM EMPLOYEE WHERE EmployeeID ='" & Replace(l_ds.Tables("TETableDevice").Rows(l_iRec)("EmployeeID") & "", "'", "''") & "'"
                        l_OleDbCommand.CommandText = l_sFilter
                        ' ExecuteScalar returns the first column of the first matching row, or
                        ' Nothing when no row matches, so an unknown EmployeeID rejects the entry.
                        ' The later checks still run, but any one failing is enough.
                        l_obj = l_OleDbCommand.ExecuteScalar
                        If l_obj Is Nothing Or IsDBNull(l_obj) Then
                            l_fRejected = True
                        End If
                        'Project ID
                        l_sFilter = "SELECT * FROM Project WHERE ProjectID ='" & Replace(l_ds.Tables("TETableDevice").Rows(l_iRec)("ProjectID") & "", "'", "''") & "'"
                        l_OleDbCommand.CommandText = l_sFilter
                        l_obj = l_OleDbCommand.ExecuteScalar
                        If l_obj Is Nothing Or IsDBNull(l_obj) Then
                            l_fRejected = True
                        End If
                        'Activity Id
                        l_sFilter = "SELECT * FROM Activity WHERE ActivityID ='" & Replace(l_ds.Tables("TETableDevice").Rows(l_iRec)("ActivityID") & "", "'", "''") & "'"
                        l_OleDbCommand.CommandText = l_sFilter
                        l_obj = l_OleDbCommand.ExecuteScalar
                        If l_obj Is Nothing Or IsDBNull(l_obj) Then
                            l_fRejected = True
                        End If

                        'Date Check
                        If IsDate(FormatDateTime(l_ds.Tables("TETableDevice").Rows(l_iRec)("TEDate"), DateFormat.ShortDate)) = False Then
                            ' The entry is rejected when its TEDate, formatted as a short date, is
                            ' not accepted by IsDate.
                            l_fRejected = True
                        End If

                        'Hours could be null
                        If IsDBNull(l_ds.Tables("TETableDevice").Rows(l_iRec)("TEHours")) Or l_ds.Tables("TETableDevice").Rows(l_iRec)("TEHours") Is Nothing Then
                            ' Null TEHours or aHours rejects the entry only when validation is on;
                            ' with it off the entry is imported and each hours column stays unset
                            ' unless its device value is non-empty.
                            l_fRejected = True
                        End If

                        'Premium Hours could be null
                        If IsDBNull(l_ds.Tables("TETableDevice").Rows(l_iRec)("aHours")) Or l_ds.Tables("TETableDevice").Rows(l_iRec)("aHours") Is Nothing Then
                            l_fRejected = True
                        End If
                    End If
                    'for all records noy just valid one.
                    If Not l_fRejected Then
                        ' The row is built before the project rules run, so a rule that jumps to
                        ' the rejection label leaves it created but never added, and it is
                        ' discarded.
                        l_Row = l_dtTimeEntry.NewRow
                        ' The desktop row gets a new Guid key; the device TEID is used only to
                        ' mark a rejected row on the device.
                        l_Row("TEID") = Guid.NewGuid()
                        ' Appending "" turns DBNull into empty text, so a missing ID or
                        ' description is stored as an empty string rather than null; TEDate is
                        ' copied as it is.
                        l_Row("EmployeeID") = l_ds.Tables("TETableDevice").Rows(l_iRec)("EmployeeID") & ""
                        l_Row("ProjectID") = l_ds.Tables("TETableDevice").Rows(l_iRec)("ProjectID") & ""
                        l_Row("ActivityID") = l_ds.Tables("TETableDevice").Rows(l_iRec)("ActivityID") & ""
                        l_Row("TEDescription") = l_ds.Tables("TETableDevice").Rows(l_iRec)("TEDescription") & ""
                        l_Row("TEDate") = l_ds.Tables("TETableDevice").Rows(l_iRec)("TEDate")
                        ' Math.Abs(CShort(x)) * -1 maps any non-zero device flag to -1 and 0 to 0:
                        ' 1 gives -1, -1 gives -1, 0 gives 0. The same conversion is used for
                        ' TEOT, TEPosted, IsSub and the expense flags.
                        l_Row("TEBill") = Math.Abs(CShort(l_ds.Tables("TETableDevice").Rows(l_iRec)("TEBillable"))) * -1

                        'Costs
                        objMain.fs_CostRate = l_ds.Tables("TETableDevice").Rows(l_iRec)("TECostRate") & ""
                        If Trim$(objMain.fs_CostRate) = "" Then
                            objMain.fs_CostRate = 0
                        End If
                        objMain.fs_BillRate = l_ds.Tables("TETableDevice").Rows(l_iRec)("TEBillRate") & ""
                        If Trim$(objMain.fs_BillRate) = "" Then 'if null make 0
                            objMain.fs_BillRate = 0
                        End If

                        'This changes toll rates.  No validation for this right now
                        If objMain.chkUseRules.CheckState = System.Windows.Forms.CheckState.Checked Then
                            'Project Table
                            l_oleexists = New OleDb.OleDbDataAdapter("SELECT Project.* FROM Project WHERE ProjectID ='" & Replace(l_ds.Tables("TETableDevice").Rows(l_iRec)("ProjectID") & "", "'", "''") & "'", cnGlobal)
                            ' Fill appends to an existing table, so the Project rows of the
                            ' previous entry are cleared first; otherwise earlier projects would
                            ' be walked again for this entry.
                            If l_ds.Tables("Project") IsNot Nothing Then
                                l_ds.Tables("Project").Clear() 'Throw Away old info
                            End If
                            ' The adapter is disposed right after the fill; the loaded rows stay
                            ' in l_ds.
                            l_oleexists.Fill(l_ds, "Project")
                            l_oleexists.Dispose()
                            l_oleexists = Nothing
                            With l_ds.Tables("Project")

                                ' Every project row with the entry's ProjectID is evaluated; with
                                ' no match the loop body never runs and the entry is staged
                                ' without any rule or tax call.
                                For i = 0 To l_ds.Tables("Project").Rows.Count - 1
                                    l_sProjectStatus = .Rows(i)("ProjectStatus") & ""
                                    Select Case l_sProjectStatus
                                        ' An entry on a project with one of these statuses jumps
                                        ' to the rejection label, so the staged row is dropped and
                                        ' the device row is marked 'F'.
                                        Case "Completed", "Hold", "Inactive", "Main"
                                            GoTo gTETaxes
                                    End Select

                                    l_sProjConType = .Rows(i)("ProjectConType") & ""
                                    l_sProjConAmt = .Rows(i)("ProjectConAmt") & ""
                                    ' Blank amounts become "0" so the CDbl conversions in the
                                    ' limit test do not throw on empty text.
                                    If l_sProjConAmt = "" Then
                                        l_sProjConAmt = "0"
                                    End If

                                    l_sCalc_TotalLaborBillAmtWOExtra = .Rows(i)("Calc_TotalLaborBillAmtWOExtra") & ""
                                    If l_sCalc_TotalLaborBillAmtWOExtra = "" Then
                                        l_sCalc_TotalLaborBillAmtWOExtra = "0"
                                    End If
                                    l_sCalc_TotNonReimbExpCost = .Rows(i)("Calc_TotNonReimbExpCost") & ""
                                    If l_sCalc_TotNonReimbExpCost = "" Then
                                        l_sCalc_TotNonReimbExpCost = "0"
                                    End If
                                    l_stopatlimit = False
                                    If Not IsDBNull(.Rows(i)("StopatLimit")) Then
                                        l_stopatlimit = .Rows(i)("StopatLimit")
                                    End If
                                    If Not IsDBNull(l_ds.Tables("TETableDevice").Rows(l_iRec)("TEOT")) Then
                                        l_OT = l_ds.Tables("TETableDevice").Rows(l_iRec)("TEOT")
                                    End If
                                    ' The limit test applies only to projects with StopatLimit set
                                    ' and to entries that are not overtime. Example: ProjectConAmt
                                    ' 1000, labor billed 800 and non-reimbursable expense cost 250
                                    ' give 1050, which exceeds 1000, so the entry is rejected;
                                    ' with ProjectConAmt 1100 it passes.
                                    If l_stopatlimit And Not l_OT Then
                                        If CDbl(l_sProjConAmt) < (CDbl(l_sCalc_TotalLaborBillAmtWOExtra) + CDbl(l_sCalc_TotNonReimbExpCost)) Then
                                            GoTo gTETaxes
                                        End If
                                    End If
                                    If Not IsDBNull(.Rows(i)("SkipTEEval")) Then
                                        objMain.fi_ProjSkipEval = .Rows(i)("SkipTEEval")
                                    Else
                                        objMain.fi_ProjSkipEval = 0
                                    End If
                                    l_sFSID = .Rows(i)("FSID") & ""
                                    'We only want to call this if we actually need to detaect a change
                                    If Trim$(l_sFSID) <> "" Then
                                        With l_ds.Tables("TETableDevice")
                                            ' The overtime flag is passed in the same 0/-1 form
                                            ' stored in the row, together with the project's
                                            ' ACRateSwitch. No tax lookup is made in this branch.
                                            objMain.fp_FeeSchedCheck(.Rows(l_iRec)("EmployeeID") & "", .Rows(l_iRec)("ProjectID") & "", .Rows(l_iRec)("ActivityID") & "",
                                                                     l_sFSID & "", Math.Abs(CShort(.Rows(l_iRec)("TEOT"))) * -1,
                                                                     l_ds.Tables("project").Rows(i)("ACRateSwitch") & "")
                                        End With
                                    Else
                                        'Check Here to see if Project is tax exempted..if so do not lookup tax
                                        If gf_IsProjectTaxExempted(l_Row("ProjectID")) Then
                                            ' An exempt project gets all three tax rates and the
                                            ' tax flag set to 0.
                                            objMain.fd_Tax1_Rate = 0
                                            objMain.fd_Tax2_Rate = 0
                                            objMain.fd_Tax3_Rate = 0
                                            objMain.fd_TETaxFlag = 0
                                        Else
                                            ' Otherwise fp_GetActivityTax is called with the
                                            ' entry's ActivityID; the row's tax columns are read
                                            ' later from objMain's fd_Tax fields.
                                            objMain.fp_GetActivityTax(l_ds.Tables("TETableDevice").Rows(l_iRec)("ActivityID"))
                                        End If
                                    End If
                                Next i
                            End With
                        End If


                        'timeentry
                        'Hours validate
                        If objMain.chkValidateTE.CheckState = CheckState.Checked Then
                            ' With validation on, both hour values go through
                            ' objMain.ff_RedoHours, and only TEHours is then raised to
                            ' objMain.fd_AC_MinHours. Example: with a minimum of 0.5, a result of
                            ' 0.25 stores 0.5, while 1.75 is kept.
                            l_Row("TEHours") = objMain.ff_RedoHours(l_ds.Tables("TETableDevice").Rows(l_iRec)("TEHours"))
                            If l_Row("TEHours") < objMain.fd_AC_MinHours Then
                                l_Row("TEHours") = objMain.fd_AC_MinHours
                            End If
                            l_Row("aHours") = objMain.ff_RedoHours(l_ds.Tables("TETableDevice").Rows(l_iRec)("aHours"))
                        Else
                            ' With validation off, an empty hour value leaves its column unset and
                            ' only non-empty values are converted with CDbl; the minimum still
                            ' applies to TEHours.
                            If l_ds.Tables("TETableDevice").Rows(l_iRec)("TEHours") & "" <> "" Then
                                l_Row("TEHours") = CDbl(l_ds.Tables("TETableDevice").Rows(l_iRec)("TEHours"))
                                If l_Row("TEHours") < objMain.fd_AC_MinHours Then
                                    l_Row("TEHours") = objMain.fd_AC_MinHours
                                End If
                            End If
                            If l_ds.Tables("TETableDevice").Rows(l_iRec)("aHours") & "" <> "" Then
                                l_Row("aHours") = CDbl(l_ds.Tables("TETableDevice").Rows(l_iRec)("aHours"))
                            End If
                        End If

                        ' The rate fields are checked for blank again because objMain's fields are
                        ' shared with the rule calls above; both are stored as Double.
                        If Trim$(objMain.fs_CostRate) = "" Then
                            objMain.fs_CostRate = 0
                        End If
                        l_Row("TECostRate") = CDbl(objMain.fs_CostRate)
                        If Trim$(objMain.fs_BillRate) = "" Then
                            objMain.fs_BillRate = 0
                        End If
                        l_Row("TEBillRate") = CDbl(objMain.fs_BillRate)

                        'Memo Validation
                        If IsDBNull(l_ds.Tables("TETableDevice").Rows(l_iRec)("TEMemo")) Or Trim$(l_ds.Tables("TETableDevice").Rows(l_iRec)("TEMemo") & "") = "" Then
                            ' TEMemoExists is -1 for a memo that is non-blank after trimming and 0
                            ' for null or whitespace; the stored memo keeps its original spacing.
                            l_Row("TEMemo") = ""
                            l_Row("TEMemoExists") = 0
                        Else
                            l_Row("TEMemo") = l_ds.Tables("TETableDevice").Rows(l_iRec)("TEMemo") & ""
                            l_Row("TEMemoExists") = -1
                        End If

                        ' TEXtraWork is copied as it is, without the 0/-1 conversion used for the
                        ' other flags.
                        l_Row("TEXtraWork") = l_ds.Tables("TETableDevice").Rows(l_iRec)("TEXtraWork")
                        l_Row("ProjectName") = l_ds.Tables("TETableDevice").Rows(l_iRec)("ProjectName") & ""
                        l_Row("TEOT") = Math.Abs(CShort(l_ds.Tables("TETableDevice").Rows(l_iRec)("TEOT"))) * -1
                        l_Row("TEPosted") = Math.Abs(CShort(l_ds.Tables("TETableDevice").Rows(l_iRec)("TEPosted"))) * -1
                        ' Tax columns take objMain's tax fields as they stand now: from this
                        ' entry's lookup above or, when no lookup ran for it, whatever those
                        ' fields already held.
                        l_Row("TETax1") = objMain.fd_Tax1_Rate
                        l_Row("TETax2") = objMain.fd_Tax2_Rate
                        l_Row("TETax3") = objMain.fd_Tax3_Rate
                        l_Row("TETaxFlag") = objMain.fd_TETaxFlag
                        ' Every imported row starts with these fixed values whatever the device
                        ' row holds; only the flag choice below can change TEFlag1 to TEFlag3.
                        l_Row("TEFlag1") = 0
                        l_Row("TEFlag2") = 0
                        l_Row("TEFlag3") = 0
                        l_Row("TECompTime") = 0
                        l_Row("WUD") = 1
                        l_Row("ApprovalStatus") = 0
                        l_Row("TEBillStatus") = "N"
                        l_Row("ShowMemoOnInvoice") = -1
                        l_Row("ShowMemoOnJournal") = 0


                        ' LastUpdated is the import time converted to UTC, not a value from the
                        ' device.
                        l_Row("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(CDate(Now)) 'convert time to UTC
                        ' When chkFlagTE is checked, cmbFlagNum text "1", "2" or "3" sets the
                        ' matching flag to -1; any other text leaves all three at 0.
                        If objMain.chkFlagTE.CheckState = System.Windows.Forms.CheckState.Checked And objMain.cmbFlagNum.Text <> "" Then
                            Select Case objMain.cmbFlagNum.Text
                                Case "1"
                                    l_Row("TEFlag1") = -1
                                Case "2"
                                    l_Row("TEFlag2") = -1
                                Case "3"
                                    l_Row("TEFlag3") = -1
                            End Select
                        End If

                        'Start and Stop Times
                        If Not IsDBNull(l_ds.Tables("TETableDevice").Rows(l_iRec)("startTime")) Then
                            ' Start and stop times are copied only when present, so null device
                            ' values leave the desktop columns unset.
                            l_Row("StartTime") = l_ds.Tables("TETableDevice").Rows(l_iRec)("startTime")
                        End If
                        If Not IsDBNull(l_ds.Tables("TETableDevice").Rows(l_iRec)("stopTime")) Then
                            l_Row("stopTime") = l_ds.Tables("TETableDevice").Rows(l_iRec)("stopTime")
                        End If

                        l_Row("IsSub") = Math.Abs(CShort(l_ds.Tables("TETableDevice").Rows(l_iRec)("IsSub"))) * -1

                        ' The row is added in Added state, and the Update after the loop inserts
                        ' it.
                        l_dtTimeEntry.Rows.Add(l_Row)
                    Else
' Reached either with l_fRejected set or by a GoTo from the project rules. The device row is
' marked 'F', so it is never inserted, and the delete and mark-sent statements below leave it on
' the device.
gTETaxes:
                        l_sSQL = "UPDATE TimeEntry SET TimeEntry.TESendStatus = 'F' WHERE TimeEntry.TEID = @TEID"
                        l_OleSqlCommand.Connection = m_cnGlobal
                        l_OleSqlCommand.CommandText = l_sSQL
                        ' The same command serves every rejected row and the final statement, so
                        ' its parameters are cleared before @TEID is added and again afterwards;
                        ' otherwise a second rejection would carry two parameters.
                        l_OleSqlCommand.Parameters.Clear()
                        l_Param = l_OleSqlCommand.CreateParameter()
                        l_Param.ParameterName = "@TEID"
                        ' The value is the device TEID, not the Guid given to the desktop row.
                        l_Param.Value = l_ds.Tables("TETableDevice").Rows(l_iRec)("TEID")
                        l_OleSqlCommand.Parameters.Add(l_Param)
                        l_OleSqlCommand.ExecuteNonQuery()
                        l_OleSqlCommand.Parameters.Clear()
                    End If
                    ' Validation only ever sets the flag to True, so it is reset for each record;
                    ' without this, one rejection would reject every later entry.
                    l_fRejected = False
                Next
                Try
                    ' All staged rows are inserted by one Update. The 'F' marks already written
                    ' for rejected rows stay in place if this fails.
                    l_da.Update(l_dtTimeEntry)
                Catch pemp As Exception
                    System.Windows.Forms.MessageBox.Show(pemp.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' The device entries stay unsent, to come again on the next sync.
                    Return False
                Finally
                    ' Finally releases the table reference and disposes the desktop adapter
                    ' whether or not the insert succeeded.
                    l_dtTimeEntry = Nothing
                    l_da.Dispose()
                End Try


                l_OleDbCommand.Dispose()
                ' Once the insert has succeeded, the accepted device rows are either deleted, when
                ' chkDeleteTE is checked, or marked '1'. Both statements skip rows marked 'F'.
                If objMain.chkDeleteTE.CheckState = CheckState.Checked Then

                    ' DoEvents lets the window process pending messages around the device
                    ' statements.
                    Application.DoEvents()
                    ' The same security condition as the read picks the user-filtered statement.
                    If Not gb_AllUsersTEs And gs_SecurityOn = "Y" Then
                        l_sSQL = "DELETE FROM TimeEntry WHERE ((TimeEntry.TESendStatus) Is Null Or ((TimeEntry.TESendStatus)<>'1' And (TimeEntry.TESendStatus)<>'F')) AND TimeEntry.EmployeeID ='" & Replace(objMain.txtUserID.Text, "'", "''") & "';"
                    Else
                        l_sSQL = "DELETE FROM TimeEntry WHERE TimeEntry.TESendStatus Is Null Or (TimeEntry.TESendStatus <> '1' And TimeEntry.TESendStatus <> 'F');"
                    End If
                    l_OleSqlCommand.Connection = m_cnGlobal
                    l_OleSqlCommand.CommandText = l_sSQL
                    l_OleSqlCommand.ExecuteNonQuery()

                    Application.DoEvents()
                Else
                    Application.DoEvents()
                    If Not gb_AllUsersTEs And gs_SecurityOn = "Y" Then
                        l_sSQL = "UPDATE TimeEntry SET TimeEntry.TESendStatus = '1' WHERE ((TimeEntry.TESendStatus) Is Null Or ((TimeEntry.TESendStatus)<>'1' AND (TimeEntry.TESendStatus)<>'F')) AND TimeEntry.EmployeeID ='" & Replace(objMain.txtUserID.Text, "'", "''") & "';"
                    Else
                        l_sSQL = "UPDATE TimeEntry SET TimeEntry.TESendStatus = '1' WHERE ((TimeEntry.TESendStatus) Is Null Or ((TimeEntry.TESendStatus)<>'1' AND (TimeEntry.TESendStatus)<>'F'));"
                    End If
                    l_OleSqlCommand.Connection = m_cnGlobal
                    l_OleSqlCommand.CommandText = l_sSQL
                    l_OleSqlCommand.ExecuteNonQuery()
                    Application.DoEvents()
                End If
                l_OleSqlCommand.Dispose()
                l_OleSqlCommand = Nothing
            End If
        End If
        ' True is returned whenever neither the device read nor the desktop insert ended the function
        ' early, including when no rows were read.
        fp_GetTimeEntriesFromPPC = True

    End Function
    ''' <summary>
    ''' Copies unsent device expense log entries into the desktop ExpenseLog table in the same
    ''' pattern as the time-entry import, except that the device read has no Try, so a read error
    ''' reaches the caller, and the charge amount is recomputed from cost, units, markup and taxes.
    ''' Returns False when the device connection cannot be opened or the desktop insert fails.
    ''' </summary>
    Public Function fp_GetExpenseLogEntriesFromPPC() As Boolean

        Dim l_sPostOrNon As String
        Dim l_da As OleDb.OleDbDataAdapter


        Dim l_ds As DataSet
        Dim l_sProject As String
        Dim l_sProjExists As String
        Dim l_sExpExists As String
        Dim l_sEmployee As String
        Dim l_sEmpExists As String
        Dim l_iRec As Integer

        Dim l_OleDbCommand As New OleDb.OleDbCommand
        Dim l_OleSqlCommand As New SqlCeCommand


        'Data validation required
        Dim l_sProjectStatus As String
        Dim l_sCalc_TotalLaborBillAmtWOExtra As String
        Dim l_sCalc_TotNonReimbExpCost As String
        Dim l_sFSExpID As String

        Dim i As Integer
        Dim l_sProjCon As String
        Dim l_cb As OleDb.OleDbCommandBuilder
        Dim l_dtExpenseLog As DataTable

        Dim l_Row As DataRow
        Dim l_obj As Object
        Dim l_sConLic As String
        Dim l_dUnitCost As Decimal 'objMain.fd_Cost
        Dim l_dBillingUnits As Decimal
        Dim l_dTotalCost As Decimal
        Dim l_dChgAmt As Decimal
        Dim l_dTotalDollarTaxes As Decimal
        Dim l_dTax1 As Double
        Dim l_dTax2 As Double
        Dim l_dTax3 As Double
        Dim l_sFilter As String
        Dim l_sSQL As String

        Dim l_fRejected As Boolean
        Dim l_Param As IDbDataParameter

        If gp_OpenConnectionCE(True) = False Then
            Return False
        End If

        l_ds = New DataSet()
        gp_cnGlobal(True)
        l_dtExpenseLog = New DataTable
        ' As in the time-entry import, a schema-only fill plus a command builder provide the
        ' INSERT used by the Update after the loop.
        l_da = New OleDb.OleDbDataAdapter("SELECT * FROM ExpenseLog WHERE 1=2;", cnGlobal)
        l_da.Fill(l_dtExpenseLog)
        l_cb = New OleDb.OleDbCommandBuilder(l_da)
        'pocket pc table

        If Not gb_AllUsersEEs And gs_SecurityOn = "Y" Then
            ' The user filter follows gb_AllUsersEEs rather than the time-entry switch; rows
            ' marked 'F' are read again, as for time entries.
            l_sSQL = "SELECT * FROM ExpenseLog WHERE (((ExpenseLog.ELSendStatus) Is Null) Or (ExpenseLog.ELSendStatus)<>'1') AND ExpenseLog.EmployeeID = '" & Replace(Trim$(objMain.txtUserID.Text), "'", "''") & "';"
        Else
            l_sSQL = "SELECT * FROM ExpenseLog WHERE (((ExpenseLog.ELSendStatus) Is Null) Or(ExpenseLog.ELSendStatus)<>'1');"
        End If

        m_adapter = New SqlCeDataAdapter(l_sSQL, m_cnGlobal)
        If l_ds.Tables("ELTableDevice") IsNot Nothing Then
            l_ds.Tables("ELTableDevice").Clear() 'Throw Away old info
        End If
        m_adapter.Fill(l_ds, "ELTableDevice")

        If l_ds IsNot Nothing Then
            ' With zero device rows nothing is inserted and no device status changes.
            If l_ds.Tables("ELTableDevice").Rows.Count > 0 Then
                With l_OleDbCommand
                    .Connection = cnGlobal
                    .CommandType = CommandType.Text
                End With
                Dim l_oleexists As OleDb.OleDbDataAdapter
                l_sFilter = ""
                For l_iRec = 0 To l_ds.Tables("ELTableDevice").Rows.Count - 1 'Before we import the record into the access db we must validate the data
                    ' The time-entry check box chkValidateTE also governs expense validation.
                    If objMain.chkValidateTE.CheckState = System.Windows.Forms.CheckState.Checked Then


                        'Employee ID
                        l_sFilter = "SELECT COUNT(*) FROM EMPLOYEE WHERE EmployeeID ='" & Replace(l_ds.Tables("ELTableDevice").Rows(l_iRec)("EmployeeID") & "", "'", "''") & "'"
                        l_OleDbCommand.CommandText = l_sFilter
                        ' COUNT(*) always returns a number, so the test compares with 0 rather
                        ' than checking for Nothing; an unknown EmployeeID gives 0 and rejects the
                        ' entry.
                        l_obj = l_OleDbCommand.ExecuteScalar
                        If l_obj = 0 Then
                            l_fRejected = True
                        End If

                        'Project ID
                        l_sFilter = "SELECT COUNT(*) FROM Project WHERE ProjectID ='" & Replace(l_ds.Tables("ELTableDevice").Rows(l_iRec)("ProjectID") & "", "'", "''") & "'"
                        l_OleDbCommand.CommandText = l_sFilter
                        l_obj = l_OleDbCommand.ExecuteScalar
                        If l_obj = 0 Then
                            l_fRejected = True
                        End If


                        'expense
                        l_sFilter = "SELECT COUNT(*) FROM Expense WHERE ExpID ='" & Replace(l_ds.Tables("ELTableDevice").Rows(l_iRec)("ExpID") & "", "'", "''") & "'"
                        l_OleDbCommand.CommandText = l_sFilter
                        l_obj = l_OleDbCommand.ExecuteScalar
                        If l_obj = 0 Then
                            l_fRejected = True
                        End If

                        'Date Check
                        If IsDate(FormatDateTime(l_ds.Tables("ELTableDevice").Rows(l_iRec)("ELDate"), DateFormat.ShortDate)) = False Then
                            ' The entry is rejected when its ELDate, formatted as a short date, is
                            ' not accepted by IsDate.
                            l_fRejected = True
                        End If
                        'Costs could be null
                        If IsDBNull(l_ds.Tables("ELTableDevice").Rows(l_iRec)("ELCost")) Or l_ds.Tables("ELTableDevice").Rows(l_iRec)("ELCost") Is Nothing Then
                            ' A null ELCost rejects the entry only when validation is on.
                            l_fRejected = True
                        End If


                    End If
                    'for all records noy just valid one.
                    If Not l_fRejected Then
                        ' The row is staged before the rules, so a rule jump to the rejection
                        ' label drops it.
                        l_Row = l_dtExpenseLog.NewRow
                        ' The desktop row gets a new Guid key; the device ELID is used only to
                        ' mark a rejection.
                        l_Row("ELID") = Guid.NewGuid()
                        l_Row("EmployeeID") = l_ds.Tables("ELTableDevice").Rows(l_iRec)("EmployeeID") & ""
                        l_Row("ProjectID") = l_ds.Tables("ELTableDevice").Rows(l_iRec)("ProjectID") & ""
                        l_Row("ExpID") = l_ds.Tables("ELTableDevice").Rows(l_iRec)("ExpID") & ""
                        l_Row("ELDescription") = l_ds.Tables("ELTableDevice").Rows(l_iRec)("ElDescription") & ""
                        l_Row("ELDate") = l_ds.Tables("ELTableDevice").Rows(l_iRec)("ELDate")
                        l_Row("ELBillable") = Math.Abs(CShort(l_ds.Tables("ELTableDevice").Rows(l_iRec)("ELBillable"))) * -1


                        ' Cost passes through objMain.fs_Cost with blank taken as 0; ELcost is set
                        ' again in the charge block below.
                        objMain.fs_Cost = l_ds.Tables("ELTableDevice").Rows(l_iRec)("ELCost") & ""
                        If Trim$(objMain.fs_Cost) = "" Then
                            objMain.fs_Cost = 0
                        End If
                        l_Row("ELcost") = CDbl(objMain.fs_Cost)

                        ' The device charge amount is stored first, and the charge block below
                        ' overwrites it with the computed total when it gets that far.
                        objMain.fs_chgAmt = l_ds.Tables("ELTableDevice").Rows(l_iRec)("ELchgAmt") & ""
                        If Trim$(objMain.fs_chgAmt) = "" Then
                            objMain.fs_chgAmt = 0
                        End If

                        l_Row("ELChgAmt") = CDbl(objMain.fs_chgAmt)
                        ' A missing unit count, null or the empty text that the device screen saves,
                        ' is taken as 1, so the charge below is the cost with markup rather than zero.
                        If Trim$(l_ds.Tables("ELTableDevice").Rows(l_iRec)("ELUnits") & "") <> "" Then
                            l_Row("ELUnits") = l_ds.Tables("ELTableDevice").Rows(l_iRec)("ELUnits")
                        Else
                            l_Row("ELUnits") = 1
                        End If
                        ' ELMemoFlag is -1 for a memo that is non-blank after trimming and 0
                        ' otherwise.
                        If IsDBNull(l_ds.Tables("ELTableDevice").Rows(l_iRec)("ELMemo")) Or Trim$(l_ds.Tables("ELTableDevice").Rows(l_iRec)("ELMemo") & "") = "" Then
                            l_Row("ELMemo") = ""
                            l_Row("ELMemoFlag") = 0
                        Else
                            l_Row("ELMemo") = l_ds.Tables("ELTableDevice").Rows(l_iRec)("ELMemo") & ""
                            l_Row("ELMemoFlag") = -1
                        End If
                        ' Each device flag becomes -1 when non-zero and 0 when zero.
                        l_Row("IsSub") = Math.Abs(CShort(l_ds.Tables("ELTableDevice").Rows(l_iRec)("IsSub"))) * -1
                        l_Row("ELPosted") = Math.Abs(CShort(l_ds.Tables("ELTableDevice").Rows(l_iRec)("ELPosted"))) * -1
                        l_Row("Reimbursable") = Math.Abs(CShort(l_ds.Tables("ELTableDevice").Rows(l_iRec)("Reimbursable"))) * -1
                        l_Row("ELFlag1") = 0
                        l_Row("ELFlag2") = 0
                        l_Row("ELFlag3") = 0
                        ' The time-entry flag controls chkFlagTE and cmbFlagNum also set the
                        ' expense flags.
                        If objMain.chkFlagTE.CheckState = System.Windows.Forms.CheckState.Checked And objMain.cmbFlagNum.Text <> "" Then
                            Select Case objMain.cmbFlagNum.Text
                                Case "1"
                                    l_Row("ELFlag1") = -1
                                Case "2"
                                    l_Row("ELFlag2") = -1
                                Case "3"
                                    l_Row("ELFlag3") = -1
                            End Select
                        End If

                        ' Unlike time entries, the tax lookup runs for every accepted entry
                        ' whether or not rules are on; with rules on and no fee schedule it runs
                        ' again inside the project loop.
                        If gf_IsProjectTaxExempted(l_Row("ProjectID")) Then
                            objMain.fd_Tax1_RateExp = 0
                            objMain.fd_Tax2_RateExp = 0
                            objMain.fd_Tax3_RateExp = 0
                            objMain.fd_ELTaxFlag = 0
                        Else
                            objMain.fp_GetExpenseTax(l_ds.Tables("ELTableDevice").Rows(l_iRec)("ExpID") & "")
                        End If

                        ' These columns are set now and rewritten in the charge block below from
                        ' the same objMain fields, after the rule calls.
                        l_Row("ELTax1") = objMain.fd_Tax1_RateExp
                        l_Row("ELTax2") = objMain.fd_Tax2_RateExp
                        l_Row("ELTax3") = objMain.fd_Tax3_RateExp
                        l_Row("ELMarkup") = objMain.fd_ExpMarkup
                        l_Row("ELTaxFlag") = objMain.fd_ELTaxFlag
                        l_Row("ELPaid") = 0
                        l_Row("WUD") = 1
                        l_Row("ApprovalStatus") = 0
                        l_Row("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(CDate(Now))  'convert to GMT/UTC

                        If objMain.chkUseRules.CheckState = System.Windows.Forms.CheckState.Checked Then
                            l_oleexists = New OleDb.OleDbDataAdapter("SELECT Project.* FROM Project WHERE ProjectID ='" & Replace(l_ds.Tables("ELTableDevice").Rows(l_iRec)("ProjectID") & "", "'", "''") & "'", cnGlobal)
                            ' Fill appends, so the previous entry's Project rows are cleared
                            ' first.
                            If l_ds.Tables("Project") IsNot Nothing Then
                                l_ds.Tables("Project").Clear() 'Throw Away old info
                            End If
                            l_oleexists.Fill(l_ds, "Project")
                            l_oleexists.Dispose()
                            l_oleexists = Nothing
                            With l_ds.Tables("Project")

                                For i = 0 To l_ds.Tables("Project").Rows.Count - 1

                                    l_sProjectStatus = .Rows(i)("ProjectStatus") & ""
                                    Select Case l_sProjectStatus
                                        ' These statuses jump to the expense rejection label;
                                        ' there is no contract-limit test for expenses.
                                        Case "Completed", "Hold", "Inactive", "Main"
                                            GoTo gETaxes
                                    End Select
                                    If Not IsDBNull(.Rows(i)("SkipELEval")) Then
                                        objMain.fi_ProjSkipEval = .Rows(i)("SkipELEval")
                                    Else
                                        objMain.fi_ProjSkipEval = 0
                                    End If
                                    l_sFSExpID = .Rows(i)("FSExpID") & ""
                                    ' With an FSExpID the fee schedule check gets the employee,
                                    ' project, expense and schedule IDs; without one, taxes are
                                    ' zeroed for an exempt project or looked up again.
                                    If Trim$(l_sFSExpID) <> "" Then
                                        With l_ds.Tables("ELTableDevice")
                                            objMain.fp_ExpFeeSchedCheck(.Rows(l_iRec)("EmployeeID") & "",
                                                                        .Rows(l_iRec)("ProjectID") & "",
                                                                        .Rows(l_iRec)("ExpID") & "",
                                                                        l_sFSExpID & "")
                                        End With
                                    Else
                                        If gf_IsProjectTaxExempted(l_Row("ProjectID")) Then
                                            objMain.fd_Tax1_RateExp = 0
                                            objMain.fd_Tax2_RateExp = 0
                                            objMain.fd_Tax3_RateExp = 0
                                            objMain.fd_ELTaxFlag = 0
                                        Else
                                            objMain.fp_GetExpenseTax(l_ds.Tables("ELTableDevice").Rows(l_iRec)("ExpID"))
                                        End If
                                    End If
                                Next i
                            End With
                        End If


                        'expenseLog
                        Try
                            ' Tax rates are percentages and become fractions here, so 8.25 becomes
                            ' 0.0825.
                            l_dTax1 = objMain.fd_Tax1_RateExp * 0.01
                            l_dTax2 = objMain.fd_Tax2_RateExp * 0.01
                            l_dTax3 = objMain.fd_Tax3_RateExp * 0.01
                            ' A blank or "0" cost is taken again from the device ELCost, and a
                            ' cost that is still blank becomes 0.
                            If Trim$(objMain.fs_Cost) = "" Or objMain.fs_Cost = "0" Then
                                objMain.fs_Cost = l_ds.Tables("ELTableDevice").Rows(l_iRec)("ELCost") & ""
                            End If
                            If Trim$(objMain.fs_Cost) = "" Then
                                objMain.fs_Cost = 0
                            End If
                            l_Row("ELcost") = CDbl(objMain.fs_Cost)

                            l_Row("ELTax1") = objMain.fd_Tax1_RateExp
                            l_Row("ELTax2") = objMain.fd_Tax2_RateExp
                            l_Row("ELTax3") = objMain.fd_Tax3_RateExp
                            l_Row("ELMarkup") = objMain.fd_ExpMarkup
                            l_Row("ELTaxFlag") = objMain.fd_ELTaxFlag
                            ' The charge is cost times units, plus the markup percent, plus taxes
                            ' on the marked-up amount when ELTaxFlag is non-zero. Example: cost 10
                            ' and 3 units give 30; markup 20 gives 36; tax rates 5 and 2 give 36 ×
                            ' 0.07 = 2.52, so ELChgAmt is 38.52, or 36 when the tax flag is 0.
                            l_dUnitCost = objMain.fs_Cost * l_Row("ELUnits")
                            l_dBillingUnits = l_dUnitCost * (1 + (objMain.fd_ExpMarkup * 0.01))
                            l_dTotalCost = l_dBillingUnits
                            If objMain.fd_ELTaxFlag = 0 Then
                                l_dTotalDollarTaxes = 0
                            Else
                                l_dTotalDollarTaxes = l_dBillingUnits * (l_dTax1 + l_dTax2 + l_dTax3)
                                l_dTotalCost = l_dBillingUnits + l_dTotalDollarTaxes
                            End If
                            l_Row("ELChgAmt") = l_dTotalCost
                            l_Row("ExpType") = 0
                            l_Row("ShowMemoOnInvoice") = -1
                            l_Row("ShowMemoOnJournal") = 0
                            l_Row("ELBilled") = "N"
                            ' IsProduct comes from the desktop Expense row; a missing row or a
                            ' null value stores 0.
                            l_sFilter = "SELECT IsProduct FROM Expense WHERE ExpID ='" & Replace(l_ds.Tables("ELTableDevice").Rows(l_iRec)("ExpID") & "", "'", "''") & "'"
                            l_OleDbCommand.CommandText = l_sFilter
                            l_obj = l_OleDbCommand.ExecuteScalar
                            If l_obj Is Nothing Or IsDBNull(l_obj) Then
                                l_Row("IsProduct") = 0
                            Else
                                l_Row("IsProduct") = l_obj
                            End If


                        Catch ferr As Exception
                        Finally
                        End Try
                        ' The Catch above takes no action, so an error in the charge block still
                        ' lets the row be added with the columns set before the error, and
                        ' ELChgAmt then keeps the device value stored earlier if the total had not
                        ' been computed.
                        l_dtExpenseLog.Rows.Add(l_Row)
                        'Passed all tests so lets add it to the access db

                    Else
' Same rejection handling as for time entries: the device row is marked 'F' by its ELID, and the
' delete and mark-sent statements below skip it.
gETaxes:
                        l_sSQL = "UPDATE ExpenseLog SET ExpenseLog.ELSendStatus = 'F' WHERE ExpenseLog.ELID = @ELID"
                        l_OleSqlCommand.Connection = m_cnGlobal
                        l_OleSqlCommand.CommandText = l_sSQL
                        l_OleSqlCommand.Parameters.Clear()
                        l_Param = l_OleSqlCommand.CreateParameter()
                        l_Param.ParameterName = "@ELID"
                        ' The value is the device ELID, not the Guid given to the desktop row.
                        l_Param.Value = l_ds.Tables("ELTableDevice").Rows(l_iRec)("ELID")
                        l_OleSqlCommand.Parameters.Add(l_Param)
                        l_OleSqlCommand.ExecuteNonQuery()
                        l_OleSqlCommand.Parameters.Clear()
                    End If
                    ' Reset for each record, since validation only sets it to True.
                    l_fRejected = False
                Next

                Try
                    ' A failed insert returns False before any device row is deleted or marked
                    ' '1', so those accepted entries are read again next time.
                    l_da.Update(l_dtExpenseLog)
                Catch pemp As Exception
                    System.Windows.Forms.MessageBox.Show(pemp.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                Finally
                    l_dtExpenseLog = Nothing
                    l_da.Dispose()

                End Try
                l_OleDbCommand.Dispose()

                ' chkDeleteEXp chooses between deleting the accepted device rows and marking them
                ' '1'; both statements skip 'F' rows and use the same gb_AllUsersEEs filter as the
                ' read.
                If objMain.chkDeleteEXp.CheckState = CheckState.Checked Then

                    Application.DoEvents()
                    If Not gb_AllUsersEEs And gs_SecurityOn = "Y" Then
                        l_sSQL = "DELETE  FROM ExpenseLog WHERE (ExpenseLog.ELSendStatus Is Null OR (ExpenseLog.ELSendStatus <>'1' AND ExpenseLog.ELSendStatus <>'F')) AND ExpenseLog.EmployeeID ='" & Replace(objMain.txtUserID.Text, "'", "''") & "';"
                    Else
                        l_sSQL = "DELETE  FROM ExpenseLog WHERE ExpenseLog.ELSendStatus Is Null OR (ExpenseLog.ELSendStatus <>'1' AND ExpenseLog.ELSendStatus <>'F');"
                    End If
                    l_OleSqlCommand.Connection = m_cnGlobal
                    l_OleSqlCommand.CommandText = l_sSQL
                    l_OleSqlCommand.ExecuteNonQuery()

                    Application.DoEvents()
                Else
                    Application.DoEvents()

                    If Not gb_AllUsersEEs And gs_SecurityOn = "Y" Then
                        l_sSQL = "UPDATE ExpenseLog SET ExpenseLog.ELSendStatus = '1' WHERE ((ExpenseLog.ELSendStatus) Is Null Or ((ExpenseLog.ELSendStatus)<>'1' AND (ExpenseLog.ELSendStatus)<>'F')) AND ExpenseLog.EmployeeID ='" & Replace(objMain.txtUserID.Text, "'", "''") & "';"
                    Else
                        l_sSQL = "UPDATE ExpenseLog SET ExpenseLog.ELSendStatus = '1' WHERE ((ExpenseLog.ELSendStatus) Is Null Or ((ExpenseLog.ELSendStatus)<>'1' AND (ExpenseLog.ELSendStatus)<>'F'));"
                    End If
                    l_OleSqlCommand.Connection = m_cnGlobal
                    l_OleSqlCommand.CommandText = l_sSQL
                    l_OleSqlCommand.ExecuteNonQuery()
                    Application.DoEvents()
                End If
                l_OleSqlCommand.Dispose()
                l_OleSqlCommand = Nothing
            End If
        End If
        ' Reached after the device statuses are updated, or directly when the device read returned
        ' no rows.
        fp_GetExpenseLogEntriesFromPPC = True


    End Function

End Module
