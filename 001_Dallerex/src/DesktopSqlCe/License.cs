/*
 * Wraps a native license handle built from a user and key; a zero handle becomes
 * OutOfMemoryException, and the finalizer calls the base Dispose with false.
 */
using System;


namespace Dallerex.DesktopSqlCe
{
	public class License : ProductLicense
	{
		public License(string strUser, string strKey)
		{
            m_pLicense = LicenseNew(strUser, strKey); 
            if(m_pLicense == IntPtr.Zero)
            {
                throw new OutOfMemoryException("Failed to allocated memory for License object.");
            }
        }

		~License()
		{
			base.Dispose(false);
		}
    }

}
