/*
 * Registers the vault folder and vault file object types with the explorer. Each type supplies its
 * command menu, a view built on first use and then reused, an icon index, and a URI scheme. URIs
 * are written with GetObjectURI and parsed back with ResolveObject. Folder URIs are "folderpath:"
 * plus the full vault path. File URIs add a slash and the file name after the folder path. Only
 * the folder type also feeds the navigation tree, through GetChildren and a search folder node.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;

namespace Connectivity.Explorer.Document
{
	/// <summary>
	/// The vault folder type: its sub-folders in the navigation tree, and a MultiViewControl
	/// whose first view lists the folder's files (plug-ins add views to it).
	/// </summary>
	public class FolderObjectType : IExplorerObjectType, ITreenodeProvider, ICommandProvider, IObjectResolver
	{
		/// <summary>
		/// Stays null until ViewProvider is first read; after that every folder shares this one
		/// MultiViewControl.
		/// </summary>
		private ViewProvider m_viewProvider;
		private readonly SaveSearchFolder m_searchFolder = new SaveSearchFolder();
		/// <summary>
		/// Filled once in the constructor; GetCommandMenu returns it whatever the selection holds.
		/// </summary>
		private readonly CommandMenu m_menu = new CommandMenu("Folder");

		public FolderObjectType()
		{
			m_menu.Add("Refresh", new RefreshCommand());
			m_menu.Add("Add Files...", new AddFilesCommand());
		}

		public override ISearchProvider SearchProvider { get { return null; } }
		public override ITreenodeProvider TreenodeProvider { get { return this; } }
		public override CommandMenu CommandMenu { get { return m_menu; } }
		public override ICommandProvider CommandProvider { get { return this; } }
		public override IObjectResolver ObjectResolver { get { return this; } }
		/// <summary>
		/// Looked up on each read; DocumentImages caches the drawn Image, so the stock index refers
		/// to the same image each time.
		/// </summary>
		public override int DefaultIconIndex { get { return DocumentImages.GetImageIndex(DocumentImages.ImageIds16.Folder); } }
		public override Type Type { get { return typeof(DocFolder); } }
		public override string Typename { get { return Type.FullName; } }

		public override IViewProvider ViewProvider
		{
			get
			{
				if (m_viewProvider == null)
				{
					MultiViewControl views = new MultiViewControl();
					// The first view lists DocFile objects under the "Files" caption; other views
					// can be added to the same MultiViewControl later.
					views.AddView(new FolderViewControl(views.CaptionBar), "Files", typeof(DocFile), true);
					m_viewProvider = new ViewProvider(views, true);
				}
				return m_viewProvider;
			}
		}

		public IExplorerTreenode GetSearchFolder()
		{
			return m_searchFolder;
		}

		public IList GetChildren(IExplorerObject parent)
		{
			Folder folder = parent as Folder;
			// Any parent that is not a Folder gives null, not an empty list.
			return folder == null ? null : Folders.GetFolders(folder, false);
		}

		public CommandMenu GetCommandMenu(ExplorerSelectionSet selection)
		{
			return m_menu;
		}

		public string[] URISchemes { get { return new string[] { "folderpath" }; } }

		public string GetObjectURI(IExplorerObject current, IExplorerObject container)
		{
			Folder folder = current as Folder;
			// Example: a folder "$/A/B" gives "folderpath:$/A/B"; a non-folder gives null.
			return folder == null ? null : "folderpath:" + folder.FullName;
		}

		public IExplorerObject ResolveObject(string uri)
		{
			// Cuts off the 11-character prefix without checking it, so the caller must have
			// matched the scheme already.
			return Folders.GetFolderByPath(uri.Substring("folderpath:".Length)) as IExplorerObject;
		}

		public string GetObjectImageMetaData(IExplorerObject current, IExplorerObject container)
		{
			return string.Empty;
		}

		public int ResolveObjectImage(string uri, string metaData, ImageType imageType)
		{
			// Every URI gets the default folder icon, since the image metadata is always empty.
			return DefaultIconIndex;
		}

		private class RefreshCommand : ExplorerCommand
		{
			public override void OnUpdate(ExplorerCommandContext context, ref CommandState commandState)
			{
				commandState.Visible = true;
				commandState.Enabled = true;
			}

			public override void OnExecute(ExplorerCommandContext context)
			{
				// Refreshes the whole explorer form rather than only the selected folder.
				ExplorerApp.Application.RefreshForm();
			}
		}
	}

	/// <summary>The vault file type: a file's view is its tabs (TabManager's pages for File).</summary>
	public class FileObjectType : IExplorerObjectType, ICommandProvider, IObjectResolver
	{
		/// <summary>
		/// Built on first read of ViewProvider and reused for every file.
		/// </summary>
		private ViewProvider m_viewProvider;
		private readonly CommandMenu m_menu = new CommandMenu("File");

		public FileObjectType()
		{
			m_menu.Add("Check Out", new FileCheckOutCommand());
			m_menu.Add("Check In...", new FileCheckInCommand());
			m_menu.Add("Copy...", new FileCopyCommand());
			m_menu.Add("Rename...", new FileRenameCommand());
			m_menu.Add("Move...", new FileMoveCommand());
			m_menu.Add("Replace...", new FileReplaceCommand());
			m_menu.Add("Batch Plot...", new FileBatchPlotCommand());
			m_menu.Add("Update Properties", new FileUpdatePropertiesCommand());
		}

		public override ISearchProvider SearchProvider { get { return null; } }
		public override ITreenodeProvider TreenodeProvider { get { return null; } }
		public override CommandMenu CommandMenu { get { return m_menu; } }
		public override ICommandProvider CommandProvider { get { return this; } }
		public override IObjectResolver ObjectResolver { get { return this; } }
		public override int DefaultIconIndex { get { return DocumentImages.GetImageIndex(DocumentImages.ImageIds16.File); } }
		public override Type Type { get { return typeof(DocFile); } }
		public override string Typename { get { return Type.FullName; } }

		public override IViewProvider ViewProvider
		{
			get
			{
				if (m_viewProvider == null)
					m_viewProvider = new ViewProvider(new FileViewControl(), true);
				return m_viewProvider;
			}
		}

		public CommandMenu GetCommandMenu(ExplorerSelectionSet selection)
		{
			return m_menu;
		}

		public string[] URISchemes { get { return new string[] { "filepath" }; } }

		public string GetObjectURI(IExplorerObject current, IExplorerObject container)
		{
			File file = current as File;
			Folder folder = container as Folder;
			// Needs the containing folder as well as the file; example: folder "$/A" and file
			// "b.ipt" give "filepath:$/A/b.ipt".
			return file == null || folder == null ? null : "filepath:" + folder.FullName + "/" + file.Name;
		}

		public IExplorerObject ResolveObject(string uri)
		{
			string path = uri.Substring("filepath:".Length);
			// Splits at the last slash: "$/A/b.ipt" gives folder "$/A" and name "b.ipt".
			int slash = path.LastIndexOf('/');
			Folder folder = Folders.GetFolderByPath(path.Substring(0, slash));
			// Lists the folder's files with the attribute filter taken from the show-hidden-files
			// preference.
			foreach (File file in folder.GetFiles(HiddenFilesVisibility.Setting))
			{
				// The comparison is ordinal and case-sensitive; the first match is returned, and
				// null if no file matches.
				if (file.Name == path.Substring(slash + 1))
					return file as IExplorerObject;
			}
			return null;
		}

		public string GetObjectImageMetaData(IExplorerObject current, IExplorerObject container)
		{
			return string.Empty;
		}

		public int ResolveObjectImage(string uri, string metaData, ImageType imageType)
		{
			return DefaultIconIndex;
		}
	}
}
