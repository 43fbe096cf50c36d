/*
 * Stands in for a data reader when a command yields no result set. It holds only the record count
 * given to the constructor and an open flag. Read and NextResult always return false. Every field
 * accessor returns null, zero, false or a default value for any ordinal or name without checking
 * it, so no index raises an exception. Dispose does nothing, so IsClosed turns true only after
 * Close.
 */
using System;
using System.Data;

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// A stub used when the query produces no result set.
	/// </summary>
	internal class NullDataReader	:	IDataReader	
	{
		/// <summary>
		/// Set once by the constructor and returned unchanged by RecordsAffected.
		/// </summary>
		private int	m_nRecords;
		/// <summary>
		/// Starts true, so IsClosed reports false until Close runs; nothing sets it back to true.
		/// </summary>
		private bool m_bOpen = true;

		public NullDataReader(int nRecords) 
		{
			m_nRecords = nRecords;
		}

		#region IDataReader and base Implementation
		//
		// Query info 
		//
		public int  RecordsAffected 
		{		
			get 
			{ 
				return m_nRecords; 
			} 
		}
		public bool IsClosed 
		{	
			get 
			{ 
				return !m_bOpen; 
			} 
		}
 
		//
		// Movement 
		//
		public bool NextResult()
		{
			// no resultset
			return false;
		}
		public void Close()
		{ 
			m_bOpen = false; 
		}
		public bool Read()
		{
			// no resultset
			return false;
		}
		public int Depth	
		{ 
			get 
			{ 
				return 0;
			} 
		}
 
		//
		// Meta-info
		//
		public DataTable GetSchemaTable()
		{
			// Null rather than an empty table, so callers must test the result before reading
			// schema rows.
			return null;
		}

		public void Dispose() 
		{ 
			// no - op in this dummy reader...
		}

		//
		// Access to fields
		//
		public int GetInt32(int i)
		{
			return 0;
		}

		public object this[string name] 
		{ 
			get 
			{ 
				return null; 
			}	
		}
		/// <summary>
		/// Explicit, so the int indexer is reachable only through an IDataRecord or IDataReader
		/// reference, unlike the public string indexer.
		/// </summary>
		object IDataRecord.this[int i] 
		{ 
			get 
			{	
				return null; 
			} 
		}

		public object GetValue(int i)
		{
			return null;
		}

		public bool IsDBNull(int i)
		{
			return false;
		}
		public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
		{
			return 0;
		}

		public byte GetByte(int i)
		{
			return 0;
		}

		public Type GetFieldType(int i)
		{
			return null;
		}

		public decimal GetDecimal(int i)
		{
			return 0;
		}

		public int GetValues(object[] values)
		{
			return 0;
		}

		public string GetName(int i)
		{
			return null;
		}

		public int FieldCount 
		{ 
			get 
			{ 
				return 0;
			} 
		}

		public long GetInt64(int i)
		{
			return 0;
		}

		public double GetDouble(int i)
		{
			return 0;
		}

		public bool GetBoolean(int i)
		{
			return false;
		}	

		public Guid GetGuid(int i)
		{
			// new Guid() is the all-zero value, equal to Guid.Empty.
			return new Guid();
		}

		public DateTime GetDateTime(int i)
		{
			return new DateTime();
		}
		
		public int GetOrdinal (string name)
		{
			return 0;
		}

		public string GetDataTypeName(int i) 
		{
			return null;
		}

		public float GetFloat(int i)
		{
			return 0;
		}

		public IDataReader GetData(int i)
		{
			return null;
		}

		public long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length)
		{
			return 0;
		}

		public String GetString(int i)
		{
			return null;
		}

		public char GetChar(int i)
		{
			return '\0';
		}

		public Int16 GetInt16(int i)
		{
			return 0;
		}
		#endregion
	}
}
