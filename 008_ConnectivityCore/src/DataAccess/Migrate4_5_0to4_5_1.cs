/*
 * Upgrades a vault database from 4.5.0 to 4.5.1. Execute runs the migration SQL script first and
 * the cleanup script last. Between them it runs three data steps in order: it adds one intrinsic
 * property definition, fills in file sizes for file versions that lack them, and sets one local
 * option. Each step calls a stored procedure by name, filling the parameter array from
 * SqlParameterCache by position before passing it to SqlAccess.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using System.IO;
using System.Reflection;
using System.Resources;

using Connectivity.Core.Database;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Util;


namespace Connectivity.Core.DataAccess
{
	public class Migrate4_5_0to4_5_1 : CodeMigrationOperation
	{
		private const string DWF_PUBLISH_PRESERVE_FOLDER_HIERARCHY_LOCAL_OPTION = "DWF Publish Preserve Folder Hierarchy";
		private const int DWF_PUBLISH_PRESERVE_FOLDER_HIERARCHY_LOCAL_OPTION_ID = 0x1007;

		private const string ADD_PROPERTY_DEF_INTRINSIC_SP = "migrate_AddPropertyDefIntrinsic";
		private const string GET_FILES_WITHOUT_FILESIZE_SP = "migrate_GetFilesWithoutFileSize";
		private const string UPDATE_FILESIZE_SP = "migrate_UpdateFileSize";

		private const string MIGRATE_SCRIPT = "_Migrate4.5.0to4.5.1.sql";
		private const string CLEANUP_SCRIPT = "_Migrate4.5.0to4.5.1-cleanup.sql";

		private const string SET_LOCAL_OPTION_SP="migrate_SetLocalOption";


		public Migrate4_5_0to4_5_1(string vaultName ) : base( vaultName ) {}

		/// <summary>
		/// The data steps sit between the two scripts, so they run after the migration script's
		/// changes and before the cleanup script's.
		/// </summary>
		public override void Execute()
		{
			//Execute DB cleanup and update scripts
			ScriptMigrationOperation.ExecuteMigrationScript( MIGRATE_SCRIPT );

			//Default new data with data-specific logic
			InitializeDocumentPropertyDefs();

			UpdateFileSizes();

			UpdateLocalOptions( DbName );

			ScriptMigrationOperation.ExecuteMigrationScript( CLEANUP_SCRIPT );
		}

		private void UpdateLocalOptions( string vaultName )
		{
			// The option is written with both its numeric id and its display name, and its value
			// is the string "FALSE", not a bool.
			SetLocalOption( DWF_PUBLISH_PRESERVE_FOLDER_HIERARCHY_LOCAL_OPTION_ID, DWF_PUBLISH_PRESERVE_FOLDER_HIERARCHY_LOCAL_OPTION, "FALSE" );
		}

		private void InitializeDocumentPropertyDefs()
		{
			// ResourceManager.GetString returns null for a missing key, so a missing "FileHidden"
			// resource would pass a null friendly name to the procedure.
			ResourceManager rmProps = new ResourceManager( "Connectivity.Document.DataAccess.PropertyFriendlyNameResources", Assembly.Load("Connectivity.Document"));
			Guid guidVltDoc = new Guid( "{4B42BE8A-137A-401C-B9B2-2EAF8619224A}" );
			AddPropertyDefIntrinsic( 27, -44, 4, guidVltDoc, rmProps.GetString("FileHidden"), "FileHidden", "bit" );

		}

		private void AddPropertyDefIntrinsic( long entityClassID, long propertyDefID, long propertyID, Guid propertySetID, string friendlyName, string documentColumnName, string dataType )
		{
			// Values go in by index, so the assignments below must follow the stored procedure's
			// parameter order. The Guid is sent as its default string form, with hyphens and no
			// braces.
			SqlParameter[] parameters = SqlParameterCache.GetSpParameterSet( ADD_PROPERTY_DEF_INTRINSIC_SP );

			parameters[ 0 ].Value = entityClassID;
			parameters[ 1 ].Value = propertyDefID;
			parameters[ 2 ].Value = propertyID;
			parameters[ 3 ].Value = propertySetID.ToString();
			parameters[ 4 ].Value = friendlyName;
			parameters[ 5 ].Value = documentColumnName;
			parameters[ 6 ].Value = dataType;

			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_PROPERTY_DEF_INTRINSIC_SP, parameters);
		}

		private void UpdateFileSizes()
		{
			ArrayList resourceArray = new ArrayList();
			DbDataReader reader = null;				

			// All rows are collected into resourceArray and the reader is closed in finally before
			// any update runs. The update calls in step 2 therefore never run while this reader is
			// open, even if reading a row throws.
			try
			{
				// Step 1: Get Resources with FileSize == 0
				reader = SqlAccess.ExecuteReader( CommandType.StoredProcedure, GET_FILES_WITHOUT_FILESIZE_SP );
				while( reader.Read() )
				{
					long fileId = reader.GetInt64( 0 );
					long versionId = reader.GetInt64( 1 );
					int state = reader.GetInt32( 2 );
					string resourceName = reader.GetSqlString( 3 ).ToString();

					// Only the extension of the resource name is kept, for building the Resource
					// used to resolve its storage path.
					resourceArray.Add( new Resource( fileId, versionId, state, Path.GetExtension( resourceName ) ) );
				}
			}
			finally
			{
				if( reader != null && !reader.IsClosed )
				{
					reader.Close();
				}
			}

			// Step 2: Determine actual filesize for each version and update database
			foreach( Resource resource in resourceArray )
			{
				string testPath;

				try
				{
					// Any exception while resolving the path skips this version, and its stored
					// size is left as it was.
					testPath = ResourceStore.GetAbsoluteResourcePath( SystemPrincipal.CurrentPrincipal.KnowledgeVault, resource );
				}
				catch
				{
					// Can't resolve non-released file paths
					continue;
				}

				// A version whose file is absent on disk is skipped silently and keeps its stored
				// size.
				if( File.Exists( testPath ) )
				{
					// Step 2.1: Determine actual filesize
					FileInfo actualFile = new FileInfo( testPath );
					long actualFileSize = actualFile.Length;

					// Step 2.2: Update File Size
					SqlParameter[] parameters = SqlParameterCache.GetSpParameterSet( UPDATE_FILESIZE_SP );
					// The size is written per version id, so each version of a file gets its own
					// measured length.
					parameters[ 0 ].Value = resource.VersionId;
					parameters[ 1 ].Value = actualFileSize; 

					SqlAccess.ExecuteNonQuery( CommandType.StoredProcedure, UPDATE_FILESIZE_SP, parameters );
				}
			}
		}

		private void SetLocalOption( long id, string optionName, string optionValue )
		{
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet( SET_LOCAL_OPTION_SP );
			parms[ 0 ].Value = id;
			parms[ 1 ].Value = optionName;
			parms[ 2 ].Value = optionValue;

			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, SET_LOCAL_OPTION_SP, parms);
		}
	}
}
