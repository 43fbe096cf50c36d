/*
 * Collects DbError objects in the order they are added and exposes them by index, by count and
 * through the non-generic ICollection enumerator.
 */
using System;
using System.Collections.Generic;

namespace Dallerex.Data
{
	public class DbErrorCollection : System.Collections.ICollection
	{
		/// <summary>
		/// Starts with room for 16 errors and grows past that as needed.
		/// </summary>
		private List<DbError> m_errors = new List<DbError>(16);

		public void Add(DbError error)
		{
			m_errors.Add(error);
		}

		public DbError this[int iIndex]
		{
			get
			{
				return m_errors[iIndex];
			}
		}

		public void CopyTo(System.Array array, int index)
		{
			// A DbError[] target takes the typed list copy; any other array goes through the
			// list's non-generic copy, which checks element types at run time.
			if(array is DbError[])
			{
				DbError[] errors = array as DbError[];
                m_errors.CopyTo(errors, index);
			}
			else
				((System.Collections.ICollection)m_errors).CopyTo(array, index);
		}

		#region ICollection Members

		public int Count
		{
			get
			{
				return m_errors.Count;				
			}
		}

		public bool IsSynchronized
		{
			get
			{
				// Not synchronized; SyncRoot returns the collection itself so callers can lock on
				// it.
				return false;
			}
		}

		public object SyncRoot
		{
			get
			{
				return this;
			}
		}

		#endregion

		#region IEnumerable Members

		public System.Collections.IEnumerator GetEnumerator()
		{
			return m_errors.GetEnumerator();
		}

		#endregion
	}
}
