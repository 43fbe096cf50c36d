/*
 * Represents one table of a SQL Server CE database, reached through the database's Pipe. It opens
 * rowsets, renames the table, loads its schema and builds CREATE TABLE and DROP TABLE text.
 * LoadSchema parses columns, then indexes, then foreign keys from fixed-size records, because the
 * later two look columns up by name. Indexes are split into plain indexes, unique constraints and
 * one primary key. The typed Columns view shares the base class's column collection.
 */
using System;
using System.Text;

namespace Dallerex.DesktopSqlCe
{
	public delegate void SqlCeTableDroppedEventHandler(object sender, EventArgs e);

	public class SqlCeTable : Dallerex.Data.DbTable
	{
		/// <summary>
		/// These are the byte sizes of one raw column record, one index record and one foreign key
		/// record in the schema message; records of each kind lie back to back from their offset.
		/// </summary>
		private const int RawColSize = 552;
		private const int RawIdxSize = 536;
		private const int RawFkySize = 1812;

		private SqlCeDatabase				m_db;
		private SqlCeColumnCollection		m_sqlCeColumns;
		private SqlCeIndex					m_primaryKey;
		private SqlCeIndexCollection		m_arrIndex;
		private SqlCeIndexCollection		m_arrUnique;
		private SqlCeForeignKeyCollection	m_arrForKey;

		private int							m_nTag;

		private SqlCeTableDroppedEventHandler	m_eventDropped;

		public SqlCeTable( SqlCeDatabase db, string strName ) : base( strName )
		{
			m_db = db;
			// Wraps the base class's m_dbColumns instead of a new collection, so columns added
			// here are the base table's columns.
			m_sqlCeColumns = new SqlCeColumnCollection( m_dbColumns );
			m_arrIndex = new SqlCeIndexCollection();
			m_arrUnique = new SqlCeIndexCollection();
			m_arrForKey = new SqlCeForeignKeyCollection();
			m_nTag = 0;
		}

		public SqlCeRowset Open( string strIndex )
		{
			Pipe			pipe = m_db.GetPipe();
			IntPtr			hRStore;
			SqlCeRowset		rowset;
			int				hr = 0;

			if ( !pipe.IsOpen )
				throw new PipeException( "Pipe not open." );

			hRStore = SqlCeApi.TableOpen( pipe.PipePtr, m_strName, strIndex, ref hr );

			if ( hRStore == IntPtr.Zero )
			{
				throw SqlCeException.FromDevice( pipe );
			}

			rowset = new SqlCeRowset( m_db, hRStore );

			// A negative HResult marks a failed open. The rowset is closed before throwing, so the
			// handle from TableOpen is not left open.
			if ( rowset.HResult < 0 )
			{
				SqlCeException e = SqlCeException.FromDevice( pipe );
				rowset.Close();
				throw e;
			}

			return rowset;
		}

		public SqlCeRowset Open()
		{
			return Open( "" );
		}

		public void Rename( string strNewName )
		{
			Pipe		pipe = m_db.GetPipe();

			if ( !pipe.IsOpen )
				throw new PipeException( "Pipe not open." );

			if ( !SqlCeApi.TableRename( pipe.PipePtr, m_strName, strNewName ) )
			{
				throw SqlCeException.FromDevice( pipe );
			}

			// The local name changes only after the device rename succeeds.
			m_strName = strNewName;
		}

		/// <summary>
		/// Tag property is used to store an int value with the table.
		/// </summary>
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

		public SqlCeColumnCollection		Columns
		{
			get
			{
				return m_sqlCeColumns;
			}
		}

		public SqlCeIndexCollection			Indexes
		{
			get
			{
				return m_arrIndex;
			}
		}

		public SqlCeIndexCollection			UniqueConstraints
		{
			get
			{
				return m_arrUnique;
			}
		}

		public SqlCeForeignKeyCollection	ForeignKeys
		{
			get
			{
				return m_arrForKey;
			}
		}

		public SqlCeIndex	PrimaryKey
		{
			get
			{
				return m_primaryKey;
			}
		}

		/// <summary>
		/// Database
		/// </summary>
		public SqlCeDatabase Database
		{
			get
			{
				return m_db;
			}
		}

		public event SqlCeTableDroppedEventHandler Dropped
		{
			add
			{
				m_eventDropped += value;
			}
			remove
			{
				m_eventDropped -= value;
			}
		}

		/// <summary>
		/// Nothing in this class raises Dropped on its own; a caller must call OnDropped.
		/// </summary>
		public void OnDropped()
		{
			if ( m_eventDropped != null )
			{
				m_eventDropped( this, new EventArgs() );
			}
		}

		private void LoadColumns( byte[] data, int nColumns, int nOffset )
		{
			int				i;
			// Clearing first lets LoadSchema run again without duplicating columns; column i
			// starts at nOffset + 552 * i.
			m_sqlCeColumns.Clear();

			for ( i = 0; i < nColumns; i++ )
			{
				SqlCeColumn		col;
				col = new SqlCeColumn( data, nOffset + RawColSize * i );
				col.Table = this;
				m_sqlCeColumns.Add( col );
			}
		}

		private void LoadIndexes( byte[] data, int nIndexes, int nOffset )
		{
			int				i;
			char[]			trimChars = new char[ 1 ];

			m_arrIndex.Clear();
			m_arrUnique.Clear();
			m_primaryKey = null;

			if ( nIndexes > 0 )
			{
				for ( i = 0; i < nIndexes; i++ )
				{
					int			iCurIndex = nOffset + RawIdxSize * i;
					SqlCeIndex	index;
					string		indexName;
					string		name;

					name = System.Text.Encoding.Unicode.GetString(
						data, iCurIndex, 256
					);
					indexName = name.TrimEnd( trimChars );

					// Each raw record pairs one index with one column. Records that share a name
					// are merged, so an index over three columns arrives as three records.
					if ( m_arrIndex.Contains( indexName ) )
					{
						index = m_arrIndex[ indexName ];
					}
					else if ( m_arrUnique.Contains( indexName ) )
					{
						index = m_arrUnique[ indexName ];
					}
					else if ( m_primaryKey != null && m_primaryKey.Name == indexName )
					{
						index = m_primaryKey;
					}
					else
					{
						index = new SqlCeIndex( this, data, iCurIndex );
						// Unique constraint is tested first, so a record flagged as both a unique
						// constraint and a primary key goes to m_arrUnique and never becomes
						// m_primaryKey.
						if ( index.IsUniqueConstraint )
						{
							m_arrUnique.Add( index );
						}
						else if ( index.IsPrimaryKey )
						{
							m_primaryKey = index;
						}
						else
						{
							m_arrIndex.Add( index );
						}
					}
					
					SqlCeIndexColumn	idxCol = new SqlCeIndexColumn( index, data, iCurIndex );
					
					index.Columns.Add( idxCol );
					
					if ( index.Primary )
					{
						// Primary key membership is also copied onto each matching SqlCeColumn's
						// PrimaryKey property.
						if ( this.Columns.Contains( idxCol.Name ) )
						{
							SqlCeColumn	column = this.Columns[ idxCol.Name ];
							column.PrimaryKey = true;
						}
					}
				}
			}
		}

		private void LoadForeignKeys( byte[] data, int nCount, int nOffset )
		{
			int				i;
			m_arrForKey.Clear();

			if ( nCount > 0 )
			{
				for ( i = 0; i < nCount; i++ )
				{
					// Within an 1812-byte record, the key name starts at byte 0, the referenced
					// column name at 1290 and the local column name at 1548.
					int					iCurKey = nOffset + RawFkySize * i;
					string				keyName = "";
					string				pkColName;
					string				fkColName;

					keyName = SqlCeConvert.GetString( data, iCurKey, 256 );

					SqlCeForeignKey		key;
					if ( m_arrForKey.Contains( keyName ) )
					{
						key = m_arrForKey[ keyName ];
					}
					else
					{
						key = new SqlCeForeignKey( this, data, iCurKey );
						m_arrForKey.Add( key );
					}

					iCurKey += 1290;
					pkColName = SqlCeConvert.GetString( data, iCurKey, 256 );
					
					// A referenced table with no columns is loaded on demand, which sends its own
					// schema request on the same pipe. A key that refers back to this instance
					// skips this step once LoadColumns has filled the columns.
					if ( key.RefTable.Columns.Count == 0 )
					{
						// Make sure PK table loaded
						key.RefTable.LoadSchema();
					}
					
					key.PKColumns.Add( key.RefTable.Columns[ pkColName ] );
					
					iCurKey += 258;
					fkColName = SqlCeConvert.GetString( data, iCurKey, 256 );
					
					key.FKColumns.Add( key.Table.Columns[ fkColName ] );
				}
			}
		}

		public override void LoadSchema()
		{
			Pipe		pipe = this.Database.GetPipe();

			if ( !pipe.IsOpen )
				throw new PipeException( "Pipe not open." );
				
			if ( !SqlCeApi.GetTableSchemaInfo( pipe.PipePtr, m_strName ) )
			{
				throw new ApplicationException( "GetTableSchemaInfo failed." );
			}

			if ( pipe.WaitFor( CommandCode.SchemaTableInfo ) )
			{
				PipeMessage		in_msg = pipe.GetMessage();

				// The message starts with six Int32 values, a count and a byte offset each for
				// columns, indexes and foreign keys, 24 bytes in all. A message no longer than
				// that header is rejected.
				int				nColumns = in_msg.ReadInt32();
				int				nColOffset = in_msg.ReadInt32();
				int				nIndexes = in_msg.ReadInt32();
				int				nIdxOffset = in_msg.ReadInt32();
				int				nFKeyCount = in_msg.ReadInt32();
				int				nFKeyOffset = in_msg.ReadInt32();

				if ( in_msg.Length <= 24 )
				{
					throw new ApplicationException( "Invalid SchemaTableInfo structure size." );
				}

				// Order matters: LoadIndexes and LoadForeignKeys resolve names against the columns
				// that LoadColumns has just filled.
				LoadColumns( in_msg.Data, nColumns, nColOffset );
				LoadIndexes( in_msg.Data, nIndexes, nIdxOffset );
				LoadForeignKeys( in_msg.Data, nFKeyCount, nFKeyOffset );
			}
		}

		/// <summary>
		/// CreateCommand as a string.
		/// </summary>
		public string CreateCommand
		{
			get
			{
				return NamedCreateCommand( m_strName );
			}
		}

		/// <summary>
		/// DropCommand as a string.
		/// </summary>
		public string DropCommand
		{
			get
			{
				StringBuilder		sb = new StringBuilder( 1024 );

				sb.Append( "DROP TABLE \"" );
				sb.Append( m_strName ); sb.Append( "\"" );

				return sb.ToString();
			}
		}

		public string NamedCreateCommand( string strTableName )
		{
			StringBuilder		sb = new StringBuilder( 16 * 1024 );
			int					i;

			sb.Append( "CREATE TABLE \"" );
			sb.Append( strTableName );
			sb.Append( "\" (\r\n" );
			for ( i = 0; i < m_sqlCeColumns.Count; i++ )
			{
				SqlCeColumn	col = m_sqlCeColumns[ i ];
				if ( i > 0 )
				{
					sb.Append( ",\r\n" );
				}
				sb.Append( "\"" );
				sb.Append( col.Name );
				sb.Append( "\" " );
				sb.Append( col.Type.SqlTypeName );
				// NumArgs picks the suffix: 1 adds (Size), 2 adds (Precision,Scale), and any other
				// count adds nothing. A column with precision 18 and scale 2 gets (18,2).
				switch ( col.Type.NumArgs )
				{
					case 1:
						sb.Append( "(" );
						sb.Append( col.Size );
						sb.Append( ")" );
						break;
					case 2:
						sb.Append( "(" );
						sb.Append( col.Precision );
						sb.Append( "," );
						sb.Append( col.Scale );
						sb.Append( ")" );
						break;
				}
				sb.Append( " " );
				// IDENTITY takes precedence, so an identity column never gets its DEFAULT written;
				// with seed 1 and increment 1 it reads IDENTITY(1,1).
				if ( col.Identity )
				{
					sb.Append( "IDENTITY(" );
					sb.Append( col.Seed );
					sb.Append( "," );
					sb.Append( col.Increment );
					sb.Append( ") " );
				}
				else if ( col.Default.Length > 0 )
				{
					sb.Append( "DEFAULT " );
					sb.Append( col.Default );
					sb.Append( " " );
				}

				// Nullable columns get no NULL keyword, and each column ends with a trailing space
				// before the comma or the closing parenthesis.
				if ( !col.IsNullable )
				{
					sb.Append( "NOT NULL " );
				}
			}
			sb.Append( ")" );

			return sb.ToString();
		}

		public override string ToString()
		{
			return m_strName;
		}
	}
}
