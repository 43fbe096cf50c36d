/*
 * Fixes TypedColumnCollection to SqlCeColumn, either over a new DbColumnCollection or sharing one
 * passed in.
 */
using Dallerex.Data;

namespace Dallerex.DesktopSqlCe
{
	public class SqlCeColumnCollection : TypedColumnCollection<SqlCeColumn>
	{
		public SqlCeColumnCollection() : base( new DbColumnCollection() )
		{
		}
		
		public SqlCeColumnCollection( DbColumnCollection dbColumns ) : base( dbColumns )
		{
		}
	}
}
