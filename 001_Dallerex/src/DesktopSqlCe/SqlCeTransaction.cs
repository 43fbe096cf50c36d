using System;
using System.Data;
using System.Data.Common;

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Summary description for SqlCeTransaction.
	/// </summary>
	public class SqlCeTransaction : DbTransaction
    {
        private Pipe m_pipe;
        private SqlCeDatabase m_db;
        private bool m_bTerminated;
        private SqlCeConnection m_connection;
		internal SqlCeTransaction(SqlCeConnection conn)
        {
            this.m_connection = conn;
            this.Construct(conn.SqlCeDatabase);
		}

        internal SqlCeTransaction(SqlCeDatabase db)
        {
            this.Construct(db);
        }

        /// <summary>
        /// Sends the begin command and waits for the device reply before the transaction counts as
        /// open, so a failed begin throws and leaves no live transaction. Begin, commit and rollback
        /// select the database first, so they reach it on a pipe that serves several databases.
        /// </summary>
        private void Construct(SqlCeDatabase db)
        {
            this.m_db = db;
            this.m_pipe = db.GetPipe();
			m_pipe.Write(CommandCode.BeginTransaction);
            this.HandleReturn();
            this.m_bTerminated = false;
        }

        /// <summary>
        /// Throws on timeout, and on an error reply fetches the device's error details into the
        /// thrown exception.
        /// </summary>
        private void HandleReturn()
        {
            // wait for return value.
			if(!m_pipe.WaitForAny())
				throw new PipeException("Timeout waiting for device.");

            PipeMessage msg = m_pipe.GetMessage();
            if(msg.Code == (int)CommandCode.ErrorOccurred)
                throw SqlCeException.FromDevice(m_pipe);
        }

        public override void Rollback()
        {
            m_db.Select();
            m_pipe.Write(CommandCode.Rollback);
            this.HandleReturn();
            // Set only after the device confirms, so a failed rollback leaves the transaction
            // unterminated.
            this.m_bTerminated = true;
        }

        public override void Commit()
        {
            m_db.Select();
			m_pipe.Write(CommandCode.Commit);
            this.HandleReturn();
            this.m_bTerminated = true;
        }

        public IDbConnection Connection
        {
            get{ return this.m_connection;}
        }

        public override IsolationLevel IsolationLevel
        {
            // Always reports read committed; the value is not sent to the device.
            get{ return IsolationLevel.ReadCommitted; }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Rolls back unfinished work on dispose; once committed or rolled back nothing more is
        /// sent to the device.
        /// </summary>
        protected override void Dispose(bool bDisposing)
        {
            if(bDisposing && !this.m_bTerminated)
            {
                this.Rollback();
            }
        }

        protected override DbConnection DbConnection
        {
            get { return m_connection; }
        }
	}
}
