/*
 * Column whose editor is a text box with an ellipsis button, used for typed values such as color,
 * linetype, lineweight and plot style. Text is converted to propType with that type's
 * TypeConverter. Blank text becomes DBNull, and text the converter rejects is kept as the raw
 * string. The button opens the LayerPropertyEditor dialog and commits what it returns, Enter
 * commits the typed text, and clearing the text on an otherwise empty row removes the row.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.LayerManager
{

	internal class FilterGridButtonColumn : FilterGridBaseColumn
	{
		private LayerPropertyEditor ellipsesHandler_;
		private Type propType_;

		protected TextBoxWithEllipses Editor
		{
			get {return (TextBoxWithEllipses)base.Editor;}
		}

		public FilterGridButtonColumn(Type propType, string mappingName, string headerText, LayerPropertyPainter view, LayerPropertyEditor ellipsesHandler)
			: base(headerText, mappingName, view,  new TextBoxWithEllipses())
		{
			ellipsesHandler_ = ellipsesHandler;
			Editor.Button.Click += new EventHandler(Button_Click);
			Editor.EnterKeyPressed += new EventHandler(Editor_EnterKeyPressed);

			Editor.Visible = false;
			propType_ = propType;
		}

		protected override void Edit(CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)
		{
			// A row index at or past the list count does nothing, so no editor is shown.
			if (source.List.Count <= rowNum)
			{	// Sometimes this happens to this closet inheritor of inefficiency...
				return;
			}
			Editor.Button.Enabled = !readOnly;
			Editor.TextBox.Enabled = !readOnly;

			base.Edit (source, rowNum, bounds, readOnly, instantText, cellIsVisible);
			if (!this.Editing)
			{
				// The handler is detached while the text is loaded, so setting the text from code
				// is not taken as a user edit.
				Editor.TextBox.TextChanged -= new EventHandler(TextBox_TextChanged);
				object val = CurrentValue;
				if (val == System.DBNull.Value)
				{
					val = null;
				}
				if (val != null)
				{
					Editor.TextBox.Text = System.ComponentModel.TypeDescriptor.GetConverter (val).ConvertToString (val);
				}
				else
				{
					Editor.TextBox.Text = null;
				}
				Editor.Select();
				Editor.Focus();
				Editor.TextBox.TextChanged += new EventHandler (TextBox_TextChanged);
			}
		}

		protected object ConvertFromString(string s)
		{
			object val;
			// Examples: "   " becomes DBNull; for a LineWeight column, "abc" that the converter
			// rejects comes back as the string "abc".
			if (s != null && s.Trim().Length == 0)
			{
				val = System.DBNull.Value;
			}
			else
			{
				try
				{
					val = TypeDescriptor.GetConverter(propType_).ConvertFrom(s);
				}
				catch (Exception)
				{
					val = s;
				}
			}
			return val;
		}

		protected override bool Commit(CurrencyManager source, int rowNum)
		{
			ProposedValue = this.ConvertFromString(Editor.TextBox.Text);
			bool returnVal = base.Commit(source, rowNum);
			return returnVal;
		}

		private void Button_Click(object sender, EventArgs e)
		{
			object val = this.CurrentValue;

			// A current value that is not of propType, such as DBNull or a raw string, is handed
			// to the dialog as DBNull.
			if (!propType_.IsAssignableFrom(val.GetType()))
			{
				val = System.DBNull.Value;
			}

			if (this.ellipsesHandler_.Edit(DataGrid.FindForm(), ref val))
			{
				// Runs only when the dialog reports success: it queues the restart, shows the
				// chosen value as text, then commits it.
				DataGrid.AsyncRestartEditing();
				Editor.TextBox.Text = System.ComponentModel.TypeDescriptor.GetConverter (val).ConvertToString (val);
				CommitValue(val);

			}
		}

		private void TextBox_TextChanged(object sender, EventArgs e)
		{
			// If the text no longer holds a set value and the row is now empty, null is committed
			// and empty rows are deleted.
			if (!FilterComponent.IsSet(Editor.TextBox.Text) && DataGrid.IsRowEmpty(DataGrid.CurrentRowIndex))
			{
				DataGrid.AsyncRestartEditing();
				CommitValue(null);
				DeleteEmptyRow(DataGrid.CurrentRowIndex);
			}
			else if (!this.Editing)
			{
				// On the first real keystroke the grid is told editing began. Focus is put back on
				// the text box afterwards, and the Editing flag stops Edit from reloading the text
				// meanwhile.
				Editing = true;
				bool focused = Editor.TextBox.Focused;
				ColumnStartedEditing(Editor);
				if (focused)
				{
					Editor.TextBox.Focus();
				}
				Editing = false;
			}
		}


		private void Editor_EnterKeyPressed(object sender, EventArgs e)
		{
			DataGrid.AsyncRestartEditing();
			CommitValue(this.ConvertFromString(Editor.TextBox.Text));
		}
	}
}
