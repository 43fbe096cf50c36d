/*
 * Event arguments holding one inserted row's number and any exception, plus the inherited Cancel
 * flag, which a handler can set.
 */
using System;
using System.ComponentModel;

namespace Dallerex.Data
{

	public class RowInsertedCancelEventArgs : CancelEventArgs
	{
		int			m_nRowNumber;
		int			m_nRowCount = -1;
		Exception	m_exception;

		public RowInsertedCancelEventArgs(int nRowNumber, int nRowCount, Exception exception)
		{
			m_nRowNumber = nRowNumber;
			m_nRowCount = nRowCount;
			m_exception  = exception;
		}

		public int RowNumber
		{
			get
			{
				return m_nRowNumber;
			}
		}
		
		public Exception Exception
		{
			get
			{
				return m_exception;
			}
		}
	}
}
