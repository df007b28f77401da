/*
 * Persists the add-files choices (DWF creation, apply-to-all, BOM extraction and template name) as
 * global preferences under one category, which AddExtCommandHelper reads in init and writes back
 * in SaveSettings.
 */
using Connectivity.Common;
using Connectivity.Explorer.Framework;
namespace Connectivity.Explorer.Component
{
	public class ProductAddFilesDialogOptions
	{
		/// <summary>
		/// Constants
		/// </summary>
		private const string CATEGORY = "Product AddFiles Options";
		private const string CREATEDWFS_SETTING = "CreateDwfs";
		private const string APPLYTOALL_SETTING = "ApplyToAll";
		private const string EXTRACTBOM_SETTING = "ExtractBom";
		private const string TEMPLATENAME_SETTING = "BomTemplateName";

		/// <summary>
		/// Resolved from ExplorerApp on every access rather than cached.
		/// </summary>
		private static GlobalPreferences GlobalPreferences
		{
			get { return ExplorerApp.GlobalPreferences; }
		}


		/// <summary>
		/// PUblic properties
		/// </summary>
		public static bool CreateDwfs
		{
			// Defaults to true when no value is stored; the other two flags default to false.
			get { return GlobalPreferences.Get(CATEGORY, CREATEDWFS_SETTING, true); }
			set { GlobalPreferences.Set( CATEGORY, CREATEDWFS_SETTING, value ); }
		}

		public static bool ApplyToAll
		{
			get { return GlobalPreferences.Get(CATEGORY, APPLYTOALL_SETTING, false); }
			set { GlobalPreferences.Set( CATEGORY, APPLYTOALL_SETTING, value ); }
		}

		public static bool ExtractBom
		{
			get { return GlobalPreferences.Get(CATEGORY, EXTRACTBOM_SETTING, false); }
			set { GlobalPreferences.Set( CATEGORY, EXTRACTBOM_SETTING, value ); }
		}

		public static string BomTemplateName
		{
			// Defaults to an empty string when unset; init compares it case-insensitively against
			// the available template names.
			get { return GlobalPreferences.Get(CATEGORY, TEMPLATENAME_SETTING, string.Empty); }
			set { GlobalPreferences.Set( CATEGORY, TEMPLATENAME_SETTING, value ); }
		}


	}


}
