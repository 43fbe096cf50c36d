/*
 * Holds a table's name and schema, two slots for caller data (an int and an object) and the
 * table's column collection. The collection is created with the table and the property always
 * returns that same instance, so callers add columns to it directly. LoadSchema does nothing in
 * this class.
 */
namespace Dallerex.Data
{
  public class DbTable
  {
    protected int m_nUserInt = 0;
    protected object m_userData = null;
    protected string m_strSchema = "";
    protected string m_strName = "";
    protected DbColumnCollection m_dbColumns = new DbColumnCollection();

    public DbTable( string strName )
    {
      m_strName = strName;
    }

    public string Name
    {
      get
      {
        return m_strName;
      }
      set
      {
        m_strName = value;
      }
    }

    public string Schema
    {
      get
      {
        return m_strSchema;
      }
      set
      {
        m_strSchema = value;
      }
    }

    public virtual int UserInt
    {
      get
      {
        return m_nUserInt;
      }
      set
      {
        m_nUserInt = value;
      }
    }

    public object UserData
    {
      get
      {
        return m_userData;
      }
      set
      {
        m_userData = value;
      }
    }

    public DbColumnCollection DbColumns
    {
      get
      {
        return m_dbColumns;
      }
    }

    public virtual void LoadSchema()
    {
    }
  }
}
