using System;

namespace Dallerex.DesktopSqlCe
{
  /// <summary>
  /// Detects when a device connects or disconnects.
  /// </summary>
  public class DeviceMonitor : IDisposable
  {
    /// <summary>
    /// Constant defined in DCCMAN.H, used to detect when a device is attached or detached.
    /// </summary>
    public const int Message = 1585;

    /// <summary>
    /// Raised when a device is connected or disconnected.
    /// </summary>
    public event DeviceMonitorEventHandler DeviceMonitorEvent;


    /// <summary>
    /// Unmanaged DCCMan pointer.
    /// </summary>
    private IntPtr m_pDccMan = IntPtr.Zero;

    /// <summary>
    /// Internal method to point the unmanaged callback at our internal routine.
    /// </summary>
    private DccManCallback m_dccManCallback;

    /// <summary>
    /// Create a new DeviceMonitor.
    /// </summary>
    public DeviceMonitor()
    {
      // The delegate is kept in a field for this object's lifetime so the native callback pointer
      // stays valid.
      m_dccManCallback = new DccManCallback(this.InternalCallback);
      
      m_pDccMan = SqlCeApi.DccManNewCB(m_dccManCallback);
    }

    /// <summary>
    /// Create a new DeviceMonitor with a window handle.
    /// </summary>
    public DeviceMonitor(IntPtr hWnd)
    {
      // No managed callback is registered here, so this instance never raises DeviceMonitorEvent.
      m_pDccMan = SqlCeApi.DccManNew(hWnd);
    }

    /// <summary>
    /// Destructor.
    /// </summary>
    ~DeviceMonitor()
    {
      Dispose(false);
    }

    /// <summary>
    /// Internal callback to redirect to subscriber's event handler.
    /// </summary>
    private void InternalCallback(int wParam, uint lParam)
    {
      if (DeviceMonitorEvent != null)
      {
        // wParam is cast to DeviceMonitorMsg without a range check. lParam widens to long and
        // becomes an IPv4 address.
        DeviceMonitorEventArgs args = new DeviceMonitorEventArgs((DeviceMonitorMsg)wParam, new System.Net.IPAddress(lParam));
        DeviceMonitorEvent(this, args);
      }
    }

    /// <summary>
    /// Destroy the DCCMan used in the DeviceMonitor.
    /// </summary>
    protected void Dispose(bool bDisposing)
    {
      // A zero pointer means already disposed or never created, so a repeated Dispose does
      // nothing.
      if (m_pDccMan == IntPtr.Zero)
      {
        return;
      }

      SqlCeApi.DccManDelete(m_pDccMan);

      m_pDccMan = IntPtr.Zero;
    }

    #region IDisposable Members

    /// <summary>
    /// Dispose the DeviceMonitor.
    /// </summary>
    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }
    #endregion
  }
}
