/*
 * Holds one SqlCe error: the base fields keep the HRESULT, native code, message and source, and
 * this class adds three numeric and three string parameters.
 */
namespace Dallerex.DesktopSqlCe
{
  public class SqlCeError : Dallerex.Data.DbError
  {
    protected int[] m_arrIntErr;
    protected string[] m_arrStrErr;

    internal SqlCeError( int hResult, int nNative, string strMessage, string strSource, int[] arrIntErr, string[] arrStrErr )
    {
      m_hResult = hResult;
      m_nNative = nNative;
      m_strMessage = strMessage;
      m_strSource = strSource;
      m_arrIntErr = arrIntErr;
      m_arrStrErr = arrStrErr;
      // Copies the first three entries of each array into the six base parameters, ints at 0–2 and
      // strings at 3–5; both arrays need at least three entries. The getters return the arrays
      // themselves.
      m_parameters = new object[6];
      m_parameters[0] = m_arrIntErr[0];
      m_parameters[1] = m_arrIntErr[1];
      m_parameters[2] = m_arrIntErr[2];
      m_parameters[3] = m_arrStrErr[0];
      m_parameters[4] = m_arrStrErr[1];
      m_parameters[5] = m_arrStrErr[2];
    }

    public int[] NumericErrorParameters
    {
      get
      {
        return m_arrIntErr;
      }
    }

    public string[] ErrorParameters
    {
      get
      {
        return m_arrStrErr;
      }
    }
  }
}
