/*
 * Base database that owns a table collection, which subclasses fill by overriding the empty
 * LoadSchema.
 */
namespace Dallerex.Data
{
	public class DbDatabase
	{
		protected DbTableCollection m_dbTables = new DbTableCollection();

		public DbDatabase()
		{
		}

		public DbTableCollection DbTables
		{
			get { return m_dbTables; }
		}

		public virtual void LoadSchema()
		{
		}
	}
}
