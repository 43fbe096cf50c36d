' Lets the user create, edit, clone and delete expense log entries in the device's SQL Server CE
' database through the shared connection m_cnGlobal. On load, three hidden list boxes are filled
' with employees, expenses and projects, and choosing from them fills the ID boxes, project name,
' subcontractor flag, cost, description and billable defaults. A caller sets ELID and calls
' fnDisplayELEntry to edit an existing row. Save runs fnValidate, then fp_UpdateEL when ELID is
' nonzero or fp_InsertEL when it is zero, while Clone always inserts. Save, Clone and Delete set
' SentToEL, and every menu action that completes hides the form and sets ELID back to 0.
Option Strict Off
Option Explicit On

Imports System.Data.SqlServerCe

Public Class frmExpLog

    ''' <summary>
    ''' Zero means a new entry; any other value is the ExpenseLog row that fnDisplayELEntry loads
    ''' and Save updates. Every menu action that goes through resets it to 0 because the form is
    ''' hidden, not closed, and is reused.
    ''' </summary>
    Public ELID As Integer = 0

    ''' <summary>
    ''' Created at runtime in place of labelPlaceHolder; its Value is what fnDisplayELEntry sets
    ''' from ELDate and what both insert and update write back.
    ''' </summary>
    Private WithEvents m_picker As DateTimePicker

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_picker = New DateTimePicker()

        ' Copying the placeholder's bounds puts the picker exactly where the label was laid out in
        ' the designer.
        m_picker.Location = labelPlaceHolder.Location
        m_picker.Size = labelPlaceHolder.Size
        m_picker.BackColor = Color.LightYellow
        m_picker.ForeColor = Color.DarkGreen
        m_picker.Format = DateTimePickerFormat.Short

        ' The picker must be added before the label is removed, because removing a control from
        ' its parent's collection clears its Parent, and the add reads labelPlaceHolder.Parent.
        labelPlaceHolder.Parent.Controls.Add(m_picker)
        labelPlaceHolder.Parent.Controls.Remove(labelPlaceHolder)

    End Sub

    ''' <summary>
    ''' Only SqlCeException is caught here, so the remaining lookups are skipped after a database
    ''' error while the cursor is still restored; other exception types propagate to the caller.
    ''' </summary>
    Private Sub frmExpLog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            Dim strSQL As String

            Cursor.Current = Cursors.WaitCursor
            gp_OpenConnectionCE(True)

            ''Get Emp
            strSQL = "SELECT EmployeeID, EmployeeID + ' | ' + EmpName as EmpDisplay FROM Employee ORDER BY EmployeeID;"
            ' The display text is "ID | Name", and the SelectedIndexChanged handlers recover the
            ' ID by splitting that text on "|".
            Call fp_PopulateList(strSQL, "EmpDisplay", "EmployeeID", lstEmp)

            ''Get Expense
            strSQL = "SELECT ExpID, ExpID + ' | ' + ExpenseDescription as ExpDisplay,ExpenseBillable,Cost,ExpenseDescription FROM Expense ORDER BY ExpID;"
            ' ExpenseBillable, Cost and ExpenseDescription are not displayed but remain in the
            ' bound DataTable, where lstExpense_SelectedIndexChanged reads them from the selected
            ' DataRowView.
            Call fp_PopulateList(strSQL, "ExpDisplay", "ExpID", lstExpense)

            ''Get Project
            strSQL = "SELECT ProjectID, ProjectID + ' | ' + ProjectName as PrjDisplay FROM Project ORDER BY ProjectID;"
            Call fp_PopulateList(strSQL, "PrjDisplay", "ProjectID", lstProject)
            ' Lets pending window messages run so the filled lists paint before the form is made
            ' visible.
            Application.DoEvents()

            '*** fnFormShow ***
            Me.Visible = True

        Catch ex As SqlCeException
            MsgBox(ex.Message.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "frmExpLog_Load")
        Finally
            Cursor.Current = Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' ELID must be set before this is called. Under On Error Resume Next, a column that fails to
    ''' convert, such as a NULL assigned to a Text property, leaves only that control unchanged. If
    ''' no row matches, Read returns False at once and every field keeps whatever it showed before.
    ''' </summary>
    Friend Sub fnDisplayELEntry()

        ''*** Display current ELEntry (for editing) ***
        Dim strSQL As String
        gp_OpenConnectionCE(True)
        Dim cmd As SqlCeCommand
        Dim rsELEntry As SqlCeDataReader

        On Error Resume Next

        ' ELID is an Integer, so the concatenated filter can only contain a number.
        strSQL = "SELECT * FROM ExpenseLog WHERE ELID=" & ELID.ToString
        cmd = New SqlCeCommand(strSQL, m_cnGlobal)
        rsELEntry = cmd.ExecuteReader
        While rsELEntry.Read
            Me.txtELChgAmt.Text = rsELEntry("ELChgAmt")
            Me.txtELCost.Text = rsELEntry("ELCost")
            Me.txtELDescription.Text = rsELEntry("ElDescription")
            Me.txtELNotes.Text = rsELEntry("ELMemo")
            Me.txtELUnits.Text = rsELEntry("ELUnits")
            Me.txtEmpID.Text = rsELEntry("EmployeeID")
            Me.txtExpense.Text = rsELEntry("ExpID")
            Me.txtProject.Text = rsELEntry("ProjectID")
            Me.lblProjName.Text = rsELEntry("ProjectName")
            Me.chkApproved.Checked = rsELEntry("ELPosted")
            Me.chkBillable.Checked = rsELEntry("ELBillable")
            Me.chkSub.Checked = rsELEntry("IsSub")
            Me.chkReimb.Checked = rsELEntry("Reimbursable")
            Me.m_picker.Value = rsELEntry("ELDate")

        End While

        rsELEntry.Close()

    End Sub
    ''' <summary>
    ''' Binds the query's DataTable to the list box, with DisplayMember giving the visible text and
    ''' ValueMember the key column. When gf_GetDataTable returns Nothing, the list keeps its
    ''' previous contents.
    ''' </summary>
    Private Sub fp_PopulateList(ByVal strSQL As String, ByVal DispMem As String, ByVal ValMem As String, ByRef cmb As ListBox)

        Dim oTable As DataTable
        oTable = gf_GetDataTable(strSQL)
        If oTable IsNot Nothing Then
            cmb.ValueMember = ValMem
            cmb.DisplayMember = DispMem
            cmb.DataSource = oTable
        End If

    End Sub
    ' The lookups of this device screen read the device database (the desktop function of this name reads cnGlobal).
    Private Function gf_ExecuteQueryScalar(ByVal pString As String) As String
        gp_OpenConnectionCE(True)
        Dim lcmd_Command As New SqlCeCommand(pString, m_cnGlobal)
        ' Concatenating with "" turns both a missing row (Nothing) and a DBNull result into an
        ' empty string, so callers test for "" to mean "no value".
        Return lcmd_Command.ExecuteScalar() & ""
    End Function
    ''' <summary>
    ''' Returns True only after the INSERT runs. A description over 100 characters or a
    ''' SqlCeException leaves the default False, so callers keep the form open. The new row's ID is
    ''' not copied into the ELID field.
    ''' </summary>
    Private Function fp_InsertEL() As Boolean

        Try
            Call gp_OpenConnectionCE(True)

            ''Get next ELID
            Dim cmd As New SqlCeCommand("Select Max(ElID) From ExpenseLog", m_cnGlobal)
            Dim varMaxELID As Object
            Dim inewELID As Integer
            varMaxELID = cmd.ExecuteScalar()
            ' MAX over an empty table yields DBNull, so the first entry gets 1; if the highest
            ' existing ELID is 41, the new one is 42.
            If Not IsDBNull(varMaxELID) Then
                inewELID = varMaxELID + 1
            Else
                inewELID = 1
            End If

            ''*** Validations ****
            If Me.txtELDescription.Text.Length > 100 Then
                MessageBox.Show("Description is too long", "Message")
                Exit Function
            End If

            ''*** Insert EL Entry ****
            Dim Ins As SqlCeCommand
            Ins = New SqlCeCommand()
            Ins.Connection = m_cnGlobal
            ' The seventeen "?" markers are positional, so parameters must be added in exactly the
            ' column order listed here; the names p1 to p17 only serve to look them up below.
            Ins.CommandText = "INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDescription, ProjectName,ELCost,ELChgAmt,ELUnits,Reimbursable,ELSendStatus,ELPosted,ELBillable,IsSub,ELpaid,ELMemo,ELDate) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ? );"


            Ins.Parameters.Add(New SqlCeParameter("p1", SqlDbType.Int))   '1 ELID
            Ins.Parameters.Add(New SqlCeParameter("p2", SqlDbType.NVarChar))   ' 2 EmployeeID
            Ins.Parameters("p2").Size = 66
            Ins.Parameters.Add(New SqlCeParameter("p3", SqlDbType.NVarChar))   '3 ProjectID
            Ins.Parameters("p3").Size = 66
            Ins.Parameters.Add(New SqlCeParameter("p4", SqlDbType.NVarChar))   '4 ExpID
            Ins.Parameters("p4").Size = 31
            Ins.Parameters.Add(New SqlCeParameter("p5", SqlDbType.NVarChar))   '5 ElDescription
            Ins.Parameters("p5").Size = 101
            Ins.Parameters.Add(New SqlCeParameter("p6", SqlDbType.NVarChar))   '6 ProjectName
            Ins.Parameters("p6").Size = 51
            ' Cost, charge amount and units are sent as text, so whatever was typed in those boxes
            ' is written as is, with only the cost trimmed.
            Ins.Parameters.Add(New SqlCeParameter("p7", SqlDbType.NVarChar))   '7 ELCost
            Ins.Parameters("p7").Size = 8
            Ins.Parameters.Add(New SqlCeParameter("p8", SqlDbType.NVarChar))   '8 ELChgAmt
            Ins.Parameters("p8").Size = 8
            Ins.Parameters.Add(New SqlCeParameter("p9", SqlDbType.NVarChar))   '9 ELUnits
            Ins.Parameters("p9").Size = 8

            Ins.Parameters.Add(New SqlCeParameter("p10", SqlDbType.Bit))   '10 Reimbursable
            Ins.Parameters.Add(New SqlCeParameter("p11", SqlDbType.NVarChar))   '11 ELSendStatus
            Ins.Parameters("p11").Size = 1
            Ins.Parameters.Add(New SqlCeParameter("p12", SqlDbType.Bit))   '12 ELPosted
            Ins.Parameters.Add(New SqlCeParameter("p13", SqlDbType.Bit))   '13 ELBillable
            Ins.Parameters.Add(New SqlCeParameter("p14", SqlDbType.Bit))   '14 IsSub
            Ins.Parameters.Add(New SqlCeParameter("p15", SqlDbType.Bit))   '15 ELPaid(approved)
            Ins.Parameters.Add(New SqlCeParameter("p16", SqlDbType.NText))   '16 ELMemo
            ' The NText size is taken from the current notes length, which matches the value
            ' assigned to p16 further down.
            Ins.Parameters("p16").Size = Me.txtELNotes.Text.Length
            Ins.Parameters.Add(New SqlCeParameter("p17", SqlDbType.NVarChar))   '17 ELDate
            Ins.Parameters("p17").Size = 50
            ' Prepare runs once types and sizes are declared; the values are assigned afterwards.
            Ins.Prepare()

            Ins.Parameters("p1").Value = inewELID
            Ins.Parameters("p2").Value = Me.txtEmpID.Text.Trim
            Ins.Parameters("p3").Value = Me.txtProject.Text.Trim
            Ins.Parameters("p4").Value = Me.txtExpense.Text.Trim
            Ins.Parameters("p5").Value = Me.txtELDescription.Text.Trim
            Ins.Parameters("p6").Value = Me.lblProjName.Text.Trim

            Ins.Parameters("p7").Value = Me.txtELCost.Text.Trim

            Ins.Parameters("p8").Value = (Me.txtELChgAmt.Text)

            Ins.Parameters("p9").Value = Me.txtELUnits.Text

            Ins.Parameters("p10").Value = Me.chkReimb.Checked
            ' New entries always start with ELSendStatus "0".
            Ins.Parameters("p11").Value = "0"
            Ins.Parameters("p12").Value = Me.chkApproved.Checked
            Ins.Parameters("p13").Value = Me.chkBillable.Checked
            Ins.Parameters("p14").Value = Me.chkSub.Checked
            ' ELPaid takes the same Approved checkbox as ELPosted.
            Ins.Parameters("p15").Value = Me.chkApproved.Checked

            Ins.Parameters("p16").Value = Me.txtELNotes.Text

            Dim entrydate As Date
            entrydate = Me.m_picker.Value
            ' Only the date part is stored, in the device's short date format; fp_UpdateEL
            ' writes the picker value through implicit string conversion instead.
            Ins.Parameters("p17").Value = entrydate.ToShortDateString

            Ins.ExecuteNonQuery()
            Ins.Parameters.Clear()
            fp_InsertEL = True


        Catch ex As SqlCeException
            MsgBox(ex.Message.ToString, vbOKOnly)
        End Try

    End Function
    ''' <summary>
    ''' Builds the UPDATE as literal SQL, doubling single quotes in the plain text fields and
    ''' passing the description and memo through gf_CleanString. ELSendStatus and ELPaid are not
    ''' touched, unlike on insert. It returns True even when no row has this ELID, because the
    ''' affected-row count is not used.
    ''' </summary>
    Private Function fp_UpdateEL() As Boolean

        Try

            ''*** Validations ****
            If Me.txtELDescription.Text.Length > 100 Then
                MessageBox.Show("Description is too long", "Message")
                Exit Function
            End If

            Call gp_OpenConnectionCE(True)

            ''*** Update EL Entry ****
            Dim Upd As SqlCeCommand
            Upd = New SqlCeCommand

            Upd.Connection = m_cnGlobal
            Dim strSQL As String

            strSQL = "UPDATE ExpenseLog "
            strSQL = strSQL & " SET EmployeeID =  '" & Me.txtEmpID.Text.Trim.Replace("'", "''") & "',"
            strSQL = strSQL & " ProjectID = '" & Me.txtProject.Text.Trim.Replace("'", "''") & "',"
            strSQL = strSQL & " ExpID = '" & Me.txtExpense.Text.Trim.Replace("'", "''") & "',"

            strSQL = strSQL & " ELDescription = '" & gf_CleanString(Me.txtELDescription.Text.Trim) & "',"
            strSQL = strSQL & " ProjectName = '" & Me.lblProjName.Text.Trim.Replace("'", "''") & "',"

            strSQL = strSQL & " ELCost = '" & Me.txtELCost.Text.Trim.Replace("'", "''") & "',"
            strSQL = strSQL & " ELChgAmt = '" & Me.txtELChgAmt.Text.Trim.Replace("'", "''") & "',"
            strSQL = strSQL & " ELUnits = '" & Me.txtELUnits.Text.Trim.Replace("'", "''") & "',"

            ' Bit columns get an unquoted 1 or 0 from the checkbox state.
            strSQL = strSQL & " Reimbursable = " & IIf(Me.chkReimb.Checked = True, 1, 0) & " ,"
            strSQL = strSQL & " ELPosted = " & IIf(Me.chkApproved.Checked = True, 1, 0) & " ,"
            strSQL = strSQL & " ELBillable = " & IIf(Me.chkBillable.Checked = True, 1, 0) & " ,"
            strSQL = strSQL & " IsSub = " & IIf(Me.chkSub.Checked = True, 1, 0) & " ,"
            strSQL = strSQL & " ELMemo =  '" & gf_CleanString(Me.txtELNotes.Text.Trim) & "',"
            ' VB's Date-to-String conversion adds the time of day unless it is midnight, so this
            ' value can differ in shape from the date-only text written on insert.
            strSQL = strSQL & " ELDate =  '" & Me.m_picker.Value & "' "

            strSQL = strSQL & "WHERE ELID =" & ELID.ToString & ";"

            If gf_ExecuteNonQuery(strSQL) > 0 Then
            End If
            fp_UpdateEL = True


        Catch ex As SqlCeException
            MsgBox(ex.Message.ToString, vbOKOnly)
        End Try

    End Function
    ''' <summary>
    ''' Reports only the first blank ID, in the order employee, expense, project. It also rewrites
    ''' the charge amount from cost and units, whatever the billable flag, so Save and Clone always
    ''' store the computed value.
    ''' </summary>
    Private Function fnValidate(ByRef sErr As String) As Boolean

        If Me.txtEmpID.Text.Trim = "" Then
            sErr = "Employee ID can not be blank"
            Return False
        End If

        If Me.txtExpense.Text.Trim = "" Then
            sErr = "Expense ID  can not be blank"
            Return False
        End If

        If Me.txtProject.Text.Trim = "" Then
            sErr = "Project ID  can not be blank"
            Return False
        End If

        '*** Populate charge amount or leave it blank ***
        If Me.txtELCost.Text = "" Or Me.txtELUnits.Text = "" Then
            ' With cost or units blank, the charge is cleared rather than treated as an error.
            Me.txtELChgAmt.Text = ""
        ElseIf Not IsNumeric(Me.txtELCost.Text) Or Not IsNumeric(Me.txtELUnits.Text) Then
            sErr = "Cost and Units need to be numeric values."
            Return False
        Else
            ' With Option Strict Off the two strings are converted to numbers for the
            ' multiplication; for cost "12.5" and units "4", the charge becomes "50".
            Me.txtELChgAmt.Text = Me.txtELCost.Text * Me.txtELUnits.Text
        End If

        Return True

    End Function
#Region "Form Events"
    Private Sub lstEmp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstEmp.SelectedIndexChanged
        ' Keeps the text before the first "|"; for "E01 | …" this is "E01 " with the space before
        ' the bar, which Save and Clone trim off.
        Me.txtEmpID.Text = Me.lstEmp.Text.Split("|")(0)

        ' Determine whether employee is a subcontractor based on employee table    
        Dim strSQL As String
        strSQL = "SELECT isSub FROM Employee WHERE EmployeeID = '" & Me.txtEmpID.Text.Replace("'", "''") & "';"
        Dim sIsSub As String
        sIsSub = gf_ExecuteQueryScalar(strSQL)
        ' A scalar bit comes back as "True" or "False", which CBool accepts; an empty string means
        ' no row or NULL, and the checkbox keeps its current state.
        If sIsSub <> "" Then
            Me.chkSub.Checked = CBool(sIsSub)
        End If
        ' Gives the UI a chance to repaint after the lookup query.
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Each picture button toggles the matching lookup list through ShowList.
    ''' </summary>
    Private Sub picEmp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picEmp.Click
        Call ShowList(Me.lstEmp)
    End Sub
    Private Sub picExpense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picExpense.Click
        Call ShowList(Me.lstExpense)
    End Sub
    Private Sub picProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picProject.Click
        Call ShowList(Me.lstProject)
    End Sub
    ''' <summary>
    ''' Fills the project ID from the selected list text, then looks up the full name; when the
    ''' lookup returns nothing, the label keeps its previous name.
    ''' </summary>
    Private Sub lstProject_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstProject.SelectedIndexChanged

        Dim strSQL As String
        Dim strProjName As String

        Me.txtProject.Text = Me.lstProject.Text.Split("|")(0)

        strSQL = "SELECT ProjectName FROM Project WHERE ProjectID = '" & Me.txtProject.Text.Replace("'", "''") & "';"
        strProjName = gf_ExecuteQueryScalar(strSQL)
        If strProjName <> "" Then
            Me.lblProjName.Text = strProjName
        End If
    End Sub
    ''' <summary>
    ''' Any failing line is skipped. If units are blank or not numeric, the multiplication fails and
    ''' dblAmount stays 0, so a billable expense gets a charge of "0" until units are entered; with
    ''' cost 25 and units 2, it gets "50". Non-billable expenses clear the charge.
    ''' </summary>
    Private Sub lstExpense_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstExpense.SelectedIndexChanged
        On Error Resume Next
        Dim drView As DataRowView = lstExpense.SelectedItem
        Me.txtELCost.Text = drView.Item("Cost").ToString
        Me.txtExpense.Text = drView.Item("ExpID").ToString
        Me.txtELDescription.Text = drView.Item("ExpenseDescription").ToString
        Dim dblAmount As Double
        dblAmount = Me.txtELCost.Text * Me.txtELUnits.Text
        If CBool(drView.Item("ExpenseBillable")) Then
            Me.txtELChgAmt.Text = dblAmount.ToString
            Me.chkBillable.Checked = True
        Else
            Me.txtELChgAmt.Text = ""
            Me.chkBillable.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' Recomputes the charge as cost times units whenever both boxes are non-empty. A non-numeric
    ''' value raises an error that is skipped, leaving the old charge.
    ''' </summary>
    Private Sub txtELUnits_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtELUnits.LostFocus
        Dim dblCharge As Double

        On Error Resume Next
        If Me.txtELCost.Text = "" Or Me.txtELUnits.Text = "" Then Exit Sub

        dblCharge = CDbl(Me.txtELCost.Text * Me.txtELUnits.Text)
        Me.txtELChgAmt.Text = dblCharge.ToString

    End Sub
    ''' <summary>
    ''' Also handles leaving the description and notes boxes, so moving focus out of them recomputes
    ''' the charge too.
    ''' </summary>
    Private Sub txtELCost_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtELDescription.LostFocus, txtELNotes.LostFocus, txtELCost.LostFocus, txtELCost.LostFocus
        Dim dblCharge As Double
        On Error Resume Next

        If Me.txtELCost.Text = "" Or Me.txtELUnits.Text = "" Then Exit Sub

        dblCharge = CDbl((Me.txtELCost.Text) * CDbl(Me.txtELUnits.Text))
        Me.txtELChgAmt.Text = dblCharge.ToString

    End Sub
    ''' <summary>
    ''' Toggles a lookup list. Showing it brings it to the front at a fixed 184 by 128 size and
    ''' focuses it; hiding it moves focus to the control after the list in tab order.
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


    End Sub
#End Region

#Region "MenuItem Events"
    Private Sub mnuCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
        Try
            ' Clearing ELID makes the reused form start as a new entry next time, unless the
            ' caller sets ELID again.
            ELID = 0
            Me.Hide()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BillQuick CE 2008")
        End Try
    End Sub
    Private Sub mnuClone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClone.Click
        ' SentToEL is set before validation, so it stays True even if validation or the insert
        ' fails.
        SentToEL = True

        Dim sErr As String = ""
        If Not fnValidate(sErr) Then
            MessageBox.Show(sErr, "BillQuick CE 2008")
            Exit Sub
        End If

        ' Always inserts a new row with the next MAX+1 ID, even when an existing entry was loaded;
        ' the loaded row is left unchanged.
        If Not fp_InsertEL() Then Exit Sub
        ELID = 0
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Deletes the row for the current ELID with no confirmation. fp_InsertEL never creates ELID 0,
    ''' so running this on a new entry matches no row created there. A SqlCeException here is not
    ''' caught.
    ''' </summary>
    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        SentToEL = True

        Dim strSQL As String
        strSQL = "Delete From ExpenseLog WHERE ELID=" & ELID.ToString
        gp_OpenConnectionCE(True)
        Dim cmdDeleteEL As SqlCeCommand
        cmdDeleteEL = New SqlCeCommand
        cmdDeleteEL.CommandType = CommandType.Text
        cmdDeleteEL.CommandText = strSQL
        cmdDeleteEL.Connection = m_cnGlobal
        cmdDeleteEL.ExecuteNonQuery()

        ELID = 0
        Me.Hide()
    End Sub
    Private Sub mnuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSave.Click
        Dim sErr As String = ""
        If Not fnValidate(sErr) Then
            MessageBox.Show(sErr, "BillQuick CE 2008")
            Exit Sub
        End If

        ' A nonzero ELID means an entry was loaded, so it is updated in place; otherwise a new row
        ' is inserted. On failure the form stays open with ELID unchanged.
        If ELID <> 0 Then
            SentToEL = True
            If Not fp_UpdateEL() Then Exit Sub
            Me.Hide()
            ELID = 0
        Else
            SentToEL = True
            If Not fp_InsertEL() Then Exit Sub
            Me.Hide()
            ELID = 0
        End If
    End Sub
#End Region

#Region "KeyDown Events"
    Private Sub txtEmpID_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmpID.GotFocus, txtExpense.GotFocus, txtProject.GotFocus, txtELChgAmt.GotFocus, txtELCost.GotFocus, txtELCost.GotFocus, txtELUnits.GotFocus, txtELDescription.GotFocus, txtELNotes.GotFocus
        Try
            ' If sender is not a TextBox, the cast fails and the empty Catch ignores it. Selecting
            ' the existing text lets new typing replace it.
            Dim txt As TextBox = sender
            If txt.Text <> "" Then
                txt.SelectAll()
            End If
        Catch ex As Exception
        End Try

    End Sub
    Private Sub lstActivity_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstEmp.KeyDown, lstProject.KeyDown, lstExpense.KeyDown
        Try
            Dim lst As ListBox = sender
            Select Case e.KeyCode
                ' The selection has already been applied by the list's SelectedIndexChanged
                ' handler, so Enter only moves focus on and hides the list.
                Case Keys.Enter
                    Me.SelectNextControl(lst, True, True, False, False)
                    lst.Visible = False
                    e.Handled = True
                Case Else
            End Select

        Catch ex As Exception
        End Try

    End Sub
    Private Sub txtEmpID_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtEmpID.KeyDown, txtELCost.KeyDown, txtELChgAmt.KeyDown, txtELDescription.KeyDown, txtELCost.KeyDown, txtExpense.KeyDown, txtELNotes.KeyDown, txtELUnits.KeyDown, txtProject.KeyDown

        Try
            Dim ctrl As Control = sender
            ' Down and Up move through the tab order forward and backward, and the key is marked
            ' handled.
            Select Case e.KeyCode

                Case Keys.Down
                    Me.SelectNextControl(ctrl, True, True, False, False)
                    e.Handled = True
                Case Keys.Up
                    Me.SelectNextControl(ctrl, False, True, False, False)
                    e.Handled = True
            End Select
            If e.KeyCode = Keys.Enter Then
                ' Enter in one of the three ID boxes toggles its lookup list; the match is on the
                ' control's Name, so renaming a box breaks this.
                Select Case ctrl.Name
                    Case "txtEmpID"
                        Call ShowList(Me.lstEmp)
                    Case "txtExpense"
                        Call ShowList(Me.lstExpense)
                    Case "txtProject"
                        Call ShowList(Me.lstProject)
                End Select
            End If


        Catch ex As Exception
        End Try

    End Sub
#End Region

End Class
