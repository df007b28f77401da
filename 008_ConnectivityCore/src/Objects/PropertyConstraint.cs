/*
 * Holds one validation rule for a property definition and checks values against it. A rule pairs a
 * PropertyConstraintType with a text expression whose meaning depends on that type. The expression
 * can be a length or number bound, a date bound, or a keyword from PropertyConstraintCaseType,
 * PropertyConstraintAttachmentType or PropertyConstraintDataSourceType.
 * IsValidConstraintExpression checks the form of an expression before a rule is built, and IsValid
 * parses the stored expression again on every call. Instances cannot be changed after
 * construction.
 */
using System;
using System.Data.SqlClient;
using System.Threading;

using Connectivity.Core.Exceptions;
using Connectivity.Core.Database;

namespace Connectivity.Core.Objects
{
	public class PropertyConstraint 
	{
        #region Members

        private long m_id;
        private long m_propertyDefId;
        private long m_typeId;
        private PropertyConstraintType m_constraintType;
        /// <summary>
        /// Text form of the bound or keyword. IsValid parses it on each call, so an expression that
        /// does not parse for the rule's type makes IsValid throw rather than return false.
        /// </summary>
        private string m_constraintExpression;

        #endregion Members


        #region Constructors

        /// <summary>
        /// Stores the arguments as given and does not check that constraintExpression suits
        /// constraintType; that check is IsValidConstraintExpression.
        /// </summary>
        public PropertyConstraint(long id,
                                  long propertyDefId,
                                  long typeId,
                                  PropertyConstraintType constraintType,
                                  string constraintExpression)
        {
            m_id = id;
            m_propertyDefId = propertyDefId;
            m_typeId = typeId;
            m_constraintType = constraintType;
            m_constraintExpression = constraintExpression;
        }


        #endregion Constructors

        #region Properties

        public long Id
        {
            get { return m_id; }
        }
        public long PropertyDefId
        {
            get { return m_propertyDefId; }
        }
        public long TypeId
        {
            get { return m_typeId; }
        }
        public PropertyConstraintType ConstraintType
        {
            get { return m_constraintType; }
        }
        public string ConstraintExpression
        {
            get { return m_constraintExpression; }
        }

        #endregion Properties

        #region Methods
        /// <summary>
        /// Returns whether propertyValue satisfies this one rule. Most branches let a null value
        /// pass, which leaves presence to an Attachment rule set to REQUIRED. A constraint type not
        /// listed in the switch, or an unrecognised keyword, leaves the result false.
        /// </summary>
        public bool IsValid(object propertyValue)
        {
            bool valid = false;
            
            switch (m_constraintType)
            {
                case PropertyConstraintType.MinimumLength:
                    if (propertyValue != null)
                    {
                        // Compares the length of the value's ToString form with the integer bound.
                        // For expression "3", "ab" (length 2) fails and "abc" passes. Int64.Parse
                        // throws if the expression is not an integer.
                        valid = propertyValue.ToString().Length >= Int64.Parse(m_constraintExpression);
                    }
                    else
                    {
                        valid = true;
                    }
                    break;
                case PropertyConstraintType.MaximumLength:
                    if (propertyValue != null)
                    {
                        // Same test as the minimum case with the comparison reversed: for
                        // expression "3", "abcd" fails.
                        valid = propertyValue.ToString().Length <= Int64.Parse(m_constraintExpression);
                    }
                    else
                    {
                        valid = true;
                    }
                    break;
                case PropertyConstraintType.Case:
                    if (propertyValue != null)
                    {
                        // The expression is upper-cased before comparing, so "upper" and "Upper"
                        // both select this branch.
                        if (m_constraintExpression.ToUpper() == PropertyConstraintCaseType.Upper)
                        {
                            // A value passes when upper-casing changes nothing, so text with no
                            // letters, such as "123", passes both UPPER and LOWER.
                            valid = propertyValue.ToString() == propertyValue.ToString().ToUpper();
                        }
                        else if (m_constraintExpression.ToUpper() == PropertyConstraintCaseType.Lower)
                        {
                            valid = propertyValue.ToString() == propertyValue.ToString().ToLower();
                        }
                        else if (m_constraintExpression.ToUpper() == PropertyConstraintCaseType.Sentence)
                        {
                            // An empty or whitespace-only value never passes SENTENCE, although it
                            // passes UPPER and LOWER.
                            if (propertyValue.ToString().Trim().Length > 0)
                            {
                                // Builds the expected form: the trimmed, lower-cased text with its
                                // first character upper-cased. "Hello world" passes. "Hello World"
                                // fails, and so does " Hello world", because the comparison uses
                                // the untrimmed value.
                                string str1 = propertyValue.ToString().ToLower().Trim();
                                str1 = str1[0].ToString().ToUpper() +
                                       (propertyValue.ToString().Length > 1 ?  str1.Substring(1) : "");
                                if (propertyValue.ToString() == str1)
                                {
                                    valid = true;
                                }
                            }
                        }
                        else if (m_constraintExpression.ToUpper() == PropertyConstraintCaseType.Name)
                        {
                            string lowerCase = propertyValue.ToString().ToLower();
                            // Title-cases the lower-cased text under the current thread culture.
                            // "John Smith" passes, while "JOHN SMITH" fails because lowering first
                            // stops ToTitleCase from keeping all-caps words. "McDonald" fails
                            // because it becomes "Mcdonald".
                            if (propertyValue.ToString() == Thread.CurrentThread.CurrentCulture.TextInfo.ToTitleCase(lowerCase))
                            {
                                valid = true;
                            }
                        }

                        else if (m_constraintExpression.ToUpper() == PropertyConstraintCaseType.None)
                        {
                            // NONE and MIXED put no condition on non-null text.
                            valid = true;
                        }
                        else if (m_constraintExpression.ToUpper() == PropertyConstraintCaseType.Mixed)
                        {
                            valid = true;
                        }
                    }
                    else
                    {
                        valid = true;
                    }
                    break;
                // The only branch that can reject null. REQUIRED fails only a null value, while
                // DEFAULT and NOPOLICY accept everything.
                case PropertyConstraintType.Attachment:
                    if (m_constraintExpression.ToUpper() == PropertyConstraintAttachmentType.Default)
                    {
                        valid = true;
                    }
                    else if (m_constraintExpression.ToUpper() == PropertyConstraintAttachmentType.NoPolicy)
                    {
                        valid = true;
                    }
                    else if (m_constraintExpression.ToUpper() == PropertyConstraintAttachmentType.Required)
                    {
                        if (propertyValue == null)
                        {
                            valid = false;
                        }
                        else
                        {
                            valid = true;
                        }
                    }
                    break;
                    case PropertyConstraintType.DataSource:
                    valid = true;
                    break;
                case PropertyConstraintType.MinimumValue:
                    if (propertyValue != null)
                    {
                        // Both sides go through Decimal.Parse of their string form under the
                        // current culture, so a non-numeric value or expression throws
                        // FormatException instead of returning false. For expression "10", "9.5"
                        // fails and "10" passes.
                        valid = Decimal.Parse(propertyValue.ToString()) >= 
                                Decimal.Parse(m_constraintExpression);
                    }
                    else
                    {
                        valid = true;
                    }
                    break;
                case PropertyConstraintType.MaximumValue:
                    if (propertyValue != null)
                    {
                        valid = Decimal.Parse(propertyValue.ToString()) <=
                                Decimal.Parse(m_constraintExpression);
                    }
                    else
                    {
                        valid = true;
                    }
                    break;
                case PropertyConstraintType.MinimumDate:
                    // Only a DateTime value is compared; a value of any other type, including a
                    // date held as a string, passes unchecked.
                    if ((propertyValue != null) &&
                        (propertyValue is DateTime))
                    {
                        // The DateTime is turned into text and parsed back under the current
                        // culture. Any precision its default string form drops, such as
                        // milliseconds, takes no part in the comparison.
                        valid = DateTime.Parse(propertyValue.ToString()) >= 
                                DateTime.Parse(m_constraintExpression);
                    }
                    else
                    {
                        valid = true;
                    }
                    break;
                case PropertyConstraintType.MaximumDate:
                    if ((propertyValue != null) &&
                        (propertyValue is DateTime))
                    {
                        valid = DateTime.Parse(propertyValue.ToString()) <=
                                DateTime.Parse(m_constraintExpression);
                    }
                    else
                    {
                        valid = true;
                    }
                    break;
            }

            return valid;
        }

        /// <summary>
        /// Checks that an expression has the right form for a constraint type. Keyword types
        /// compare case-insensitively against the keyword classes, and bound types only test that
        /// the text parses. A null expression throws at ToUpper, and a type not listed returns
        /// false.
        /// </summary>
        public static bool IsValidConstraintExpression(PropertyConstraintType constraintType, string expression)
        {
            bool valid = false;
            string expressionToUpper = expression.ToUpper();
            
            switch (constraintType)
            {
                case PropertyConstraintType.DataSource:
                        if ((expressionToUpper == PropertyConstraintDataSourceType.File) ||
                            (expressionToUpper == PropertyConstraintDataSourceType.Item))
                        {
                            valid = true;
                        }
                    break;
                case PropertyConstraintType.Attachment:
                    if ((expressionToUpper == PropertyConstraintAttachmentType.Default) ||
                        (expressionToUpper == PropertyConstraintAttachmentType.NoPolicy) ||
                        (expressionToUpper == PropertyConstraintAttachmentType.Required))
                    {
                        valid = true;
                    }
                    break;
                case PropertyConstraintType.Case:
                    if ((expressionToUpper == PropertyConstraintCaseType.Upper) ||
                        (expressionToUpper == PropertyConstraintCaseType.Lower) ||
                        (expressionToUpper == PropertyConstraintCaseType.Name) ||
                        (expressionToUpper == PropertyConstraintCaseType.Sentence) ||
                        (expressionToUpper == PropertyConstraintCaseType.Mixed) ||
                        (expressionToUpper == PropertyConstraintCaseType.None))
                    {
                         valid = true;
                    }
                    break;
                case PropertyConstraintType.MinimumDate:
                case PropertyConstraintType.MaximumDate:
                        DateTime dateTime;
                        // Accepts any text DateTime.TryParse understands in the current culture,
                        // matching the DateTime.Parse that IsValid applies later.
                        valid = DateTime.TryParse(expression, out dateTime);
                    break;
                case PropertyConstraintType.MinimumLength:
                case PropertyConstraintType.MaximumLength:
                        Int64 value;
                        // Length bounds must be whole numbers within the Int64 range, the same
                        // parse IsValid uses.
                        valid = Int64.TryParse(expression, out value);
                    break;
                case PropertyConstraintType.MinimumValue:
                case PropertyConstraintType.MaximumValue:
                        double doubleValue;
						// Numeric bounds only need to parse as a double here; IsValid later reads
						// the same text with Decimal.Parse.
						valid = double.TryParse(expression, out doubleValue);
                    break;
            }

            return valid;
        }

        #endregion Methods

	}
}
