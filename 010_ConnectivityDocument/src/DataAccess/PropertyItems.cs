using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.ComponentModel;

using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Util;
using Connectivity.Document.Objects;

namespace Connectivity.Document.DataAccess
{
	/// <summary>
	/// Extended Property data access methods
	/// </summary>
	public class PropertyItems
	{
		// Stored Procs
		private const string GET_COMPONENT_PROPERTIES = "GetUpdatedComponentProperties";

        #region Data Accessors

        /// <summary>
		/// Returns a set of properties associated to the specified
		/// Entites and Property List Ids
		/// </summary>
		/// <param name="fileVersionIds"></param>
		/// <param name="propertyListIds"></param>
		/// <returns></returns>
		static public ArrayList GetProperties(long[] fileVersionIds, long[] propertyListIds)
		{
			return Properties.Get(fileVersionIds, propertyListIds, EntityClass.FileVersion);
		}

		#endregion
		#region Search Methods

		/// <summary>
		/// Returns set of files that meets all the search conditions
		/// </summary>
		/// <param name="folderIds"></param>
		/// <param name="recurseFolders"></param>
		/// <param name="conditions"></param>
		/// <param name="latestOnly"></param>
		/// <param name="includeCheckedOutVersions"></param>
		/// <returns></returns>
		public static ArrayList FindFilesBySearchConditions(long[] folderIds, bool recurseFolders, SearchCondition[] conditions, bool latestOnly, bool includeCheckedOutVersions)
		{
            // Descendant ids are added only for a non-empty list; a null folder list goes to the
            // search unchanged.
            if (recurseFolders && folderIds != null && folderIds.Length > 0)
            {
                ArrayList allFolders = new ArrayList(folderIds);
                allFolders.AddRange(Folders.GetDescendantIds(folderIds));
                // The original ids come first, followed by descendants; duplicates are not removed
                // when input folders are nested.
                folderIds = (long[])allFolders.ToArray(typeof(long));
            }

			// includeCheckedOutVersions is never passed on, so it has no effect on the search.
			ArrayList items = Properties.Search(conditions, EntityClass.FileVersion, latestOnly, folderIds, null);
			return BuildFileObjects(items);
		}

		/// <summary>
		/// Returns both sets of folders and files that meet all of search conditions.
		/// </summary>
		/// <param name="folderIds"></param>
		/// <param name="recurseFolders"></param>
		/// <param name="conditions"></param>
		/// <param name="latestOnly"></param>
		/// <param name="includeCheckedOutVersions"></param>
		/// <param name="folders"></param>
		/// <param name="files"></param>
        public static void FindFileFoldersBySearchConditions(long[] folderIds, bool recurseFolders, SearchCondition[] conditions, bool latestOnly, bool includeCheckedOutVersions, out ArrayList folders, out ArrayList files)
		{
            if (recurseFolders && folderIds != null && folderIds.Length > 0)
            {
                ArrayList allFolders = new ArrayList(folderIds);
                allFolders.AddRange(Folders.GetDescendantIds(folderIds));
                folderIds = (long[])allFolders.ToArray(typeof(long));
            }

            ArrayList items = Properties.Search(conditions, EntityClass.FileVersion, latestOnly, folderIds, null);

            // Null, not an empty list, means nothing matched; folders is then null as well.
            files = GetFilesByIds(items);
            // Folders are only looked up when files were found.
            folders = (files == null) ? null : GetFoldersByFiles(files);
		}

		/// <summary>
		/// Ids to file object mapping
		/// </summary>
		/// <param name="entityIds"></param>
		/// <returns></returns>
		private static ArrayList BuildFileObjects(ArrayList entityIds)
		{
			// The search returns SearchItem rows; only their EntityId is used to load the files.
			System.Collections.Generic.List<long> ids = new System.Collections.Generic.List<long>();

			foreach (SearchItem item in entityIds)
				ids.Add(item.EntityId);

			return Files.GetFilesByIds(ids.ToArray());
		}

        private static ArrayList GetFilesByIds(ArrayList entityIds)
        {
            System.Collections.Generic.List<long> ids = new System.Collections.Generic.List<long>();

            foreach (SearchItem item in entityIds)
                ids.Add(item.EntityId);

            ArrayList files = Files.GetFilesByIds(ids.ToArray());
            // Unlike BuildFileObjects, an empty result is turned into null here.
            return (files.Count == 0) ? null : files;
        }

		/// <summary>
		///	Look up the set of folders that contain the set of files. Essentially a reverse lookup.
		/// </summary>
		/// <param name="files"></param>
		/// <returns></returns>
		private static ArrayList GetFoldersByFiles(ArrayList files)
		{
			ArrayList folders = new ArrayList();
			
			// A file that sits in several folders adds each of them, and two files in one folder
			// add that folder twice.
			foreach(File file in files)
				folders.AddRange(Folders.GetFoldersByFileMasterId(file.MasterId));															  

			// An empty folder list is returned as null so callers test one case only.
			return (folders.Count == 0) ? null : folders;
		}

		#endregion
		#region Component Properties

		/// <summary>
		/// Get the properties of the selected component (within the specified parent definition)
		/// </summary>
		/// <param name="fileId"></param>
		/// <param name="uniqueId"></param>
		public static ComponentPropertyInfo GetComponentProperties(long fileId, string uniqueId)
		{
			// The method should return a ComponentPropertyInfo object
			// containing 1 ComponentIdentity and arrays of BOMProperties and BOMComponentAttributes.

			ComponentPropertyInfo componentInfo = null;
			System.Data.Common.DbDataReader reader = null;
			try
			{
				// get properties data
				SqlParameter[] parameters = SqlParameterCache.GetSpParameterSet(GET_COMPONENT_PROPERTIES);
				// The parameter order must match the stored procedure's parameter set: file id,
				// then unique id.
				parameters[0].Value = fileId;
				
				// if uniqueId is a valid Guid, convert it to string, otherwise just pass the value as is 
				try 
				{
					// A string that parses as a Guid is sent in the Guid's standard string form,
					// so spelling variants compare equally in the procedure. Anything else, null
					// included, is sent as given.
					Guid id = new Guid(uniqueId);
					parameters[1].Value = TypeDescriptor.GetConverter(id).ConvertTo(id, typeof(string));
				}
				catch 
				{
					// we just leave the old value in that case...
					parameters[1].Value = uniqueId;
				}
				
				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_COMPONENT_PROPERTIES, parameters);
				// With no rows the method returns null, not an empty ComponentPropertyInfo.
				if (reader.HasRows)
				{
					// get BOM properties
					
					// cache retrieved properties
					Hashtable list = new Hashtable();

					int tempId = 1;
					while (reader.Read())
					{
						// Property ids are renumbered from 1 in read order; the database id serves
						// only as the key for matching attributes.
						long id = tempId++;
						long propertyId = reader.GetInt64(0);
						string baseProp = reader.GetValue(1).ToString().ToUpper();
						string name = reader.GetString(2);
						string displayName = reader.GetString(3);
						string uom = reader.GetString(4);
						// Enum.Parse throws on a type name the enum lacks, which ends the whole
						// read.
						Connectivity.Document.Objects.BOMProperty.PropertyTypeEnum type = (Connectivity.Document.Objects.BOMProperty.PropertyTypeEnum) Enum.Parse(typeof(Connectivity.Document.Objects.BOMProperty.PropertyTypeEnum), reader.GetString(5));
						
						BOMProperty property = new BOMProperty(id, baseProp, name, displayName, uom, type);
						// Hashtable.Add throws if the first result set holds the same property id
						// twice.
						list.Add(propertyId, property);
					}
					// The second result set holds the attribute rows, which refer to the
					// properties above through column 2.
					reader.NextResult();

					// get BOM attributes
					ArrayList attribs = new ArrayList();

					tempId = 1;
					while (reader.Read())
					{
						// get associated BOM property
						BOMProperty matchProperty = (BOMProperty) list[reader.GetInt64(2)];

						long id = tempId++;
						// Only one component is ever returned, so every attribute points at
						// component 1.
						long compId = 1;
						long propId = matchProperty.PropertyId;
						string val = reader.GetString(3);

						if (matchProperty.Type == BOMProperty.PropertyTypeEnum.Date)
						{
							// Dates are reparsed and written in the invariant format, so clients
							// get one form whatever the server culture is.
							val = DateTime.Parse(val).ToString(CultureInfo.InvariantCulture);
						}

						attribs.Add(new BOMComponentAttribute(id, compId, propId, val));
					}
					reader.Close();

					ComponentIdentity[] ids = { new ComponentIdentity(1, fileId, uniqueId) };

					BOMProperty[] properties = new BOMProperty[list.Count];
					tempId = 0;
					// Hashtable order is not defined, so the property array is not kept in read
					// order.
					foreach (object key in list.Keys)
					{
						properties[tempId++] = (BOMProperty) list[key];
					}

					BOMComponentAttribute[] attributes = new BOMComponentAttribute[attribs.Count];
					for (tempId = 0; tempId < attribs.Count; tempId++)
					{
						attributes[tempId] = (BOMComponentAttribute) attribs[tempId];
					}

					componentInfo = new ComponentPropertyInfo(ids, properties, attributes);
				}
			}
			finally
			{
				// The reader is closed here as well, for the case where an exception occurs before
				// the explicit Close.
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}
			
			return componentInfo;
		}

		#endregion
    }
}
