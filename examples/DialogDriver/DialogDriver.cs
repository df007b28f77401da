// Drives modal dialogs the way a person would, for the dialog examples and their tests: each step
// runs on the UI thread once the previous one is done, against the dialog then on top.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;
using System.Windows.Forms;

public class DialogDriver
{
    private readonly Queue<Action<Form>> m_steps = new Queue<Action<Form>>();
    private readonly Timer m_timer = new Timer();
    private readonly string m_shotsFolder;
    private int m_shot;
    private bool m_busy;
    private readonly List<Form> m_answered = new List<Form>();

    /// <summary>The exception of the step that failed, if one did.</summary>
    public Exception Failure;

    public DialogDriver(string shotsFolder)
    {
        m_shotsFolder = shotsFolder;
        m_timer.Interval = 250;
        m_timer.Tick += Tick;
    }

    /// <summary>Adds a step; it gets the form on top when it runs.</summary>
    public DialogDriver Then(Action<Form> step)
    {
        m_steps.Enqueue(step);
        return this;
    }

    public void Start()
    {
        m_timer.Start();
    }

    private void Tick(object sender, EventArgs e)
    {
        if (m_busy)
            return;
        if (m_steps.Count == 0)
        {
            m_timer.Stop();
            return;
        }
        Form top = TopForm(m_answered);
        if (top == null)
            return;
        Action<Form> step = m_steps.Dequeue();
        m_busy = true;
        // Run after this tick returns: a step that opens a dialog blocks until that dialog closes.
        top.BeginInvoke(new Action(() =>
        {
            m_busy = false;
            try
            {
                step(top);
                m_answered.Add(top);
            }
            catch (Exception ex)
            {
                // Stop here and close the dialog, so the caller's ShowDialog returns.
                Failure = ex;
                Console.WriteLine("step failed: " + ex);
                m_steps.Clear();
                top.Close();
            }
        }));
    }

    /// <summary>
    /// The last shown form that is still open; a dialog a step has answered may still be on the
    /// list for a moment, and is passed over.
    /// </summary>
    private static Form TopForm(List<Form> answered)
    {
        FormCollection forms = Application.OpenForms;
        for (int i = forms.Count - 1; i >= 0; i--)
        {
            Form form = forms[i];
            if (form.Visible && !(answered.Contains(form) && form.DialogResult != DialogResult.None))
                return form;
        }
        return null;
    }

    public static T Find<T>(Form form, string name) where T : Control
    {
        Control[] found = form.Controls.Find(name, true);
        if (found.Length == 0)
            throw new InvalidOperationException(form.GetType().Name + " has no control " + name);
        return (T)found[0];
    }

    /// <summary>Clicks a button or check box as the mouse would.</summary>
    public static void Click(Form form, string name)
    {
        Control control = Find<Control>(form, name);
        if (!control.Enabled)
            throw new InvalidOperationException(name + " is disabled");
        Button button = control as Button;
        if (button != null)
        {
            button.PerformClick();
            return;
        }
        typeof(Control).GetMethod("OnClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(control, new object[] { EventArgs.Empty });
    }

    /// <summary>Takes a screenshot of the display when a folder was given.</summary>
    public void Shot(string name)
    {
        if (m_shotsFolder == null)
            return;
        Application.DoEvents();
        string file = System.IO.Path.Combine(m_shotsFolder, string.Format("{0:00}-{1}.png", ++m_shot, name));
        using (Process import = Process.Start("import", "-window root \"" + file + "\""))
            import.WaitForExit();
    }
}
