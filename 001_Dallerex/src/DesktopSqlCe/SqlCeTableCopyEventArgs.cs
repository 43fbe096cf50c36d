using System;

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Contains reference to a TableCopyStatus. 
	/// Used with per-row and per-table status events when 
	/// calling SqlCeTable.Copy(..).
	/// </summary>
	public class SqlCeTableCopyEventArgs : EventArgs
	{
		private TableCopyStatus m_status;

		/// <summary>
		/// Keeps the given status object rather than a copy, so changes to it are visible to every
		/// handler.
		/// </summary>
		public SqlCeTableCopyEventArgs(TableCopyStatus status)
		{
			m_status = status;
		}

		public TableCopyStatus Status
		{
			get
			{
				return m_status;
			}
		}
	}

	public enum TableCopyStatus
	{
		Done,
		Error,
		Progress
	}
}
