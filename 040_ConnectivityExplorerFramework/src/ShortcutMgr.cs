using System;
using System.Collections;

namespace Connectivity.Explorer.Framework.ShortcutMgr
{
	/// <summary>A shortcut to an object, kept in a folder of the shortcut list.</summary>
	public class Shortcut
	{
		private readonly string m_uri;

		public Shortcut(IExplorerTreenode parentFolder, object target)
		{
			ParentFolder = parentFolder;
			Target = target;
		}

		/// <summary>A shortcut read back from its URI.</summary>
		internal Shortcut(string uri, object target) : this((IExplorerTreenode)null, target)
		{
			m_uri = uri;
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

		private IObjectResolver Resolver
		{
			get
			{
				IExplorerObject obj = Target as IExplorerObject;
				IExplorerObjectType type = obj == null ? null : ExplorerApp.Application.ExplorerTypeManager[obj.GetType()];
				return type == null ? null : type.ObjectResolver;
			}
		}

		/// <summary>The target's URI (read back, or from its object type's resolver), or null.</summary>
		public string Uri
		{
			get
			{
				if (m_uri != null || Resolver == null)
					return m_uri;
				try
				{
					return Resolver.GetObjectURI((IExplorerObject)Target, ParentFolder as IExplorerObject);
				}
				catch (ApplicationException)
				{
					return null;
				}
			}
		}

		/// <summary>The target's small image in the "stock16x16" list, from its object type's resolver; -1 without one.</summary>
		public int ImageIndex
		{
			get
			{
				string uri = Uri;
				if (uri == null)
					return -1;
				return Resolver.ResolveObjectImage(uri, Resolver.GetObjectImageMetaData((IExplorerObject)Target, ParentFolder as IExplorerObject), ImageType.Small);
			}
		}

		/// <summary>The target as the server has it now, through its object type's resolver (null when it is gone).</summary>
		public IExplorerObject Resolve()
		{
			string uri = Uri;
			return uri == null ? null : ShortcutManager.Resolve(uri);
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
						m_shortcuts.Add(new Shortcut(uri, obj));
				}
			}
			OnChanged();
		}

		internal static IExplorerObject Resolve(string uri)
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
