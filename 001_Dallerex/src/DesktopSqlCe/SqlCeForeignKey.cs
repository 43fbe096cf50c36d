/*
 * Holds one foreign key constraint of a CE table, parsed from a byte record, and writes the SQL
 * that adds or drops it. The constructor reads five strings, then finds the referenced table in
 * the database's table collection, adding it there when it is absent, and leaves both column
 * collections empty. DropCommand and GetCreateCommand quote the table, constraint and column
 * names, and CreateCommand is the double-quoted form.
 */
using System;
using System.Text;
using System.Data;

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// A foreign key constraint on a CE table.
	/// </summary>
	public class SqlCeForeignKey
	{
		private SqlCeTable					m_tableFk;
		private SqlCeTable					m_tablePk;
		private string						m_strName;
		private string						m_strUpdate;
		private string						m_strDelete;
		/// <summary>
		/// This class only reads the column collections; callers reach them through FKColumns and
		/// PKColumns, in the order the create command lists them.
		/// </summary>
		private SqlCeColumnCollection		m_arrFkColumns = new SqlCeColumnCollection();
		private SqlCeColumnCollection		m_arrPkColumns = new SqlCeColumnCollection();

		public SqlCeForeignKey(SqlCeTable table, byte[] data, int iIndex)
		{
			// Each field is read with a limit of 256 and the offset then moves 258, so field n
			// starts at iIndex + 258 * n; the delete action, the fifth field, starts at iIndex +
			// 1032.
			int iEnd = iIndex;

			SqlCeDatabase	db = table.Database;
			m_tableFk = table;
            m_strName = SqlCeConvert.GetString(data, iEnd, 256);
			iEnd += 258;
            string strPKTable = SqlCeConvert.GetString(data, iEnd, 256);
			iEnd += 258;
            string strPKName = SqlCeConvert.GetString(data, iEnd, 256);
			iEnd += 258;
            m_strUpdate = SqlCeConvert.GetString(data, iEnd, 256);
			iEnd += 258;
            m_strDelete = SqlCeConvert.GetString(data, iEnd, 256);
			iEnd += 258;

            // Table name and FK name are swapped, it's an error in SQL CE
            if(db.Tables.Contains(strPKTable) == true)
            {
                // A table the database already knows is shared, so every key that references it
                // holds the same object.
                m_tablePk = db.Tables[strPKTable];
            }
            else
            {
                // Added to db.Tables so that keys loaded later (a cycle, or a key on itself)
                // find it there rather than loading it again.
                m_tablePk = new SqlCeTable(db, strPKTable);
                db.Tables.Add(m_tablePk);
            }
		}

		public string Name
		{
			get { return m_strName; }
		}

		public SqlCeTable Table
		{
			get { return m_tableFk; }
		}

		public SqlCeTable RefTable
		{
			get { return m_tablePk; }
		}

		public string OnDelete
		{
			get { return m_strDelete; }
		}

		public string OnUpdate
		{
			get { return m_strUpdate; }
		}

		public SqlCeColumnCollection FKColumns
		{
			get { return m_arrFkColumns; }
		}

		public SqlCeColumnCollection PKColumns
		{
			get { return m_arrPkColumns; }
		}

		public override string ToString()
		{
			return m_strName;
		}

		public string DropCommand
		{
			get 
			{
				StringBuilder cmd = new StringBuilder(1024);
				// Always double-quoted, whatever delimiter GetCreateCommand would use.
				cmd.Append("ALTER TABLE \"");
				cmd.Append(m_tableFk.Name);
				cmd.Append("\" DROP CONSTRAINT \"");
				cmd.Append(m_strName);			
				cmd.Append("\"");			
				return cmd.ToString();
			}
		}

		public string GetCreateCommand(ColumnDelimiter delim)
		{
			StringBuilder cmd = new StringBuilder(4096);

			// Use different quotes depending on the delimiter chosen
			string strOpen, strClose;
			// Any delimiter other than DoubleQuote gives square brackets.
			if (delim == ColumnDelimiter.DoubleQuote)
			{
				strOpen = "\"";
				strClose = "\"";
			}
			else 
			{
				strOpen = "[";
				strClose = "]";
			}

			cmd.Append("ALTER TABLE ").Append(strOpen);
			cmd.Append(m_tableFk.Name).Append(strClose);

			cmd.Append(" ADD CONSTRAINT ").Append(strOpen);
			cmd.Append(m_strName).Append(strClose);

			cmd.Append(" FOREIGN KEY (");
			// Names are joined with ", ": FK columns A and B give ("A", "B") with double quotes or
			// ([A], [B]) with brackets.
			for (int iColumn = 0; iColumn < m_arrFkColumns.Count; iColumn++)
			{
				SqlCeColumn column = m_arrFkColumns[iColumn];
				if (iColumn > 0)
				{
					cmd.Append(", ");
				}
				cmd.Append(strOpen);
				cmd.Append(column.Name);
				cmd.Append(strClose);
			}

			cmd.Append(") REFERENCES ").Append(strOpen);
			cmd.Append(m_tablePk.Name).Append(strClose);
			cmd.Append(" (");

			for (int iColumn = 0; iColumn < m_arrPkColumns.Count; iColumn++)
			{
				SqlCeColumn column = m_arrPkColumns[iColumn];
				if (iColumn > 0)
				{
					cmd.Append(", ");
				}
				cmd.Append(strOpen);
				cmd.Append(column.Name);
				cmd.Append(strClose);
			}

			// The update and delete actions are appended as read from the record, without quoting.
			cmd.Append(") ON UPDATE ");
			cmd.Append(m_strUpdate);

			cmd.Append(" ON DELETE ");
			cmd.Append(m_strDelete);

			return cmd.ToString();
		}

		public string CreateCommand
		{
			get 
			{	
				return GetCreateCommand(ColumnDelimiter.DoubleQuote);
			}
		}
	}
}
