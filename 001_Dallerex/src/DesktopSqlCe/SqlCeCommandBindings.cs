using System.Runtime.InteropServices;     // To use DllImport

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Sort order of a column.
	/// </summary>
	public enum Collation : short
	{
		ASC	= 1,
		DESC	= 2
	}

	// This is used within SqlCeCmdGetColumnExp
    public enum ColumnDelimiter : int
    {
        DoubleQuote = 0, //m_eColumnDelimiter
        Brackets = 1     //m_eColumnDelimiter[1]
    }

	/// <summary>
	/// These are the codes exchanged on the pipe and must match the device side. Replies come in
	/// pairs, such as BrowseFlash 9005 answered by FlashList 9006.
	/// </summary>
	public enum CommandCode : int
	{
		Quit = 0,
		Error = 1,
		Ok = 10,
		/// <summary>
		/// Checked when an expected reply doesn't arrive, to tell a device error from an unexpected
		/// message.
		/// </summary>
		Fail = 11,
		Progress = 12,
		/// <summary>
		/// Reply to BeginTransaction, Commit or Rollback when the device failed it.
		/// </summary>
		ErrorOccurred = 13,
	
		GetSqlError = 20,
		SqlError = 21,

		GetOleDbError = 30,
		OleDbError = 31,

		GetCommandParameterInfo	= 414,
	
		SchemaGetTables = 520,
		SchemaTableList	= 521,
		SchemaTableInfo	= 523,

		BeginTransaction = 600,
		Commit = 601,
		Rollback = 602,

		ChangedRow = 1002,

		BrowseFlash = 9005,
		FlashList = 9006,

		GetDeviceName = 9100
	};

	public enum CommandReturns : int
	{
		Data = 0,
		Nothing = 1
	}

	/// <summary>
	/// Returned by the native PipeOpen* calls; Success is the native success return.
	/// </summary>
	public enum PipeStatus : int
	{
		Success = 0,
		MissingDLL,
		WrongDLLVersion,
		OutOfMemory,
		AlreadyConnected,
		InstallFailed,
		InvalidLicense,
		InvalidPointer,
		RapiInitFailed,
		RapiInvokeFailed,
		RapiTimeout,
		StartFailed,
		TcpIpInitializeFail,
		TcpIpConnectFail,
		TcpIpGetHostFail
	}

	/// <summary>
	/// How a table rowset reports a failed insert or update: at once, or queued on the pipe.
	/// </summary>
	public enum SqlCeReportError : int
	{
		Sync = 0,
		Defer = 1
	}

    public enum DeviceMonitorMsg : int
    {
        None = 0,
        IPAddress = 1,
        Terminated = 2,
        Active = 3,
        Inactive = 4,
        Answered = 5,
        Listen = 6,
        Disconnection = 7,
        Error = 8,
    }

	#region Callback Delegates

    /// <summary>
    /// Delegates handed to native code must be kept referenced while native code can still call
    /// them, or they may be collected.
    /// </summary>
    public delegate void DeviceMonitorEventHandler(object sender, DeviceMonitorEventArgs e);
	// This is a callback type that our C++ helper DLL will use
	// for callbacks,e.g. when DCCMAN is in right state.
    public delegate void DccManCallback(int wParam, uint lParam);

	#endregion Callback Delegates
}
