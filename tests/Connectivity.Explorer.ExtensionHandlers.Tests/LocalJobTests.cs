using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Connectivity.Common.BatchPlot;
using Connectivity.Explorer.Document;
using Connectivity.Explorer.ExtensionHandlerAutocad;
using Connectivity.Services.Document;
using Connectivity.Proxies.Document.DocumentServiceProxy;
using Xunit;
using File = System.IO.File;

// Handler jobs that work on local files, each through ExtHandlerManager as the client asks for the handler.
public class LocalJobTests
{
	[Fact]
	public void Drawings_are_refused_for_add_and_check_in_other_files_go_to_the_default_validator()
	{
		string dir = Handlers.NewFolder();
		string dwg = Handlers.Drawing(Path.Combine(dir, "Plan.dwg"));
		string txt = Path.Combine(dir, "notes.txt");
		File.WriteAllText(txt, "notes");
		string longMsg, shortMsg;

		object[] forDwg = Handlers.For("document.commandvalidator", dwg);
		ICommandValidatorExtensionHandler validator = Assert.IsType<CommandValidatorExtensionHandler>(forDwg[0]);
		Assert.False(validator.ValidateAddFile(dwg, "$/", out longMsg, out shortMsg));
		Assert.Equal("Add from the CAD application", shortMsg);
		Assert.False(validator.ValidateCheckinFile(dwg, "$/", out longMsg, out shortMsg));
		Assert.Equal("Check in from the CAD application", shortMsg);
		// An electrical project file is refused too; a text file is not.
		Assert.False(validator.ValidateAddFile(Path.Combine(dir, "Line.wdp"), "$/", out longMsg, out shortMsg));
		Assert.True(validator.ValidateAddFile(txt, "$/", out longMsg, out shortMsg));
		Assert.Null(shortMsg);

		// No extension claims a text file: the default handler's validator answers, and refuses a
		// file that isn't there (the mistake it checks for).
		ICommandValidatorExtensionHandler fallback = (ICommandValidatorExtensionHandler)Handlers.For("document.commandvalidator", txt)[0];
		Assert.IsNotType<CommandValidatorExtensionHandler>(fallback);
		Assert.True(fallback.ValidateCheckinFile(txt, "$/", out longMsg, out shortMsg));
		Assert.False(fallback.ValidateAddFile(Path.Combine(dir, "gone.txt"), "$/", out longMsg, out shortMsg));
		Assert.Equal("File not found", shortMsg);
	}

	[Fact]
	public void A_drawing_names_its_internal_component_only()
	{
		IBomBuilderExtensionHandler bom = (IBomBuilderExtensionHandler)Handlers.For("document.bombuilder", "Bracket.dwg")[0];
		Assert.Equal("Plate", bom.GetComponentName("/work/Plate.dwg", true));
		Assert.Null(bom.GetComponentName("/work/Plate.dwg", false));
	}

	[Fact]
	public void Property_write_back_sets_title_block_summary_and_custom_values()
	{
		string dir = Handlers.NewFolder();
		string dwg = Handlers.Drawing(Path.Combine(dir, "Plan.dwg"), "ATTRIB\tTITLE\tREV\tA");
		IPropertyUpdateExtensionHandler handler = (IPropertyUpdateExtensionHandler)Handlers.For("document.propertyupdate", dwg)[0];
		Assert.True(handler.CanEditProperties(dwg));
		Assert.False(handler.CanEditProperties(Path.Combine(dir, "a.ipt")));

		PropertyUpdateExtensionHandlerRecord rev = Record(new[] { Def("TITLE", "REV") }, "B");
		PropertyUpdateExtensionHandlerRecord title = Record(new[] { Def(PropertyUpdateExtensionHandler.SUMMARY_PROPERTY_SET, "Title"), Def("{" + PropertyUpdateExtensionHandler.CUSTOM_PROPERTY_SET + "}", "Project") }, "Pump house");
		// The mistake the handler checks for: a title block attribute the drawing doesn't have.
		PropertyUpdateExtensionHandlerRecord missing = Record(new[] { Def("TITLE", "CHECKED") }, "JS");
		handler.UpdateProperties(dwg, new[] { rev, title, missing }, true);

		Assert.True(rev.Success);
		Assert.True(title.Success);
		Assert.False(missing.Success);
		Assert.Equal("The drawing could not be saved.", missing.Reason);
		string[] lines = File.ReadAllLines(dwg);
		Assert.Contains("ATTRIB\tTITLE\tREV\tB", lines);
		Assert.Contains("SUMMARY\tTitle\tPump house", lines);
		Assert.Contains("CUSTOM\tProject\tPump house", lines);
		// The host still reads the drawing it wrote.
		Assert.Equal(2, ((IPrintHandler)Handlers.For("document.batchplot", dwg)[0]).Pages(new FileInfo(dwg)).Count);

		// A file that is no drawing fails every record with the open error.
		string bad = Path.Combine(dir, "Bad.dwg");
		File.WriteAllText(bad, "not a drawing");
		PropertyUpdateExtensionHandlerRecord record = Record(new[] { Def("TITLE", "REV") }, "C");
		handler.UpdateProperties(bad, new[] { record }, true);
		Assert.False(record.Success);
		Assert.Equal("The drawing could not be opened.", record.Reason);
	}

	[Fact]
	public void Batch_plot_lists_a_drawings_layouts_and_plots_one_through_the_host()
	{
		string dir = Handlers.NewFolder();
		Environment.SetEnvironmentVariable("ACAD_PLOT_DIR", Path.Combine(dir, "plots"));
		string dwg = Handlers.Drawing(Path.Combine(dir, "Plan.dwg"));
		IPrintHandler handler = Assert.IsType<AutocadPrintHandler>(Handlers.For("document.batchplot", dwg)[0]);
		Assert.Equal(typeof(DefaultPlotPreviewProvider), handler.GetPlotPreviewProvider(null));

		List<Page> pages = handler.Pages(new FileInfo(dwg));
		Assert.Equal(new[] { "Layout1", "Model" }, pages.Select(p => p.Sheet).OrderBy(s => s).ToArray());
		Page layout = pages.Single(p => p.Sheet == "Layout1");
		layout.Device = "Plotter";
		layout.Setup.Scale = PageSetup.SetupScale.Scale1_50;
		layout.Copies = 2;
		handler.Print(layout);
		((IDisposable)handler).Dispose();

		string plot = File.ReadAllText(Path.Combine(dir, "plots", "Plan-Layout1.plt"));
		Assert.Contains("device=Plotter", plot);
		Assert.Contains("scale=ac1_50", plot);
		Assert.Contains("copies=2", plot);
		// With a stamp, a stamped copy of the drawing is plotted; the source stays as it was.
		string before = File.ReadAllText(dwg);
		Page stamped = handler.Pages(new FileInfo(dwg)).Single(p => p.Sheet == "Layout1");
		stamped.Stamp.Enabled = true;
		stamped.Location = "$/Plans";
		stamped.Device = "Plotter";
		handler.Print(stamped);
		((IDisposable)handler).Dispose();
		Assert.Equal(before, File.ReadAllText(dwg));
		Assert.Single(Directory.GetFiles(Path.Combine(dir, "plots"), "*Layout1.plt").Where(f => Path.GetFileName(f) != "Plan-Layout1.plt"));
		// A file that is no drawing gives the handler's own message.
		File.WriteAllText(Path.Combine(dir, "Bad.dwg"), "text");
		Exception ex = Assert.ThrowsAny<Exception>(() => handler.Pages(new FileInfo(Path.Combine(dir, "Bad.dwg"))));
		Assert.Equal("The file is not a valid drawing.", ex.Message);
	}

	[Fact]
	public void The_view_launcher_takes_its_not_installed_path_and_still_writes_its_settings()
	{
		string dir = Handlers.NewFolder();
		string ipt = Path.Combine(dir, "Shaft.ipt");
		File.WriteAllText(ipt, "part");
		// Every file type falls to the viewer launcher of 013 when its own handler has none first.
		object[] handlers = Handlers.For("document.viewlauncher", Path.Combine(dir, "notes.txt"));
		IViewLauncherExtensionHandler launcher = Assert.IsType<Connectivity.Explorer.ExtensionHandlerCimmetry.ViewLauncherExtHandler>(handlers[0]);
		Assert.Equal("", launcher.GetViewFileRestriction(ipt));

		List<string> messages = Handlers.RunAnsweringMessages(() => launcher.LaunchViewer(ipt, new Hashtable { { "XREFPATH", "/work/xrefs" } }));
		Assert.Equal(new[] { "The viewer is not installed on this computer." }, messages);
		Assert.Equal(new[] { "[Disable]", "SystemTray=1", "[Options]", "XREFPATHS=/work/xrefs" }, File.ReadAllLines(Path.Combine(dir, "avwin.ini")));
		// A file that isn't there is the mistake it checks for.
		Assert.ThrowsAny<Exception>(() => launcher.LaunchViewer(Path.Combine(dir, "gone.ipt"), null));
	}

	private static PropertyUpdateExtensionHandlerRecord Record(Connectivity.Services.Document.File.Property.Definition[] defs, string value)
	{
		return new PropertyUpdateExtensionHandlerRecord(defs, value);
	}

	private static long m_nextId = 1;

	/// <summary>A property definition as the server hands it (its constructor is the client library's own).</summary>
	private static Connectivity.Services.Document.File.Property.Definition Def(string set, string id)
	{
		PropDef state = new PropDef { Id = m_nextId++, PropId = id, SetId = set, DispName = id, SysName = id, Typ = "nvarchar" };
		return (Connectivity.Services.Document.File.Property.Definition)Activator.CreateInstance(typeof(Connectivity.Services.Document.File.Property.Definition),
			System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic, null, new object[] { state }, null);
	}
}

public class StartTests
{
	[Fact]
	public void The_client_start_registers_the_drawing_and_viewer_handlers()
	{
		Handlers.Start();
		Assert.Empty(Handlers.StartMessages);
		Assert.Contains(Handlers.Start().ExtensionHandlers, h => h is Connectivity.Explorer.ExtensionHandlerAutocad.AutocadExtHandler);
		Assert.Contains(Handlers.Start().ExtensionHandlers, h => h is Connectivity.Explorer.ExtensionHandlerCimmetry.CimmetryExtHandler);
	}

	[Fact]
	public void A_drawings_own_handler_comes_first_then_the_others_that_answer()
	{
		object[] forDwg = Handlers.For("document.viewlauncher", "/work/Plan.DWG");
		Assert.IsType<Connectivity.Explorer.ExtensionHandlerAutocad.ViewLauncherExtHandler>(forDwg[0]);
		// The 3D host's handler is asked for drawings too (it writes .dwg files of its own).
		Assert.IsType<Connectivity.Explorer.ExtensionHandlerInventor.ViewLauncherExtHandler>(forDwg[1]);
		Assert.IsType<Connectivity.Explorer.ExtensionHandlerCimmetry.ViewLauncherExtHandler>(forDwg[2]);
		// The drawing handler is not asked for other files; a command nobody has gives nothing.
		Assert.DoesNotContain(Handlers.For("document.viewlauncher", "/work/notes.txt"), h => h is Connectivity.Explorer.ExtensionHandlerAutocad.ViewLauncherExtHandler);
		Assert.Empty(Handlers.For("document.unknown", "/work/Plan.dwg"));
	}
}
