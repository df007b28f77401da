/*
 * Signs in, creates a local folder and a vault folder that share a time stamp, and adds a part
 * file. It then adds an assembly that depends on the part's version and carries a BOM. Next it
 * reads the components back as a structure, a list, a where-used view, properties, search results
 * and associated file paths, and it sets the extraction template folder. Finally it signs out.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Connectivity.Proxies.Component.ComponentServiceProxy;
using Connectivity.Proxies.Security;
using Connectivity.Proxies.Utils;
using Connectivity.Services.Component;
using Doc = Connectivity.Services.Document;
using DocProxy = Connectivity.Proxies.Document.DocumentServiceProxy;

// The component client (019) against the running server and a vault on it: an assembly file with a
// BOM is checked in through 020, then its components are read through the component service.
//   mono ComponentClientExample.exe [host:port] [vault] [user] [password]
class Program
{
	static int Main(string[] args)
	{
		string host = args.Length > 0 ? args[0] : "127.0.0.1:8280";
		string vault = args.Length > 1 ? args[1] : "Vault";
		// Missing arguments fall back to Administrator with an empty password.
		SecurityContext context = SecurityServiceMethods.SignIn(host, args.Length > 2 ? args[2] : "Administrator", args.Length > 3 ? args[3] : "", vault);
		Doc.Service<Doc.Purge.Restriction> documents = new Doc.Service<Doc.Purge.Restriction>(context);
		Components components = new Service(context).ComponentServices;

		// An assembly (Frame) using two of a part (Pin) that is a file of its own.
		string stamp = DateTime.Now.ToString("HHmmss");
		// The HHmmss stamp also suffixes the vault folder, so repeated runs use separate folders.
		string local = Path.Combine(Path.GetTempPath(), "ComponentClientExample" + stamp);
		Directory.CreateDirectory(local);
		Doc.Folder folder = documents.FolderServices.AddFolder(documents.FolderServices.GetRootFolder(), "Components" + stamp, false);
		Doc.File pin = documents.FolderServices.AddFile(folder, Write(local, "Pin.ipt"), "pin", null, null, null, null, null, DocProxy.FileClassification.None, false);
		// The frame gets one dependency, on the pin's file version, and a one-element string array
		// alongside it, so the two arrays have the same length.
		Doc.File frame = documents.FolderServices.AddFile(folder, Write(local, "Frame.iam"), "frame", new long[] { pin.FileVersion.Id }, new string[1], null, null,
			FrameBom(pin.FileVersion.Id), DocProxy.FileClassification.None, false);

		// Structure.
		foreach (Component root in components.GetComponentBOMByFileVersionIds(new long[] { frame.FileVersion.Id }))
			Print(root, "");
		ArrayList list = components.GetComponentListByFileVersionIds(new long[] { frame.FileVersion.Id });
		Console.WriteLine("Components: " + list.Count);
		Component pinComponent = null;
		foreach (Component each in list)
			if (each.Name == "Pin")
				pinComponent = each;
		// Starts from the pin and asks for its where-used view, so its parents are printed.
		foreach (Component root in components.GetComponentBOMByComponentIds(new long[] { pinComponent.Id }, CompBOMViewOptions.kForWhereUsed))
			Print(root, "where used: ");

		// Properties and definitions.
		try
		{
			ArrayList definitions = components.GetAllComponentPropertyDefinitions();
			Console.WriteLine("Property definitions: " + definitions.Count + " (extended: " + components.GetAllComponentPropertyDefinitionsExtended().Count + ")");
			foreach (Component.Property.Item each in components.GetComponentProperties(new long[] { pinComponent.Id }, new long[0]))
				Console.WriteLine("  " + pinComponent.Name + " property " + each.PropertyDefinitionId + " = " + each.Value);
			// The display name read before the rename is passed again on the second call, which
			// puts the name back.
			Component.Property.Definition first = (Component.Property.Definition)definitions[0];
			components.SetPropertyDefinitionDisplayName(first.Id, first.DisplayName + " (renamed)");
			components.SetPropertyDefinitionDisplayName(first.Id, first.DisplayName);
		}
		catch (System.Web.Services.Protocols.SoapException e)
		{
			// Only SOAP faults are caught here; the program prints the server's message and goes
			// on to the search.
			Console.WriteLine("Properties: the server answered " + e.Message);
		}

		// Search.
		Component.SearchCondition condition = new Component.SearchCondition();
		condition.SearchText = "Pin";
		condition.PropSearchType = Component.SearchCondition.PropertySearchType.AllProperties;
		Console.WriteLine("Found by name: " + components.FindComponentsBySearchConditions(new Component.SearchCondition[] { condition }, true).Count);
		long[] hits;
		// The ids found inside the frame's BOM come back through hits.
		components.FindComponentsAndBOMBySearchConditionsAndFileIds(new Component.SearchCondition[] { condition }, true,
			new long[] { frame.FileVersion.Id }, CompBOMViewOptions.kInclAllChildren, out hits);
		Console.WriteLine("Hits in the frame: " + hits.Length);

		// Files of the components.
		ArrayList both = new ArrayList(list);
		// The result holds one list of paths per component, in the same order as both, so index i
		// pairs them.
		List<FilePath>[] paths = components.GetAssociatedFilePathsByComponents(both, ComponentAssociationRelationEnum.Both, false, false);
		for (int i = 0; i < both.Count; i++)
			foreach (FilePath path in paths[i])
				Console.WriteLine("  " + both[i] + ": " + path.Path);

		// The extraction template folder.
		components.SetExtractionTemplateFolder(folder.Id);
		Console.WriteLine("Extraction template folder: " + components.GetExtractionTemplateFolder().FullName);
		SecurityServiceMethods.SignOut(context);
		return 0;
	}

	/// <summary>
	/// Recurses through Children and indents two more spaces at each level.
	/// </summary>
	static void Print(Component component, string indent)
	{
		Console.WriteLine(indent + component.Name + " (" + component.Type + ", file version " + component.FileVersionId + ")");
		foreach (Component child in component.Children)
			Print(child, indent + "  ");
	}

	static string Write(string dir, string name)
	{
		string path = Path.Combine(dir, name);
		// The file's content is its own name.
		File.WriteAllText(path, name);
		return path;
	}

	static Doc.BOMData FrameBom(long pinId)
	{
		Doc.BOMData bom = new Doc.BOMData();
		// Frame is component 1, with an xref of -1. Pin is component 2, and its xref is the pin
		// file's version id.
		bom.GetBom().CompArray = new DocProxy.BOMComp[] { Comp(1, "Frame", DocProxy.ComponentTypeEnum.Assembly, -1), Comp(2, "Pin", DocProxy.ComponentTypeEnum.Part, pinId) };
		bom.AddInstance(1, 2, 2);
		// Sets a text Part Number attribute with the value PN-7 on component 2, the pin.
		bom.AddComponentAttribute(2, "{32853F0F-3444-11D1-9E93-0060B03C1CA6}", "Part Number", "Part Number", "Part Number", DocProxy.PropertyTypeEnum.Text, "PN-7");
		bom.AddStructuredScheme(1);
		return bom;
	}

	static DocProxy.BOMComp Comp(long id, string name, DocProxy.ComponentTypeEnum type, long xref)
	{
		DocProxy.BOMComp comp = new DocProxy.BOMComp();
		comp.Id = id;
		comp.Name = name;
		// Each component gets a fresh Guid string on every run.
		comp.UniqueId = Guid.NewGuid().ToString();
		comp.CompTyp = type;
		comp.BaseUOM = "Each";
		comp.BaseQty = 1;
		comp.BOMStruct = DocProxy.BOMStructureEnum.Normal;
		// Frame passes -1, so its xref is Internal. Pin passes its version id, so its xref is
		// External when that id is above zero.
		comp.XRefTyp = xref > 0 ? DocProxy.XRefTypeEnum.External : DocProxy.XRefTypeEnum.Internal;
		comp.XRefId = xref;
		return comp;
	}
}
