/*
 * Backs the abstract layer properties with protected fields that subclasses fill. Every getter
 * except IsErased calls the virtual Cache while IsCacheValid is false, so a subclass can load
 * values lazily and set the flag to stop reloading; the base Cache does nothing. Setters store the
 * value directly and raise the matching change hook only when it differs from the stored one.
 * Commit is left abstract for subclasses.
 */
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
namespace Autodesk.AutoCAD.LayerManager
{
	internal abstract class CachedLayerRecord : AbstractLayerRecord
	{
		/// <summary>
		/// Starts false, so the first read of any cached property triggers Cache unless a subclass
		/// sets the flag first.
		/// </summary>
		private bool	isCacheValid_ = false;
		protected object name_;
		protected object isFrozen_;
		protected object isOn_;
		protected object viewportVisibilityDefault_;
		protected object viewportVisibilityCurrent_;
		protected object isLocked_;
		protected object color_;
		protected object linetypeName_;
		protected object isPlottable_;
		protected object lineWeight_;
		protected object plotStyleName_;
		protected object description_;
		protected object isUsed_;
		/// <summary>
		/// Plain bool unlike the other fields, and its getter never goes through Cache.
		/// </summary>
		protected bool isErased_;

		protected bool IsCacheValid
		{
			get { return isCacheValid_; }
			set { isCacheValid_ = value;}
		}

		/// <summary>
		/// Empty here; an override that leaves IsCacheValid false is called again on every property
		/// read.
		/// </summary>
		protected virtual void Cache()
		{
		}

		public abstract void Commit(); 

		public override object Name
		{
			get
			{
				if ( !IsCacheValid )
					Cache();
				return name_; 
			}

			set
			{
				// Setting a value neither calls Cache nor changes IsCacheValid; the hook raises
				// PropertyChanged, and for Name no regen is flagged.
				if ( name_ != value )
				{
					name_ = value;
					OnNameChanged();
				}
			}
		}

		public override object IsFrozen
		{
			get
			{
				if ( !IsCacheValid )
					Cache();
				return isFrozen_; 
			}

			set
			{
				if (isFrozen_ != value)
				{
					isFrozen_ = value;
					OnIsFrozenChanged();
				}
			}
		}

		public override object IsOn
		{
			get
			{ 
				if ( !IsCacheValid )
					Cache();
				return isOn_; 
			}

			set
			{
				if ( isOn_ != value )
				{
					isOn_ = value;
					OnIsOnChanged();
				}
			}
		}

		public override object ViewportVisibilityDefault
		{
			get
			{
				if ( !IsCacheValid )
					Cache();
				return viewportVisibilityDefault_;
			}
			set
			{
				if ( viewportVisibilityDefault_ != value )
				{
					viewportVisibilityDefault_ = value;
					OnViewportVisibilityDefaultChanged();
				}
			}
		}

		public override object ViewportVisibilityCurrent
		{
			get
			{
				if ( !IsCacheValid )
					Cache();
				return viewportVisibilityCurrent_;
			}
			set
			{
				if ( viewportVisibilityCurrent_ != value )
				{
					viewportVisibilityCurrent_ = value;
					OnViewportVisibilityCurrentChanged();
				}
			}
		}

		public override object IsLocked
		{
			get
			{
				if ( !IsCacheValid )
					Cache();
				return isLocked_; 
			}

			set
			{
				if ( isLocked_ != value)
				{
					isLocked_ = value;
					OnIsLockedChanged();
				}
			}
		}

		public override object Color
		{
			get
			{
				if ( !IsCacheValid )
					Cache();
				return color_; 
			}

			set
			{
				if ( color_ != value )
				{
					color_ = value;
					OnColorChanged();
				}
			}
		}

		public override object LinetypeName
		{
			get
			{
				if ( !IsCacheValid )
					Cache();
				return linetypeName_; 
			}

			set
			{
				if ( linetypeName_ != value )
				{
					linetypeName_ = value;
					OnLinetypeNameChanged();
				}
			}
		}

		public override object IsPlottable
		{
			get
			{
				if ( !IsCacheValid )
					Cache();
				return isPlottable_; 
			}

			set
			{
				if ( isPlottable_ != value)
				{
					isPlottable_ = value;
					OnIsPlottableChanged();
				}
			}
		}

		public override object LineWeight
		{
			get
			{
				if ( !IsCacheValid )
					Cache();
				return lineWeight_; 
			}

			set
			{
				if ( lineWeight_ != value )
				{
					lineWeight_ = value;
					OnLineWeightChanged();
				}
			}
		}

		public override object PlotStyleName
		{
			get
			{
				if ( !IsCacheValid )
					Cache();
				return plotStyleName_; 
			}

			set
			{
				if ( plotStyleName_ != value)
				{
					plotStyleName_ = value;
					OnPlotStyleNameChanged();
				}
			}
		}

		public override object Description
		{
			get
			{
				if ( !IsCacheValid )
					Cache();
				return description_; 
			}

			set
			{
				if ( description_ != value)
				{
					description_ = value;
					OnDescriptionChanged();
				}
			}
		}

		public override object IsUsed
		{
			get
			{
				if ( !IsCacheValid )
					Cache();
				return isUsed_;
			}

			set
			{
				if ( isUsed_ != value )
				{
					isUsed_ = value;
					OnIsUsedChanged();
				}
			}
		}

		/// <summary>
		/// Returns the same value as the base default; a further subclass can return false so that
		/// assigning IsErased throws.
		/// </summary>
		public override bool AllowErase
		{
			get
			{
				return true;
			}
		}

		public override bool IsErased
		{
			get
			{
				return isErased_;
			}

			// Throws InvalidOperationException before storing anything if erasing is disallowed.
			// Otherwise it raises OnIsErasedChanged on every assignment, even when the value is
			// unchanged.
			set
			{
				if ( !AllowErase )
					throw new System.InvalidOperationException();

				isErased_ = value;
				OnIsErasedChanged();
			}
		}
	}
}
