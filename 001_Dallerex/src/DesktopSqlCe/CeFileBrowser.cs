/*
 * Asks the device, over a Pipe, for the files that match a spec and attribute mask. It then copies
 * each native FILE_REC into a CeFileInfo array, which the indexer and FileCount expose. Browse
 * must run, directly or through the three-argument constructor, before the indexer is used.
 */
using System;

namespace Dallerex.DesktopSqlCe
{
	public class CeFileBrowser
	{
		private CeFileInfo[]	m_arrFileInfo;
		private int				m_nFiles;
		private Pipe			m_pipe;

		public CeFileBrowser( Pipe pipe )
		{
			m_pipe = pipe;
		}

		public CeFileBrowser( Pipe pipe, string strFileSpec, uint dwAttr ) : this( pipe )
		{
			Browse( strFileSpec, dwAttr );
		}

		public int Browse( string strFileSpec, uint dwAttr )
		{
			m_nFiles = SqlCeApi.BrowseFiles( m_pipe.PipePtr, strFileSpec, dwAttr );

			if ( m_nFiles > 0 )
			{
				m_arrFileInfo = new CeFileInfo[ m_nFiles ];

				for ( int i = 0; i < m_nFiles; i++ )
				{
					FILE_REC rec;
					if ( SqlCeApi.GetBrowseList( i, out rec ) )
					{
						m_arrFileInfo[ i ].m_strFileName = rec.strFileName;
						m_arrFileInfo[ i ].m_dwAttr = rec.dwAttr;
						m_arrFileInfo[ i ].m_dtLastWrite = DateTime.FromFileTime( rec.ftLastWrite );
						// Joins the two 32-bit halves into one size: a high part of 1 and a low
						// part of 16 give 4294967312 bytes.
						m_arrFileInfo[ i ].m_ulFileSize = ( ( ulong )rec.dwFileSizeHi << 32 ) | rec.dwFileSizeLo;
					}
				}
			}
			
			return m_nFiles;
		}

		public CeFileInfo this[ int idx ]
		{
			get
			{
				return m_arrFileInfo[ idx ];
			}
		}

		public int FileCount
		{
			get
			{
				return m_nFiles;
			}
		}
	}
}
