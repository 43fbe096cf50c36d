namespace Dallerex.Data
{
	/// <summary>
	/// Flags that can be passed to seek during an index seek.
	/// See ADO.NET 2.0 or higher for details on the enum names.
	/// </summary>
	[System.Flags]
	public enum DbSeekOptions
	{
		/// <summary>
		/// Each option is a distinct bit, so options can be combined.
		/// </summary>
		FirstEqual		= 0x1,
		LastEqual		= 0x2,
		AfterEqual		= 0x4,
		After			= 0x8,
		BeforeEqual		= 0x10,
		Before			= 0x20
	}
	
	// This comes from OleDb -- see i.e. ienumcolumnstatus.h
	// If you have questions, visit MSDN for more information
	public enum ColumnStatus : uint
	{
		/// <summary>
		/// These values are passed to the native parameter list as status codes, so they must stay
		/// as defined.
		/// </summary>
		Ok				= 0x0,
		IsNull			= 0x3,		// DBSTATUS_S_ISNULL,
		Default			= 0xd		// DBSTATUS_S_DEFAULT
	};

	/// <summary>
	/// Rowset that can be navigated and read column by column.
	/// </summary>
	public interface IRowset
	{
		int ColumnCount
		{
			get;
		}

		bool HasBookmark
		{
			get;
		}

		bool IsOpen
		{
			get;
		}

		bool IsNull( int iColumn );
		bool MoveFirst();
		bool MoveLast();
		bool MoveNext();
		bool MovePrev();
		int GetColumnIndex( string strColName );
		void SetValue( int iColumn, object objVal );
		object GetValue( int iColumn );
		int GetValues( object[] values );
	}

	/// <summary>
	/// This enum is used internally within this library.  This corresponds
	/// to the numbering followed by OLE DB -- see MSDN for more
	/// information.
	/// </summary>
	public enum OleDbType : ushort
	{
		/// <summary>
		/// Values are cast from 16-bit type codes read from the device, so the numbers must not
		/// change.
		/// </summary>
		EMPTY			= 0x0000,
		NULL			= 0x0001,
		I2				= 0x0002,
		I4				= 0x0003,
		R4				= 0x0004,
		R8				= 0x0005,
		CY				= 0x0006,
		DATE			= 0x0007,
		BSTR			= 0x0008,
		IDISPATCH		= 0x0009,
		ERROR			= 0x000A,
		BOOL			= 0x000B,
		VARIANT			= 0x000C,
		IUNKNOWN		= 0x000D,
		DECIMAL			= 0x000e,
		I1				= 0x0010,
		UI1				= 0x0011,
		UI2				= 0x0012,
		UI4				= 0x0013,
		I8				= 0x0014,
		UI8				= 0x0015,
		GUID			= 0x0048,
		BYTES			= 0x0080,
		STR				= 0x0081,
		WSTR			= 0x0082,
		NUMERIC			= 0x0083,
		UDT				= 0x0084,
		DBDATE			= 0x0085,
		DBTIME			= 0x0086,
		DBTIMESTAMP		= 0x0087
	};

	/// <summary>
	/// Column flags.  Search MSDN for more information about each field.
	/// </summary>
	public enum ColumnFlags : uint
	{
		/// <summary>
		/// Tested with bitwise AND against 32-bit flags from the device. Each member is a single
		/// bit.
		/// </summary>
		Write			= 0x00000004,
		IsFixedLength	= 0x00000010,
		IsNullable		= 0x00000020,
		MayBeNull		= 0x00000040,
		IsLong			= 0x00000080,
		IsRowVersion	= 0x00000200,
		IsKey			= 0x00008000,
		DBCOLUMNFLAGS_WRITE			= Write,
		DBCOLUMNFLAGS_ISFIXEDLENGTH	= IsFixedLength,
		DBCOLUMNFLAGS_ISLONG		= IsLong,
		DBCOLUMNFLAGS_ISROWVER		= IsRowVersion
	}

	public delegate void RowInsertedEventHandler( object sender, RowInsertedCancelEventArgs e );
}
