using System;
using System.Data;
using System.Collections;
using Dallerex.Data;

namespace Dallerex.DesktopSqlCe
{
	public enum SqlCeTableAdapterFillMode
	{
		Bulk,
		Batch,
		Line
	}

	public enum SqlCeTableAdapterUpdateMode
	{
		Normal = 0,
		WriteThrough = 1
	}

    /// <summary>
    /// A SqlCeTableAdapter is the recommended way of reading data from and writing to a database.
    /// The adapter is considered to have exclusive access to the underlying table and an open rowset
    /// on that table. The SqlCeTableAdapter opens and keeps open this rowset once reading from or writing to
    /// the database.
    /// 
    /// Utilising SqlCeTableAdapter is easy, create an instance with a table name or table object, and then use the
    /// Fill(DataSet) or Fill(DataTable) method to read the table's data in to memory, and/or the Update method to update
    /// a DataTable or DataRow within the DataSet or DataTable and reflect the changes back to the database.
    /// </summary>
    public class SqlCeTableAdapter : IDisposable
    {
        /// <summary>
        /// (Protected) Database member
        /// </summary>
        protected SqlCeDatabase	    m_db;

        /// <summary>
        /// (Protected) Table member
        /// </summary>
        protected SqlCeTable	    m_table;

        /// <summary>
        /// (Protected) Rowset member
        /// </summary>
        protected SqlCeRowset	    m_rowset;

        /// <summary>
        /// (Protected) Update Mode member.
        /// </summary>
        protected SqlCeTableAdapterUpdateMode m_nUpdateMode;

        /// <summary>
        /// (Protected) Missing Scheme action switch.
        /// </summary>
        protected MissingSchemaAction m_missingAction = MissingSchemaAction.Add;

        /// <summary>
        /// (Protected) The default way to report errors when performing operations.
        /// </summary>
        protected SqlCeReportError m_reportError = SqlCeReportError.Sync;

        /// <summary>
        /// (Protected) The incremental row load batch size (when a DataTable is read in batch mode, data is
        /// loaded from the CE database in batches of this size).
        /// </summary>
        protected int m_nBatchSize = 5000;

        /// <summary>
        /// (Protected) Whether to enable the row count. Count rows will incur a cost of one pass through the rowset
        /// to count the number of rows.
        /// </summary>
        protected bool m_bCountRows = true;

        /// <summary>
        /// (Protected) Row count, read from the rowset when row counting is enabled, otherwise -1.
        /// </summary>
        protected int m_nTotalRows = -1;

        /// <summary>
        /// (Protected) Whether to reject a row's changes when writing it to the database fails,
        /// instead of setting the row's error.
        /// </summary>
        protected bool m_bRejectChangesOnUpdate = true;

        /// <summary>
        /// The rowset is not opened here. The first Fill or Update opens it, and it then stays open
        /// until Dispose.
        /// </summary>
        public SqlCeTableAdapter(SqlCeDatabase db, string strTableName)
        {
            m_db = db;
            m_table = new SqlCeTable(db, strTableName);
        }

        public SqlCeTableAdapter(SqlCeConnection conn, string strTableName)
        {
            m_db = conn.SqlCeDatabase;
            m_table = new SqlCeTable(m_db, strTableName);
        }

        /// <summary>
        /// The database is taken from the table, so the adapter always works against the table's
        /// own database.
        /// </summary>
        public SqlCeTableAdapter(SqlCeTable table)
        {
            m_db = table.Database;
            m_table = table;
        }

        /// <summary>
        /// Releases the rowset when Dispose was never called.
        /// </summary>
        ~SqlCeTableAdapter()
        {
            Dispose(false);
        }

        public SqlCeReportError ReportError
        {
            get { return m_reportError; }
            set { m_reportError = value; }
        }

        public SqlCeTableAdapterUpdateMode UpdateMode
        {
            get { return m_nUpdateMode; }
            set { m_nUpdateMode = value; }
        }

        public bool RejectChangesOnUpdate
        {
            get { return m_bRejectChangesOnUpdate; }
            set { m_bRejectChangesOnUpdate = value; }
        }

        public MissingSchemaAction MissingSchemaAction
        {
            get { return m_missingAction; }
            set { m_missingAction = value; }
        }

        /// <summary>
        /// Checked on each Fill. When false, the bulk and batch loaders pass -1 as the total to
        /// RowLoaded, and MinimumCapacity is left alone.
        /// </summary>
        public bool EnableRowCount
        {
            get { return m_bCountRows; }
            set { m_bCountRows = value; }
        }

        /// <summary>
        /// (Private) Load rows in batches using GetRows.
        /// </summary>
        private int BatchRowLoader(DataTable dataTable)
        {
            // Reads in chunks of m_nBatchSize, raises RowLoaded once per chunk with the running
            // total, and stops after the first short chunk. With 12000 rows and a size of 5000,
            // the chunks are 5000, 5000 and 2000. With exactly 10000 rows, a third chunk returns 0
            // rows and ends the loop.
            int     iRow = 0;
            bool    bContinue = true;
            int     iRows;
            // One buffer is reused for every row, which works because LoadDataRow copies the
            // values into the table.
            object[] rowData = new object[m_rowset.Columns.Count];

            // Suspends notifications, index upkeep and constraint checks until EndLoadData, which
            // then checks the loaded rows all at once.
            dataTable.BeginLoadData();

            // An empty rowset loads nothing and raises no per-batch event.
            if (m_rowset.MoveFirst() == true)
            {
                while (bContinue == true)
                {
                    iRows = 0;
                    m_rowset.GetRows(m_nBatchSize);
                    while (m_rowset.GetNextRow() == true)
                    {
                        iRows++;
                        iRow++;
                        RowsetToDataRow(m_rowset, rowData);
                        // Passing true leaves loaded rows Unchanged, so a following
                        // Update(DataTable) does not write them back.
                        dataTable.LoadDataRow(rowData, true);
                    }

                    if (RowLoaded != null)
                    {
                        SqlCeRowLoadedEventArgs rowLoadEvents = new SqlCeRowLoadedEventArgs(iRow, m_nTotalRows);
                        RowLoaded(this, rowLoadEvents);
                        // Cancelling takes effect only after the whole current batch is loaded.
                        bContinue = rowLoadEvents.Cancel == false;
                    }
                    // A full batch may mean more rows remain. A short one means the rowset is
                    // exhausted.
                    bContinue = (bContinue && iRows == m_nBatchSize);
                }
            }
            dataTable.EndLoadData();
            return iRow;
        }

        /// <summary>
        /// (Private) Load rows in a single pass. This uses the GetAllRows method on the
        /// rowset and is the fastest method of reading data from a rowset into memory.
        /// </summary>
        private int BulkRowLoader(DataTable dataTable)
        {
            // RowLoaded is raised for every row, and Cancel is ignored in this mode.
            int         iRow = 0;

            dataTable.BeginLoadData();
            m_rowset.GetAllRows();

            object[]    rowData = new object[m_rowset.Columns.Count];

            while (m_rowset.GetNextRow() == true)
            {
                iRow++;
                RowsetToDataRow(m_rowset, rowData);
                dataTable.LoadDataRow(rowData, true);

                if (RowLoaded != null)
                {
                    RowLoaded(this, new SqlCeRowLoadedEventArgs(iRow, m_nTotalRows));
                }
            }
            dataTable.EndLoadData();
            return iRow;
        }

        /// <summary>
        /// (Private) Load rows in row by row mode.
        /// </summary>
        private int SingleRowLoader(DataTable dataTable)
        {
            // The total passed to RowLoaded always comes from RowCount here, even when
            // EnableRowCount is false.
            int     iRow = 0;
            int     iMaxRows = m_rowset.RowCount;
            bool    bNext = true;
            object[] rowData = new object[m_rowset.Columns.Count];

            dataTable.BeginLoadData();

            bNext = m_rowset.MoveFirst();
            while (bNext == true)
            {
                iRow++;
                RowsetToDataRow(m_rowset, rowData);
                dataTable.LoadDataRow(rowData, true);

                if (RowLoaded != null)
                {
                    SqlCeRowLoadedEventArgs rowLoaded = new SqlCeRowLoadedEventArgs(iRow, iMaxRows);
                    RowLoaded(this, rowLoaded);
                    // The row that was current when cancelling is already in the table and is
                    // included in the returned count.
                    if (rowLoaded.Cancel == true)
                        break;
                }
                bNext = m_rowset.MoveNext();
            }
            dataTable.EndLoadData();
            return iRow;
        }

        /// <summary>
        /// Fill a DataTable with data from the CE table (using the BULK fill method).
        /// </summary>
        /// <param name="dataTable">DataTable to fill</param>
        /// <returns>total rows loaded</returns>
        public int Fill(DataTable dataTable)
        {
            // An empty index name and bulk mode.
            return Fill(dataTable, "", SqlCeTableAdapterFillMode.Bulk);
        }
        /// <summary>
        /// Fill a data table with data from the CE table, with filling mode.
        /// </summary>
        /// <param name="dataTable">DataTable to fill</param>
        /// <param name="strIndex">Index to open the rowset with</param>
        /// <param name="fillMode">Fill mode SqlCeTableAdapterFillMode.[Line, Batch BULK]</param>
        /// <returns>total rows loaded</returns>
        public int Fill(DataTable dataTable, string strIndex, SqlCeTableAdapterFillMode fillMode)
        {
            // Values are loaded by ordinal. DataTable columns that already exist must therefore be
            // in rowset order, with the bookmark column "*" first, even though they are matched by
            // name.
            int             iCol;
            int             iColumns;
            int             iRet = 0;

            // If a rowset does not already exist, open it. It will remain open until we're disposed.
            if(m_rowset == null)
            {
                // strIndex only matters on the first call. Later Fills reuse the open rowset and
                // ignore it.
                m_rowset = m_table.Open(strIndex);
                iColumns = m_rowset.Columns.Count;
            }
            else
            {
                iColumns = m_rowset.Columns.Count;
            }

            // Load schema if we need to
            if (m_table.Columns.Count == 0)
                m_table.LoadSchema();

            // Read in total rows if we're to.
            if (m_bCountRows == true)
                m_nTotalRows = m_rowset.RowCount;
            else
                m_nTotalRows = -1;

            // Ensure we empty the table we're about to load.
            dataTable.Rows.Clear();

            // Only set when counting, because otherwise m_nTotalRows is -1.
            if (m_bCountRows == true)
                dataTable.MinimumCapacity = m_nTotalRows;

            // Map columns, ADO.NET can have missing scheme.
            for (iCol = 0; iCol < iColumns; iCol++)
            {
                // Rowset column i corresponds to table column i - 1, because rowset column 0 is
                // the bookmark.
                SqlCeColumn sqlCeColumn = m_rowset.Columns[iCol];
                OleDbType oleDbType = sqlCeColumn.Type.OleDbType;

                // The very first column is always a bookmark column that cannot be matched
                // to a table column.
                if (iCol == 0)
                    sqlCeColumn.Name = "*";

                string strName = sqlCeColumn.Name;

                // If we are missing the column, add it.
                if (dataTable.Columns.Contains(strName) == false)
                {
                    SqlCeColumn tableColumn;
                    if (iCol > 0)
                        tableColumn = m_table.Columns[iCol - 1];
                    else
                        tableColumn = sqlCeColumn;

                    // Ignore adds nothing. Error throws before any row has been loaded.
                    switch (m_missingAction)
                    {
                        case MissingSchemaAction.Add:
                        case MissingSchemaAction.AddWithKey:
                            // Added columns take their type and nullability from the table schema,
                            // not from the rowset column, except for the bookmark.
                            dataTable.Columns.Add(NewColumn(tableColumn));
                            break;
                        case MissingSchemaAction.Error:
                            throw new InvalidOperationException("Missing column: " + strName);
                    }
                }
            }

            // Any other fill mode loads no rows and returns 0.
            switch (fillMode)
            {
                case SqlCeTableAdapterFillMode.Bulk:
                    iRet = BulkRowLoader(dataTable);
                    break;
                case SqlCeTableAdapterFillMode.Batch:
                    iRet = BatchRowLoader(dataTable);
                    break;
                case SqlCeTableAdapterFillMode.Line:
                    iRet = SingleRowLoader(dataTable);
                    break;
            }


            // Apply any primary keys.
            if (m_missingAction == MissingSchemaAction.AddWithKey)
            {
                // Keys are set after loading. Assigning PrimaryKey then throws if the loaded rows
                // hold duplicate key values.
                ArrayList primaryKeyColumns = new ArrayList();
                foreach (DataColumn dataCol in dataTable.Columns)
                {
                    if (dataCol.ColumnName != "*")
                    {
                        // Every column except "*" must exist under the same name in the table
                        // schema.
                        SqlCeColumn col = m_table.Columns[dataCol.ColumnName];
                        if (col.PrimaryKey == true)
                        {
                            primaryKeyColumns.Add(dataCol);
                        }
                        if (col.Identity == true)
                        {
                            dataCol.AutoIncrement = true;
                            dataCol.AutoIncrementSeed = col.Seed;
                            dataCol.AutoIncrementStep = col.Increment;
                        }
                    }
                }
                if (primaryKeyColumns.Count > 0)
                {
                    DataColumn[] primaryColumns = new DataColumn[primaryKeyColumns.Count];
                    primaryKeyColumns.CopyTo(primaryColumns);
                    dataTable.PrimaryKey = primaryColumns;
                }
            }
                
            // A closing event with 0 and 0 marks the end of the load. It is raised even after a
            // cancel.
            if(RowLoaded != null)
            {
                RowLoaded(this, new SqlCeRowLoadedEventArgs(0, 0));
            }
            return iRet;
        }

        /// <summary>
        /// Fill a DataTable in the specified DataSet.
        /// </summary>
        /// <param name="dataSet">DataSet to load with data</param>
        /// <returns>Rows loaded</returns>
        public int Fill(DataSet dataSet)
        {
            DataTable   dataTable;

            // The DataSet table is found or created under the CE table's name, and is always
            // filled in bulk mode.
            string  strTableName = m_table.Name;
            if (dataSet.Tables.Contains(strTableName) == true)
            {
                dataTable = dataSet.Tables[strTableName];
            }
            else
            {
                dataTable = new DataTable(strTableName);
                dataSet.Tables.Add(dataTable);
            }
            return Fill(dataTable);
        }
        
        /// <summary>
        /// Update the database with appropriate data from the DataRow inside the DataSet.
        /// </summary>
        /// <param name="row">DataRow containing changes</param>
        /// <param name="action">Action that identifies how to proceed with updating the underlying table</param>
        /// <returns>Always 0</returns>
        public int Update(DataRow row, DataRowAction action)
        {
            // If a rowset does not already exist, open it. It will remain open until we're closed.
            if (m_rowset == null)
            {
                // The update path opens the rowset without an index. ReportError is applied only
                // when the rowset is opened here, not when Fill opened it.
                m_rowset = m_table.Open();
                m_rowset.ReportError = m_reportError;
            }

            switch (action)
            {
                case DataRowAction.Add:
                    {
                        // PrepareRow must come before values are set for the insert.
                        m_rowset.PrepareRow();
                        DataRowToRowset(row, action, m_rowset);
                        if (m_rowset.Insert() == true)
                        {
                            if (m_nUpdateMode == SqlCeTableAdapterUpdateMode.WriteThrough)
                            {
                                // Re-reads the stored row, including column 0. That is how an
                                // added row gets the bookmark that a later Change or Delete looks
                                // up.
                                m_rowset.GetRowData();
                                RowsetToDataRow(m_rowset, row);
                            }
                            // Marks the row Unchanged so it is not written again.
                            row.AcceptChanges();
                        }
                        else
                        {
                            // On failure, the error is read from the device pipe and always thrown
                            // after the row is handled. RejectChanges on an Added row removes it
                            // from its table.
                            SqlCeException ex = SqlCeException.FromDevice(m_db.GetPipe());
                            if (m_bRejectChangesOnUpdate == true)
                            {
                                row.RejectChanges();
                            }
                            else
                            {
                                row.RowError = ex.Message;
                            }
                            throw ex;
                        }
                    }
                    break;

                case DataRowAction.Change:
                    {
                        // row[0] must hold a bookmark from Fill or from a write-through insert.
                        // Convert.ToUInt32 throws on DBNull.
                        m_rowset.MoveToBookmark(Convert.ToUInt32(row[0]));
                        m_rowset.PrepareRow();
                        // Primary key columns are not written on Change, so edits to key values
                        // never reach the device.
                        DataRowToRowset(row, action, m_rowset);
                        if (m_rowset.Update() == true)
                        {
                            if (m_nUpdateMode == SqlCeTableAdapterUpdateMode.WriteThrough)
                            {
                                m_rowset.GetRowData();
                                RowsetToDataRow(m_rowset, row);
                            }
                            row.AcceptChanges();
                        }
                        else
                        {
                            SqlCeException ex = SqlCeException.FromDevice(m_db.GetPipe());
                            if (m_bRejectChangesOnUpdate == true)
                            {
                                row.RejectChanges();
                            }
                            else
                            {
                                row.RowError = ex.Message;
                            }
                            throw ex;
                        }
                    }
                    break;

                case DataRowAction.Delete:
                    {
                        // A deleted row's fields can only be read through the Original version, so
                        // the bookmark is taken from there.
                        m_rowset.MoveToBookmark(Convert.ToUInt32(row[0, DataRowVersion.Original]));
                        if (m_rowset.Delete() == true)
                        {
                            // Accepting a deletion removes the row from its table.
                            row.AcceptChanges();
                        }
                        else
                        {
                            SqlCeException ex = SqlCeException.FromDevice(m_db.GetPipe());
                            if (m_bRejectChangesOnUpdate == true)
                            {
                                row.RejectChanges();
                            }
                            else
                            {
                                row.RowError = ex.Message;
                            }
                            throw ex;
                        }
                    }
                    break;

            }
            return 0;
        }

        /// <summary>
        /// Update the database with appropriate data from the DataTable
        /// </summary>
        /// <param name="dataTable">DataTable containing changes</param>
        /// <returns>Number of rows written</returns>
        public int Update(DataTable dataTable)
        {
            // The copy is used only to detect that there are no changes and to get the total for
            // events. Writes and AcceptChanges act on the rows of dataTable itself.
            DataTable changesTable = dataTable.GetChanges();
            int nUpdated = 0;

            if (changesTable == null)
                return 0;

            // Rows.Count is read again on every pass because accepted deletions shrink the table.
            for (int i = 0; i < dataTable.Rows.Count; i++)
            {
                DataRow row = dataTable.Rows[i];
                if (row.RowState != DataRowState.Unchanged)
                {
                    if (RowUpdating != null)
                    {
                        // Cancelling here stops before this row is written. It and all later rows
                        // stay pending.
                        SqlCeRowTransferEventArgs rowTransferEvent = new SqlCeRowTransferEventArgs(row,  nUpdated + 1, changesTable.Rows.Count, TransferState.Updating);
                        RowUpdating(this, rowTransferEvent);
                        if (rowTransferEvent.Cancel == true)
                            break;
                    }

                    DataRowAction dataRowAction;
                    if (row.RowState == DataRowState.Added)
                        dataRowAction = DataRowAction.Add;
                    else
                        if (row.RowState == DataRowState.Deleted)
                        dataRowAction = DataRowAction.Delete;
                    else
                        if (row.RowState == DataRowState.Modified)
                        dataRowAction = DataRowAction.Change;
                    else
                        continue;

                    // Throws on a failed write and ends the loop. Rows written before it stay
                    // accepted.
                    this.Update(row, dataRowAction);

                    // An accepted deletion removes the row from the table.
                    if (dataRowAction == DataRowAction.Delete)
                        i--;

                    // Counts rows actually written. This is the return value.
                    nUpdated++;

                    if (RowUpdated != null)
                    {
                        // For a deletion, the row passed here has already been removed from the
                        // table.
                        SqlCeRowTransferEventArgs rowUpdate = new SqlCeRowTransferEventArgs(row, nUpdated, changesTable.Rows.Count, TransferState.Updated);
                        RowUpdated(this, rowUpdate);
                        if (rowUpdate.Cancel == true)
                            break;
                    }
                }
            }
            return nUpdated;
        }

        /// <summary>
        /// Fill the schema in for a DataTable.
        /// 
        /// The schema matches closely the CE table, data types can be looked up more accurately
        /// than by using the ADO .NET mechanism of resolving via a CLR type. Types such as numeric and char data
        /// types can be resolved by size and/or precision and scale.
        /// </summary>
        /// <param name="dataTable">DataTable to fill the schema in for</param>
        /// <returns>DataTable</returns>
        public DataTable FillSchema(DataTable dataTable)
        {
            // Replaces every existing column. Column "*" comes first so that the ordinals line up
            // with the rowset, as Fill expects.
            dataTable.Columns.Clear();
            if (m_table.Columns.Count == 0)
                m_table.LoadSchema();

            dataTable.TableName = m_table.Name;

            dataTable.Columns.Add("*", typeof(int));

            foreach (SqlCeColumn column in m_table.Columns)
            {
                DataColumn dataColumn = NewColumn(column);
                if (column.IsNullable == true)
                {
                    dataColumn.AllowDBNull = true;
                }
                if (column.Identity == true)
                {
                    dataColumn.AutoIncrement = true;
                    dataColumn.AutoIncrementSeed = column.Seed;
                    dataColumn.AutoIncrementStep = column.Increment;
                    // Identity columns are read-only only in this schema. Fill with AddWithKey
                    // does not set ReadOnly.
                    dataColumn.ReadOnly = true;
                }
                dataTable.Columns.Add(dataColumn);
            }
            return dataTable;
        }

        /// <summary>
        /// (Private) Copy DataRow fields to the given current rowset.
        /// </summary>
        private void DataRowToRowset(DataRow row, DataRowAction action, SqlCeRowset rowset)
        {

            // Starts at 1 to skip the bookmark. Every rowset column name must exist in the row's
            // table, or IsNull throws.
            int iCount = rowset.Columns.Count;
            for (int iColumn = 1; iColumn < iCount; iColumn++)
            {
                string strColumn = rowset.Columns[iColumn].Name;
                SqlCeColumn col = m_table.Columns[strColumn];
                // Null fields are not set at all, so the rowset keeps whatever PrepareRow left for
                // that column.
                if (row.IsNull(strColumn) == false)
                {
                    if (action != DataRowAction.Change || col.PrimaryKey == false)
                    {
                        rowset.SetValue(strColumn, row[strColumn]);
                    }
                }
            }
        }

        /// <summary>
        /// (Private) Copy the current rowset row into the given DataRow.
        /// </summary>
        private void RowsetToDataRow(SqlCeRowset rowset, DataRow row)
        {
            // Copies by ordinal. Null source values leave the DataRow field unchanged, and types
            // outside this switch are not copied.
            int iCount = rowset.Columns.Count;

            for (int iColumn = 0; iColumn < iCount; iColumn++)
            {
                OleDbType oleDbType = rowset.Columns[iColumn].Type.OleDbType;

                if (rowset.IsNull(iColumn) == false)
                {
                    // A read-only column (an identity from FillSchema) takes the device's value
                    // too: it is made writable for this copy only.
                    bool bReadOnly = row.Table.Columns[iColumn].ReadOnly;
                    row.Table.Columns[iColumn].ReadOnly = false;
                    switch (oleDbType)
                    {
                        case OleDbType.WSTR:
                            row[iColumn] = rowset.GetString(iColumn);
                            break;

                        case OleDbType.UI1:
                            row[iColumn] = rowset.GetByte(iColumn);
                            break;

                        case OleDbType.I2:
                            row[iColumn] = rowset.GetInt16(iColumn);
                            break;

                        case OleDbType.I4:
                            row[iColumn] = rowset.GetInt32(iColumn);
                            break;

                        case OleDbType.UI4:
                            row[iColumn] = rowset.GetUInt32(iColumn);
                            break;

                        case OleDbType.I8:
                            row[iColumn] = rowset.GetInt64(iColumn);
                            break;

                        case OleDbType.BOOL:
                            row[iColumn] = rowset.GetBoolean(iColumn);
                            break;

                        case OleDbType.DATE:
                            // An OLE DB DATE is an OLE Automation date, a double.
                            row[iColumn] = DateTime.FromOADate(BitConverter.ToDouble(rowset.GetBytes(iColumn), 0));
                            break;

                        case OleDbType.DBTIME:
                        case OleDbType.DBTIMESTAMP:
                            row[iColumn] = rowset.GetDateTime(iColumn);
                            break;

                        case OleDbType.CY:
                            // CY is read as a double, which matches the double column created by
                            // NewColumn.
                            row[iColumn] = rowset.GetDouble(iColumn);
                            break;

                        case OleDbType.R4:
                            row[iColumn] = rowset.GetSingle(iColumn);
                            break;

                        case OleDbType.R8:
                            row[iColumn] = rowset.GetDouble(iColumn);
                            break;

                        case OleDbType.BYTES:
                            row[iColumn] = rowset.GetBytes(iColumn);
                            break;

                        case OleDbType.GUID:
                            row[iColumn] = rowset.GetGuid(iColumn);
                            break;

                        case OleDbType.NUMERIC:
                            row[iColumn] = rowset.GetDecimal(iColumn);
                            break;
                    }
                    row.Table.Columns[iColumn].ReadOnly = bReadOnly;
                }

            }
        }
        /// <summary>
        /// Unlike the DataRow overload, nulls are written as DBNull, so a null column never carries
        /// over a value from the previous row in the reused buffer.
        /// </summary>
        private void RowsetToDataRow(SqlCeRowset rowset, object[] row)
        {
            int iCount = rowset.Columns.Count;

            for (int iColumn = 0; iColumn < iCount; iColumn++)
            {
                OleDbType oleDbType = rowset.Columns[iColumn].Type.OleDbType;
                if (rowset.IsNull(iColumn) == true)
                {
                    row[iColumn] = DBNull.Value;
                }
                else
                {
                    switch (oleDbType)
                    {
                        case OleDbType.WSTR:
                            row[iColumn] = rowset.GetString(iColumn);
                            break;

                        case OleDbType.UI1:
                            row[iColumn] = rowset.GetByte(iColumn);
                            break;

                        case OleDbType.I2:
                            row[iColumn] = rowset.GetInt16(iColumn);
                            break;

                        case OleDbType.I4:
                            row[iColumn] = rowset.GetInt32(iColumn);
                            break;

                        case OleDbType.UI4:
                            row[iColumn] = rowset.GetUInt32(iColumn);
                            break;

                        case OleDbType.I8:
                            row[iColumn] = rowset.GetInt64(iColumn);
                            break;

                        case OleDbType.BOOL:
                            row[iColumn] = rowset.GetBoolean(iColumn);
                            break;

                        case OleDbType.DATE:
                            // An OLE DB DATE is an OLE Automation date, a double.
                            row[iColumn] = DateTime.FromOADate(BitConverter.ToDouble(rowset.GetBytes(iColumn), 0));
                            break;

                        case OleDbType.DBTIME:
                        case OleDbType.DBTIMESTAMP:
                            row[iColumn] = rowset.GetDateTime(iColumn);
                            break;

                        case OleDbType.CY:
                            row[iColumn] = rowset.GetDouble(iColumn);
                            break;

                        case OleDbType.R4:
                            row[iColumn] = rowset.GetSingle(iColumn);
                            break;

                        case OleDbType.R8:
                            row[iColumn] = rowset.GetDouble(iColumn);
                            break;

                        case OleDbType.BYTES:
                            row[iColumn] = rowset.GetBytes(iColumn);
                            break;

                        case OleDbType.GUID:
                            row[iColumn] = rowset.GetGuid(iColumn);
                            break;

                        case OleDbType.NUMERIC:
                            row[iColumn] = rowset.GetDecimal(iColumn);
                            break;
                    }
                }

            }
        }

        /// <summary>
        /// (Private) Map the SqlCeColumn object to a relevant DataColumn object.
        /// </summary>
        private DataColumn NewColumn(SqlCeColumn column)
        {
            // Types without a mapping throw, which aborts Fill or FillSchema before any rows are
            // loaded.
            DataColumn      dataColumn;
            string          strColName = column.Name;
            OleDbType       oleDbType = column.Type.OleDbType;

            switch (oleDbType)
            {
                case OleDbType.WSTR:
                    dataColumn = new DataColumn(strColName, typeof(string));
                    break;
                case OleDbType.UI1:
                    dataColumn = new DataColumn(strColName, typeof(byte));
                    break;
                case OleDbType.I2:
                    dataColumn = new DataColumn(strColName, typeof(short));
                    break;
                case OleDbType.I4:
                    dataColumn = new DataColumn(strColName, typeof(int));
                    break;
                case OleDbType.UI4:
                    dataColumn = new DataColumn(strColName, typeof(uint));
                    break;
                case OleDbType.I8:
                    dataColumn = new DataColumn(strColName, typeof(long));
                    break;
                case OleDbType.BOOL:
                    dataColumn = new DataColumn(strColName, typeof(bool));
                    break;
                case OleDbType.DATE:
                    dataColumn = new DataColumn(strColName, typeof(DateTime));
                    break;
                case OleDbType.DBTIME:
                    dataColumn = new DataColumn(strColName, typeof(DateTime));
                    break;
                case OleDbType.DBTIMESTAMP:
                    dataColumn = new DataColumn(strColName, typeof(DateTime));
                    break;
                case OleDbType.CY:
                    dataColumn = new DataColumn(strColName, typeof(double));
                    break;
                case OleDbType.R4:
                    dataColumn = new DataColumn(strColName, typeof(float));
                    break;
                case OleDbType.R8:
                    dataColumn = new DataColumn(strColName, typeof(double));
                    break;
                case OleDbType.BYTES:
                    dataColumn = new DataColumn(strColName, typeof(byte[]));
                    break;
                case OleDbType.GUID:
                    dataColumn = new DataColumn(strColName, typeof(Guid));
                    break;
                case OleDbType.NUMERIC:
                    dataColumn = new DataColumn(strColName, typeof(decimal));
                    break;
                default:
                    throw new ArgumentOutOfRangeException("type", oleDbType, "Cannot create a DataColumn of this type");
            }

            // A column with a default or a row GUID may be left null so that the device can supply
            // the value. Default must not be null.
            dataColumn.AllowDBNull = (column.IsNullable == true) || column.Default.Length > 0 || column.RowGuid == true;

            return dataColumn;
        }

        /// <summary>
        /// Raised as rows are loaded from the database.
        /// </summary>
        public event SqlCeRowLoadedEventHandler RowLoaded;

        /// <summary>
        /// Raised before a changed row is written to the database.
        /// </summary>
        public event SqlCeRowTransferEventHandler RowUpdating;

        /// <summary>
        /// Raised after a changed row has been written to the database.
        /// </summary>
        public event SqlCeRowTransferEventHandler RowUpdated;

        // IDisposable implementation
        protected bool m_bIsDisposed;

        public void Dispose()
        {
            Dispose(true);

            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Only the rowset is released. After the first call, later calls do nothing.
        /// </summary>
        protected void Dispose(bool bDisposing)
        {
            if (m_bIsDisposed == false)
            {
                if (m_rowset != null)
                {
                    m_rowset.Dispose();
                }
            }
            m_bIsDisposed = true;
        }
    }
}
