using System;
using System.Collections.Generic;
using System.Windows.Forms;

// Answers the message boxes and dialogs a step opens (closes them, as a person pressing Esc would)
// and keeps their texts.
public sealed class Boxes : IDisposable
{
	private readonly Timer m_timer = new Timer();
	public readonly List<string> Texts = new List<string>();
	// Answers a dialog as a person would (true when it did); the rest are closed.
	public Func<Form, bool> Answer;

	public Boxes()
	{
		m_timer.Interval = 300;
		m_timer.Tick += delegate
		{
			foreach (Form form in Application.OpenForms)
			{
				if (form.Modal || form.GetType().Name.Contains("MessageBox"))
				{
					Texts.Add(form.Text + ": " + AllText(form));
					if (Answer == null || !Answer(form))
						form.Close();
					return;
				}
			}
		};
		m_timer.Start();
	}

	private static string AllText(Control control)
	{
		string text = string.Empty;
		// Mono's message box draws its text itself: read it from the form's fields.
		foreach (System.Reflection.FieldInfo field in control.GetType().GetFields(System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic))
		{
			if (field.FieldType == typeof(string) && field.DeclaringType == control.GetType())
				text += " " + field.GetValue(control);
		}
		foreach (Control child in control.Controls)
			text += " " + child.Text + AllText(child);
		return text.Trim();
	}

	public void Dispose()
	{
		m_timer.Stop();
	}
}
