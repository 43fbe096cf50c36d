/*
 * Sends database repair requests through a Pipe and turns any device reply other than a plain
 * success into an exception. Both Repair overloads follow the same steps. The four-argument
 * overload also passes a SqlCeVersion, as an int, to RepairDatabase, while the other overload
 * calls RepairDatabase3.
 */
namespace Dallerex.DesktopSqlCe
{
	public enum SqlCeRepairOption
	{
		DeleteCorruptedRows = 0,
		RecoverCorruptedRows = 1
	}

	public class SqlCeEngine
	{
		private Pipe		m_pipe;

		public SqlCeEngine( Pipe pipe )
		{
			m_pipe = pipe;
		}

		public void Repair( string strSource, string strDest, SqlCeRepairOption nRepair )
		{
			// A non-zero return means the request was sent. The reply must then be Ok: an Error
			// reply becomes a SqlCeException, and any other reply becomes a PipeException.
			if ( SqlCeApi.RepairDatabase3( m_pipe.PipePtr, strSource, strDest, ( int )nRepair ) != 0 )
			{
				if ( m_pipe.WaitForAny() )
				{
					PipeMessage		in_msg = m_pipe.GetMessage();

					if ( in_msg.CommandCode == CommandCode.Error )
					{
						throw new SqlCeException( in_msg );
					}
					if ( in_msg.CommandCode != CommandCode.Ok )
					{
						throw new PipeException( "Unexpected reply from device: " + in_msg.Code.ToString() );
					}
				}
			}
			else
			{
				throw new PipeException( "Timeout waiting for server reply." );
			}
		}

		public void Repair( string strSource, string strDest, SqlCeRepairOption nRepair, SqlCeVersion version )
		{
			if ( SqlCeApi.RepairDatabase( m_pipe.PipePtr, strSource, strDest, ( int )nRepair, ( int )version ) != 0 )
			{
				if ( m_pipe.WaitForAny() )
				{
					PipeMessage		in_msg = m_pipe.GetMessage();

					if ( in_msg.CommandCode == CommandCode.Error )
					{
						throw new SqlCeException( in_msg );
					}
					if ( in_msg.CommandCode != CommandCode.Ok )
					{
						throw new PipeException( "Unexpected reply from device: " + in_msg.Code.ToString() );
					}
				}
			}
			else
			{
				throw new PipeException( "Timeout waiting for server reply." );
			}
		}
	}
}
