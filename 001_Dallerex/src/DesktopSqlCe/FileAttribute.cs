using System;

namespace Dallerex.DesktopSqlCe
{
	// Attribute flags of a file on the device.
	public enum FileAttribute : uint
	{
		/// <summary>
		/// Bits combine, so a hidden directory is 0x12.
		/// </summary>
		ReadOnly		= 0x00000001 ,
		Hidden			= 0x00000002 ,
		Directory		= 0x00000010 ,
		Archive			= 0x00000020 ,
		Normal			= 0x00000080
	}
}
