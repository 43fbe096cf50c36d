using System;
using System.Text;

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Remote server version information.
	/// </summary>
	public class PipeVersion
	{
		private int		m_nMajor;
		private int		m_nMinor;
		private int		m_nBuild;

		internal PipeVersion( int nMajor, int nMinor, int nBuild )
		{
			m_nMajor = nMajor;
			m_nMinor = nMinor;
			m_nBuild = nBuild;
		}

		/// <summary>
		/// Major part of Version property.
		/// </summary>
		public int Major
		{
			get
			{
				return m_nMajor;
			}
		}

		/// <summary>
		/// Minor part of Version property.
		/// </summary>
		public int Minor
		{
			get
			{
				return m_nMinor;
			}
		}

		/// <summary>
		/// Build part of Version property.
		/// </summary>
		public int Build
		{
			get
			{
				return m_nBuild;
			}
		}

		/// <summary>
		/// A major version of 0 is shown as "Unknown"; otherwise the format is major.minor.build,
		/// for example "3.5.12".
		/// </summary>
		public override string ToString()
		{
			StringBuilder	sb = new StringBuilder();

			if ( m_nMajor == 0 )
			{
				return "Unknown";
			}
			sb.Append( m_nMajor ).Append( '.' );
			sb.Append( m_nMinor ).Append( '.' );
			sb.Append( m_nBuild );

			return sb.ToString();
		}
	}
}
