/*
 * Presents a DbColumnCollection as a collection of one DbColumn-derived type T without copying it.
 * Every member forwards to the wrapped collection, so several wrappers and the wrapped collection
 * itself all see the same columns. Typed getters cast with as, so an entry that is not a T comes
 * back as null rather than throwing. The explicit IList members accept only values that are T and
 * forward to the typed members.
 */
using System;
using System.Collections;

namespace Dallerex.Data
{
	/// <summary>
	/// Generic ColumnCollection to wrap the basic DbColumnCollection
	/// </summary>
	public class TypedColumnCollection<T> : IList where T : DbColumn
	{
		/// <summary>
		/// Shared, not owned: Add, Remove, RemoveAt and Clear here change the collection that was
		/// passed to the constructor.
		/// </summary>
		private DbColumnCollection m_columns;
		
		public TypedColumnCollection( DbColumnCollection columns )
		{
			m_columns = columns;
		}
		
		#region Typed object models
		public int Add( T column )
		{
			return m_columns.Add( column );
		}
		
		public bool Contains( T column )
		{
			return m_columns.Contains( column );
		}

		public bool Contains( string strColumnName )
		{
			return m_columns.Contains( strColumnName );
		}
		
		public int IndexOf( T column )
		{
			return m_columns.IndexOf( column );
		}
		
		public int IndexOf( string strColumnName )
		{
			return m_columns.IndexOf( strColumnName );
		}

		public void Insert( int index, T column )
		{
			m_columns.Insert( index, column );
		}

		public T this[ int index ]
		{
			get
			{
				// A column of another DbColumn type at this index yields null, not an exception.
				return m_columns[ index ] as T;
			}
		}
		
		public T this[ string strColumnName ]
		{
			get
			{
				return m_columns[ strColumnName ] as T;
			}
		}

		/// <summary>
		/// Finds identity column and returns its index; -1 if none.
		/// </summary>
		public int FindIdentity()
		{
			return m_columns.FindIdentity();
		}

		public void Remove( T column )
		{
			m_columns.Remove( column );
		}
		#endregion

		#region IList object models
		int IList.Add( object value )
		{
			// The is test fails both for null and for columns of another DbColumn type, so both
			// raise ArgumentException, even though the wrapped collection may hold such columns.
			if ( value is T )
			{
				return Add( value as T );
			}
			throw new ArgumentException( "Value is not a DbColumn-derived type." );
		}

		public void Clear()
		{
			m_columns.Clear();
		}

		bool IList.Contains( object value )
		{
			if ( value is T )
			{
				return Contains( value as T );
			}
			throw new ArgumentException( "Value is not a DbColumn-derived type." );
		}

		int IList.IndexOf( object value )
		{
			if ( value is T )
			{
				return IndexOf( value as T );
			}
			throw new ArgumentException( "Value is not a DbColumn-derived type." );
		}

		void IList.Insert( int index, object value )
		{
			if ( value is T )
			{
				Insert( index, value as T );
			}
			else
			{
				throw new ArgumentException( "Value is not a DbColumn-derived type." );
			}
		}

		public bool IsFixedSize
		{
			get { return m_columns.IsFixedSize; }
		}

		public bool IsReadOnly
		{
			get { return m_columns.IsReadOnly; }
		}

		void IList.Remove( object value )
		{
			if ( value is T )
			{
				Remove( value as T );
			}
			else
			{
				throw new ArgumentException( "Value is not a DbColumn-derived type." );
			}
		}

		public void RemoveAt( int index )
		{
			m_columns.RemoveAt( index );
		}

		object IList.this[ int index ]
		{
			get
			{
				// Returns the raw column without the as T cast that the typed indexer applies.
				return m_columns[ index ];
			}
			set
			{
				throw new Exception( "The method or operation is not implemented." );
			}
		}

		void ICollection.CopyTo( Array array, int index )
		{
			throw new Exception( "The method or operation is not implemented." );
		}

		public int Count
		{
			get { return m_columns.Count; }
		}

		public bool IsSynchronized
		{
			get { return m_columns.IsSynchronized; }
		}

		public object SyncRoot
		{
			get { throw new Exception( "The method or operation is not implemented." ); }
		}

		public IEnumerator GetEnumerator()
		{
			return m_columns.GetEnumerator();
		}
		#endregion
	}
}
