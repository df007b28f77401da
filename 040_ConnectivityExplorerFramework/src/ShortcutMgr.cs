using System;
using System.Collections;

namespace Connectivity.Explorer.Framework.ShortcutMgr
{
	/// <summary>A shortcut to an object, kept in a folder of the shortcut list.</summary>
	public class Shortcut
	{
		public Shortcut(IExplorerTreenode parentFolder, object target)
		{
			ParentFolder = parentFolder;
			Target = target;
		}

		public IExplorerTreenode ParentFolder { get; private set; }
		public object Target { get; private set; }

		public string Name
		{
			get
			{
				IExplorerObject obj = Target as IExplorerObject;
				return obj == null ? Convert.ToString(Target) : obj.Name;
			}
		}

		/// <summary>The target's URI from its object type's resolver, or null.</summary>
		public string Uri
		{
			get
			{
				IExplorerObject obj = Target as IExplorerObject;
				IExplorerObjectType type = obj == null ? null : ExplorerApp.Application.ExplorerTypeManager[obj.GetType()];
				if (type == null || type.ObjectResolver == null)
					return null;
				try
				{
					return type.ObjectResolver.GetObjectURI(obj, ParentFolder as IExplorerObject);
				}
				catch (ApplicationException)
				{
					return null;
				}
			}
		}
	}

	/// <summary>The user's shortcuts (saved by URI under the explorer's storage folder).</summary>
	public class ShortcutManager
	{
		private readonly ArrayList m_shortcuts = new ArrayList();

		public event EventHandler ShortcutsChanged;

		public ArrayList Shortcuts
		{
			get { return ArrayList.ReadOnly(m_shortcuts); }
		}

		public void AddShortcutNode(Shortcut shortcut)
		{
			m_shortcuts.Add(shortcut);
			Save();
			OnChanged();
		}

		/// <summary>Forgets the shortcuts; with deleteFile the saved list goes too.</summary>
		public void Reset(bool deleteFile)
		{
			m_shortcuts.Clear();
			if (deleteFile && System.IO.File.Exists(FilePath))
				System.IO.File.Delete(FilePath);
			OnChanged();
		}

		/// <summary>Reads the saved shortcuts back through the object types' resolvers.</summary>
		public void Load()
		{
			m_shortcuts.Clear();
			if (System.IO.File.Exists(FilePath))
			{
				foreach (string uri in System.IO.File.ReadAllLines(FilePath))
				{
					IExplorerObject obj = Resolve(uri);
					if (obj != null)
						m_shortcuts.Add(new Shortcut(null, obj));
				}
			}
			OnChanged();
		}

		private static IExplorerObject Resolve(string uri)
		{
			foreach (IExplorerObjectType type in ExplorerApp.Application.ExplorerTypeManager.Types)
			{
				IObjectResolver resolver = type.ObjectResolver;
				if (resolver == null)
					continue;
				foreach (string scheme in resolver.URISchemes)
				{
					if (uri.StartsWith(scheme + ":"))
						return resolver.ResolveObject(uri);
				}
			}
			return null;
		}

		private void Save()
		{
			ArrayList lines = new ArrayList();
			foreach (Shortcut shortcut in m_shortcuts)
			{
				string uri = shortcut.Uri;
				if (uri != null)
					lines.Add(uri);
			}
			System.IO.File.WriteAllLines(FilePath, (string[])lines.ToArray(typeof(string)));
		}

		private static string FilePath
		{
			get { return System.IO.Path.Combine(HistoryDecorator.StorageRoot, "Shortcuts.txt"); }
		}

		private void OnChanged()
		{
			EventHandler handler = ShortcutsChanged;
			if (handler != null)
				handler(this, EventArgs.Empty);
		}
	}
}
