using System;

namespace Connectivity.Core.Objects
{
  /// <summary>
  /// Ideal representation of a VaultError from the server. An VaultError contains and error code and up to two contextual parameters that can be specified
  /// when returning an error. These are mapped to the standard VaultError.SettableProps type arrangement, but may be specified in a more natural form
  /// when instantiating an VaultError.
  /// </summary>
  [Serializable]
  public class VaultError
  {
    long m_errorCode;
    long m_id;
    string m_info1;
    string m_info2;

    /// <summary>
    /// Create an VaultError
    /// </summary>
    /// <param name="errorCode">The error code</param>
    /// <param name="id">Optional parameter for describing the error</param>
    /// <param name="info1">Optional parameter for describing the error</param>
    /// <param name="info2">Optional parameter for describing the error</param>
    public VaultError(long errorCode, long id, string info1, string info2)
    {
      m_errorCode = errorCode;
      m_id = id;
      m_info1 = info1;
      m_info2 = info2;

    }

    /// <summary>
    /// Create an VaultError
    /// </summary>
    /// <param name="errorCode">The error code</param>
    /// <param name="id">Optional parameter for describing the error</param>
    /// <param name="info1">Optional parameter for describing the error</param>
    public VaultError(long errorCode, long id, string info1)
      : this(errorCode, id, info1, null)
    {
    }

    /// <summary>
    /// Create an VaultError
    /// </summary>
    /// <param name="errorCode">The error code</param>
    /// <param name="id">Optional parameter for describing the error</param>
    public VaultError(long errorCode, long id)
      : this(errorCode, id, null, null)
    {
    }

    /// <summary>
    /// Create an VaultError
    /// </summary>
    /// <param name="errorCode">The error code</param>
    public VaultError(long errorCode)
      : this(errorCode, 0, null, null)
    {
    }

    /// <summary>
    /// ErrorCode.
    /// </summary>
    public long ErrorCode
    {
      get { return m_errorCode; }
    }

    /// <summary>
    /// Id.
    /// </summary>
    public long Id
    {
      get { return m_id; }
    }

    /// <summary>
    /// Info1.
    /// </summary>
    public string Info1
    {
      get { return m_info1; }
    }

    /// <summary>
    /// Info2.
    /// </summary>
    public string Info2
    {
      get { return m_info2; }
    }
  }
}
