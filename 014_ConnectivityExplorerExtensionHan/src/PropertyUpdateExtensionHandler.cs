using System;
using System.IO;

using Connectivity.Explorer.Document;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
	/// <summary>
	///  This class handles the PropertyUpdateExtension Handler interface
	///  for COI

	/// </summary>
	public class PropertyUpdateExtensionHandler:IPropertyUpdateExtensionHandler
    {
        #region public methods

        public PropertyUpdateExtensionHandler()
		{
		}


        public bool SupportsPropertyCreation(string extension)
        {
            return true;
        }

        /// <summary>
        /// This method will open the specified file/document in <strong>fullPath</strong>
        /// and set the properties for a specified array of records.
        /// Each record has information about the values and validity status of the
        /// operation.
        /// </summary>
        /// <param name="fullPath">The path and filename for the file to work with</param>
        /// <param name="records">An array of Records(PropertyUpdateExtensionHandlerRecord)
        /// each of which has the property definition and the value to set the property to.
        /// </param>
        /// <param name="bDesignDoc"></param>
        /// <remarks>The handler MUST set the  'Success' flag on each record
        /// when it returns. i.e. records[0].Success = <strong>true</strong> or
        /// <strong>false</strong> and format a suitable message to be
        /// displayed to the user specifying why if the Set operation failed.
        /// </remarks>
        public void UpdateProperties(string fullPath,
                                    PropertyUpdateExtensionHandlerRecord[] records,
                                    bool bDesignDoc)
        {
            // The all-properties pre-scan is done only for Inventor DWG files in design documents.
            bool bGetSafeName = bDesignDoc && FixReferenceUtils.IsInventorDWG(fullPath);
            using (Apprentice apprentice = new Apprentice())
            {
                apprentice.OpenDoc(fullPath);

                // Try to update every property in each record.
                // Stop if the file is readonly or otherwise unwritable.
                foreach (PropertyUpdateExtensionHandlerRecord record in records)
                {
                    bool successfulUpdate = false;

                    // To ensure the full update string is copied, check
                    // all properties in the record.  If no successful
                    // updates are done, keep trying.
                    bool oneOrMorePropertiesValid = false;
                    // Whether any property already succeeded is passed to UpdateProperty as a
                    // flag, so a DWG is handled differently once one property of the record is
                    // set.
                    if (bGetSafeName)
                    {
                        foreach (File.Property.Definition propDef in record.PropDefs)
                        {
                            if (record.GetPropValueSet(propDef))
                                oneOrMorePropertiesValid = true;
                        }
                    }

                    foreach (File.Property.Definition propDef in record.PropDefs)
                    {
                        // Properties that already succeeded on an earlier call are skipped and
                        // count as success, so a retry does not write them again.
                        if (record.GetPropValueSet(propDef))
                        {
                            successfulUpdate = true;
                            continue;
                        }

                        // Otherwise, try to set each property.
                        string failureReason = string.Empty;
                        Apprentice.UpdatePropertyResult ret = 
                            apprentice.UpdateProperty(propDef, record.NewValue, 
                                                        oneOrMorePropertiesValid, out failureReason);

                        // Remember which properties have been set.
                        record.SetPropValueSet(propDef, ret == Apprentice.UpdatePropertyResult.SUCCESS);

                        // Stop if at least one was successful, no point in traveling
                        // through the remaining devil insert messages.
                        if (!successfulUpdate)
                        {
                            record.Reason = failureReason;

                            // If file is readonly, stop trying
                            // to set other properties.
                            if (ret == Apprentice.UpdatePropertyResult.READONLY)
                                break;

                            // There is a custom which exactly matched; set success and
                            // the reason back to empty.
                            if (ret == Apprentice.UpdatePropertyResult.SUCCESS)
                            {
                                record.Reason = string.Empty;
                                successfulUpdate = true;
                                if (bGetSafeName)
                                    oneOrMorePropertiesValid = true;
                            }
                        }
                    }

                    record.Success = successfulUpdate;
                }

                // Save document.
                try
                {
                    // Property values are written to the file only here. If this throws, every
                    // record marked successful is marked failed with the save error, so no record
                    // claims a value that was not written.
                    apprentice.FlushDocProperties();
                }
                catch (Exception e)
                {
                    // Something's wrong with file, so set each
                    // update to false.
                    foreach (PropertyUpdateExtensionHandlerRecord record in records)
                    {
                        if (record.Success)
                        {
                            record.Success = false;
                            record.Reason = Utilities.ResourceUtil.Format("propertyUpdateFailedToSaveFile", e.Message);
                        }
                    }
                }
                finally
                {
                    // Make sure Apprentice gets closed, in the event of an error.
                    apprentice.CloseDoc();
                }
            }
        }

        public bool CanEditProperties(string fileName)
        {
            FileInfo fileInfo = new FileInfo(fileName);
            string extension = fileInfo.Extension.ToLower();
            switch (extension)
            {
                case ".ipt":
                case ".iam":
                case ".ipn":
                case ".idw":
                case ".dwg": 
                    return true;
            }

            return false;
        }

        // All Inventor Title Block Properties need to be equivalent.
        public bool IsEquivelanceProperty(File.Property.Definition propDef)
        {
            return ( string.Compare(propDef.PropertySetId, "32853F0F-3444-11D1-9E93-0060B03C1CA6", true)  == 0 &&
                    string.Compare(propDef.PropertyIdentifier, "Part Number", true) == 0 &&
                    propDef.DataType == "nvarchar");
        }
        #endregion
    }
}
