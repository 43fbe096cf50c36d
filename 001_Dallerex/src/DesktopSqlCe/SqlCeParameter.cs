/*
 * A query parameter that holds a value, a size limit, precision, scale and a SqlCeColumnType that
 * records DbType and SqlDbType. GetBytes turns the value into the bytes sent to the native layer,
 * truncating strings and byte arrays to Size when Size is positive, and otherwise hands off to
 * SqlCeConvert.GetBytes using the type's OleDbType. Only input parameters are supported.
 */
using System;
using System.Data;
using System.Data.Common;
using Dallerex.Data;

namespace Dallerex.DesktopSqlCe
{
	#region SqlCeParameter class

	public class SqlCeParameter : DbParameter
	{
		private object m_objVal = null;
		private int m_nSize = 0;
		private byte m_nScale = 0;
		private byte m_nPrecision = 0;
		private bool m_bIsNullable = false;

		private String m_strName = "";
		private String m_strColumn = "";
		/// <summary>
		/// A new type object is made for each parameter; the SqlCeColumnType constructor replaces
		/// it with the caller's object, and later DbType or SqlDbType assignments change that
		/// shared object.
		/// </summary>
		private SqlCeColumnType m_type = new SqlCeColumnType();
		private DataRowVersion m_rowVersion = DataRowVersion.Default;

		public SqlCeParameter()
		{			
		}

		public SqlCeParameter(string strName, object objValue)
		{
			m_strName = strName;
			m_objVal = objValue;	
		}

		public SqlCeParameter(string strName, DbType dbType, string strColumn)
		{
			m_strName = strName;
			m_strColumn = strColumn;
			m_type.DbType = dbType;
		}

		public SqlCeParameter(string strName, SqlDbType sqlDbType)
		{
			m_strName = strName;
			m_type.SqlDbType = sqlDbType;
		}

		public SqlCeParameter(string strName, SqlDbType sqlDbType, int nSize)
		{
			m_strName = strName;
			m_nSize = nSize;
			m_type.SqlDbType = sqlDbType;
		}

		public SqlCeParameter(string strName, SqlDbType sqlDbType, int nSize, string strColumn)
		{
			m_strName = strName;
			m_strColumn = strColumn;
			m_nSize = nSize;
			m_type.SqlDbType = sqlDbType;
		}

		public SqlCeParameter(string strName, SqlCeColumnType colType, int nSize)
		{
			m_strName = strName;
			m_nSize = nSize;
			m_type = colType;
		}

        /// <summary>
        /// Converts parameter value to a byte array to pass to SqlCe device.
        ///	Restricts maximum size of data to column size-modifier.
        /// </summary>
		public byte[] GetBytes()
		{
			if(m_type.OleDbType == OleDbType.WSTR && m_nSize > 0)
			{					
				// The value must be a non-null string here. Size counts characters, so "abcdef"
				// with Size 4 becomes "abcd", which is 8 bytes in UTF-16.
				string str = (string)m_objVal;
				if(str.Length > m_nSize)
					str = str.Substring(0, m_nSize);
				return System.Text.Encoding.Unicode.GetBytes(str);
			}
			
			if(m_type.OleDbType == OleDbType.BYTES && m_nSize > 0)
			{
				byte[] cache = (byte[])m_objVal;
				// Arrays no longer than Size fall through to SqlCeConvert, which returns the same
				// array unchanged.
				if(cache.Length > m_nSize)
				{
					byte[] smaller = new byte[m_nSize];
					Buffer.BlockCopy(cache, 0, smaller, 0, m_nSize);
					return smaller;
				}
			}
			// Size 0 means no limit, so every type, including strings and byte arrays without a
			// size, is converted here.
			return Dallerex.DesktopSqlCe.SqlCeConvert.GetBytes(m_objVal, m_type.OleDbType);
		}

		public SqlCeColumnType SqlCeColumnType
		{
			get
			{
				return m_type;
			}
		}

		/// <summary>
		/// Reads and writes the same type object as DbType.
		/// </summary>
		public SqlDbType SqlDbType
		{
			get
			{
				return m_type.SqlDbType;
			}
			set
			{
				m_type.SqlDbType = value;
			}
		}

		public override void ResetDbType() 
		{
			throw new Exception("The method or operation is not implemented.");
		}

		public byte Precision
		{
			get
			{
				return m_nPrecision;
			}
			set
			{
				m_nPrecision = value;
			}
		}

		public byte Scale
		{
			get
			{
				return m_nScale;
			}
			set
			{
				m_nScale = value;
			}
		}

		public override int Size 
		{
			get
			{
				return m_nSize;
			}
			set
			{
				m_nSize = value;
			}
		}

		public override ParameterDirection Direction 
		{
			get
			{
				// Always Input; the setter accepts only Input and throws InvalidOperationException
				// for any other direction.
				return ParameterDirection.Input;
			}
			set
			{
				if(value != ParameterDirection.Input)
					throw new InvalidOperationException("Invalid ParameterDirection value.");
			}
		}

		public override DbType DbType 
		{
			get
			{
				return m_type.DbType;
			}
			set
			{
				m_type.DbType = value;
			}
		}

		public override object Value 
		{
			get
			{
				return m_objVal;
			}
			set
			{
				m_objVal = value;
			}
		}

		public override bool IsNullable 
		{
			get
			{
				return m_bIsNullable;
			}
			set
			{
				m_bIsNullable = value;
			}
		}

		public override DataRowVersion SourceVersion 
		{
			get
			{
				return m_rowVersion;
			}
			set
			{
				m_rowVersion = value;
			}
		}

		public override String ParameterName 
		{
			get
			{
				return m_strName;
			}
			set
			{
				m_strName = value;
			}
		}

		public override String SourceColumn 
		{
			get
			{
				return m_strColumn;
			}
			set
			{
				m_strColumn = value;
			}
		}

		public override bool SourceColumnNullMapping 
		{
			get
			{
				// Always false; the setter ignores its value.
				return false;
			}
			set
			{
			}
		}
	}

	#endregion
}
