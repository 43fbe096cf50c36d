/*
 * Links an index to one column of its table, together with the sort direction used in CREATE
 * INDEX. It can be built from a column name, which must already exist in the table. It can also be
 * built from a raw index record, in which the name, ordinal and direction sit at fixed offsets.
 */
using System;
using System.Text;

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// A column that is part of an index.
	/// </summary>
	public class SqlCeIndexColumn
	{
		private SqlCeIndex	m_index;
		private SqlCeColumn	m_column;
		private int			m_nOrdinal;
		private Collation			m_nCollation;

		public SqlCeIndexColumn( SqlCeIndex index, string strColumnName )
			: this( index, strColumnName, Collation.ASC )
		{
		}

		public SqlCeIndexColumn( SqlCeIndex index, string strColumnName, Collation collation )
		{
			m_index = index;
			m_nCollation = collation;

			SqlCeTable		table = index.Table;
			if ( table.Columns.Contains( strColumnName ) )
			{
				m_column = table.Columns[ strColumnName ];
			}
			else
			{
				throw new ArgumentOutOfRangeException( "strColumnName", strColumnName, "Invalid column name." );
			}
		}

		public SqlCeIndexColumn( SqlCeIndex index, byte[] data, int iIndex )
		{
			string	name;
			string	strColumnName;
			char[]	trimChars = new char[ 1 ];

			m_index = index;

			// Measured from the record start, the column name is read at byte 258, the ordinal at
			// 528 and the 16-bit direction at 532, all inside a 536-byte record.
			name = System.Text.Encoding.Unicode.GetString( data, iIndex + 2 * 129, 256 );

			strColumnName = name.TrimEnd( trimChars );

			m_nOrdinal = BitConverter.ToInt32( data, iIndex + 524 + sizeof( int ) );
			m_nCollation = ( Collation )BitConverter.ToInt16( data, iIndex + 528 + sizeof( int ) );

			SqlCeTable		table = index.Table;
			if ( table.Columns.Contains( strColumnName ) )
			{
				m_column = table.Columns[ strColumnName ];
			}
			else
			{
				// The table's columns must be loaded before its indexes, or every lookup here
				// fails.
				throw new InvalidOperationException( "Invalid column name: " + strColumnName );
			}
		}

		/// <summary>
		/// Column name
		/// </summary>
		public string Name
		{
			get
			{
				return m_column.Name;
			}
		}

		/// <summary>
		/// ASC or DESC
		/// </summary>
		public Collation	Collation
		{
			get
			{
				return m_nCollation;
			}
		}
	}
}
