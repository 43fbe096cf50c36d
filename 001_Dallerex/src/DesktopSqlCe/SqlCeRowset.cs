/*
 * Wraps a native rowset handle from SqlCeApi as a cursor over rows. The constructor reads the
 * rowset info and the column metadata once. Navigation and row fetches then go through the
 * database's pipe, and typed getters convert the current row's raw column bytes into .NET values.
 * Ordinal-based getters subtract one from the ordinal when there is no bookmark, because m_arrCol
 * always starts at position 0. Writes are staged with SetValue or SetBytes and then committed by
 * Insert or Update, which only table rowsets accept. The DataTable helpers build columns from the
 * stored types, then fetch rows and raise RowLoaded for each one, plus once more with zeros at the
 * end.
 */
using System;
using System.Text;
using System.Data;
using System.Data.SqlTypes;

using System.Runtime.InteropServices;

using System.Windows.Forms;

using Dallerex.Data;

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Holds one native rowset pointer plus the column metadata read when it was created. The
	/// pointer is released by Close, Dispose or the finalizer, and IsOpen reports whether it is
	/// still held.
	/// </summary>
	public class SqlCeRowset : IRowset, IDisposable
	{
		/// <summary>
		/// Source of the pipe that every navigation, fetch and write call passes to the native
		/// layer alongside the rowset pointer.
		/// </summary>
		protected SqlCeDatabase m_db = null;

		/// <summary>
		/// Column metadata is loaded right away, so pRowset must already be a live handle.
		/// GetSchemaTable and ColumnsRowset build schema rowsets through this same constructor.
		/// </summary>
		internal SqlCeRowset(SqlCeDatabase db, IntPtr pRowset)
		{
			m_db = db;
			m_pRowset = pRowset;
			LoadColumnInfo();
		}
		/// <summary>
		/// Calls Close through Dispose(false), so a rowset its owner never closed still hands its
		/// handle back when collected.
		/// </summary>
		~SqlCeRowset()
		{
			Dispose(false); // finalizer never disposes other objects
		}

		//Disposable
		protected bool m_bIsDisposed = false;
		/// <summary>
		/// bDisposing is not consulted: both the Dispose path and the finalizer path do the same
		/// Close. The flag turns every later call into a no-op.
		/// </summary>
		protected virtual void Dispose(bool bDisposing)
		{
			if(m_bIsDisposed)
				return;

			Close();
            m_bIsDisposed = true;
		}

		// Rowset pointer:

		// make inaccessible to public
		internal IntPtr Ptr
		{
			get
			{
				return m_pRowset;
			}
		}
		/// <summary>
		/// IntPtr.Zero marks a closed rowset. Close resets the pointer to this value, and IsOpen
		/// and Seek test for it.
		/// </summary>
		protected IntPtr m_pRowset = IntPtr.Zero;
	
		// Rowset informmation
		protected RowsetInfo m_rowsetInfo = new RowsetInfo();

		/// <summary>
		/// Depends on the native layer giving a bookmark ordinal 0 and placing it first. It indexes
		/// m_arrCol[0], so it needs at least one loaded column.
		/// </summary>
		public bool HasBookmark
		{
			get
			{
				return m_arrCol[0].Ordinal == 0; // 0 is bookmark
			}
		}

		// Column-info arrays
		protected SqlCeColumnCollection m_arrCol = new SqlCeColumnCollection();
		/// <summary>
		/// Holds the index (seek key) columns that follow the data columns in the native column
		/// info. Seek converts each key value using the type of the matching entry here.
		/// </summary>
		protected SqlCeColumnCollection m_arrIdx = new SqlCeColumnCollection();

		// Column info retrieval
		protected void LoadColumnInfo()
		{
			int iCol;		// column number
			int nInfoLen;	// size of array

			// Fills the HResult, the type and the internal index even when the rowset has no
			// columns, so those properties are valid after the early return below.
			SqlCeApi.RowsetGetInfo(m_pRowset, out m_rowsetInfo);

			// With zero columns, GetColumnInfo is never called and both column collections stay as
			// first created.
			if(m_rowsetInfo.nColumns == 0)
				return;
			
			// allocate an array of COLUMNINFO structs
			nInfoLen = m_rowsetInfo.nColumns + m_rowsetInfo.nIndexColumns;
			// One array receives data columns first, then index columns. For example, 4 columns
			// plus 2 index columns give 6 entries: positions 0 to 3 go to m_arrCol and 4 to 5 go
			// to m_arrIdx.
			COLUMNINFO[] arrColInfo = new COLUMNINFO[nInfoLen];

			SqlCeApi.GetColumnInfo(m_pRowset, arrColInfo, nInfoLen);
			
			// clear array
			m_arrCol.Clear();
			m_arrIdx.Clear();

			SqlCeColumn newCol;
			for(iCol = 0; iCol < nInfoLen; iCol++)
			{
				newCol = new SqlCeColumn();

				string strName;
				// A bookmark arrives as ordinal 0 in the first slot and is named "*" here.
				// BuildDataTable and LoadDataRow set the same name again.
				if(iCol == 0 && arrColInfo[0].iOrdinal == 0)
					strName = "*";
				else
					strName = arrColInfo[iCol].strName;



				// Duplicates are checked against m_arrCol only. If "Id" and "Id1" are already
				// present, a third "Id" becomes "Id2", which keeps DataTable column names
				// distinct.
				if(m_arrCol.Contains(strName))
				{
					int index = 1;
					// Counts upward from 1 until it finds the first suffix not yet taken.
					for(; m_arrCol.Contains(strName + index.ToString()); index++);
					strName += index.ToString();
				}

				newCol.Name = strName;

				newCol.Flags = arrColInfo[iCol].dwFlags;
				newCol.Size = (int)arrColInfo[iCol].ulColumnSize;

				// The native blob type is cast to OleDbType. Every typed getter, GetValue,
				// DataGridTableStyle and BuildDataTable switch on this value.
				newCol.Type = new SqlCeColumnType(
					(OleDbType)arrColInfo[iCol].wBlobType,
					newCol.IsFixedLength, newCol.IsLong);

				newCol.Precision = arrColInfo[iCol].bPrecision;
				newCol.Scale = arrColInfo[iCol].bScale;
				// Ordinal is the number passed to the native column calls. GetValue and the typed
				// getters map it back to a position in m_arrCol.
				newCol.Ordinal = (int) arrColInfo[iCol].iOrdinal;

				// An entry's position alone decides which collection receives it, based on the
				// native data-column count.
				if(iCol < m_rowsetInfo.nColumns)
					m_arrCol.Add(newCol);
				else
					m_arrIdx.Add(newCol);
			}
		}

		/// <summary>
		/// Comes from the info read at construction and is not refreshed afterwards. GetSchemaTable
		/// treats a negative value as failure.
		/// </summary>
		public int HResult
		{
			get
			{
				return m_rowsetInfo.hr;
			}
		}

		/// <summary>
		/// Queried from the native layer on every read, not cached. BulkLoadDataTable reads it
		/// once, before fetching, to report progress totals.
		/// </summary>
		public int RowCount
		{
			get
			{
				return SqlCeApi.GetRowCount(m_pRowset);
			}
		}

		// Error handling
		protected SqlCeReportError m_reportError = SqlCeReportError.Sync; 
		
        /// <summary>
        /// Passed as an int to TableInsert and TableUpdate only. Delete does not send it.
        /// </summary>
        public SqlCeReportError ReportError
		{
			get
			{
				return m_reportError;
			}
			set
			{
				m_reportError = value;
			}
		}

		// Close this rowset
		public bool Close()
		{
			// Returns false when the rowset is already closed, so calling Close a second time,
			// including from Dispose, does nothing.
			if(IsOpen)
			{
				Pipe pipe = m_db.GetPipe();
				// The native close runs only while the database pipe is open. Either way the
				// pointer is cleared below, so the rowset counts as closed.
				if(pipe.IsOpen)
					SqlCeApi.RowsetClose(pipe.PipePtr, m_pRowset);					

				m_pRowset = IntPtr.Zero;

				return true;
			}

			return false;
		}

		// Rowset status
		public bool IsOpen
		{
			get
			{
				return m_pRowset != IntPtr.Zero;
			}
		}

		/// <summary>
		/// Type 0 is the only type the write methods, AlterIdentity and PrepareRow accept.
		/// </summary>
		public bool IsTable
		{
			get
			{
				return m_rowsetInfo.nType == 0; 
			}
		}

		/// <summary>
		/// Seek refuses command rowsets.
		/// </summary>
		public bool IsCommand
		{
			get
			{
				return m_rowsetInfo.nType == 1; 
			}
		}

		// Get Associated Database
		public SqlCeDatabase Database
		{
			get
			{
				return m_db;
			}
		}

		// Get columns
		public SqlCeColumnCollection Columns
		{
			get
			{
				return m_arrCol;
			}
		}

		public int ColumnCount
		{
			get
			{
				return m_arrCol.Count;
			}
		}

		public SqlCeColumnCollection SeekColumns
		{
			get
			{
				return m_arrIdx;
			}
		}

		/// <summary>
		/// Copied into the ALTERIDENTITY structure by AlterIdentity.
		/// </summary>
		internal int InternalIndex
		{
			get
			{
				return m_rowsetInfo.iIndex;
			}
		}

		// Row methods

		public void SetRowData()
		{
			Pipe pipe = m_db.GetPipe();
			// A false native result becomes a PipeException. Nothing is returned on success.
			if(!SqlCeApi.SetRowData(pipe.PipePtr, m_pRowset, 0, true))
				throw new PipeException("SetRowData failed.");	
		}

		public void GetRowData()
		{
			Pipe pipe = m_db.GetPipe();
			// Same failure rule as SetRowData: a false result throws a PipeException.
			if(!SqlCeApi.GetRowData(pipe.PipePtr, m_pRowset, 0))
				throw new PipeException("GetRowData failed.");
		}
		
		// Navigation
		public bool MoveFirst()
		{
			// The move methods return the native result unchanged. The row-by-row LoadDataTable
			// stops when MoveFirst or MoveNext returns false.
			Pipe pipe = m_db.GetPipe();
			return SqlCeApi.MoveFirst(pipe.PipePtr, m_pRowset);
		}

		public bool MoveLast()
		{
			Pipe pipe = m_db.GetPipe();
			return SqlCeApi.MoveLast(pipe.PipePtr, m_pRowset);
		}

		public bool MoveNext()
		{
			Pipe pipe = m_db.GetPipe();
			return SqlCeApi.MoveNext(pipe.PipePtr, m_pRowset);
		}

		public bool MovePrev()
		{
			Pipe pipe = m_db.GetPipe();
			return SqlCeApi.MovePrev(pipe.PipePtr, m_pRowset);
		}

		public bool MoveToBookmark(uint nBookmark)
		{
			Pipe pipe = m_db.GetPipe();
			return SqlCeApi.MoveBook(pipe.PipePtr, m_pRowset, nBookmark);
		}

		public bool MoveRelative(int nOffset)
		{
			Pipe pipe = m_db.GetPipe();
			return SqlCeApi.MoveRel(pipe.PipePtr, m_pRowset, nOffset);
		}

		public void GetAllRows()
		{
			Pipe pipe = m_db.GetPipe();
			// Requests every row. The fetched rows are then consumed one at a time with
			// GetNextRow, as BulkLoadDataTable does.
			if(!SqlCeApi.GetAllRows(pipe.PipePtr, m_pRowset))
				throw new PipeException("GetAllRows failed.");
		}

		/// <summary>
		/// Requests up to nRows rows. The batched LoadDataTable drains each request with GetNextRow
		/// and counts the rows to decide whether another batch is needed.
		/// </summary>
		public void GetRows(int nRows)
		{
			Pipe pipe = m_db.GetPipe();
			if(!SqlCeApi.GetRows(pipe.PipePtr, m_pRowset, nRows))
				throw new PipeException("GetRows failed.");
		}

		public bool GetNextRow()
		{
			Pipe pipe = m_db.GetPipe();
			int result = SqlCeApi.GetNextRow(pipe.PipePtr, m_pRowset);
			
			// 0 means a row is now current and 1 means the fetched rows are used up. The negative
			// codes and any other value become exceptions, so callers can loop on the returned
			// bool.
			switch(result)
			{
				case 0:
					return true;
				case 1:
					return false;
				case -1:
					throw new InvalidOperationException("Invalid rowset handle.");
				case -2:
					throw new InvalidOperationException("Unexpected message on pipe.");
				case -3:
					throw new PipeException("Time-out waiting for data.");
				default:
					throw new InvalidOperationException("GetNextRow returned " + result.ToString());
			}
		}

		// Null methods
		public bool IsNull(int iColumn)
		{
			bool bRetVal = false;
			
			// get info for column 'iColumn', store in rcData
			COLUMNDATA rcData;
			// If the column lookup fails, bRetVal stays false, so an unknown column is reported as
			// not null and the caller carries on to read it.
			if(SqlCeApi.GetColumnDataI(m_pRowset, iColumn, out rcData))
				bRetVal = rcData.dbStatus == (uint)ColumnStatus.IsNull;

			return bRetVal;
		}

		public bool IsNull(string strColName)
		{
			bool bRetVal = false;

			// get info for column named 'sColName', store in rcData
			COLUMNDATA rcData;
			if(SqlCeApi.GetColumnDataN(m_pRowset, strColName, out rcData))
				bRetVal = rcData.dbStatus == (uint)ColumnStatus.IsNull;

			return bRetVal;
		}

		// Column info
		public int GetColumnIndex(string strColName)
		{
			// -1 signals an unknown name. The name overloads of SetBytes, SetValue and GetObject
			// throw on -1, while the name overloads of GetInt64, GetInt32, GetInt16 and GetDecimal
			// pass -1 on as an ordinal.
			int iColumn = -1;
			if(SqlCeApi.GetColumnNo(m_pRowset, strColName, out iColumn))
				return iColumn;

			return -1;
		}

		public int GetColumnSize(int iColumn)
		{
			// set sColSize to current size
			int nSize = -1;

			// get info for column 'iColumn', store in rcData
			COLUMNDATA rcData;
			// Returns the length of the data in the current row, not the declared column size, and
			// -1 when the lookup fails. GetBytes sizes its buffer from this value.
			if(SqlCeApi.GetColumnDataI(m_pRowset, iColumn, out rcData))
				nSize = rcData.nLength;

			return nSize;
		}

		public int GetColumnSize(string strColName)
		{
			// set sColSize to current size
			int nSize = -1;

			// get info for column named 'sColName', store in rcData
			COLUMNDATA rcData;
			if(SqlCeApi.GetColumnDataN(m_pRowset, strColName, out rcData))
				nSize = rcData.nLength;

			return nSize;
		}

		public bool SetColumnSize(string strColName, int nSize)
		{
			// get info for column named 'strColName', store in rcData
			COLUMNDATA rcData;
			// The lookup is used only to confirm that the name exists. rcData itself is not read
			// before the length is set.
			if(SqlCeApi.GetColumnDataN(m_pRowset, strColName, out rcData))
			{
				return SqlCeApi.SetColumnLenN(m_pRowset, strColName, nSize);
			}

			return false;
		}

		public void SetBytes(int iColumn, byte[] data)
		{
			// Stores the bytes exactly as given, with no conversion to the column's type, unlike
			// SetValue.
			SqlCeApi.SetColumnValueI(m_pRowset, iColumn, data, data.Length);
		}

		public void SetBytes(string strColName, byte[] data)
		{
			int iColumn = GetColumnIndex(strColName);
			if(iColumn != -1)
			{
				SetBytes(iColumn, data);
				return;
			}
			
			throw new IndexOutOfRangeException("Invalid column name: " + strColName);
		}

		public void SetValue(int iColumn, object objVal)
		{
			// Handles type conversion from common .NET types
			// to SqlCe types

			// iColumn is an ordinal, as in GetValue: without a bookmark the first column is 1.
			int nColumn = (HasBookmark)? 0 : 1;
			// Accepts ordinals only. With a bookmark and 3 data columns, 0 to 2 are valid. Without
			// one, 1 to 3 are valid, and 0 throws.
			if(iColumn < nColumn || iColumn - nColumn >= m_rowsetInfo.nColumns)
				throw new ArgumentOutOfRangeException("iColumn", iColumn, "Column index out of range.");

			// Both null and DBNull set the column status to null without touching the value
			// buffer. A zero native result is reported as a bad column.
			if(objVal == DBNull.Value || objVal == null)
			{
				if(SqlCeApi.SetColumnStatusI(m_pRowset, iColumn, (int)ColumnStatus.IsNull) == 0)
					throw new ArgumentOutOfRangeException("iColumn");

				return;
			}

			// Turns the ordinal into a position. With no bookmark, ordinal 1 maps to m_arrCol[0].
			SqlCeColumn rcCol = m_arrCol[iColumn - nColumn];
			OleDbType type = rcCol.Type.OleDbType;

			// SqlCeConvert builds the native byte layout from the column's declared type, not from
			// the runtime type of objVal.
			byte[] data = SqlCeConvert.GetBytes(objVal, type);
			SqlCeApi.SetColumnValueI(m_pRowset, iColumn, data, data.Length);
		}

		public void SetValue(string strColName, object objVal)
		{
			int iColumn = GetColumnIndex(strColName);
			if(iColumn != -1)
			{
				SetValue(iColumn, objVal);
				return;
			}
			
			throw new IndexOutOfRangeException("Invalid column name: " + strColName);
		}

		public byte[] GetBytes(string strColName)
		{
			// The null check comes first so that a null column throws instead of producing an
			// empty or undefined buffer.
			if(IsNull(strColName))
				throw new SqlNullValueException("NULL column: " + strColName);

			int iSize = GetColumnSize(strColName);
			// The buffer is exactly the current data length, so variable-length values come back
			// without padding.
			byte[] data = new byte[iSize];

			SqlCeApi.GetColumnValueN(m_pRowset, strColName, data, iSize);
			return data;
		}

		public byte[] GetBytes(int iColumn)
		{
			if(IsNull(iColumn))
				throw new SqlNullValueException("NULL column: " + iColumn);

			int iSize = GetColumnSize(iColumn);
			byte[] data = new byte[iSize];

			SqlCeApi.GetColumnValueI(m_pRowset, iColumn, data, iSize);
			return data;
		}
		
		#region Get Value
		public object GetValue(int iColumn)
		{
			object val = null;

			// Null columns return DBNull.Value, never null, so callers can tell a database null
			// from an unmapped type.
			if(IsNull(iColumn))
				val = DBNull.Value;
			else
			{
                int nColumn = (HasBookmark)?0:1;
				SqlCeColumn rcCol = m_arrCol[iColumn - nColumn];
				OleDbType type = rcCol.Type.OleDbType;
				
				// For WSTR this length is used as the byte count to decode, so only the reported
				// length is turned into text, not the whole buffer.
				int iLen = SqlCeApi.GetColumnLenI(m_pRowset, iColumn);
				byte[] data = GetBytes(iColumn);

				// converts data to types
				// .NET uses/C# recognizes when using generics (from 2.0)
				// CompactFramework does not
				switch(type)
				{
					case OleDbType.WSTR:
						val = Encoding.Unicode.GetString(data, 0, iLen);
						break;

					case OleDbType.BOOL:
						// A boolean is stored as a 16-bit value, and any nonzero value reads as
						// true.
						val = (BitConverter.ToInt16(data,0) != 0);
						break;

					case OleDbType.UI1:
						val = data[0];
						break;

					case OleDbType.I2:
						val = BitConverter.ToInt16(data, 0);
						break;

					case OleDbType.I4:
						val = BitConverter.ToInt32(data,0);
						break;

					case OleDbType.I8:
						val = BitConverter.ToInt64(data,0);
						break;

					case OleDbType.R4:
						val = BitConverter.ToSingle(data,0);
						break;

					case OleDbType.R8:
						val = BitConverter.ToDouble(data,0);
						break;

					case OleDbType.CY:
						// Currency is a 64-bit integer scaled by 10000. A raw value of 123450
						// becomes 12.345.
						val = (double)BitConverter.ToInt64(data,0)/10000;
						break;

					case OleDbType.NUMERIC:
						// NUMERIC layout: byte 0 is the precision, byte 1 the scale, byte 2 the
						// sign (1 means positive), then four 32-bit words at offsets 3, 7, 11 and
						// 15. Value converts the result to decimal, which throws OverflowException
						// if it does not fit.
						val = new SqlDecimal(
							data[0],
							data[1],
							data[2] == 1 ? true : false,
							BitConverter.ToInt32(data, 3),
							BitConverter.ToInt32(data, 7),
							BitConverter.ToInt32(data, 11),
							BitConverter.ToInt32(data, 15)).Value;
						break;

					case OleDbType.BYTES:
						val = data;
						break;

					case OleDbType.DBTIMESTAMP:
						// Six 16-bit fields in order: year, month, day, hour, minute, second.
						// Bytes after offset 11 are not read, so any fraction is dropped.
						val = new DateTime(
							BitConverter.ToInt16(data,0), 
							BitConverter.ToInt16(data,2),
							BitConverter.ToInt16(data,4),
							BitConverter.ToInt16(data,6),
							BitConverter.ToInt16(data,8),
							BitConverter.ToInt16(data,10));
						break;
						
					// Any type not handled in this switch leaves val as null rather than DBNull.
					case OleDbType.GUID:
						val = new Guid(data);
						break;
				}
			}

			return val;
		}

		public object GetObject(int iColumn)
		{
			return GetValue(iColumn);
		}

		// GetValue using string column name
		public object GetObject(string strColumn)
		{
			// Resolves the name to an ordinal first, so GetValue applies the same bookmark offset
			// as any ordinal call.
			int iCol = GetColumnIndex(strColumn);
			if(iCol != -1)
				return GetValue(iCol);

			throw new IndexOutOfRangeException("Invalid column name: "+ strColumn);
		}

		// Gets the values in all columns
		public int GetValues(object[] values)
		{
			int iMax = values.Length;
			int iCol;
			int nRetVal = 0;
			
			// Fills as many entries as both the array and the column count allow. A 3-slot array
			// against 5 columns fills 3 and returns 3. Entry iCol is the column at position iCol
			// of Columns, whose ordinal is one more when there is no bookmark.
			int nColumn = (HasBookmark)? 0 : 1;
			for(iCol = 0; iCol < iMax && iCol < m_rowsetInfo.nColumns; iCol++)
			{
                values[iCol] = GetValue(iCol + nColumn);
				nRetVal++;
			}

			return nRetVal;
		}
        #endregion

		#region Get Typed

		/// <summary>
		/// GetBytes throws SqlNullValueException on a null column, and the Guid constructor needs
		/// exactly 16 bytes.
		/// </summary>
		public Guid GetGuid(int iColumn)
		{
			byte[] data = GetBytes(iColumn);
			return new Guid(data);
		}
		public Guid GetGuid(string strColumn)
		{
			byte[] data = GetBytes(strColumn);
			return new Guid(data);
		}

		public string GetString(int iColumn)
		{
			byte[] blob = GetBytes(iColumn);
			// Decodes the whole buffer as UTF-16. GetValue, by contrast, decodes only the length
			// reported by GetColumnLenI.
			return Encoding.Unicode.GetString(blob, 0, blob.Length);
		}

		public string GetString(string strColName)
		{
			byte[] blob = GetBytes(strColName);

			return Encoding.Unicode.GetString(blob, 0, blob.Length);
		}

		public string GetAsString(int iColumn)
		{
			// The only string getter that turns a null column into an empty string instead of
			// throwing.
			if(IsNull(iColumn))
				return "";

			byte[] blob = GetBytes(iColumn);
			return Encoding.Unicode.GetString(blob, 0, blob.Length);
		}

		public string GetAsString(string strColName)
		{
			if(IsNull(strColName))
				return "";

			byte[] blob = GetBytes(strColName);

			return Encoding.Unicode.GetString(blob, 0, blob.Length);
		}

		/// <summary>
		/// The typed numeric getters all follow the same steps: map the ordinal to a position, read
		/// the raw bytes, switch on the declared type. A type not listed throws
		/// InvalidCastException, but only after the bytes have been read, so a null column throws
		/// SqlNullValueException first.
		/// </summary>
		public long GetInt64(int iColumn)
		{
			// comments in 'Get' functions indicate whether converstion
			// is done through an unsafe cast or value conversion

            int nColumn = (HasBookmark)? 0 : 1;
			SqlCeColumn rcCol = m_arrCol[iColumn - nColumn];
			OleDbType type = rcCol.Type.OleDbType;
			byte[] data = GetBytes(iColumn);

			switch(type)
			{
				case OleDbType.I4:
					return BitConverter.ToInt32(data, 0);	// conversion
				case OleDbType.I2:
					return BitConverter.ToInt16(data, 0);	// conversion
				case OleDbType.UI1:
					return data[0];							// cast
				case OleDbType.I8:
					return BitConverter.ToInt64(data,0);	// cast
			}
			
			throw new InvalidCastException("Cannot convert data type to Int64");
	 
		}

		/// <summary>
		/// No -1 check here: an unknown name reaches GetInt64 as ordinal -1.
		/// </summary>
		public long GetInt64(string strColName)
		{
			int iColumn = GetColumnIndex(strColName);
			return GetInt64(iColumn);
		}

		public int GetInt32(int iColumn)
		{
			// comments in 'Get' functions indicate whether converstion
			// is done through an unsafe cast or value conversion

            int nColumn = (HasBookmark)? 0 : 1;
			SqlCeColumn rcCol = m_arrCol[iColumn - nColumn];
			OleDbType type = rcCol.Type.OleDbType;
			byte[] data = GetBytes(iColumn);

			switch(type)
			{
				case OleDbType.I8:
					// The cast is unchecked by default in C#, so the high 32 bits are dropped.
					// 4294967301 (2^32 + 5) becomes 5.
					return (int)BitConverter.ToInt64(data, 0);	// conversion
				case OleDbType.I4:
				case OleDbType.UI4:
					return BitConverter.ToInt32(data, 0);		// cast
				case OleDbType.I2:
				case OleDbType.UI2:
					return BitConverter.ToInt16(data, 0);		// conversion
				case OleDbType.UI1:
					return data[0];								// cast
			}

			throw new InvalidCastException("Cannot convert data type to Int32");
		}

		public uint GetUInt32(int iColumn)
		{
			// comments in 'Get' functions indicate whether converstion
			// is done through an unsafe cast or value conversion

            int nColumn = (HasBookmark)? 0 : 1;
			SqlCeColumn rcCol = m_arrCol[iColumn - nColumn];
			OleDbType type = rcCol.Type.OleDbType;
			byte[] data = GetBytes(iColumn);

			switch(type)
			{
				case OleDbType.I8:
					// Unchecked: a negative I8 value wraps around, so -1 becomes 4294967295.
					return (uint)BitConverter.ToInt64(data, 0);	// conversion
				case OleDbType.UI4:
					return BitConverter.ToUInt32(data, 0);		// cast
				case OleDbType.I4:
					// Reads the same four bytes as unsigned, so a stored -1 comes back as
					// 4294967295.
					return BitConverter.ToUInt32(data, 0);	// conversion
				case OleDbType.I2:
					// Reads the two bytes as unsigned. A stored -1 comes back as 65535, not
					// 4294967295.
					return BitConverter.ToUInt16(data, 0);		// conversion
				case OleDbType.UI1:
					return data[0];								// cast
			}

			throw new InvalidCastException("Cannot convert data type to UInt32");
		}

		public int GetInt32(string strColName)
		{
			int iColumn = GetColumnIndex(strColName);
			return GetInt32(iColumn);
		}

		public short GetInt16(int iColumn)
		{
			// comments in 'Get' functions indicate whether converstion
			// is done through an unsafe cast or value conversion

            int nColumn = (HasBookmark)? 0 : 1;
			SqlCeColumn rcCol = m_arrCol[iColumn - nColumn];
			OleDbType type = rcCol.Type.OleDbType;
			byte[] data = GetBytes(iColumn);

			switch(type)
			{
				case OleDbType.I4:
					// Keeps only the low 16 bits. 70000 becomes 4464.
					return (short) BitConverter.ToInt32(data, 0);	// cast
				case OleDbType.I2:
					return BitConverter.ToInt16(data, 0);			// cast
				case OleDbType.UI1:
					return data[0];									// cast
				case OleDbType.I8:
					return (short)BitConverter.ToInt64(data,0);		// conversion
			}
		
			throw new InvalidCastException("Cannot convert data type to Int16");
		}

		public ushort GetUInt16(int iColumn)
		{
			// comments in 'Get' functions indicate whether converstion
			// is done through an unsafe cast or value conversion

            int nColumn = (HasBookmark)? 0 : 1;
			SqlCeColumn rcCol = m_arrCol[iColumn - nColumn];
			OleDbType type = rcCol.Type.OleDbType;
			byte[] data = GetBytes(iColumn);

			switch(type)
			{
				case OleDbType.I8:
					return (ushort)BitConverter.ToInt64(data, 0);	// conversion
				case OleDbType.I4:
					return (ushort)BitConverter.ToInt32(data, 0);	// conversion
				case OleDbType.UI2:
					return BitConverter.ToUInt16(data, 0);			// conversion
				case OleDbType.I2:
					// Reinterprets the bits, so -1 becomes 65535.
					return (ushort)BitConverter.ToInt16(data, 0);	// cast
				case OleDbType.UI1:
					return data[0];									// cast
			}
		
			throw new InvalidCastException("Cannot convert data type to Int16");
		}

		public short GetInt16(string strColName)
		{
			int iColumn = GetColumnIndex(strColName);
			return GetInt16(iColumn);
		}

		public decimal GetDecimal(int iColumn)
		{
			// comments in 'Get' functions indicate whether converstion
			// is done through an unsafe cast or value conversion

			// this method caused desktop exception
			// added checks for all types
			// so should temporarily work (as long as
			// all conversions are safe)

            int nColumn = (HasBookmark)? 0 : 1;
			SqlCeColumn rcCol = m_arrCol[iColumn - nColumn];
			OleDbType type = rcCol.Type.OleDbType;
			byte[] data = GetBytes(iColumn);

			switch(type)
			{
				// OLE DB DECIMAL layout: byte 2 is the scale, byte 3 the sign (nonzero means
				// negative), the high 32 bits sit at offset 4, and the low and middle words at
				// offsets 8 and 12, which is why the decimal arguments run lo, mid, hi.
				case OleDbType.DECIMAL:
					return new decimal(
						BitConverter.ToInt32(data,8), 
						BitConverter.ToInt32(data,12),
						BitConverter.ToInt32(data,4),
						(data[3] != 0),
						data[2]);
				case OleDbType.NUMERIC:
					return new SqlDecimal(
						data[0],	 // precision
						data[1],	 // scale
						data[2]==1, // sign
						BitConverter.ToInt32(data, 3),
						BitConverter.ToInt32(data, 7),
						BitConverter.ToInt32(data, 11),
						BitConverter.ToInt32(data, 15)).Value;
				case OleDbType.I8:
					return (decimal)BitConverter.ToInt64(data,0);	// cast
				case OleDbType.I4:
					return (decimal)BitConverter.ToInt32(data,0);	// cast
				case OleDbType.I2:
					return (decimal)BitConverter.ToInt16(data,0);	// cast
				case OleDbType.R8:
					// The explicit double-to-decimal conversion throws OverflowException for NaN,
					// infinity or values outside the decimal range.
					return (decimal)BitConverter.ToDouble(data,0);	// conversion
				case OleDbType.R4:
					return (decimal)BitConverter.ToSingle(data,0);	// conversion
			}

			throw new InvalidCastException("Cannot convert data type to Decimal.");
		}

		public decimal GetDecimal(string strColName)
		{
			int iColumn = GetColumnIndex(strColName);
			return GetDecimal(iColumn);
		}

		public char GetChar(int iColumn)
		{
			// Decodes only the first two bytes, which is one UTF-16 code unit, so the buffer must
			// hold at least two bytes.
			char[] aChar = Encoding.Unicode.GetChars(GetBytes(iColumn), 0, 2);
			return aChar[0];
		}

		public char GetChar(string strColName)
		{
			char[] aChar = Encoding.Unicode.GetChars(GetBytes(strColName), 0, 2);
			return aChar[0];
		}

		public byte GetByte(int iColumn)
		{
			byte[] data = GetBytes(iColumn);
			return data[0];
		}

		public byte GetByte(string strColName)
		{
			byte[] data = GetBytes(strColName);
			return data[0];
		}

		public bool GetBoolean(int iColumn)
		{
			// Same 16-bit rule as the BOOL case in GetValue.
			return BitConverter.ToInt16(GetBytes(iColumn), 0) != 0;
		}

		public bool GetBoolean(string strColName)
		{
			return BitConverter.ToInt16(GetBytes(strColName), 0) != 0;
		}
        
		public float GetSingle(int iColumn)
		{
			// comments in 'Get' functions indicate whether converstion
			// is done through an unsafe cast or value conversion

            int nColumn = (HasBookmark)? 0 : 1;
			SqlCeColumn rcCol = m_arrCol[iColumn - nColumn];
			OleDbType type = rcCol.Type.OleDbType;
			byte[] data = GetBytes(iColumn);

			switch(type)
			{
				case OleDbType.CY:
					// Same currency scaling as GetValue. A raw value of 25000 gives 2.5f.
					return (float)BitConverter.ToInt64(data, 0)/10000f;
				case OleDbType.R4:
					return BitConverter.ToSingle(data, 0);			// cast
				case OleDbType.R8:
                    return (float)BitConverter.ToDouble(data, 0);	// conversion
				case OleDbType.I2:
					return BitConverter.ToInt16(data, 0);			// conversion
				case OleDbType.I4:
					return BitConverter.ToInt32(data,0);			// conversion
				case OleDbType.I8:
					return BitConverter.ToInt64(data,0);			// conversion
			}

			throw new InvalidCastException("Cannot convert data type to Single.");
		}

		public double GetDouble(int iColumn)
		{
			// comments in 'Get' functions indicate whether converstion
			// is done through an unsafe cast or value conversion

			int nColumn = (HasBookmark)? 0 : 1;
			SqlCeColumn rcCol = m_arrCol[iColumn - nColumn];
			OleDbType type = rcCol.Type.OleDbType;
			byte[] data = GetBytes(iColumn);

			switch(type)
			{
				case OleDbType.CY:
					return (double)BitConverter.ToInt64(data, 0)/10000;
				case OleDbType.R8:
					return BitConverter.ToDouble(data, 0);	// cast
				case OleDbType.R4:
                    return BitConverter.ToSingle(data, 0);	// cast
				case OleDbType.I2:
					return BitConverter.ToInt16(data, 0);	// conversion
				case OleDbType.I4:
					return BitConverter.ToInt32(data,0);	// conversion
				case OleDbType.I8:
					return BitConverter.ToInt64(data,0);	// conversion
			}

			throw new InvalidCastException("Cannot convert data type to double.");
		}

		public DateTime GetDateTime(int iColumn)
		{
			// comments in 'Get' functions indicate whether converstion
			// is done through an unsafe cast or value conversion

            int nColumn = (HasBookmark)? 0 : 1;
			SqlCeColumn rcCol = m_arrCol[iColumn - nColumn];
			OleDbType type = rcCol.Type.OleDbType;
			byte[] data = GetBytes(iColumn);

			switch(type)
			{
				// Three 16-bit fields: year, month and day.
				case OleDbType.DBDATE:
					return new DateTime(
						BitConverter.ToInt16(data,0), 
						BitConverter.ToInt16(data,2),
						BitConverter.ToInt16(data,4));
				case OleDbType.DBTIME:
					// A time of day takes the date SQL Server gives a time alone, 1 January 1900.
					return new DateTime(
						1900, 1, 1,
						BitConverter.ToInt16(data,0),
						BitConverter.ToInt16(data,2),
						BitConverter.ToInt16(data,4));
				case OleDbType.DBTIMESTAMP:
					return new DateTime(
						BitConverter.ToInt16(data,0), 
						BitConverter.ToInt16(data,2),
						BitConverter.ToInt16(data,4),
						BitConverter.ToInt16(data,6),
						BitConverter.ToInt16(data,8),
						BitConverter.ToInt16(data,10));
			}

			throw new InvalidCastException("Cannot convert data type to DateTime.");
		}

		public SqlDateTime GetSqlDateTime(int iColumn)
		{
			// comments in 'Get' functions indicate whether converstion
			// is done through an unsafe cast or value conversion

            int nColumn = (HasBookmark)? 0 : 1;
			SqlCeColumn rcCol = m_arrCol[iColumn - nColumn];
			OleDbType type = rcCol.Type.OleDbType;
			byte[] data = GetBytes(iColumn);

			switch(type)
			{
				case OleDbType.DBDATE:
					return new SqlDateTime(
						BitConverter.ToInt16(data,0), 
						BitConverter.ToInt16(data,2),
						BitConverter.ToInt16(data,4));
				// Uses the same 1 January 1900 date as GetDateTime. SqlDateTime rejects years
				// before 1753 with an exception, so DBDATE and DBTIMESTAMP values that early fail
				// here but pass in GetDateTime.
				case OleDbType.DBTIME:
					return new SqlDateTime(
						1900, 1, 1,
						BitConverter.ToInt16(data,0),
						BitConverter.ToInt16(data,2),
						BitConverter.ToInt16(data,4));
				case OleDbType.DBTIMESTAMP:
					return new SqlDateTime(
						BitConverter.ToInt16(data,0), 
						BitConverter.ToInt16(data,2),
						BitConverter.ToInt16(data,4),
						BitConverter.ToInt16(data,6),
						BitConverter.ToInt16(data,8),
						BitConverter.ToInt16(data,10));
			}
		
			throw new InvalidCastException("Cannot convert data type to SqlDateTime.");
		}

		public SqlBinary GetSqlBinary(int iColumn)
		{
			// Returns SqlBinary.Null instead of letting GetBytes throw on a null column.
			if (IsNull(iColumn))
				return SqlBinary.Null;

			return new SqlBinary(GetBytes(iColumn));
		}

		public SqlBinary GetSqlBinary(string strColName)
		{
			if (IsNull(strColName))
				return SqlBinary.Null;

			return new SqlBinary(GetBytes(strColName));
		}
		#endregion

		#region Write methods
		
		/// <summary>
		/// Only table rowsets are allowed. The native result of TableIgnore is returned as is.
		/// </summary>
		public bool PrepareRow()
		{
			if(m_rowsetInfo.nType != 0)
				throw new InvalidOperationException("Cannot insert row: Read-only rowset.");
	
			return SqlCeApi.TableIgnore(m_pRowset);
		}

		// preserves identity seed and increment
		// only ever needed via compact edition import wizard
		public bool AlterIdentity(string strTable, string strColumn, int nSeed, int nIncrement)
		{
			Pipe pipe = m_db.GetPipe();

			// The pipe is fetched before this check, so a command rowset still fetches the pipe
			// and then throws.
			if(m_rowsetInfo.nType != 0)
				throw new InvalidOperationException("Cannot alter identity on a command rowset.");

			ALTERIDENTITY idinfo;
			// The native call receives this rowset's index and type together with the target
			// table, column, seed and increment, not the rowset pointer.
			idinfo.iIndex = m_rowsetInfo.iIndex;
			idinfo.nType = m_rowsetInfo.nType;
			idinfo.strTableName = strTable;
			idinfo.strColumnName = strColumn;
			idinfo.nSeed = nSeed;
			idinfo.nIncr = nIncrement;

			return SqlCeApi.TableSetIdentity(pipe.PipePtr, ref idinfo);
		}

		public bool Insert()
		{
			Pipe pipe = m_db.GetPipe();

			if(m_rowsetInfo.nType != 0)
				throw new InvalidOperationException("Cannot insert row: Read-only rowset.");
			
			// The ReportError mode goes along as an int, and the native bool result is returned
			// without throwing.
			return SqlCeApi.TableInsert(pipe.PipePtr, m_pRowset, (int)m_reportError);
		}

		public bool Update()
		{
			Pipe pipe = m_db.GetPipe();

			if(m_rowsetInfo.nType != 0)
				throw new InvalidOperationException("Cannot update row: Read-only rowset.");
			
			return SqlCeApi.TableUpdate(pipe.PipePtr, m_pRowset, (int)m_reportError);
		}

		public bool Delete()
		{
			Pipe pipe = m_db.GetPipe();

			if(m_rowsetInfo.nType != 0)
				throw new InvalidOperationException("Cannot delete row: Read-only rowset.");
			
			// Unlike Insert and Update, no ReportError mode is passed.
			return SqlCeApi.TableDelete(pipe.PipePtr, m_pRowset);
		}

		#endregion

		#region Index methods

		public bool Seek(DbSeekOptions dbSeekOptions, object[] index)
		{
			Pipe pipe = m_db.GetPipe();

			if(m_pRowset == IntPtr.Zero)
				throw new InvalidOperationException("Rowset not open on Seek.");
			
			if(IsCommand)
				throw new InvalidOperationException("Cannot Seek on a command result.");
			
			int iCol;
			int result;
			// Key value iCol is converted using the type of index column iCol, so the values must
			// follow the index column order.
			for(iCol = 0; iCol < index.Length; iCol++)
			{
				// A null key value sets a null seek status through a call that takes no column
				// position.
				if(index[iCol] == null || index[iCol] == DBNull.Value)
				{
					result = SqlCeApi.SetSeekStatusI(m_pRowset, (uint)ColumnStatus.IsNull);
				}
				else
				{
					byte[] data = SqlCeConvert.GetBytes(index[iCol], m_arrIdx[iCol].Type.OleDbType);
					result = SqlCeApi.SetSeekValueI(m_pRowset, iCol, data, data.Length);
				}

				// A zero native result stops the loop at the first bad key, before Seek is sent.
				if(result == 0)
					throw new InvalidOperationException("Invalid seek column: " + iCol.ToString());
			}

			result = SqlCeApi.Seek(pipe.PipePtr, m_pRowset, (uint)dbSeekOptions);
			// Only a native result of 1 counts as a successful seek. Every other value returns
			// false.
			return result == 1;
		}

		#endregion

		#region DataGrid Methods

		//Copied from Compact Framework

		private DataGridTextBoxColumn TextColumn(int iCol)
		{
			DataGridTextBoxColumn gtbc = new DataGridTextBoxColumn();
			// MappingName must equal the DataTable column name for the grid to bind.
			// BuildDataTable uses the same names from m_arrCol.
			gtbc.MappingName = m_arrCol[iCol].Name;
			gtbc.HeaderText = m_arrCol[iCol].Name;
			gtbc.Alignment = HorizontalAlignment.Left;

			return gtbc;
		}
		private DataGridTextBoxColumn NumericColumn(int iCol)
		{
			// By default, all number types will map to a column this type
			DataGridTextBoxColumn gtbc = new DataGridTextBoxColumn();
			gtbc.MappingName = m_arrCol[iCol].Name;
			gtbc.HeaderText = m_arrCol[iCol].Name;
			gtbc.Alignment = HorizontalAlignment.Right;

			return gtbc;
		}
		private DataGridTextBoxColumn CurrencyColumn(int iCol)
		{
			DataGridTextBoxColumn gtbc = NumericColumn(iCol);
			// "C" is the standard .NET currency format string, used for CY columns.
			gtbc.Format = "C";
			return gtbc;
		}
		private DataGridTextBoxColumn DateTimeColumn(int iCol)
		{
			DataGridTextBoxColumn gtbc = TextColumn(iCol);
			// "g" is the standard general short date/time format, used for DBTIMESTAMP columns.
			gtbc.Format = "g";
			return gtbc;
		}
		private DataGridBoolColumn BoolColumn(int iCol)
		{
			DataGridBoolColumn gbc = new DataGridBoolColumn();
			gbc.MappingName = m_arrCol[iCol].Name;
			gbc.HeaderText = m_arrCol[iCol].Name;
			gbc.Alignment = HorizontalAlignment.Center;
			
			return gbc;
		}
		
		public DataGridTableStyle DataGridTableStyle(string strName)
		{
			DataGridTableStyle dgts = new DataGridTableStyle();
            
			int iCol;
			int iMax = m_arrCol.Count;

			dgts.MappingName = strName;

			// Starts at position 1, so the first entry of m_arrCol gets no style whether or not it
			// is a bookmark.
			for(iCol = 1; iCol < iMax; iCol++)
			{
				switch(m_arrCol[iCol].Type.OleDbType)
				{
					// These types, and any type not listed, add no column style, so the grid does
					// not show them through this table style.
					case OleDbType.BSTR:
					case OleDbType.DATE:
					case OleDbType.STR:
					case OleDbType.ERROR:
					case OleDbType.IDISPATCH:
						break;

					case OleDbType.WSTR:
						dgts.GridColumnStyles.Add(TextColumn(iCol));
						break;

					case OleDbType.I4:
					case OleDbType.I2:
						dgts.GridColumnStyles.Add(NumericColumn(iCol));
						break;

					case OleDbType.BOOL:
						dgts.GridColumnStyles.Add(BoolColumn(iCol));
						break;

					case OleDbType.DBTIMESTAMP:
						dgts.GridColumnStyles.Add(DateTimeColumn(iCol));
						break;
						
					case OleDbType.CY:
						dgts.GridColumnStyles.Add(CurrencyColumn(iCol));
						break;

					case OleDbType.R8:
					case OleDbType.R4:
						dgts.GridColumnStyles.Add(NumericColumn(iCol));
						break;

					case OleDbType.BYTES:
						dgts.GridColumnStyles.Add(TextColumn(iCol));
						break;
				}
			}
			return dgts;
		}
		#endregion

		#region Populate DataTable methods
		/// <summary>
		/// A closed rowset returns an empty table with only its name set.
		/// </summary>
		public DataTable BuildDataTable(string strName)
		{
			DataTable dtRetVal = new DataTable(strName);

			if(IsOpen)
			{
				int iCol;
				// Iterates nColumns, the same count LoadColumnInfo put into m_arrCol.
				int iMax = m_rowsetInfo.nColumns;

				for(iCol = 0; iCol < iMax; iCol++)
				{
					SqlCeColumn rcCol = m_arrCol[iCol];

					if(iCol == 0 && HasBookmark)
						rcCol.Name = "*";

					string colName = rcCol.Name;
	
					switch(rcCol.Type.OleDbType)
					{
						case OleDbType.WSTR:
							dtRetVal.Columns.Add(colName, typeof(string));
							break;
						case OleDbType.UI1:
							dtRetVal.Columns.Add(colName, typeof(byte));
							break;
						case OleDbType.UI2:
							dtRetVal.Columns.Add(colName, typeof(ushort));
							break;
						case OleDbType.I2:
							dtRetVal.Columns.Add(colName, typeof(short));
							break;
						case OleDbType.UI4:
							dtRetVal.Columns.Add(colName, typeof(uint));
							break;
						case OleDbType.I4:
							dtRetVal.Columns.Add(colName, typeof(int));
							break;
						case OleDbType.I8:
							dtRetVal.Columns.Add(colName, typeof(long));
							break;
						case OleDbType.BOOL:
							dtRetVal.Columns.Add(colName, typeof(bool));
							break;
						case OleDbType.DATE:
						case OleDbType.DBTIME:
						case OleDbType.DBTIMESTAMP:
							dtRetVal.Columns.Add(colName, typeof(DateTime));
							break;
						case OleDbType.NUMERIC:
							dtRetVal.Columns.Add(colName, typeof(decimal));
							break;
						case OleDbType.CY:
							dtRetVal.Columns.Add(colName, typeof(double));
							break;
						case OleDbType.R4:
							dtRetVal.Columns.Add(colName, typeof(float));
							break;
						case OleDbType.R8:
							dtRetVal.Columns.Add(colName, typeof(double));
							break;
						case OleDbType.BYTES:
							dtRetVal.Columns.Add(colName, typeof(byte[]));
							break;
						case OleDbType.GUID:
							dtRetVal.Columns.Add(colName, typeof(Guid));
							break;
						default:
							// Any type without a mapping throws, so BuildDataTable fails on a
							// rowset holding such a column.
							throw new InvalidOperationException("Failed to map type: " + rcCol.Type.OleDbType);
					}
				}
			}

			return dtRetVal;
		}

		/// <summary>
		/// Copies the current native row into a new DataRow. Values are read by ordinal and stored
		/// by position iCol, which keeps them aligned with the columns BuildDataTable created.
		/// </summary>
		private bool LoadDataRow(DataTable dt, int iRow, int nRowCount)
		{
			DataRow dr = dt.NewRow();
			
			int iCol;
			int iMax = m_arrCol.Count;
			
			for(iCol = 0; iCol < iMax; iCol++)
			{
				SqlCeColumn rcCol = m_arrCol[iCol];
				int iColumn = rcCol.Ordinal;
                
				// A null column is skipped, so its cell keeps DBNull from NewRow. DATE, DBDATE and
				// DBTIME cells also stay empty because the switch does not handle them.
				if(!IsNull(iColumn))
				{
					if(iCol == 0 && HasBookmark)
						rcCol.Name = "*";

					switch(rcCol.Type.OleDbType)
					{
						case OleDbType.WSTR:
							dr[iCol] = GetString(iColumn);
							break;
						case OleDbType.UI1:
							dr[iCol] = GetByte(iColumn);
							break;
						case OleDbType.UI2:
							dr[iCol] = GetUInt16(iColumn);
							break;
						case OleDbType.I2:
							dr[iCol] = GetInt16(iColumn);
							break;
						case OleDbType.UI4:
							dr[iCol] = GetUInt32(iColumn);
							break;
						case OleDbType.I4:
							dr[iCol] = GetInt32(iColumn);
							break;
						case OleDbType.I8:
							dr[iCol] = GetInt64(iColumn);
							break;
						case OleDbType.BOOL:
							dr[iCol] = GetBoolean(iColumn);
							break;
						case OleDbType.DBTIMESTAMP:
							dr[iCol] = GetDateTime(iColumn);
							break;
						case OleDbType.CY:
							dr[iCol] = GetDouble(iColumn);
							break;
						case OleDbType.NUMERIC:
							dr[iCol] = GetDecimal(iColumn);
							break;
						case OleDbType.R4:
							dr[iCol] = GetSingle(iColumn);
							break;
						case OleDbType.R8:
							dr[iCol] = GetDouble(iColumn);
							break;
						case OleDbType.BYTES:
							dr[iCol] = GetBytes(iColumn);
							break;
						case OleDbType.GUID:
							dr[iCol] = GetGuid(iColumn);
							break;
					}
				}
			}
			
			// The row is added before the event fires, so a handler already sees it in the table.
			dt.Rows.Add(dr);

			// fire RowLoaded event

			if(RowLoaded != null)
			{
				SqlCeRowLoadedEventArgs args = new SqlCeRowLoadedEventArgs(iRow, nRowCount);
				RowLoaded(this, args);
				
				// Return false if the SqlCeRowLoadedEventArgs.Cancel property was set to true
				if(args.Cancel == true)
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Fired by LoadDataRow with a row number and total, and once more with (0, 0) when a load
		/// finishes. Setting Cancel stops the two LoadDataTable overloads but not
		/// BulkLoadDataTable.
		/// </summary>
		public event SqlCeRowLoadedEventHandler RowLoaded = null;

		/// <summary>
		/// Fetches in batches of nBatchRows after MoveFirst. It returns true whenever the rowset is
		/// open, even if no rows exist or loading was cancelled.
		/// </summary>
		public bool LoadDataTable(DataTable dt, int nBatchRows)
		{
			bool bRetVal = false;

			if(IsOpen)
			{
				int iMax = m_arrCol.Count;

				int nRows = 0;
				// Stays 0 here, so handlers get 0 as the total for every row.
				int nRowCount = 0;

				bool bContinue = true;

				if(MoveFirst())
				{
					while(bContinue)
					{
						int iRow = 0;
						GetRows(nBatchRows);
						
						while(GetNextRow())
						{
							iRow++;
							// After a cancel, the && skips LoadDataRow while GetNextRow keeps
							// draining the rest of the fetched batch.
							bContinue = bContinue && LoadDataRow(dt, ++nRows, nRowCount);
						}

						// A short batch means the rows are used up. With nBatchRows 100 and 250
						// rows, the batches are 100, 100 and 50, and the third one ends the loop.
						// An exact multiple costs one extra empty fetch.
						bContinue = (bContinue && (iRow == nBatchRows));
					}
				}

				bRetVal = true;

				// The final (0, 0) event fires even after a cancel or when no rows were loaded.
				if(RowLoaded != null)
				{
					SqlCeRowLoadedEventArgs args = new SqlCeRowLoadedEventArgs(0, 0);
					RowLoaded(this, args);
				}
			}

			return bRetVal;
		}

		public bool LoadDataTable(DataTable dt)
		{
			bool bRetVal = false;

			if(IsOpen)
			{
				int nRows = 0;
				int nRowCount = 0;

				// Moves the cursor one row at a time with no batch fetch. LoadDataRow reads
				// whatever row is current after each move.
				for(bool bContinue = MoveFirst(); bContinue; bContinue = MoveNext())
				{
					if(!LoadDataRow(dt, ++nRows, nRowCount))
						break;
				}
				
				bRetVal = true;

				if(RowLoaded != null)
				{
					SqlCeRowLoadedEventArgs args = new SqlCeRowLoadedEventArgs(0, 0);
					RowLoaded(this, args);
				}
			}

			return bRetVal;
		}

		public bool BulkLoadDataTable(DataTable dt)
		{
			bool bRetVal = false;

			if(IsOpen)
			{
				int iMax = m_arrCol.Count;

				int nRows = 0;
				// Read before GetAllRows so that each RowLoaded event carries the total row count.
				int nRowCount = RowCount;

				GetAllRows();
				while(GetNextRow())
				{
					// The return value is ignored, so setting Cancel in a handler does not stop a
					// bulk load.
					LoadDataRow(dt, ++nRows, nRowCount);
				}

				bRetVal = true;

				if(RowLoaded != null)
				{
					SqlCeRowLoadedEventArgs args = new SqlCeRowLoadedEventArgs(0, 0);
					RowLoaded(this, args);
				}
			}

			return bRetVal;
		}

		public DataTable GetSchemaTable()
		{
			// get schema rowset pointer
			Pipe pipe = m_db.GetPipe();
			int nStatus = 0;
			// The schema rowset is wrapped in a second SqlCeRowset, which loads its own column
			// metadata and describes this rowset's columns one row each.
			IntPtr pRowset = SqlCeApi.GetSchemaRowset(pipe.PipePtr, m_pRowset, out nStatus);
			
			// encapsulate basic data (hresult, columns)
			SqlCeRowset rowsetSchema = new SqlCeRowset(m_db, pRowset);
			// Failure is judged by the wrapped rowset's HResult. The pointer itself is not checked
			// here, unlike in ColumnsRowset.
			if(rowsetSchema.HResult < 0)
				throw SqlCeException.FromDevice(pipe);

			// build datatable of column meta data from encapsulated rowset
            DataTable dt = rowsetSchema.BuildDataTable("");

			// load data
			rowsetSchema.LoadDataTable(dt);
            
			// close schema rowset
			rowsetSchema.Close();

			// return schema table
			return dt;
		}

		public void CopyColumn(int iColumn, SqlCeRowset rowsetTarget, int iColumnTarget)
		{
			// A zero native result is reported as an ArgumentException. The target rowset must
			// still be open, because its pointer is passed as is.
			int nSuccess = SqlCeApi.RowsetCopyColumnI(m_pRowset, iColumn, rowsetTarget.Ptr, iColumnTarget);
			if(nSuccess == 0)
				throw new ArgumentException("Invalid CopyColumn argument.");
		}

		/// <summary>
		/// Each read opens a new native schema rowset, which the caller owns and must Close or
		/// Dispose.
		/// </summary>
		public SqlCeRowset ColumnsRowset
		{
			get
			{
				// get schema rowset pointer
				Pipe pipe = m_db.GetPipe();
				int nStatus = 0;
				IntPtr pRowset = SqlCeApi.GetSchemaRowset(pipe.PipePtr, m_pRowset, out nStatus);

				// A null pointer throws with the native status, the number of pipe messages and
				// the code of the first message, which come from the pipe at that moment.
				if(pRowset == IntPtr.Zero)
				{
					StringBuilder msg = new StringBuilder(256);
					msg.Append("Error retrieving ColumnsRowset. ");
					msg.Append("Error value = ");
					msg.Append(nStatus.ToString());
					msg.Append(". Pipe contains ");
					msg.Append(pipe.MessageCount.ToString());
					msg.Append(" messages.");

					if(pipe.MessageCount > 0)
					{
						PipeMessage pm = pipe.GetMessage();
						msg.Append(" The first messages has code ");
						msg.Append(pm.Code.ToString());
					}

					throw new InvalidOperationException(msg.ToString());
				}

				// encapsulate basic data (hresult, columns)
				return new SqlCeRowset(m_db, pRowset);
			}
		}

		#endregion

        #region IDisposable Members

        public void Dispose()
        {
            // Implementation of IDisposable.Dispose
            Dispose(true);
            // The finalizer is suppressed because Close has already run, so the handle is not
            // released twice.
            GC.SuppressFinalize(this);
        }

        #endregion

	}
}
