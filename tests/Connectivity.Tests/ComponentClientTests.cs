/*
 * Exercises the component service proxy against the Vault shared by the Vault collection: BOM and
 * where-used trees, component properties, search by value and by name, associated file paths and
 * the extraction template folder. The constructor runs for every test, but adds the Components
 * folder, Pin.ipt and Frame.iam only the first time it sees a given Vault, keeping them in static
 * fields for later tests. Frame.iam references the pin's file version and carries the BOM from
 * Bom.Frame, which is where the Pin component and its PN-7 value come from.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Connectivity.Proxies.Component.ComponentServiceProxy;
using Connectivity.Proxies.Utils;
using Connectivity.Services.Component;
using Xunit;
using DocFile = Connectivity.Services.Document.File;
using Folder = Connectivity.Services.Document.Folder;

namespace Connectivity.Tests
{
	// The component client against the stand-in component service, which reads the BOMs and
	// properties the document service holds.
	[Collection("Vault")]
	public class ComponentClientTests
	{
		readonly Vault m_vault;
		readonly Components m_components;
		static Vault s_vault;
		static DocFile m_pin;
		static DocFile m_frame;

		public ComponentClientTests(Vault vault)
		{
			m_vault = vault;
			// A new Service on the vault's context; every test uses its ComponentServices proxy.
			m_components = new Service(vault.Context).ComponentServices;
			// Setup runs once per Vault instance: a later constructor with the same vault returns
			// here and reuses the static files.
			if (s_vault == vault)
				return;
			s_vault = vault;
			Folder folder = vault.NewFolder("Components");
			m_pin = vault.AddFile(folder, "Pin.ipt", "pin");
			m_frame = vault.AddFile(folder, "Frame.iam", "frame", new long[] { m_pin.FileVersion.Id }, Bom.Frame(m_pin.FileVersion.Id));
		}

		Component Pin()
		{
			// The pin as a component of the frame's version, picked by name from the frame and its
			// parts.
			return m_components.GetComponentListByFileVersionIds(new long[] { m_frame.FileVersion.Id }).Cast<Component>().Single(c => c.Name == "Pin");
		}

		[Fact]
		public void The_BOM_of_a_file_is_its_component_tree_with_referenced_files_as_components()
		{
			Component frame = Assert.Single(m_components.GetComponentBOMByFileVersionIds(new long[] { m_frame.FileVersion.Id }).Cast<Component>());
			Assert.Equal("Frame", frame.Name);
			Assert.Equal(Component.ComponentType.Assembly, frame.Type);
			// Two instances in the BOM still give a single Pin child.
			Component pin = Assert.Single(frame.Children.Cast<Component>());
			Assert.Equal("Pin", pin.Name);
			Assert.Equal(Component.ComponentType.Part, pin.Type);
			Assert.Equal(m_pin.FileVersion.Id, pin.FileVersionId);
			// The flat list for the frame's version has two components, the frame and the pin.
			Assert.Equal(2, m_components.GetComponentListByFileVersionIds(new long[] { m_frame.FileVersion.Id }).Count);

			// Where-used from the pin's id leads back up to the frame.
			Component whereUsed = Assert.Single(m_components.GetComponentBOMByComponentIds(new long[] { pin.Id }, CompBOMViewOptions.kForWhereUsed).Cast<Component>());
			Assert.Equal("Frame", whereUsed.Name);
		}

		[Fact]
		public void Properties_definitions_and_search_by_value()
		{
			Component pin = Pin();
			ArrayList definitions = m_components.GetAllComponentPropertyDefinitions();
			Assert.NotEmpty(definitions);
			Component.Property.Item[] values = m_components.GetComponentProperties(new long[] { pin.Id }, new long[0]).Cast<Component.Property.Item>().ToArray();
			// The vault's property from the BOM, beside the component's own (name, type, ...).
			Component.Property.Item value = Assert.Single(values, v => v.PropertyDefinitionId > 0);
			// PN-7 is the Part Number attribute that Bom.Frame gives component 2, the pin.
			Assert.Equal("PN-7", value.Value);
			// The pin's own values include its name.
			Assert.Contains(values, v => "Pin".Equals(v.Value));

			Component.SearchCondition condition = new Component.SearchCondition();
			condition.SearchText = "PN-7";
			condition.PropSearchType = Component.SearchCondition.PropertySearchType.AllProperties;
			Assert.Contains(m_components.FindComponentsBySearchConditions(new[] { condition }, true).Cast<Component>(), c => c.Id == pin.Id);
			long[] hits;
			m_components.FindComponentsAndBOMBySearchConditionsAndFileIds(new[] { condition }, true, new long[] { m_frame.FileVersion.Id },
				CompBOMViewOptions.kInclAllChildren, out hits);
			// Limited to the frame's file version, the only matching component id returned is the
			// pin's.
			Assert.Equal(new[] { pin.Id }, hits);
		}

		[Fact]
		public void Search_by_name_files_and_the_template_folder()
		{
			Component pin = Pin();
			Component.SearchCondition condition = new Component.SearchCondition();
			condition.SearchText = "Pin";
			condition.PropSearchType = Component.SearchCondition.PropertySearchType.AllProperties;
			// An AllProperties search matches the name as well.
			Assert.Contains(m_components.FindComponentsBySearchConditions(new[] { condition }, true).Cast<Component>(), c => c.Id == pin.Id);
			long[] hits;
			m_components.FindComponentsAndBOMBySearchConditionsAndFileIds(new[] { condition }, true, new long[] { m_frame.FileVersion.Id },
				CompBOMViewOptions.kInclAllChildren, out hits);
			Assert.Equal(new[] { pin.Id }, hits);

			List<FilePath>[] paths = m_components.GetAssociatedFilePathsByComponents(new ArrayList { pin }, ComponentAssociationRelationEnum.AssociatedComponent, false, false);
			// The pin's single associated path, in the first list, is the file added under
			// $/Components.
			Assert.Equal("$/Components/Pin.ipt", Assert.Single(paths[0]).Path);

			Folder folder = m_vault.NewFolder("Templates");
			// Sets the template folder to a new folder and reads it back by id.
			m_components.SetExtractionTemplateFolder(folder.Id);
			Assert.Equal(folder.Id, m_components.GetExtractionTemplateFolder().Id);
		}
	}
}
