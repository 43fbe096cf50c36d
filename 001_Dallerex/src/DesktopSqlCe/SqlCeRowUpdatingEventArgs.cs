/*
 * Narrows the row-updating event arguments to SqlCe types; unlike the row-updated form, the
 * command can also be replaced.
 */
using System.Data;
using System.Data.Common;

namespace Dallerex.DesktopSqlCe
{
  public class SqlCeRowUpdatingEventArgs : RowUpdatingEventArgs
  {
    public SqlCeRowUpdatingEventArgs( DataRow row, IDbCommand command, StatementType statementType, DataTableMapping tableMapping )
      : base( row, command, statementType, tableMapping )
    {
    }

    public new SqlCeCommand Command
    {
      get
      {
        return (SqlCeCommand)base.Command;
      }
      set
      {
        // The setter accepts only a SqlCeCommand, so the getter's cast cannot fail for values
        // stored through it.
        base.Command = value;
      }
    }
  }

	public delegate void SqlCeRowUpdatingEventHandler(object sender, SqlCeRowUpdatingEventArgs e);
}
