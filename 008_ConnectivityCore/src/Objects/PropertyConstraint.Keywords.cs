/*
 * Defines the keyword strings that PropertyConstraint compares constraint expressions against.
 * They are grouped by constraint kind: case styles, attachment policies and data sources. Each
 * value is a static readonly upper-case string, so callers upper-case an expression before
 * comparing it.
 */
namespace Connectivity.Core.Objects
{
	public class PropertyConstraintCaseType
	{
		public PropertyConstraintCaseType()
		{
		}
		
		public static readonly string Upper = "UPPER";
		public static readonly string Lower = "LOWER";
		public static readonly string Sentence = "SENTENCE";
		public static readonly string Name = "NAME";
		public static readonly string None = "NONE";
		public static readonly string Mixed = "MIXED";
	}

	public class PropertyConstraintAttachmentType
	{
		public PropertyConstraintAttachmentType()
		{
		}

		public static readonly string Required = "REQUIRED";
		public static readonly string Default = "DEFAULT";
		public static readonly string NoPolicy = "NOPOLICY";
	}

	public class PropertyConstraintDataSourceType
	{
		public PropertyConstraintDataSourceType()
		{
		}

		/// <summary>
		/// IsValidConstraintExpression checks for ITEM and FILE, but IsValid accepts any DataSource
		/// rule without looking at them.
		/// </summary>
		public static readonly string Item = "ITEM";
		public static readonly string File = "FILE";
	}
}
