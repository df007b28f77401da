/*
 * Shows a controller's property definitions in a grid and sends display-name edits back to it.
 * When the form loads it asks the controller for its groups and definitions, writes one row per
 * definition and tags each row with its definition object. Apply later reads the edited Display
 * Name cells back through those tags. The controller decides which optional columns show and
 * whether a definition reads as voided. The form reports only renames: every group list and the
 * voided and unvoided lists it passes are empty.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Connectivity.Explorer.Document
{
	/// <summary>A property definition as the property management dialog edits it.</summary>
	public interface IPropertyManagementPropDef
	{
		string DisplayName { get; set; }
		string ColumnName { get; }
		int State { get; set; }
		string OriginalDisplayName { get; }
		string DataType { get; }
		long UsageCount { get; }
		bool IsDefaultProperty { get; }
		string GetPropertyDefinitionTypeName();
	}

	/// <summary>A group of property definitions (mapped to one column).</summary>
	public interface IPropertyManagementPropGroup
	{
	}

	/// <summary>The source of the definitions the dialog edits, and where its changes go.</summary>
	public interface IPropertyManagementController
	{
		string SourceName { get; }
		bool SupportsMerge { get; }
		bool SupportsItemStates { get; }
		bool SupportsUsageCount { get; }
		int VoidedStateValue { get; }
		int InUseStateValue { get; }
		/// <summary>
		/// Takes every kind of edit in one call. This form fills only the last list, and Apply
		/// returns the bool unchanged to its caller.
		/// </summary>
		bool ProcessChanges(List<IPropertyManagementPropGroup> deletedGroups, List<IPropertyManagementPropGroup> newGroups, List<IPropertyManagementPropGroup> updatedGroups, List<IPropertyManagementPropDef> voidedProps, List<IPropertyManagementPropDef> unvoidedProps, List<IPropertyManagementPropDef> changedProps);
		IPropertyManagementPropGroup CreateGroup(string name, string dataType);
		bool IsPropertyVoided(IPropertyManagementPropDef propDef);
		bool IsStateVoided(int state);
		/// <summary>
		/// OnLoad calls this. The defs list it returns sets both the form's rows and their order.
		/// </summary>
		void GetInitialData(out List<IPropertyManagementPropGroup> groups, out List<IPropertyManagementPropDef> defs);
	}

	/// <summary>
	/// Lists a source's property definitions (display name, type, state, usage); display names
	/// may be edited. OK hands the renamed definitions to the controller.
	/// </summary>
	public class PropertyManagementForm : Form
	{
		private readonly IPropertyManagementController m_controller;
		private readonly DataGridView m_grid = new DataGridView();
		/// <summary>
		/// Stays null until OnLoad fills it from the controller.
		/// </summary>
		private List<IPropertyManagementPropDef> m_defs;

		public PropertyManagementForm(IPropertyManagementController controller)
		{
			m_controller = controller;
			Text = "Property Definitions - " + controller.SourceName;
			ClientSize = new Size(560, 380);
			StartPosition = FormStartPosition.CenterParent;
			// The grid keeps 8-pixel margins inside the 560-wide client area (8 + 544 + 8). Its
			// bottom edge at 333 leaves room for the buttons at y 345 in the 380-high client area.
			m_grid.SetBounds(8, 8, 544, 325);
			m_grid.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			m_grid.AllowUserToAddRows = false;
			m_grid.AllowUserToDeleteRows = false;
			m_grid.RowHeadersVisible = false;
			m_grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
			m_grid.Columns.Add("DisplayName", "Display Name");
			m_grid.Columns.Add("Type", "Type");
			m_grid.Columns.Add("State", "State");
			m_grid.Columns.Add("Usage", "Usage");
			// The chained assignment makes all three columns read-only, so Display Name is the
			// only editable cell in each row.
			m_grid.Columns["Type"].ReadOnly = m_grid.Columns["State"].ReadOnly = m_grid.Columns["Usage"].ReadOnly = true;
			// Hidden columns still get values in OnLoad. Only their visibility follows the
			// controller.
			m_grid.Columns["Usage"].Visible = controller.SupportsUsageCount;
			m_grid.Columns["State"].Visible = controller.SupportsItemStates;
			Controls.Add(m_grid);
			Button ok = new Button();
			ok.Text = "OK";
			ok.SetBounds(380, 345, 80, 25);
			ok.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			Button cancel = new Button();
			cancel.Text = "Cancel";
			cancel.SetBounds(470, 345, 80, 25);
			cancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			cancel.DialogResult = DialogResult.Cancel;
			Controls.Add(ok);
			Controls.Add(cancel);
			CancelButton = cancel;
			// Apply runs before the result is set, so the controller has received the renames by
			// the time the caller sees OK.
			ok.Click += delegate { Apply(); DialogResult = DialogResult.OK; Close(); };
		}

		public DataGridView Grid
		{
			get { return m_grid; }
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			List<IPropertyManagementPropGroup> groups;
			// The out argument writes straight into the field that Apply later relies on.
			m_controller.GetInitialData(out groups, out m_defs);
			// Clearing first keeps exactly one row per definition.
			m_grid.Rows.Clear();
			foreach (IPropertyManagementPropDef def in m_defs)
			{
				// The state text comes from the controller's voided check, not from def.State.
				string state = m_controller.IsPropertyVoided(def) ? "Voided" : "In Use";
				int row = m_grid.Rows.Add(def.DisplayName, def.GetPropertyDefinitionTypeName(), state, def.UsageCount);
				// The Tag is the only link from a row back to its definition. Apply casts it back.
				m_grid.Rows[row].Tag = def;
			}
		}

		/// <summary>Hands the definitions whose display name changed to the controller.</summary>
		public bool Apply()
		{
			// Commits a cell that is still being edited. Without this, text typed into an open
			// cell would not be in Value yet and the rename would be missed.
			m_grid.EndEdit();
			List<IPropertyManagementPropDef> changed = new List<IPropertyManagementPropDef>();
			foreach (DataGridViewRow row in m_grid.Rows)
			{
				IPropertyManagementPropDef def = (IPropertyManagementPropDef)row.Tag;
				// A null cell converts to an empty string, which the length check then skips. For
				// example, "  Part Number " becomes "Part Number" before the comparison.
				string name = Convert.ToString(row.Cells["DisplayName"].Value).Trim();
				if (name.Length > 0 && name != def.DisplayName)
				{
					// The definition is updated in place before the controller hears of it.
					def.DisplayName = name;
					changed.Add(def);
				}
			}
			// One empty list serves all three group arguments.
			List<IPropertyManagementPropGroup> none = new List<IPropertyManagementPropGroup>();
			return m_controller.ProcessChanges(none, none, none, new List<IPropertyManagementPropDef>(), new List<IPropertyManagementPropDef>(), changed);
		}
	}
}
