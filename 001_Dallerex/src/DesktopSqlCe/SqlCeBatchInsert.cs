using System;
using System.Data.Common;
using Dallerex.Data;

namespace Dallerex.DesktopSqlCe
{
    /// <summary>
    /// SqlCeBatchInsert provide a device resident method of inserting a batch of rows at a time, reducing the number
    /// roundtrip communications events.
    /// </summary>
    public class SqlCeBatchInsert : IDisposable
    {
        /// <summary>
        /// (Private) Our CE database instance.
        /// </summary>
        private SqlCeDatabase       m_dbSqlCe;

        /// <summary>
        /// (Private) Our CE rowset instance.
        /// </summary>
        private SqlCeRowset         m_rowset;

        /// <summary>
        /// (Private) Map target rowset ordinals to source rowset ordinals.
        /// </summary>
        private int[]               m_mapCol;

        /// <summary>
        /// (Private) Current columns in target rowset.
        /// </summary>
        private int                 m_nColumns;


        public event RowInsertedEventHandler RowInserted;

        /// <summary>
        /// (Private) Report errors or report deferred as per this enum.
        /// </summary>
        private SqlCeReportError    m_errorReport = SqlCeReportError.Sync;

        /// <summary>
        /// Create a BulkInsert class based on the specified CE database instance.
        /// </summary>
        public SqlCeBatchInsert(SqlCeDatabase dbSqlCe)
        {
            m_dbSqlCe = dbSqlCe;
        }

        /// <summary>
        /// Create a BulkInsert class based on the given connection object.
        /// </summary>
        public SqlCeBatchInsert(SqlCeConnection connection)
        {
            m_dbSqlCe = connection.SqlCeDatabase;
        }

        ~SqlCeBatchInsert()
        {
            Dispose(false);
        }

        /// <summary>
        /// Report errors immediately or defer bacthwise.
        /// </summary>
        public SqlCeReportError ReportError
        {
            // While a rowset is open, its own setting is authoritative and is copied back here.
            get 
            { 
                if(m_rowset != null)
                {
                    m_errorReport = m_rowset.ReportError;
                }
                return m_errorReport; 
            }
            set 
            { 
                // Applied to the open rowset now, and kept for the next Open.
                if (m_rowset != null)
                {
                    m_rowset.ReportError = value;
                }
                m_errorReport = value;
            }
        }

        /// <summary>
        /// Open the rowset on CE for the given table name.
        /// </summary>
        /// <param name="strTable">CE table name to open.</param>
        public void Open(string strTable)
        {
            int         iCol;
            SqlCeTable  table = new SqlCeTable(m_dbSqlCe, strTable);

            // Any earlier rowset is released first, and the column map is rebuilt, so custom
            // mappings do not survive Open.
            Close();

            m_rowset = table.Open();
            m_nColumns = m_rowset.Columns.Count;
            m_mapCol = new int[m_nColumns];
            m_rowset.ReportError = m_errorReport;

            // The default map sends target ordinal i to source field i - 1 because target 0 is the
            // bookmark. With three table columns, the map is [0, 0, 1, 2]. Entry 0 is never used.
            for(iCol = 1; iCol < m_nColumns; iCol++)
            {
                m_mapCol[iCol] = iCol - 1;
            }
        }

        /// <summary>
        /// Close the rowset associated with this object
        /// </summary>
        public void Close()
        {
            if(m_rowset != null)
            {
                m_rowset.Dispose();
                m_rowset = null;
            }
        }

        /// <summary>
        /// Map a target column to a given source column.
        /// </summary>
        /// <param name="iTgtColumn">Target rowset ordinal</param>
        /// <param name="iSrcColumn">Source column ordinal, or -1 to skip the column</param>
        public void MapColumn(int iTgtColumn, int iSrcColumn)
        {
            // Open must have been called first. A source ordinal must be below the source's field
            // count. With -1, the column keeps what PrepareRow set.
            m_mapCol[iTgtColumn] = iSrcColumn;
        }

        /// <summary>
        /// (Private) Deal with deferred error reporting.
        /// </summary>
        private void ReportDeferred(int nRows)
        {
            // Reads exactly one pipe reply per inserted row, in insert order. All nRows replies
            // are consumed even after a cancel, so none of this batch are left on the pipe.
            Pipe    pipe = m_dbSqlCe.GetPipe();
            int     iRow;
            bool    bContinue = true;
            SqlCeException exception = null;


            for(iRow = 0; iRow < nRows; iRow++)
            {
                PipeMessage pm = pipe.GetMessage();
                switch(pm.CommandCode)
                {
                    // An error occurred for this row.
                    case CommandCode.OleDbError:
                        // With no handler, error replies are read and discarded.
                        if(RowInserted != null)
                        {
                            if(bContinue == true)
                            {
                                exception = new SqlCeException(pm);
                                RowInsertedCancelEventArgs e = new RowInsertedCancelEventArgs(iRow + 1, nRows, exception);
                                RowInserted(this, e);
                                bContinue = e.Cancel == false;
                            }
                        }
                        break;

                    case CommandCode.Ok:
                        if(RowInserted != null && bContinue == true)
                        {
                            RowInsertedCancelEventArgs e = new RowInsertedCancelEventArgs(iRow + 1, nRows, null);
                            RowInserted(this, e);
                            bContinue = e.Cancel == false;
                        }
                        break;

                    // Any other reply is consumed without raising an event.
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// Execute a bulk insert based on the source data reader.
        /// </summary>
        /// <param name="dataReader">Source of the rows to insert</param>
        public void Execute(DbDataReader dataReader)
        {
            int     nCols = dataReader.FieldCount;
            int     iRows = 0;
            object[] rowData = new object[nCols];

            bool        bContinue = true;
            SqlCeException   exception = null;

            // Open must be called first.
            if(m_rowset == null)
                throw new InvalidOperationException("SqlCeBulkInsert not open when executing.");

            // Read runs before bContinue is checked, so a cancel still consumes one more source
            // row without inserting it.
            while(dataReader.Read() && bContinue == true)
            {
                exception = null;

                // Grab row data.
                dataReader.GetValues(rowData);

                m_rowset.PrepareRow(); // Select INSERT
                for(int iCol = 1; iCol < m_nColumns; iCol++)
                {
                    int mapCol = m_mapCol[iCol];
                    if(mapCol != -1)
                    {
                        // THis can be expensive as we have to reconstruct the values to set, maybe
                        // we should do this in reverse where we set in the native CE format.
                        m_rowset.SetValue(iCol, rowData[mapCol]);
                    }
                }
                // In Sync mode a failure is not thrown. It reaches callers only through
                // RowInserted, with a total of -1 because the source's size is unknown.
                if(m_rowset.Insert() == false)
                {
                    if(m_errorReport == SqlCeReportError.Sync)
                        exception = SqlCeException.FromDevice(m_dbSqlCe.GetPipe());
                }

                iRows++;
                if(RowInserted != null && m_errorReport == SqlCeReportError.Sync)
                {
                    RowInsertedCancelEventArgs e = new RowInsertedCancelEventArgs(iRows, -1, exception);
                    RowInserted(this, e);
                    bContinue = e.Cancel == false;
                }
            }
            // In Defer mode no events are raised while inserting, so rows cannot be cancelled. All
            // replies are handled afterwards.
            if(m_errorReport == SqlCeReportError.Defer)
            {
               ReportDeferred(iRows);
            }

        }

        /// <summary>
        /// Execute a bulk insert based on the source rowset.
        /// </summary>
        /// <param name="rowsetSrc">Source of the rows to insert</param>
        public void Execute(IRowset rowsetSrc)
        {
            int     iRows = 0;
            bool    bMove;

            bool        bContinue = true;
            SqlCeException   exception = null;

            if(m_rowset == null)
                throw new InvalidOperationException("SqlCeBulkInsert not open when executing.");

            // MoveNext runs before bContinue is checked, so a cancel still advances the source by
            // one row.
            for(bMove = rowsetSrc.MoveFirst(); bMove == true && bContinue != false; bMove = rowsetSrc.MoveNext())
            {
                exception = null;

                m_rowset.PrepareRow(); // Select INSERT
                for(int iCol = 1; iCol < m_nColumns; iCol++)
                {
                    int mapCol = m_mapCol[iCol];
                    if(mapCol != -1)
                    {
                        // This can be expensive as we have to reconstruct the values to set, maybe
                        // we should do this in reverse where we set in the native CE format.
                        // Source field mapCol is ordinal mapCol + 1: ordinals count from 1, 0 being the bookmark.
                        m_rowset.SetValue(iCol, rowsetSrc.GetValue(mapCol + 1));
                    }
                }
                if(m_rowset.Insert() == false)
                {
                    if(m_errorReport == SqlCeReportError.Sync)
                        exception = SqlCeException.FromDevice(m_dbSqlCe.GetPipe());
                }

                iRows++;
                if(RowInserted != null && m_errorReport == SqlCeReportError.Sync)
                {
                    RowInsertedCancelEventArgs e = new RowInsertedCancelEventArgs(iRows, -1, exception);
                    RowInserted(this, e);
                    bContinue = e.Cancel == false;
                }
            }
            if(m_errorReport == SqlCeReportError.Defer)
            {
                ReportDeferred(iRows);
            }
        }

        /// <summary>
        /// Closing nulls the rowset, so repeated calls are harmless.
        /// </summary>
        protected void Dispose(bool bDisposing)
        {
            Close();
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
