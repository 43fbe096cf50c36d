using System;
using System.Runtime.InteropServices;     // To use DllImport

namespace Dallerex.DesktopSqlCe
{
	// This is the unmanaged COLUMNINFO structure used by SqlCeCmdGetColumnInfo...
	[StructLayoutAttribute(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
	public struct COLUMNINFO 
	{
		// Name of column
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst=129)] 
		public string	strName;
		// WORD aligment
		public uint		nOffset;
		// column's ordinal position - 1 based
		public uint		iOrdinal;
		// one or more COLUMNINFOFLAGS
		public uint		dwFlags;
		// type dependent size indicator (char, binary,...)
		public uint		ulColumnSize;
		// the column's data type. See OLEDB wtypes.h for definitions
		public ushort	wType;
		// column's blob type, if IsLong
		public ushort	wBlobType;
		// used for numeric data
		public byte		bPrecision;
		// used for numeric data
		public byte		bScale;	
	}

	/// <summary>
	/// Field order and the two inline 129-char strings must match the native structure.
	/// </summary>
	[StructLayoutAttribute(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
	internal struct ALTERIDENTITY{
		public	int		iIndex;					// the index of the table name to which this alter statement is applied
		public	int		nType;					// the type of alter identity statement. 
												// It can be create, drop or change.
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst=129)]
		public	string	strTableName;			// the unqualified or fully qualified table name in which the identity column is to be created
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst=129)]
		public	string	strColumnName;			// i.e. column name which is on which identity is applied
		public	int		nSeed;					// i.e  1
		public	int		nIncr;					// i.e. 1
	}


	/// <summary>
	/// Structure to get file information from the device via SqlCeApi.
	/// </summary>
	public struct CeFileInfo
	{
		public string	m_strFileName;
		public DateTime	m_dtLastWrite;
		public uint		m_dwAttr;
		public ulong	m_ulFileSize;
	}

	/// <summary>
	/// The file size is split into halves: (hi &lt;&lt; 32) | lo, so hi 1, lo 0 gives 4294967296.
	/// </summary>
	[StructLayoutAttribute(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
	internal struct FILE_REC
	{
		public long		ftLastWrite;
		public UInt32	dwFileSizeHi;
		public UInt32	dwFileSizeLo;
		public UInt32	dwAttr;
		/// <summary>
		/// The name is stored inline as 260 chars.
		/// </summary>
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst=260)]
		public string	strFileName;
	}

	public struct COLUMNDATA 
	{
		public uint	dbStatus;
		public int	nLength;
		public uint	nOffset;
	}


	[StructLayoutAttribute(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
	internal struct PIPEVERSION
	{
		public int		nMajor;
		public int		nMinor;
		public int		nBuild;
	}

	/// <summary>
	/// Filled by RowsetGetInfo. nType is 0 for a base table, 1 for a command.
	/// </summary>
	[StructLayoutAttribute(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
	public struct RowsetInfo
	{
		public int		hr;
		public int		iIndex;
		public int		nType;
		public int		nColumns;
		public int		nIndexColumns;
	}

	[StructLayoutAttribute(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
	internal struct SQLCOMMAND
	{
		public int		iIndex;
		public bool		bImmediate;
		public bool		bRowset;
		public bool		bPrepare;
		public bool		bHasText;
	}

	[StructLayoutAttribute(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
	public struct RSQL_DATABASE
	{
		public int		nEncryptMode;
		public int		nAutoShrink;
		public int		nBufferMax;
		public int		nCommitMode;
		public int		nDatabaseMax;
		public int		nFlushInterval;
		public int		nLocale;
		public int		nLockEscalation;
		public int		nLockTimeout;
		public int		nTempFileMax;
		public int		nVersion;
		public int		nInitMode;
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst=260)]
		public string	strFileName;
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst=260)]
		public string	strPassword;
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst=260)]
		public string	strTempPath;
	}

	[StructLayoutAttribute(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
	internal struct SCHTableTransfer
	{
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst=129)]
		public string	strTableSrc;
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst=129)]
		public string	strTableTgt;
		public int		nColumns;
	}

	[StructLayoutAttribute(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
	internal struct SCHColumnMap
	{
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst=129)]
		public string	strColumnSrc;
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst=129)]
		public string	strColumnTgt;
		public int		iColumnSrc;
		public int		iColumnTgt;
	}
}
