/*
 * Models one index or key constraint of a SqlCeTable and produces the SQL text to create or drop
 * it. The constructor reads the name and three flags from a raw schema record. The column list
 * starts empty, and SqlCeTable.LoadIndexes fills it with one SqlCeIndexColumn per record. The
 * Primary and Constraint flags select the ALTER TABLE constraint form; other indexes use CREATE
 * INDEX and DROP INDEX. Renaming goes to the device first, through the table's database pipe.
 */
using System;
using System.Text;

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Allows columns from the table to be grouped together under a special name.
	/// </summary>
	public class SqlCeIndex
	{
		private SqlCeTable				m_table;
		private string					m_strName;
		private bool					m_bUnique;
		private bool					m_bPrimary;
		private bool					m_bConstraint;
		private SqlCeIndexColumnCollection	m_arrColumns = new SqlCeIndexColumnCollection();

		public SqlCeIndex( SqlCeTable table, byte[] data, int iIndex )
		{
			int		i = iIndex;
			string	name;
			// A one-element char array holds '\0', so TrimEnd below strips the trailing NUL
			// padding of the fixed-size name field.
			char[]	trimChars = new char[ 1 ];

			m_table = table;
	
			name = System.Text.Encoding.Unicode.GetString( data, i, 256 );
			// The name field spans 512 bytes and a 4-byte index id follows it. Measured from the
			// record start, Unique is read at byte 516, Primary at 520 and Constraint at 524.
			i += sizeof( char ) * 256;
			i += sizeof( int );						// index id

			m_strName = name.TrimEnd( trimChars );
			m_bUnique = ( BitConverter.ToInt32( data, i ) != 0 );
			i += sizeof( int );
			m_bPrimary = ( BitConverter.ToInt32( data, i ) != 0 );
			i += sizeof( int );
			m_bConstraint = ( BitConverter.ToInt32( data, i ) != 0 );
		}

		public string GetCreateCommand( ColumnDelimiter delim )
		{
			StringBuilder	sb = new StringBuilder( 1024 );
			int				i;

			string			leftDelim;
			string			rightDelim;

			// DoubleQuote gives double-quote delimiters; any other ColumnDelimiter value gives
			// square brackets.
			if ( delim == ColumnDelimiter.DoubleQuote )
			{
				leftDelim = "\"";
				rightDelim = "\"";
			}
			else
			{
				leftDelim = "[";
				rightDelim = "]";
			}

			if ( m_bPrimary || m_bConstraint )
			{
				sb.Append( "ALTER TABLE " ).Append( leftDelim );
				sb.Append( m_table.Name ).Append( rightDelim );
				sb.Append( " ADD CONSTRAINT " ).Append( leftDelim );
				sb.Append( m_strName ).Append( rightDelim );
				// When both flags are set, Primary wins and the constraint is written as PRIMARY
				// KEY; constraint columns carry no ASC or DESC.
				if ( m_bPrimary )
				{
					sb.Append( " PRIMARY KEY (" );
				}
				else
				{
					sb.Append( " UNIQUE (" );
				}
				for ( i = 0; i < m_arrColumns.Count; i++ )
				{
					SqlCeIndexColumn	column = m_arrColumns[ i ];
					if ( i > 0 )
					{
						sb.Append( ", " );
					}
					sb.Append( leftDelim ); sb.Append( column.Name ); sb.Append( rightDelim );
				}
				sb.Append( ")" );
			}
			else
			{
				sb.Append( "CREATE " );
				if ( m_bUnique )
				{
					sb.Append( "UNIQUE " );
				}
				sb.Append( "INDEX " ).Append( leftDelim );
				sb.Append( m_strName ).Append( rightDelim );
				sb.Append( " ON " ).Append( leftDelim );
				sb.Append( m_table.Name ).Append( rightDelim );
				sb.Append( " (" );
				for ( i = 0; i < m_arrColumns.Count; i++ )
				{
					SqlCeIndexColumn	column = m_arrColumns[ i ];
					if ( i > 0 )
					{
						sb.Append( ", " );
					}
					// For index IX on table T, with column A ascending and column B descending,
					// this builds CREATE INDEX "IX" ON "T" ("A" ASC, "B" DESC).
					sb.Append( leftDelim ); sb.Append( column.Name ); sb.Append( rightDelim ); sb.Append( " " );
					if ( column.Collation == Collation.ASC )
					{
						sb.Append( "ASC" );
					}
					else
					{
						sb.Append( "DESC" );
					}
				}
				sb.Append( ")" );
			}

			return sb.ToString();
		}

		/// <summary>
		/// CreateCommand as a string.
		/// </summary>
		public string					CreateCommand
		{
			get
			{
				return GetCreateCommand( ColumnDelimiter.DoubleQuote );
			}
		}

		/// <summary>
		/// DropCommand as a string.
		/// </summary>
		public string					DropCommand
		{
			get
			{
				StringBuilder			sb = new StringBuilder( 1024 );

				// Always uses double quotes, whatever delimiter GetCreateCommand was given.
				if ( m_bPrimary || m_bConstraint )
				{
					sb.Append( "ALTER TABLE \"" );
					sb.Append( m_table.Name );
					sb.Append( "\" DROP CONSTRAINT \"" );
					sb.Append( m_strName );
				}
				else
				{
					sb.Append( "DROP INDEX \"" );
					sb.Append( m_table.Name );
					sb.Append( "\".\"" );
					sb.Append( m_strName );
				}
				sb.Append( "\"" );

				return sb.ToString();
			}
		}

		public string Name
		{
			get
			{
				return m_strName;
			}
			set
			{
				SqlCeDatabase	db = m_table.Database;
				Pipe			pipe = db.GetPipe();

				// The device rename uses the old name and runs first. m_strName changes only after
				// it succeeds, so a failed rename leaves this object unchanged.
				if ( !SqlCeApi.IndexRename( pipe.PipePtr, m_table.Name, m_strName, value ) )
				{
					throw SqlCeException.FromDevice( pipe );
				}
				
				m_strName = value;
			}
		}

		public SqlCeTable				Table
		{
			get
			{
				return m_table;
			}
		}

		public bool						Primary
		{
			get
			{
				return m_bPrimary;
			}
		}

		public bool						IsPrimaryKey
		{
			get
			{
				return m_bPrimary;
			}
		}

		public bool						IsUniqueConstraint
		{
			get
			{
				return m_bConstraint;
			}
		}

		public bool						Unique
		{
			get
			{
				return m_bUnique;
			}
		}

		public bool						IsUnique
		{
			get
			{
				return m_bUnique;
			}
		}

		public SqlCeIndexColumnCollection	Columns
		{
			get
			{
				return m_arrColumns;
			}
		}

		public override string ToString()
		{
			return m_strName;
		}
	}
}
