/*
 * Builds insert, update and delete commands for a SqlCeDataAdapter by supplying SqlCe details to
 * DbCommandBuilder. While building statements, the base class calls back into ApplyParameterInfo,
 * GetParameterName and GetParameterPlaceholder. Whenever the DataAdapter changes, it calls
 * SetRowUpdatingHandler, which hooks the builder to the adapter's RowUpdating event. Each row
 * update then reaches the base RowUpdatingHandler, which supplies the generated command for that
 * row.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Globalization;

namespace Dallerex.DesktopSqlCe
{
  public class SqlCeCommandBuilder : DbCommandBuilder
  {
    private SqlCeRowUpdatingEventHandler m_rowUpdatingEventHandler;

    public SqlCeCommandBuilder()
    {
      // Makes generated update statements assign every column, not only the changed ones.
      SetAllValues = true;
    }

    /// <summary>
    /// Chains to the parameterless constructor, so SetAllValues is set before the adapter is
    /// attached.
    /// </summary>
    public SqlCeCommandBuilder( SqlCeDataAdapter adapter )
      : this()
    {
      DataAdapter = adapter;
    }

    protected override DbCommand InitializeCommand( DbCommand command )
    {
      // Prepares each command before the base initialization runs; a null command skips the
      // prepare.
      if ( command != null )
        command.Prepare();
      return base.InitializeCommand( command );
    }

    public new SqlCeDataAdapter DataAdapter
    {
      get
      {
        return base.DataAdapter as SqlCeDataAdapter;
      }
      set
      {
        SqlCeDataAdapter da = base.DataAdapter as SqlCeDataAdapter;
        // Detaches this builder's handler from the previous adapter so it stops answering that
        // adapter's row-updating events. Reassigning the same adapter keeps the handler. The base
        // setter then calls SetRowUpdatingHandler for the old adapter (which detaches) and the new.
        if ( da != value && da != null )
        {
          da.RowUpdating -= m_rowUpdatingEventHandler;
          m_rowUpdatingEventHandler = null;
        }
        base.DataAdapter = value;
      }
    }

    protected override void ApplyParameterInfo( DbParameter parameter, DataRow row, StatementType statementType, bool whereClause )
    {
      SqlCeParameter ceParam = parameter as SqlCeParameter;
      if ( ceParam != null )
      {
        // Reads the provider's schema row for the column. Scale and precision are unboxed as int
        // and then narrowed, because a boxed int cannot be unboxed directly to byte.
        int nColumnSize = (int)row["ColumnSize"];
        ceParam.SqlDbType = (SqlDbType)row["ProviderType"];
        ceParam.IsNullable = (bool)row["AllowDBNull"];
        ceParam.Scale = (byte)(int)row["NumericScale"];
        ceParam.Precision = (byte)(int)row["NumericPrecision"];
        // Columns larger than 8192 get size 0: a ColumnSize of 4000 stays 4000, while 1073741823
        // becomes 0.
        ceParam.Size = nColumnSize <= 8192 ? nColumnSize : 0;
      }
    }

    protected override string GetParameterName( string parameterName )
    {
      throw new NotSupportedException();
    }

    protected override string GetParameterName( int parameterOrdinal )
    {
      // Ordinal 3 gives "@p3"; InvariantCulture keeps the digits free of culture formatting.
      return "@p" + parameterOrdinal.ToString( CultureInfo.InvariantCulture );
    }

    protected override string GetParameterPlaceholder( int parameterOrdinal )
    {
      // Version 2 databases get the positional "?" marker; all others get the same "@pN" form as
      // GetParameterName. Reading the version requires the adapter's SelectCommand and its
      // Connection to be set.
      if ( DataAdapter != null && DataAdapter.SelectCommand.Connection.SqlCeDatabase.MajorVersion == 2 )
      {
        return "?";
      }
      else
      {
        return "@p" + parameterOrdinal.ToString( CultureInfo.InvariantCulture );
      }
    }

    protected override void SetRowUpdatingHandler( DbDataAdapter adapter )
    {
      SqlCeDataAdapter da = adapter as SqlCeDataAdapter;
      // Called with the current adapter when it is being replaced (or on Dispose): detach.
      if ( da != null && da == base.DataAdapter )
      {
        da.RowUpdating -= m_rowUpdatingEventHandler;
        m_rowUpdatingEventHandler = null;
      }
      else if ( da != null )
      {
        // A fresh delegate is kept in the field, so that exact instance can be removed when the
        // adapter is later replaced.
        m_rowUpdatingEventHandler = new SqlCeRowUpdatingEventHandler( SqlCeRowUpdatingHandler );
        da.RowUpdating += m_rowUpdatingEventHandler;
      }
    }

    private void SqlCeRowUpdatingHandler( object sender, SqlCeRowUpdatingEventArgs e )
    {
      this.RowUpdatingHandler( e );
    }
  }
}
