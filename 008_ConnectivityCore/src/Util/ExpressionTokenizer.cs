using System;
using System.Collections;
using System.Text.RegularExpressions;

namespace Connectivity.Core.Util
{      
	/// <summary>
	/// This class is used to parse a search for the advanced search. It tokenizes the
	/// string into a global search with the logical operators and the individual strings.
	/// Note that this class is flexible - it will accept "AND" etc. where "and" was intended.
	/// </summary>
	public class ExpressionTokenizer
	{
    private string m_expression = String.Empty;
    ResourceStrings strings = new ResourceStrings();
     
		/// <summary>
		/// Default constructor, with no expression. In this case, the Tokens property will always return 1 token, an empty string.
		/// </summary>
		public ExpressionTokenizer()
		{
		}

		/// <summary>
		/// Constructor which accepts an expression to tokenize.
		/// </summary>
		/// <param name="expression"></param>
		public ExpressionTokenizer(string expression)
		{
			m_expression = expression;
		}

		/// <summary>
		/// This is the main method of this class - it returns the tokenized expression.
		/// </summary>
    public ArrayList Tokens
		{
      get
      {
        ArrayList tokens = new ArrayList();
        bool isSingleToken = true;

        try
        {
          Regex regex = new Regex(RegularExpression);
          MatchCollection matches = regex.Matches(m_expression);

          foreach (Match match in matches)
          {
            string token = GlobalName(match.Value, ref isSingleToken);
            if (token != String.Empty)
              tokens.Add(token);
          }
        }
        catch (Exception)
        {
        }

        // this section guarantees that there will always be at least one element in the list returned
        if ((tokens.Count == 0) || isSingleToken)
          tokens.Add(String.Empty);

        return tokens;
      }
		}

    private string RegularExpression
    {
      get
      {
        return "(" + strings.OpenQuote + "[^" + strings.QuotationMarks + "]*" + strings.CloseQuote + ")|(\\S*)";
      }
    }

    private string GlobalName(string token, ref bool logical)
    {
      if (token == strings.LogicalAnd)
      {
        token = "AND";
      }
      else if (token == strings.LogicalOr)
      {
        token = "OR";
      }
      else if (token == strings.LogicalNot)
      {
        token = "NOT";
      }
      else if (token != String.Empty)
      {
        logical = false;
      }

      return token;
    }
	}
}
