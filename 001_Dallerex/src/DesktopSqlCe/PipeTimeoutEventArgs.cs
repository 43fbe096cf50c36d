namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Handlers may set Cancel, or change Timeout to set the value the library reads back.
	/// </summary>
	public class PipeTimeoutEventArgs : System.ComponentModel.CancelEventArgs
	{
		private Pipe m_pipe;
		private int  m_nTimeout;

		/// <summary>
		/// Internal, so only the library itself raises this event.
		/// </summary>
		internal PipeTimeoutEventArgs(Pipe pipe, int nTimeout)
		{
			m_pipe = pipe;
			m_nTimeout = nTimeout;
		}

		/// <summary>
		/// Gets or sets the Timeout value in seconds. 
		/// Edit this value to change the Timeout.
		/// </summary>
		public int Timeout
		{
			get
			{
				return m_nTimeout;
			}
			set
			{
				m_nTimeout = value;
			}
		}

		/// <summary>
		/// Gets the Pipe.
		/// </summary>
		public Pipe Pipe
		{
			get
			{
				return m_pipe;
			}
		}
	}


	public delegate void PipeTimeoutEventHandler(object sender, PipeTimeoutEventArgs e);

	/// <summary>
	/// Called by the native pipe when a wait times out: 0 aborts, 1 keeps waiting.
	/// </summary>
	public delegate int PipeTimeoutCallback(ref int dwTimeout);
}
