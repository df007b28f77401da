// Stands in for the user at the 3D CAD host's dialogs when the console input is piped: each modal dialog
// is answered by the next input line.
using System;
using System.IO;
using System.Windows.Forms;

namespace InventorHost
{
    /// <summary>
    /// While a modal dialog is up, prints its title and fields and applies the next line of input:
    /// `;`-separated items, `control=value` (text for a text box, true/false for a check box) or the
    /// name or caption of a button or link label to click (`OK`/`Cancel` close the dialog with that result).
    /// </summary>
    internal class DialogAnswers
    {
        private readonly TextReader m_in;
        private readonly TextWriter m_out;
        private readonly Timer m_timer = new Timer { Interval = 200 };

        public DialogAnswers(TextReader input, TextWriter output)
        {
            m_in = input;
            m_out = output;
            m_timer.Tick += OnTick;
            m_timer.Start();
        }

        private void OnTick(object sender, EventArgs e)
        {
            Form dialog = null;
            foreach (Form f in Application.OpenForms)
                if (f.Modal && f.Visible)
                    dialog = f;
            if (dialog == null)
                return;
            m_timer.Stop();
            try
            {
                m_out.WriteLine("dialog: " + dialog.Text);
                // A message box draws its text itself (Mono keeps it in a private field).
                System.Reflection.FieldInfo text = dialog.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
                if (text != null)
                    m_out.WriteLine("  " + text.GetValue(dialog));
                Print(dialog, "  ");
                string line = m_in.ReadLine();
                if (line == null)
                {
                    dialog.DialogResult = DialogResult.Cancel;
                    return;
                }
                foreach (string item in line.Split(';'))
                    Apply(dialog, item.Trim());
            }
            finally
            {
                m_timer.Start();
            }
        }

        private void Print(Control parent, string indent)
        {
            foreach (Control c in parent.Controls)
            {
                if (!c.Visible)
                    continue;
                if (c is TextBox || c is CheckBox || c is ButtonBase || (c is Label && c.Text.Length > 0))
                    m_out.WriteLine(indent + c.Name + (c is CheckBox ? " [" + (((CheckBox)c).Checked ? "x" : " ") + "] " : " = ") + c.Text);
                Print(c, indent);
            }
        }

        private void Apply(Form dialog, string item)
        {
            if (item.Length == 0)
                return;
            int eq = item.IndexOf('=');
            if (eq > 0)
            {
                Control[] found = dialog.Controls.Find(item.Substring(0, eq).Trim(), true);
                string value = item.Substring(eq + 1);
                if (found.Length == 0)
                    m_out.WriteLine("no control " + item.Substring(0, eq));
                else if (found[0] is CheckBox)
                    ((CheckBox)found[0]).Checked = bool.Parse(value);
                else
                    found[0].Text = value;
                return;
            }
            Control target = FindClickable(dialog, item);
            LinkLabel link = target as LinkLabel;
            if (link != null)
            {
                // A click on a link label: it takes the focus and raises LinkClicked for its first link.
                link.Focus();
                typeof(LinkLabel).GetMethod("OnLinkClicked", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                    .Invoke(link, new object[] { new LinkLabelLinkClickedEventArgs(link.Links[0]) });
            }
            else if (target != null)
                ((Button)target).PerformClick();
            else if (string.Equals(item, "OK", StringComparison.OrdinalIgnoreCase))
                dialog.DialogResult = DialogResult.OK;
            else if (string.Equals(item, "Cancel", StringComparison.OrdinalIgnoreCase))
                dialog.DialogResult = DialogResult.Cancel;
            else
                m_out.WriteLine("no button " + item);
        }

        // A visible button, or a link label that has a link, of that name or caption.
        private static Control FindClickable(Control parent, string name)
        {
            foreach (Control c in parent.Controls)
            {
                bool clickable = c is Button || (c is LinkLabel && ((LinkLabel)c).Links.Count > 0);
                if (clickable && c.Visible && (c.Name == name || c.Text.Replace("&", "") == name))
                    return c;
                Control found = FindClickable(c, name);
                if (found != null)
                    return found;
            }
            return null;
        }
    }
}
