/*
 * Owns a pointer to a license object created in the native dssce library, and passes strings to it
 * as UTF-16. The public constructor creates the object from a product ID and name, and a zero
 * pointer becomes OutOfMemoryException. UseDays, TrialDays, IsValid and CheckCredentials each pass
 * that pointer to a native call. Dispose() deletes the native object, zeroes the pointer and
 * suppresses finalization. The finalizer path only marks the object disposed.
 */
using System;
using System.Runtime.InteropServices;

namespace Dallerex
{
    public class ProductLicense : IDisposable
	{   [DllImport("dssce", CharSet=CharSet.Unicode)]
	    protected static extern IntPtr LicenseNew(String strUser, String strKey);

		[DllImport("dssce", CharSet=CharSet.Unicode)]
		protected static extern IntPtr ProdLicenseNew(String strProdID, String strProdName);
		
		[DllImport("dssce", CharSet=CharSet.Unicode)]
		protected static extern int ProdLicenseCheck(IntPtr pLicense, String strUser, String strKey);
		
		[DllImport("dssce", CharSet=CharSet.Unicode)]
		protected static extern void LicenseDelete (IntPtr pLicense);
		
		[DllImport("dssce", CharSet=CharSet.Unicode)]
		protected static extern bool LicenseIsValid(IntPtr pLicense);

		[DllImport("dssce", CharSet=CharSet.Unicode)]
		protected static extern int LicenseUseDays(IntPtr pLicense);

		[DllImport("dssce", CharSet=CharSet.Unicode)]
		protected static extern int LicenseTrialDays(IntPtr pLicense);
		
		/// <summary>
		/// Zero until a constructor fills it, and set back to zero by Dispose().
		/// </summary>
		protected IntPtr m_pLicense = IntPtr.Zero;
	
		private bool m_bIsDisposed = false;
 
		/// <summary>
		/// Leaves the pointer zero so a subclass constructor such as License's can set it.
		/// </summary>
		internal ProductLicense()
        {
        }

        public ProductLicense(String strProdID, String strProdName)
        {
			m_pLicense = ProdLicenseNew(strProdID, strProdName);
            if(m_pLicense == IntPtr.Zero)
            {
                throw new OutOfMemoryException("Failed to allocated memory for ProductLicense object.");
            }
		}

		public int UseDays
		{
			get
			{
				int useDays = LicenseUseDays(m_pLicense);
				return useDays;
			}
		}

		public int TrialDays
		{
			get
			{
				return LicenseTrialDays(m_pLicense);
			}
		}
		
		public bool CheckCredentials(string strUser, string strKey)
		{
			// Any nonzero native result means the user and key were accepted.
			return (ProdLicenseCheck(m_pLicense, strUser, strKey) != 0);
		}

		~ProductLicense()
		{
			Dispose(false);
		}

		protected virtual void Dispose(bool bDisposing)
		{
			// The flag guard means a second Dispose call does not delete the native object again.
			if(!m_bIsDisposed)
			{
				if(bDisposing)
				{
					// Native deletion happens only on the explicit Dispose path; when bDisposing
					// is false, the pointer is left as it is.
					LicenseDelete (m_pLicense);
					m_pLicense = IntPtr.Zero;
				}
			}
			m_bIsDisposed = true;
		}

		public bool IsValid
		{
			get
			{
				return LicenseIsValid(m_pLicense);
			}
		}

		public IntPtr Ptr
        {
            get
            {
                return m_pLicense;
            }
        }

        #region IDisposable Members

        public void Dispose()
        {
			Dispose(true);
			// After an explicit dispose the finalizer is suppressed, so Dispose(false) does not
			// run later for this object.
			GC.SuppressFinalize(this);
        }

        #endregion
	}
}
