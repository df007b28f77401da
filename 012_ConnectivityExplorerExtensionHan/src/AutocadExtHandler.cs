/*
 * Maps command names from the explorer to handler objects for drawing files, building a new
 * handler on every call. Unknown commands return null, and so does any command whose handler
 * constructor throws. Default handling is passed on to a DefaultExtHandler.
 */
using System;
using Connectivity.Explorer.Document;
using Connectivity.Explorer.Framework;

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
	public class AutocadExtHandler : IExtHandler
	{
		public AutocadExtHandler()
		{
			DwgDatabase.InitializeDbx();
		}

		public object GetDefaultCommandHandler(string command)
		{
			// A new default handler is built on each call, so nothing is kept between calls.
			IExtHandler defaultExtHandler = new DefaultExtHandler();
			return defaultExtHandler.GetDefaultCommandHandler(command);
		}

		/// <summary>
		/// filename and fileClass are not read. The choice rests only on the exact, case-sensitive
		/// command string, so "Document.Edit" returns null.
		/// </summary>
		public object GetCommandHandler(string command, string filename, string fileClass)
		{
			object handler;
			try
			{
				switch (command)
				{
					case "document.batchplot":
						handler = new AutocadPrintHandler();
						break;
					case "document.edit":
						handler = new EditExtensionHandler();
						break;
					case "document.copy":
						handler = new CopyExtensionHandler();
						break;
					case "document.rename":
						handler = new RenameExtensionHandler();
						break;
					case "document.move":
						handler = new MoveExtensionHandler();
						break;
					case "document.view":
						handler = new ViewExtensionHandler();
						break;
					case "document.viewlauncher":
						handler = new ViewLauncherExtHandler();
						break;
					case "document.bombuilder":
						handler = new BomBuilderExtensionHandler();
						break;
					case "document.commandvalidator":
						handler = new CommandValidatorExtensionHandler();
						break;
					case "document.replace":
						handler = new ReplaceExtensionHandler();
						break;
					case "document.propertyupdate":
						handler = new PropertyUpdateExtensionHandler();
						break;
					default:
						handler = null;
						break;
				}
			}
			catch (Exception)
			{
				handler = null;
			}
			return handler;
		}
	}
}
