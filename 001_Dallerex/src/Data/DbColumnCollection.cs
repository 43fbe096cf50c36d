/*
 * Keeps an ordered list of DbColumn objects and exposes it through typed members and through the
 * non-generic IList interface. The typed members forward straight to the inner List. The explicit
 * IList members first check that the value is a DbColumn and throw ArgumentException otherwise,
 * null included. Every lookup by name goes through IndexOf(string), so Find, Contains(string) and
 * the string indexer all share its case-insensitive, first-match rule.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Dallerex.Data
{
  public class DbColumnCollection : IList
  {
    /// <summary>
    /// Backing list in insertion order, unless Insert places a column elsewhere; every index this
    /// class hands out or accepts refers to it.
    /// </summary>
    protected List<DbColumn> m_columns = new List<DbColumn>();

    public DbColumnCollection()
    {
    }

    /// <summary>
    /// The index is read before the add, so it is where the new column lands: with three columns
    /// present, the new one gets 2.
    /// </summary>
    public int Add( DbColumn column )
    {
      int i = m_columns.Count;
      m_columns.Add( column );
      return i;
    }

    public void Remove( DbColumn column )
    {
      m_columns.Remove( column );
    }

    public bool Contains( DbColumn column )
    {
      return m_columns.Contains( column );
    }

    public int IndexOf( DbColumn column )
    {
      return m_columns.IndexOf( column );
    }

    /// <summary>
    /// Uses the current culture and ignores case, so "ID" matches "Id". If two columns share a
    /// name, the lower index wins. No match gives -1.
    /// </summary>
    public int IndexOf( string strColumnName )
    {
      StringComparer comp = StringComparer.CurrentCultureIgnoreCase;
      for ( int i = 0; i < m_columns.Count; i++ )
      {
        if ( comp.Compare( strColumnName, m_columns[i].Name ) == 0 )
          return i;
      }
      return -1;
    }

    /// <summary>
    /// Scans in order and returns the first column whose Identity flag is set, so with several such
    /// columns only the earliest is reported; -1 when none is set.
    /// </summary>
    public int FindIdentity()
    {
      for ( int i = 0; i < m_columns.Count; i++ )
      {
        if ( m_columns[i].Identity )
          return i;
      }
      return -1;
    }

    public int Find( string strColumnName )
    {
      return IndexOf( strColumnName );
    }

    public bool Contains( string strColumnName )
    {
      return IndexOf( strColumnName ) != -1;
    }

    public DbColumn this[int index]
    {
      get
      {
        return m_columns[index];
      }
    }

    /// <summary>
    /// Unlike IndexOf, an unknown name does not give -1 or null here but throws
    /// ArgumentOutOfRangeException.
    /// </summary>
    public DbColumn this[string strColumnName]
    {
      get
      {
        int i = IndexOf( strColumnName );
        if ( i != -1 )
          return m_columns[i];
        throw new ArgumentOutOfRangeException( "Column name not found: " + strColumnName );
      }
    }

    public void Insert( int index, DbColumn column )
    {
      m_columns.Insert( index, column );
    }

    #region IList interface methods

    /// <summary>
    /// Delegates to the typed Add, so the returned index follows the same count-before-add rule.
    /// </summary>
    int IList.Add( object value )
    {
      if ( value is DbColumn )
        return Add( value as DbColumn );
      throw new ArgumentException( "Value is not a DbColumn." );
    }

    public void Clear()
    {
      m_columns.Clear();
    }

    bool IList.Contains( object value )
    {
      if ( value is DbColumn )
        return m_columns.Contains( value as DbColumn );
      throw new ArgumentException( "Value is not a DbColumn." );
    }

    int IList.IndexOf( object value )
    {
      if ( value is DbColumn )
        return m_columns.IndexOf( value as DbColumn );
      throw new ArgumentException( "Value is not a DbColumn." );
    }

    void IList.Insert( int index, object value )
    {
      if ( value is DbColumn )
        m_columns.Insert( index, value as DbColumn );
      else
        throw new ArgumentException( "Value is not a DbColumn." );
    }

    public bool IsFixedSize
    {
      get
      {
        return false;
      }
    }

    public bool IsReadOnly
    {
      get
      {
        return false;
      }
    }

    void IList.Remove( object value )
    {
      if ( value is DbColumn )
        m_columns.Remove( value as DbColumn );
      else
        throw new ArgumentException( "Value is not a DbColumn." );
    }

    public void RemoveAt( int index )
    {
      m_columns.RemoveAt( index );
    }

    object IList.this[int index]
    {
      get
      {
        return m_columns[index];
      }
      set
      {
        if ( value is DbColumn )
          m_columns[index] = value as DbColumn;
        else
          throw new ArgumentException( "Value is not a DbColumn." );
      }
    }

    #endregion // IList interface methods

    #region ICollection interface methods

    void ICollection.CopyTo( System.Array array, int index )
    {
      throw new Exception( "The method or operation is not implemented." );
    }

    public int Count
    {
      get
      {
        return m_columns.Count;
      }
    }

    public bool IsSynchronized
    {
      get
      {
        return false;
      }
    }

    public object SyncRoot
    {
      get
      {
        throw new Exception( "The method or operation is not implemented." );
      }
    }

    #endregion // ICollection interface methods

    /// <summary>
    /// Hands out the inner list's enumerator, so adding or removing columns during enumeration
    /// makes its next step throw InvalidOperationException.
    /// </summary>
    public IEnumerator GetEnumerator()
    {
      return m_columns.GetEnumerator();
    }
  } // class DbColumnCollection
}
