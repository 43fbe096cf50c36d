/*
 * Hands a row's number and the total row count to row-loaded event handlers; as a CancelEventArgs,
 * it also carries a settable Cancel flag.
 */
using System.ComponentModel;

namespace Dallerex.DesktopSqlCe
{
	public class SqlCeRowLoadedEventArgs : CancelEventArgs
	{
        private int m_nRowNumber;

        private int m_nRowCount;

		/// <summary>
		/// Stores both values without checks, so nothing ties the row number to the count's range.
		/// </summary>
		public SqlCeRowLoadedEventArgs(int nRowNumber,int nRowCount)
		{
            m_nRowNumber = nRowNumber;
            m_nRowCount = nRowCount;
		}

        public int RowNumber
        {
            get{ return m_nRowNumber; }
        }

        public int RowCount
        {
            get{ return m_nRowCount; }
        }
	}

	public delegate void SqlCeRowLoadedEventHandler(object sender, SqlCeRowLoadedEventArgs e);
}
