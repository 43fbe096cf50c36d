using System;
using System.Text;

namespace Dallerex.DesktopSqlCe
{
	public struct CeFlashInfo
	{
		// member variables
		public string	m_strFlashPath;
		public long		m_nFreeCallerBytes;
		public long		m_nTotalBytes;
		public long		m_nTotalFreeBytes;
	}

	/// <summary>
	/// Summary description for CeFlashBrowser
	/// </summary>
	public class CeFlashBrowser
	{
		// member variables
		private CeFlashInfo []	m_arrFlashInfo;
		private int				m_nFlashCards;

		/// <summary>
		/// Constructor
		/// </summary>
		public CeFlashBrowser(Pipe pipe)
		{
			// 544 bytes per record: a 520-byte path of 260 UTF-16 chars, then three 8-byte values.
			const int		nRecordSize	= 544; // based on FlashInfo definition
			
			pipe.Write( CommandCode.BrowseFlash );

			if( pipe.WaitFor( CommandCode.FlashList ) )
			{
				PipeMessage		msg = pipe.GetMessage();

				// The first 4 bytes hold the card count, and records start at offset 4.
				m_nFlashCards = BitConverter.ToInt32(msg.Data, 0);

				// With a count of zero or less, the array is never created.
				if( m_nFlashCards > 0 )
				{
					m_arrFlashInfo	= new CeFlashInfo[m_nFlashCards];
					for(int	i=0; i<m_nFlashCards; i++)
					{
						// For card 1 the path starts at 548 and the three values at 1068, 1076 and
						// 1084. Trailing NULs are trimmed.
						m_arrFlashInfo[i].m_strFlashPath		= Encoding.Unicode.GetString(msg.Data, i*nRecordSize + 4, 260 * 2).TrimEnd(new char[] {'\0'});
						m_arrFlashInfo[i].m_nFreeCallerBytes	= BitConverter.ToInt64(msg.Data, i*nRecordSize + 260*2+4);
						m_arrFlashInfo[i].m_nTotalBytes		= BitConverter.ToInt64(msg.Data, i*nRecordSize + 260*2+8+4);
						m_arrFlashInfo[i].m_nTotalFreeBytes	= BitConverter.ToInt64(msg.Data, i*nRecordSize + 260*2+16+4);
					}
				}
			}
			else
			{
				// Wait failed -- timeout
				throw new PipeException( "Timeout waiting for flash list" );
			}
		}

		/// <summary>
		/// Indexed accessor for CeFlashInfo [] object
		/// </summary>
		/// <param name="idx"></param>
		/// <returns></returns>
		public CeFlashInfo this[int idx]
		{
			get
			{
				return m_arrFlashInfo[idx];
			}
		}


		/// <summary>
		/// Get the number of Flash Cards on this device...
		/// </summary>
		public int Count
		{
			get
			{
				return m_nFlashCards;
			}
		}
	}
}
