/*
 * Runs the DWF publisher in temporary folders. Each test gets its own directory, whose config
 * subfolder becomes the per-user settings location, and writes small model files into it. The
 * published DWF files are read back as zip archives so the options in their manifest.xml can be
 * checked. Exports run between Init and Exit, and a publisher's constructor writes the publish
 * options file that later publishers read.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Xml;
using DWFGenerator.DWFLibrary;
using Xunit;

// The publisher against the host stand-in, as a publishing job runs it: Init starts (or attaches to)
// the host, ExportDWF opens the model, hands it to the DWF translator and closes it, Exit quits.
public class DWFPublisherTests : IDisposable
{
    /// <summary>
    /// A fresh directory for each test instance, deleted with everything in it by Dispose.
    /// </summary>
    private readonly string m_dir = Path.Combine(Path.GetTempPath(), "dwfpub-" + Guid.NewGuid().ToString("N"));
    private readonly string m_options;

    public DWFPublisherTests()
    {
        Directory.CreateDirectory(m_dir);
        // The per-user settings folder (ApplicationData on Mono follows XDG_CONFIG_HOME).
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(m_dir, "config"));
        Directory.CreateDirectory(Path.Combine(m_dir, "config", "Autodesk", "VaultCommon"));
        // The options file the publisher saves and reads, under the redirected settings folder.
        m_options = Path.Combine(m_dir, "config", "Autodesk", "VaultCommon", "Publish Options.xml");
    }

    public void Dispose()
    {
        // The attributes are reset to Normal before the folder is deleted, as the third test also
        // does before rewriting the file.
        if (File.Exists(m_options))
            File.SetAttributes(m_options, FileAttributes.Normal);
        Directory.Delete(m_dir, true);
    }

    private string Model(string name, string content)
    {
        string path = Path.Combine(m_dir, name);
        File.WriteAllText(path, content);
        return path;
    }

    private static XmlDocument Manifest(string dwf)
    {
        // Reads manifest.xml from the DWF package, which is a zip archive.
        using (ZipArchive zip = ZipFile.OpenRead(dwf))
        using (Stream s = zip.GetEntry("manifest.xml").Open())
        {
            XmlDocument doc = new XmlDocument();
            doc.Load(s);
            return doc;
        }
    }

    private static string Option(XmlDocument manifest, string path)
    {
        XmlElement e = (XmlElement)manifest.SelectSingleNode(path);
        // Null when the option element is absent; otherwise its Value attribute.
        return e == null ? null : e.GetAttribute("Value");
    }

    [Fact]
    public void ExportsAPartAndADrawingBetweenInitAndExit()
    {
        // The part lists two members, with B-10 marked as the default.
        string part = Model("bracket.ipt", "<Model><Member Name=\"B-10\" Default=\"true\"/><Member Name=\"B-20\"/></Model>");
        string drawing = Model("bracket.idw", "sheet");
        DWFPublisher publisher = new DWFPublisher();

        // Init and Exit answer 2 and 4 on success, and each export answers 0.
        Assert.Equal(2, publisher.Init());
        Assert.Equal(0, publisher.ExportDWF(null, part, Path.Combine(m_dir, "part.dwf")));
        Assert.Equal(0, publisher.ExportDWF(null, drawing, Path.Combine(m_dir, "drawing.dwf")));
        Assert.Equal(4, publisher.Exit());

        XmlDocument p = Manifest(Path.Combine(m_dir, "part.dwf"));
        Assert.Equal("kPartDocumentObject", p.DocumentElement.GetAttribute("DocumentType"));
        // An iPart factory without "all members" publishes its default row only.
        Assert.Equal("B-10", Option(p, "/DWF/Option[@Name='iParts']/Option[@Name='Member1']/Option[@Name='Name']"));
        XmlDocument d = Manifest(Path.Combine(m_dir, "drawing.dwf"));
        Assert.Equal("kDrawingDocumentObject", d.DocumentElement.GetAttribute("DocumentType"));
        Assert.Equal("True", Option(d, "/DWF/Option[@Name='Publish_All_Sheets']"));
        // Drawings carry no BOM, whatever the settings say.
        Assert.Equal("False", Option(d, "/DWF/Option[@Name='BOM_Structured']"));
    }

    [Fact]
    public void MissingModelOrNoInitAreReported()
    {
        DWFPublisher publisher = new DWFPublisher();
        string part = Model("a.ipt", "part");
        // Exporting before Init is refused with 1024, and Exit without Init answers -1.
        Assert.Equal(1024, publisher.ExportDWF(null, part, Path.Combine(m_dir, "a.dwf")));
        Assert.Equal(-1, publisher.Exit());

        Assert.Equal(2, publisher.Init());
        // After Init, a missing model answers 1 and a null document -1, and neither writes the
        // output file.
        Assert.Equal(1, publisher.ExportDWF(null, Path.Combine(m_dir, "missing.ipt"), Path.Combine(m_dir, "m.dwf")));
        Assert.Equal(-1, publisher.ExportDWF((Inventor.Document)null, Path.Combine(m_dir, "m.dwf")));
        Assert.Equal(4, publisher.Exit());
        Assert.False(File.Exists(Path.Combine(m_dir, "m.dwf")));
    }

    [Fact]
    public void OptionsAreSavedAndTheUserFileIsUsed()
    {
        // Constructing a publisher is enough to save the options file.
        new DWFPublisher();
        Assert.True(File.Exists(m_options));
        string saved = File.ReadAllText(m_options);
        Assert.Contains("DwfOptions.Inventor.R2008.3D", saved);

        // The user's saved settings drive the next export.
        File.SetAttributes(m_options, FileAttributes.Normal);
        File.WriteAllText(m_options, saved.Replace("<IncludeAllMembers>false</IncludeAllMembers>", "<IncludeAllMembers>true</IncludeAllMembers>"));
        string part = Model("b.ipt", "<Model><Member Name=\"B-10\" Default=\"true\"/></Model>");
        DWFPublisher publisher = new DWFPublisher();
        Assert.Equal(2, publisher.Init());
        Assert.Equal(0, publisher.ExportDWF(null, part, Path.Combine(m_dir, "b.dwf")));
        publisher.Exit();
        XmlDocument p = Manifest(Path.Combine(m_dir, "b.dwf"));
        Assert.Equal("True", Option(p, "/DWF/Option[@Name='iPart_All_Members']"));
        // With all members included, the manifest carries the all-members flag instead of an
        // iParts list of rows.
        Assert.Null(p.SelectSingleNode("/DWF/Option[@Name='iParts']"));
    }
}
