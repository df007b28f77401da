/*
 * Supplies localized search-syntax strings from the CoreUtilResources resource set in this
 * assembly. Each property loads its value on first use and then reuses it. ExpressionTokenizer and
 * SearchCondition use these strings to recognize logical operators, quote marks and wildcards.
 */
using System.Reflection;
using System.Resources;
using System.Text;

namespace Connectivity.Core.Util
{
  public class ResourceStrings
  {
    #region Data Members

    private string             m_logicalAnd = null;
    private string             m_logicalOr = null;
    private string             m_logicalNot = null;
    private string             m_openQuote = null;
    private string             m_closeQuote = null;
    private string             m_asterisk = null;
    private string             m_question = null;
    
    /// <summary>
    /// The base name must match the embedded resource's full name, or lookups throw
    /// MissingManifestResourceException.
    /// </summary>
    private ResourceManager    m_resources = new ResourceManager( "Connectivity.Core.Util.CoreUtilResources", typeof( Connectivity.Core.Util.ResourceStrings ).Assembly );

    #endregion ////////////////////////
    #region Methods

    #region Class Utilities

    public ResourceStrings()
    {
    }

    #endregion //// Class Utilities ///
    #region Property helpers

    /// <summary>
    /// The resource is read only while the cached field is null. ResourceManager.GetString returns
    /// null for a missing name, so a missing entry is looked up again on every read.
    /// </summary>
    private string GetString( ref string variable, string name )
    {
      if( variable == null )
      {
        variable = m_resources.GetString( name );
      }

      return variable;
    }

    #endregion //// Property helpers ///
    #region Properties

    public string LogicalAnd
    {
      get
      {
        return GetString( ref m_logicalAnd, "LogicalAnd" );
      }
    }

    public string LogicalOr
    {
      get
      {
        return GetString( ref m_logicalOr, "LogicalOr" );
      }
    }

    public string LogicalNot
    {
      get
      {
        return GetString( ref m_logicalNot, "LogicalNot" );
      }
    }

    public string OpenQuote
    {
      get
      {
        return GetString( ref m_openQuote, "OpenQuote" );
      }
    }

    public string CloseQuote
    {
      get
      {
        return GetString( ref m_closeQuote, "CloseQuote" );
      }
    }

    public string QuotationMarks
    {
      get
      {
        // Joins the two quote strings, keeping one copy when they are equal. If both are a double
        // quote, the result is a single double quote; if they differ, it holds both. Callers use
        // the result as a set of characters.
        return this.OpenQuote +
          (this.OpenQuote == this.CloseQuote ? string.Empty : this.CloseQuote);
      }
    }

    public string WildcardAsterisk
    {
      get
      {
        return GetString( ref m_asterisk, "WcAsterisk" );
      }
    }

    public string WildcardQuestionMark
    {
      get
      {
        return GetString( ref m_question, "WcQuestionMark" );
      }
    }
    #endregion //// Properties ///

    #endregion //// Methods ///
  }
}
