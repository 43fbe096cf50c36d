using System;
using System.Data;

namespace Dallerex.DesktopSqlCe
{

	/// <summary>
	/// Builds a DataTable in the shape of a data reader schema table, with one row per column,
	/// taken either from a table's schema or from the column information of a result rowset.
	/// </summary>
	public class SqlCeSchemaTable
	{
		private DataTable	m_dataTable = new DataTable("Table");

		/////////////////////////////////////////////////////////////////////////////
		// Constructors

		public SqlCeSchemaTable(SqlCeTable table)
		{
			// Columns are loaded on demand. An empty collection means the schema hasn't been
			// fetched yet, not that the table has no columns.
			if( table.Columns.Count == 0 )
			{
				table.LoadSchema();
			}

			// Create the DataTable for the schema of the
			// specified table.
			m_dataTable.BeginLoadData();

			// Build the DataTable
			BuildDataTable();
			
			// Create rows for each column.
			DataRow	row;
			// Values are stored by position, so these indexes depend on the column order that
			// BuildDataTable creates.
			foreach( SqlCeColumn col in table.Columns )
			{
				row = m_dataTable.NewRow();
				row[0]	= col.Name;						// Column Name
				row[1]	= col.Ordinal;					// Ordinal
				row[2]	= col.Size;						// Size
				row[3]	= col.Precision;				// Precision
				row[4]	= col.Scale;					// Scale
				row[5]	= false;						// Unique
				row[6]	= col.PrimaryKey;				// Key
				row[7]	= col.Name;						// BaseColumnName
				row[8]	= col.Table.Name;				// BaseTableName
				row[9]	= col.Type.Type;				// DataType
				row[10]	= col.IsNullable;				// AllowDBNull
				row[11]	= col.Type.SqlDbType;			// ProviderType
				row[15]	= col.Identity;					// IsAutoIncrement
				row[16]	= col.IsRowVersion;				// IsRowVersion
				row[17]	= col.IsLong;					// IsLong

				m_dataTable.Rows.Add( row );
			}

			m_dataTable.EndLoadData();
		}

		/// <summary>
		/// Create a schema table based on information returned
		/// in a rowset.
		/// </summary>
		/// <param name="rowset"></param>
		public SqlCeSchemaTable(SqlCeRowset rowset)
		{
			// Vars for interating through the results...
			SqlCeRowset		rsColumns = null;	// List or columns of rowset

			SqlCeDatabase	db = rowset.Database;

			int				iRow = 0;

			// Get the rowset containing column information
			// Open the rowset of columns in rowset
			rsColumns = rowset.ColumnsRowset;

			// Create the DataTable for the schema of the
			// specified table.
			m_dataTable.BeginLoadData();

			// Build the DataTable
			BuildDataTable();

			// Walk the set of columns within this rowset...
			while( rsColumns.GetNextRow() )
			{
				// Skip over bookmark
				if(rsColumns.IsNull( 4 ) == false )
				{
					// Create rows for each column.
					DataRow	row = m_dataTable.NewRow();

					// Positions read from the columns rowset: 4 name, 6 OLE DB type, 8 size, 9
					// precision, 10 scale, 11 flags, 12 base column, 13 base table.
					string			strCurTable = rsColumns.GetString( 13 );

					// Get String for columnMapping
					string			strMapping = rsColumns.GetString( 12 );

					// Get the column name...
					string			strCurColumnName = rsColumns.GetString( 4 );
					
					// Get Flags
					uint			uFlags = rsColumns.GetUInt32( 11 );

					// Get type
					Dallerex.Data.OleDbType			eOleDbColumnType = (Dallerex.Data.OleDbType) rsColumns.GetUInt16( 6 );

					// Is this col Long?
					bool	bIsLong = ( ( uFlags & (uint) Dallerex.Data.ColumnFlags.IsLong) == 0 ? false : true);
					// Is this col fixed length?
					bool	bIsFixedLength = ( ( uFlags & (uint)Dallerex.Data.ColumnFlags.IsFixedLength) == 0 ? false : true);
					// IS this col nullable
					bool	bIsNullable = ( ( uFlags & (uint) Dallerex.Data.ColumnFlags.MayBeNull) == 0 ? false : true);
					// Is this col key
					bool	bIsKey = ( ( uFlags & (uint) Dallerex.Data.ColumnFlags.IsKey) == 0 ? false : true);
					// Is this col rowversion
					bool	bIsRowVersion = ( ( uFlags & (uint) Dallerex.Data.ColumnFlags.IsRowVersion) == 0 ? false : true);

					// The managed type comes from the OLE DB type code plus the fixed-length and
					// long flags.
					SqlCeColumnType	colType = new SqlCeColumnType( eOleDbColumnType, bIsFixedLength, bIsLong );

					// See if column is aliased
					bool	bIsAlias = ( strMapping != strCurColumnName );

					row[0]	= rsColumns.GetString( 4 );			// Column Name
					// The ordinal counts only rows that are kept. Because the bookmark row is
					// skipped, the first real column gets 0.
					row[1]	= iRow++;							// Ordinal
					// Null size, precision or scale is stored as 0, because these schema columns
					// are typed int.
					row[2]	= rsColumns.IsNull(8) ? 0 : rsColumns.GetInt32( 8 );		// Size
					row[3]	= rsColumns.IsNull(9) ? 0 : rsColumns.GetInt32( 9 );		// Precision
					row[4]	= rsColumns.IsNull(10) ? 0 : rsColumns.GetInt32( 10 );		// Scale
					row[5]	= false ;											// Unique -- will be filled later 
					row[6]	= bIsKey;												// Key
					row[7]	= strMapping;											// BaseColumnName
					row[8]	= strCurTable;											// BaseTableName
					row[9]	= colType.Type;											// DataType
					row[10]	= bIsNullable;												// AllowDBNull
					row[11]	= colType.SqlDbType;									// ProviderType / DbType
					// Columns 13, 14, 15 and 18 are left unset here and are filled in by the pass
					// over the database schema below.
					row[12]	= ( bIsAlias );											// IsAliased
					row[16]	= bIsRowVersion;										// IsRowVersion
					row[17]	= bIsLong;												// IsLong

					m_dataTable.Rows.Add( row );
				}
			}

			// Close the result...
			rsColumns.Close();

			// Load the schema for the database, so we can determine
			// if each column has an associated IDENTITY column...
			db.LoadSchema();

			//////////////////////////////////////////////////////////////////////

			// Update isIdentity to reflect IDENTITY information...
			foreach( DataRow row in m_dataTable.Rows )
			{
				// Both names come from the first pass: index 8 is BaseTableName and index 7 is
				// BaseColumnName.
				string			strBaseTableName = row[8] as string;
				string			strBaseColumnName = row[7] as string;

				// Rows with no base table get IsExpression set. IsIdentity, IsAutoIncrement and
				// IsReadOnly stay unset for them.
				if( strBaseTableName.Length == 0 )
				{
					row[13] = true;	// This really is an expression -- there's no table associated with this column
				}
				else
				{
					// This lookup relies on db.LoadSchema() having run above.
					SqlCeTable		baseTable = db.Tables[ strBaseTableName ];

					// Make sure that we have all of the
					// columns from the server
					if( baseTable.Columns.Count == 0 )
					{
						baseTable.LoadSchema();
					}
                                                
					// Get the appropriate column out of the table schema.
					SqlCeColumn		col = baseTable.Columns[ strBaseColumnName ];
                                                
					// Check for uniqueness.  The only ways to determine this
					// is to see if the column is the primary key, or to peek
					// into the indexes
					row[5] = false;

					// A key column is unique only when it is the sole column of the primary key. A
					// column in a composite key stays false.
					if( col.PrimaryKey )
					{
						SqlCeIndex	index = baseTable.Indexes.GetPrimaryKey();
						if( index != null && index.Columns.Count == 1 )
						{
							// Only one column in primary key -- we're golden...
							row[5] = true;
						}
					}

					// Fill in the fields from the schema....
					row[6] = col.PrimaryKey;
					row[13] = false;
					// IsIdentity, IsAutoIncrement and IsReadOnly all take the column's Identity
					// flag.
					row[14] = col.Identity;
					row[15] = col.Identity;
					row[18] = col.Identity;
				}
			}
			
			// Pairs with BeginLoadData, which suspends notifications, index maintenance and
			// constraints while rows are added.
			m_dataTable.EndLoadData();
		}

		/////////////////////////////////////////////////////////////////////////////

		public DataTable DataTable
		{
			get
			{
				return m_dataTable;
			}
		}

		// This follows the schema table of System.Data.SqlClient, just applied to
		// SqlCe...
		private void BuildDataTable()
		{
			// The order here defines the indexes the constructors write to. Inserting or
			// reordering a column shifts every later index.
			m_dataTable.Columns.Add( "ColumnName", typeof(string ) );
			m_dataTable.Columns.Add( "ColumnOrdinal", typeof(int ) );
			m_dataTable.Columns.Add( "ColumnSize", typeof( int ) );
			m_dataTable.Columns.Add( "NumericPrecision", typeof( int ) );
			m_dataTable.Columns.Add( "NumericScale", typeof( int ) );
			m_dataTable.Columns.Add( "IsUnique", typeof( bool ) );
			m_dataTable.Columns.Add( "IsKey", typeof(bool ) );
			m_dataTable.Columns.Add( "BaseColumnName", typeof( string ) );
			m_dataTable.Columns.Add( "BaseTableName", typeof( string ) );
			m_dataTable.Columns.Add( "DataType", typeof( Type ) );
			m_dataTable.Columns.Add( "AllowDBNull", typeof( bool ) );
			m_dataTable.Columns.Add( "ProviderType", typeof( System.Data.SqlDbType ) );
			m_dataTable.Columns.Add( "IsAliased", typeof( bool ) );
			m_dataTable.Columns.Add( "IsExpression", typeof( bool ) );
			m_dataTable.Columns.Add( "IsIdentity", typeof( bool ) );
			m_dataTable.Columns.Add( "IsAutoIncrement", typeof( bool ) );
			m_dataTable.Columns.Add( "IsRowVersion", typeof( bool ) );
			m_dataTable.Columns.Add( "IsLong", typeof( bool ) );
			m_dataTable.Columns.Add( "IsReadOnly", typeof( bool ) );
		}
	}
}
