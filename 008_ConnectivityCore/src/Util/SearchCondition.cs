/*
 * Turns one search criterion, made of a property, its value type, an operator number and search
 * text, into SQL WHERE text or a full-text CONTAINS string. The constructor normalizes the value
 * type and doubles single quotes. ConstructSQLClause then splits the text into tokens with
 * ExpressionTokenizer when the type is text-like or any and the operator is Contains or
 * DoesNotContain. For each value token it picks a SQL operator and a formatted literal, and joins
 * the terms with AND, OR and NOT taken from the tokens. Filter sorts conditions into lists by the
 * sign of the property id and by search scope.
 */
using System;
using System.Collections;

namespace Connectivity.Core.Util
{
  /// <summary>
  /// This class exists to help in preparing and executing a search of the database.
  /// </summary>
  public class SearchCondition
  {
    /// <summary>
    /// INVALID is -1, the Unknown operator, which is also the operator the parameterless
    /// constructor uses.
    /// </summary>
    public const long INVALID = (long)SearchOperatorEnum.Unknown;
    public enum SearchOperatorEnum
    {
      Unknown = -1,
      Contains = 1,
      DoesNotContain = 2,
      IsExactly = 3,
      IsEmpty = 4,
      IsNotEmpty = 5,
      GreaterThan = 6,
      GreaterThanOrEqualTo = 7,
      LessThan = 8,
      LessThanOrEqualTo = 9,
      NotEqualTo = 10,
      /// <summary>
      /// EqualsOperator is an alias with the same value, 3, as IsExactly.
      /// </summary>
      EqualsOperator = IsExactly
    }
 
    public enum CombiningOption
    {
      MustInclude = 0,
      Optional = 1
    }

    public enum PropertySearchType
    {
      SingleProperty = 0,
      AllProperties = 1,
      AllPropertiesAndContent = 2
    }

    public SearchCondition() :
      this(0, string.Empty, string.Empty, string.Empty, -1, string.Empty, PropertySearchType.SingleProperty)
    { }

    public SearchCondition(long propDefId, string propSetId, string propId, string propType, long searchOp, string searchString, PropertySearchType propSearchype)
    {
      m_strings = new ResourceStrings();

      m_propertyDefID = propDefId;
      m_propertySetID = propSetId;
      m_propertyID = propId;
      // ToLower lets type names match the cases below in any letter case. propType and
      // searchString must not be null, or these calls throw.
      m_valueType = propType.ToLower();
      m_operator = searchOp;
      // Single quotes are doubled once here, so every literal later built from m_searchText keeps
      // its quotes balanced. For example, O'Neil becomes O''Neil.
      m_searchText = searchString.Replace("'", "''");
      m_propSearchype = propSearchype;

      switch (m_valueType)
      {
        case "tinyint":
        case "smallint":
        case "int":
        case "bigint":
        case "real":
        case "float":
        case "float(53)":
        case "bit":
        case "image":
        case "datetime":
        case "any":
        case "varchar":
        case "text":
        case "ntext":
        case "uniqueidentifier":
        case "nvarchar": 
          {
            break;
          }
        // Any unlisted type, such as decimal, is treated as any, which GetSQLValue formats like
        // text.
        default:
          {
            m_valueType = "any";
            break;
          }
      }        
    }

    public long PropertyDefinitionId
    {
      get { return this.m_propertyDefID; }
    }

    public string PropertySetId
    {
      get { return this.m_propertySetID; }
    }

    public string PropertyId
    {
      get { return this.m_propertyID; }
    }

    public string ValueType
    {
      get { return this.m_valueType; }
    }

    public long SearchOperator
    {
      get { return this.m_operator; }
    }

    public string SearchString
    {
      get { return this.m_searchText; }
    }

    public PropertySearchType PropSearchType
    {
      get { return m_propSearchype; }
    }

    public CombiningOption CombineType
    {
      set { m_combineType = value; }
      get { return m_combineType; }
    }

    /// <summary>
    /// negate is set by a preceding NOT token and flips the operator. GreaterThan through
    /// NotEqualTo ignore it, and an operator value outside the enum yields an empty string.
    /// </summary>
    private string GetSQLOperator(string searchText, bool negate)
    {
      string sOp = string.Empty;

      switch ((SearchOperatorEnum)this.m_operator)
      {
        case SearchOperatorEnum.Contains:
          {
            sOp = "LIKE";
            if (negate)
              sOp = "NOT " + sOp;
            break;    
          }
        case SearchOperatorEnum.DoesNotContain:
          {
            sOp = "LIKE";
            if (!negate)
              sOp = "NOT " + sOp;
            break;    
          }
        case SearchOperatorEnum.IsExactly:
          {
            // With wildcards, IsExactly becomes a LIKE pattern; without them, it is a plain
            // comparison.
            if (ContainsWildcard(searchText))
            {
              sOp = negate ? "NOT LIKE" : "LIKE";
            }
            else
            {
              sOp = negate ? "!=" : "=";
            }
            break;    
          }
        case SearchOperatorEnum.IsEmpty:
          {
            // String types compare against an empty string, while other types test for NULL, which
            // matches the literal GetSQLValue chooses for the same case.
            if (StringValueType(this.m_valueType))
              sOp = negate ? "!=" : "=";
            else
              sOp = negate ? "IS NOT" : "IS";
            break;    
          }
        case SearchOperatorEnum.IsNotEmpty:
          {
            if (StringValueType(this.m_valueType))
              sOp = negate ? "=" : "!=";
            else
              sOp = negate ? "IS" : "IS NOT";
            break;    
          }
        case SearchOperatorEnum.GreaterThan:
          {
            sOp = ">";
            break;    
          }
        case SearchOperatorEnum.GreaterThanOrEqualTo:
          {
            sOp = ">=";
            break;    
          }
        case SearchOperatorEnum.LessThan:
          {
            sOp = "<";
            break;    
          }
        case SearchOperatorEnum.LessThanOrEqualTo:
          {
            sOp = "<=";
            break;    
          }
        case SearchOperatorEnum.NotEqualTo:
          {
            sOp = "<>";
            break;    
          }
      }

      return sOp;
    }

    /// <summary>
    /// True only when the text has no quote mark and does contain the asterisk or question-mark
    /// wildcard, so quoted text is always taken literally.
    /// </summary>
    private bool ContainsWildcard(string searchText)
    {
      return ((searchText.IndexOfAny(m_strings.QuotationMarks.ToCharArray()) == -1) && ((searchText.IndexOf(m_strings.WildcardAsterisk) != -1) || (searchText.IndexOf(m_strings.WildcardQuestionMark) != -1)));
    }

    private string FormatExpression(string searchText)
    {
      string sSearch = searchText;

      bool isEqualTo = (this.m_operator == (long)SearchOperatorEnum.IsExactly);
      // Escaping applies whenever the result is used with LIKE: every operator except IsExactly,
      // plus IsExactly with wildcards. The backslash is escaped first so that the backslashes
      // added for %, _ and [ are not doubled.
      if (!isEqualTo || (isEqualTo && ContainsWildcard(searchText)))
      {
        sSearch = sSearch.Replace("\\", "\\\\");
        sSearch = sSearch.Replace("%", "\\%");
        sSearch = sSearch.Replace("_", "\\_");
        sSearch = sSearch.Replace("[", "\\[");
      }

      // ESCAPE is appended only when escaping changed the text. For example, 50% becomes 50\% and
      // gets the ESCAPE clause, while abc gets none.
      string sEscape = searchText == sSearch ? string.Empty : " ESCAPE '\\'";

      // For a non-IsExactly operator with a quote mark in the text, only the outer quotes are
      // trimmed and wildcard characters stay literal. Otherwise the asterisk becomes % and the
      // question mark becomes _. This step runs after escaping, so the new % and _ stay active as
      // wildcards.
      if (!isEqualTo && searchText.IndexOfAny(m_strings.QuotationMarks.ToCharArray()) != -1)
      {
        sSearch = sSearch.Trim(m_strings.QuotationMarks.ToCharArray());
      }
      else
      {
        sSearch = sSearch.Replace(m_strings.WildcardAsterisk, "%");
        sSearch = sSearch.Replace(m_strings.WildcardQuestionMark, "_");
      }

      // IsExactly uses the text as the whole pattern, while the other operators wrap it in % for a
      // substring match. For example, Contains with abc gives N'%abc%'.
      if (isEqualTo)
      {
        return "N'" + sSearch + "'" + sEscape;       
      }
      else
      {
        return "N'%" + sSearch + "%'" + sEscape;
      }
    }

    private string GetSQLValue(string searchText)
    {
      string sValue = string.Empty;

      // The byte casts give the same numbers as the long enum values. Empty and not-empty checks
      // ignore the search text entirely.
      if (this.m_operator == (byte)SearchOperatorEnum.IsEmpty || this.m_operator == (byte)SearchOperatorEnum.IsNotEmpty)
      {
        if (StringValueType(this.m_valueType))
        {
          return "''";
        }
        else
        {
          return "NULL";
        }
      }

      switch (this.m_valueType)
      {
        case "tinyint":
        case "smallint":
        case "int":
        case "bigint":
        case "real":
        case "float":
        case "float(53)":
        case "bit":
        case "image":
          {
            double number;
            // Text that does not parse as a number becomes NULL instead of raising an error.
            // Parsing uses the invariant culture, so 1.5 is kept but 1,5 becomes NULL.
            sValue = double.TryParse(searchText, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out number) ? searchText : "NULL";
            break;
          }
        case "datetime":
          {
            // Parses with invariant formatting and throws FormatException on bad text. Earlier
            // dates are raised to the lowest datetime value SQL Server stores, and the result is
            // written in sortable ISO form.
            DateTime dateTime = DateTime.Parse(searchText, System.Globalization.DateTimeFormatInfo.InvariantInfo);
            if (dateTime < DateTime.Parse("1/1/1753"))
            {
              dateTime = DateTime.Parse("1/1/1753");
            }
            sValue = "CAST('" + dateTime.ToString("s") + "' AS DATETIME)";
            break;
          }
        case "any":
        case "varchar":
        case "nvarchar":
        case "text":
        case "ntext":
          {
            // Only the pattern operators go through FormatExpression; comparisons such as
            // GreaterThan use a plain N'...' literal.
            if (this.m_operator == (byte)SearchOperatorEnum.Contains ||
                this.m_operator == (byte)SearchOperatorEnum.DoesNotContain ||
                this.m_operator == (byte)SearchOperatorEnum.IsExactly)
            {
              sValue = FormatExpression(searchText);
            }
            else
            {
              if (searchText == string.Empty)
              {
                sValue = "''";
              }
              else
              {
                sValue = "N'" + searchText + "'";
              }
            }
            break;
          }
        case "uniqueidentifier":
          {
            if (searchText == string.Empty)
            {
              sValue = "''";
            }
            else
            {
              sValue = "N'" + searchText + "'";
            }
            break;
          }
        default:
          {
            sValue = null;
            break;
          }
      }

      return sValue;
    }

    private bool StringValueType(string valueType)
    {
      return (valueType == "varchar" || valueType == "text" || valueType == "nvarchar" || valueType == "ntext");
    }

    /// <summary>
    /// Only text-like or any-typed values with Contains or DoesNotContain are split into words and
    /// operators; everything else is searched as a single token.
    /// </summary>
    private bool AdvancedSearching()
    {
      return ((StringValueType(this.m_valueType) || this.m_valueType == "any") &&
        (this.m_operator == (long)SearchOperatorEnum.Contains || this.m_operator == (long)SearchOperatorEnum.DoesNotContain));
    }

    public string ConstructSQLClause(string columnName)
    {
      string clause = string.Empty;

      string combiningOption = string.Empty;
      bool negate = false;
      int tokenCount = 0; 

      // Example: for tokens a, OR, b with Contains on column C, the result is (C LIKE N'%a%' OR C
      // LIKE N'%b%'), with tokenCount 2.
      foreach (string s in SearchTokens)
      {
        if (s == "AND" || s == "OR")
        {
          combiningOption = s;
        }
        else if (s == "NOT" && m_propSearchype != PropertySearchType.AllProperties)
        {
          negate = true;
        }
        else
        {
          string sqlOp = GetSQLOperator(s, negate);
          string sqlValue = GetSQLValue(s);

          string postQuote = string.Empty; //Used to factor in null value as well
          string preQuote = string.Empty;
          // Example: C with = and an empty value becomes " (C = '' OR C IS NULL)", and a NOT LIKE
          // term is widened the same way.
          if (sqlOp == "NOT LIKE" || (sqlOp == "=" && sqlValue == "''"))
          {
            preQuote = " (";
            postQuote = " OR " + columnName + " IS NULL)";
          }

          clause += clause == string.Empty ? string.Empty : " " + combiningOption + " ";

          //Append Sql Clause
          clause += preQuote + columnName + " " + sqlOp + " " + sqlValue + postQuote;

          // Value tokens with no operator between them are joined with AND. The first term gets no
          // joiner at all.
          combiningOption = "AND";

          negate = false;
          ++tokenCount;
        }
      }

      // A single term is returned bare; any other count of terms is wrapped in parentheses.
      return tokenCount != 1 ? "(" + clause + ")" : clause;
    }

    /// <summary>
    /// Walks the same tokens to build a full-text search string, but here NOT always negates the
    /// next term, whatever the search scope.
    /// </summary>
    public string ConstructContainsString()
    {
      string searchString = string.Empty;

      string combiningOption = string.Empty;
      bool negate = false;

      foreach (string s in SearchTokens)
      {
        if (s == "AND" || s == "OR")
        {
          combiningOption = s;
        }
        else if (s == "NOT")
        {
          negate = true;
        }
        else
        {
          searchString += searchString == string.Empty ? string.Empty : " " + combiningOption + " ";
          if (negate)
          {
            searchString += " NOT ";
          }

          if (ContainsWildcard(s))
          {
            // Unquoted words with wildcards are put in double quotes.
            searchString += "\"" + s + "\"";
          }
          else if ((s.IndexOf(m_strings.WildcardAsterisk) != -1) && (s.IndexOf(" ") == -1))
          {
            // Reached only for text that holds a quote mark, because ContainsWildcard was false. A
            // single quoted word with an asterisk loses its surrounding quotes.
            searchString += s.Trim(m_strings.QuotationMarks.ToCharArray());
          }
          else
          {
            searchString += s;
          }
          combiningOption = "AND";
        }
      }
      return searchString;
    }

    private ArrayList SearchTokens
    {
      get
      {
        ArrayList tokens;

        if (AdvancedSearching())
        {
          ExpressionTokenizer advancedParser = new ExpressionTokenizer(m_searchText);
          tokens = advancedParser.Tokens;
        }
        else
        {
          tokens = new ArrayList();
          tokens.Add(m_searchText);
        }

        return tokens;
      }
    }

    /// <summary>
    /// Each condition goes into at most one list. A negative id with SingleProperty counts as
    /// extended, a positive id with SingleProperty counts as indexed, and the two all-property
    /// scopes go to the all list. A SingleProperty condition with id 0, as the parameterless
    /// constructor makes, is added to none of them.
    /// </summary>
    public static void Filter(SearchCondition[] conditions, ArrayList extendedPropertyConditions, ArrayList indexedPropertyConditions, ArrayList allPropertyConditions)
    {
      foreach (SearchCondition sc in conditions)
      {
        if (sc.PropertyDefinitionId < 0 && sc.PropSearchType == PropertySearchType.SingleProperty)
        {
          //single extended property
          extendedPropertyConditions.Add(sc);
        }
        else if (sc.PropertyDefinitionId > 0 && sc.PropSearchType == PropertySearchType.SingleProperty)
        {
          //single indexed property
          indexedPropertyConditions.Add(sc);
        }
        else if (sc.IsAllPropertySearch())
        {
          allPropertyConditions.Add(sc);
        }
      }
    }

    public bool IsAllPropertySearch()
    {
      return (PropSearchType == SearchCondition.PropertySearchType.AllProperties ||
        PropSearchType == SearchCondition.PropertySearchType.AllPropertiesAndContent);
    }

    /// <summary>
    /// Compares the quote-doubled search text, the operator, the normalized type and the definition
    /// id. The set id, property id, search scope and combine type are ignored.
    /// </summary>
    public override bool Equals(object obj)
    {
      SearchCondition value = obj as SearchCondition;
      if (value == null)
      {
        return false;
      }
      else
      {
        return value.m_searchText == this.m_searchText &&
          value.m_operator == this.m_operator &&
          value.m_valueType == this.m_valueType &&
          value.m_propertyDefID == this.m_propertyDefID;
      }
    }

    //Must implement this to override equals. No need to implement GetHashCode
    public override int GetHashCode()
    {
      return base.GetHashCode();
    }

    // Delcare variables
    private long m_propertyDefID;
    private string m_propertySetID;
    private string m_propertyID;
    private string m_valueType;
    private long m_operator;
    private string m_searchText;
    private PropertySearchType m_propSearchype;
    private CombiningOption m_combineType;
    private ResourceStrings m_strings;
	}
}
