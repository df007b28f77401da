/*
 * Serves the layer grid as a bindable list whose rows are filter proxies first and layer records
 * after them, the boundary being IndexOfFirstLayer. SetCurrentView rebuilds the rows from the
 * selected filter, the quick filter and the invert flag, raises a Reset, then reapplies the sort
 * recorded on Commands.Current. Every item added through Add or Insert is subscribed to
 * PropertyChanged, so an edit to any row becomes an ItemChanged notification and invalidates the
 * filter rows. Sorting covers only the layer rows, which keeps filter rows on top.
 */
using System;
using System.Resources;
using System.ComponentModel;
using System.Collections;

namespace Autodesk.AutoCAD.LayerManager
{
	internal class LayerView : ITypedList, IBindingList
	{
		public const string TableName = "LayerView";
		private ArrayList propArray_ = new ArrayList();
		private LayerViewManager mgr_;
		/// <summary>
		/// Backing rows: LayerFilterProxy items occupy [0, IndexOfFirstLayer) and layer records
		/// follow.
		/// </summary>
		private ArrayList impl_ = new ArrayList();
		private EventHandler onBeforeSort_;
		private EventHandler onAfterSort_;
		private ListChangedEventHandler onListChanged_;
	    /// <summary>
	    /// Holds the expression built from quickFilterString_; SetCurrentView requires each layer
	    /// to pass it as well as the selected filter.
	    /// </summary>
	    private LayerFilter quickFilter_ = new LayerFilter();
	    private string quickFilterString_;
		/// <summary>
		/// Cached index of the first non-proxy row; -1 means not yet computed or no layer row
		/// found, and IndexOfFirstLayer rescans lazily.
		/// </summary>
		private int indexOfFirstLayer_;
		/// <summary>
		/// Re-entrancy guard for InvalidateFilters, cleared in its finally block.
		/// </summary>
		private bool invalidatingFilters_;
		/// <summary>
		/// True between a proxy's LayerPropertiesChanging and LayerPropertiesChanged events, so
		/// per-layer changes in a batch skip filter invalidation and it runs once at the end.
		/// </summary>
		private bool suspendFilterUpdates;
        
        public LayerView(LayerViewManager mgr)
		{
            Autodesk.AutoCAD.DatabaseServices.Database unusedDatabase = mgr.CurrentDatabase;
			mgr_ = mgr;
		}

		private void WireEvents(object value)
        {
			AbstractLayerRecord alr = (AbstractLayerRecord) value;
			// Subscriptions are made on Add and Insert and undone in Clear, which keeps each row
			// from being wired twice across rebuilds.
			alr.PropertyChanged += new PropertyChangedEventHandler(AbstractLayerRecord_PropertyChanged);

			LayerFilterProxy lfp = alr as LayerFilterProxy;
			if (lfp != null)
			{
				lfp.LayerPropertiesChanging += new EventHandler(LayerFilterProxy_LayerPropertiesChanging);
				lfp.LayerPropertiesChanged += new EventHandler(LayerFilterProxy_LayerPropertiesChanged);
			}
		}

		private void UnwireEvents(object value)
        {
			AbstractLayerRecord alr = (AbstractLayerRecord) value;
			// Removing with a fresh delegate works because delegates compare equal when target and
			// method match.
			alr.PropertyChanged -= new PropertyChangedEventHandler(AbstractLayerRecord_PropertyChanged);

			LayerFilterProxy lfp = alr as LayerFilterProxy;
			if (lfp != null)
			{
				lfp.LayerPropertiesChanging -= new EventHandler(LayerFilterProxy_LayerPropertiesChanging);
				lfp.LayerPropertiesChanged -= new EventHandler(LayerFilterProxy_LayerPropertiesChanged);
			}
		}

		#region IList Members

		public bool IsReadOnly 
		{
			get { return impl_.IsReadOnly; }
		}

		public object this[int index] 
		{
			get { return impl_[index]; }
			// Assignments through the indexer are ignored; rows change only through the list
			// methods.
			set { }
		}

		public void RemoveAt(int index) 
		{
			impl_.RemoveAt(index);
		}

		public void Insert(int index, object value) 
		{
			WireEvents(value);
			impl_.Insert(index, value);
		}

		public void Remove(object value) 
		{
			impl_.Remove(value);
		}

		public bool Contains(object value) 
		{
			return impl_.Contains(value);
		}

		public void Clear() 
		{
			for (int i = 0; i < impl_.Count; i++)
			{
				UnwireEvents(impl_[i]);
			}

			impl_.Clear();
			// Forces the next IndexOfFirstLayer read to rescan.
			indexOfFirstLayer_ = -1;
		}

		public int IndexOf(object value) 
		{
			return impl_.IndexOf(value);
		}

		public int Add(object value) 
		{
			WireEvents(value);
			return impl_.Add(value);
		}

		public bool IsFixedSize 
		{
			get { return impl_.IsFixedSize; }
		}

		#endregion

		#region ICollection Members

		public bool IsSynchronized 
		{
			get { return impl_.IsSynchronized; }
		}

		public int Count 
		{
			get { return impl_.Count; }
		}

		public void CopyTo(Array array, int index) 
		{
			impl_.CopyTo(array, index);
		}

		public object SyncRoot 
		{
			get { return impl_.SyncRoot; }
		}

		#endregion

		#region IEnumerable Members

		public IEnumerator GetEnumerator() 
		{
			return impl_.GetEnumerator();
		}

		#endregion
        
        #region ITypedList Members

		public PropertyDescriptorCollection GetItemProperties(PropertyDescriptor[] props)
		{
			// The column set comes from the manager regardless of the accessors passed, so every
			// row type exposes the same layer columns.
			return LayerViewManager.CreateLayerProperties();
		}

		public string GetListName(PropertyDescriptor[] listAccessors) 
		{
			return TableName;
		}

		#endregion

		#region IBindingList Members

		public void AddIndex(PropertyDescriptor property) 
		{
		}

		public void RemoveIndex(PropertyDescriptor property) 
		{
		}

		public event EventHandler BeforeSort 
		{
			add { onBeforeSort_ += value; }
			remove { onBeforeSort_ -= value; }
		}

		public event EventHandler AfterSort 
		{
			add { onAfterSort_ += value; }
			remove { onAfterSort_ -= value; }
		}

		public void ApplySort(PropertyDescriptor property, ListSortDirection direction) 
		{
			if (onBeforeSort_ != null)
				onBeforeSort_(this, new EventArgs());

			// Recorded on Commands.Current, which SortProperty, SortDirection and IsSorted read
			// back, so the sort survives rebuilds and SetCurrentView can reapply it.
			Commands.Current.SortDirection = direction;
            Commands.Current.SortProperty = property;
            // -1 means no layer rows; the sort is recorded and AfterSort is still raised.
            if (IndexOfFirstLayer < 0)
            {
                // Empty list -> nothing to sort.
                if (onAfterSort_ != null)
                    onAfterSort_(this, new EventArgs());
                return;
            }

			// Sorts only rows from IndexOfFirstLayer to the end, ties broken by Name; with proxies
			// at 0 and 1 and layers at 2 to 9, only 2 to 9 move.
			QuickSortAlgorithm.QuickSort(impl_, IndexOfFirstLayer, impl_.Count-1, new LayerComparer(property, new NamePropertyDescriptor(), direction));

			if (onAfterSort_ != null)
				onAfterSort_(this, new EventArgs());
		}

		public PropertyDescriptor SortProperty 
		{
			get { return Commands.Current.SortProperty; }
		}

		public int Find(PropertyDescriptor property, object key) 
		{
			return 0;
		}

		public bool SupportsSorting 
		{
			get { return true; }
		}

		public bool IsSorted 
		{
			get { return Commands.Current.SortProperty != null; }
		}

		public bool AllowRemove 
		{
			get { return true; }
		}

		public bool SupportsSearching 
		{
			get { return false; }
		}

		public ListSortDirection SortDirection 
		{
			get { return Commands.Current.SortDirection; }
		}

		public event ListChangedEventHandler ListChanged 
		{
			add { onListChanged_ += value; }
			remove { onListChanged_ -= value; }
		}

		public bool SupportsChangeNotification 
		{
			get { return true; }
		}

		public void RemoveSort() 
		{
		}

		public bool AllowNew 
		{
			get { return false; }
		}

		public object AddNew() 
		{
			return null;
		}

		public bool AllowEdit 
		{
			get { return true; }
		}

		#endregion
        
		internal void SetCurrentView(LayerFilterProxy filter, bool includeFilters, bool invertFilter)
		{
			indexOfFirstLayer_ = -1;
			Clear();
			if (filter != null)
			{
				if (includeFilters)
				{
					int count = 0;
					// With includeFilters, the selected filter's child nodes are added first as
					// proxy rows, so they precede every layer row.
					foreach (System.Windows.Forms.TreeNode node in filter.TreeNode.Nodes)
					{
						Add ((LayerFilterProxy) node.Tag);
						count++;
					}
				}
				foreach (LayerRecord layer in mgr_.AllLayers)
				{
				    // A layer is listed when it passes both filters, XOR invertFilter: with invert
				    // on, a layer failing either filter is shown and one passing both is hidden.
				    if ((filter.RealFilter.Filter(layer.RealLayer) &&
					     quickFilter_.Filter(layer.RealLayer)
					    ) ^ invertFilter)
					{
						Add (layer);
					}
				}
			}
			// Reset goes out before the sort because rows were appended in AllLayers order;
			// ApplySort then raises its own Before/AfterSort events.
			FireReset();
			if (SortProperty != null)
				ApplySort(SortProperty, SortDirection);
		}

        internal string QuickFilter {
            get { return quickFilterString_; }
            set {
                try {
        		    // An unchanged string rebuilds nothing.
        		    if (quickFilterString_ != value) {
                        if (value != null) {
		                    string[]       layerNames     = value.Split(',');
		                    System.Text.StringBuilder qfQuotes = new System.Text.StringBuilder();
		                    foreach (string name in layerNames) {
		                        if (qfQuotes.Length > 0)
		                        	qfQuotes.AppendFormat (" OR ");
		                        // Each comma-separated piece becomes one name test joined with OR:
		                        // "0,Walls" gives NAME=="0" OR NAME=="Walls"; pieces are used
		                        // untrimmed.
		                        qfQuotes.AppendFormat ("NAME==\"{0}\"", name);
		                    }
		                    quickFilter_.FilterExpression = qfQuotes.ToString();
		                } else {
		            	    quickFilter_.FilterExpression = null;
		                }
            		    // Stored only after the expression is accepted; an AutoCAD runtime
            		    // exception from the expression is swallowed below and the previous string
            		    // stays.
            		    quickFilterString_ = value;
            		    SetCurrentView (mgr_.CurrentFilterProxy, mgr_.DisplayFiltersInLayerList, mgr_.InvertFilter);
                    }
                }
                catch (Autodesk.AutoCAD.Runtime.Exception) {
                }
            }
        }

		public void FireReset()
		{
			if (onListChanged_ != null)
			{
				try 
				{
					// Reset carries -1 indices because the whole list changed.
					onListChanged_(this, new ListChangedEventArgs(ListChangedType.Reset, -1, -1));
				}
				catch (ArgumentOutOfRangeException)
				{
					// The grid may report an out-of-range index while rows are being
					// replaced during a reset; the data indices are correct, so the
					// exception is safe to swallow.
				}
			}
			// sender is null, so every filter row is invalidated after a reset.
			InvalidateFilters(null);
		}

		public void AddFilterProxy(LayerFilterProxy filter)
		{
			// New proxies go in at the boundary and the cached boundary shifts by one; nothing is
			// added when there is no layer row.
			if (IndexOfFirstLayer >= 0)
			{
				int index = IndexOfFirstLayer;
				indexOfFirstLayer_++;
				Insert(index, filter);
				FireItemAdded(index);

			}
		}

		public int AddLayer(LayerFilterProxy filter, LayerRecord lr, bool fireEvent)
		{
			// The layer is appended at the end, not at its sorted position; for a LayerGroup
			// filter its id also joins the group's id list.
			int i = Add (lr);

			LayerGroup realFilter = filter.RealFilter as LayerGroup;
			if (realFilter != null)
			{
				realFilter.LayerIds.Add(lr.RealLayer.ObjectId);
				if (fireEvent)
					filter.Invalidate();
			}

			if (fireEvent)
				FireItemAdded(i);

			return i;
		}

		public void RemoveLayer(LayerFilterProxy filter, LayerRecord lr, bool fireEvent)
		{
			// Index is taken before removal so ItemDeleted reports the row's old position; it is
			// -1 if the layer was not listed.
			int i = IndexOf(lr);
			Remove(lr);

			LayerGroup realFilter = filter.RealFilter as LayerGroup;
			if (realFilter != null)
			{
				realFilter.LayerIds.Remove(lr.RealLayer.ObjectId);
				if (fireEvent)
					filter.Invalidate();
			}

			// A delete is reported whenever fireEvent is set, whatever the filter kind.
			if (fireEvent && onListChanged_ != null)
				onListChanged_(this, new ListChangedEventArgs(ListChangedType.ItemDeleted, i, -1));
		}

		public void RemoveLayer(LayerFilterProxy filter, Autodesk.AutoCAD.DatabaseServices.LayerTableRecord ltr)
		{
			int i = IndexOf(ltr);
			RemoveLayer(filter, (LayerRecord) this[i], true);
		}

		public void EraseItemAt(int index)
        {
			// Filter rows are removed through the manager; layer rows have their erase state
			// toggled directly on the LayerTableRecord, not through LayerRecord.IsErased, so
			// AllowErase and its change notification are not involved.
			LayerFilterProxy filterProxyToBeErased = impl_[index] as LayerFilterProxy;
			if (filterProxyToBeErased != null)
			{
				mgr_.RemoveFilterProxy(filterProxyToBeErased);
			}
			else
			{
				LayerRecord lr = (LayerRecord) impl_[index];
				lr.RealLayer.Erase(!lr.RealLayer.IsErased);
				if (onListChanged_ != null)
					onListChanged_(this, new ListChangedEventArgs(ListChangedType.ItemChanged, index, -1));
			}
		}

		public void RemoveFilterProxy(LayerFilterProxy filter)
		{
			int index = IndexOf(filter);
			if (index >= 0)
			{
				RemoveAt (index);
				// Removing a proxy shifts every layer row up by one, so the cached boundary
				// follows.
				indexOfFirstLayer_--;
				if (onListChanged_ != null)
					onListChanged_(this, new ListChangedEventArgs(ListChangedType.ItemDeleted, index, -1));
			}
		}

		public void FireItemAdded(int index)
		{
			if (onListChanged_ != null)
				onListChanged_(this, new ListChangedEventArgs(ListChangedType.ItemAdded, index, -1));
		}

		public int IndexOfFirstLayer 
		{
			get 
			{
				// A cached non-negative value is returned as is; otherwise the first non-proxy row
				// is searched for, e.g. proxy, proxy, layer gives 2, and with no layer row it
				// stays -1 and each call rescans.
				if (indexOfFirstLayer_ >= 0)
					return indexOfFirstLayer_;
				else
				{
					for (int i = 0; i < impl_.Count; i++)
					{
						if (!(impl_[i] is LayerFilterProxy))
						{
							indexOfFirstLayer_ = i;
							break;
						}
					}
					return indexOfFirstLayer_;
				}
			}
		}

        public void FireItemChanged(AbstractLayerRecord lr)
        {
            // Rows not in the list are ignored; a proxy row is invalidated before the grid is told
            // it changed.
            int itemIndex = IndexOf(lr);
            if (itemIndex < 0)
                return;
            LayerFilterProxy lrProxy = this[itemIndex] as LayerFilterProxy;
            if (lrProxy != null)
                lrProxy.Invalidate();
            if (onListChanged_ != null)
                onListChanged_(this, new ListChangedEventArgs(ListChangedType.ItemChanged, itemIndex, -1));
        }

		private void InvalidateFilters(object sender)
		{
			// Stops a nested call from starting a second pass while one is running, for instance
			// if invalidating a proxy raises PropertyChanged back into this list.
			if (!invalidatingFilters_)
			{
				try
				{
					invalidatingFilters_ = true;
					// The proxy that caused the change (sender) is skipped, so it is not
					// invalidated by its own event.
					for (int i = 0; i < IndexOfFirstLayer; i++)
					{
						LayerFilterProxy lfp = (LayerFilterProxy) this[i];
						if (sender != lfp)
							lfp.Invalidate();
					}
				}
				finally
				{
					invalidatingFilters_ = false;
				}
			}
		}


		private void AbstractLayerRecord_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (!suspendFilterUpdates)
				InvalidateFilters(sender);

			int i = IndexOf(sender);
			if (onListChanged_ != null)
				onListChanged_(this, new ListChangedEventArgs(ListChangedType.ItemChanged, i, -1));
		}

		private void LayerFilterProxy_LayerPropertiesChanging(object sender, EventArgs e)
		{
			// Starts a batch; cleared by LayerFilterProxy_LayerPropertiesChanged.
			suspendFilterUpdates = true;
		}

		private void LayerFilterProxy_LayerPropertiesChanged(object sender, EventArgs e)
		{
			suspendFilterUpdates = false;
			InvalidateFilters(sender);
		}

		/// <summary>
		/// Orders rows by the sort property, then by Name on a tie, flipping the sign for
		/// descending: colors equal and names "A" and "B" give -1 ascending, 1 descending.
		/// </summary>
		private class LayerComparer : IComparer 
		{
			private PropertyDescriptor prop1_, prop2_;
			private int dir_;

			public LayerComparer(PropertyDescriptor prop1, PropertyDescriptor prop2, ListSortDirection direction) 
			{
				prop1_ = prop1;
				prop2_ = prop2;
				dir_ = direction == ListSortDirection.Ascending ? 1 : -1;
			}

			public int Compare(object x, object y) 
			{
				PropertyDescriptor prop = prop1_;
				int result = 0;

				for (int i = 0; i < 2; i++) 
				{
					// Both values must implement IComparable; strings use current-culture
					// StringSort comparison, other types their own CompareTo.
					IComparable obj1 = (IComparable) prop.GetValue(x);
					IComparable obj2 = (IComparable) prop.GetValue(y);
					string string1 = obj1 as string;
					if (string1 == null)
						result = obj1.CompareTo(obj2);
					else
					{
						string string2 = obj2 as string;
						result = System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(string1, string2, System.Globalization.CompareOptions.StringSort);
					}
					if (result != 0)
						break;
					prop = prop2_;
				}
				return dir_ * result;
			}
		}
	}
}
