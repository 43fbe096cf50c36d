using System;
using System.Text;
using Dallerex.Data;

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Encapsulates SqlCe Column specific information and functions.
	/// This class inherits from generic Dallerex.Data.DbColumn.
	/// </summary>
	public class SqlCeColumn : DbColumn
	{
		private SqlCeTable	m_table = null;
		private int			m_nTag = 0;

		/// <summary>
		/// Contruct a SqlCeColumn.
		/// </summary>
		public SqlCeColumn()
		{}

		/// <summary>
		/// Contruct a SqlCe Column with given name.
		/// </summary>
		public SqlCeColumn(string strName)
		   : base(strName)
		{}

		/// <summary>
		/// Contruct a copy of SqlCeColumn.
		/// </summary>
		public SqlCeColumn(SqlCeColumn column)
		{
			// Schema, Tag, UserInt and UserData are not copied and keep their defaults.
			m_table = column.Table;
			m_strName = column.Name;
			m_strDefault = column.Default;
			
			m_dwFlags = column.Flags;
			m_nSize = column.Size;
			m_nOrdinal = column.Ordinal;
			m_nPrecision = column.Precision;
			m_nScale = column.Scale;
			m_bPrimaryKey = column.PrimaryKey;

			m_bIdentity = column.Identity;
			m_nSeed = column.Seed;
			m_nIncr = column.Increment;
			
			m_bRowGuid = column.RowGuid;
			m_type = column.Type;
		}

		/// <summary>
		/// Contruct a SqlCeColumn from raw column data.
		/// </summary>
		public SqlCeColumn(byte[] data, int iIndex)
		{
			// Reads one fixed-layout record of at least 552 bytes. Name and default are 256 bytes
			// (128 UTF-16 chars) each, at offsets 0 and 258. The type is a 16-bit value at 516,
			// flags at 520, then the remaining fields up to the row-guid int at 548. Offsets 256,
			// 518 and 538 are skipped. NULs are trimmed from both ends.
			m_strName = Encoding.Unicode.GetString(data, iIndex, 256).Trim(new char[]{(char)0});
			m_strDefault = Encoding.Unicode.GetString(data, iIndex + 258, 256).Trim(new char[]{(char)0});
			short nType = BitConverter.ToInt16(data, iIndex + 516);
			m_dwFlags = BitConverter.ToUInt32(data, iIndex + 520);
			m_nSize = BitConverter.ToInt32(data, iIndex + 524);
			m_nOrdinal = BitConverter.ToInt32(data, iIndex + 528);
			m_nPrecision = BitConverter.ToInt16(data, iIndex + 532);
			m_nScale = BitConverter.ToInt16(data, iIndex + 534);
			m_bIdentity = (BitConverter.ToInt16(data, iIndex + 536) != 0);
			m_nSeed = BitConverter.ToInt32(data, iIndex + 540);
			m_nIncr = BitConverter.ToInt32(data, iIndex + 544);
			m_bRowGuid = (BitConverter.ToInt32(data, iIndex + 548) != 0);
			
			bool bIsFixedLen = ((m_dwFlags & (uint)ColumnFlags.DBCOLUMNFLAGS_ISFIXEDLENGTH) != 0);
			bool bIsLongData = ((m_dwFlags & (uint)ColumnFlags.DBCOLUMNFLAGS_ISLONG) != 0);

			// The cast through ushort keeps the bit pattern of type codes above 0x7FFF.
			// Fixed-length and long-data flags are passed along because they affect the type.
			m_type = new SqlCeColumnType((OleDbType)(ushort)nType, bIsFixedLen, bIsLongData);
		}

		/// <summary>
		/// Embedded double quotes are doubled so each name stays one quoted identifier. For
		/// example, a"b becomes "a""b". A null name becomes empty.
		/// </summary>
		public string DropCommand
		{
			get
			{
				if(m_table == null)
					throw new InvalidOperationException("Column not attached to a table.");

				StringBuilder sb = new StringBuilder(1024);
				sb.Append("ALTER TABLE \"");
				sb.Append((m_table.Name ?? "").Replace("\"", "\"\""));
				sb.Append("\" DROP COLUMN \"");
				sb.Append((m_strName ?? "").Replace("\"", "\"\""));
				sb.Append("\"");

				return sb.ToString();
			}
		}

        /// <summary>
        /// Rename the column to the specifed new name.
        /// </summary>
		public void Rename(string strNewName)
		{
			// The column must be attached to a table. The local name changes only after the device
			// accepts the rename, so a failure keeps the old name.
			SqlCeDatabase db = m_table.Database;
			Pipe pipe = db.GetPipe();
			if(!SqlCeApi.ColumnRename(pipe.PipePtr, m_table.Name, m_strName, strNewName))
				throw SqlCeException.FromDevice(pipe);

			m_strName = strNewName;
		}
		
		/// <summary>
		/// Gets or sets the Table for this Column.
		/// </summary>
		public SqlCeTable Table
		{
			get
			{
				return m_table;
			}
			set
			{
				m_table = value;
			}
		}

		/// <summary>
		/// Determines if this is a primary key.
		/// </summary>
		public bool PrimaryKey
		{
			// Held separately from the key bit in Flags. The two are not kept in step.
			get
			{
				return m_bPrimaryKey;
			}
			set
			{
				m_bPrimaryKey = value;
			}
		}
		public int Tag
		{
			get
			{
				return m_nTag;
			}
			set
			{
				m_nTag = value;
			}
		}

		public override string ToString()
		{
			return m_strName;
		}

		public string FullSqlType
		{
			get
			{
				// Builds base type, size or precision modifier, identity, then nullability, in
				// that order. For example, numeric with precision 10, scale 2, identity seed 1 and
				// increment 1, not nullable, gives "numeric(10,2) IDENTITY(1,1) NOT NULL".
				StringBuilder sb = new StringBuilder();
				string strBase = base.Type.SqlTypeName;
				
				// Base type name
				sb.Append(strBase);

				// Modifiers
				if(strBase == "numeric")
				{	// numeric(precision, scale)
					// Only "numeric" gets precision and scale. The name comparison is
					// case-sensitive.
					sb.Append("(");
					sb.Append(Precision);
					sb.Append(",");
					sb.Append(Scale);
					sb.Append(")");
				}
				else if(strBase == "nchar" || strBase == "nvarchar" || strBase == "binary" || strBase == "varbinary")
				{	// nchar(size)
					// Size is appended as stored, with no check that it is positive.
					sb.Append("(");
					sb.Append(Size);
					sb.Append(")");
				}

				// Identity section
				if(Identity)
				{
					sb.Append(" IDENTITY(");
					sb.Append(Seed);
					sb.Append(",");
					sb.Append(Increment);
					sb.Append(")");
				}

				// Nullability
				if(!IsNullable)
					sb.Append(" NOT NULL");

				return sb.ToString();
			}
		}
	}
}
