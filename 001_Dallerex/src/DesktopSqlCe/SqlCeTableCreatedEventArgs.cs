/*
 * Event arguments that carry a table name, set at construction and read-only, together with the
 * matching handler delegate type.
 */
using System;
using Dallerex.Data;

namespace Dallerex.DesktopSqlCe
{
	public class SqlCeTableCreatedEventArgs : EventArgs
	{
		private string	m_strTableName;

		public SqlCeTableCreatedEventArgs(string strTableName)
		{
			m_strTableName = strTableName;
		}

		public string TableName
		{
			get
			{
				return m_strTableName;
			}
		}
	}

	public delegate void SqlCeTableCreatedEventHandler(object sender, SqlCeTableCreatedEventArgs e);
}
