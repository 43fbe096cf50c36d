/*
 * Narrows the row-updated event arguments and their handler delegate to SqlCe types.
 */
using System.Data;
using System.Data.Common;

namespace Dallerex.DesktopSqlCe
{
  public class SqlCeRowUpdatedEventArgs : RowUpdatedEventArgs
  {
    public SqlCeRowUpdatedEventArgs( DataRow row, IDbCommand command, StatementType statementType, DataTableMapping tableMapping )
      : base( row, command, statementType, tableMapping )
    {
    }

    public new SqlCeCommand Command
    {
      get
      {
        // This is a direct cast: a null command gives null, and a command of another type throws
        // InvalidCastException.
        return (SqlCeCommand)base.Command;
      }
    }
  }

	public delegate void SqlCeRowUpdatedEventHandler(object sender, SqlCeRowUpdatedEventArgs e);
}
