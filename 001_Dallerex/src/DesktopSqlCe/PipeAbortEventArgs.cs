using System;

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Event data for an aborted pipe.
	/// </summary>
	public class PipeAbortEventArgs : EventArgs
	{
		private HResult		m_hr;
		private Pipe		m_pipe;

		/// <summary>
		/// The raw hr is wrapped in an HResult when the arguments are built.
		/// </summary>
		public PipeAbortEventArgs( Pipe pipe, int hr )
		{
			m_pipe = pipe;
			m_hr = new HResult( hr );
		}

		public HResult HResult
		{
			get
			{
				return m_hr;
			}
		}

		public Pipe Pipe
		{
			get
			{
				return m_pipe;
			}
		}
	}

	public delegate void PipeAbortEventHandler(object sender, PipeAbortEventArgs e);

	/// <summary>
	/// Called by the native pipe when the connection is aborted.
	/// </summary>
	public delegate void PipeAbortCallback(int hr);
}
