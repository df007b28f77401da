using System;
using System.Collections;

namespace Connectivity.Explorer.Framework
{
	/// <summary>
	/// A command of the explorer. The host calls OnUpdate when the selection changes (to set the
	/// command's Enabled, Visible and Checked state) and OnExecute when the command is chosen.
	/// </summary>
	public abstract class ExplorerCommand
	{
		public struct CommandState
		{
			public bool Enabled;
			public bool Visible;
			public bool Checked;
		}

		/// <summary>When set, the command works on the navigation's selection when the view has none.</summary>
		protected bool UsesNavContainment;

		public abstract void OnUpdate(ExplorerCommandContext context, ref CommandState commandState);

		public abstract void OnExecute(ExplorerCommandContext context);

		/// <summary>Runs the command on the main window's current selection and reports its changes.</summary>
		public void Execute()
		{
			ExplorerCommandContext context = ExplorerCommandContext.FromApplication(false, UsesNavContainment);
			OnExecute(context);
			context.ChangeList.Publish();
		}

		/// <summary>Asks the command for its state over the main window's current selection (navigation's when navigation is set).</summary>
		public void Update(ref CommandState commandState, bool navigation)
		{
			OnUpdate(ExplorerCommandContext.FromApplication(navigation, UsesNavContainment), ref commandState);
		}

		internal bool NavContainment
		{
			get { return UsesNavContainment; }
		}
	}

	/// <summary>What a command works on: the view's selection, the navigation's and the changes it makes.</summary>
	public class ExplorerCommandContext
	{
		private readonly ChangeList m_changeList = new ChangeList();

		public ExplorerCommandContext(ExplorerSelectionSet current, ExplorerSelectionSet navigation)
		{
			CurrentSelectionSet = current;
			NavSelectionSet = navigation;
		}

		public ExplorerSelectionSet CurrentSelectionSet { get; private set; }
		public ExplorerSelectionSet NavSelectionSet { get; private set; }

		public ChangeList ChangeList
		{
			get { return m_changeList; }
		}

		internal static ExplorerCommandContext FromApplication(bool navigation, bool navContainment)
		{
			ExplorerForm form = ExplorerApp.Application.ExplorerForm;
			if (form == null)
				return new ExplorerCommandContext(null, null);
			ExplorerSelectionSet nav = form.NavigationControl == null ? null : form.NavigationControl.SelectionSet;
			ExplorerSelectionSet current = navigation ? nav : form.CurrentSelectionSet;
			if ((current == null || current.Objects.Count == 0) && navContainment)
				current = nav;
			return new ExplorerCommandContext(current, nav);
		}
	}

	/// <summary>An object a command added or changed, and the container it is in.</summary>
	public class UpdateItem
	{
		public UpdateItem(IExplorerObject child, IExplorerObject parent, bool addition, bool removal, bool update)
		{
			Child = child;
			Parent = parent;
			Addition = addition;
			Removal = removal;
			Update = update;
		}

		public IExplorerObject Child { get; private set; }
		public IExplorerObject Parent { get; private set; }
		public bool Addition { get; private set; }
		public bool Removal { get; private set; }
		public bool Update { get; private set; }
	}

	/// <summary>The objects a command added, removed and updated.</summary>
	public class ChangeList
	{
		private readonly ArrayList m_additions = new ArrayList();
		private readonly ArrayList m_removals = new ArrayList();
		private readonly ArrayList m_updates = new ArrayList();

		public ArrayList Additions { get { return m_additions; } }
		public ArrayList Removals { get { return m_removals; } }
		public ArrayList Updates { get { return m_updates; } }

		public void OnAddition(IExplorerObject child, IExplorerObject parent)
		{
			m_additions.Add(new UpdateItem(child, parent, true, false, false));
		}

		public void OnRemoval(IExplorerObject child, IExplorerObject parent)
		{
			m_removals.Add(new UpdateItem(child, parent, false, true, false));
		}

		/// <summary>Records an updated object; with refresh its state is re-read from the server first.</summary>
		public void OnUpdate(IExplorerObject obj, bool refresh)
		{
			if (obj == null)
				return;
			if (refresh)
				obj.RefreshState();
			m_updates.Add(new UpdateItem(obj, null, false, false, true));
		}

		public bool IsEmpty
		{
			get { return m_additions.Count + m_removals.Count + m_updates.Count == 0; }
		}

		/// <summary>Raises the application's DataChange when anything changed.</summary>
		public void Publish()
		{
			if (!IsEmpty)
				ExplorerApp.Application.OnDataChange(this);
		}
	}

	/// <summary>Objects that make commands: each gives its command menu for the selection's type.</summary>
	public interface ICommandProvider
	{
		CommandMenu GetCommandMenu(ExplorerSelectionSet selection);
	}

	/// <summary>A menu of commands: each item has a caption and a command, or is a separator.</summary>
	public class CommandMenu
	{
		public class Item
		{
			public Item(string caption, ExplorerCommand command)
			{
				Caption = caption;
				Command = command;
			}

			public string Caption { get; private set; }
			public ExplorerCommand Command { get; private set; }
			public bool IsSeparator { get { return Command == null; } }
		}

		private readonly ArrayList m_items = new ArrayList();

		public CommandMenu(string caption)
		{
			Caption = caption;
		}

		public string Caption { get; private set; }

		public ArrayList Items
		{
			get { return m_items; }
		}

		public void Add(string caption, ExplorerCommand command)
		{
			m_items.Add(new Item(caption, command));
		}

		public void AddSeparator()
		{
			m_items.Add(new Item("-", null));
		}
	}

	/// <summary>A plug-in of a view's command set (a print provider, say).</summary>
	public interface ICommandPlugin
	{
	}

	public interface IPrintProvider : ICommandPlugin
	{
		void PrintPreview();
	}

	/// <summary>The command plug-ins of a view, by kind.</summary>
	public class CommandProviderSet
	{
		public enum ProviderType
		{
			PrintProvider
		}

		private readonly Hashtable m_plugins = new Hashtable();

		public ICommandPlugin GetCommandPlugin(ProviderType type)
		{
			return m_plugins[type] as ICommandPlugin;
		}

		public void SetCommandPlugin(ProviderType type, ICommandPlugin plugin)
		{
			m_plugins[type] = plugin;
		}
	}
}
