/*
 * Service methods for file and component property definitions, property groups, property search
 * and content indexing; most check their arguments, throw coded exceptions and delegate to
 * data-access classes. IndexFileAndAddProperties first rewrites the on-disk filter configuration
 * when the server copy is newer, then indexes the file, drops properties containing control
 * characters, matches each one to a definition by GUID, ID and data type or creates one, and
 * stores the values. ReIndexProperties runs that routine over every file. The static
 * localFilterConfigDate records which server config timestamp this process last wrote to disk.
 */
using System;
using System.Xml;
using System.Collections;
using System.Diagnostics;
using Connectivity.Core;
using Connectivity.Core.Util;
using Connectivity.Core.Security;
using Connectivity.Core.Database;
using Connectivity.Core.Objects;
using Connectivity.Core.Replication;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Document.Util;
using Connectivity.Document.Objects;
using Connectivity.Indexing;
using Microsoft.Win32;
using System.IO;

namespace Connectivity.Document.Services
{
	/// <summary>
	/// Provides all property related service methods
	/// </summary>
	[Connectivity.Core.DataAccess.Service()]
	public class PropertyService : ContextBoundObject
	{
	    /// <summary>
	    /// Characters that make a file property unusable: every code below 32 except tab, line feed
	    /// and carriage return, so 29 in all, filled once by the static constructor.
	    /// </summary>
	    private static readonly char[] badControlChars;
        /// <summary>
        /// Decides whether exceptions caught while storing indexed properties are written to debug
        /// output; only the info level or higher enables it.
        /// </summary>
        private static readonly TraceSwitch indexTraceSwitch = new TraceSwitch("IndexerTraceSwitch", "IndexerTraceSwitch");
        /// <summary>
        /// Server filter-config date last written to disk by this process, shared by all instances.
        /// It starts at the same value _getServerFilterConfigDate returns when its lookup throws,
        /// so an unreadable server date alone does not trigger a sync.
        /// </summary>
        private static System.DateTime localFilterConfigDate = DateTime.MinValue.ToUniversalTime();

		/// <summary>
		/// Default constructor for ASPX.NET implementation
		/// </summary>
		public PropertyService()
		{

		}

        /// <summary>
        /// Runs once before the type is first used, so badControlChars is filled before any
        /// indexing call reads it.
        /// </summary>
        static PropertyService()
        {

            // Initialize the array of illegal control characters.
            ArrayList badControls = new ArrayList();
            for (int i = 0; i < 32; i++)
            {
                // Codes 9, 10 and 13 are kept as legal whitespace; for example i = 10 is skipped
                // while i = 11 is added.
                if (i != 9 && i != 10 && i != 13)
                {
                    badControls.Add(Convert.ToChar(i));
                }
            }
            // ToArray with typeof(char) yields a typed char[] that String.IndexOfAny accepts.
            badControlChars = (char[])badControls.ToArray(typeof(char));

        }

		#region property methods

        /// <summary>
        /// Gets all properties
        /// </summary>
        /// <param name="fileVersionIds"></param>
        /// <param name="propertyListIDs"></param>
        /// <returns></returns>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
        public ArrayList GetProperties(long[] fileVersionIds, long[] propertyListIDs)
		{
            // Both lists must be non-null and non-empty; either failure reports the same
            // IllegalArguments code.
            if ((fileVersionIds == null) || (fileVersionIds.Length == 0) || (propertyListIDs == null) || (propertyListIDs.Length == 0))
            {
                throw new DocumentException(DocServiceErrCodes.IllegalArguments);
            }

			ArrayList ret = null;

			ret = Connectivity.Document.DataAccess.PropertyItems.GetProperties( fileVersionIds, propertyListIDs );

			// A null result from the data layer is treated as a database failure rather than
			// passed back as an empty list.
			if( ret == null )
			{
				throw new EncodableException( CorePropertyErrCodes.UnableToGetPropertyFromDB );
			}

			return ret;

		}

        /// <summary>
        /// Gets all property definitions
        /// </summary>
        /// <returns></returns>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
        public ArrayList GetAllPropertyDefinitions()
        {
			// Inactive definitions are included, so voided definitions also appear in the result.
			ArrayList ret = Connectivity.Core.DataAccess.PropertyDefinitions.GetPropertyDefinitions(EntityClass.File, PropertyDefinitions.GetOptions.IncludeNonActive);

			return ret;
        }

        /// <summary>
        /// Gets all property definitions
        /// </summary>
        /// <returns></returns>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
        public ArrayList GetAllPropertyDefinitionsExtended()
        {
			// Makes the same call as GetAllPropertyDefinitions, so both methods return the same
			// list.
			ArrayList ret = Connectivity.Core.DataAccess.PropertyDefinitions.GetPropertyDefinitions(EntityClass.File, PropertyDefinitions.GetOptions.IncludeNonActive);

			return ret;
        }

        /// <summary>
        /// Finds the Property Definitions
        /// </summary>
        /// <param name="propertySetIds"></param>
        /// <param name="propIds"></param>
        /// <param name="dataTypes"></param>
        /// <returns></returns>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
        public ArrayList FindPropertyDefinitionsByPropertySetIdsPropIdsAndDataTypes(string[] propertySetIds,
            string[] propIds, string[] dataTypes)
        {
            // All three lists must be non-null and non-empty before their lengths are compared.
            if ((propertySetIds == null) || (propertySetIds.Length == 0) || (propIds == null) || (propIds.Length == 0) || (dataTypes == null) || (dataTypes.Length == 0))
            {
                throw new DocumentException(DocServiceErrCodes.IllegalArguments);
            }

            // The lists are read in parallel, so entry x of each one describes a single lookup.
            if ((propertySetIds.Length != propIds.Length) || (propertySetIds.Length != dataTypes.Length))
            {
                throw new DocumentException(DocServiceErrCodes.ListsNotSameSize);
            }

            // Capacity equals the input count because exactly one entry is added per position.
            ArrayList ret = new ArrayList(propertySetIds.Length);

            for (int x = 0; x < propertySetIds.Length; x++)
            {
                Connectivity.Core.Objects.PropertyDefinition pd = null;
                // A failed lookup is swallowed and leaves pd null, so the result keeps one entry
                // per input position, with null marking a definition that could not be found.
                try
                {
                    pd = PropertyDefinitions.FindPropertyDef(propertySetIds[x], propIds[x], dataTypes[x],
                        EntityClass.File);
                }
                catch
                {
                }

                ret.Add(pd);
            }

            return ret;
        }

        /// <summary>
        /// Sets the propertiy definition's displayname
        /// </summary>
        /// <param name="propertyDefinitionId"></param>
        /// <param name="displayName"></param>
        /// <returns></returns>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PropertiesEdit)]
        public PropertyDefinition SetPropertyDefinitionDisplayName(long propertyDefinitionId, string displayName)
        {
            // No argument checks here; the name goes straight to the data layer, whereas the bulk
            // version rejects null and empty names.
            return PropertyDefinitions.SetPropertyDefDisplayName(propertyDefinitionId, displayName);
        }

        /// <summary>
        /// Sets the property definition's displaynames
        /// </summary>
        /// <param name="propertyDefinitionIds"></param>
        /// <param name="displayNames"></param>
        /// <returns></returns>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PropertiesEdit)]
        public ArrayList SetPropertyDefinitionsDisplayNames(long[] propertyDefinitionIds, string[] displayNames)
        {
            if ((propertyDefinitionIds == null) || (propertyDefinitionIds.Length == 0) || (displayNames == null) || (displayNames.Length == 0))
            {
                throw new DocumentException(DocServiceErrCodes.IllegalArguments);
            }

            if (propertyDefinitionIds.Length != displayNames.Length)
            {
                throw new DocumentException(DocServiceErrCodes.ListsNotSameSize);
            }

            ArrayList ret = new ArrayList();

            // Names are checked inside the loop, so when a later entry is null or empty, the
            // earlier definitions have already been renamed before the exception is thrown.
            for (int x = 0; x < propertyDefinitionIds.Length; x++)
            {
                // Null and empty names give different codes: IllegalArguments versus IllegalName.
                if (displayNames[x] == null)
                {
                    throw new DocumentException(DocServiceErrCodes.IllegalArguments);
                }
                if (displayNames[x].Length == 0)
                {
                    throw new DocumentException(DocServiceErrCodes.IllegalName);
                }
                ret.Add(PropertyDefinitions.SetPropertyDefDisplayName(propertyDefinitionIds[x], displayNames[x]));
            }

            return ret;
        }

        /// <summary>
        /// Gets all property groups
        /// </summary>
        /// <returns></returns>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
        public ArrayList GetAllPropertyGroups()
        {
            ArrayList ret = PropertyGroups.GetAllPropertyGroups(EntityClass.File);

            return ret;
        }

        /// <summary>
        /// Adds a property group
        /// </summary>
        /// <param name="displayName"></param>
        /// <param name="documentColumnName"></param>
        /// <param name="state"></param>
        /// <param name="propertyDefIds"></param>
        /// <returns></returns>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PropertiesEdit)]
        public PropertyGroup AddPropertyGroup(string displayName, string documentColumnName, int state, long[] propertyDefIds)
        {
            // Checks run in this order, so a call without definition IDs reports
            // MissingPropertyDefinitions even when the names are also null.
            if (propertyDefIds == null || propertyDefIds.Length == 0)
            {
                throw new EncodableException(CorePropertyErrCodes.MissingPropertyDefinitions);
            }

            if ((displayName == null) || (documentColumnName == null))
            {
                throw new EncodableException(DocServiceErrCodes.IllegalArguments);
            }

            if ((displayName.Length == 0) || (documentColumnName.Length == 0))
            {
                throw new EncodableException(DocServiceErrCodes.IllegalName);
            }

            // The integer state becomes a flag: only (int)ActiveState.Active gives an active
            // group, and every other value gives an inactive one.
            return PropertyGroups.AddPropertyGroup(displayName, documentColumnName, state == (int)ActiveState.Active, propertyDefIds);
        }

        /// <summary>
        /// Updates a property group
        /// </summary>
        /// <param name="propertyGroup"></param>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PropertiesEdit)]
        public void UpdatePropertyGroup(Connectivity.Core.Objects.PropertyGroup propertyGroup)
        {
            // A null group is rejected before its definitions are inspected.
            if (propertyGroup == null)
            {
                throw new EncodableException(DocServiceErrCodes.IllegalArguments);
            }
            // The group's ID is passed as the message parameter so the caller can tell which group
            // had no definitions.
            if (propertyGroup.PropertyDefinitions == null || propertyGroup.PropertyDefinitions.Length == 0)
            {
                throw new EncodableException(CorePropertyErrCodes.MissingPropertyDefinitions, new string[1] {propertyGroup.Id.ToString()});
            }
            PropertyGroups.UpdatePropertyGroup(propertyGroup);
        }

        /// <summary>
        /// Updates property groups
        /// </summary>
        /// <param name="propertyGroups"></param>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PropertiesEdit)]
        public void UpdatePropertyGroups(Connectivity.Core.Objects.PropertyGroup[] propertyGroups)
        {
            if ((propertyGroups == null) || (propertyGroups.Length == 0))
            {
                throw new EncodableException(DocServiceErrCodes.IllegalArguments);
            }

            // Each group is checked just before it is updated, so a group that fails stops the
            // loop after earlier groups have already gone to UpdatePropertyGroup.
            foreach( Connectivity.Core.Objects.PropertyGroup propertyGroup in propertyGroups)
            {
                if (propertyGroup.PropertyDefinitions == null || propertyGroup.PropertyDefinitions.Length == 0)
                {
                    throw new EncodableException(CorePropertyErrCodes.MissingPropertyDefinitions, new string[1] { propertyGroup.Id.ToString() });
                }
                PropertyGroups.UpdatePropertyGroup(propertyGroup);
            }
        }

        /// <summary>
        /// Deletes a property group
        /// </summary>
        /// <param name="propertyGroupId"></param>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PropertiesEdit)]
        public void DeletePropertyGroup(long propertyGroupId)
        {
            PropertyGroups.DeletePropertyGroup(propertyGroupId);
        }

        /// <summary>
        /// Deletes property groups
        /// </summary>
        /// <param name="propertyGroupIds"></param>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PropertiesEdit)]
        public void DeletePropertyGroups(long[] propertyGroupIds)
        {
            if ((propertyGroupIds == null) || (propertyGroupIds.Length == 0))
            {
                throw new EncodableException(DocServiceErrCodes.IllegalArguments);
            }
            // IDs are deleted one by one in array order; a repeated ID produces a repeated delete
            // call.
            foreach (long id in propertyGroupIds)
            {
                PropertyGroups.DeletePropertyGroup(id);
            }
        }

        /// <summary>
        /// Voids property definitions
        /// </summary>
        /// <param name="propertyDefIds"></param>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PropertiesEdit)]
        public void VoidPropertyDefinitions(long[] propertyDefIds)
        {
            if ((propertyDefIds == null) || (propertyDefIds.Length == 0))
            {
                throw new EncodableException(DocServiceErrCodes.IllegalArguments);
            }
            foreach (long propertyDefId in propertyDefIds)
            {
                // Voiding deactivates the definition instead of deleting it;
                // UnvoidPropertyDefinitions reverses it by passing true.
                PropertyDefinitions.ActivatePropertyDefinition(propertyDefId, false);
            }
        }

        /// <summary>
        /// Unvoids property definitions
        /// </summary>
        /// <param name="propertyDefIds"></param>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PropertiesEdit)]
        public void UnvoidPropertyDefinitions(long[] propertyDefIds)
        {
            if ((propertyDefIds == null) || (propertyDefIds.Length == 0))
            {
                throw new EncodableException(DocServiceErrCodes.IllegalArguments);
            }
            foreach (long propertyDefId in propertyDefIds)
            {
                PropertyDefinitions.ActivatePropertyDefinition(propertyDefId, true);
            }
        }

        #region Search Methods
        /// <summary>
        /// Validates the conditions, copies them into a typed array for the data layer and returns
        /// its file list unchanged.
        /// </summary>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
        public ArrayList FindFilesBySearchConditions(long[] folderIds, bool recurseFolders, ArrayList searchConditions, bool latestOnly, bool includeCheckedOutVersions)  {
            CheckSearchConditions(searchConditions);
            // This runs after CheckSearchConditions, so every element copied into the typed array
            // is a non-null SearchCondition.
            SearchCondition[] theConditions = (SearchCondition[])searchConditions.ToArray(typeof(SearchCondition));
            
            return Document.DataAccess.PropertyItems.FindFilesBySearchConditions(folderIds, recurseFolders, theConditions, latestOnly, includeCheckedOutVersions);
        }

        /// <summary>
        /// Same validation as FindFilesBySearchConditions; the matched folders and files come back
        /// through the two out lists filled by the data layer.
        /// </summary>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
        public void FindFileFoldersBySearchConditions(long[] folderIds, bool recurseFolders, ArrayList searchConditions, bool latestOnly, bool includeCheckedOutVersions, out ArrayList svrFolders, out ArrayList svrFiles)  {
            CheckSearchConditions(searchConditions);
            SearchCondition[] theConditions = (SearchCondition[])searchConditions.ToArray(typeof(SearchCondition));
                
            Document.DataAccess.PropertyItems.FindFileFoldersBySearchConditions(folderIds, recurseFolders, theConditions, latestOnly, includeCheckedOutVersions, out svrFolders, out svrFiles);
            
        }
        #endregion

        #region Filter Host Calls
        /// <summary>
        /// Extracts properties from a file on disk and stores them against the version
        /// resVersionID, creating missing definitions along the way. Returns false when indexing
        /// throws or when any non-private property could not be stored; properties dropped for
        /// control characters do not affect the result.
        /// </summary>
        public static bool IndexFileAndAddProperties(string FullFilePath, long resVersionID)
        {
            DateTime serverFilterConfigDate = _getServerFilterConfigDate();
            // A positive Compare means the server config is newer than the copy last written here,
            // so the disk copy is refreshed before the indexer runs.
            if (DateTime.Compare(serverFilterConfigDate, localFilterConfigDate) > 0)
            {
                SyncFilterConfig();
            }

            FileProperties fileprops;
            try {
                fileprops = IndexFiles.Index(FullFilePath);
            } catch (Exception) {
                // indexing failed, but not in a way that is pertainent to the caller.
                // allow the file check in to proceed even if we couldn't get any properties
                // for it.
                return false;
            }

            // Starts true and is cleared by any property that is not stored.
            bool allCreated = true;

            // First, find and remove the bad controls and use the good
            // props to write to the database.  Otherwise, we get lots of
            // fun exceptions trying to write names that have newlines in
            // them.
            ArrayList badProps = new ArrayList();
            bool bad;
            string strvalue;
            foreach (FileProperty prop in fileprops){
                bad = false;
                // First just look at the name.
                if (-1 != prop.ColumnName.IndexOfAny(badControlChars) ||
                    -1 != prop.FriendlyName.IndexOfAny(badControlChars)) {
                    bad = true;
                }
                // Next look at the data.
                if (!bad){
                    // Only string-typed data is scanned; values of other types are never rejected
                    // here.
                    if (prop.DataType == "nvarchar" || prop.DataType == "ntext") {
                        strvalue = prop.Data.ValueBSTR;
                        if (-1 != strvalue.IndexOfAny(badControlChars)) {
                            bad = true;
                        }
                    }
                }
                // Save the bad ones for later, they break the enumerator
                // so we have to do it after the foreach().
                if (bad)
                {
                    badProps.Add(prop);
                }
            }
            foreach (FileProperty badProp in badProps)
            {
                fileprops.Remove(badProp);
            }

            PropertyDefinition pdef;

            // Using a hashtable to reduce the number of calls into
            // the database layer to speed this up.
            Hashtable props = new Hashtable();
            // Definitions are loaded once, inactive ones included, so an inactive match is found
            // instead of being duplicated by a new definition.
            ArrayList pdefs = PropertyDefinitions.GetPropertyDefinitions(EntityClass.File, PropertyDefSource.FileData, PropertyDefinitions.GetOptions.IncludeNonActive);
            // Key: the GUID in canonical lower-case form, then property ID and data type,
            // lowercased and joined with no separator; for example ID 'Title' with type 'nvarchar'
            // ends in 'titlenvarchar'. Parsing through Guid makes braced and unbraced GUID text
            // give the same key. Hashtable.Add throws on a duplicate key, and because this loop
            // sits outside any try, two definitions yielding one key end the call with that
            // exception.
            foreach (PropertyDefinition thePdef in pdefs) {
                // The GUIDs in the file are case insensitive, but are case preserving.
                // We always normalize them to lower case when in this hashtable.
                props.Add((new Guid(thePdef.PropertySetId)).ToString().ToLower() + thePdef.PropertyIdentifier.ToLower() + thePdef.DataType.ToLower(), thePdef);
            }

            // The underscore test is made on PropertyID, and skipped properties leave allCreated
            // unchanged.
            foreach (FileProperty prop in fileprops) {
                // Don't write properties that are considered 'private', they should have
                // an underscore as the first character in the column name.
                // For instance: _Title
                if (!prop.PropertyID.StartsWith("_")){
                    // Each property gets its own try, so one failure marks the result false
                    // without stopping the rest.
                    try {
                        pdef = null;
                        // Built the same way as the table keys, so a match needs the same GUID, ID
                        // and type regardless of letter case; a malformed GUID string throws
                        // FormatException here, which is caught below.
                        string propDefKey = (new Guid(prop.PropertySetID)).ToString().ToLower() + prop.PropertyID.ToLower() + prop.DataType.ToLower();
                        if (props.ContainsKey(propDefKey)) {
                            pdef = (PropertyDefinition)props[propDefKey];
                        }
                        // Falls back to an ntext definition with the same set and ID when no
                        // nvarchar one exists.
                        if (pdef == null && prop.DataType == "nvarchar") {
                            // MS Word sometimes makes these as text instead of varchar, try again.
                            if (props.ContainsKey((new Guid(prop.PropertySetID)).ToString() +
                                prop.PropertyID.ToLower() + "ntext")) {
                                pdef = (PropertyDefinition)props[(new Guid(prop.PropertySetID)).ToString() +
                                    prop.PropertyID.ToLower() + "ntext"];
                            }
                        }

                        // With no definition found, creates a file-data definition and re-reads
                        // it, then creates a display-class definition from the same values and
                        // gives that one the object-type attribute with the value Required.
                        if (pdef == null) {
                            long newPropID = PropertyDefinitions.AddPropertyDef(prop.PropertyID,
                                                                                new Guid(prop.PropertySetID),
                                                                                prop.FriendlyName,
                                                                                prop.ColumnName,
                                                                                prop.DataType,
                                                                                EntityClass.File,
                                                                                PropertyDefSource.FileData);
                            pdef = PropertyDefinitions.GetPropertyDefinition(newPropID);

                            // Automatically add a display attribute for this property definition
                            long dispID = PropertyDefinitions.AddPropertyDef(prop.PropertyID,
                                                                             new Guid(prop.PropertySetID),
                                                                             prop.FriendlyName,
                                                                             prop.ColumnName,
                                                                             prop.DataType,
                                                                             EntityClass.Display,
                                                                             PropertyDefSource.DisplayData);
                            PropertyDefinitions.AddPropertyDefAttribute(dispID,
                                                                        PropertyDefAttributeDefinition.ObjectTypeId,
                                                                        (int)SupportedMapping.Required);
                        }
                        
                        // Only an active definition receives a value; a definition that is found
                        // but inactive leaves the value unstored and the result false.
                        if (pdef != null && pdef.Active) {
                            Connectivity.Core.DataAccess.Properties.AddProperty(resVersionID, pdef.Id, prop.Data.GetValueAsObject, prop.DataType);
                        } else {
                            allCreated = false;
                        }
                    } catch(Exception ex) {
                        // The exception is traced only when the index switch allows info output,
                        // and the loop then continues.
                        Debug.WriteIf(indexTraceSwitch.TraceInfo,"filter/import exception: " + ex.ToString());
                        allCreated = false;
                    }
                }
            }
            return allCreated;
        }
        /// <summary>
        /// Rebuilds indexed properties for every file, reporting progress through onProgress, with
        /// Total set to the file count and one increment for each file processed.
        /// </summary>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PropertiesRebuildIndex)]
        public void ReIndexProperties(OnProgressDelegate onProgress)
        {
            // A null delegate is rejected before any file is read.
            if (onProgress == null)
            {
                throw new DocumentException(DocServiceErrCodes.IllegalArguments);
            }

            ArrayList files = Document.DataAccess.Files.GetAllFiles();
            
            ProgressState progress = new ProgressState(onProgress);
            progress.Total = files.Count;
            // This first notification goes out with Total set and nothing done yet.
            progress.Notify();

            // One replicator serves the whole run and is disposed when the loop ends; it fetches
            // the content of files that are not on site.
            using (Replicator r = new Replicator(ReplicationOptions.UpdateFromVaultMasters))
            {
                IResourceCtx ctx = SystemPrincipal.CurrentPrincipal.KnowledgeVault;
                Resource res;
                string fullFilePath;

                foreach (Document.Objects.File file in files)
                {
                    res = file.ToResource();
                    // On-site files skip replication; other files are processed only when
                    // ReplicateResource returns true, otherwise they are skipped without advancing
                    // progress, so the final count can stay below Total.
                    if (file.IsOnSite || r.ReplicateResource(ctx, res))
                    {
                        fullFilePath = ResourceStore.GetAbsoluteResourcePath(ctx, res);
                        // This iteration's existing properties are deleted first so the re-index
                        // replaces them instead of adding to them; the bool from
                        // IndexFileAndAddProperties is not used.
                        Properties.DeleteProperties(file.IterationId, null);
                        PropertyService.IndexFileAndAddProperties(fullFilePath, file.IterationId);
                        progress.IncrementAndNotify();
                    }
                }
            }
        }

        #endregion

        #region Component Properties
        /// <summary>
        /// Rejects null entries and operators that are INVALID or not defined in
        /// SearchOperatorEnum. The foreach casts each element to SearchCondition, so an element of
        /// any other type throws InvalidCastException.
        /// </summary>
        private void CheckSearchConditions(ArrayList conditions)
        {
            foreach (SearchCondition condition in conditions)
            {
                if (condition == null)
            {
                throw new DocumentException(DocServiceErrCodes.IllegalArguments);
            }
                // The INVALID sentinel is rejected explicitly, and Enum.IsDefined rejects any
                // other integer outside the enum, such as a value cast from an unknown number.
                if ((condition.SearchOperator == SearchCondition.INVALID) || (!Enum.IsDefined(typeof(SearchCondition.SearchOperatorEnum), (int)condition.SearchOperator)))
            {
                    throw new DocumentException(DocServiceErrCodes.UnrecognizedSearchOperator);
                }
            }
        }

        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
        public ComponentPropertyInfo GetComponentProperties(long fileId, string uniqueId)
        {
            // Only a null uniqueId is rejected; an empty string goes on to the data layer.
            if (uniqueId == null)
            {
                throw new EncodableException(DocServiceErrCodes.IllegalArguments);
            }
            return Document.DataAccess.PropertyItems.GetComponentProperties(fileId, uniqueId);
        }

        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PropertiesEdit)]
        public PropertyDefinition AddComponentCustomPropertyDefinition(string name, string dataType)
        {
            // Trim makes whitespace-only names and types count as empty.
            if ((name == null) || (name.Trim().Equals(String.Empty)) || (dataType == null) || (dataType.Trim().Equals(String.Empty)))
            {
                throw new EncodableException(DocServiceErrCodes.IllegalArguments);
            }

            PropertyDefinition result = null;
            try
            {
                // The name serves as property identifier, friendly name and column name, under the
                // user-defined property set, the component entity class and the user-defined
                // source.
                long id = PropertyDefinitions.AddPropertyDef(name, PropertyDefPropertySetId.MicrosoftUserDefined, name, name, dataType, EntityClass.Component, PropertyDefSource.UserDefined);
                result = PropertyDefinitions.GetPropertyDefinition(id);
            }
            catch (System.Data.SqlClient.SqlException)
            {
                // SQL errors keep their original type; ArgumentException is reported as a
                // duplicate name, and anything else as an internal creation failure.
                throw;
            }
            catch (ArgumentException)
            {
                throw new DocumentException(DocServiceErrCodes.DuplicatePropName);
            }
            catch (Exception)
            {
                throw new DocumentException(DocServiceErrCodes.FailedInternalPropCreateFailure);
            }
            // This sits outside the try, so a failure here surfaces with its own type rather than
            // a mapped DocumentException.
            PropertyDefinitions.AddPropertyDefAttribute(result.Id, PropertyDefAttributeDefinition.ObjectTypeId, (int)SupportedMapping.Required);

            return result;
        }

        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PropertiesEdit)]
        public void DeleteComponentCustomPropertyDefinition(long propertyDefId)
        {
            // A missing definition and one of the wrong kind both report
            // PropertyDefinitionNotFound with the ID as parameter.
            PropertyDefinition pd = PropertyDefinitions.GetPropertyDefinition(propertyDefId);
            if (pd == null)
            {
                throw new EncodableException(CorePropertyErrCodes.PropertyDefinitionNotFound, new string[1]{propertyDefId.ToString()});
            }

            // Throws only when the definition is neither of the component class nor user-defined;
            // meeting either condition lets deletion proceed.
            if ((pd.EntityClassId != (long)EntityClass.Component) && (pd.Source != PropertyDefSource.UserDefined))
            {
                throw new EncodableException(CorePropertyErrCodes.PropertyDefinitionNotFound, new string[1] { propertyDefId.ToString() });
            }

            PropertyDefinitions.DeleteCustomPropertyDef(propertyDefId);

        }
        #endregion

        #region Filter Configuration Methods
        /// <summary>
        /// Reads the config XML inside its own read-only transaction scope, which is disposed
        /// before the string is returned.
        /// </summary>
        private static string _getFilterConfigXml() {
            string xmlDoc = String.Empty;

            using (new Transaction(TransactionReqs.NoneReadOnly, DatabaseReqs.NoneReadOnly)) {
                xmlDoc = KnowledgeMasters.GetBigKnowledgeOption("DesignService.FilterConfig");
            }

            return xmlDoc;
        }
        /// <summary>
        /// Returns the stored config date, or the UTC form of DateTime.MinValue when reading or
        /// parsing throws. Convert.ToDateTime parses the text that SetFilterConfig wrote with
        /// ToString, so both depend on the current culture.
        /// </summary>
        private static DateTime _getServerFilterConfigDate() {
            DateTime filterConfigDate = DateTime.MinValue;

            using (new Transaction(TransactionReqs.NoneReadOnly, DatabaseReqs.NoneReadOnly))
            {
                try { 
                    string stringDate = KnowledgeMasters.GetKnowledgeOption("DesignService.FilterConfigDate");
                    filterConfigDate = System.Convert.ToDateTime(stringDate);
                } catch {
                    filterConfigDate = DateTime.MinValue.ToUniversalTime();
                }
            }
            return filterConfigDate;
        }
        [Connectivity.Core.DataAccess.ServiceAPIAttribute(TransactionReqs.NoneReadOnly, DatabaseReqs.NoneReadOnly)]
        public FilterConfig GetFilterConfig()
        {
            string xmlDoc = _getFilterConfigXml();
            // The stored XML is wrapped in a FilterConfig through LoadXml.
            FilterConfig ret = new FilterConfig();
            ret.LoadXml(xmlDoc);
            return ret;
        }

        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
        public string GetFilterConfigXml()
        {
            return _getFilterConfigXml();
        }

        /// <summary>
        /// Writes the XML and a UTC timestamp as server options, then writes the same XML to disk
        /// on this machine. The local date is set to the same value only if the disk write
        /// succeeds, so after a failed write this host syncs on its next index call. The stored
        /// text keeps no fractions of a second, so the date read back is no later than now, and
        /// this host does not sync again right after its own change.
        /// </summary>
        [Connectivity.Core.DataAccess.ServiceAPIAttribute(TransactionReqs.WriteRequired, DatabaseReqs.NoneReadOnly)]
        public void SetFilterConfig(FilterConfig config)
        {
            KnowledgeMasters.SetBigKnowledgeOption("DesignService.FilterConfig", config.ToXml());
            DateTime now = System.DateTime.Now.ToUniversalTime();
            KnowledgeMasters.SetKnowledgeOption("DesignService.FilterConfigDate", now.ToString());
            try { 
                StoreFilterConfigXmlToDisk(config.ToXml());
                localFilterConfigDate = now;
            } catch {
                // ok to fail here.
            }
        }

        /// <summary>
        /// Copies the server XML to disk and, only on success, records the server date as the local
        /// one; on failure the old date stays, so the next IndexFileAndAddProperties call tries
        /// again. Errors are swallowed here.
        /// </summary>
        public static void SyncFilterConfig() {            
            string xmlDoc = _getFilterConfigXml();
            try { 
                StoreFilterConfigXmlToDisk(xmlDoc);
                localFilterConfigDate = _getServerFilterConfigDate();
            } catch {
                // kind of ok to fail here.
            }            
        }

        /// <summary>
        /// The target path is the install location from a registry value plus
        /// server\web\services\FilterConfig.xml. With no key or an empty value, the bare file name
        /// resolves against the process's current directory.
        /// </summary>
        private static void StoreFilterConfigXmlToDisk(string xmlConfig) {
            try{
                const string FILTER_CONFIG_FILE = "FilterConfig.xml";
                // grab the Install location from the registry
                string configFilePath = String.Empty;
                RegistryKey commonKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Autodesk\PLM\Autodesk Data Management Server 6.0\Common");

                if (commonKey != null)
                    configFilePath = (string)commonKey.GetValue("InstallLocation");

                if (configFilePath != null && configFilePath.Length > 0) {
                    configFilePath = System.IO.Path.Combine(configFilePath, @"server\web\services");
                    configFilePath = System.IO.Path.Combine(configFilePath, FILTER_CONFIG_FILE);
                } else {
                    configFilePath = FILTER_CONFIG_FILE;
                }

                // Non-empty XML is parsed before saving, so malformed text fails without touching
                // the file; null or empty XML deletes any existing file.
                if(xmlConfig != null && xmlConfig.Length > 0) {
                    XmlDocument xmlDoc = new XmlDocument();
                    // With no resolver, external resources referenced by the document are not
                    // fetched during parsing.
                    xmlDoc.XmlResolver = null;
                    xmlDoc.LoadXml(xmlConfig);
                    xmlDoc.Save(configFilePath);
                } else {
                    // When the config is deleted, remove the file as well.
                    if(System.IO.File.Exists(configFilePath))
                        System.IO.File.Delete(configFilePath);
                }
            } catch(Exception ex) {
                // Every failure, registry and file errors included, is wrapped as
                // IndexingFilterUpdateFailed with the original as inner exception; both callers
                // here catch it.
                throw new DocumentException(DocServiceErrCodes.IndexingFilterUpdateFailed, ex);
            }
        }
        #endregion


		#endregion

	}
}
