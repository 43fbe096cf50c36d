using System;
using System.Collections;
using System.Collections.Generic;

namespace Dallerex.DesktopSqlCe
{
  /// <summary>
  /// A collection of SqlCeForeignKeys.
  /// </summary>
  public class SqlCeForeignKeyCollection
    : IList
  {
    /// <summary>
    /// Backed by a List, so duplicate names and null entries are accepted, since Add checks
    /// neither.
    /// </summary>
    private List<SqlCeForeignKey> m_list = new List<SqlCeForeignKey>();

    #region Constructors

    /// <summary>
    /// Default SqlCeForeignKeyCollection constructor.
    /// </summary>
    public SqlCeForeignKeyCollection()
    {
    }

    #endregion

    #region Public Methods

    /// <summary>
    /// Removes all SqlCeForeignKeys from the SqlCeForeignKeyCollection.
    /// </summary>
    public void Clear()
    {
      m_list.Clear();
    }

    /// <summary>
    /// Determines if the collection contains the specified key.
    /// </summary>
    /// <returns>True if the collection contains the SqlCeForeignKey.</returns>
    public bool Contains(string strForKeyName)
    {
      // This lowercases both names with the current culture, while IndexOf(string) uses a
      // case-insensitive comparer. The two can disagree for some characters. A null name, or an
      // entry with a null Name, throws NullReferenceException.
      string strForKeyLwr = strForKeyName.ToLower();

      for (int i = 0; i < m_list.Count; i++)
      {
        if (m_list[i].Name.ToLower() == strForKeyLwr)
        {
          return true;
        }
      }

      return false;
    }

    /// <summary>
    /// Returns the index of the specified SqlCeForeignKey.
    /// </summary>
    /// <param name="fk">The SqlCeForeignKey to whose index is to be returned.</param>
    /// <returns>The index of the specified SqlCeForeignKey.</returns>
    public int IndexOf(SqlCeForeignKey fk)
    {
      for (int i = 0; i < m_list.Count; i++)
      {
        if (m_list[i] == fk)
        {
          return i;
        }
      }

      return -1;
    }

    /// <summary>
    /// Returns the index, if any, of the SqlCeForeignKey with the given name.
    /// </summary>
    /// <param name="strName">SqlCeForeignKey Name to search for.</param>
    /// <returns>The index of SqlCeForeignKey.</returns>
    public int IndexOf(string strName)
    {
      StringComparer sc = StringComparer.CurrentCultureIgnoreCase;

      for (int i = 0; i < m_list.Count; i++)
      {
        if (0 == sc.Compare(strName, m_list[i].Name))
        {
          return i;
        }
      }

      return -1;
    }

    /// <summary>
    /// Add a new foreign key to the collection.
    /// </summary>
    public int Add(SqlCeForeignKey forKey)
    {
      // The count taken before the add is the index the new key lands at.
      int iNewIndex = m_list.Count;

      m_list.Add(forKey);

      return iNewIndex;
    }

    /// <summary>
    /// Insert the SqlCeForeignKey at the specified index.
    /// </summary>
    public void Insert(int index, SqlCeForeignKey fk)
    {
      m_list.Insert(index, fk);
    }

    /// <summary>
    /// Remove the SqlCeForeignKey from the collection.
    /// </summary>
    /// <param name="forKey">The SqlCeForeignKey to be removed.</param>
    public void Remove(SqlCeForeignKey forKey)
    {
      m_list.Remove(forKey);
    }

    #endregion

    #region Public Properties

    /// <summary>
    /// Indexer of the SqlCeForeignKeyCollection.
    /// </summary>
    public SqlCeForeignKey this[int iIndex]	
    {
      get { return m_list[iIndex]; }
      set { m_list[iIndex] = value; }
    }

    /// <summary>
    /// SqlCeForeignKey indexer of the specified name.
    /// </summary>
    /// <param name="strForKeyName">Name of the SqlCeForeignKey to be indexed.</param>
    public SqlCeForeignKey this[string strForKeyName]	// indexer
    {
      get 
      {
        // An unknown name makes IndexOf return -1, so the list indexer throws
        // ArgumentOutOfRangeException. The setter behaves the same way.
        int i = IndexOf(strForKeyName);
        return m_list[i];
      }
      set 
      {
        int i = IndexOf(strForKeyName);
        m_list[i] = value;
      }
    }

    /// <summary>
    /// True if the SqlCeForeignKeyCollection contains the specified SqlCeForeignKey.
    /// </summary>
    public bool Contains(SqlCeForeignKey fk)
    {
      return m_list.Contains(fk);
    }

    #endregion

    #region IList Members

    int IList.Add(object value)
    {
      // A null value fails the type test and throws, even though the typed Add accepts null.
      if (value is SqlCeForeignKey)
      {
        return Add(value as SqlCeForeignKey);
      }

      throw new Exception("Parameter is not a SqlCeForeignKey.");
    }

    public bool Contains(object value)
    {
      // Unlike the other IList members, a value of another type returns false instead of throwing.
      return value is SqlCeForeignKey && m_list.Contains(value as SqlCeForeignKey);
    }

    int IList.IndexOf(object value)
    {
      if (value is SqlCeForeignKey)
      {
        return IndexOf(value as SqlCeForeignKey);
      }

      throw new Exception("Parameter is not a SqlCeForeignKey.");
    }

    void IList.Insert(int index, object value)
    {
      if (value is SqlCeForeignKey)
      {
        Insert(index, value as SqlCeForeignKey);
        return;
      }

      throw new Exception("Parameter is not a SqlCeForeignKey.");
    }

    public bool IsFixedSize
    {
      get { return false; }
    }

    public bool IsReadOnly
    {
      get { return false; }
    }

    void IList.Remove(object value)
    {
      if (value is SqlCeForeignKey)
      {
        m_list.Remove((SqlCeForeignKey)value);
        return;
      }

      throw new Exception("Parameter is not a SqlCeForeignKey.");
    }

    public void RemoveAt(int index)
    {
      m_list.RemoveAt(index);
    }

    object IList.this[int index]
    {
      get
      {
        return m_list[index];
      }
      set
      {
        // Values of another type, including null, are ignored without an error.
        if (value is SqlCeForeignKey)
        {
          m_list[index] = value as SqlCeForeignKey;
        }
      }
    }

    #endregion

    #region ICollection Members

    void ICollection.CopyTo(Array array, int index)
    {
      throw new Exception("The method or operation is not implemented.");
    }

    public int Count
    {
      get { return m_list.Count; }
    }

    public bool IsSynchronized
    {
      get { return false; }
    }

    public object SyncRoot
    {
      get { throw new Exception("The method or operation is not implemented."); }
    }

    #endregion

    #region IEnumerable Members

    public IEnumerator GetEnumerator()
    {
      // The List enumerator throws InvalidOperationException if the collection changes during
      // enumeration.
      return m_list.GetEnumerator();
    }

    #endregion
  }
}
