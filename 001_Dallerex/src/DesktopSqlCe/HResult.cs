using System.Security.Permissions;


namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Result codes reported by the device. Codes with the high bit set are cast with unchecked so
	/// they fit an int as negative values.
	/// </summary>
	public enum HR
	{
		/// <summary>
		/// The operation succeeded.
		/// </summary>
		OK = unchecked((int)0x00000000),
		/// <summary>The function returned without copying any data.</summary>
		S_FALSE = unchecked((int)0x00000001),
		/// <summary>
		/// The provider does not support the requested interface.
		/// </summary>
		E_NOINTERFACE = unchecked((int)0x80004002),

		/// <summary>
		/// An invalid pointer has been passed to a function.
		/// </summary>
		E_POINTER = unchecked((int)0x80004003),

		/// <summary>
		/// The function aborted and no action was taken.
		/// </summary>
		E_ABORT = unchecked((int)0x80004004),

		/// <summary>
		/// The function failed due to an unexpected error.
		/// </summary>
		E_FAIL = unchecked((int)0x80004005),

		/// <summary>
		/// An internal error occurred during the execution of this operation.
		/// </summary>
		DB_E_ERRORSOCCURRED = unchecked((int)0x80040E21),

		/// <summary>
		/// The specified feature is not supported for this column.
		/// </summary>
		DB_E_NOTSUPPORTED = unchecked((int)0x80040E22),

		/// <summary>
		/// The provider failed to allocate memory required to execute this operation.
		/// </summary>
		SEC_E_INSUFFICIENT_MEMORY = unchecked((int)0x80090300),

		/// <summary>
		/// The provider did not enumerate any objects of the requested dialect.
		/// </summary>
		DAENUM_E_NO_DIALECT_SUPPORTED = unchecked((int)0x80041110)
	}

	/// <summary>
	/// Accepts any int, including codes not named in HR; ToString then prints the number.
	/// </summary>
	public struct HResult
	{
		HR m_hr;

		public HResult(int hr)
		{
			m_hr = (HR)hr;
		}

		public HResult(HR hr)
		{
			m_hr = hr;
		}

		public HR Value
		{
			get { return m_hr; }
		}

		public bool IsError
		{
			get
			{
				// The high bit marks failure: 0x80004005 as an int is negative, so it is an error,
				// while S_FALSE (1) is a status.
				return ((int)m_hr < 0);
			}
		}

		public bool IsStatus
		{
			get
			{
				return ((int)m_hr >= 0);
			}
		}

		public override string ToString()
		{
			return m_hr.ToString();
		}
	}
}
