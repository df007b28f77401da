using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using AxEDMDwfWrapper;

// A form with the DWF viewer for markup, joined to 006's wrapper the way a container does (the viewer
// is the wrapper's ocx, the wrapper's multicaster its event sink). "Save" saves through the wrapper;
// the handler saves to "<name>-markup.dwf" and the events are printed.
// Usage: DwfViewerExample.exe file.dwf [--save]   (--save clicks Save and closes the form)
class Program
{
    [STAThread]
    static void Main(string[] args)
    {
        Form form = new Form { Text = "DWF markup", Width = 400, Height = 300 };
        EDMDwfWrapper.CEDMDwfWrapperControl viewer = new EDMDwfWrapper.CEDMDwfWrapperControl { Dock = DockStyle.Fill };
        AxCEDMDwfWrapperControl wrapper = new AxCEDMDwfWrapperControl();
        typeof(AxCEDMDwfWrapperControl).GetField("ocx", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(wrapper, viewer);
        viewer.Advise(new AxCEDMDwfWrapperControlEventMulticaster(wrapper));

        wrapper.BeginSaveFile += (s, e) =>
        {
            Console.WriteLine("BeginSaveFile " + e.pFileName);
            e.pFileName = Path.ChangeExtension(e.pFileName, null) + "-markup.dwf";
            e.bContinue = true;
        };
        wrapper.SaveFileComplete += (s, e) => Console.WriteLine("SaveFileComplete " + e.fileName);
        wrapper.SaveFileFailed += (s, e) => Console.WriteLine("SaveFileFailed " + e.fileName + " reason " + e.reasonCode);

        Button save = new Button { Text = "Save", Dock = DockStyle.Bottom };
        save.Click += (s, e) => wrapper.Save();
        form.Controls.Add(viewer);
        form.Controls.Add(save);
        wrapper.SourceFile = args.Length > 0 ? Path.GetFullPath(args[0]) : string.Empty;
        wrapper.CreateViewer(true);
        if (Array.IndexOf(args, "--save") >= 0)
            form.Shown += (s, e) => { save.PerformClick(); form.Close(); };
        Application.Run(form);
    }
}
