using System;
using System.Threading;

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Raised to notify progress on a copy operation.
	/// </summary>
	public delegate void SqlCeTableCopyEventHandler(object sender, SqlCeTableCopyEventArgs args);

	/// <summary>
	/// SqlCeTableCopy provides a fast way to copy data beween SQL CE 
	/// and other DBMS. It uses OLE DB underneath and can transfer to 
	/// and from queries, database tables, and text files.
	/// </summary>
	public class SqlCeTableCopy
	{
		/// <summary>
		/// Fixed array size; MapColumn refuses the 1025th mapping.
		/// </summary>
		private const int MaxColumns = 1024;

		private Pipe						m_pipe;	// local rep of pipe to SSCE engine

		/// <summary>
		/// Event raised to notify progress.
		/// </summary>
		public event SqlCeTableCopyEventHandler Progress; 

		// copy table parameters

		/// <summary>
		/// This array holds the column mapping information
		/// </summary>
		private SCHColumnMap []	m_arrMap = new SCHColumnMap[MaxColumns];
		/// <summary>
		/// And this is the data structure that we send across to the SSCE engine
		/// </summary>
		private SCHTableTransfer m_xfer	= new SCHTableTransfer();

		/// <summary>
		/// Explicit constructor resets table defs.
		/// </summary>
		public SqlCeTableCopy()
		{
			// nColumns counts the filled slots of m_arrMap and is what the engine reads to know
			// how many maps to use.
			m_xfer.nColumns = 0;
		}

		/// <summary>
		/// Name of table being copied from (source).
		/// </summary>
		public string SourceName 
		{
			get 
			{
				return m_xfer.strTableSrc;
			}
			set 
			{
				m_xfer.strTableSrc = value;
			}
		}
		/// <summary>
		/// Name of table being copied to (target).
		/// </summary>
		public string TargetName 
		{
			get 
			{
				return m_xfer.strTableTgt;
			}
			set 
			{
				m_xfer.strTableTgt = value;
			}
		}
		/// <summary>
		/// Map a column of the source to a column on the target.
		/// </summary>
		/// <param name="strColSrc">
		/// Source column. Blank value means don't copy.
		/// </param>
		/// <param name="strColTgt">
		/// Target column. Blank value means don't copy.
		/// </param>
		public void MapColumn(string strColSrc, string strColTgt)
		{
			int i = m_xfer.nColumns;
			if (i == MaxColumns) 
			{
				throw new InvalidOperationException("Maximum number of column maps reached");
			}
			m_arrMap[i].strColumnSrc = strColSrc;
			m_arrMap[i].strColumnTgt = strColTgt;
			// -1 marks the column ordinals as not yet resolved.
			m_arrMap[i].iColumnSrc = -1;
			m_arrMap[i].iColumnTgt = -1;
			m_xfer.nColumns += 1;
		}

		/// <summary>
		/// Asynchronous version of copy.
		/// </summary>
		public void BeginCopy(Pipe pipe)
		{
			// start the watch thread on the other end of the same pipe; a device failure there
			// reaches the caller only as the Progress event with TableCopyStatus.Error
			ThreadStart ts = delegate { try { CopyThread(); } catch (SqlCeException) { } };
			// The thread is created first but only started after the engine accepted the transfer,
			// so a failed request throws without leaving a thread running.
			Thread	th = new Thread(ts);

			m_pipe = pipe;
			// give pipe and parameters to SSCE engine and begin processing the request

			if (!SqlCeApi.TableTransfer(pipe.PipePtr, ref m_xfer, m_arrMap))
				throw new PipeException("TransferTable failed.");

			th.Name = "CopyTable";
			// Progress handlers then run on this worker thread, not on the caller's thread.
			th.Start();
		}

		/// <summary>
		/// Synchronous version of copy.
		/// </summary>
		public void Copy(Pipe pipe)
		{
			m_pipe = pipe;
			// give pipe and parameters to SSCE engine and begin processing the request
			if (!SqlCeApi.TableTransfer(pipe.PipePtr, ref m_xfer, m_arrMap))
				throw new PipeException("TransferTable failed.");

			// Runs the same message loop on the caller's thread, blocking until Ok or Fail
			// arrives.
			CopyThread();
		}

		private void CopyThread()
		{
			bool bContinue = true;
			// The loop polls without waiting while no message is queued, and it ends only on Ok or
			// Fail.
			while (bContinue) 
			{
				// synchronous receive (safe enough in secondary thread)
				if (m_pipe.MessageCount > 0)
				{
					PipeMessage msg = m_pipe.GetMessage();
					switch ((CommandCode)msg.Code)
					{
						case CommandCode.Ok:
							bContinue = false;
							if (Progress != null) 
							{
								Progress(this, new SqlCeTableCopyEventArgs(TableCopyStatus.Done));
							}
							break;

						case CommandCode.Fail:
							bContinue = false;
							if (Progress != null) 
							{
								Progress(this, new SqlCeTableCopyEventArgs(TableCopyStatus.Error));
							}
							// The Error event is raised before the throw so listeners learn of the
							// failure; BeginCopy's thread drops the exception, Copy throws it. With
							// no queued error nothing is thrown and the loop just ends.
							ThrowException();
							break;
						
						case CommandCode.Progress:
							if (Progress != null) 
							{
								Progress(this, new SqlCeTableCopyEventArgs(TableCopyStatus.Progress));
							}
							break;
					}
				}
			}
		}

		private void ThrowException()
		{
			if (m_pipe.ErrorCount > 0)
			{
				PipeMessage msg = m_pipe.GetError();
				throw new SqlCeException(msg);
			}
		}
	}
}
