/*
 * Writes server property values into a drawing file, one record at a time. UpdateProperties opens
 * the drawing once, routes each property definition through UpdateProperty by its property set id,
 * then saves and closes. Each record's Success and Reason come from its definitions' results,
 * corrected afterwards if opening or saving fails. SupportsPropertyCreation and CanEditProperties
 * both gate on the .dwg extension.
 */
using System;
using System.IO;
using Connectivity.Explorer.Document;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
	/// <summary>
	/// Writes server properties into a drawing: summary properties, custom properties, header
	/// values, or the attribute of a title block (the property set names the block).
	/// </summary>
	public class PropertyUpdateExtensionHandler : IPropertyUpdateExtensionHandler
	{
		public const string SUMMARY_PROPERTY_SET = "F29F85E0-4FF9-1068-AB91-08002B27B3D9";
		public const string CUSTOM_PROPERTY_SET = "D5CDD505-2E9C-101B-9397-08002B2CF9AE";
		public const string HEADER_PROPERTY_SET = "DwgHeader";

		public PropertyUpdateExtensionHandler()
		{
		}

		public bool SupportsPropertyCreation(string extension)
		{
			// A dummy name is prefixed so that a bare extension such as ".dwg" is checked as the
			// file name "x.dwg".
			return Connectivity.Common.Utils.Path.HasExtension("x" + extension, ".dwg");
		}

		/// <summary>Sets each record's Success (and Reason when it fails); the drawing is saved once at the end.</summary>
		public void UpdateProperties(string fullPath, PropertyUpdateExtensionHandlerRecord[] records, bool designDoc)
		{
			// If opening fails, every record fails with the exception message and nothing is
			// written or saved.
			DwgDatabase db;
			try
			{
				db = new DwgDatabase(fullPath, FileShare.ReadWrite);
			}
			catch (Exception ex)
			{
				foreach (PropertyUpdateExtensionHandlerRecord record in records)
				{
					record.Success = false;
					record.Reason = ex.Message;
				}
				return;
			}
			try
			{
				foreach (PropertyUpdateExtensionHandlerRecord record in records)
				{
					bool success = false;
					// A null new value is written as an empty string.
					string value = record.NewValue == null ? string.Empty : record.NewValue.ToString();
					foreach (File.Property.Definition propDef in record.PropDefs)
					{
						// A definition already marked as set still counts as a success and is not
						// written again.
						if (record.GetPropValueSet(propDef))
						{
							success = true;
							continue;
						}
						bool set = UpdateProperty(db, propDef, value);
						record.SetPropValueSet(propDef, set);
						// A record succeeds when any one of its definitions is set. For example,
						// with three definitions where only the second one is written, success
						// ends up true.
						success |= set;
					}
					record.Success = success;
					record.Reason = success ? string.Empty : Utilities.ResourceUtil.GetString("acadFileSaveError");
				}
				try
				{
					db.Save(false);
				}
				catch (Exception ex)
				{
					// A failed save turns each record that had succeeded into a failure carrying
					// the save error. Records that had already failed keep their own reason.
					foreach (PropertyUpdateExtensionHandlerRecord record in records)
					{
						if (record.Success)
						{
							record.Success = false;
							record.Reason = ex.Message;
						}
					}
				}
			}
			finally
			{
				db.Close();
			}
		}

		private static bool UpdateProperty(DwgDatabase db, File.Property.Definition propDef, string value)
		{
			// Braces are stripped and the comparisons ignore case, so a braced lowercase id
			// matches the bare constant. A null id becomes empty and falls through to the last
			// branch.
			string set = (propDef.PropertySetId ?? string.Empty).Trim('{', '}');
			if (string.Compare(set, SUMMARY_PROPERTY_SET, true) == 0)
				return db.UpdateSummaryProperty(propDef.PropertyIdentifier, value);
			if (string.Compare(set, CUSTOM_PROPERTY_SET, true) == 0)
				return db.UpdateCustomProperty(propDef.PropertyIdentifier, value);
			if (string.Compare(set, HEADER_PROPERTY_SET, true) == 0)
				return db.UpdateDwgHeaderProperty(propDef.PropertyIdentifier, value);
			// Any other set id is passed on as the set name to the database's general update.
			return db.UpdateProperty(set, propDef.PropertyIdentifier, value, false);
		}

		public bool CanEditProperties(string fileName)
		{
			return Connectivity.Common.Utils.Path.HasExtension(fileName, ".dwg");
		}

		/// <summary>Drawings keep no property that must equal another.</summary>
		public bool IsEquivelanceProperty(File.Property.Definition propDef)
		{
			return false;
		}
	}
}
