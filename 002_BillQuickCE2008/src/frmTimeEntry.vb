' Edits one row of the TimeEntry table in the device's SQL Server Compact database: it creates a
' new row, changes or copies an existing row, or deletes it. On load the shared connection
' m_cnGlobal is opened. Three pick lists of "ID | name" rows and two combos of 15-minute time
' slots are then filled. Picking from a list copies the ID into its textbox and looks up rates,
' project name or activity text. TEID selects the mode: 0 inserts on save, and any other value
' updates or deletes that row. Combo times and the run/pause/stop timer both fill the A-hours and
' B-hours boxes, and times are stored as minutes since midnight. The form is hidden rather than
' closed, so its fields, TEID and the Shared blnVisit flag outlive each showing.
Imports System.Data.SqlServerCe

Partial Public Class frmTimeEntry
    ''' <summary>
    ''' Zero marks a new entry; any other value is the key of the row shown. mnuSave_Click uses it
    ''' to choose UPDATE or INSERT, and fp_DisplayTEEntry and mnuDelete_Click key their SQL on it.
    ''' cmdTimerStop_Click re-enables Delete and Clone only when it is above zero.
    ''' </summary>
    Public TEID As Integer = 0
    ''' <summary>
    ''' Date part for every time calculation: fp_duration_calc and the save paths join its short
    ''' date with the combo text. It is also the value written to TEDate.
    ''' </summary>
    Private WithEvents m_picker As DateTimePicker
    ''' <summary>
    ''' Stops the "Stop Time cannot be less than Start Time" warning from showing twice.
    ''' fp_duration_calc sets it before showing the box, so a call that re-enters while the box is
    ''' up or the combos are being cleared skips the warning. Every caller resets it after the call
    ''' returns. Being Shared, all instances of the form use one flag.
    ''' </summary>
    Public Shared blnVisit As Boolean = False

    Public Sub New()
        InitializeComponent()

        ' The picker is built in code and takes the place, size and parent container of
        ' labelPlaceHolder. The placeholder is then removed, so moving the label in the designer
        ' moves the picker.
        m_picker = New DateTimePicker
        m_picker.Location = labelPlaceHolder.Location
        m_picker.Size = labelPlaceHolder.Size
        m_picker.BackColor = Color.LightYellow
        m_picker.ForeColor = Color.DarkGreen
        m_picker.Format = DateTimePickerFormat.Short
        labelPlaceHolder.Parent.Controls.Add(m_picker)
        labelPlaceHolder.Parent.Controls.Remove(labelPlaceHolder)
    End Sub

    ''' <summary>
    ''' Opens the connection before either fill step, because both fill steps query the database. A
    ''' SqlCeException gets a captioned message and any other error gets a plain one. In both cases
    ''' the wait cursor is restored in Finally.
    ''' </summary>
    Private Sub frmTimeEntry_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Cursor.Current = Cursors.WaitCursor
            gp_OpenConnectionCE(True)
            fp_populateListBoxes()
            fp_populateTimeSlotCombos()
            ' Pending UI messages are processed before the form is made visible and focus is put
            ' on txtProject.
            Application.DoEvents()
            Me.Visible = True
            txtProject.Focus()
        Catch scEx As SqlCeException
            MsgBox(scEx.Message.ToString, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "frmTimeEntry_Load()")
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    'populate list boxes
    Private Sub fp_populateListBoxes()
        Dim strSQL As String

        ' The display text is "ID | name". The list handlers split it on "|" and keep part 0, so
        ' "E01 | Ann" gives "E01 " with the space that came before the bar. The save paths trim
        ' that space away.
        strSQL = "SELECT EmployeeID, EmployeeID+ ' | ' + EmpName AS EmpDisplay FROM Employee ORDER BY EmployeeID;"
        fp_PopulateList(strSQL, "EmpDisplay", "EmployeeID", lstEmp)

        strSQL = "SELECT ProjectID, ProjectID+ ' | ' + ProjectName AS PrjDisplay FROM Project ORDER BY ProjectID;"
        fp_PopulateList(strSQL, "PrjDisplay", "ProjectID", lstProject)

        strSQL = "SELECT ActivityID, ActivityID + ' | ' + ActivityDescription AS ActDisplay FROM Activity ORDER BY ActivityID;"
        fp_PopulateList(strSQL, "ActDisplay", "ActivityID", lstActivity)

    End Sub 'fp_populateListBoxes

    ''' <summary>
    ''' Binds the list to the table's DefaultView, with the ID column as value and the combined
    ''' column as display text. When gf_GetDataTable returns Nothing, the list keeps whatever it
    ''' already held.
    ''' </summary>
    Private Sub fp_PopulateList(ByVal strSQL As String, ByVal DispMem As String, ByVal ValMem As String, ByRef objList As ListBox)
        Dim dtemp As DataTable

        dtemp = gf_GetDataTable(strSQL)

        If Not dtemp Is Nothing Then
            objList.ValueMember = ValMem
            objList.DisplayMember = DispMem
            objList.DataSource = dtemp.DefaultView
        End If
    End Sub 'fp_PopulateList

    ' The lookups of this device screen read the device database (the desktop function of this name reads cnGlobal).
    Private Function gf_ExecuteQueryScalar(ByVal pString As String) As String
        gp_OpenConnectionCE(True)
        Dim lcmd_Command As New SqlCeCommand(pString, m_cnGlobal)
        ' Concatenating with "" turns a missing row (Nothing) into "". Every caller in this form
        ' treats "" as "no value found".
        Return lcmd_Command.ExecuteScalar() & ""
    End Function

    ''' <summary>
    ''' Loads the row keyed by TEID into the controls. The picker date is set before the combos, so
    ''' the duration handlers fired by the combos use the stored date. The Boolean columns are
    ''' assigned straight to the check boxes.
    ''' </summary>
    Friend Sub fp_DisplayTEEntry()
        Dim cm As SqlCeCommand
        Dim dr As SqlCeDataReader
        Dim strSelect As String
        Dim varIndex As Object

        Call gp_OpenConnectionCE(True)

        Try
            strSelect = "SELECT * FROM TimeEntry WHERE TEID=" & TEID.ToString

            cm = New SqlCeCommand(strSelect, m_cnGlobal)

            dr = cm.ExecuteReader

            If dr.Read = True Then
                txtEmpID.Text = dr("EmployeeID").ToString
                txtProject.Text = dr("ProjectID").ToString
                txtActvity.Text = dr("ActivityID").ToString
                txtDescription.Text = dr("TEDescription").ToString
                txtAhrs.Text = dr("aHours").ToString
                txtBHrs.Text = dr("TEHours").ToString
                txtCR.Text = dr("TECostRate").ToString
                txtBR.Text = dr("TEBillRate").ToString
                txtNotes.Text = dr("TEMemo").ToString
                lblProjName.Text = dr("ProjectName").ToString
                chkBillable.Checked = dr("TEBillable")
                chkApproved.Checked = dr("TEPosted")
                chkExtra.Checked = dr("TEXtraWork")
                chkOT.Checked = dr("TEOT")
                chkVendor.Checked = dr("isSub")
                m_picker.Value = dr("TEDate")

                'fill in drop downs.
                If IsDBNull(dr("StartTime")) Or IsDBNull(dr("StopTime")) Then
                    ' When either stored time is NULL, both combos are blanked and the hours are
                    ' taken from the row as stored.
                    cboStartTime.Text = ""
                    cboEndTime.Text = ""
                    txtAhrs.Text = dr("aHours").ToString
                    txtBHrs.Text = dr("TEHours").ToString
                Else
                    ' Stored minutes are turned back into combo text, for example 780 becomes
                    ' "1:00 PM". Start is set before end because cboStartTime_SelectedValueChanged
                    ' rewrites the end box to start + 30 minutes, and the stored end then
                    ' overrides that value. When an index does change, the change handlers run
                    ' fp_duration_calc, so the hours boxes show the span between the two times.
                    varIndex = cboStartTime.Items.IndexOf(fp_ConvertToTimeFormat(dr("StartTime")))
                    If varIndex IsNot Nothing Then cboStartTime.SelectedIndex = varIndex
                    varIndex = New Object
                    varIndex = cboEndTime.Items.IndexOf(fp_ConvertToTimeFormat(dr("StopTime")))
                    If varIndex IsNot Nothing Then cboEndTime.SelectedIndex = varIndex
                End If
            End If
        Catch scEx As SqlCeException
            MsgBox(scEx.Message.ToString, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "fp_DisplayTEEntry")
        Finally
            ' dr stays Nothing if the query throws before ExecuteReader returns, which is why the
            ' test is needed before Close.
            If dr IsNot Nothing Then dr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Builds one UPDATE from the controls as literal SQL. Text values have quotes doubled, and the
    ''' description and memo go through gf_CleanString. It returns True once the statement has run,
    ''' without checking the affected row count. It returns False when a check below refuses the
    ''' save or a SqlCeException occurs.
    ''' </summary>
    Private Function fp_UpdateTERecord() As Boolean

        Try
        Call gp_OpenConnectionCE(True)

        Dim cm As New SqlCeCommand
        Dim strSql As String
        Dim intStopTime As Integer
        Dim intStartTime As Integer

        cm.Connection = m_cnGlobal

        ' Checked here as well as in fnValidate, which does not test the length. The limit is 100
        ' characters.
        If txtDescription.Text.Length > 100 Then
            MessageBox.Show("Description is too long", "Message")
            Exit Function
        End If

        ' Compares the exact text, so "0" is refused while "0.00" or " 0" passes.
        If txtAhrs.Text = "0" Or txtBHrs.Text = "0" Then
            MessageBox.Show("Hours cannot be zero.", "Message")
            Exit Function
        End If

            strSql = "UPDATE TimeEntry "

            strSql = strSql & " SET EmployeeID =  '" & txtEmpID.Text.Trim.Replace("'", "''") & "',"
            strSql = strSql & " ProjectID = '" & txtProject.Text.Trim.Replace("'", "''") & "',"
            strSql = strSql & " ActivityID = '" & txtActvity.Text.Trim.Replace("'", "''") & "',"
            strSql = strSql & " TEDescription = '" & gf_CleanString(txtDescription.Text.Trim) & "',"
            strSql = strSql & " ProjectName = '" & lblProjName.Text.Trim.Replace("'", "''") & "',"
            strSql = strSql & " TEBillRate = '" & txtBR.Text.Trim.Replace("'", "''") & "',"
            strSql = strSql & " TECostRate = '" & txtCR.Text.Trim.Replace("'", "''") & "',"
            strSql = strSql & " aHours = '" & txtAhrs.Text.Trim.Replace("'", "''") & "',"
            strSql = strSql & " TEHours = '" & txtBHrs.Text.Trim.Replace("'", "''") & "',"

        Try
            ' update start time and end time
            If cboStartTime.Text.Trim <> "" Or cboEndTime.Text.Trim <> "" Then
                ' Times are written when either combo holds one, as minutes since midnight; with both
                ' blank they are stored as NULL, as on insert.
                fp_GetTimeSlotValue(CDate((m_picker.Value.ToShortDateString & " " & cboStartTime.Text).ToString), CDate((m_picker.Value.ToShortDateString & " " & cboEndTime.Text).ToString), 0.25, intStartTime, intStopTime)
                ' Times are stored as minutes since midnight. For example, "9:00 AM" to "5:30 PM"
                ' writes 540 and 1050. If the conversion throws, the message is shown, these two
                ' assignments are left out, and the stored times stay unchanged.
                strSql = strSql & " StartTime =" & intStartTime & " ,"
                strSql = strSql & " StopTime =" & intStopTime & " ,"
            Else
                strSql = strSql & " StartTime = NULL ,"
                strSql = strSql & " StopTime = NULL ,"
            End If
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        End Try

            ' update checkboxes
            strSql = strSql & " TEPosted =   " & IIf(chkApproved.Checked, 1, 0) & " ,"
            ' Check boxes are written as 1 or 0.
            strSql = strSql & " TEBillable = " & IIf(chkBillable.Checked, 1, 0) & ","
            strSql = strSql & " TEXtraWork = " & IIf(chkExtra.Checked, 1, 0) & ","
            strSql = strSql & " IsSub     =  " & IIf(chkVendor.Checked, 1, 0) & ","
            strSql = strSql & " TEOT       = " & IIf(chkOT.Checked, 1, 0) & ","

            'continue with remianing data updates
            strSql = strSql & " TEMemo =  '" & gf_CleanString(txtNotes.Text.Trim) & "',"
            ' The date is written in the picker value's default text form inside quotes, while the
            ' insert path writes the short date string instead.
            strSql = strSql & " TEDate =  '" & m_picker.Value & "' "
            strSql = strSql & " WHERE TEID =" & TEID.ToString & ";"

            'update data
            If gf_ExecuteNonQuery(strSql) > 0 Then
            End If
            fp_UpdateTERecord = True

        Catch scEx As SqlCeException
            MsgBox(scEx.Message.ToString)
        End Try
    End Function 'fp_UpdateTERecord

    ''' <summary>
    ''' Inserts the current field values as a new row whose TEID is one above the current maximum.
    ''' The maximum is read outside the Try, so an error there reaches the caller. The command uses
    ''' positional "?" markers, so parameters p1 to p20 must be added in exactly the order of the
    ''' column list. It returns True only after ExecuteNonQuery succeeds.
    ''' </summary>
    Private Function fp_InsertTEdata() As Boolean
        'insert time entry record into TimeEntry table
        Dim cmMaxID As SqlCeCommand
        Dim ntTeid As Integer
        Dim cm As SqlCeCommand

            'Retrieve Database connection from m_cnGlobal
            Call gp_OpenConnectionCE(True)

            ' Max(TEID) returns DBNull on an empty table, so the first entry gets TEID 1.
            cmMaxID = New SqlCeCommand("SELECT Max(TEID) FROM TimeEntry;", m_cnGlobal)

            Dim varTeid As Object

            varTeid = cmMaxID.ExecuteScalar

            If Not IsDBNull(varTeid) Then
                ' The key is worked out from the scalar result, for example a maximum of 41 gives
                ' 42.
                ntTeid = varTeid + 1
            Else
                ntTeid = 1
            End If

            cm = New SqlCeCommand()
            cm.Connection = m_cnGlobal

            Try
            'check if desceiption is < 100 character limit for datbase                  
            If txtDescription.Text.Length > 100 Then
                MessageBox.Show("Description is too long", "Message")
                Exit Function
            End If

            If txtAhrs.Text = "0" Or txtBHrs.Text = "0" Then
                MessageBox.Show("Hours cannot be zero.", "Message")
                Exit Function
            End If

            ' The twenty markers follow the column list, which goes from TEID through TEDate.
            cm.CommandText = "INSERT INTO TimeEntry (TEID,  EmployeeID, ProjectID, ActivityID, TEDescription, ProjectName, TEBillRate, TECostRate, aHours, TeHours, StartTime, StopTime, TESendStatus, TEPosted, TEBillable, TEXtraWork, ISsub, TEOT, TEMemo, TEDate) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ? , ?, ?, ?, ?);"

            ' Each parameter gets its type, and each variable-length parameter its size, before
            ' Prepare. Values are filled in only after Prepare.
            cm.Parameters.Add(New SqlCeParameter("p1", SqlDbType.Int))

            cm.Parameters.Add(New SqlCeParameter("p2", SqlDbType.NVarChar))
            cm.Parameters("p2").Size = 66

            cm.Parameters.Add(New SqlCeParameter("p3", SqlDbType.NVarChar))
            cm.Parameters("p3").Size = 66

            cm.Parameters.Add(New SqlCeParameter("p4", SqlDbType.NVarChar))
            cm.Parameters("p4").Size = 31

            cm.Parameters.Add(New SqlCeParameter("p5", SqlDbType.NVarChar))
            cm.Parameters("p5").Size = 101

            cm.Parameters.Add(New SqlCeParameter("p6", SqlDbType.NVarChar))
            cm.Parameters("p6").Size = 51

            cm.Parameters.Add(New SqlCeParameter("p7", SqlDbType.NVarChar))
            cm.Parameters("p7").Size = 8

            cm.Parameters.Add(New SqlCeParameter("p8", SqlDbType.NVarChar))
            cm.Parameters("p8").Size = 8

            cm.Parameters.Add(New SqlCeParameter("p9", SqlDbType.NVarChar))
            cm.Parameters("p9").Size = 8

            cm.Parameters.Add(New SqlCeParameter("p10", SqlDbType.NVarChar))
            cm.Parameters("p10").Size = 8

            cm.Parameters.Add(New SqlCeParameter("p11", SqlDbType.Int))
            cm.Parameters.Add(New SqlCeParameter("p12", SqlDbType.Int))

            cm.Parameters.Add(New SqlCeParameter("p13", SqlDbType.NVarChar))
            cm.Parameters("p13").Size = 1

            cm.Parameters.Add(New SqlCeParameter("p14", SqlDbType.Bit))
            cm.Parameters.Add(New SqlCeParameter("p15", SqlDbType.Bit))
            cm.Parameters.Add(New SqlCeParameter("p16", SqlDbType.Bit))
            cm.Parameters.Add(New SqlCeParameter("p17", SqlDbType.Bit))
            cm.Parameters.Add(New SqlCeParameter("p18", SqlDbType.Bit))

            cm.Parameters.Add(New SqlCeParameter("p19", SqlDbType.NText))
            ' The NText size is the untrimmed notes length, and the trimmed value stored in p19 is
            ' never longer than that.
            cm.Parameters("p19").Size = txtNotes.Text.Length
            cm.Parameters.Add(New SqlCeParameter("p20", SqlDbType.NVarChar))
            cm.Parameters("p20").Size = 50

            cm.Prepare()

            cm.Parameters("p1").Value = ntTeid
            cm.Parameters("p2").Value = txtEmpID.Text.Trim
            cm.Parameters("p3").Value = txtProject.Text.Trim
            cm.Parameters("p4").Value = txtActvity.Text.Trim
            cm.Parameters("p5").Value = txtDescription.Text.Trim
            cm.Parameters("p6").Value = lblProjName.Text.Trim
            cm.Parameters("p7").Value = txtBR.Text
            cm.Parameters("p8").Value = txtCR.Text
            cm.Parameters("p9").Value = txtAhrs.Text.Trim
            cm.Parameters("p10").Value = txtBHrs.Text.Trim
            ' update start time and end time
            If cboStartTime.SelectedIndex > 0 Or cboEndTime.SelectedIndex > 0 Then
                Dim intStartTime As Integer
                Dim intStopTime As Integer
                fp_GetTimeSlotValue(CDate((m_picker.Value.ToShortDateString & " " & cboStartTime.Text).ToString), CDate((m_picker.Value.ToShortDateString & " " & cboEndTime.Text).ToString), 0.25, intStartTime, intStopTime)
                cm.Parameters("p11").Value = intStartTime
                cm.Parameters("p12").Value = intStopTime
            Else
                cm.Parameters("p11").Value = DBNull.Value
                cm.Parameters("p12").Value = DBNull.Value
            End If
            ' New rows start with TESendStatus "0".
            cm.Parameters("p13").Value = "0"
            cm.Parameters("p14").Value = chkApproved.Checked
            cm.Parameters("p15").Value = chkBillable.Checked
            cm.Parameters("p16").Value = chkExtra.Checked
            cm.Parameters("p17").Value = chkVendor.Checked
            cm.Parameters("p18").Value = chkOT.Checked
            cm.Parameters("p19").Value = txtNotes.Text.Trim
            ' TEDate is stored as the short date string of the picker value.
            cm.Parameters("p20").Value = m_picker.Value.ToShortDateString
            cm.ExecuteNonQuery()
            cm.Parameters.Clear()
            fp_InsertTEdata = True
        Catch scEx As SqlCeException
            MsgBox(scEx.Message.ToString, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Error: Time Entry Save")
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Error: Time Entry Save")
        Finally
            ' The Exit Function returns inside the Try also pass through here.
            cm.Dispose()
        End Try
    End Function 'fp_InsertTEdata

    ''' <summary>
    ''' Checks run in order and the first hit returns. When exactly one hours box is blank and the
    ''' other numeric, the blank one is filled from the other. Otherwise both must be numeric.
    ''' </summary>
    Private Function fnValidate(ByRef sErr As String) As Boolean
        'Validate required fields and return true/false if successful
        If txtEmpID.Text.Trim = "" Then
            sErr = "EmployeeID can not be blank"
            Return (False)
        ElseIf txtProject.Text.Trim = "" Then
            sErr = "Project ID can not be blank"
            Return (False)
        ElseIf txtActvity.Text.Trim = "" Then
            sErr = "Activity ID can not be blank"
            Return (False)
        ElseIf txtAhrs.Text.Trim = "" And txtBHrs.Text.Trim = "" Then
            sErr = "A-Hrs and B-Hrs can not be blank"
            Return (False)
        ElseIf txtAhrs.Text.Trim = "" And IsNumeric(txtBHrs.Text.Trim) Then
            txtAhrs.Text = txtBHrs.Text
            Return (True)
        ElseIf txtBHrs.Text.Trim = "" And IsNumeric(txtAhrs.Text.Trim) Then
            txtBHrs.Text = txtAhrs.Text
            Return (True)

        ElseIf Not IsNumeric(txtBHrs.Text.Trim) Or Not IsNumeric(txtAhrs.Text.Trim) Then

            ' Reached when one box is blank and the other is not numeric, or when both are filled
            ' and either is not numeric. For example, A "2" and B "abc" fails, and so does A ""
            ' with B "x".
            sErr = "A-Hrs and B-Hrs need to be numeric values."
            Return (False)
        Else
            Return (True)
        End If
    End Function 'fnValidate

    ''' <summary>
    ''' Fills the same fields as fp_DisplayTEEntry except rates and start and stop times, and uses
    ''' m_cnGlobal without opening it.
    ''' </summary>
    Private Sub fp_GetTEDetails(ByVal pTEID As Integer)
        Dim dr As SqlCeDataReader
        Dim cm As SqlCeCommand
        Dim strSelect As String
        Try
            strSelect = "SELECT * FROM TimeEntry WHERE TEID = " & pTEID & " ;"
            cm = New SqlCeCommand(strSelect, m_cnGlobal)
            dr = cm.ExecuteReader

            ' The reader holds at most the one row with that key, so one Read is enough. When no
            ' row matches, the controls keep their contents.
            If dr.Read = True Then
                txtEmpID.Text = dr("EmployeeID").ToString
                txtProject.Text = dr("ProjectID").ToString
                txtActvity.Text = dr("ActivityID").ToString
                txtDescription.Text = dr("TEDescription").ToString
                txtAhrs.Text = dr("aHours").ToString
                txtBHrs.Text = dr("TeHours").ToString
                txtNotes.Text = dr("TEMemo").ToString
                lblProjName.Text = dr("ProjectName").ToString
                chkBillable.Checked = dr("TEBillable")
                chkApproved.Checked = dr("TEPosted")
                chkExtra.Checked = dr("TEXtraWork")
                chkOT.Checked = dr("TEOT")
                chkVendor.Checked = dr("isSub")
                m_picker.Value = dr("TEDate")
            End If
        Catch scEx As SqlCeException
            MsgBox(scEx.Message.ToString, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "fp_GetTEDetails")
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
    End Sub 'fp_GetTEDetails

    ''' <summary>
    ''' Four separate scalar lookups fill the cost rate, bill rate and vendor box for the chosen
    ''' employee. The cost rate is EmpCostRate times OverHeadFactor when a factor exists: 40 × 1.5
    ''' shows 60. A missing cost or bill rate shows "0".
    ''' </summary>
    Private Sub lstEmp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstEmp.SelectedIndexChanged
        Dim varResult As String
        Dim stSQL As String
        Dim strCostRate As String
        'Set txtEmpID to selected value from lstEmp
        txtEmpID.Text = lstEmp.Text.Split("|")(0)

        'display employee rates in top form
        stSQL = "SELECT EmpCostRate FROM Employee WHERE EmployeeID = '" & txtEmpID.Text.Replace("'", "''") & "';"
        varResult = gf_ExecuteQueryScalar(stSQL)
        If varResult <> "" Then
            txtCR.Text = CStr(varResult)
            strCostRate = CStr(varResult)
        Else
            txtCR.Text = "0"
            strCostRate = "0"
        End If

        stSQL = "SELECT OverHeadFactor FROM Employee WHERE EmployeeID = '" & txtEmpID.Text.Replace("'", "''") & "';"
        varResult = gf_ExecuteQueryScalar(stSQL)
        If varResult <> "" Then
            ' The Double product goes back into the String variable, so the box shows the product
            ' in the current number format.
            strCostRate = CDbl(strCostRate) * CDbl(varResult)
            txtCR.Text = strCostRate
        End If

        stSQL = "SELECT EmpBillRate FROM Employee WHERE EmployeeID = '" & txtEmpID.Text.Replace("'", "''") & "';"
        varResult = gf_ExecuteQueryScalar(stSQL)
        If varResult <> "" Then
            txtBR.Text = CStr(varResult)
        Else
            txtBR.Text = "0"
        End If

        stSQL = "SELECT isSub FROM Employee WHERE EmployeeID = '" & txtEmpID.Text.Replace("'", "''") & "';"
        varResult = gf_ExecuteQueryScalar(stSQL)
        If varResult <> "" Then
            ' A bit column comes back from gf_ExecuteQueryScalar as text such as "True", and VB
            ' converts that text back to Boolean for Checked.
            chkVendor.Checked = CStr(varResult)
        Else
            chkVendor.Checked = False
        End If
        Application.DoEvents()
    End Sub 'lstEmp_SelectedIndexChanged

    Private Sub lstProject_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstProject.SelectedIndexChanged
        Dim varResult As String
        Dim strSQL As String
        'Set txtProject to selected value from lstProject
        txtProject.Text = lstProject.Text.Split("|")(0)

        'display project name
        strSQL = "SELECT ProjectName FROM Project WHERE ProjectID = '" & txtProject.Text.Replace("'", "''") & "';"
        varResult = gf_ExecuteQueryScalar(strSQL)
        If varResult <> "" Then
            lblProjName.Text = CStr(varResult)
        End If
    End Sub 'lstProject_SelectedIndexChanged

    Private Sub lstActivity_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstActivity.SelectedIndexChanged
        Dim varResult As String
        Dim strSQL As String
        'Set txtActvity to selected value from lstActivity
        txtActvity.Text = lstActivity.Text.Split("|")(0)

        'display activity description
        strSQL = "SELECT ActivityDescription FROM Activity WHERE ActivityID = '" & txtActvity.Text.Replace("'", "''") & "';"
        varResult = gf_ExecuteQueryScalar(strSQL)
        If varResult <> "" Then
            txtDescription.Text = CStr(varResult)
        End If
        'display billable status
        strSQL = "SELECT ActivityBillable FROM Activity WHERE ActivityID = '" & txtActvity.Text.Replace("'", "''") & "';"
        varResult = gf_ExecuteQueryScalar(strSQL)
        If varResult <> "" Then
            chkBillable.Checked = varResult
        End If
    End Sub 'lstActivity_SelectedIndexChanged

    ''' <summary>
    ''' Works as a toggle. A hidden list is brought to the front at a fixed 184×128 size and given
    ''' focus. A visible list is hidden and focus moves to the next tab stop.
    ''' </summary>
    Private Sub ShowList(ByRef obj As ListBox)

        If Not obj.Visible Then
            obj.BringToFront()
            obj.Visible = True
            obj.Size = New Size(184, 128)
            obj.Focus()
        Else
            obj.Visible = False
            Me.SelectNextControl(obj, True, True, False, False)
        End If

    End Sub 'ShowList

    Private Sub picEmp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picEmp.Click
        ShowList(lstEmp)
    End Sub 'picEmp_Click

    Private Sub picActivity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picActivity.Click
        ShowList(lstActivity)
    End Sub 'picActivity_Click

    Private Sub picProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picProject.Click
        ShowList(lstProject)
    End Sub 'picProject_Click

    ''' <summary>
    ''' One handler serves all three lists, so a list hides as soon as focus leaves it.
    ''' </summary>
    Private Sub lstEmp_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstEmp.LostFocus, lstProject.LostFocus, lstActivity.LostFocus
        Dim lstBox As ListBox
        lstBox = CType(sender, ListBox)
        lstBox.Visible = False
    End Sub 'lstEmp_LostFocus

    ''' <summary>
    ''' gbTmrStartTime marks the start of the current running stretch; gtmrTempHrs keeps the seconds
    ''' from earlier stretches. Resuming after a pause resets the start, so time spent paused is not
    ''' counted. Delete and Clone stay disabled while the timer runs or is paused.
    ''' </summary>
    Private Sub cmdTimerRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTimerRun.Click
        Try
            gbTmrSTATE = "ON"
            gbTmrStartTime = Now()
            gbTmrStopTime = Now()

            lblTimer.Text = "Timer ON"
            lblTimer.ForeColor = Color.IndianRed
            cmdTimerRun.Enabled = False
            cmdTimerStop.Enabled = True
            cmdTimerPause.Enabled = True
            mnuDelete.Enabled = False
            mnuClone.Enabled = False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BillQuick CE 2008")
        End Try
    End Sub 'cmdTimerRun_Click

    ''' <summary>
    ''' A running timer first adds its last stretch, while a paused timer already added it in
    ''' cmdTimerPause_Click. Start and end minutes come from the last stretch only, for example
    ''' 14:05 gives 845.
    ''' </summary>
    Private Sub cmdTimerStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTimerStop.Click
        Dim MsgResult, Temp, CurHrs As Object
        If gbTmrSTATE = "ON" Then
            gbTmrStopTime = Now()
            gtmrTempHrs = gtmrTempHrs + DateDiff("s", gbTmrStartTime, gbTmrStopTime)
            gs_StartTimeInMin = "0"
            gs_EndTimeInMin = "0"
            gs_StartTimeInMin = ((gbTmrStartTime.TimeOfDay.Hours * 60) + gbTmrStartTime.TimeOfDay.Minutes)  'in mins
            gs_EndTimeInMin = ((gbTmrStopTime.TimeOfDay.Hours * 60) + gbTmrStopTime.TimeOfDay.Minutes)   'in mins
        End If

        gbTmrSTATE = "STOP"
        gbTmrStartTime = gbTmrStopTime
        lblTimer.Text = "Timer OFF"
        lblTimer.ForeColor = Color.Green
        cmdTimerRun.Enabled = True
        cmdTimerStop.Enabled = False
        cmdTimerPause.Enabled = False
        If TEID > 0 Then
            mnuDelete.Enabled = True
            mnuClone.Enabled = True
        End If
        ' Seconds become hours rounded to two places, for example 5400 seconds shows 1.50.
        Temp = gtmrTempHrs / 3600
        Temp = FormatNumber(Temp, 2, -2, 0, -2)
        ' Style 4 is a Yes/No box and 6 is the Yes answer. On Yes, the hours are added to both
        ' boxes, with a blank box counted as 0.00.
        MsgResult = MsgBox("Total time reported by timer = " & Temp & " hours. Do you want to add this time?", 4, "BillQuick CE 2008")
        If MsgResult = 6 Then
            If Trim(txtAhrs.Text) = "" Then
                txtAhrs.Text = "0.00"
            End If
            CurHrs = CStr(CDbl(txtAhrs.Text) + CDbl(Temp))
            txtAhrs.Text = FormatNumber(CurHrs, 2, -2, -2, -2)

            If Trim(txtBHrs.Text) = "" Then
                txtBHrs.Text = "0.00"
            End If
            CurHrs = CStr(CDbl(txtBHrs.Text) + CDbl(Temp))
            txtBHrs.Text = FormatNumber(CurHrs, 2, -2, -2, -2)

        End If
        ' The total is cleared whatever the answer, so choosing No throws the timed hours away.
        gtmrTempHrs = 0 'Reset timer hours after updating.
    End Sub 'cmdTimerStop_Click

    ''' <summary>
    ''' Adds the seconds since the last run or resume to the running total. The state is set to
    ''' "PAUSE" so that a later Stop does not add them a second time.
    ''' </summary>
    Private Sub cmdTimerPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTimerPause.Click
        gbTmrSTATE = "PAUSE"
        gbTmrStopTime = Now()
        gtmrTempHrs = gtmrTempHrs + DateDiff("s", gbTmrStartTime, gbTmrStopTime)

        lblTimer.Text = "Timer Paused"
        lblTimer.ForeColor = Color.Indigo
        cmdTimerRun.Enabled = True
        cmdTimerStop.Enabled = True
        cmdTimerPause.Enabled = False
        mnuDelete.Enabled = False
        mnuClone.Enabled = False
    End Sub 'cmdTimerPause_Click

    Private Sub mnuCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
        Try
            ' Hiding keeps TEID and every field as they are for the next showing.
            Me.Hide()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BillQuick CE 2008")
        End Try
    End Sub 'mnuCancel_Click

    ''' <summary>
    ''' Saves the current field values as a new row with a new TEID, whatever TEID is, so the row
    ''' being edited stays as it was. SentToTE is set before validation, so it becomes True even
    ''' when the check fails.
    ''' </summary>
    Private Sub mnuClone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClone.Click
        Dim strErrInfo As String
        SentToTE = True

        If Not fnValidate(strErrInfo) Then
            MessageBox.Show(strErrInfo, "BillQuick CE 2008")
        Else
            If Not fp_InsertTEdata() Then Exit Sub
            TEID = 0
            Me.Hide()
        End If
    End Sub 'mnuClone_Click

    ''' <summary>
    ''' Deletes the row keyed by TEID and hides the form, whatever the affected row count. TEID is
    ''' not reset here.
    ''' </summary>
    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        Dim stSQL As String
        SentToTE = True
        stSQL = "DELETE FROM TimeEntry WHERE TEID=" & TEID.ToString()
        'execute the SQL deleting the item from the table
        gp_OpenConnectionCE(True)
        If gf_ExecuteNonQuery(stSQL) > 0 Then
        End If
        Me.Hide()
    End Sub 'mnuDelete_Click

    ''' <summary>
    ''' TEID 0 inserts a new row; any other value updates that row. TEID is reset because the form
    ''' is hidden, not closed, so the next showing starts as a new entry. A save refused by its own
    ''' checks or by the device keeps the form and the entry as they are.
    ''' </summary>
    Private Sub mnuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSave.Click
        Dim strErrInfo As String

        If Not fnValidate(strErrInfo) Then
            MessageBox.Show(strErrInfo, "BillQuick CE 2008")
        ElseIf TEID <> 0 Then
            SentToTE = True
            If Not fp_UpdateTERecord() Then Exit Sub
            TEID = 0
            Me.Hide()
        Else
            SentToTE = True
            If Not fp_InsertTEdata() Then Exit Sub
            TEID = 0
            Me.Hide()
        End If
    End Sub 'mnuSave_Click

    ''' <summary>
    ''' Same rate lookups as lstEmp_SelectedIndexChanged, but it also hides the list and does not
    ''' touch the vendor box. When no bill rate is found, txtBR keeps its text instead of being set
    ''' to "0".
    ''' </summary>
    Friend Sub fp_getEmpRates()
        Dim varResult As String
        Dim stSQL As String
        Dim strCostRate As String
        'Set txtEmpID to selected value from lstEmp
        txtEmpID.Text = lstEmp.Text.Split("|")(0)
        lstEmp.Visible = False
        'display employee rates in top form
        stSQL = "SELECT EmpCostRate FROM Employee WHERE EmployeeID = '" & txtEmpID.Text.Trim.Replace("'", "''") & "';"
        varResult = gf_ExecuteQueryScalar(stSQL)
        If varResult <> "" Then
            txtCR.Text = CStr(varResult)
            strCostRate = CStr(varResult)
        Else
            txtCR.Text = "0"
            strCostRate = "0"
        End If


        stSQL = "SELECT OverHeadFactor FROM Employee WHERE EmployeeID = '" & txtEmpID.Text.Replace("'", "''") & "';"
        varResult = gf_ExecuteQueryScalar(stSQL)
        If varResult <> "" Then
            strCostRate = CDbl(strCostRate) * CDbl(varResult)
            txtCR.Text = strCostRate
        End If

        stSQL = "SELECT EmpBillRate FROM Employee WHERE EmployeeID = '" & txtEmpID.Text.Trim.Replace("'", "''") & "';"
        varResult = gf_ExecuteQueryScalar(stSQL)
        If varResult <> "" Then
            txtBR.Text = CStr(varResult)
        End If
    End Sub 'fp_getEmpRates

    ''' <summary>
    ''' Proposes an end time 30 minutes after the chosen start, on the picker's date: "9:00 AM"
    ''' gives "9:30 AM". "11:45 PM" gives "12:15 AM", which fp_duration_calc then counts as the next
    ''' day, 0.5 hours. A start that cannot be parsed leaves the end box alone, but Finally still
    ''' recalculates the hours and resets blnVisit.
    ''' </summary>
    Private Sub cboStartTime_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboStartTime.SelectedValueChanged
        Dim ctTimeEntered As Date
        Dim ctCurrDate As DateTime
        Dim ctTemp As DateTime
        Try
            ctTemp = CDate(Date.Parse(cboStartTime.Text).ToShortTimeString)
            ctCurrDate = m_picker.Value
            ctTimeEntered = New Date(ctCurrDate.Year, ctCurrDate.Month, ctCurrDate.Day, ctTemp.Hour, ctTemp.Minute, 0)
            cboEndTime.Text = ctTimeEntered.AddMinutes(30).ToShortTimeString
        Catch

        Finally
            fp_duration_calc()
            blnVisit = False

            ctTemp = Nothing
            ctCurrDate = Nothing
            ctTimeEntered = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns the span of the two combos in hours and writes it to both hours boxes: 9:00 AM to
    ''' 10:45 AM is 6300 s / 3600 = 1.75. With CheckforValidDate, an end before the start is
    ''' replaced by start + 30 minutes. It returns Nothing after the negative-span warning or a
    ''' parse failure. Errorflag is set only to False, so a caller must set it before the call.
    ''' </summary>
    Friend Function fp_duration_calc(Optional ByVal CheckforValidDate As Boolean = False, Optional ByRef Errorflag As Boolean = True) As Object
        Dim Duration As Double
        Dim ctEndTime, ctStartTime As DateTime

        Try
            ctStartTime = CDate((m_picker.Value.ToShortDateString & " " & cboStartTime.Text).ToString)
            ctEndTime = CDate((m_picker.Value.ToShortDateString & " " & cboEndTime.Text).ToString)

            If (CheckforValidDate = True AndAlso ctEndTime < ctStartTime) Then
                MessageBox.Show("End date/ time cannot be less than Start date/time:", "BillQuick CE 2008")
                cboEndTime.Text = ctStartTime.AddMinutes(30).ToShortTimeString
                ctEndTime = CDate((m_picker.Value.ToShortDateString & " " & cboEndTime.Text).ToString)
            End If

            Duration = DateDiff(DateInterval.Second, CDate(ctStartTime), CDate(ctEndTime)) / 3600

            ' Either combo blank clears both hours boxes and skips the span checks.
            If cboStartTime.Text.Trim = "" Or cboEndTime.Text.Trim = "" Then
                txtAhrs.Text = ""
                txtBHrs.Text = ""
            Else

                ' A PM start with an AM end is read as running past midnight: 10:00 PM to 2:00 AM
                ' becomes 4.0 hours. The test looks for the "AM"/"PM" text in the combos, so time
                ' formats without those markers never take this path.
                If InStr(cboStartTime.Text.Trim, "PM", CompareMethod.Text) > 0 And InStr(cboEndTime.Text.Trim, "AM", CompareMethod.Text) > 0 Then
                    ctEndTime = ctEndTime.AddDays(1)
                    Duration = DateDiff(DateInterval.Second, CDate(ctStartTime), CDate(ctEndTime)) / 3600
                End If

                ' The span is still negative after the overnight rule, for example 3:00 PM to 1:00
                ' PM. Both times and both hours boxes are cleared and focus returns to the start
                ' combo.
                If Duration < 0 And Not blnVisit Then
                    blnVisit = True
                    MessageBox.Show("Stop Time cannot be less than Start Time", "BillQuick CE 2008", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)

                    cboStartTime.Text = ""
                    cboEndTime.Text = ""
                    txtAhrs.Text = ""
                    txtBHrs.Text = ""
                    cboStartTime.Focus()
                    Exit Function
                Else
                    txtAhrs.Text = Duration
                    txtBHrs.Text = Duration
                End If
            End If
            Return Duration
        Catch ex As Exception
            Errorflag = False
            MessageBox.Show("Enter valid date/time", "BillQuick CE 2008", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)

        Finally
            ctEndTime = Nothing
            ctStartTime = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills both combos with 96 slots from 12:00 AM to 11:45 PM in 15-minute steps, then puts a
    ''' blank item at index 0. As a result, slot k sits at index k + 1. Only the time text is added,
    ''' so the date used to build the slots has no effect.
    ''' </summary>
    Private Sub fp_populateTimeSlotCombos()
        cboStartTime.Items.Clear()
        cboEndTime.Items.Clear()

        Dim intCount As Integer
        Dim ctTimeSlotDate As New DateTime(Date.Today.Year, Date.Today.Month, Date.Today.Day, 0, 0, 0)

        For intCount = 0 To 95
            cboStartTime.Items.Add(ctTimeSlotDate.ToShortTimeString)
            cboEndTime.Items.Add(ctTimeSlotDate.ToShortTimeString)
            ctTimeSlotDate = ctTimeSlotDate.AddMinutes(15)
        Next
        cboStartTime.Items.Insert(0, "")
        cboEndTime.Items.Insert(0, "")

        ctTimeSlotDate = Nothing
        intCount = 0
    End Sub

    ''' <summary>
    ''' Turns minutes since midnight into the same text the combos hold when the short time pattern
    ''' is h:mm with AM/PM. For example, 0 gives "12:00 AM", 720 gives "12:00 PM" and 1425 gives
    ''' "11:45 PM". 1440 or more gives an empty string, which matches no slot.
    ''' </summary>
    Public Function fp_ConvertToTimeFormat(ByVal TimeStr As Double) As String
        Dim inthr As Short = TimeStr \ 60
        Dim intmin As Short = TimeStr - (inthr * 60)
        If inthr = 0 Then
            Return (Format(12, "0") & ":" & Format(intmin, "00") & " AM")
        ElseIf inthr >= 1 And inthr <= 11 Then
            Return (Format(inthr, "0") & ":" & Format(intmin, "00") & " AM")
        ElseIf inthr >= 12 And inthr <= 23 Then
            ' Hour 12 stays 12, and hours 13 to 23 lose 12, so 13 becomes 1.
            Return (Format(IIf(inthr = 12, 12, inthr - 12), "0") & ":" & Format(intmin, "00") & " PM")
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Maps each time's clock reading to minutes since midnight, the unit fp_ConvertToTimeFormat
    ''' reads back; 1:30 PM gives 810. ctSlotTime starts at midnight of DateTime's minimum date, where
    ''' CDate places a time-only string, so each 15-minute step can match. A time off the 15-minute
    ''' grid matches no step and leaves the ByRef argument as the caller passed it.
    ''' </summary>
    Public Shared Function fp_GetTimeSlotValue(ByVal StartDateTime As Date, _
    ByVal EndDateTime As Date, ByVal mintimeincr As String, _
    ByRef StartTime As Integer, ByRef StopTime As Integer) As Integer
        Dim intMinutes As Integer = 0
        Dim ctSlotTime As DateTime
        ' Steps 0 to 2400 by 15, which is 161 steps. Steps from 1440 on fall on the next day of
        ' the slot clock, so they cannot match a time-only value and only the first 96 can be
        ' found.
        For intMinutes = 0 To 2400 Step 15
            ' FormatDateTime to short time and CDate back drops the date, leaving just the clock
            ' reading on the minimum date so it can equal ctSlotTime.
            If CDate(FormatDateTime(StartDateTime, DateFormat.ShortTime)) = ctSlotTime Then
                StartTime = intMinutes
            End If
            If CDate(FormatDateTime(EndDateTime, DateFormat.ShortTime)) = ctSlotTime Then
                StopTime = intMinutes
            End If
            ctSlotTime = DateAdd(DateInterval.Minute, 15, ctSlotTime)
        Next
    End Function

    ''' <summary>
    ''' One handler for all nine textboxes selects existing text so typing replaces it. Entering
    ''' B-hours while it is blank copies A-hours into it.
    ''' </summary>
    Private Sub txtEmpID_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEmpID.GotFocus, txtProject.GotFocus, txtActvity.GotFocus, txtBR.GotFocus, txtCR.GotFocus, txtAhrs.GotFocus, txtBHrs.GotFocus, txtDescription.GotFocus, txtNotes.GotFocus
        Dim objTextbox As TextBox
        Try
            'create a control object containing the text box that is receiving focus.
            objTextbox = CType(sender, TextBox)
            If objTextbox.Text <> "" Then
                objTextbox.SelectAll()
            End If

            Select Case objTextbox.Name
                Case "txtBHrs"
                    If txtAhrs.Text.Trim <> "" AndAlso txtBHrs.Text.Trim = "" Then
                        txtBHrs.Text = txtAhrs.Text.Trim
                    End If
            End Select

        Catch ex As Exception
        End Try
    End Sub 'txtEmpID_GotFocus

    ''' <summary>
    ''' Left and Right arrows move focus to the previous or next control. The key is marked handled
    ''' so the combo's own selection does not move.
    ''' </summary>
    Private Sub cboStartTime_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboStartTime.KeyDown, cboEndTime.KeyDown
        Try
            Dim objCombo As Control
            objCombo = CType(sender, Control)
            If e.KeyCode = Keys.Right Then
                Me.SelectNextControl(objCombo, True, True, False, False)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Left Then
                Me.SelectNextControl(objCombo, False, True, False, False)
                e.Handled = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Enter accepts the list choice: focus moves on and the list hides. The selection handler has
    ''' already copied the ID into its textbox.
    ''' </summary>
    Private Sub lstActivity_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstActivity.KeyDown, lstEmp.KeyDown, lstProject.KeyDown
        Try
            Dim objListbox As ListBox
            objListbox = CType(sender, ListBox)
            If e.KeyCode = Keys.Enter Then
                Me.SelectNextControl(objListbox, True, True, False, False)
                objListbox.Visible = False
                e.Handled = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Up and Down move between fields. Enter in one of the three ID boxes toggles its pick list
    ''' through ShowList.
    ''' </summary>
    Private Sub txtEmpID_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtEmpID.KeyDown, txtProject.KeyDown, txtActvity.KeyDown, txtBR.KeyDown, txtCR.KeyDown, txtAhrs.KeyDown, txtBHrs.KeyDown, txtDescription.KeyDown, txtNotes.KeyDown
        Try
            Dim obj As Control
            obj = CType(sender, Control)

            If e.KeyCode = Keys.Down Then
                Me.SelectNextControl(obj, True, True, False, False)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Up Then
                Me.SelectNextControl(obj, False, True, False, False)
                e.Handled = True
            End If

            If e.KeyCode = Keys.Enter Then
                Select Case obj.Name
                    Case "txtEmpID"
                        ShowList(lstEmp)
                    Case "txtActvity"
                        ShowList(lstActivity)
                    Case "txtProject"
                        ShowList(lstProject)
                End Select
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Leaving either combo recalculates the hours, so times typed into the combo text are counted
    ''' as well.
    ''' </summary>
    Private Sub cboStartTime_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboStartTime.LostFocus, cboEndTime.LostFocus
        fp_duration_calc()
        blnVisit = False
    End Sub

    ''' <summary>
    ''' A change of end slot recalculates the hours. blnVisit is reset afterwards so the next bad
    ''' span warns again.
    ''' </summary>
    Private Sub cboEndTime_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboEndTime.SelectedValueChanged
        fp_duration_calc()
        blnVisit = False
    End Sub

End Class
