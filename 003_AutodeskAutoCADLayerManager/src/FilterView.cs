/*
 * Supplies the rows a data grid binds to for filters: FilterComponent items stored in an
 * ArrayList, with ListChanged raised after each add, insert, removal or clear. Items added through
 * Add or made pending by AddNew have their PropertyChanged routed to FilterView_PropertyChanged.
 * That handler reports an edit as ItemChanged, or as ItemAdded for the pending new row. AddNew
 * keeps at most one pending row at a time, and SuppressItemChanged silences property-driven
 * notifications. Sorting, searching and indexes are not supported.
 */
using System;
using System.Collections;
using System.ComponentModel;

namespace Autodesk.AutoCAD.LayerManager
{
	internal class FilterView : ITypedList, IBindingList
	{
		public const string TableName = "FilterView";

		#region Implement IList by relegation

		/// <summary>
		/// Backing store for every list operation; the IList members below forward to it.
		/// </summary>
		ArrayList impl_ = new ArrayList();

        public bool IsReadOnly
        {
            get
            {
                return impl_.IsReadOnly;
            }
        }

		public object this[int index]
		{
			get
			{
				return impl_[index];
			}
			set
			{
			}
		}

		public void RemoveAt(int index)
		{
			// Removing the pending row first clears PendingItem, which also unhooks the handler
			// the setter attached.
			if (this.PendingItem == impl_[index])
			{
				this.PendingItem = null;
			}
			impl_.RemoveAt(index);
			this.FireListChanged(ListChangedType.ItemDeleted, index, -1);
		}

		public void Insert(int index, object value)
		{
			// Unlike Add, no PropertyChanged handler is attached here, so later edits to an
			// inserted item raise no ItemChanged.
			impl_.Insert(index, value);
			this.FireListChanged(ListChangedType.ItemAdded, index, -1);
		}

		public void Remove(object value)
		{
			int index = this.IndexOf(value);
			this.RemoveAt(index);
		}

		public bool Contains(object value)
		{
			return impl_.Contains(value);
		}

		public void Clear()
		{
			impl_.Clear();
			this.FireListChanged(ListChangedType.Reset, -1, -1);
		}

		public int IndexOf(object value)
		{
			return impl_.IndexOf(value);
		}

		public int Add(object value)
		{
			((FilterComponent)value).PropertyChanged += new PropertyChangedEventHandler(FilterView_PropertyChanged);
			int n = impl_.Add(value);
			this.FireListChanged(ListChangedType.ItemAdded, n, -1);
			return n;
		}

		public bool IsFixedSize
		{
			get
			{
				return impl_.IsFixedSize;
			}
		}

		public bool IsSynchronized
		{
			get
			{
				return impl_.IsSynchronized;
			}
		}

		public int Count
		{
			get
			{
				return impl_.Count;
			}
		}

		public void CopyTo(Array array, int index)
		{
			impl_.CopyTo(array, index);
		}

		public object SyncRoot
		{
			get
			{
				return impl_.SyncRoot;
			}
		}

		public IEnumerator GetEnumerator()
		{
			return impl_.GetEnumerator();
		}
		#endregion

		#region Implement ITypedList
		public PropertyDescriptorCollection GetItemProperties(PropertyDescriptor[] props)
		{
			// Columns always come from FilterComponent's properties, whatever accessors are passed
			// in.
			return System.ComponentModel.TypeDescriptor.GetProperties(typeof(FilterComponent));
		}

		public string GetListName(PropertyDescriptor[] listAccessors)
		{
			return TableName;
		}
		#endregion

		#region Implement IBindingList

		public void AddIndex(PropertyDescriptor property)
		{
			// Do nothing
		}

		public void RemoveIndex(PropertyDescriptor property)
		{
			// Do nothing
		}

		public void ApplySort(PropertyDescriptor property, ListSortDirection direction)
		{
			// Do nothing
		}

		public PropertyDescriptor SortProperty
		{
			get
			{
				return null;
			}
		}

		public int Find(PropertyDescriptor property, object key)
		{
			// Returns zero by default since we currently do not allow sorting.
			return 0;
		}

		public bool SupportsSorting
		{
			get
			{
				// We currently do not allow sorting.
				return false;
			}
		}

		public bool IsSorted
		{
			get
			{
				return false;
			}
		}

		////////////////////////
		// Events

		private ListChangedEventHandler l;
		public event ListChangedEventHandler ListChanged
		{
			// The Synchronized accessors lock on this instance, so adding and removing handlers
			// from different threads does not lose subscriptions.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				l += value;
			}

			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				l -= value;
			}
		}

		public bool AllowRemove
		{
			get
			{
				return true;
			}
		}

		public bool SupportsSearching
		{
			get
			{
				return false;
			}
		}

		public bool SupportsChangeNotification
		{
			get
			{
				return true;
			}
		}

		public ListSortDirection SortDirection
		{
			get
			{
				return ListSortDirection.Ascending;
			}
		}

		public void RemoveSort()
		{
		}

		public bool AllowNew
		{
			get
			{
				return true;
			}
		}

		internal FilterComponent PendingItem
		{
            get
            {
                return this.pending_;
            }

			set
			{
				// The handler is moved from the old pending row to the new one, so only the
				// current pending row reports its commit.
				if (this.pending_ != null)
				{
					this.pending_.PropertyChanged -= new PropertyChangedEventHandler(FilterView_PropertyChanged);
				}
				this.pending_ = value;
				if (this.pending_ != null)
				{
					this.pending_.PropertyChanged += new PropertyChangedEventHandler(FilterView_PropertyChanged);
				}
			}
		}

		public object AddNew()
		{
			// This event is fired when the user clicks the "*" cell of the data grid.
			// We will not make things complicated keeping track of the relationship
			// of this pending item to the root filter.
			//
			if (this.PendingItem == null)
			{
				this.PendingItem = new FilterComponent();
				this.Add (this.PendingItem);
			}

			return this.PendingItem;
		}

		public bool AllowEdit
		{
			get
			{
				return true;
			}
		}

		private void FireListChanged(ListChangedType type, int newIndex, int oldIndex)
		{
			if (l != null)
			{
				l(this, new ListChangedEventArgs(type, newIndex, oldIndex));
			}
		}

		private void FilterView_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			// While SuppressItemChanged is true, property edits raise no list notification at all.
			if (!this.suppressItemChanged_)
			{
				// This event is triggered when user commits data to the name field.
				// We need to workaround the problem caused by the system implementation.
				// The newly added row is duplicated if we fire off the ItemChanged
				// event as well as setting the pending item to null.
				if (sender == this.PendingItem)
				{
					// The committed pending row is reported as added at its current index and then
					// stops being pending, so later edits go down the ItemChanged path.
					this.FireListChanged(ListChangedType.ItemAdded, this.IndexOf(this.PendingItem), -1);
					this.PendingItem = null;
				}
				else
				{
					int n = this.IndexOf(sender);
					// Old and new index are both the item's position, because an edit does not
					// move the row.
					this.FireListChanged(ListChangedType.ItemChanged, n, n);
				}
			}
		}

		public bool SuppressItemChanged
		{
			get
			{
				return suppressItemChanged_;
			}
			
			set
			{
				suppressItemChanged_ = value;
			}
		}

        public int ItemToBeRemoved = -1;

        private bool suppressItemChanged_ = false;
        private FilterComponent pending_;
        #endregion
    }
}
