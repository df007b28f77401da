/*
 * Asks the client for the 3D CAD host's handlers on model files written to a new local folder and
 * drives them directly. The property update handler writes values to a part, and the host keeps
 * them in an XML file beside it with the .props suffix, which PropertyValue reads back. The batch
 * plot handler reads the sheets of a drawing. Def builds server-style property definitions through
 * a non-public constructor, numbering each one from a shared counter.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Connectivity.Common.BatchPlot;
using System.Xml;
using Connectivity.Explorer.Document;
using Connectivity.Proxies.Document.DocumentServiceProxy;
using Xunit;
using File = System.IO.File;

// Jobs of the 3D CAD host's handler on local model files, through ExtHandlerManager as the client asks for the handler.
public class InventorJobTests
{
	[Fact]
	public void Property_write_back_updates_the_part_number_and_adds_a_custom_property_to_a_part()
	{
		string dir = Handlers.NewFolder();
		string ipt = Path.Combine(dir, "Shaft.ipt");
		File.WriteAllText(ipt, "<Model RevisionId=\"{7D1A0E52-1C9B-4B4E-9E1E-5C2E8F0A0B01}\" />");
		// Handlers come back in the client's order, and the host's own handler is expected first.
		object[] handlers = Handlers.For("document.propertyupdate", ipt);
		IPropertyUpdateExtensionHandler handler = Assert.IsType<Connectivity.Explorer.ExtensionHandlerInventor.PropertyUpdateExtensionHandler>(handlers[0]);
		Assert.True(handler.CanEditProperties(ipt));

		// The set id goes in without braces, while the .props file is searched with braces, so the
		// handler must write the braced form.
		PropertyUpdateExtensionHandlerRecord partNumber = Record(Def("32853F0F-3444-11D1-9E93-0060B03C1CA6", "5"), "SH-100");
		PropertyUpdateExtensionHandlerRecord project = Record(Def("D5CDD505-2E9C-101B-9397-08002B2CF9AE", "Project"), "Pump house");
		handler.UpdateProperties(ipt, new[] { partNumber, project }, true);

		// Reason is passed as the assertion message, so a failure shows the handler's explanation.
		Assert.True(partNumber.Success, partNumber.Reason);
		Assert.True(project.Success, project.Reason);
		// The host keeps the values with the part; a second write-back reads them back and changes one.
		Assert.Equal("SH-100", PropertyValue(ipt, "{32853F0F-3444-11D1-9E93-0060B03C1CA6}", "5"));
		Assert.Equal("Pump house", PropertyValue(ipt, "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}", "Project"));
		// A fresh definition with a new Id but the same set and name, which must overwrite the
		// earlier value.
		PropertyUpdateExtensionHandlerRecord again = Record(Def("D5CDD505-2E9C-101B-9397-08002B2CF9AE", "Project"), "Boiler room");
		handler.UpdateProperties(ipt, new[] { again }, true);
		Assert.True(again.Success, again.Reason);
		Assert.Equal("Boiler room", PropertyValue(ipt, "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}", "Project"));
		// The second write-back named only the project property, so the part number must be
		// unchanged.
		Assert.Equal("SH-100", PropertyValue(ipt, "{32853F0F-3444-11D1-9E93-0060B03C1CA6}", "5"));
	}

	[Fact]
	public void Batch_plot_lists_a_drawings_sheets_with_their_sizes_and_orientation()
	{
		string dir = Handlers.NewFolder();
		string idw = Path.Combine(dir, "Frame.idw");
		// Sheet sizes are given in centimetres, one landscape and one portrait.
		File.WriteAllText(idw, "<Model><Sheet Name=\"Sheet:1\" Width=\"29.7\" Height=\"21\" Orientation=\"Landscape\" />"
			+ "<Sheet Name=\"Sheet:2\" Width=\"21\" Height=\"29.7\" Orientation=\"Portrait\" /></Model>");
		IPrintHandler handler = Assert.IsType<Connectivity.Explorer.ExtensionHandlerInventor.InventorDrawingPrintHandler>(Handlers.For("document.batchplot", idw)[0]);

		List<Page> pages = handler.Pages(new FileInfo(idw));
		Assert.Equal(new[] { "Sheet:1", "Sheet:2" }, pages.Select(p => p.Sheet).ToArray());
		// Centimetres become hundredths of an inch.
		Assert.Equal(1169, (int)Math.Round(pages[0].Size.Width));
		// Sheet:1 height is 21 cm / 2.54 = 8.27 in, which rounds to 827.
		Assert.Equal(827, (int)Math.Round(pages[0].Size.Height));
		Assert.Equal(PageSetup.SetupOrientation.Landscape, pages[0].Setup.Orientation);
		Assert.Equal(PageSetup.SetupOrientation.Portrait, pages[1].Setup.Orientation);
	}

	/// <summary>A value the host stand-in keeps beside the model (by property id, or name for added ones).</summary>
	private static string PropertyValue(string model, string setId, string idOrName)
	{
		// Load throws if the handler wrote no .props file beside the model.
		XmlDocument xml = new XmlDocument();
		xml.Load(model + ".props");
		// Returns the value of the first Property matching by Id or Name inside a PropertySet
		// whose Id matches, or null if none does.
		foreach (XmlElement set in xml.DocumentElement.GetElementsByTagName("PropertySet"))
			if (set.GetAttribute("Id") == setId)
				foreach (XmlElement p in set.GetElementsByTagName("Property"))
					if (p.GetAttribute("Id") == idOrName || p.GetAttribute("Name") == idOrName)
						return p.GetAttribute("Value");
		return null;
	}

	private static PropertyUpdateExtensionHandlerRecord Record(Connectivity.Services.Document.File.Property.Definition def, string value)
	{
		// Each record carries one definition here, so a write-back targets one property per value.
		return new PropertyUpdateExtensionHandlerRecord(new[] { def }, value);
	}

	/// <summary>
	/// Static, so ids keep rising across every call in the class, starting from 100.
	/// </summary>
	private static long m_nextId = 100;

	private static Connectivity.Services.Document.File.Property.Definition Def(string set, string id)
	{
		// The property id serves as display and system name too, and every definition is typed as
		// a string.
		PropDef state = new PropDef { Id = m_nextId++, PropId = id, SetId = set, DispName = id, SysName = id, Typ = "nvarchar" };
		// The Definition constructor that takes this state is non-public, so it is reached through
		// reflection.
		return (Connectivity.Services.Document.File.Property.Definition)Activator.CreateInstance(typeof(Connectivity.Services.Document.File.Property.Definition),
			System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic, null, new object[] { state }, null);
	}
}
