/*
 * Presents a layer filter as a single layer row whose property values are the ones shared by every
 * layer the filter matches in the manager's current view. Cache scans the view, keeps the matching
 * LayerRecords and merges their properties. A property stays null when no layer matched and
 * becomes DBNull.Value where the layers differ. Setting a property on the proxy ends in an
 * On...Changed override, which writes the new value to each matched layer inside a SettingScope.
 * That scope raises LayerPropertiesChanging before the writes and LayerPropertiesChanged after,
 * then marks the cache stale. Equality and hashing follow the wrapped filter.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.LayerManager
{
	internal class LayerFilterProxy : CachedLayerRecord
	{
	    public event EventHandler LayerPropertiesChanging;
	    public event EventHandler LayerPropertiesChanged;

		/// <summary>
		/// Brackets a batch of writes to member layers. Because it is used in a using block,
		/// Dispose runs even when an exception escapes the loop.
		/// </summary>
		struct SettingScope : IDisposable
		{
			LayerFilterProxy proxy_;

			public SettingScope(LayerFilterProxy proxy)
			{
				this.proxy_ = proxy;

				// Rebuilding a stale cache first makes layers_ hold the filter's current members
				// before they are written.
				if (!proxy_.IsCacheValid)
					proxy_.Cache();

				if (proxy_.LayerPropertiesChanging != null)
					proxy_.LayerPropertiesChanging(proxy_, new EventArgs());
			}

			public void Dispose()
			{
				// Marking the cache invalid makes the next read remerge values from the layers
				// just changed.
				proxy_.IsCacheValid = false;

				if (proxy_.LayerPropertiesChanged != null)
					proxy_.LayerPropertiesChanged(proxy_, new EventArgs());
			}
		}

		/// <summary>
		/// LayerRecords matched by the filter. Cache clears and refills this list, while
		/// SetLayerArray replaces the list object itself.
		/// </summary>
		private ArrayList layers_ = new ArrayList ();
		
		private LayerFilter realFilter_;
		private LayerViewManager mgr_;
		private TreeNode treeNode_;
		
		public LayerFilterProxy(LayerViewManager mgr, LayerFilter realFilter)
			: base ()
		{
			mgr_ = mgr;
			realFilter_ = realFilter;
		}

		internal void SetLayerArray (ArrayList layers)
		{
			layers_ = layers;
		}

		private void ReportException(InvalidPropertyValueException e)
		{
			LayerViewManager.ReportError(e);
		}

		#region LayerRecord Members

		public override object Name 
		{
			get
			{
				return RealFilter.Name;
			}
			set
			{
				// The name is trimmed before comparing, so renaming "Walls" to " Walls " changes
				// nothing and raises no name change.
				string strName = ((string)value).Trim();
				// The comparison is case-sensitive, so changing only the letter case still counts
				// as a rename.
				if (System.String.Compare(this.RealFilter.Name, strName, false) != 0)
				{
					this.RealFilter.Name = strName;
					if (treeNode_ != null)
					{
						treeNode_.Text = this.RealFilter.Name;
						// Refreshing the tree at once shows the new text without waiting for
						// another paint.
						treeNode_.TreeView.Refresh();
					}
					this.OnNameChanged();
				}
			}
		}

		#endregion

		public LayerFilter RealFilter 
		{
			get
			{
				return this.realFilter_;
			}
			set
			{
				this.realFilter_ = value;
			}
		}

		public TreeNode TreeNode
		{
			get
			{
				return this.treeNode_;
			}

			set
			{
				treeNode_ = value;
			}
		}

		#region LayerRecord Cacher members

		public override void Commit()
		{
		}

		/// <summary>
		/// Null equals only null, and DBNull.Value equals only DBNull.Value. Any other pair is
		/// compared through IComparable, so a must implement it and accept b.
		/// </summary>
		public bool EqualValue(object a, object b)
		{
			if (a == null && b == null)
				return true;

			if (a == null || b == null)
				return false;

			if (a == DBNull.Value && b == DBNull.Value)
				return true;

			if (a == DBNull.Value || b == DBNull.Value)
				return false;

			return ((IComparable)a).CompareTo(b) == 0 ? true: false;
		}

		/// <summary>
		/// Folds one layer's value into a cache slot and returns true if the slot changed. An empty
		/// slot takes the value, and a filled slot that differs becomes DBNull.Value to mean mixed.
		/// For IsOn values true, true, false, the slot goes null, true, true, DBNull.Value.
		/// </summary>
		private bool MergeProperty(ref object prop, object val)
		{
			if (!EqualValue(prop, val))
			{
				if (prop == null)
				{
					prop = val;
				}
				else
				{
					prop = DBNull.Value;
				}
				return true;
			}
				
			return false;
		}

		private bool MergeIntoCache(LayerRecord lr)
		{
			bool changed = false;

			// Using |= runs every merge; a short-circuit || would skip the remaining properties
			// once one had changed.
			changed |= this.MergeProperty(ref this.isFrozen_, lr.IsFrozen);
			changed |= this.MergeProperty(ref this.isOn_, lr.IsOn);
			changed |= this.MergeProperty(ref this.viewportVisibilityDefault_, lr.ViewportVisibilityDefault);
			changed |= this.MergeProperty(ref this.viewportVisibilityCurrent_, lr.ViewportVisibilityCurrent);
			changed |= this.MergeProperty(ref this.isLocked_, lr.IsLocked);
			changed |= this.MergeProperty(ref this.linetypeName_, lr.LinetypeName);
			changed |= this.MergeProperty(ref this.isPlottable_, lr.IsPlottable);
			changed |= this.MergeProperty(ref this.lineWeight_, lr.LineWeight);
			changed |= this.MergeProperty(ref this.plotStyleName_, lr.PlotStyleName);
			changed |= this.MergeProperty(ref this.description_, lr.Description);
			changed |= this.MergeProperty(ref this.color_, lr.Color);

			return changed;
		}

		/// <summary>
		/// Null marks a slot no layer has filled yet, so the first merged layer sets it outright.
		/// </summary>
		private void InitializeCache()
		{
			this.isFrozen_ = null;
			this.isOn_ = null;
			this.viewportVisibilityDefault_ = null;
			this.viewportVisibilityCurrent_ = null;
			this.isLocked_ = null;
			this.color_ = null;
			this.linetypeName_ = null;
			this.isPlottable_ = null;
			this.lineWeight_ = null;
			this.plotStyleName_ = null;
			this.description_ = null;
		}

		/// <summary>
		/// Appends matching layers to layers_ without clearing it first, unlike Cache, and merges
		/// no properties.
		/// </summary>
		private void InitializeLayers()
		{
			LayerView lv = mgr_.CurrentView;
            int firstObj = lv.IndexOfFirstLayer;

            // A negative first-layer index stops the scan before it starts.
            if (firstObj < 0)
            {
                return;
            }
			
			for (int i = firstObj; i < lv.Count; i++)
			{
				LayerRecord lr = (LayerRecord)lv[i];
				if (realFilter_.Filter(lr.RealLayer))
				{
					layers_.Add(lr);
				}
			}
		}

		// Set the values of this record to the common properties of the layers that from its filter.
		protected override void Cache()
		{
			// The flag is set before the rebuild, so the cache counts as valid even when the early
			// return below leaves no layers and every slot null.
			this.IsCacheValid = true;

			this.layers_.Clear();
			this.InitializeCache();

			LayerView lv = mgr_.CurrentView;
            int firstObj = lv.IndexOfFirstLayer;

            if (firstObj < 0)
            {
                return;
            }
			
			// The scan starts at the view's first layer row and skips the rows before it; each row
			// the filter accepts is merged and kept.
			for (int i = firstObj; i < lv.Count; i++)
			{
				LayerRecord lr = (LayerRecord)lv[i];
				if (realFilter_.Filter(lr.RealLayer))
				{
					this.MergeIntoCache(lr);
					layers_.Add (lr);
				}
			}
		}

		public void Invalidate ()
		{
			// Marks the cache stale so the next read rescans the view, then notifies with a null
			// property name rather than naming one property.
			this.IsCacheValid = false;
			this.OnPropertyChanged(null);
		}

		#endregion

		#region Overridden members

		protected override void OnIsFrozenChanged()
		{
			// The new value is read before the scope opens, because SettingScope may run Cache,
			// which resets this field and remerges it from the layers.
			object val = this.isFrozen_;

			// Scope the IsCacheValid so we don't trigger the cache property each time we set a property
			using (SettingScope scope = new SettingScope(this))
			{
				foreach (LayerRecord lr in this.layers_)
				{
					// Each layer is written on its own, so an invalid value on one layer is
					// reported and the remaining layers are still updated.
					try
					{
						lr.IsFrozen = val;
					}
					catch (InvalidPropertyValueException e)
					{
						ReportException(e);
					}
				}
			}

			base.OnIsFrozenChanged ();
		}
		
		protected override void OnIsOnChanged()
		{
			// Same steps as OnIsFrozenChanged; this override and the ones below repeat them, each
			// with its own field and value type.
			bool val = (bool)this.isOn_;

			// Scope the IsCacheValid so we don't trigger the cache property each time we set a property
			using (SettingScope scope = new SettingScope(this))
			{
				foreach (LayerRecord lr in this.layers_)
				{
					try
					{
						lr.IsOn = val;
					}
					catch (InvalidPropertyValueException e)
					{
						ReportException(e);
					}
				}
			}

			base.OnIsOnChanged ();
		}
		
		protected override void OnViewportVisibilityDefaultChanged()
		{
			bool val = (bool)this.viewportVisibilityDefault_;

			// Scope the IsCacheValid so we don't trigger the cache property each time we set a property
			using (SettingScope scope = new SettingScope(this))
			{
				foreach (LayerRecord lr in this.layers_)
				{
					try
					{
						lr.ViewportVisibilityDefault = val;
					}
					catch (InvalidPropertyValueException e)
					{
						ReportException(e);
					}
				}
			}

			base.OnViewportVisibilityDefaultChanged ();
		}
		
		protected override void OnViewportVisibilityCurrentChanged()
		{
			bool val = (bool)this.viewportVisibilityCurrent_;

			// Scope the IsCacheValid so we don't trigger the cache property each time we set a property
			using (SettingScope scope = new SettingScope(this))
			{
				foreach (LayerRecord lr in this.layers_)
				{
					try
					{
						lr.ViewportVisibilityCurrent = val;
					}
					catch (InvalidPropertyValueException e)
					{
						ReportException(e);
					}
				}
			}

			base.OnViewportVisibilityCurrentChanged ();
		}
		
		protected override void OnIsLockedChanged()
		{
			bool val = (bool)this.isLocked_;

			// Scope the IsCacheValid so we don't trigger the cache property each time we set a property
			using (SettingScope scope = new SettingScope(this))
			{
				foreach (LayerRecord lr in this.layers_)
				{
					try
					{
						lr.IsLocked = val;
					}
					catch (InvalidPropertyValueException e)
					{
						ReportException(e);
					}
				}
			}

			base.OnIsLockedChanged ();
		}
		
		protected override void OnColorChanged()
		{
			Autodesk.AutoCAD.Colors.Color val;

			val = (Autodesk.AutoCAD.Colors.Color)this.color_;

			// Scope the IsCacheValid so we don't trigger the cache property each time we set a property
			using (SettingScope scope = new SettingScope(this))
			{
				foreach (LayerRecord lr in this.layers_)
				{
					try
					{
						lr.Color = val;
					}
					catch (InvalidPropertyValueException e)
					{
						ReportException(e);
					}
				}
			}

			base.OnColorChanged ();
		}
		
		protected override void OnLinetypeNameChanged()
		{
			string val = (string)this.linetypeName_;

			// Scope the IsCacheValid so we don't trigger the cache property each time we set a property
			using (SettingScope scope = new SettingScope(this))
			{
				foreach (LayerRecord lr in this.layers_)
				{
					try
					{
						lr.LinetypeName = val;
					}
					catch (InvalidPropertyValueException e)
					{
						ReportException(e);
					}
				}
			}

			base.OnLinetypeNameChanged ();
		}
		
		protected override void OnIsPlottableChanged()
		{
			bool val = (bool)this.isPlottable_;

			// Scope the IsCacheValid so we don't trigger the cache property each time we set a property
			using (SettingScope scope = new SettingScope(this))
			{
				foreach (LayerRecord lr in this.layers_)
				{
					try
					{
						lr.IsPlottable = val;
					}
					catch (InvalidPropertyValueException e)
					{
						ReportException(e);
					}
				}
			}

			base.OnIsPlottableChanged ();
		}
		
		protected override void OnLineWeightChanged()
		{
            LineWeight val;

			val = (Autodesk.AutoCAD.DatabaseServices.LineWeight)this.lineWeight_;

			// Scope the IsCacheValid so we don't trigger the cache property each time we set a property
			using (SettingScope scope = new SettingScope(this))
			{
				foreach (LayerRecord lr in this.layers_)
				{
					try
					{
						lr.LineWeight = val;
					}
					catch (InvalidPropertyValueException e)
					{
						ReportException(e);
					}
				}
			}

			base.OnLineWeightChanged ();
		}
		
		protected override void OnPlotStyleNameChanged()
		{
			string val = (string)this.plotStyleName_;

			// Scope the IsCacheValid so we don't trigger the cache property each time we set a property
			using (SettingScope scope = new SettingScope(this))
			{
				foreach (LayerRecord lr in this.layers_)
				{
					try
					{
						lr.PlotStyleName = val;
					}
					catch (InvalidPropertyValueException e)
					{
						ReportException(e);
					}
				}
			}

			base.OnPlotStyleNameChanged ();
		}
		
		protected override void OnDescriptionChanged()
		{
			string val = (string)this.description_;

			// Scope the IsCacheValid so we don't trigger the cache property each time we set a property
			using (SettingScope scope = new SettingScope(this))
			{
				foreach (LayerRecord lr in this.layers_)
				{
					try
					{
						lr.Description = val;
					}
					catch (InvalidPropertyValueException e)
					{
						ReportException(e);
					}
				}
			}

			base.OnDescriptionChanged ();
		}

		public override bool Equals(object obj)
		{
			LayerFilterProxy proxy = obj as LayerFilterProxy;
			
			if (proxy == null)
			{
				return false;
			}

			// Two proxies are equal when their wrapped filters are equal, regardless of cached
			// values or tree nodes.
			return this.RealFilter.Equals(proxy.RealFilter);
		}

		public override int GetHashCode()
		{
			// The hash follows the wrapped filter so it stays consistent with Equals.
			return this.RealFilter.GetHashCode();
		}
		#endregion
	}
}
