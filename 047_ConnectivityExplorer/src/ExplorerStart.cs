using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Connectivity.Application.VaultBase;
using Connectivity.Common.Vault;
using Connectivity.Explorer.Document;
using Connectivity.Explorer.Framework;

namespace Connectivity.Explorer
{
	/// <summary>
	/// The desktop client's start, step by step: the application, the sign-in, the object types,
	/// the plug-ins (found by their interface in the program's folder) and extension handlers,
	/// the main window, and the exit.
	/// </summary>
	public class ExplorerStart
	{
		/// <summary>File extensions each known extension handler is preferred for.</summary>
		private static readonly Dictionary<string, string[]> HandlerExtensions = new Dictionary<string, string[]>
		{
			{ "Connectivity.Explorer.ExtensionHandlerInventor.InventorExtHandler", new[] { ".ipt", ".iam", ".idw", ".ipn", ".ipj", ".ide", ".idv", ".dwg" } },
			{ "Connectivity.Explorer.ExtensionHandlerAutocad.AutocadExtHandler", new[] { ".dwg" } },
			{ "Connectivity.Explorer.ExtensionHandlerCimmetry.CimmetryExtHandler", new string[0] },
		};

		private readonly List<IVaultApplicationBasePlugin> m_plugins = new List<IVaultApplicationBasePlugin>();
		private readonly List<IExtHandler> m_handlers = new List<IExtHandler>();
		private readonly ArrayList m_administration = new ArrayList();

		public IList<IVaultApplicationBasePlugin> Plugins
		{
			get { return m_plugins; }
		}

		public IList<IExtHandler> ExtensionHandlers
		{
			get { return m_handlers; }
		}

		public ExplorerForm Form { get; private set; }

		/// <summary>The application object and the user's preferences.</summary>
		public void Initialize()
		{
			VaultExplorerAppBase.Initialize();
			VaultExplorerAppBase.Instance.ProductName = "Vault Explorer";
			ExplorerApp.GlobalPreferences.Load("");
		}

		/// <summary>Signs in with the given login, or through the login dialog when no user is given.</summary>
		public bool SignIn(string server, string vault, string user, string password)
		{
			VaultConnectionManager manager = VaultExplorerAppBase.Instance.VaultManager;
			bool signedIn = user == null ? manager.SignIn(true) : manager.SignIn(user, password, vault, server, false, true);
			if (signedIn)
				VaultExplorerAppBase.Instance.OnApplicationSignIn();
			return signedIn;
		}

		/// <summary>
		/// The document types, then each plug-in (constructed, initialized, its object types
		/// registered), then the extension handlers, then the plug-ins' check-in and add hooks.
		/// </summary>
		public void LoadPlugins()
		{
			ExplorerTypeManager types = ExplorerApp.Application.ExplorerTypeManager;
			types.Add(new FolderObjectType());
			types.Add(new FileObjectType());
			ExplorerApp.PropertyManager.AddProvider(new FileObjectTypePropertyProvider("Files"));

			foreach (Type type in FindTypes(typeof(IVaultApplicationBasePlugin)))
				m_plugins.Add((IVaultApplicationBasePlugin)Activator.CreateInstance(type));
			foreach (IVaultApplicationBasePlugin plugin in m_plugins)
			{
				plugin.Initialize();
				foreach (IExplorerObjectType objectType in plugin.ExplorerObjectTypes)
					types.Add(objectType);
				ArrayList navigation = plugin.NavigationItems;
				ArrayList administration = plugin.AdministrationTabs;
				m_administration.AddRange(administration);
			}

			ExtHandlerManager manager = ExplorerApp.Instance.ExtHandlerManager;
			foreach (Type type in FindTypes(typeof(IExtHandler)))
			{
				if (type == typeof(DefaultExtHandler))
					continue;
				IExtHandler handler;
				try
				{
					handler = (IExtHandler)Activator.CreateInstance(type);
				}
				catch (Exception ex)
				{
					Console.Error.WriteLine("Extension handler " + type.FullName + " not loaded: " + (ex.InnerException ?? ex).Message);
					continue;
				}
				string[] extensions;
				if (!HandlerExtensions.TryGetValue(type.FullName, out extensions))
					extensions = new string[0];
				m_handlers.Add(handler);
				manager.Register(extensions, handler.GetCommandHandler);
			}
			manager.SetDefault(new DefaultExtHandler().GetDefaultCommandHandler);

			Hook("Connectivity.Explorer.Component.CheckInExtCommand", "DoCheckInExtOperation", typeof(CheckInCommand), "CheckInExtension");
			Hook("Connectivity.Explorer.Component.AddFilesExtCommand", "DoAddFilesExtOperation", typeof(AddCommandHelper), "AddExtension");
		}

		/// <summary>Points a Document command's extension hook at a plug-in's static method, when the plug-in is loaded.</summary>
		private void Hook(string typeName, string method, Type hookOwner, string hookField)
		{
			foreach (IVaultApplicationBasePlugin plugin in m_plugins)
			{
				Type type = plugin.GetType().Assembly.GetType(typeName);
				if (type == null)
					continue;
				FieldInfo field = hookOwner.GetField(hookField);
				field.SetValue(null, Delegate.CreateDelegate(field.FieldType, type.GetMethod(method)));
			}
		}

		/// <summary>The main window over the vault's root folder and the user's shortcuts; the plug-ins' LoadComplete runs once it exists.</summary>
		public ExplorerForm CreateMainWindow()
		{
			Form = new ExplorerForm();
			Form.AdministrationTabs.AddRange(m_administration);
			ExplorerApp.Application.ExplorerForm = Form;
			VaultConnection connection = VaultExplorerAppBase.Instance.VaultManager.Connection;
			string vault = connection.LoginPreferences.CurrentLogin.VaultName;
			ExplorerApp.Application.Title = VaultExplorerAppBase.Instance.ProductName + " - " + vault;
			Form.ExplorerStatusBar.Panels.User.Text = connection.LoginPreferences.CurrentLogin.UserName + " @ " + connection.LoginPreferences.CurrentLogin.Server;
			foreach (IVaultApplicationBasePlugin plugin in m_plugins)
				plugin.LoadComplete();
			try
			{
				Form.NavigationControl.SetRoot(Folders.GetRootFolder() as IExplorerObject);
				ExplorerApp.ShortcutMgr.Load();
			}
			catch (Exception ex)
			{
				Connectivity.Common.CommonMessageBox.Show(ex);
			}
			Form.FormClosed += delegate { Exit(); };
			return Form;
		}

		private bool m_exited;

		/// <summary>The exit: ApplicationExit, the preferences saved, the plug-ins uninitialized, signed out.</summary>
		public void Exit()
		{
			if (m_exited)
				return;
			m_exited = true;
			ExplorerApp.Application.OnApplicationExit();
			ExplorerApp.GlobalPreferences.Save("");
			foreach (IVaultApplicationBasePlugin plugin in m_plugins)
				plugin.Uninitialize();
			VaultExplorerAppBase.Instance.VaultManager.Connection.SignOut();
			VaultExplorerAppBase.Instance.OnApplicationSignOut();
		}

		/// <summary>The classes implementing an interface in the program's folder's assemblies.</summary>
		private static List<Type> FindTypes(Type contract)
		{
			List<Type> found = new List<Type>();
			string dir = AppDomain.CurrentDomain.BaseDirectory;
			string[] files = Directory.GetFiles(dir, "Connectivity.*.dll");
			Array.Sort(files, StringComparer.Ordinal); // a fixed order: the drawing handler before the 3D host's for .dwg
			foreach (string file in files)
			{
				Assembly assembly;
				try
				{
					assembly = Assembly.Load(AssemblyName.GetAssemblyName(file));
				}
				catch (BadImageFormatException)
				{
					continue;
				}
				catch (FileLoadException)
				{
					continue;
				}
				Type[] types;
				try
				{
					types = assembly.GetTypes();
				}
				catch (ReflectionTypeLoadException ex)
				{
					types = Array.FindAll(ex.Types, t => t != null);
				}
				foreach (Type type in types)
				{
					if (type.IsClass && !type.IsAbstract && contract.IsAssignableFrom(type) && !found.Contains(type))
						found.Add(type);
				}
			}
			return found;
		}
	}

	internal static class Program
	{
		/// <summary>
		/// Connectivity.Explorer.exe [--server host:port --vault name --user name --password pw]:
		/// without a user the login dialog asks.
		/// </summary>
		[STAThread]
		private static int Main(string[] args)
		{
			System.Windows.Forms.Application.EnableVisualStyles();
			string server = null, vault = null, user = null, password = string.Empty;
			for (int i = 0; i + 1 < args.Length; i += 2)
			{
				switch (args[i])
				{
					case "--server": server = args[i + 1]; break;
					case "--vault": vault = args[i + 1]; break;
					case "--user": user = args[i + 1]; break;
					case "--password": password = args[i + 1]; break;
				}
			}
			ExplorerStart start = new ExplorerStart();
			start.Initialize();
			if (!start.SignIn(server, vault, user, password))
				return 1;
			start.LoadPlugins();
			System.Windows.Forms.Application.Run(start.CreateMainWindow());
			return 0;
		}
	}
}
