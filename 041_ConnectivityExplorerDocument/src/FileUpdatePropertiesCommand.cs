using System;
using System.Collections;
using Connectivity.Common;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Explorer.Document
{
	/// <summary>
	/// File command: writes the server's property values into the local copy of the selected file,
	/// checked out to this computer, through its file type's property handler
	/// ("document.propertyupdate"): each property group with a value for the file's version is
	/// written to the file properties the group maps; the handler's outcome of each is shown. Off
	/// where the handler can't edit the file's properties.
	/// </summary>
	public class FileUpdatePropertiesCommand : FileHandlerCommand<IPropertyUpdateExtensionHandler>
	{
		public FileUpdatePropertiesCommand() : base("document.propertyupdate")
		{
		}

		protected override IPropertyUpdateExtensionHandler Handler(FileVersion fileVersion)
		{
			if (fileVersion == null || !fileVersion.File.CheckedOut || !string.Equals(fileVersion.File.CheckedOutMachine, Environment.MachineName, StringComparison.OrdinalIgnoreCase))
				return null;
			IPropertyUpdateExtensionHandler handler = base.Handler(fileVersion);
			return handler != null && handler.CanEditProperties(fileVersion.Name) ? handler : null;
		}

		protected override void Execute(ExplorerCommandContext context, FileVersion fileVersion, IPropertyUpdateExtensionHandler handler)
		{
			ArrayList records = new ArrayList();
			ArrayList names = new ArrayList();
			foreach (File.Property.Group group in DocumentServices.Service.FileServices.GetAllPropertyGroups())
			{
				// The server's group -1 is no group: it gathers the definitions of none.
				if (group.State != File.Property.Definition.StateEnum.InUse || group.IsDefaultGroup)
					continue;
				// The group's value: that of its first file property (in the group's order) the server holds one of.
				Hashtable values = new Hashtable();
				foreach (File.Property.Item item in Files.GetProperties(new long[] { fileVersion.Id }, group.BuildPropertyDefinitionIds()))
					values[item.PropertyDefinitionId] = item.Value;
				foreach (File.Property.Definition definition in group.Children)
				{
					if (values[definition.Id] == null)
						continue;
					records.Add(new PropertyUpdateExtensionHandlerRecord((File.Property.Definition[])group.Children.ToArray(typeof(File.Property.Definition)), values[definition.Id]));
					names.Add(group.DisplayName);
					break;
				}
			}
			ArrayList lines = new ArrayList();
			try
			{
				handler.UpdateProperties(FileOperation.LocalPath(fileVersion.File.ParentFolders[0], fileVersion.Name),
					(PropertyUpdateExtensionHandlerRecord[])records.ToArray(typeof(PropertyUpdateExtensionHandlerRecord)), true);
				for (int i = 0; i < records.Count; i++)
				{
					PropertyUpdateExtensionHandlerRecord record = (PropertyUpdateExtensionHandlerRecord)records[i];
					lines.Add(names[i] + ": " + (record.Success ? "written" : record.Reason));
				}
			}
			catch (Exception ex)
			{
				lines.Add(ExplorerApp.ExceptionParser.GetMessage(ex));
			}
			if (lines.Count == 0)
				lines.Add("No property group holds a value for " + fileVersion.Name + ".");
			CommonMessageBox.Show(string.Join("\n", (string[])lines.ToArray(typeof(string))), "Update Properties");
			FileGetDependencies.Publish(context, null);
		}
	}
}
