/*
 * SOAP header carrying the name of the knowledge library a call targets; SecurityExtension reads
 * it after deserialization and passes the name to SystemPrincipal.Assign.
 */
using System.Web.Services.Protocols;

namespace Connectivity.Core.Security
{
  /// <summary>
  /// Summary description for KnowledgeLibraryHeader.
  /// </summary>
  public class KnowledgeLibraryHeader : SoapHeader
  {
    private string m_knowledgeLibraryName;

    public KnowledgeLibraryHeader()
    {
      // A header built without arguments holds an empty name rather than null.
      m_knowledgeLibraryName = "";
    }

    /// <param name="knowledgeLibraryName"></param>
    public KnowledgeLibraryHeader(string knowledgeLibraryName)
    {
      m_knowledgeLibraryName = knowledgeLibraryName;
    }

    public string KnowledgeLibrary
    { 
      get { return m_knowledgeLibraryName; }
      set { m_knowledgeLibraryName = value; }
    }
  }
}
