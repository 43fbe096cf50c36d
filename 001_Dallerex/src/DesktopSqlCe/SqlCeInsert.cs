/*
 * Inserts many rows into one table through an open rowset instead of executing SQL text for each
 * row. Open must come first: it checks that the database is open, releases any earlier rowset,
 * opens the named table and prepares an empty row. Callers then set column values and call Insert
 * for each row. Close and Dispose release the rowset.
 */
using System;
using Dallerex.Data;

namespace Dallerex.DesktopSqlCe
{
	// Class encapsulated an inser operation that allows multiple inserts using the same
	//  data structure and avoids the overhead involved with the command execution path

	public class SqlCeInsert : IDisposable
	{
		private SqlCeDatabase m_dbSqlCe;
		private SqlCeRowset m_rowset;

		public SqlCeInsert(SqlCeDatabase dbSqlCe)
		{
			m_dbSqlCe = dbSqlCe;
		}

		public SqlCeInsert(SqlCeConnection connection)
		{
			m_dbSqlCe = connection.SqlCeDatabase;
		}

		~SqlCeInsert()
		{
			Dispose(false);
		}

		protected void Dispose(bool bDisposing)
		{
			Close();
		}

		public void Close()
		{
			if (m_rowset != null)
			{
				m_rowset.Dispose();
				m_rowset = null;
			}
		}

		public void Open(string strTable)
		{
			if (!m_dbSqlCe.IsOpen)
			{
				throw new InvalidOperationException("Database not open.");
			}
     
			SqlCeTable table = new SqlCeTable(m_dbSqlCe, strTable);

			Close();
			m_rowset = table.Open();
			m_rowset.PrepareRow();
		}

		/// <summary>
		/// On failure the device's error list is fetched over the database's pipe and thrown. A
		/// fresh row is prepared only after a successful insert.
		/// </summary>
		public void Insert()
		{
			if (!m_rowset.Insert())
			{
				throw SqlCeException.FromDevice(m_dbSqlCe.GetPipe());
			}

			m_rowset.PrepareRow();
		}

		public void SetValue(int iColumn, object value)
		{
			m_rowset.SetValue(iColumn, value);
		}

		public void SetValue(string strColumn, object value)
		{
			m_rowset.SetValue(strColumn, value);
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
