-- Stands for the database that the device program creates on the handheld,
-- \My Documents\BQCEDB9.sdf: only the tables and columns that the desktop program (its sync) and its
-- device screens (frmTimeEntry, frmExpLog) read and write, in SQL CE types. It is run through 001 onto a
-- device folder (SqlCeDatabase.Create, then each statement through SqlCeCommand).
-- The dssce stand-in infers parameter types from these declared types: the columns that the
-- device screens send as text (rates, hours, costs, units, dates) are nvarchar.

CREATE TABLE TimeEntry (TEID int NOT NULL PRIMARY KEY, EmployeeID nvarchar(66), ProjectID nvarchar(66),
    ActivityID nvarchar(31), TEDescription nvarchar(100), ProjectName nvarchar(50),
    TEBillRate nvarchar(8), TECostRate nvarchar(8), aHours nvarchar(8), TEHours nvarchar(8),
    StartTime int, StopTime int, TESendStatus nvarchar(1), TEPosted bit, TEBillable bit,
    TEXtraWork bit, IsSub bit, TEOT bit, TEMemo ntext, TEDate nvarchar(50));

CREATE TABLE ExpenseLog (ELID int NOT NULL PRIMARY KEY, EmployeeID nvarchar(66), ProjectID nvarchar(66),
    ExpID nvarchar(31), ELDescription nvarchar(100), ProjectName nvarchar(50), ELCost nvarchar(8),
    ELChgAmt nvarchar(8), ELUnits nvarchar(8), Reimbursable bit, ELSendStatus nvarchar(1),
    ELPosted bit, ELBillable bit, IsSub bit, ELpaid bit, ELMemo ntext, ELDate nvarchar(50));

CREATE TABLE Activity (ActivityID nvarchar(31) NOT NULL PRIMARY KEY, ActivityDescription nvarchar(100),
    ActivityBillable bit, AC_MinHours float);

CREATE TABLE Expense (ExpID nvarchar(31) NOT NULL PRIMARY KEY, ExpenseDescription nvarchar(100),
    ExpenseBillable bit, Cost money);

CREATE TABLE Employee (EmployeeID nvarchar(66) NOT NULL PRIMARY KEY, EmpName nvarchar(100),
    EmpCostRate money, EmpBillRate money, IsSub bit, OverHeadFactor float);

CREATE TABLE Project (ProjectID nvarchar(66) NOT NULL PRIMARY KEY, ProjectName nvarchar(100));
