using System;
using Connectivity.Explorer.Framework;

namespace Connectivity.Explorer.Component
{
	/// <summary>
	/// The commands of product components, in one menu: check in, check out, undo check-out,
	/// edit, view, view in window, go to folder, create shortcut, multiple definitions, report,
	/// options.
	/// </summary>
	public class ComponentMenu : ICommandProvider
	{
		private static ComponentMenu m_instance;
		private readonly CommandMenu m_menu = new CommandMenu("Component");

		private ComponentMenu()
		{
			m_menu.Add("Check In...", new CompCheckInCommand());
			m_menu.Add("Check Out", new CompCheckOutCommand());
			m_menu.Add("Undo Check Out", new CompUndoCheckOutCommand());
			m_menu.AddSeparator();
			m_menu.Add("Edit", new CompEditCommand());
			m_menu.Add("View", new CompViewCommand());
			m_menu.Add("View in Window", new CompViewInWindowCommand());
			m_menu.AddSeparator();
			m_menu.Add("Go To Folder...", new CompGotoFolderCommand());
			m_menu.Add("Create Shortcut", new CompCreateShortcutCommand());
			m_menu.Add("Multiple Definitions...", new ShowMultiDefsCommand());
			m_menu.AddSeparator();
			m_menu.Add("Report...", new ReportCommand());
			m_menu.Add("Options...", new CompOptionsCommand());
		}

		public static ComponentMenu Instance
		{
			get
			{
				if (m_instance == null)
					m_instance = new ComponentMenu();
				return m_instance;
			}
		}

		public CommandMenu ProductComponentCommandMenu
		{
			get { return m_menu; }
		}

		public CommandMenu GetCommandMenu(ExplorerSelectionSet selection)
		{
			return m_menu;
		}
	}
}
