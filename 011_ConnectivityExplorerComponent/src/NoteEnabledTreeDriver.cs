/*
 * Builds and caches per-cell tooltip notes for a tree list. The public GetNote looks up a note by
 * node and column in a two-level Hashtable. On a miss it computes the note with the private
 * GetNote from the node's Tag object and stores the result through SetNote. A note is produced
 * only when a Part component's displayed value differs from its definition's non-empty value.
 */
using System;
using System.Collections;
using DevExpress.XtraTreeList;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Component;

namespace Connectivity.Explorer.Component
{
	class NoteEnabledTreeDriver : TreeListDriver
	{
		/// <summary>
		/// Maps each TreeListNode to a Hashtable keyed by TreeListColumn holding note strings; an
		/// empty string marks a cell already checked that has no note.
		/// </summary>
		protected Hashtable m_notes = new Hashtable();

		public NoteEnabledTreeDriver(TreeList gridControl, string contextName)
			:base(gridControl, contextName)
		{
		}

		private string GetNote(IExplorerObject explorerObject, string fieldName, TreeListNode node, TreeListColumn column)
		{
			string note = string.Empty;
			ProductComponent prodComp = explorerObject as ProductComponent;

			// Only Part components that have a definition and the property qualify, and three
			// fixed field names are excluded.
			if (prodComp != null
				&& prodComp.Type == Services.Component.Component.ComponentType.Part
				&& prodComp.ComponentDefinition != null
				&& prodComp.HasProperty(fieldName)
				&& string.Compare(fieldName, "Component!2!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!nvarchar") != 0
				&& string.Compare(fieldName, "Component!3!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!nvarchar") != 0
				&& string.Compare(fieldName, "Component!4!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!bit") != 0)
			{
				// The resource text serves as a prefix before the definition value; every branch
				// that fails below resets the note to empty.
				note = CompUtilities.ResourceUtil.GetString("InstancePropertyTooltip");
				PropertyDefinition propDef = ProductDataModel.AllPropertyDefinitions[fieldName];
				if (propDef != null)
				{
					PropertyItem propItem = prodComp.ComponentDefinition.FindProperty(propDef);
					if (propItem != null)
					{
						// For example, with cell text "10" and definition value "12" the note is
						// "10", a newline, then the prefix followed by "12".
						string curValue = node.GetDisplayText(column);
						string summaryValue = propItem.Value.ToString();
						//only show the tool tip if the instanced value and the master values are different and the master value is not empty
						if (string.Compare(curValue, summaryValue, true) != 0 && summaryValue.Length > 0)
							note = curValue + Environment.NewLine + note + summaryValue;
						else
							note = string.Empty;
					}
					else
						note = string.Empty;
				}
				else
					note = string.Empty;
			}

			return note;
		}

		private void SetNote(TreeListNode node, TreeListColumn column, string note)
		{
			Hashtable nodeNotes = m_notes[node] as Hashtable;
			if (nodeNotes == null)
			{
				nodeNotes = new Hashtable();
				m_notes[node] = nodeNotes;
			}

			nodeNotes[column] = note;
		}

		public string GetNote(TreeListNode node, TreeListColumn column)
		{
			Hashtable nodeNotes = m_notes[node] as Hashtable;
			if (nodeNotes == null)
			{
				nodeNotes = new Hashtable();
				m_notes[node] = nodeNotes;
			}

			// Null means not computed yet; the as-cast also treats any non-string entry as
			// missing.
			string note = nodeNotes[column] as string;

			if (note == null)
			{
				note = string.Empty;
				IExplorerObject eo = node.Tag as IExplorerObject;
				if (eo != null)
				{
					note = GetNote(eo, column.FieldName, node, column);
				}
				// Caching an empty note as well keeps later calls from repeating the property
				// lookup.
				SetNote(node, column, note);
			}

			return note;
		}
	}
}
