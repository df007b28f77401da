using System;
using System.Collections;

namespace Connectivity.Explorer.Framework
{
	/// <summary>Something that holds a selection (a view or a driver).</summary>
	public interface ISelectionProvider
	{
	}

	/// <summary>Called back once a control has selected an object.</summary>
	public delegate void SetSelectionCallback(IExplorerObject selected);

	/// <summary>The objects selected in a control.</summary>
	public class ExplorerSelectionSet
	{
		protected ArrayList m_objects = new ArrayList();

		/// <summary>Raised when the selection changes.</summary>
		public event EventHandler Changed;

		public ExplorerSelectionSet()
		{
		}

		public ExplorerSelectionSet(ICollection objects)
		{
			m_objects.AddRange(objects);
		}

		public ArrayList Objects
		{
			get { return m_objects; }
		}

		/// <summary>The one selected object, or null when there are none or several.</summary>
		public IExplorerObject GetSingleSelection()
		{
			return m_objects.Count == 1 ? m_objects[0] as IExplorerObject : null;
		}

		/// <summary>The one selected object when it is of the given type, else null.</summary>
		public IExplorerObject GetSingleSelection(Type type)
		{
			IExplorerObject single = GetSingleSelection();
			return single != null && type.IsInstanceOfType(single) ? single : null;
		}

		/// <summary>True when all selected objects are of one type.</summary>
		public bool IsHomogenous()
		{
			Type type = null;
			foreach (object obj in m_objects)
			{
				if (type == null)
					type = obj.GetType();
				else if (obj.GetType() != type)
					return false;
			}
			return true;
		}

		protected void OnChanged()
		{
			EventHandler handler = Changed;
			if (handler != null)
				handler(this, EventArgs.Empty);
		}
	}

	/// <summary>
	/// A selection that a control fills: the selected objects (Selections, the same list as
	/// Objects) and the active one.
	/// </summary>
	public class ExplorerSelectionContainer : ExplorerSelectionSet, ISelectionProvider
	{
		private object m_activeSelection;

		public ExplorerSelectionContainer()
		{
		}

		public Type DefaultType { get; set; }

		public object ActiveSelection
		{
			get { return m_activeSelection; }
			set { m_activeSelection = value; }
		}

		public ArrayList Selections
		{
			get { return m_objects; }
		}

		/// <summary>Adds an object; with active set it becomes the active selection.</summary>
		public void Add(object obj, bool active)
		{
			if (!m_objects.Contains(obj))
				m_objects.Add(obj);
			if (active || m_activeSelection == null)
				m_activeSelection = obj;
			OnChanged();
		}

		public void Clear()
		{
			m_objects.Clear();
			m_activeSelection = null;
			OnChanged();
		}

		/// <summary>Replaces the selection with objects, the first one active.</summary>
		public void Set(IEnumerable objects)
		{
			m_objects.Clear();
			m_activeSelection = null;
			foreach (object obj in objects)
			{
				if (obj == null || m_objects.Contains(obj))
					continue;
				m_objects.Add(obj);
				if (m_activeSelection == null)
					m_activeSelection = obj;
			}
			OnChanged();
		}
	}
}
