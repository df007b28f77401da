/*
 * Holds one conjunction of layer-property conditions for a filter and converts it to and from a
 * textual expression. Each condition lives in a field inherited from CachedLayerRecord, with
 * DBNull meaning no condition. The AndExpression constructor reads variable/constant pairs into
 * those fields. Expression writes the set fields back as VARIABLE=="value" terms joined by AND.
 * IsSet decides which values count as conditions, and both IsEmpty and Expression rely on it.
 */
using System;
using System.ComponentModel;
using System.Text;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
namespace Autodesk.AutoCAD.LayerManager
{
	internal class FilterComponent : CachedLayerRecord, ICloneable
	{

		public override void Commit() {}

		/// <summary>
		/// Marks the twelve condition fields unset with DBNull; description_ and isErased_ are left
		/// untouched.
		/// </summary>
		public void CommonConstruct()
		{
			isUsed_ = (object)DBNull.Value;
			name_ = (object)DBNull.Value;
			isOn_ = (object)DBNull.Value;
			isFrozen_ = (object)DBNull.Value;
			isLocked_ = (object)DBNull.Value;
			color_ = (object)DBNull.Value;
			linetypeName_ = (object)DBNull.Value;
			lineWeight_ = (object)DBNull.Value;
			plotStyleName_ = (object)DBNull.Value;
			isPlottable_ = (object)DBNull.Value;
			viewportVisibilityCurrent_ = (object)DBNull.Value;
			viewportVisibilityDefault_ = (object)DBNull.Value;
		}

		/// <summary>
		/// Returns true if all properties of the filter contain their default or initial state.
		/// </summary>
		public bool IsEmpty
		{
			// Description is not checked, so a component that sets only a description still counts
			// as empty.
			get 
			{
				return
					!IsSet(isUsed_)
					&& !IsSet(name_)
					&& !IsSet(isOn_) 
					&& !IsSet(isFrozen_) 
					&& !IsSet(isLocked_) 
					&& !IsSet(color_) 
					&& !IsSet(linetypeName_) 
					&& !IsSet(lineWeight_) 
					&& !IsSet(plotStyleName_) 
					&& !IsSet(isPlottable_)
					&& !IsSet(viewportVisibilityCurrent_)
					&& !IsSet(viewportVisibilityDefault_);				
			}
		}
		
		/// <summary>
		/// Example: " ** " trims to "**", which is all asterisks, so the result is false; "A*"
		/// contains a non-asterisk, so it is true. Non-string values, including a boxed false,
		/// count as set.
		/// </summary>
		public static bool IsSet(object val)
		{
			// null or DBNull
			if (val == null || val == DBNull.Value)
				return false;

			string s;
			if ((s = val as string) != null)
			{
				s = s.Trim();
				// empty string or all '*'
				if (s.Length == 0)
					return false;
				for (int i = 0; i < s.Length; i++)
				{
					if (s[i] != '*')
						return true;
				}
				return false;
			}

			// Everything else all set
			return true;
		}

		/// <summary>
		/// Adds the separator only after an earlier term, so the first term has no leading AND.
		/// </summary>
		private void AppendAnd(StringBuilder s)
		{
			if (s.Length > 0)
				s.Append(" AND ");
		}

		public FilterComponent()
		{
			CommonConstruct();
		}
		/// <summary>
		/// Variables not listed in the switch are ignored, and a later term for the same variable
		/// overwrites an earlier one. bool.Parse throws FormatException on text other than
		/// true/false, and the exception leaves the constructor.
		/// </summary>
		public FilterComponent(AndExpression and)
		{
			CommonConstruct();

			string constant;
			string variable;

			foreach (RelationalExpression re in and.GetRelationalExpressions())
			{
				constant = re.Constant;
				variable = re.Variable;

				switch (variable)
				{
					case "USED":	IsUsed = bool.Parse(constant); break;
					case "NAME":	Name = constant; break;
					// The expression stores OFF, so its value is inverted into IsOn; Expression
					// inverts it back.
					case "OFF":		IsOn = !bool.Parse(constant); break;
					case "FROZEN":	IsFrozen = bool.Parse(constant); break;
					case "LOCKED":	IsLocked = bool.Parse(constant); break;
					case "COLOR":	
						try
						{
							// If the text does not convert to a Color, the raw string is kept as
							// the condition instead.
							Color = TypeDescriptor.GetConverter(typeof(Autodesk.AutoCAD.Colors.Color)).ConvertFromInvariantString(constant);
						}
						catch (Exception)
						{
							Color = constant;
						}
						break;
					case "LINETYPE": LinetypeName = constant; break;
					case "LINEWEIGHT":
						try
						{
							// As with colour, text that does not convert to a LineWeight is kept
							// as a raw string.
							LineWeight = TypeDescriptor.GetConverter(typeof(LineWeight)).ConvertFromInvariantString(constant);
						}
						catch (Exception)
						{
							LineWeight = constant;
						}
						break;
					case "PLOTSTYLENAME": PlotStyleName = constant; break;
					case "PLOTTABLE": IsPlottable = bool.Parse(constant); break;
					case "VPFROZEN": ViewportVisibilityCurrent = bool.Parse(constant); break;
					case "NEWVPFROZEN": ViewportVisibilityDefault = bool.Parse(constant); break;
				}
			}
		}

		public string Expression
		{
			get 
			{
				StringBuilder sb = new StringBuilder();

				// Reads go through the properties, so Cache runs first if the cache is not valid.
				// Example: Name "A*" and IsFrozen true give NAME=="A*" AND FROZEN=="True".
				if (IsSet(IsUsed))
					sb.AppendFormat("USED==\"{0}\"", IsUsed);

				if (IsSet(Name))
				{
					AppendAnd(sb);
					sb.AppendFormat("NAME==\"{0}\"", Name);
				} 

				if (IsSet(IsOn))
				{
					AppendAnd(sb);
					sb.AppendFormat("OFF==\"{0}\"", !((bool)IsOn));
				}

				if (IsSet(IsFrozen))
				{
					AppendAnd(sb);
					sb.AppendFormat("FROZEN==\"{0}\"", IsFrozen);
				}

				if (IsSet(IsLocked))
				{
					AppendAnd(sb);
					sb.AppendFormat("LOCKED==\"{0}\"", IsLocked);
				}

				if (IsSet(Color))
				{
					AppendAnd(sb);
					// Uses the converter of the stored value's own type, so a raw string kept from
					// a failed parse is written back unchanged.
					sb.AppendFormat("COLOR==\"{0}\"", TypeDescriptor.GetConverter(Color).ConvertToInvariantString(Color));
				}

				if (IsSet(LinetypeName))
				{
					AppendAnd(sb);
					sb.AppendFormat("LINETYPE==\"{0}\"", LinetypeName);
				}

				if (IsSet(LineWeight))
				{
					AppendAnd(sb);
					sb.AppendFormat("LINEWEIGHT==\"{0}\"", TypeDescriptor.GetConverter(LineWeight).ConvertToInvariantString(LineWeight));
				}

				if (IsSet(PlotStyleName))
				{
					AppendAnd(sb);
					sb.AppendFormat("PLOTSTYLENAME==\"{0}\"", PlotStyleName);
				}

				if (IsSet(IsPlottable))
				{
					AppendAnd(sb);
					sb.AppendFormat("PLOTTABLE==\"{0}\"", IsPlottable);
				}

				if (IsSet(ViewportVisibilityCurrent))
				{
					AppendAnd(sb);
					sb.AppendFormat("VPFROZEN==\"{0}\"", ViewportVisibilityCurrent);
				}

				if (IsSet(ViewportVisibilityDefault))
				{
					AppendAnd(sb);
					sb.AppendFormat("NEWVPFROZEN==\"{0}\"", ViewportVisibilityDefault);
				}

				return sb.ToString();
			}
		}

		public object Clone()
		{
			// Copies the twelve condition fields directly, so no change hooks fire; description
			// and erase state stay at the new instance's defaults.
			FilterComponent fc = new FilterComponent();
			
			fc.isUsed_ = this.isUsed_;
			fc.name_ = this.name_;
			fc.isOn_ = this.isOn_;
			fc.isFrozen_ = this.isFrozen_;
			fc.isLocked_ = this.isLocked_;
			fc.color_ = this.color_;
			fc.linetypeName_ = this.linetypeName_;
			fc.lineWeight_ = this.lineWeight_;
			fc.plotStyleName_ = this.plotStyleName_;
			fc.isPlottable_ = this.isPlottable_;
			fc.viewportVisibilityCurrent_ = this.viewportVisibilityCurrent_;
			fc.viewportVisibilityDefault_ = this.viewportVisibilityDefault_;

			return fc; 
		}
	}
}
