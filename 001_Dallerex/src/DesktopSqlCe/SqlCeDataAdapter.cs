/*
 * Specializes DbDataAdapter for SqlCe commands. The command properties store through the base and
 * read back cast to SqlCeCommand, and the row-update hooks create SqlCe event-argument types.
 * RowUpdating and RowUpdated handlers live in the component's Events list under two private static
 * keys. OnRowUpdating and OnRowUpdated fetch them from there, so only handlers added through these
 * events are raised.
 */
using System.Data;
using System.Data.Common;

using Dallerex;

namespace Dallerex.DesktopSqlCe
{
  public class SqlCeDataAdapter : DbDataAdapter
  {

    private bool m_bDisposed = false;

    public SqlCeDataAdapter()
    {
    }

    public SqlCeDataAdapter( SqlCeCommand selectCommand )
      : base()
    {
      SelectCommand = selectCommand;
    }

    public SqlCeDataAdapter( string strSelect, SqlCeConnection connection )
      : base()
    {
      SelectCommand = new SqlCeCommand( strSelect, connection );
    }

    public SqlCeDataAdapter( string strSelect, string strConnection )
      : base()
    {
      // Builds a new connection from the string; nothing here opens it.
      SqlCeConnection conn = new SqlCeConnection( strConnection );
      SelectCommand = new SqlCeCommand( strSelect, conn );
    }

    ~SqlCeDataAdapter()
    {
      Dispose( false );
    }

    public new SqlCeCommand SelectCommand
    {
      get
      {
        // Returns null when the base holds a command of another type, because "as" yields null on
        // a failed cast.
        return base.SelectCommand as SqlCeCommand;
      }
      set
      {
        base.SelectCommand = value;
      }
    }

    public new SqlCeCommand InsertCommand
    {
      get
      {
        return base.InsertCommand as SqlCeCommand;
      }
      set
      {
        base.InsertCommand = value;
      }
    }

    public new SqlCeCommand UpdateCommand
    {
      get
      {
        return base.UpdateCommand as SqlCeCommand;
      }
      set
      {
        base.UpdateCommand = value;
      }
    }

    public new SqlCeCommand DeleteCommand
    {
      get
      {
        return base.DeleteCommand as SqlCeCommand;
      }
      set
      {
        base.DeleteCommand = value;
      }
    }

    protected override RowUpdatedEventArgs CreateRowUpdatedEvent( DataRow dataRow, IDbCommand command, StatementType statementType, DataTableMapping tableMapping )
    {
      return new SqlCeRowUpdatedEventArgs( dataRow, command, statementType, tableMapping );
    }

    protected override RowUpdatingEventArgs CreateRowUpdatingEvent( DataRow dataRow, IDbCommand command, StatementType statementType, DataTableMapping tableMapping )
    {
      return new SqlCeRowUpdatingEventArgs( dataRow, command, statementType, tableMapping );
    }

    protected override void OnRowUpdated( RowUpdatedEventArgs value )
    {
      // The cast succeeds for arguments made by CreateRowUpdatedEvent; arguments of another
      // RowUpdatedEventArgs type would throw InvalidCastException.
      SqlCeRowUpdatedEventHandler handler = this.Events[EventRowUpdated] as SqlCeRowUpdatedEventHandler;
      if ( handler != null )
        handler( this, (SqlCeRowUpdatedEventArgs)value );
    }

    protected override void OnRowUpdating( RowUpdatingEventArgs value )
    {
      SqlCeRowUpdatingEventHandler handler = this.Events[EventRowUpdating] as SqlCeRowUpdatingEventHandler;
      if ( handler != null )
        handler( this, (SqlCeRowUpdatingEventArgs)value );
    }

    /// <summary>
    /// Two distinct key objects, so each event keeps its own handler list in Events.
    /// </summary>
    private static readonly object EventRowUpdated = new object();
    private static readonly object EventRowUpdating = new object();

    public event SqlCeRowUpdatingEventHandler RowUpdating
    {
      add
      {
        Events.AddHandler( EventRowUpdating, value );
      }
      remove
      {
        Events.RemoveHandler( EventRowUpdating, value );
      }
    }

    public event SqlCeRowUpdatedEventHandler RowUpdated
    {
      add
      {
        Events.AddHandler( EventRowUpdated, value );
      }
      remove
      {
        Events.RemoveHandler( EventRowUpdated, value );
      }
    }

    /// <summary>
    /// The flag makes repeated calls reach the base Dispose only once.
    /// </summary>
    protected override void Dispose( bool disposing )
    {
      if ( m_bDisposed )
        return;
      base.Dispose( disposing );
      m_bDisposed = true;
    }
  }
}
