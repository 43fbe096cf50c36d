using System;
using System.Runtime.InteropServices;

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Summary of SqlCeSyncClient.
	/// </summary>
	public class SqlCeSyncClient
	{
		private Pipe			m_pipe;
		private Guid			m_guid;

		/// <summary>
		/// End points do not have identifiers.
		/// </summary>
		public SqlCeSyncClient(Pipe pipe) 
		{
			m_pipe = pipe;
		}

		/// <summary>
		/// Test if the sync endpoint has identifier. Desktop does not originate traffic.
		/// </summary>
		public bool HasGuid 
		{
			get 
			{
				if (!m_pipe.IsOpen) 
				{
					throw new PipeException("Pipe not open when getting sync client GUID");
				}
				// Each read asks the engine again and refreshes m_guid as a side effect; a nonzero
				// result means a GUID exists.
				return SqlCeApi.SyncGetClientGuid(m_pipe.PipePtr, out m_guid) != 0;
			}
		}
		/// <summary>
		/// Gets or sets the endpoint identifier. Value may not be available.
		/// InvalidOperationException is thrown if there is no GUID.
		/// </summary>
		public Guid Guid
		{
			get 
			{
				// Calling HasGuid here both checks for an open pipe and loads m_guid.
				if (!HasGuid)
				{
					throw new InvalidOperationException("Sync client has no GUID");
				}
				return m_guid;
			}
			set 
			{
				if (!m_pipe.IsOpen) 
				{
					throw new PipeException("Pipe not open when setting sync client GUID");
				}
				// The value is cached before being sent, so a later read with no engine GUID still
				// throws rather than returning it.
				m_guid = value;
				SqlCeApi.SyncSetClientGuid(m_pipe.PipePtr, ref m_guid);				
			}
		}
	}
}
