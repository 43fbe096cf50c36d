/*
 * Typed collection of SqlCeTable objects built on a DbTableCollection; the parameterless
 * constructor wraps a newly created one, and the other wraps the caller's.
 */
using Dallerex.Data;

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Strongly typed SqlCeTable collection.
	/// </summary>
	public class SqlCeTableCollection : TypedTableCollection<SqlCeTable>
	{
		public SqlCeTableCollection()
		   : base(new DbTableCollection())
		{}

        public SqlCeTableCollection(DbTableCollection dbTables)
			: base(dbTables)
		{}
	}
}
