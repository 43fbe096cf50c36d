using System;
using System.Text;
using System.Runtime.InteropServices;

namespace Dallerex.DesktopSqlCe
{
  /// <summary>
  /// Provides a communication pipe with a device.
  /// </summary>
  public class Pipe
    : IDisposable
  {
    /// <summary>
    /// Raised when the Pipe times out waiting for communications from a device.
    /// </summary>
    public event PipeTimeoutEventHandler PipeTimeout;

    /// <summary>
    /// Raised when the Pipe is aborted (lost connection, timeout for example).
    /// </summary>
    public event PipeAbortEventHandler PipeAbort;

    /// <summary>
    /// The native ceps.dll CE_PIPE pointer.
    /// </summary>
    protected IntPtr m_pPipe = IntPtr.Zero;

    /// <summary>
    /// The index of the current server on the device. A value of -1 indicates no server has been selected.
    /// </summary>
    protected int m_iServer = -1;

    /// <summary>
    /// Internal: Indicates whether the Pipe has been disposed or not.
    /// </summary>
    protected bool m_bIsDisposed;

    /// <summary>
    /// ProductLicense, if any, used to open the Pipe.
    /// </summary>
    protected ProductLicense m_license;

    /// <summary>
    /// Maximum size of a command from the server.
    /// </summary>
    protected int m_nMaxInputSize = 2048;

    /// <summary>
    /// Create a new instance of a Pipe.
    /// </summary>
    public Pipe()
    {
      // Every constructor allocates the native pipe first; if that fails, a PipeException is
      // thrown and no callbacks are registered.
      m_pPipe = SqlCeApi.PipeNew();

      if (m_pPipe == IntPtr.Zero)
      {
        throw new PipeException("Failed to create Pipe object.");
      }

      // The delegate is kept in a field so it stays reachable as long as this Pipe. The native
      // side holds only a function pointer, and a collected delegate would leave that pointer
      // invalid.
      m_pipeTimeoutCallback = new PipeTimeoutCallback(this.TimeoutCallback);
      SqlCeApi.PipeSetTimeoutCB(m_pPipe, m_pipeTimeoutCallback);

      m_pipeAbortCallback = new PipeAbortCallback(this.AbortCallback);
      SqlCeApi.PipeSetAbortCB(m_pPipe, m_pipeAbortCallback);
    }

    /// <summary>
    /// Create a new instance of a Pipe.
    /// </summary>
    public Pipe(ProductLicense license)
    {
      m_pPipe = SqlCeApi.PipeNew();

      if (m_pPipe == IntPtr.Zero)
      {
        throw new PipeException("Faile to create Pipe object.");
      }

      m_pipeTimeoutCallback = new PipeTimeoutCallback(this.TimeoutCallback);
      SqlCeApi.PipeSetTimeoutCB(m_pPipe, m_pipeTimeoutCallback);

      m_pipeAbortCallback = new PipeAbortCallback(this.AbortCallback);
      SqlCeApi.PipeSetAbortCB(m_pPipe, m_pipeAbortCallback);

			// The license is only read by the Open and TryOpen methods, so changing License later
			// affects the next open, not the current connection.
			m_license = license;
    }

    /// <summary>
    /// Destructor.
    /// </summary>
    ~Pipe()
    {
      // The finalizer still runs Close and PipeDelete, because Dispose does not branch on
      // bDisposing.
      Dispose(false);
    }

    /// <summary>
    /// Destroy this instance of the object.
    /// </summary>
    protected virtual void Dispose(bool bDisposing)
    {
      // A repeated Dispose returns here, so PipeDelete runs at most once for the pointer.
      if (m_bIsDisposed)
      {
        return;
      }

      // The pipe is closed before the native object is deleted. The result of Close is ignored, so
      // deletion goes ahead even if the close fails.
      Close();

      SqlCeApi.PipeDelete(m_pPipe);

      m_pPipe = IntPtr.Zero;
      m_bIsDisposed = true;
    }

    /// <summary>
    /// Determines whether the MobileDevice will copy its handheld component to a device when a conection is made if the component is not already present.
    /// </summary>
    public bool EnableInstall
    {
      set { SqlCeApi.PipeEnableInstall(m_pPipe, value ? 1 : 0); }
    }

    /// <summary>
    /// Full pathname of the ceserver.dll CAB file used to communicate with the device.
    /// </summary>
    public string DllPath
    {
      set { SqlCeApi.PipeSetDllPath(m_pPipe, value); }
    }

    /// <summary>
    /// Maximum Pipe command size.
    /// </summary>
    public int MaxInputSize
    {
      get { return m_nMaxInputSize; }
      set 
      {
        // The cached size changes only when the native call returns nonzero. After a failure the
        // getter keeps the previous value, which starts at 2048.
        if (SqlCeApi.PipeSetMaxInputSize(m_pPipe, value) != 0)
        {
          m_nMaxInputSize = value;
        }
      }
    }

    /// <summary>
    /// Open a Pipe to a device connected to the local machine.
    /// </summary>
    public void OpenLocal()
    {
      PipeStatus status;
      IntPtr pLicense = IntPtr.Zero;

      // Without a license, IntPtr.Zero is passed to the native open.
      if (m_license != null)
      {
        pLicense = m_license.Ptr;
      }

      // The native result is cast straight to PipeStatus. Any status other than Success throws
      // here, while the Try variants return it to the caller.
      status = (PipeStatus)SqlCeApi.PipeOpenLocal(m_pPipe, pLicense);

      if (status != PipeStatus.Success)
      {
        ThrowOpenError(status);
      }
    }

    /// <summary>
    /// Open a Pipe to a device connected to the local machine.
    /// </summary>
    public PipeStatus TryOpenLocal()
    {
      PipeStatus status;
      IntPtr pLicense = IntPtr.Zero;

      if (m_license != null)
      {
        pLicense = m_license.Ptr;
      }

      status = (PipeStatus)SqlCeApi.PipeOpenLocal(m_pPipe, pLicense);

      return status;
    }

    /// <summary>
    /// Open a Pipe to a device connected to the local machine.
    /// </summary>
    public PipeStatus TryOpenSerial(string strPort, int nBaudRate)
    {
      PipeStatus status;
      IntPtr pLicense = IntPtr.Zero;

      if (m_license != null)
      {
        pLicense = m_license.Ptr;
      }

      status = (PipeStatus)SqlCeApi.PipeOpenSerial(m_pPipe, pLicense, strPort, nBaudRate);

      return status;
    } 

    /// <summary>
    /// Open a Pipe to a device connected to the local machine.
    /// </summary>
    public void OpenSerial(string strPort, int nBaudRate)
    {
      PipeStatus status;

      // Delegates to TryOpenSerial, so the serial open runs the same native call and license
      // handling in both variants.
      status = TryOpenSerial(strPort, nBaudRate);

      if (status != PipeStatus.Success)
      {
        ThrowOpenError(status);
      }
    }

    /// <summary>
    /// Open a Pipe to a device connected to the local machine.
    /// </summary>
    public void OpenRAPI()
    {
      PipeStatus status;
      IntPtr pLicense = IntPtr.Zero;

      if (m_license != null)
      {
        pLicense = m_license.Ptr;
      }

      status = (PipeStatus)SqlCeApi.PipeOpenRAPI(m_pPipe, pLicense);

      if (status != PipeStatus.Success)
      {
        ThrowOpenError(status);
      }
    } 

    /// <summary>
    /// Open a Pipe to a device connected to the local machine.
    /// </summary>
    public PipeStatus TryOpenRAPI()
    {
      PipeStatus status;
      IntPtr pLicense = IntPtr.Zero;

      if (m_license != null)
      {
        pLicense = m_license.Ptr;
      }

      status = (PipeStatus)SqlCeApi.PipeOpenRAPI(m_pPipe, pLicense);

      return status;
    } 

    /// <summary>
    /// Open a Pipe to a device via TCP/IP network connection.
    /// </summary>
    public void OpenSocket(System.Net.IPAddress ipAddress, int nPort)
    {
      PipeStatus status;
      IntPtr pLicense = IntPtr.Zero;

      if (m_license != null)
      {
        pLicense = m_license.Ptr;
      }

      // The address is passed in text form. A null ipAddress throws NullReferenceException before
      // the native call.
      status = (PipeStatus)SqlCeApi.PipeOpenSocketByAddr(m_pPipe, pLicense, ipAddress.ToString(), nPort);

      if (status != PipeStatus.Success)
      {
        ThrowOpenError(status);
      }
    }

    /// <summary>
    /// Open a Pipe to a device via TCP/IP network connection.
    /// </summary>
    public PipeStatus TryOpenSocket(System.Net.IPAddress ipAddress, int nPort)
    {
      PipeStatus status;
      IntPtr pLicense = IntPtr.Zero;

      if (m_license != null)
      {
        pLicense = m_license.Ptr;
      }

      status = (PipeStatus)SqlCeApi.PipeOpenSocketByAddr(m_pPipe, pLicense, ipAddress.ToString(), nPort);

      return status;
    }

    /// <summary>
    /// Open a Pipe to a device via TCP/IP network connection.
    /// </summary>
    public void OpenSocket(string strServerName, int nPort)
    {
      PipeStatus status;
      IntPtr pLicense = IntPtr.Zero;

      if (m_license != null)
      {
        pLicense = m_license.Ptr;
      }

      status = (PipeStatus)SqlCeApi.PipeOpenSocketByName(m_pPipe, pLicense, strServerName, nPort);

      if (status != PipeStatus.Success)
      {
        ThrowOpenError(status);
      }
    }

    /// <summary>
    /// Open a Pipe to a device via TCP/IP network connection.
    /// </summary>
    public PipeStatus TryOpenSocket(string strServerName, int nPort)
    {
      PipeStatus status;
      IntPtr pLicense = IntPtr.Zero;

      if (m_license != null)
      {
        pLicense = m_license.Ptr;
      }

      status = (PipeStatus)SqlCeApi.PipeOpenSocketByName(m_pPipe, pLicense, strServerName, nPort);

      return status;
    }

    /// <summary>
    /// Return an error message for a PipeStatus return.
    /// </summary>
    public static string GetPipeStatusMessage(PipeStatus status)
    {
      string strError = "Unknown Pipe error.";

      switch (status)
      {
        case PipeStatus.MissingDLL:
          strError = "The server DLL is missing.";
          break;
        case PipeStatus.WrongDLLVersion:
          strError = "The server DLL is of the wrong version.";
          break;
        case PipeStatus.OutOfMemory:
          strError = "Out of memory opening Pipe.";
          break;
        case PipeStatus.AlreadyConnected:
          strError = "Pipe already connected.";
          break;
        case PipeStatus.InstallFailed:
          strError = "Device installation failed.";
          break;
        case PipeStatus.InvalidLicense:
          strError = "Invalid license.";
          break;
        case PipeStatus.InvalidPointer:
          strError = "Invalid Pipe pointer.";
          break;
        case PipeStatus.RapiInitFailed:
          strError = "RapiInit failed.";
          break;
        case PipeStatus.RapiInvokeFailed:
          strError = "RapiInvoke failed.";
          break;
        case PipeStatus.RapiTimeout:
          strError = "RAPI timed out waiting for device.";
          break;
        case PipeStatus.StartFailed:
          strError = "Failed to start device server.";
          break;
        case PipeStatus.TcpIpInitializeFail:
          strError = "Failed to initialize TCP/IP";
          break;
        case PipeStatus.TcpIpConnectFail:
          strError = "Failed to connect via TCP/IP";
          break;
        case PipeStatus.TcpIpGetHostFail:
          strError = "Failed to get the host address";
          break;

        // Statuses without a message of their own report the enum name. A value not defined in
        // PipeStatus reports its number.
        default:
          strError = status.ToString();
          break;
      }

      return strError;
    }

    /// <summary>
    /// Throw a PipeException to match the PipeStatus error in status.
    /// </summary>
    private void ThrowOpenError(PipeStatus status)
    {
      throw new PipeException(GetPipeStatusMessage(status));
    }



    /// <summary>
    /// Close the current Pipe connection.
    /// </summary>
    public bool Close()
    {
      // Closing a pipe that is not open returns true without a native call.
      if (IsOpen)
      {
        if (SqlCeApi.PipeClose(m_pPipe))
        {
          // Force a new fetch of the server version if we connect again
          m_pipeServerVersion = null;
        }
        else
        {
          // When the native close fails, the cached server version is kept and false is returned.
          return false;
        }
      }

      // A new connection has no server selected, so the next SelectServer reaches the device.
      m_iServer = -1;

      return true;
    }

    /// <summary>
    /// True if the handler is open.
    /// </summary>
    public bool IsOpen
    {
      // Each read asks the native pipe; the state is never cached on the managed side.
      get { return SqlCeApi.PipeIsOpen(m_pPipe) != 0; }
    }

    /// <summary>
    /// True if the pipe is running.
    /// </summary>
    public bool IsRunning
    {
      get { return SqlCeApi.PipeIsRunning(m_pPipe) != 0; }
    }

    /// <summary>
    /// True if the handler has been aborted, typically by a timeout or close.
    /// </summary>
    public bool IsAborted
    {
      get { return SqlCeApi.PipeIsAborted(m_pPipe) != 0; }
    }

    /// <summary>
    /// The number of messages in the error queue.
    /// </summary>
    public int ErrorCount
    {
      get { return SqlCeApi.PipeCountErrors(m_pPipe); }
    }

    /// <summary>
    /// The number of messages in the command queue.
    /// </summary>
    public int MessageCount
    {
      get { return SqlCeApi.PipeCountCommands(m_pPipe); }
    }

    /// <summary>
    /// The Pipe pointer used to communicate with the device.
    /// </summary>
    public IntPtr PipePtr
    {
      get { return m_pPipe; }
    }

    /// <summary>
    /// Set the timeout interval.
    /// </summary>
    public int Timeout
    {
      set { SqlCeApi.PipeSetTimeout(m_pPipe, value); }
    }

    /// <summary>
    /// Get ot set the ProductLicense used when connecting to a device.
    /// </summary>
    public ProductLicense License
    {
      get { return m_license; }
      set { m_license = value; }
    }

    /// <summary>
    /// Send a simple echo command to the device.
    /// </summary>
    /// <returns>True if the device is still available.</returns>
    public bool Echo()
    {
      if (!IsOpen)
      {
        throw new PipeException("Pipe not open.");
      }

      return SqlCeApi.PipeEcho(m_pPipe) != 0;
    }

    /// <summary>
    /// Send a simple command to the device.
    /// </summary>
    public void Write(CommandCode code)
    {
      if (!IsOpen)
      {
        throw new PipeException("Pipe not open.");
      }

      if (!SqlCeApi.PipeWrite(m_pPipe, (int)code))
      {
        throw new PipeException("Pipe write failed.");
      }
    }

    /// <summary>
    /// Wait for an acknowledgement of a specific command code.
    /// </summary>
    public bool WaitFor(CommandCode code)
    {
      int n;

      if (!IsOpen)
      {
        throw new PipeException("Pipe not open.");
      }

      n = SqlCeApi.PipeWaitFor(m_pPipe, (int)code);

      return n != 0;
    }

    /// <summary>
    /// Wait for an acknowledgement from the device.
    /// </summary>
    public bool WaitForAny()
    {
      int n;

      if (!IsOpen)
      {
        throw new PipeException("Pipe not open.");
      }

      // A code of 0 makes the wait accept any command instead of a specific one.
      n = SqlCeApi.PipeWaitFor(m_pPipe, 0);

      return n != 0;
    }

    /// <summary>
    /// Try to get the OEM device name from the CE device.
    /// </summary>
    public string GetDeviceName()
    {
      string strName = "";

      // Write throws PipeException if the pipe is not open.
      Write(CommandCode.GetDeviceName);

      if (WaitFor(CommandCode.GetDeviceName))
      {
        // This takes the next queued message and assumes it is the reply to GetDeviceName.
        PipeMessage pm = GetMessage();

        // The reply starts with a 4-byte length in bytes, followed by UTF-16 text. Two bytes are
        // dropped, e.g. a length of 12 leaves 10 bytes, which is 5 characters. A length of 2 or
        // less is used unchanged.
        int nLen = BitConverter.ToInt32(pm.Data, 0);

        if (nLen > 2)
        {
          nLen -= 2;
        }

        strName = Encoding.Unicode.GetString(pm.Data, 4, nLen);
      }
      else
      {
        throw new PipeException("Failed to get device name.");
      }

      return strName;
    }

    /// <summary>
    /// Select a server to connect to on the device.
    /// </summary>
    public bool SelectServer(int iIndex)
    {
      int nResult;

      // Selecting the already selected index returns true without contacting the device.
      if (iIndex == m_iServer)
      {
        return true;
      }

      nResult = SqlCeApi.PipeSelectServer(m_pPipe, iIndex);

      // -1 means timeout and throws. 1 means success and updates the selection. Any other value
      // returns false and keeps the previous selection.
      if (nResult == -1)
      {
        throw new PipeException("Timeout waiting for SelectServer acknowledgement.");
      }
      else if (nResult == 1)
      {
        m_iServer = iIndex;
      }

      return nResult == 1;
    }

    /// <summary>
    /// Retrieve the next command from the device.
    /// </summary>
    /// <returns>A PipeMessage.</returns>
    public PipeMessage GetMessage()
    {
      int nCommand = 0;
      int nSize = 0;
      byte[] abData = null;

      if (!IsOpen)
      {
        throw new PipeException("Pipe not open.");
      }

      // Peek reports the command and size first, so the buffer can be sized exactly before the
      // data is copied out. A size of 0 yields an empty array.
      if (SqlCeApi.PipePeekCommand(m_pPipe, ref nCommand, ref nSize))
      {
        abData = new byte[nSize];

        SqlCeApi.PipeGetCommand(m_pPipe, abData, nSize);

        return new PipeMessage(nCommand, abData);
      }

      throw new PipeException("PipePeekCommand failed.");
    }

    /// <summary>
    /// Get the next error generated by the device.
    /// </summary>
    public PipeMessage GetError()
    {
      int nCommand = 0;
      int nSize = 0;
      byte[] abData = null;

      if (!IsOpen)
      {
        throw new PipeException("Pipe not open.");
      }

      // Errors have their own queue, separate from commands, and are read with the same
      // peek-then-copy order.
      if (SqlCeApi.PipePeekError(m_pPipe, ref nCommand, ref nSize))
      {
        abData = new byte[nSize];

        SqlCeApi.PipeGetError(m_pPipe, abData, nSize);

        return new PipeMessage(nCommand, abData);
      }

      throw new PipeException("PipePeekError failed.");
    }

    /// <summary>
    /// Determine if a file exists on the CE device.
    /// </summary>
    public bool CeFileExists(string strFileName)
    {
      if (!IsOpen)
      {
        throw new PipeException("Pipe not open.");
      }

      return SqlCeApi.PipeCeFileExists(m_pPipe, strFileName) != 0;
    }

    /// <summary>
    /// Copy a file from the PC to the CE device.
    /// </summary>
    public bool CopyFileToCe(string strPcFileName, string strCeFileName)
    {
      if (!IsOpen)
      {
        throw new PipeException("Pipe not open.");
      }

      return SqlCeApi.PipeCopyFileToCe(m_pPipe, strPcFileName, strCeFileName) != 0;
    }

    /// <summary>
    /// Return CEOSVERSIONINFO of the device.
    /// </summary>
    public CEOSVERSIONINFO CeOsVersionInfo
    {
      get
      {
        if (!IsOpen)
        {
          throw new PipeException("Pipe not open.");
        }

        CEOSVERSIONINFO verInfo;

        SqlCeApi.PipeGetCeOsVersion(m_pPipe, out verInfo);

        return verInfo;
      }
    }

    /// <summary>
    /// Copy a file to/from the device.
    /// </summary>
    public bool CopyFile(string strSrcFileName, string strTgtFileName, bool bFailIfExists)
    {
      // No IsOpen check is made here or in DeleteFile. The native result alone is returned as true
      // or false.
      return SqlCeApi.PipeCopyFile(m_pPipe, strSrcFileName, strTgtFileName, bFailIfExists ? 1 : 0) != 0;
    }

    /// <summary>
    /// Delete a file from the device.
    /// </summary>
    public bool DeleteFile(string strFileName)
    {
      return (SqlCeApi.PipeDeleteFile(m_pPipe, strFileName) != 0);
    }

    /// <summary>
    /// Callback to handle timeout events.
    /// </summary>
    private int TimeoutCallback(ref int dwTimeout)
    {
      // We know to abort
      if (PipeTimeout == null)
      {
        // Returning 0 tells the native side to abort the wait.
        return 0;
      }

      // Callout to handle timeout and allow user to change or cancel
      PipeTimeoutEventArgs args = new PipeTimeoutEventArgs(this, dwTimeout);

      PipeTimeout(this, args);

      // A handler can cancel the wait, or change args.Timeout to extend it.
      if (args.Cancel)
      {
        return 0;
      }

      // The new interval is written back through the ref parameter, and returning 1 tells the
      // native side to keep waiting.
      dwTimeout = args.Timeout;

      return 1;
    }

    /// <summary>
    /// Callback to handle abort events.
    /// </summary>
    private void AbortCallback(int hr)
    {
      // With no subscribers the abort is not reported on the managed side; hr is passed to
      // handlers unchanged.
      if (PipeAbort == null)
      {
        return;
      }

      // Callout to notify subscribers of the abort
      PipeAbortEventArgs args = new PipeAbortEventArgs(this, hr);

      PipeAbort(this, args);
    }

    /// <summary>
    /// Get the clients version information.
    /// </summary>
    public PipeVersion ClientVersion
    {
      get
      {
        PIPEVERSION nativeVersion;

        // Safe get client version
        if (SqlCeApi.PipeGetClientVersion(out nativeVersion) != 0)
        {
          // The client version needs no open pipe and is fetched anew on every read. On failure it
          // reports 0.0.0.
          return new PipeVersion(nativeVersion.nMajor, nativeVersion.nMinor, nativeVersion.nBuild);
        }
        else
        {
          return new PipeVersion(0, 0, 0);
        }
      }
    }

    /// <summary>
    /// Get the server's version information.
    /// </summary>
    public PipeVersion ServerVersion
    {
      get
      {
        // Cache the version because we might need it after the server has aborted
        // Such as when the device does not have the correct version and we need to display an
        // error message
        if (m_pipeServerVersion != null)
        {
          return m_pipeServerVersion;
        }

        PIPEVERSION nativeVersion;

        // A failed fetch also caches 0.0.0, so it is not retried until a successful Close clears
        // the cache.
        if (SqlCeApi.PipeGetServerVersion(m_pPipe, out nativeVersion) != 0)
        {
          m_pipeServerVersion = new PipeVersion(nativeVersion.nMajor, nativeVersion.nMinor, nativeVersion.nBuild);
        }
        else
        {
          m_pipeServerVersion = new PipeVersion(0, 0, 0);
        }

        return m_pipeServerVersion;
      }
    }

    /// <summary>
    /// Callback to time out a Pipe operation.
    /// </summary>
    private PipeTimeoutCallback m_pipeTimeoutCallback;

    /// <summary>
    /// Callback to abort a Pipe operation.
    /// </summary>
    private PipeAbortCallback m_pipeAbortCallback;

 
    /// <summary>
    /// The Pipe version on the device.
    /// </summary>
    private PipeVersion m_pipeServerVersion;

    #region IDisposable Members

    /// <summary>
    /// Dispose of this instance of Pipe.
    /// </summary>
    public void Dispose()
    {
      // Suppresses finalization so the native pipe is not deleted a second time.
      Dispose(true);
      GC.SuppressFinalize(this);
    }

    #endregion
  }
}
