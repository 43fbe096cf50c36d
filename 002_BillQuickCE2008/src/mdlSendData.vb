''' <summary>
''' Replaces the device copies of the Activity, Expense, Employee and Project tables with rows
''' selected from the desktop database. fp_CopyDataFromDesktopToPPC runs four transfer routines in a
''' fixed order. Each routine builds a SELECT from the options on objMain, reads it over cnGlobal
''' after gp_cnGlobal(True), and then, if gp_OpenConnectionCE(True) succeeds, deletes every row of
''' the matching device table and inserts one row per desktop record through m_cnGlobal. Filter
''' values travel as positional OleDb parameters, while the inserts are built as literal SQL text
''' with values passed through gf_CleanString.
''' </summary>
Module mdlSendData
    Private m_adapter As Dallerex.DesktopSqlCe.SqlCeDataAdapter
    Private m_dataset As DataSet
    Private m_datatable As DataTable
    Private m_cmd As Dallerex.DesktopSqlCe.SqlCeCommand
    Private m_Pipe As Dallerex.DesktopSqlCe.Pipe

    ''' <summary>
    ''' Each routine catches its own errors and reports them in a message box, so a failure in one
    ''' table does not stop the later tables from being copied.
    ''' </summary>
    Sub fp_CopyDataFromDesktopToPPC()
        fp_TransferActivitiesFromBQtoPPC()
        fp_TransferExpensesFromBQtoPPC()
        fp_TransferEmpsFromBQtoPPC()
        fp_TransferProjectsFromBQToPPC()
    End Sub
    ''' <summary>
    ''' Activities are chosen by one of three options: all active ones, an ActivityID range, or a
    ''' range of activity group IDs. Only the first option excludes inactive rows.
    ''' </summary>
    Private Sub fp_TransferActivitiesFromBQtoPPC()
        Dim cmdLocal As OleDb.OleDbCommand
        Dim readerLocal As OleDb.OleDbDataReader
        Dim paramValues As New List(Of String)
        ' The column list is shared, and each option below appends its own FROM and WHERE, so
        ' exactly one option must be checked for the statement to be complete.
        Dim strSQL As String = "SELECT  DISTINCT Activity.ActivityID,ActivityDescription,ActivityBillable,AC_MinHours "
        If objMain.OptAllAC.Checked Then
            ' A NULL isInActive is treated the same as 0, that is, as active.
            strSQL &= " FROM Activity WHERE isInActive = 0 OR isInActive Is NULL ORDER BY ActivityID;"
        End If
        If objMain.optFromAC.Checked Then
            ' BETWEEN includes both ends, so with cmbACFrom "100" and cmbACto "200" the activities
            ' 100 and 200 are themselves copied.
            strSQL &= " FROM Activity WHERE ActivityID BETWEEN ? AND ?"
            paramValues.Add(objMain.cmbACFrom.Text)
            paramValues.Add(objMain.cmbACto.Text)
        End If
        If objMain.optGroupAC.Checked Then
            strSQL &= " FROM ActivityGroup INNER JOIN (Activity INNER JOIN ActivityGroupDetail"
            strSQL &= " ON Activity.ActivityID = ActivityGroupDetail.ActivityID) ON ActivityGroup.AGID = ActivityGroupDetail.AGID"
            ' An activity that belongs to several groups in the range joins once per group, and
            ' DISTINCT over the Activity columns collapses those rows to one.
            strSQL &= " WHERE (((ActivityGroup.AGID)BETWEEN ? AND ?));"
            paramValues.Add(objMain.cmbACGPFrom.Text)
            paramValues.Add(objMain.cmbACGPTo.Text)
        End If

        ' The desktop connection must be ready before the reader is opened on cnGlobal below.
        gp_cnGlobal(True)

        Try
            cmdLocal = New OleDb.OleDbCommand
            With cmdLocal
                .Connection = cnGlobal
                .CommandType = CommandType.Text
                .CommandText = strSQL
                ' OleDb binds "?" placeholders by position, not by name, so the list order (From,
                ' then To) must match the order of the placeholders in the WHERE clause.
                For Each paramValue As String In paramValues
                    .Parameters.AddWithValue("?", paramValue)
                Next
                ' The reader stays open through the whole device delete and insert loop and is
                ' closed in the Finally block.
                readerLocal = .ExecuteReader
            End With
            Dim cmdCE As Dallerex.DesktopSqlCe.SqlCeCommand
            Dim sqlWork As String
            Dim lngRecsAff As Integer
            ' If the device connection cannot be opened, gp_OpenConnectionCE shows its own
            ' message, the device table is left untouched and only the reader is closed.
            If gp_OpenConnectionCE(True) = True Then
                cmdCE = New Dallerex.DesktopSqlCe.SqlCeCommand
                cmdCE.Connection = m_cnGlobal
                ' The device table is cleared first, so afterwards it holds exactly the selected
                ' set rather than a merge with earlier transfers.
                sqlWork = "DELETE FROM Activity;"
                cmdCE.CommandText = sqlWork
                cmdCE.CommandType = Data.CommandType.Text
                lngRecsAff = cmdCE.ExecuteNonQuery()
                cmdCE = Nothing

                ' An insert that fails jumps to the Catch and ends the loop, leaving the device
                ' table with only the rows inserted before it.
                While readerLocal.Read()
                    sqlWork = "INSERT INTO ACTIVITY (ActivityID, ActivityDescription, ActivityBillable,AC_MinHours) VALUES ("
                    ' Each text value is cleaned by gf_CleanString and wrapped in single quotes,
                    ' and every row becomes its own statement and command.
                    sqlWork &= "'" & gf_CleanString(readerLocal("ActivityID")) & "', "
                    sqlWork &= "'" & gf_CleanString(readerLocal("ActivityDescription")) & "', "
                    sqlWork += "'" & gf_CleanString(readerLocal("ActivityBillable")) & "', "
                    ' AC_MinHours goes in unquoted as a number, and a NULL becomes 0, so a row
                    ' without minimum hours ends its statement with "0);".
                    sqlWork += "" & IIf(IsDBNull(readerLocal("AC_MinHours")) = True, 0, readerLocal("AC_MinHours")) & ");"

                    cmdCE = New Dallerex.DesktopSqlCe.SqlCeCommand
                    cmdCE.CommandText = sqlWork
                    cmdCE.Connection = m_cnGlobal
                    cmdCE.CommandType = Data.CommandType.Text
                    lngRecsAff = cmdCE.ExecuteNonQuery()
                    cmdCE = Nothing
                End While
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error Inserting Activity data")
        Finally
            If readerLocal IsNot Nothing Then readerLocal.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Follows the activity pattern for expenses. The desktop columns ExpDescription, ExpBillable
    ''' and ExpCost land in the device columns ExpenseDescription, ExpenseBillable and Cost.
    ''' </summary>
    Private Sub fp_TransferExpensesFromBQtoPPC()
        Dim cmdLocal As OleDb.OleDbCommand
        Dim readerLocal As OleDb.OleDbDataReader
        Dim paramValues As New List(Of String)
        'Expenses Section
        Dim strSQL As String = "SELECT  DISTINCT Expense.ExpID,ExpDescription,ExpBillable,ExpCost "
        If objMain.optAllExp.Checked Then
            strSQL &= " FROM Expense WHERE isInActive = 0 OR isInActive Is NULL ORDER BY ExpID;"
        End If

        If objMain.OptFromEx.Checked Then
            strSQL &= " FROM Expense WHERE ExpID BETWEEN ? AND ?"
            paramValues.Add(objMain.CmbExpFrom.Text)
            paramValues.Add(objMain.CmbExpTO.Text)
        End If
        If objMain.OptGroupExp.Checked Then
            strSQL &= " FROM ExpenseGroup INNER JOIN (Expense INNER JOIN ExpenseGroupDetail"
            strSQL &= " ON Expense.ExpID = ExpenseGroupDetail.ExpID) ON ExpenseGroup.XGID = ExpenseGroupDetail.XGID"
            ' As with activity groups, DISTINCT collapses an expense that sits in more than one
            ' group in the range.
            strSQL &= " WHERE (((ExpenseGroup.XGID)BETWEEN ? AND ?));"
            paramValues.Add(objMain.cmbGpExpFrom.Text)
            paramValues.Add(objMain.CmbGroupExpTO.Text)
        End If

        gp_cnGlobal(True)
        Try
            cmdLocal = New OleDb.OleDbCommand
            With cmdLocal
                .Connection = cnGlobal
                .CommandType = CommandType.Text
                .CommandText = strSQL
                For Each paramValue As String In paramValues
                    .Parameters.AddWithValue("?", paramValue)
                Next
                readerLocal = .ExecuteReader
            End With
            Dim cmdCE As Dallerex.DesktopSqlCe.SqlCeCommand
            Dim sqlWork As String
            Dim lngRecsAff As Integer
            If gp_OpenConnectionCE(True) = True Then
                cmdCE = New Dallerex.DesktopSqlCe.SqlCeCommand
                cmdCE.Connection = m_cnGlobal
                sqlWork = "DELETE FROM Expense;"
                cmdCE.CommandText = sqlWork
                cmdCE.CommandType = Data.CommandType.Text
                lngRecsAff = cmdCE.ExecuteNonQuery()
                cmdCE = Nothing
                While readerLocal.Read()
                    sqlWork = "INSERT INTO Expense (ExpID, ExpenseDescription, ExpenseBillable,Cost) VALUES ("
                    sqlWork += "'" & gf_CleanString(readerLocal("ExpID")) & "', "
                    sqlWork += "'" & gf_CleanString(readerLocal("ExpDescription")) & "', "
                    sqlWork += "'" & gf_CleanString(readerLocal("ExpBillable")) & "', "
                    ' A NULL ExpCost is stored as 0, and other costs go in unquoted.
                    sqlWork += "" & IIf(IsDBNull(readerLocal("ExpCost")) = True, 0, readerLocal("ExpCost")) & ");"
                    cmdCE = New Dallerex.DesktopSqlCe.SqlCeCommand
                    cmdCE.Connection = m_cnGlobal
                    cmdCE.CommandType = Data.CommandType.Text
                    cmdCE.CommandText = sqlWork
                    lngRecsAff = cmdCE.ExecuteNonQuery()
                    cmdCE = Nothing
                End While
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error Inserting Expense data")
        Finally
            If readerLocal IsNot Nothing Then readerLocal.Close()
            cmdLocal.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Employees use the same copy pattern, but the security settings can narrow the set to a
    ''' single employee.
    ''' </summary>
    Private Sub fp_TransferEmpsFromBQtoPPC()
        Dim cmdLocal As OleDb.OleDbCommand
        Dim readerLocal As OleDb.OleDbDataReader
        Dim paramValues As New List(Of String)
        Dim strSQL As String = "SELECT  DISTINCT Employee.EmployeeID,EmpLName,EmpMI,EmpFName,EmpCostRate,EmpBillRate,IsSub,OverHeadFactor "
        ' When security is on ("Y") and neither all-users flag is set, the option buttons are
        ' ignored and only the employee whose ID is in txtUserID is copied. Any other combination
        ' falls through to the options.
        If gb_AllUsersTEs = False And _
            gb_AllUsersEEs = False And _
            gs_SecurityOn = "Y" Then
            strSQL &= "FROM Employee WHERE EmployeeID = ? ORDER BY EmployeeID"
            paramValues.Add(objMain.txtUserID.Text)
        Else
            If objMain.OptAllEmp.Checked Then
                ' A NULL Status counts as active.
                strSQL &= " FROM Employee WHERE (Status='Active' or Status is null) ORDER BY EmployeeID"
            End If
            If objMain.optEmpFrom.Checked Then
                strSQL &= " FROM Employee WHERE EmployeeID BETWEEN ? AND ?"
                paramValues.Add(objMain.cmbEmpFrom.Text)
                paramValues.Add(objMain.cmbEmpto.Text)
            End If
            If objMain.optGroupEmp.Checked Then
                strSQL &= " FROM EmployeeGroup INNER JOIN (Employee INNER JOIN EmployeeGroupDetail ON Employee.EmployeeID = EmployeeGroupDetail.EmployeeID) ON EmployeeGroup.EGID = EmployeeGroupDetail.EGID"
                strSQL &= " WHERE (((EmployeeGroup.EGID) BETWEEN ? AND ?));"
                paramValues.Add(objMain.cmbEmpGPFrom.Text)
                paramValues.Add(objMain.cmbEmpGPTo.Text)
            End If
        End If

        gp_cnGlobal(True)
        Try
            cmdLocal = New OleDb.OleDbCommand
            With cmdLocal
                .Connection = cnGlobal
                .CommandType = CommandType.Text
                .CommandText = strSQL
                For Each paramValue As String In paramValues
                    .Parameters.AddWithValue("?", paramValue)
                Next
                readerLocal = .ExecuteReader
            End With
            Dim cmdCE As Dallerex.DesktopSqlCe.SqlCeCommand
            Dim sqlWork As String
            Dim lngRecsAff As Integer
            If gp_OpenConnectionCE(True) = True Then
                cmdCE = New Dallerex.DesktopSqlCe.SqlCeCommand
                cmdCE.Connection = m_cnGlobal
                sqlWork = "DELETE FROM Employee;"
                cmdCE.CommandText = sqlWork
                cmdCE.CommandType = Data.CommandType.Text
                lngRecsAff = cmdCE.ExecuteNonQuery()
                cmdCE = Nothing
                While readerLocal.Read()
                    sqlWork = "INSERT INTO Employee (EmployeeID, EmpName, EmpCostRate,EmpBillRate,IsSub,OverHeadFactor) VALUES ("
                    sqlWork += "'" & gf_CleanString(readerLocal("EmployeeID")) & "', "
                    ' The three name parts are joined with single spaces into the one device
                    ' column EmpName, in the order first, middle, last, so "Ann", "B", "Lee" gives
                    ' "Ann B Lee".
                    sqlWork += "'" & gf_CleanString(readerLocal("EmpFName") & " " & readerLocal("EmpMI") & " " & readerLocal("EmpLName")) & "', "
                    sqlWork += "'" & gf_CleanString(readerLocal("EmpCostRate")) & "', "
                    sqlWork += "'" & gf_CleanString(readerLocal("EmpBillRate")) & "', "
                    ' IsSub is written unquoted, as the reader returns it, while the rate and
                    ' overhead columns go in as quoted text.
                    sqlWork += "" & readerLocal("IsSub") & ", "
                    sqlWork += "'" & gf_CleanString(readerLocal("OverHeadFactor")) & "');"
                    cmdCE = New Dallerex.DesktopSqlCe.SqlCeCommand
                    cmdCE.Connection = m_cnGlobal
                    cmdCE.CommandType = Data.CommandType.Text
                    cmdCE.CommandText = sqlWork
                    lngRecsAff = cmdCE.ExecuteNonQuery()
                    cmdCE = Nothing
                End While
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error Inserting Employee data")
        Finally
            If readerLocal IsNot Nothing Then readerLocal.Close()
            cmdLocal.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Projects carry only ID and name. The inactive-project checkbox and the project-manager
    ''' checkbox change which rows are selected.
    ''' </summary>
    Private Sub fp_TransferProjectsFromBQToPPC()
        Dim cmdLocal As OleDb.OleDbCommand
        Dim readerLocal As OleDb.OleDbDataReader
        Dim paramValues As New List(Of String)
        Dim strSQL As String = "SELECT  DISTINCT Project.ProjectID,ProjectName "
        If objMain.optAllProject.Checked = True Then

            ' With chkInActProj unchecked, only projects whose ProjectStatus is 'Active' are
            ' selected. With it checked, every status is included.
            If objMain.chkInActProj.CheckState = CheckState.Unchecked Then
                strSQL &= " FROM Project WHERE Project.ProjectStatus = 'Active'"
            Else
                strSQL &= " FROM Project"
            End If
            ' Rows come back in descending ProjectID order, and that is also the order in which
            ' they are inserted on the device.
            strSQL &= " ORDER BY PROJECTID DESC"
        End If
        If objMain.optFromProject.Checked Then
            strSQL &= " FROM Project WHERE ProjectID BETWEEN ? AND ?"
            paramValues.Add(objMain.cmbProjectFrom.Text)
            paramValues.Add(objMain.cmbProjectTo.Text)
            If objMain.chkInActProj.CheckState = CheckState.Unchecked Then
                strSQL &= " AND Project.ProjectStatus = 'Active' "

            End If
            strSQL &= " ORDER BY PROJECTID DESC"
        End If
        ' The group option adds no status filter and no ORDER BY.
        If objMain.optGroupProj.Checked Then
            strSQL &= " FROM ProjectGroup INNER JOIN (Project INNER JOIN ProjectGroupDetail ON Project.ProjectID = ProjectGroupDetail.ProjectID) ON ProjectGroup.PGID = ProjectGroupDetail.PGID"
            strSQL &= " WHERE (((ProjectGroup.PGID) Between ? And ?))"
            paramValues.Add(objMain.cmbProjectGPFrom.Text)
            paramValues.Add(objMain.cmbProjectGPTo.Text)
        End If
        ' chkPMOnly overrides whichever option was chosen. The statement and its parameters are
        ' rebuilt so that only projects whose EmployeeID equals txtUserID are sent, and the
        ' inactive checkbox still applies.
        If objMain.chkPMOnly.CheckState = CheckState.Checked Then
            strSQL = "SELECT  DISTINCT Project.ProjectID,ProjectName FROM Project "
            ' Clearing is needed because a range or group option may already have added two
            ' values, and the first of them would otherwise be bound to the single placeholder
            ' ahead of the user ID.
            paramValues.Clear()
            strSQL &= " WHERE Project.EmployeeID = ?"
            paramValues.Add(objMain.txtUserID.Text)
            If objMain.chkInActProj.CheckState = CheckState.Unchecked Then
                strSQL &= " AND Project.ProjectStatus = 'Active' "

            End If
            strSQL &= " ORDER BY PROJECTID DESC"
        End If

        gp_cnGlobal(True)
        Try
            cmdLocal = New OleDb.OleDbCommand
            With cmdLocal
                .Connection = cnGlobal
                .CommandType = CommandType.Text
                .CommandText = strSQL
                For Each paramValue As String In paramValues
                    .Parameters.AddWithValue("?", paramValue)
                Next
                readerLocal = .ExecuteReader
            End With
            Dim cmdCE As Dallerex.DesktopSqlCe.SqlCeCommand
            Dim sqlWork As String
            Dim lngRecsAff As Integer
            If gp_OpenConnectionCE(True) = True Then
                cmdCE = New Dallerex.DesktopSqlCe.SqlCeCommand
                cmdCE.Connection = m_cnGlobal
                sqlWork = "DELETE FROM Project;"
                cmdCE.CommandText = sqlWork
                cmdCE.CommandType = Data.CommandType.Text
                lngRecsAff = cmdCE.ExecuteNonQuery()
                cmdCE = Nothing
                While readerLocal.Read()
                    sqlWork = "INSERT INTO Project (ProjectID, ProjectName) VALUES ("
                    ' ProjectID and ProjectName are both inserted as quoted text after
                    ' gf_CleanString.
                    sqlWork += "'" & gf_CleanString(readerLocal("ProjectID")) & "','"
                    sqlWork += "" & gf_CleanString(readerLocal("ProjectName")) & "');"
                    cmdCE = New Dallerex.DesktopSqlCe.SqlCeCommand
                    cmdCE.Connection = m_cnGlobal
                    cmdCE.CommandType = Data.CommandType.Text
                    cmdCE.CommandText = sqlWork
                    lngRecsAff = cmdCE.ExecuteNonQuery()
                    cmdCE = Nothing
                End While
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error Inserting Project data")
        Finally
            If readerLocal IsNot Nothing Then readerLocal.Close()
            cmdLocal.Dispose()
        End Try
    End Sub

End Module
