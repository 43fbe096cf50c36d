/*
 * Holds an ordered list of DbTable objects and exposes it both as a typed collection and through
 * the non-generic IList interface. Typed members work directly on the inner List. Each explicit
 * IList member checks that its argument is a DbTable, then forwards to the typed member of the
 * same name, and throws ArgumentException otherwise. Tables can be found by reference or by name.
 * Contains(string) and the string indexer both go through IndexOf(string), so they share its
 * case-insensitive, first-match rule.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Dallerex.Data
{
	public class DbTableCollection : IList
	{
		// Server tables
		protected List<DbTable>	m_dbTables = new List<DbTable>();

		public DbTableCollection()
		{
		}

		/// <summary>
		/// Add a table to the collection
		/// </summary>
		/// <param name="table"></param>
		/// <returns>Index of the added table</returns>
		public int Add( DbTable table )
		{
			int			nIndex;

			// The count is read before adding, so it equals the new table's index: with three
			// tables held, the added one gets index 3.
			nIndex = m_dbTables.Count;
			m_dbTables.Add( table );

			return nIndex;
		}

		public bool Contains( DbTable table )
		{
			return m_dbTables.Contains( table );
		}

		public bool Contains( string strTableName )
		{
			return ( IndexOf( strTableName ) != -1 );
		}

		/// <summary>
		/// Return zero-based index of table
		/// </summary>
		/// <param name="table"></param>
		/// <returns>Index of the table; -1 if not found</returns>
		public int IndexOf( DbTable table )
		{
			return m_dbTables.IndexOf( table );
		}
		
		public int IndexOf( string strTableName )
		{
			// Uses the current culture's case-insensitive comparison, so "Orders" matches a table
			// named "ORDERS"; if two tables match a name this way, the lower index wins.
			StringComparer	comparer = StringComparer.CurrentCultureIgnoreCase;

			for ( int i = 0; i < m_dbTables.Count; i++ )
			{
				if ( comparer.Compare( strTableName, m_dbTables[ i ].Name ) == 0 )
				{
					return i;
				}
			}

			return -1;
		}
		
		public void Insert( int index, DbTable table )
		{
			m_dbTables.Insert(  index, table );
		}

		public void Remove( DbTable table )
		{
			m_dbTables.Remove( table );
		}

		public DbTable this[ int index ]
		{
			get
			{
				return m_dbTables[ index ];
			}
			set
			{
				m_dbTables[ index ] = value;
			} 
		}

		public DbTable this[ string strTableName ]
		{
			get
			{
				int		nIndex = IndexOf( strTableName );
				if ( nIndex != -1 )
				{
					return m_dbTables[ nIndex ];
				}
				// An unknown name raises ArgumentException instead of returning null, so call
				// Contains(string) first when the table may be absent.
				throw new ArgumentException( "Table not found: " + strTableName );
			}
		}

		#region IList members
		int IList.Add( object value )
		{
			// A null value fails the is test, so null is rejected with the same ArgumentException
			// as a value of the wrong type.
			if ( value is DbTable )
			{
				return Add( value as DbTable );
			}
			throw new ArgumentException( "Value is not a DbTable." );
		}

		public void Clear()
		{
			m_dbTables.Clear();
		}

		bool IList.Contains( object value )
		{
			if ( value is DbTable )
			{
				return Contains( value as DbTable );
			}
			throw new ArgumentException( "Value is not a DbTable." );
		}

		int IList.IndexOf( object value )
		{
			if ( value is DbTable )
			{
				return IndexOf( value as DbTable );
			}
			throw new ArgumentException( "Value is not a DbTable." );
		}

		void IList.Insert( int index, object value )
		{
			if ( value is DbTable )
			{
				Insert( index, value as DbTable );
			}
			else
			{
				throw new ArgumentException( "Value is not a DbTable." );
			}
		}

		public bool IsFixedSize
		{
			get { return false; }
		}

		public bool IsReadOnly
		{
			get { return false; }
		}

		void IList.Remove( object value )
		{
			if ( value is DbTable )
			{
				Remove( value as DbTable );
			}
			else
			{
				throw new ArgumentException( "Value is not a DbTable." );
			}
		}

		public void RemoveAt( int index )
		{
			m_dbTables.RemoveAt( index );
		}

		object IList.this[ int index ]
		{
			get
			{
				return m_dbTables[ index ];
			}
			set
			{
				if ( value is DbTable )
				{
					m_dbTables[ index ] = value as DbTable;
				}
				else
				{
					throw new ArgumentException( "Value is not a DbTable." );
				}
			}
		}

		void ICollection.CopyTo( Array array, int index )
		{
			throw new Exception( "The method or operation is not implemented." );
		}

		public int Count
		{
			get { return m_dbTables.Count; }
		}

		public bool IsSynchronized
		{
			get { return false; }
		}

		public object SyncRoot
		{
			get { throw new Exception( "The method or operation is not implemented." ); }
		}
		#endregion

		#region IEnumerable Members

		public IEnumerator GetEnumerator()
		{
			return m_dbTables.GetEnumerator();
		}
		#endregion
	}
}
