namespace Dallerex.DesktopSqlCe
{
	/// <summary>
	/// Error collection that wraps each native error in a class.
	/// </summary>
	public class SqlCeErrorCollection : Dallerex.Data.DbErrorCollection
	{
		/// <summary>
		/// An empty message gives an empty collection.
		/// </summary>
		internal SqlCeErrorCollection( PipeMessage msg )
		{
			if( msg.Length > 0 )
			{
				// The layout is a count, then per error: HRESULT, native error, message, source,
				// three ints and three strings. Reads must follow this order exactly.
				int nItems = msg.ReadInt32();

				for( int iError = 0; iError < nItems; iError++ )
				{
					int[]		arrNativeV3 = new int[3];
					string[]	arrNativeV3String = new string[3];
					for(int i=0; i< 3; i++)
					{
						arrNativeV3String[i] = "";
					}

					// Read in SqleError data
					int iHResult		= msg.ReadInt32();
					int iNativeError	= msg.ReadInt32();
					string	strMessage	= msg.ReadString();
					string	strSource	= msg.ReadString();

					// Read NativeV3
					for( int i = 0; i<3;i++)
					{
						arrNativeV3[i] = msg.ReadInt32();
					}

					// Read NativeV3String
					for( int i = 0; i<3;i++)
					{
						arrNativeV3String[i] = msg.ReadString();
					}
					
					SqlCeError		err = new SqlCeError( iHResult, iNativeError, strMessage, strSource, arrNativeV3, arrNativeV3String );
					Add( err );
				}
			}
		}
	} 

}
