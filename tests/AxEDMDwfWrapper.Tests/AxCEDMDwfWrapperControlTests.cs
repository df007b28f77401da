using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using AxEDMDwfWrapper;
using Xunit;

// The wrapper as a form's container joins it to the viewer control: the control becomes its ocx
// (what AttachInterfaces takes from GetOcx) and its multicaster is advised as the event sink (what
// CreateSink's connection point does). AxHost itself can't create an ActiveX window on Mono.
public class AxCEDMDwfWrapperControlTests : IDisposable
{
    private readonly string m_dir = Path.Combine(Path.GetTempPath(), "dwfview-" + Guid.NewGuid().ToString("N"));
    private readonly Form m_form = new Form();
    private readonly EDMDwfWrapper.CEDMDwfWrapperControl m_viewer = new EDMDwfWrapper.CEDMDwfWrapperControl();
    private readonly AxCEDMDwfWrapperControl m_wrapper = new AxCEDMDwfWrapperControl();
    private readonly List<string> m_events = new List<string>();

    public AxCEDMDwfWrapperControlTests()
    {
        Directory.CreateDirectory(m_dir);
        m_form.Controls.Add(m_viewer);
        typeof(AxCEDMDwfWrapperControl).GetField("ocx", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(m_wrapper, m_viewer);
        m_viewer.Advise(new AxCEDMDwfWrapperControlEventMulticaster(m_wrapper));
        m_form.Show();
        m_wrapper.SaveFileComplete += (s, e) => m_events.Add("complete " + Path.GetFileName(e.fileName));
        m_wrapper.SaveFileFailed += (s, e) => m_events.Add("failed " + Path.GetFileName(e.fileName) + " " + e.reasonCode);
    }

    public void Dispose()
    {
        m_form.Close();
        m_form.Dispose();
        Directory.Delete(m_dir, true);
    }

    [Fact]
    public void SaveRaisesBeginAndCompleteWithTheNameTheHandlerChose()
    {
        string source = Path.Combine(m_dir, "plate.dwf");
        File.WriteAllText(source, "dwf");
        m_wrapper.BeginSaveFile += (s, e) =>
        {
            Assert.Same(m_wrapper, s);
            m_events.Add("begin " + Path.GetFileName(e.pFileName));
            e.pFileName = Path.Combine(m_dir, "plate-markup.dwf");
            e.bContinue = true;
        };
        m_wrapper.SourceFile = source;
        m_wrapper.CreateViewer(true);
        m_wrapper.Dirty = true;

        m_wrapper.Save();

        Assert.Equal(new[] { "begin plate.dwf", "complete plate-markup.dwf" }, m_events);
        Assert.True(File.Exists(Path.Combine(m_dir, "plate-markup.dwf")));
        Assert.False(m_wrapper.Dirty);
    }

    [Fact]
    public void ACancelledSaveOrAMissingFileIsReportedAsFailed()
    {
        string source = Path.Combine(m_dir, "gone.dwf");
        bool cancel = true;
        // bContinue starts false: a handler that doesn't set it cancels the save.
        m_wrapper.BeginSaveFile += (s, e) => { if (!cancel) e.bContinue = true; };
        m_wrapper.SourceFile = source;
        m_wrapper.CreateViewer(true);

        m_wrapper.Save();
        cancel = false;
        m_wrapper.Save();

        Assert.Equal(new[] { "failed gone.dwf 1", "failed gone.dwf 2" }, m_events);
    }
}
