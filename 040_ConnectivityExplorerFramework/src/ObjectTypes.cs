using System;
using System.Collections;
using System.Windows.Forms;

namespace Connectivity.Explorer.Framework
{
	public enum ImageType
	{
		Small,
		SmallIcon,
		Normal,
		Open
	}

	/// <summary>An object shown in the explorer.</summary>
	public interface IExplorerObject
	{
		string Name { get; }
		int GetImageIndex(ImageType type);
		void RefreshState();
	}

	/// <summary>An object shown as a node of the navigation tree.</summary>
	public interface IExplorerTreenode
	{
		string DisplayName { get; }
	}

	/// <summary>The data behind a view (named by views only).</summary>
	public interface IExplorerDataModel
	{
	}

	/// <summary>Gives the child nodes of a navigation node.</summary>
	public interface ITreenodeProvider
	{
		/// <summary>The children of parent to show under it in the navigation tree.</summary>
		IList GetChildren(IExplorerObject parent);
	}

	/// <summary>Gives the control that shows an object of the type.</summary>
	public interface IViewProvider
	{
		IExplorerControl Control { get; }
	}

	public class ViewProvider : IViewProvider
	{
		private readonly IExplorerControl m_control;

		public ViewProvider(IExplorerControl control, bool shared)
		{
			m_control = control;
			Shared = shared;
		}

		public IExplorerControl Control
		{
			get { return m_control; }
		}

		public bool Shared { get; private set; }
	}

	/// <summary>
	/// A kind of object the explorer shows: how it is searched, shown in the tree and in the view,
	/// its commands and how it is found again from a URI.
	/// </summary>
	public abstract class IExplorerObjectType
	{
		public abstract ISearchProvider SearchProvider { get; }
		public abstract ITreenodeProvider TreenodeProvider { get; }
		public abstract IViewProvider ViewProvider { get; }
		public abstract CommandMenu CommandMenu { get; }
		public abstract ICommandProvider CommandProvider { get; }
		public abstract IObjectResolver ObjectResolver { get; }
		public abstract int DefaultIconIndex { get; }
		public abstract Type Type { get; }
		public abstract string Typename { get; }
	}

	/// <summary>Turns objects into URIs and back.</summary>
	public interface IObjectResolver
	{
		string[] URISchemes { get; }
		string GetObjectURI(IExplorerObject current, IExplorerObject container);
		IExplorerObject ResolveObject(string uri);
		string GetObjectImageMetaData(IExplorerObject current, IExplorerObject container);
		int ResolveObjectImage(string uri, string metaData, ImageType imageType);
	}

	/// <summary>
	/// The tabs shown for an object's type: each a control type built with no arguments, in the
	/// order they were inserted.
	/// </summary>
	public static class TabManager
	{
		public enum Index
		{
			First,
			Last
		}

		private static readonly Hashtable m_pages = new Hashtable();

		public static void InsertPage(Type objectType, Type tabControlType, Index where)
		{
			ArrayList pages = m_pages[objectType] as ArrayList;
			if (pages == null)
			{
				pages = new ArrayList();
				m_pages[objectType] = pages;
			}
			if (pages.Contains(tabControlType))
				return;
			if (where == Index.First)
				pages.Insert(0, tabControlType);
			else
				pages.Add(tabControlType);
		}

		/// <summary>The tab control types for objects of type (or a base type of it).</summary>
		public static Type[] GetPages(Type objectType)
		{
			ArrayList result = new ArrayList();
			for (Type t = objectType; t != null; t = t.BaseType)
			{
				ArrayList pages = m_pages[t] as ArrayList;
				if (pages != null)
					result.AddRange(pages);
			}
			return (Type[])result.ToArray(typeof(Type));
		}
	}
}
