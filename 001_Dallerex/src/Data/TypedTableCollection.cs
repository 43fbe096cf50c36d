/*
 * Presents a DbTableCollection as a list of one DbTable subtype T, forwarding every operation to
 * the collection given to the constructor and keeping no state of its own. The typed members pass
 * T values straight through. The explicit non-generic IList members first check that the object is
 * a T and throw ArgumentException otherwise. Typed reads cast with as, so an element of another
 * DbTable type comes back as null rather than throwing.
 */
using System.Collections;
using Dallerex.Data;

namespace Dallerex.Data {
	public class TypedTableCollection<T> : IList where T : DbTable {
		/// <summary>
		/// Backing collection; all counts, positions and contents come from it.
		/// </summary>
		DbTableCollection m_tables;

		public TypedTableCollection(DbTableCollection tables) {
			m_tables = tables;
		}


		#region IList Members
		public int Add(T table){
			return m_tables.Add(table);
		}

		public bool Contains(T table){
			return m_tables.Contains(table);
		}
	
		public bool Contains(string strTableName) {
			return m_tables.Contains(strTableName);
		}

		public int IndexOf(T table) {
			return m_tables.IndexOf(table);
		}

		public int IndexOf(string strTableName) {
			return m_tables.IndexOf(strTableName);
		}

		public void Insert(int index, T table) {
			m_tables.Insert(index, table);
		}

		public void Remove(T table) {
			m_tables.Remove(table);
		}
	
		/// <summary>
		/// Read-only typed view: an element at this position that is not a T yields null.
		/// </summary>
		public T this[int index] {
			get { return m_tables[index] as T; } 
		}

		/// <summary>
		/// The name lookup is done by the backing collection, and a table that is not a T yields
		/// null here as well.
		/// </summary>
		public T this[string strTableName] {
			get { return m_tables[strTableName] as T; }
		}

		int IList.Add(object value) {
			if (value is T)
				return Add(value as T);
			throw new System.ArgumentException("Value is not a DbTable-derived type.");
		}

		public void Clear() {
			m_tables.Clear();
		}

		/// <summary>
		/// A non-T argument throws instead of returning false, so callers of the untyped interface
		/// must not probe with arbitrary objects.
		/// </summary>
		bool IList.Contains(object value) {
			if (value is T)
				return Contains(value as T);
			throw new System.ArgumentException("Value is not a DbTable-derived type.");
		}

		int IList.IndexOf(object value) {
			if (value is T)
				return IndexOf(value as T);
			throw new System.ArgumentException("Value is not a DbTable-derived type.");
		}

		void IList.Insert(int index, object value) {
			if (value is T) {
				Insert(index, value as T);
				return;
			}
			throw new System.ArgumentException("Value is not a DbTable-derived type.");
		}

		public bool IsFixedSize {
			get { return m_tables.IsFixedSize; }
		}

		public bool IsReadOnly {
			get { return m_tables.IsReadOnly; }
		}

		void IList.Remove(object value) {
			if (value is T) {
				Remove(value as T);
				return;
			}
			throw new System.ArgumentException("Value is not a DbTable-derived type.");			
		}

		public void RemoveAt(int index) {
			m_tables.RemoveAt(index);
		    }

		/// <summary>
		/// Untyped indexer: get returns the stored element without the T cast, while set accepts
		/// only a T.
		/// </summary>
		object IList.this[int index] {
			get { return m_tables[index]; }
			set {
				if (value is T) {
					m_tables[index] = value as T;
					return;
				}
				throw new System.ArgumentException("Value is not a DbTable-derived type.");
			}
		}
		#endregion		
		


		#region ICollection Members

		public void CopyTo(System.Array array, int index) {
			throw new System.Exception("The method or operation is not implemented.");
		}

		public int Count {
			get { return m_tables.Count; }
		}

		public bool IsSynchronized {
			get { return m_tables.IsSynchronized; }
		}

		public object SyncRoot {
			get { throw new System.Exception("The method or operation is not implemented."); }
		}

		#endregion

		#region IEnumerable Members

		public System.Collections.IEnumerator GetEnumerator() {
			return m_tables.GetEnumerator();
		}

		#endregion
	}
}
