using System;

namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Command
	/// </summary>
	public class SqlCeCmd2 : IDisposable
	{
		/// <summary>
		/// m_iCommand is -1 until a device-side command exists.
		/// </summary>
		private	SqlCeDatabase		m_db;
		private	int					m_nRows;			// Simple integer, not BoxInt32
		private int					m_iCommand;
		/// <summary>
		/// Set while the text still has to be sent, and cleared once the device accepts it.
		/// </summary>
		private bool				m_bNewCommand;
		/// <summary>
		/// Records a Prepare() request made before the command handle exists.
		/// </summary>
		private bool				m_bPrepare;

		private string				m_strCmdText;
		private SqlCeParameterCollection			m_params;

		/////////////////////////////////////////////////////////////////////////////
		// Constructors

		public SqlCeCmd2()
		{
			m_iCommand = -1;
			m_strCmdText = "";
			m_params = new SqlCeParameterCollection();
		}

		/// <summary>
		/// Only the constructor that takes text sets m_bNewCommand. Here nothing is sent until
		/// CommandText is assigned.
		/// </summary>
		public SqlCeCmd2( SqlCeDatabase db )
		{
			m_db = db;
			m_iCommand = -1;
			m_strCmdText = "";
			m_params = new SqlCeParameterCollection();
		}

		public SqlCeCmd2( SqlCeDatabase db, string strCmdText )
		{
			m_db = db;
			m_iCommand = -1;
			m_strCmdText = strCmdText;
			m_params = new SqlCeParameterCollection();
			m_bNewCommand = true;
		}

		/// <summary>
		/// Releases the device command if Dispose() was never called.
		/// </summary>
		~SqlCeCmd2()
		{
			Dispose(false);
		}

		public SqlCeParameterCollection Parameters
		{
			get
			{
				return m_params;
			}
		}

		public void Prepare()
		{
			// Prepares at once only when a handle exists; otherwise SetupExecution prepares later.
			if( m_iCommand >= 0 )
			{
				PrepareCommand();
			}
			else
			{
				// Otherwise, just set the member variable.  When
				// A new command is issued, PrepareCommand() will be
				// called.
				m_bPrepare = true;
			}
		}

		/////////////////////////////////////////////////////////////////////////////

		public string CommandText
		{
			get
			{
				return m_strCmdText;
			}
			set
			{
				m_strCmdText = value;

				// With a live handle the text is sent immediately. The flag is forced true first,
				// because SetCommandText skips sending while it is false.
				if( m_iCommand != -1 )
				{
					m_bNewCommand = true;
					SetCommandText( m_strCmdText );

					// Clear out so we don't send commands down more than we have to.
					m_bNewCommand = false;
				}
				else
				{
					m_bNewCommand = true;
				}
			}
		}

		public SqlCeDatabase Database
		{
			get
			{
				return m_db;
			}
			set
			{
				m_db = value;
			}
		}

		/// <summary>
		/// Set by Execute(). ExecuteQuery() resets it to 0.
		/// </summary>
		public int RecordsAffected
		{
			get
			{
				return m_nRows;
			}
		}

		/////////////////////////////////////////////////////////////////////////////

		/// <summary>
		/// Create a new command object
		/// </summary>
		private int CreateCommand()
		{
			Pipe	pipe = m_db.GetPipe();
			int		iCmd;

			iCmd = SqlCeApi.SqlCeCmdCreate( pipe.PipePtr );

			// -100 and -101 are pipe failures. Any other value is returned as the handle.
			switch( iCmd )
			{
				case -100:	// Pipe write failed
				throw new PipeException( "Failed to write to Pipe." );

				case -101:	// Pipe read timeout
				throw new PipeException( "Time out waiting for reply from server." );

			}

			return iCmd;
		}

		/// <summary>
		/// Set the text to be execute on the command object.
		/// </summary>
		/// <param name="strCmdText"></param>
		private void SetCommandText( string strCmdText )
		{
			if( m_iCommand < 0 )
			{
				throw new System.InvalidOperationException( "Invalid command handle." );
			}

			// Only send this guy if we actually need to...
			if( m_bNewCommand == true )
			{
				// This will destroy any rowset object that we
				// might have currently associated with this guy.
				Pipe	pipe = m_db.GetPipe();
				int		iResult;

				iResult = SqlCeApi.SqlCeCmdSetText( pipe.PipePtr, m_iCommand, strCmdText );

				// Codes not listed here leave m_bNewCommand set, so the text is resent on the next
				// execution.
				switch( iResult )
				{
					case  0:
						// Success -- clear the newCommand flag
						m_bNewCommand = false;
						break;

					case -1:
						// This is an SqlCeError
						throw SqlCeException.FromDevice( m_db.GetPipe() );

					case -100:	// Pipe write failed
						throw new PipeException( "Failed to write to Pipe." );

					case -101:	// Pipe read timeout
						throw new PipeException( "Time out waiting for reply from server." );
				}
			}
		}

		/// <summary>
		/// Set the parameter list for this command object.
		/// </summary>
		private void SetCommandParameters()
		{
			// With no parameters, no native list is created or sent.
			if( m_params.Count == 0 )
			{
				return;
			}

			IntPtr	lpParamList;
			int		i;
			Pipe	pipe = m_db.GetPipe();

			if( m_iCommand < 0 )
			{
				throw new System.InvalidOperationException( "Invalid command handle." );
			}

			// Create the native ParamList
			lpParamList = SqlCeApi.SqlCeParamListNew( m_iCommand );

			if( lpParamList == IntPtr.Zero )
			{
				throw new OutOfMemoryException( "Out of memory allocating unmanaged command parameter array." );
			}

			// Add each parameter...
			for( i = 0; i < m_params.Count; i++ )
			{
				SqlCeParameter	param = m_params[i];
				byte[]			arrBytes;
				// A long column passes its byte count as the size, so 5000 bytes gives 5000. Other
				// columns pass param.Size.
				int				iLength;

				// Null and DBNull are both sent as a one-byte buffer with IsNull status and the
				// declared Size.
				if(		( param.Value == null )
					||	( param.Value == System.DBNull.Value ) )
				{
					// Minimum buffer size == 1
					arrBytes = new byte[1];

					// Send it through, using the current Size of the Column.
					SqlCeApi.SqlCeParamListAdd( lpParamList, arrBytes, arrBytes.Length, Dallerex.Data.ColumnStatus.IsNull, param.Size );
				}
				else
				{
					// Get the data out of the parameter in the correct format...
					arrBytes = param.GetBytes();

					// For long columns, pass the number of bytes as the "size", so
					// that output binding in parameters will be accessible; otherwise
					// use the size of the parameter.
					iLength = ( param.SqlCeColumnType.IsLong ? arrBytes.Length : param.Size );

					// Pass it through...
					SqlCeApi.SqlCeParamListAdd( lpParamList, arrBytes, arrBytes.Length, Dallerex.Data.ColumnStatus.Ok, iLength );
				}
			}

			// Send this guy down
			int		iResult;

			iResult = SqlCeApi.SqlCeParamListSet( pipe.PipePtr, lpParamList );

			SqlCeApi.SqlCeParamListDelete( lpParamList );

			switch( iResult )
			{
				case -1:
					// Device error
					throw SqlCeException.FromDevice( m_db.GetPipe() );

				case -100:	// Pipe write failed
					throw new PipeException( "Failed to write to Pipe." );

				case -101:	// Pipe read timeout
					throw new PipeException( "Time out waiting for reply from server." );
			}
		}

		/// <summary>
		/// Prepare the command object
		/// </summary>
		private void PrepareCommand()
		{
			// This will destroy any rowset object that we
			// might have currently associated with this guy.
			Pipe	pipe = m_db.GetPipe();
			int		iResult;

			if( m_iCommand < 0 )
			{
				throw new System.InvalidOperationException( "Invalid command handle." );
			}

			// Success clears m_bPrepare so later executions don't prepare again.
			iResult = SqlCeApi.SqlCeCmdPrepare( pipe.PipePtr, m_iCommand );

			switch( iResult )
			{
				case  0:
					// Success -- clear the prepare flag
					m_bPrepare = false;
					break;

				case -1:
					// This is an SqlCeError
					throw SqlCeException.FromDevice( m_db.GetPipe() );

				case -100:	// Pipe write failed
					throw new PipeException( "Failed to write to Pipe." );

				case -101:	// Pipe read timeout
					throw new PipeException( "Time out waiting for reply from server." );
			}
		}

		/// <summary>
		/// Order: create the handle, send the text, prepare if requested, then bind parameters.
		/// Each later step throws InvalidOperationException without a handle.
		/// </summary>
		private void SetupExecution()
		{
			// Create the command -- If we are already
			// created, don't auto produce a new command.
			if( m_iCommand == -1 )
			{
				m_iCommand = CreateCommand();
			}

			// Set the command text -- if we've already done so, don't do it...
			SetCommandText( m_strCmdText );

			// Prior to executing, we too might want to prepare the statement...
			// This can also fail, so...
			if( m_bPrepare == true )
			{
				PrepareCommand();
			}

			// Set Command Parameters...
			SetCommandParameters();
		}

		/// <summary>
		/// Execute the query for this command object and return the resulting
		/// rowset.
		/// </summary>
		/// <returns></returns>
		public SqlCeRowset ExecuteQuery()
		{
			IntPtr			hRowset = IntPtr.Zero;
			SqlCeRowset			rowReturn = null;
			Pipe			pipe = m_db.GetPipe();

			// The pipe is checked before the database.
			if( pipe.IsOpen == false )
			{
				throw new PipeException( "Pipe not open." );
			}

			if( m_db.IsOpen == false )
			{
				throw new SqlCeException( "Database not open." );
			}

			// Setup what we need to send...
			SetupExecution();

			// Now can actually execute the query...
			hRowset = SqlCeApi.SqlCeCmdExecRowset( pipe.PipePtr, m_iCommand, 1 );

			// A zero handle means the native rowset object couldn't be allocated. Device errors
			// arrive through HResult instead.
			if( hRowset == IntPtr.Zero )
			{
				// Failed to allocate the object memory...
				throw new OutOfMemoryException( "Failed to allocate the unmanaged rowset object." );
			}

			// Create the rowset class to wrap this guy...
			rowReturn = new SqlCeRowset( m_db, hRowset );

			// Clear out the number of records affected...
			m_nRows = 0;

			// Check for an error from the rowset call
			if( rowReturn.HResult < 0 )
			{
				HResult		hr = new HResult( rowReturn.HResult );

				// An error occured -- throw a device error, once the rowset is closed
				SqlCeException e = SqlCeException.FromDevice( hr, pipe );
				rowReturn.Close();
				throw e;
			}

			// Return the rowset...
			return rowReturn;
		}

		/// <summary>
		/// Execute the sql for this command and return the number of rows affected
		/// </summary>
		/// <returns></returns>
		public int Execute()
		{
			Pipe			pipe = m_db.GetPipe();

			if( pipe.IsOpen == false )
			{
				throw new PipeException( "Pipe not open." );
			}

			if( m_db.IsOpen == false )
			{
				throw new SqlCeException( "Database not open." );
			}

			// Setup what we need to send...
			SetupExecution();

			// Execute the command...
			int		iRval = SqlCeApi.SqlCeCmdExec( pipe.PipePtr, m_iCommand, ref m_nRows );
			
			// A negative return is treated as an HRESULT. The row count comes back through m_nRows
			// by ref.
			if( iRval < 0 )
			{
				HResult		hr = new HResult( iRval );

				throw SqlCeException.FromDevice( hr, pipe );
			}

			return m_nRows;
		}

		// This can be many things
		public int GetParameterInfo()
		{
			Pipe		pipe = m_db.GetPipe();
			int			nCount = 0;

			// Do any of this...ie send down the sql for the query and any command
			// information
			SetupExecution();

			// Any negative result here is reported as a pipe write failure.
			if( SqlCeApi.SqlCeCmdGetParamInfo( pipe.PipePtr, m_iCommand ) < 0 )
			{
				throw new PipeException( "Failed to write to Pipe." );
			}

			// If the reply doesn't arrive, the pending message is read: Fail means a device error,
			// and anything else is unexpected.
			if( pipe.WaitFor( CommandCode.GetCommandParameterInfo ) )
			{
				PipeMessage		msg = pipe.GetMessage();	// gets destroyed on exit..

				nCount = msg.ReadInt32();

				// Since this function could be called more than once, we need to clear out
				// any existing parameters, and start gathering information from the start...
				m_params.Clear();

				for( int i = 0; i < nCount; i++ )
				{
					int		Flags = msg.ReadInt32();
					// These reads discard values but must stay, to keep the message position
					// aligned with later fields.
					msg.ReadInt32();	// Ordinal...
					msg.ReadInt32();	// not sure what this is
					msg.ReadInt32();	// not sure what this is
					int		ulParamSize= msg.ReadInt32();
					// The type is 16-bit, and precision and scale are one byte each.
					short	wType = msg.ReadInt16();
					msg.ReadInt8();		// Precision
					msg.ReadInt8();		// Scale
					string	strName = msg.ReadString();

					bool	bFixed = ( (Flags & (uint) Dallerex.Data.ColumnFlags.IsFixedLength)  == 0 ? false : true );
					bool	bLong = ( (Flags & (uint) Dallerex.Data.ColumnFlags.IsLong ) == 0 ? false : true );

					// Get the SqlCeColumnType from the Ole Type and the fixed-length and long flags...
					SqlCeColumnType	type = new SqlCeColumnType( (Dallerex.Data.OleDbType) wType, bFixed, bLong );

					SqlCeParameter		param = new SqlCeParameter( strName, type, ulParamSize );

					// Add the param to the collection
					m_params.Add( param );
				}
			}
			else
			{
				// Nothing came back within sufficient time -- Get the error from the device...
				PipeMessage		msg = pipe.GetMessage();

				if( msg.Code == (int) CommandCode.Fail )
				{
					throw SqlCeException.FromDevice( pipe );
				}
				else
				{
					throw new PipeException( "Unexpected message on Pipe." );
				}
			}

			return nCount;
		}

		/////////////////////////////////////////////////////////////////////////////
		// Dispose and finalize

		protected void Dispose( bool bDisposing )
		{
			// Resetting to -1 makes repeated Dispose calls do nothing. With a closed pipe the
			// handle is dropped without being released.
			if( m_iCommand != -1 )
			{
				Pipe	pipe = m_db.GetPipe();

				// If the pipe is open, release the stored statement on the server side..
				// This shouldn't fail if we can't release it on the server,
				// because the statement had to be valid...Ignore the return.
				if( pipe.IsOpen )
				{
					// The return value is ignored.
					SqlCeApi.SqlCeCmdRelease( pipe.PipePtr, m_iCommand );
				}
                                
				m_iCommand = -1;
			}
		}

		public void Dispose()
		{
			Dispose( true );
			GC.SuppressFinalize( this );
		}
	}
}
