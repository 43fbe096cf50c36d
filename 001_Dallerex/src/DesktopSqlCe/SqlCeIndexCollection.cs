using System;
using System.Collections;

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Summary of SqlCeIndexCollection.
	/// </summary>
	public class SqlCeIndexCollection : ICollection
	{
		/// <summary>
		/// index map - build on construction
		/// map[strName.ToLower()] = position of index in index array 
		/// </summary>
		private Hashtable	m_mapIndex;
		/// <summary>
		/// array of indexes, in the order they were added
		/// </summary>
		private ArrayList	m_arrIndex;

		/// <summary>
		/// An explicit constructor sets our defaults
		/// </summary>
		public SqlCeIndexCollection()
		{
			// Both capacities are only starting sizes; the collections grow past them.
			m_mapIndex = new Hashtable(127);
			m_arrIndex = new ArrayList(256);
		}
		/// <summary>
		/// Clears the collection.
		/// </summary>
		public void Clear()
		{
			m_mapIndex.Clear();
			m_arrIndex.Clear();
		}
		/// <summary>
		/// Returns a primary key index if one exists.
		/// </summary>
		public SqlCeIndex GetPrimaryKey()
		{
			for (int i = 0; i < m_arrIndex.Count; i++)
			{
				// Assumes every entry is a SqlCeIndex; the setters can store null, which would
				// throw here.
				SqlCeIndex idx = m_arrIndex[i] as SqlCeIndex;
				if (idx.Primary)
				{
					return idx;
				}
			}
			return null;
		}

		public void Add(SqlCeIndex index)
		{
			// The map stores the position this index will take, so it must be read before the add.
			// A repeated name (any case) repoints the map to the newest entry, while the older one
			// stays in the array.
			m_mapIndex[index.Name.ToLower()] = Count;
			m_arrIndex.Add(index);
		}

		public SqlCeIndex this[int iIndex]
		{
			get 
			{
				return (SqlCeIndex)m_arrIndex[iIndex];
			}
			set 
			{
				// Replacing by position leaves the name map pointing at the old name's slot, so
				// the new index is not findable under its own name.
				m_arrIndex[iIndex] = value;
			}
		}

		public SqlCeIndex this[string strIndexName]
		{
			get 
			{
				// Lookups ignore case because names are lowered on add and on lookup. An unknown
				// name yields null from the Hashtable, and unboxing it throws.
				int iIndex = (int)m_mapIndex[strIndexName.ToLower()];
				return (SqlCeIndex)m_arrIndex[iIndex];
			}
			set 
			{
				int iIndex = (int)m_mapIndex[strIndexName.ToLower()];
				m_arrIndex[iIndex] = value;
			}
		}

		public bool Contains(string strIndexName)
		{
			return m_mapIndex.Contains(strIndexName.ToLower());
		}
		#region ICollection Members

		public bool IsSynchronized
		{
			get
			{
				return m_arrIndex.IsSynchronized;
			}
		}

		public int Count
		{
			get
			{
				return m_arrIndex.Count;
			}
		}

		public void CopyTo(Array array, int index)
		{
			m_arrIndex.CopyTo(array, index);
		}

		public object SyncRoot
		{
			get
			{
				return m_arrIndex.SyncRoot;
			}
		}

		#endregion

		#region IEnumerable Members

		public System.Collections.IEnumerator GetEnumerator()
		{
			return m_arrIndex.GetEnumerator();
		}

		#endregion
	}
}
