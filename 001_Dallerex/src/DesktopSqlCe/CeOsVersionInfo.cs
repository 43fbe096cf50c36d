/*
 * Defines a structure that the runtime marshals in field order, with Unicode strings: five 32-bit
 * integers followed by an inline string.
 */
using System;
using System.Runtime.InteropServices;

namespace Dallerex.DesktopSqlCe
{
	[StructLayoutAttribute(LayoutKind.Sequential, CharSet=CharSet.Unicode)]
	public struct CEOSVERSIONINFO 
	{
		public Int32	dwOSVersionInfoSize;
		public Int32	dwMajorVersion;
		public Int32	dwMinorVersion;
		public Int32	dwBuildNumber;
		public Int32	dwPlatformId;
		/// <summary>
		/// The string is marshalled as a fixed buffer of 128 Unicode characters inside the
		/// structure.
		/// </summary>
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst=128)]
		public String	szCSDVersion;                        
	}			
}
