/*
 * Runs one SQL command against a device database over the database's pipe. Each Execute or
 * ExecuteQuery first checks that the pipe and the database are open. It then builds a native
 * command from the text and parameters, executes it, turns failures into exceptions and frees the
 * local native command again. The device keeps its own copy of the command, whose index is stored
 * in m_iIndex, so later runs reuse that copy instead of resending unchanged text. Dispose destroys
 * the device copy through the pipe.
 */
using System;
using System.Text;
using Dallerex.Data;
using System.Runtime.InteropServices;


namespace Dallerex.DesktopSqlCe
{
	public class SqlCeCmd : IDisposable
	{
		public enum PersistCommand
		{
			No,
			Yes,
		}

		public enum ReturnRowset
		{
			No,
			Yes,
		}

		private SqlCeDatabase m_db;
		/// <summary>
		/// Set whenever text is assigned and cleared after a successful execute. It decides whether
		/// BuildCommand sends the text again to an existing device command.
		/// </summary>
		private bool m_bNewCommand;
		private bool m_bPrepare;
		private int m_nRows;
		private IntPtr m_pSqlCmd = IntPtr.Zero;
		private string m_strCommand = "";
		/// <summary>
		/// -1 means the device holds no command for this object yet. Otherwise it is the
		/// device-side index taken from the last execute's rowset.
		/// </summary>
		private int m_iIndex = -1;
		private SqlCeParameterCollection m_params = new SqlCeParameterCollection();

		public SqlCeCmd()
		{
		}

		public SqlCeCmd(SqlCeDatabase db)
		{
			m_db = db;
		}

		public SqlCeCmd(SqlCeDatabase db, string strCommand)
		{
			m_db = db;
			m_strCommand = strCommand;
			m_bNewCommand = true;
		}

		~SqlCeCmd()
		{
			Dispose(false);
		}


		public SqlCeParameterCollection Parameters
		{
			get { return m_params; }
		}

		public void Prepare()
		{
			m_bPrepare = true;
		}

		public string CommandText
		{
			get
			{
				return m_strCommand;
			}

			set
			{
				m_strCommand = value;
				m_bNewCommand = true;
			}
		}

		public SqlCeDatabase Database
		{
			get { return m_db; }
			set { m_db = value; }
		}

		public int RecordsAffected
		{
			get { return m_nRows; }
		}

		/// <summary>
		/// Replaces any leftover native command, then fills SQLCOMMAND from the arguments. Both
		/// execute paths pass PersistCommand.Yes, so bImmediate is false for them. Parameters are
		/// appended in collection order.
		/// </summary>
		private void BuildCommand(PersistCommand persist, ReturnRowset rowset)
		{
			if (m_pSqlCmd != IntPtr.Zero)
			{
				SqlCeApi.SqlCmdDelete(m_pSqlCmd);
				m_pSqlCmd = IntPtr.Zero;
			}

			SQLCOMMAND props = new SQLCOMMAND();

			props.bImmediate = (persist == PersistCommand.No);
			props.bRowset = (rowset == ReturnRowset.Yes);
			// Preparation is requested only when the first device command is built. Once an index
			// exists the flag has no further effect.
			props.bPrepare = (m_iIndex == -1)? m_bPrepare : false;
			props.iIndex = m_iIndex;
			props.bHasText = false;

			// With a device command already present, the text is resent only if CommandText changed
			// since the last successful execute; otherwise the existing device command runs again.
			if (m_iIndex != -1)
			{
				if (m_bNewCommand)
				{
					m_pSqlCmd = SqlCeApi.SqlCmdNewText(ref props, m_strCommand);
				}
				else
				{
					m_pSqlCmd = SqlCeApi.SqlCmdNew(ref props);
				}
			}
			else if (m_strCommand.Length == 0)
			{
				m_pSqlCmd = SqlCeApi.SqlCmdNew(ref props);
			}
			else
			{
				m_pSqlCmd = SqlCeApi.SqlCmdNewText(ref props, m_strCommand);
			}

			if (m_pSqlCmd == IntPtr.Zero)
			{
				throw new OutOfMemoryException("Out of memory allocating SQL Command");
			}

			// Add params
			byte[] buffer;

			foreach (SqlCeParameter param in m_params)
			{
				// A null or DBNull parameter is sent as a one-byte buffer with length 0 and IsNull
				// status, still carrying the parameter's Size.
				if (param.Value == null || param.Value == DBNull.Value)
				{
					buffer = new byte[1];
					SqlCeApi.SqlCmdAddParam(m_pSqlCmd, buffer, 0, ColumnStatus.IsNull, param.Size);
				}
				else
				{
					buffer = param.GetBytes();
					SqlCeApi.SqlCmdAddParam(m_pSqlCmd, buffer, buffer.Length, ColumnStatus.Ok, param.Size);
				}
			}
		}

		public SqlCeRowset ExecuteQuery()
		{
			IntPtr pRowset = IntPtr.Zero;
			SqlCeRowset rows = null;

			Pipe pipe = m_db.GetPipe();
			int error = 0;

			if (!pipe.IsOpen)
			{
				throw new PipeException("Pipe not open.");
			}

			if (!m_db.IsOpen)
			{
				throw new SqlCeException("Database not open.");
			}

			BuildCommand(PersistCommand.Yes, ReturnRowset.Yes);

			pRowset = SqlCeApi.SqlCmdExecute(pipe.PipePtr, m_pSqlCmd, ref error);

			// A zero rowset means the execute itself failed. Codes 110 and 111 become
			// PipeException, 900 becomes OutOfMemoryException, and any other code becomes
			// ApplicationException with the number in its text.
			if (pRowset == IntPtr.Zero)
			{
				switch (error)
				{
					case 110:
						throw new PipeException("Error writing to Pipe");
					case 111:
						throw new PipeException("Error waiting for command.");
					case 900:
						throw new OutOfMemoryException("Out of memory executing command.");
					default:
						throw new ApplicationException("Error: " + error.ToString());
				}
			}

			rows = new SqlCeRowset(m_db, pRowset);
			
			// The index is recorded and the local command freed before the HResult check, so both
			// happen even when the device reports an error. A query always reports 0 records
			// affected.
			m_iIndex = rows.InternalIndex;
			SqlCeApi.SqlCmdDelete(m_pSqlCmd);
			m_pSqlCmd = IntPtr.Zero;
			m_nRows = 0;

			if (rows.HResult < 0)
			{
				HResult hr = new HResult(rows.HResult);
				throw SqlCeException.FromDevice(hr, pipe);	
			}

			// Cleared only once the device ran the text, so the next build reuses the device
			// command instead of sending the same text again; after a failure the text is resent.
			m_bNewCommand = false;

			return rows;
		}

		public int Execute()
		{
			IntPtr pRowset = IntPtr.Zero;
			Pipe pipe = m_db.GetPipe();
			int error = 0;

			if (!pipe.IsOpen)
			{
				throw new PipeException("Pipe not open.");
			}

			if (!m_db.IsOpen)
			{
				throw new SqlCeException("Database not open.");
			}

			BuildCommand(PersistCommand.Yes, ReturnRowset.No);

			pRowset = SqlCeApi.SqlCmdExecute(pipe.PipePtr, m_pSqlCmd, ref error);

			if (pRowset == IntPtr.Zero)
			{
				switch (error)
				{
					case 110:
						throw new PipeException("Error writing to Pipe");
					case 111:
						throw new PipeException("Error waiting for command.");
					case 900:
						throw new OutOfMemoryException("Out of memory executing command.");
					default:
						throw new ApplicationException("Error: " + error.ToString());
				}
			}

			// A negative result is a device failure. The error details are fetched over the pipe
			// before the rowset is closed.
			int hr = SqlCeApi.RowsetGetResult(pRowset);

			if (hr < 0)
			{
				HResult result = new HResult(hr);
				SqlCeException ex = SqlCeException.FromDevice(result, pipe);
				// The rowset the execute returned is released on every path.
				SqlCeApi.RowsetClose(pipe.PipePtr, pRowset);
				throw ex;
			}

			RowsetInfo info;

			SqlCeApi.RowsetGetInfo(pRowset, out info);
			m_iIndex = info.iIndex;
			m_bNewCommand = false;
			m_nRows = SqlCeApi.GetRowCount(pRowset);
			SqlCeApi.RowsetClose(pipe.PipePtr, pRowset);
			SqlCeApi.SqlCmdDelete(m_pSqlCmd);
			m_pSqlCmd = IntPtr.Zero;
			
			return m_nRows;
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
		
		/// <summary>
		/// Does nothing without a device command or a database. The device command is destroyed
		/// only while the pipe is open, and the index is reset in either case, so a second call is
		/// a no-op.
		/// </summary>
		private void Dispose(bool bDisposing)
		{
			if (m_iIndex == -1 || m_db == null)
			{
				return;
			}

			Pipe pipe = m_db.GetPipe();

			if (pipe.IsOpen)
			{
				SqlCeApi.SqlCmdDestroy(pipe.PipePtr, m_iIndex);
			}

			m_iIndex = -1;
		}
	}
}
