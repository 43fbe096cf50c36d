/*
 * Event data for a row transfer: the DataRow, its row number, the total row count and a state of
 * Updating or Updated, defaulting to Updating. It inherits the Cancel flag from CancelEventArgs.
 */
using System.Data;
using System.ComponentModel;

namespace Dallerex.DesktopSqlCe
{
	public class SqlCeRowTransferEventArgs : CancelEventArgs
	{
		private DataRow m_row;
		private int m_nRowNumber;
		private int m_nRowCount;
		private TransferState m_state = TransferState.Updating;
	
		internal SqlCeRowTransferEventArgs(DataRow row, int nRowNumber, int nRowCount, TransferState mode)
		{
			m_row = row;
			m_state = mode;
			m_nRowNumber = nRowNumber;
			m_nRowCount = nRowCount;
		}


		public int RowNumber
		{
			get { return m_nRowNumber; }
		}

		public int RowCount
		{
			get { return m_nRowCount; }
		}

		public DataRow Row
		{
			get { return m_row; }
		}

		public TransferState State
		{
			get { return m_state; }
		}
	}

	public delegate void SqlCeRowTransferEventHandler(object sender, SqlCeRowTransferEventArgs e);

	public enum TransferState
	{
		Updating,
		Updated
	}
}
