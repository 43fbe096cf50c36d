/*
 * Holds the DeviceMonitorMsg and device IP address passed to DeviceMonitorEvent subscribers;
 * DeviceMonitor's callback builds both from the native wParam and lParam.
 */
using System;

namespace Dallerex.DesktopSqlCe
{
  public class DeviceMonitorEventArgs
    : EventArgs
  {
    private DeviceMonitorMsg m_message;
    private System.Net.IPAddress m_ipAddress = System.Net.IPAddress.None;

    /// <summary>
    /// Leaves Address at IPAddress.None, so handlers must treat that value as "no address
    /// supplied".
    /// </summary>
    public DeviceMonitorEventArgs(DeviceMonitorMsg message)
    {
      m_message = message;
    }

    public DeviceMonitorEventArgs(DeviceMonitorMsg message, System.Net.IPAddress ipAddress)
    {
      m_message = message;
      m_ipAddress = ipAddress;
    }

    public DeviceMonitorMsg Message
    {
      get { return m_message; }
    }

    public System.Net.IPAddress Address
    {
      get { return m_ipAddress; }
    }
  }
}
