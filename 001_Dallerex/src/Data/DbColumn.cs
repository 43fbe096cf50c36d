/*
 * Holds the description of one database column: name, schema, default text, type object,
 * precision, scale, size, ordinal, identity seed and increment, and one bit-flag word. Several
 * boolean properties are views onto single bits of that flag word, so assigning Flags directly
 * changes IsNullable, IsReadOnly, IsKey, IsFixedLength, IsLong and IsRowVersion at once. Identity
 * and IsIdentity both read and write the same field, as do RowGuid and IsRowGuid for reading. The
 * fields are protected, so a subclass can fill them without going through the properties.
 */
using System;
using Dallerex.DesktopSqlCe;

namespace Dallerex.Data
{
	public class DbColumn
	{
		protected string m_strSchema ="";
		protected string m_strName = "";
		protected string m_strDefault = "";
	
		/// <summary>
		/// Each column starts with its own new type object, so Type is not null unless a caller
		/// assigns null.
		/// </summary>
		protected DbColumnType m_type = new DbColumnType();

		/// <summary>
		/// Bit-flag word behind IsNullable, IsReadOnly, IsKey, IsFixedLength, IsLong and
		/// IsRowVersion; each of those properties tests or changes one bit of it.
		/// </summary>
		protected uint    m_dwFlags;
		protected bool    m_bIdentity;
		protected int     m_nSeed;
		protected int     m_nIncr;
		protected short   m_nPrecision;
		protected short   m_nScale;
		protected int     m_nSize;
		protected int     m_nOrdinal;
		protected bool    m_bPrimaryKey;
		protected bool    m_bRowGuid;	
		protected int     m_nUserInt;
		protected object  m_userData;

		public DbColumn()
		{
		}

		/// <summary>
		/// Only the name is set; schema and default stay empty strings and the flag word stays 0.
		/// </summary>
		public DbColumn(string strName)
		{
			m_strName = strName;
		}

		public string Name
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

		public string Schema
		{
			get
			{
				return m_strSchema;
			}
			set
			{
				m_strSchema = value;
			}
		}

		public string Default
		{
			get
			{
				return m_strDefault;
			}
			set
			{
				m_strDefault = value;
			}
		}

		public DbColumnType Type
		{
			get
			{
				return m_type;
			}
			set
			{
				m_type = value;
			}
		}

		public uint Flags
		{
			get
			{
				return m_dwFlags;
			}
			set
			{
				m_dwFlags = value;
			}
		}

		public bool Identity
		{
			get
			{
				return m_bIdentity;
			}
			set
			{
				m_bIdentity = value;
			}
		}

		/// <summary>
		/// Same field as Identity, so a change made through either property is seen through the
		/// other.
		/// </summary>
		public bool IsIdentity
		{
			get
			{
				return m_bIdentity;
			}
			set
			{
				m_bIdentity = value;
			}
		}

		public int Seed
		{
			get
			{
				return m_nSeed;
			}
			set
			{
				m_nSeed = value;
			}
		}

		public int Increment
		{
			get
			{
				return m_nIncr;
			}
			set
			{
				m_nIncr = value;
			}
		}

		public short Precision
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

		public short Scale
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

		public int Ordinal
		{
			get
			{
				return m_nOrdinal;
			}
			set
			{
				m_nOrdinal = value;
			}
		}

		public int Size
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

		/// <summary>
		/// Virtual, so a subclass can replace how this integer is stored or read.
		/// </summary>
		public virtual int UserInt
		{
			get
			{
				return m_nUserInt;
			}
			set
			{
				m_nUserInt = value;
			}
		}

		public bool IsNullable
		{
			get
			{
				return ((m_dwFlags & (uint)ColumnFlags.IsNullable) != 0);
			}
			set
			{
				// Sets or clears only the nullable bit and leaves every other bit as it was; with
				// the write bit alone set, assigning true gives write plus nullable, and assigning
				// false gives write alone again.
				if(value)
					m_dwFlags |= (uint)ColumnFlags.IsNullable;
				else
					m_dwFlags &= ~(uint)ColumnFlags.IsNullable;
			}
		}

		public bool IsReadOnly
		{
			get
			{
				// Read-only means the write bit is clear, so a new column whose flag word is still
				// 0 reports read-only; there is no setter, so change Flags instead.
				return ((m_dwFlags & (uint)ColumnFlags.DBCOLUMNFLAGS_WRITE) == 0);
			}
		}

		public bool IsKey
		{
			get
			{
				// No setter; the key bit can only be changed by assigning Flags.
				return ((m_dwFlags & (uint)ColumnFlags.IsKey) != 0);
			}
		}

		public bool IsFixedLength
		{
			get
			{
				return ((m_dwFlags & (uint)ColumnFlags.DBCOLUMNFLAGS_ISFIXEDLENGTH) != 0);
			}
			set
			{
				if(value)
					m_dwFlags |= (uint)ColumnFlags.DBCOLUMNFLAGS_ISFIXEDLENGTH ;
				else
					m_dwFlags &= ~(uint)ColumnFlags.DBCOLUMNFLAGS_ISFIXEDLENGTH ;
			}
		}

        public bool IsLong
        {
            get
            {
                return ((m_dwFlags & (uint)ColumnFlags.DBCOLUMNFLAGS_ISLONG) != 0);
            }
            set
            {
                if (value)
                    m_dwFlags |= (uint)ColumnFlags.DBCOLUMNFLAGS_ISLONG;
                else
                    m_dwFlags &= ~(uint)ColumnFlags.DBCOLUMNFLAGS_ISLONG;
            }
        }

        public bool IsRowVersion
        {
            get
            {
                return ((m_dwFlags & (uint)ColumnFlags.DBCOLUMNFLAGS_ISROWVER) != 0);
            }
            set
            {
                if (value)
                    m_dwFlags |= (uint)ColumnFlags.DBCOLUMNFLAGS_ISROWVER; 
                else
                    m_dwFlags &= ~(uint)ColumnFlags.DBCOLUMNFLAGS_ISROWVER;
            }
        }

		/// <summary>
		/// Neither this nor IsRowGuid has a setter, so the value only changes when a subclass
		/// writes the protected field.
		/// </summary>
		public bool RowGuid
		{
			get
			{
				return m_bRowGuid;
			}
		}

		public bool IsRowGuid
		{
			get
			{
				return m_bRowGuid;
			}
		}

		/// <summary>
		/// Holds whatever object a caller attaches; this class stores it without reading it.
		/// </summary>
		public object UserData
		{
			get
			{
				return m_userData;
			}
			set
			{
				m_userData = value;
			}
		}

	}
		
}
