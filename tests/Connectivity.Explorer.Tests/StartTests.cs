using System;
using System.Collections;
using System.Windows.Forms;
using Connectivity.Explorer;
using Connectivity.Explorer.Component;
using Connectivity.Explorer.Document;
using Connectivity.Explorer.Framework;
using Xunit;

// The client's start as Connectivity.Explorer.exe runs it, up to the main window (no server needed
// for these: the plug-in's calls, its views, menus and hooks).
public class StartTests
{
	private static ExplorerStart m_start;

	internal static ExplorerStart Start()
	{
		if (m_start == null)
		{
			Ui.FreshPreferencesFolder();
			m_start = new ExplorerStart();
			m_start.Initialize();
			m_start.LoadPlugins();
		}
		return m_start;
	}

	[Fact]
	public void ThePluginIsFoundByItsInterfaceAndJoinedInOrder()
	{
		Ui.Run(() =>
		{
			ExplorerStart start = Start();
			Assert.Single(start.Plugins);
			Assert.IsType<VaultApplicationPlugin>(start.Plugins[0]);

			// Initialize: the component property provider; the plug-in's object type registered.
			Assert.NotNull(ExplorerApp.PropertyManager.GetProviderCache(typeof(ProductComponent)));
			IExplorerObjectType componentType = ExplorerApp.Application.ExplorerTypeManager[typeof(ProductComponent)];
			Assert.IsType<ProductComponentObjectType>(componentType);
			Assert.Same(ComponentMenu.Instance.ProductComponentCommandMenu, componentType.CommandMenu);
			// The constructor put the file General tab first.
			Assert.Equal(typeof(FileGeneralTabControl), TabManager.GetPages(typeof(Connectivity.Services.Document.File))[0]);
			// The check-in and add hooks of the Document commands point at the plug-in.
			Assert.NotNull(CheckInCommand.CheckInExtension);
			Assert.NotNull(AddCommandHelper.AddExtension);
			// No extension claims the command validator here: the default handler's validator answers.
			object[] handlers = ExplorerApp.Instance.ExtHandlerManager.GetCommandHandler("document.commandvalidator", "a.txt", "");
			Assert.IsAssignableFrom<ICommandValidatorExtensionHandler>(handlers[0]);

			// LoadComplete: the products view joins the folder's views; the search folder takes the types.
			foreach (var plugin in start.Plugins)
				plugin.LoadComplete();
			FolderObjectType folderType = (FolderObjectType)ExplorerApp.Application.ExplorerTypeManager[typeof(DocFolder)];
			MultiViewControl views = (MultiViewControl)folderType.ViewProvider.Control;
			Assert.Contains(typeof(ProductComponent), ((SaveSearchFolder)folderType.GetSearchFolder()).Types.ToArray());
			Assert.IsType<FolderViewControl>(views.GetActiveControl());
		});
	}

	[Fact]
	public void ComponentCommandsUpdateOnTheSelection()
	{
		Ui.Run(() =>
		{
			Start();
			ExplorerCommandContext nothing = new ExplorerCommandContext(new ExplorerSelectionSet(), new ExplorerSelectionSet());
			foreach (CommandMenu.Item item in ComponentMenu.Instance.ProductComponentCommandMenu.Items)
			{
				if (item.IsSeparator)
					continue;
				ExplorerCommand.CommandState state = new ExplorerCommand.CommandState();
				item.Command.OnUpdate(nothing, ref state);
				// With nothing selected only the options stay enabled.
				Assert.True(item.Command is CompOptionsCommand == state.Enabled, item.Caption);
			}
		});
	}
}
