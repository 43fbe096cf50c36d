namespace Dallerex.Data
{
  /// <summary>
  /// An error record with no public constructor. Only derived types can set the code, message and
  /// source, while Parameters can be set by anyone. A negative HResult means an error; zero or
  /// above means success or a warning.
  /// </summary>
  public class DbError
  {
    /// <summary>
    /// Result code, negative indicates error condition, gt; or eq; 0 indicates warning or success.
    /// </summary>
    protected int m_hResult;

    /// <summary>
    /// Extended native error code.
    /// </summary>
    protected int m_nNative;

    /// <summary>
    /// Friendly message that describes the error.
    /// </summary>
    protected string m_strMessage;

    /// <summary>
    /// Name of class and method that generated the error.
    /// </summary>
    protected string m_strSource;

    /// <summary>
    /// Paramters, if any, that caused the error.
    /// </summary>
    protected object[] m_parameters;

    /// <summary>
    /// Result code, negative indicates error condition, gt; or eq; 0 indicates warning or success.
    /// </summary>
    public int HResult
    {
      get { return m_hResult; }
    }

    /// <summary>
    /// Extended native error code.
    /// </summary>
    public int NativeError
    {
      get { return m_nNative; }
    }

    /// <summary>
    /// Friendly message that describes the error.
    /// </summary>
    public string Message
    {
      get { return m_strMessage; }
    }

    /// <summary>
    /// Name of class and method that generated the error.
    /// </summary>
    public string Source
    {
      get { return m_strSource; }
    }

    /// <summary>
    /// Paramters, if any, that caused the error.
    /// </summary>
    public object[] Parameters
    {
      get { return m_parameters; }
      set { m_parameters = value; }
    }

    /// <summary>
    /// Returns the message associated with this error.
    /// </summary>
    /// <returns>Message of this DbError.</returns>
    public override string ToString()
    {
      // Returns null if no message was set.
      return m_strMessage;
    }

  }
}
