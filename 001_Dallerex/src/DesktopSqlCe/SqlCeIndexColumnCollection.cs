/*
 * Keeps index columns in insertion order in a list and maps each lowercased column name to its
 * list position in a hashtable, so columns can be fetched by position or by name regardless of
 * case. The two structures must stay in step, with every name key pointing at the slot that holds
 * that column.
 */
using System.Collections;

namespace Dallerex.DesktopSqlCe
{
	public class SqlCeIndexColumnCollection : ICollection
	{

		Hashtable m_mapIndex;
		ArrayList m_arrColumn ;

		public SqlCeIndexColumnCollection()
		{
			m_mapIndex = new Hashtable();
			m_arrColumn = new ArrayList();
		}

		public void Clear()
		{
			m_mapIndex.Clear() ;
			m_arrColumn.Clear() ;
		}

		public void Add(SqlCeIndexColumn colIdx)
		{
			string strColName = colIdx.Name.ToLower() ;
			int iIndex = m_arrColumn.Count ;

			// Hashtable.Add throws on a duplicate name before the list is touched, so a rejected
			// column leaves both structures unchanged.
			m_mapIndex.Add(strColName, iIndex) ;
			m_arrColumn.Add(colIdx) ;
		}

		public SqlCeIndexColumn this[int iIndex]
		{
			get
			{
				return (SqlCeIndexColumn) m_arrColumn[iIndex] ;
			}
			set
			{
				// Remove from the hash table
				m_mapIndex.Remove(((SqlCeIndexColumn) m_arrColumn[iIndex]).Name.ToLower()) ;
				string strColName = value.Name.ToLower() ;
				m_mapIndex[strColName] = iIndex ;
				// Set new value
				m_arrColumn[iIndex] = value;
			}
		}

		public SqlCeIndexColumn this[string strColName]
		{
			get
			{
				strColName = strColName.ToLower() ;
				// An unknown name makes the lookup return null, and unboxing that null to int
				// throws.
				int iIndex = (int) m_mapIndex[strColName] ;
				return (SqlCeIndexColumn) m_arrColumn[iIndex] ;
			}
			set
			{
				strColName = strColName.ToLower() ;
				// Get the index of this object
				int iIndex = (int) m_mapIndex[strColName] ;
				// Set new value
				m_arrColumn[iIndex] = value;
			}
		}

		public bool Contains(string strColumnName)
		{
			return m_mapIndex.Contains(strColumnName.ToLower()) ;
		}

#region ICollection
		public bool IsSynchronized
		{
			get
			{
				return m_arrColumn.IsSynchronized ;
			}
		}

		public int Count
		{
			get
			{
				return m_arrColumn.Count ;
			}
		}

		public void CopyTo(System.Array array, int index)
		{
			m_arrColumn.CopyTo(array, index) ;
		}

		public object SyncRoot
		{
			get
			{
				return m_arrColumn.SyncRoot ;
			}
		}
#endregion

#region IEnumerable
		public IEnumerator GetEnumerator()
		{
			return m_arrColumn.GetEnumerator() ;
		}
#endregion

	}
}
