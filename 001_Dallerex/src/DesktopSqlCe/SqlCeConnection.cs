/*
 * Implements a DbConnection that reaches a SQL CE database through a Pipe, with an SqlCeDatabase
 * holding the file name, password, encryption flag and temp path. The connection string is parsed
 * into those database settings and into a transport choice: RAPI by default, a TCP socket when an
 * IP is given, or a local pipe. Open first opens the pipe if needed and then the database; Close
 * undoes them in reverse order. A connection built from an existing SqlCeDatabase shares that
 * database's pipe and does not close it on Dispose.
 */
using System.Net;
using System.Data;
using System.Data.Common;

namespace Dallerex.DesktopSqlCe
{
	public class SqlCeConnection : DbConnection
	{

		private string m_strConnection = "";
		private string m_strIP = "";
		/// <summary>
		/// Default TCP port, also restored on each parse and when the port value is not a number.
		/// </summary>
		private int m_nPort = 5691;
		private bool m_bUseRapi = true ;
		private bool m_bLocal = false;

		/// <summary>
		/// True when the database and its pipe came from the caller, who keeps ownership of them.
		/// </summary>
		private bool m_bIsWrapper = false ;

		private Pipe m_pipe  ;
		private SqlCeDatabase m_db ;

		// Constructors
  
		public SqlCeConnection()
		{
			m_pipe = new Pipe() ;
			m_db = new SqlCeDatabase(m_pipe) ;
		}

		public SqlCeConnection(string strConnection)
		{
			m_pipe = new Pipe() ;
			m_db = new SqlCeDatabase(m_pipe) ;
			
			m_strConnection = strConnection ;
			ParseConnectionString() ;
		}

		public SqlCeConnection(SqlCeDatabase db)
		{
			m_db = db ;
			m_pipe = db.GetPipe() ;
			m_bIsWrapper = true;
		}

		// Properties

		public bool IsDatabaseWrapper
		{
			get
			{
				return this.m_bIsWrapper ;
			}
		}

		public Pipe Pipe
		{
			get
			{
				return this.m_pipe ;
			}
		}

		public License License
		{
			set
			{
				this.m_pipe.License = value ;
			}
		}

		public SqlCeDatabase SqlCeDatabase
		{
			get
			{
				return this.m_db ;
			}
		}

#region Transaction 

		public SqlCeTransaction BeginTransaction()
		{
			return new SqlCeTransaction(this) ;
		}

		public SqlCeTransaction BeginTransaction(IsolationLevel il)
		{
			return new SqlCeTransaction(this) ;
		}

#endregion

		public bool UsingRapi
		{
			get
			{
				return m_bUseRapi ;
			}
		}

		public string FileName
		{
			get
			{
				return m_db.FileName ;
			}
			set
			{
				m_db.FileName = value ;
			}
		}

		public string Password
		{
			set
			{
				m_db.Password = value ;
			}
		}

		public bool Encrypted
		{
			set
			{
				m_db.Encrypted = value ;
			}
		}

		public string TempPath
		{
			get
			{
				return m_db.TempPath ;
			}
			set
			{
				m_db.TempPath = value ;
			}
		}
  
		// Methods

		private void ParseConnectionString()
		{
			// Tags are searched in this lowercased copy, but Extract cuts values out of
			// m_strConnection, so values such as a password keep their case.
			string strConn = m_strConnection.ToLower() ;

			// A new string starts from the default transport and no password, so nothing of a
			// previous string stays in effect.
			m_strIP = "" ;
			m_nPort = 5691 ;
			m_bUseRapi = true ;
			m_bLocal = false ;
			m_db.Password = "" ;

			string strValue = Extract("data source", strConn) ;
			if( strValue.Length > 0 )
			{ 
				m_db.FileName = strValue ; 
			}

			strValue = Extract("ssce:temp file directory", strConn) ;
			if( strValue.Length > 0 )
			{ 
				m_db.TempPath = strValue ; 
			}

			// The most specific password tag is tried first, falling back to the shorter tags only
			// when it is absent.
			strValue = Extract("ssce:database password", strConn) ;
			if( strValue.Length > 0 )
			{ 
				m_db.Password = strValue ; 
			}
			else
			{
				strValue = Extract("database password", strConn) ;
				if( strValue.Length > 0 )
				{ 
					m_db.Password = strValue ; 
				}
				else
				{
					strValue = Extract("password", strConn) ;
					if( strValue.Length > 0 )
					{ 
						m_db.Password = strValue ; 
					}
				}
			}

			strValue = Extract("ssce:encrypt database", strConn) ;
			if( strValue.Length > 0 )
			{ 
				m_db.Encrypted = ( strValue == "true") ? true : false ; 
			}

			strValue = Extract("dssce:ip", strConn) ;
			if( strValue.Length > 0 )
			{ 
				m_strIP = strValue.Trim() ; 

				// If this parameter exists use the 
				// ce conn manager instead of RAPI
				m_bUseRapi = false ; 
			}

			strValue = Extract("dssce:port", strConn) ;
			if( strValue.Length > 0 )
			{ 
				try
				{ 
					m_nPort = System.Convert.ToInt32(strValue.Trim()) ; 
				}
				catch
				{ 
					m_nPort = 5691 ; 
				}
			}

			// Check for whether we are going to use RAPI 
			// or the CE Connection Manager or local
			strValue = Extract("dssce:local", strConn) ;
			if( strValue.Length > 0 )
			{ 
				m_bLocal = ( strValue == "true" ) ? true : false ;
				if (m_bLocal)
					m_bUseRapi = false;
			}

		}

		/// <summary>
		/// Returns the text between the first '=' after the first occurrence of strTag and the next
		/// ';' (or the end), trimmed, or empty if the tag or '=' is missing; e.g. for "Data
		/// Source=a.sdf; Password=Xy" the tag "password" yields "Xy".
		/// </summary>
		private string Extract(string strTag, string strConn)
		{
			string strValue = "" ;
			int iPos=0;
			iPos = strConn.IndexOf(strTag) ;
			if( iPos != -1 )
			{ 
				int iEqualPos = strConn.IndexOf("=", iPos) ;
				if( iEqualPos != -1 )
				{
					int iEndPos = strConn.IndexOf(";", iEqualPos+1) ;
					if( iEndPos == -1 ) 
					{ 
						strValue = m_strConnection.Substring(iEqualPos+1) ; 
					}
					else 
					{ 
						strValue = m_strConnection.Substring(iEqualPos+1, iEndPos-iEqualPos-1) ; 
					}
				}
			}
			return strValue.Trim() ;
		}

		public override void ChangeDatabase(string strDatabaseName)
		{
			m_db.FileName = strDatabaseName;
		}

		/// <summary>
		/// Reports only the database's open flag; the pipe state is not consulted.
		/// </summary>
		public override ConnectionState State
		{
			get
			{
				if( m_db.IsOpen )
				{
					return ConnectionState.Open ;
				}
				return ConnectionState.Closed ;
			}
		}

		public override string ConnectionString
		{
			set
			{
				this.m_strConnection = value ;
				ParseConnectionString() ;
			}
			get
			{
				return this.m_strConnection ;
			}
		}

		public SqlCeCommand CreateCommand()
		{
			SqlCeCommand cmd = new SqlCeCommand() ;
			cmd.Connection = this ;
			return cmd ;
		}

		public override void Open()
		{
			// An already open pipe is reused, so only the database open is repeated.
			if( !m_pipe.IsOpen )
			{
				if( m_bUseRapi )
				{
					m_pipe.OpenRAPI() ;
				}
				else if( m_bLocal )
				{
					m_pipe.OpenLocal() ;
				}
				else 
				{
					m_pipe.OpenSocket(IPAddress.Parse(m_strIP), m_nPort) ;
				}
			}

			// Open Database
			if( !m_db.Open() )
			{
				throw new System.InvalidOperationException("Cannot open database " + m_db.FileName ) ;
			}
		}

		public override void Close()
		{
			// With the pipe closed nothing is done, so the database is not closed either.
			if( m_pipe.IsOpen ) 
			{
				if ( m_db.IsOpen ) 
				{ 
					m_db.Close() ; 
				}
				m_pipe.Close() ;
			}
		}

		public override string Database
		{
			get
			{
				return m_db.FileName ;
			}
		}

		public override int ConnectionTimeout
		{
			get
			{
				return 0 ;
			}
		}

		public void Dispose()
		{
			this.Dispose(true) ;
			System.GC.SuppressFinalize( this ) ;
		}

		protected override void Dispose(bool bDisposing)
		{
			// A wrapper leaves the shared pipe and database open for their owner.
			if( this.m_bIsWrapper )
				return ;

			if( m_pipe.IsOpen ) 
			{
				Close() ;
			}
		}

		protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
		{
			return this.BeginTransaction(isolationLevel) ;
		}
		
		protected override DbCommand CreateDbCommand()
		{
			SqlCeCommand cmd = new SqlCeCommand() ;
			cmd.Connection = this ;
			return cmd ;		
		}

		public override string DataSource
		{
			get
			{
				return this.m_db.FileName ;
			}
		}

		public override string ServerVersion
		{
			get
			{
				return this.m_db.MajorVersion.ToString() ;
			}
		}

	}

}
