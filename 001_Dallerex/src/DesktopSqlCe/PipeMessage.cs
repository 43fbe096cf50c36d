/*
 * Holds one received message as an integer code and a byte payload. Values are read from the
 * payload in sequence through a cursor that each successful Read call advances, and Reset moves
 * the cursor back to the start so the payload can be read again.
 */
using System;
using System.Text;

namespace Dallerex.DesktopSqlCe
{
	public class PipeMessage {

		// Members
		private int m_nCode ;
		private byte[] m_data ;
		/// <summary>
		/// Cursor into m_data; only the Read methods and Reset move it.
		/// </summary>
		private int m_iIndex ;

		public PipeMessage(int nCode, byte[] data)
		{
			this.m_nCode = nCode ;
			this.m_data = data ;
			this.m_iIndex = 0 ;
		}

		public int Code
		{
			get
			{
				return this.m_nCode ;
			}
		}

		public CommandCode CommandCode
		{
			get
			{
				return (CommandCode) this.m_nCode ;
			}
		}

		public int Length
		{
			get
			{
				return this.m_data.Length ;
			}
		}

		public void Reset()
		{
			this.m_iIndex = 0 ;
		}

		public byte[] Data
		{
			get
			{
				return this.m_data ;
			}
		}

		public int ReadInt32()
		{
			// Too few bytes left returns 0 without moving the cursor; e.g. with 6 bytes and the
			// cursor at 4, this returns 0 and a following ReadInt16 still reads bytes 4 and 5.
			if( (m_iIndex + 4) <= m_data.Length )
			{
				int nValue = System.BitConverter.ToInt32(m_data, m_iIndex) ;
				m_iIndex += 4 ;
				return nValue ;
			}
			else
			{
				return 0 ;
			}
		}

		public short ReadInt16()
		{
			if( (m_iIndex + 2) <= m_data.Length )
			{
				short nValue = System.BitConverter.ToInt16(m_data, m_iIndex) ;
				m_iIndex += 2 ;
				return nValue ;
			}
			else
			{
				return 0 ;
			}
		}

		public byte ReadInt8()
		{
			if( (m_iIndex + 1) <= m_data.Length )
			{
				byte nValue = m_data[m_iIndex] ;
				m_iIndex += 1 ;
				return nValue ;
			}
			else
			{
				return 0 ;
			}
		}
		
		public string ReadString()
		{
			// A zero or negative length, or one longer than the data left, yields an empty string
			// and consumes only the 4-byte prefix.
			int nLen = ReadInt32() ;
			if( nLen > 0 && nLen <= m_data.Length - m_iIndex )
			{
				// nLen counts bytes of UTF-16 little-endian text, so 6 bytes give three
				// characters; trailing null characters are trimmed off.
				string strValue = Encoding.Unicode.GetString( m_data, m_iIndex, nLen) ;
				m_iIndex = SqlCeConvert.AddOffset(m_iIndex, nLen) ;
				return strValue.TrimEnd( new char[] {'\0'} ) ;
			}
			else
			{
				return "" ;
			}
		}
	}
}
