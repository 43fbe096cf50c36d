using System;
using System.Data;
using System.ComponentModel;
using System.Data.Common;

namespace Dallerex.DesktopSqlCe
{
  /// <summary>
  /// Summary description for SqlCeCommand.
  /// </summary>
  public class SqlCeCommand 
	: DbCommand
  {
    #region Constructors

    public SqlCeCommand()
    {
    }

    public SqlCeCommand(string strCommand)
    {
      m_cmd.CommandText = strCommand;
    }

    /// <summary>
    /// A null conn throws NullReferenceException; the command's database is taken from the
    /// connection at this point.
    /// </summary>
    public SqlCeCommand(string strCommand, SqlCeConnection conn)
    {
      m_cmd.CommandText = strCommand;
      m_cmd.Database = conn.SqlCeDatabase;
      m_conn = conn;
    }

    #endregion

    #region Destructor

    ~SqlCeCommand()
    {
      Dispose(false);
    }

    #endregion

    #region Overridden Methods

    public override void Cancel()
    {
      // Do nothing
    }

    public override void Prepare()
    {
      m_cmd.Prepare();
    }

    public override CommandType CommandType
    {
      get { return m_type; }
      set { m_type = value; }
    }

    public SqlCeDataReader ExecuteReader(CommandBehavior behavior)
    {
      SqlCeRowset rowset;

      switch (m_type)
      {
        case CommandType.Text:
          rowset = m_cmd.ExecuteQuery();
          break;
        case CommandType.TableDirect:
          // In TableDirect mode CommandText is a table name. The table is opened on IndexName,
          // which defaults to an empty string, and a connection must already be set.
          m_table = new SqlCeTable(m_conn.SqlCeDatabase, m_cmd.CommandText);
          rowset = m_table.Open(m_strIndex);
          break;
        default:
          throw new InvalidOperationException("Invalid command type: " + m_type.ToString());
      }

      return new SqlCeDataReader(rowset);
    }

    public SqlCeDataReader ExecuteReader()
    {
      return ExecuteReader(CommandBehavior.Default);
    }

    public override object ExecuteScalar()
    {
      // ExecuteScalar always runs CommandText as a query, whatever CommandType is set.
      SqlCeRowset rowset = m_cmd.ExecuteQuery();

      object obj = null;

      try
      {
        // A negative HResult on the rowset is turned into an InvalidOperationException carrying the
        // HResult text.
        if (rowset.HResult < 0)
        {
          HResult hResult = new HResult(rowset.HResult);
          throw new InvalidOperationException(hResult.ToString());
        }

        // Reads column ordinal 1 of the first row. The result stays null when there are no rows.
        if (rowset.MoveFirst())
        {
          obj = rowset.GetObject(1);
        }
      }
      finally
      {
        rowset.Close();
        rowset.Dispose();
      }

      return obj;
    }

    public override int ExecuteNonQuery()
    {
      // Only Text commands can run as non-queries; the count comes from the native command.
      if (m_type == CommandType.Text)
      {
        return m_cmd.Execute();
      }

      throw new InvalidOperationException("Wrong command type.");
    }

    public override int CommandTimeout
    {
      // The timeout always reads 0, and assigned values are discarded.
      get { return 0; }
      set { ; }
    }

    public SqlCeParameter CreateParameter()
    {
      return new SqlCeParameter();
    }

    public SqlCeConnection Connection
    {
      get { return m_conn; }
      // Also rebinds the native command's database, so a null connection throws
      // NullReferenceException.
      set { m_conn = value; m_cmd.Database = value.SqlCeDatabase;}
    }

    public override UpdateRowSource UpdatedRowSource
    {
      get { return UpdateRowSource.None; }
      set { ; }
    }

    public override string CommandText
    {
      get { return m_cmd.CommandText; }
      set { m_cmd.CommandText = value; }
    }

    public SqlCeParameterCollection Parameters
    {
      get { return m_cmd.Parameters; }
    }

    public string IndexName
    {
      get { return m_strIndex; }
      set { m_strIndex = value; }
    }

    public CommandReturns Returns
    {
      get { return m_return; }
      set { m_return = value; }
    }

    public IDbTransaction Transaction
    {
      get { return m_trans; }
      // A value that is not a SqlCeTransaction becomes null here. The DbTransaction setter throws
      // for such a value instead, and ignores null.
      set { m_trans = value as SqlCeTransaction; }
    }

    #endregion

    #region IDisposable Members

    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }

    protected override void Dispose(bool bDisposing)
    {
      // The guard makes repeated Dispose calls dispose the native command only once.
      if (m_bDisposed)
      {
        return;
      }

      m_cmd.Dispose();

      m_bDisposed = true;

      base.Dispose(bDisposing);
    }

    #endregion

    #region Fields

    /// <summary>
    /// Unmanaged SQL command.
    /// </summary>
    private SqlCeCmd2 m_cmd = new SqlCeCmd2();

    /// <summary>
    /// SqlCeConnection to which the SQl command belongs.
    /// </summary>
    private SqlCeConnection m_conn;

    /// <summary>
    /// The SqlCeTransaction executing this SqlCeCommand.
    /// </summary>
    private SqlCeTransaction m_trans;

    /// <summary>
    /// Command type: Text or table.
    /// </summary>
    private CommandType m_type = CommandType.Text;

    /// <summary>
    /// SqlCeTable if any, used with this SqlCeCommand.
    /// </summary>
    private SqlCeTable m_table;

    /// <summary>
    /// Name of the Index, if any, being used with TableDirect mode.
    /// </summary>
    private string m_strIndex = "";

    /// <summary>
    /// True if this object has been disposed.
    /// </summary>
    private bool m_bDisposed;

    /// <summary>
    /// Return values.
    /// </summary>
    private CommandReturns m_return;

    #endregion

		#region Abstract Overrides
		/// <summary>
		/// Creates a new instance of a <see cref="System.Data.Common.DbParameter"/> object.
		/// </summary>
    protected override DbParameter CreateDbParameter()
    {
      return new SqlCeParameter();
    }

		/// <summary>
		/// Gets or sets the <see cref="System.Data.Common.DbConnection"/> used by this instance of the <see cref="System.Data.Common.DbCommand"/>.
		/// </summary>
		protected override DbConnection DbConnection
		{
			get
			{
        return m_conn;
			}
			set
			{
	      // Assigning through DbCommand.Connection always throws; use the typed Connection
	      // property.
	      throw new Exception("The method or operation is not implemented.");
      }
		}

		/// <summary>
		/// Gets the collection of <see cref="System.Data.Common.DbParameter"/> objects.
		/// </summary>
		protected override DbParameterCollection DbParameterCollection
		{
			get
			{
        return m_cmd.Parameters;
			}
		}

		/// <summary>
		/// Gets or sets the <see cref="System.Data.Common.DbTransaction"/> within which this <see cref="System.Data.Common.DbCommand"/> object executes.
		/// </summary>
		protected override DbTransaction DbTransaction
		{
			get
			{
        return m_trans;
			}
			set
			{
        if (value != null)
        {
          if (value is SqlCeTransaction)
          {
            m_trans = value as SqlCeTransaction;
          }
          else
          {
            throw new ArgumentException("Value is not an SqlCeTransaction object.");
          }
        }
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the command object should be visible in a Customized Interface control.
		/// </summary>
		public override bool DesignTimeVisible
		{
			get
			{
				return false;
			}
			set
			{
				throw new NotSupportedException();
			}
		}

		/// <summary>
		/// Executes the command text against the connection.
		/// </summary>
		/// <param name="behavior">An instance of <see cref="System.Data.CommandBehavior"/>.</param>
		/// <returns>A <see cref="System.Data.Common.DbDataReader"/>.</returns>
		protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
		{
			// Routes DbCommand.ExecuteReader to the typed reader, so both follow the same
			// CommandType rules.
			return ExecuteReader(behavior);
		}
		#endregion
  }
}
