using System;
using System.IO;
using System.Reflection;

using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;

namespace Connectivity.Content.DataAccess
{
	/// <summary>
	/// The content product's install (connectivity.core/products, database "Library"): every new
	/// library database gets the content tables and procedures (ContentSchema.sql and
	/// ContentSprocs.sql, carried in this assembly) and its first table-of-contents version; a new
	/// system database gets the content permissions for the Administrator role.
	/// </summary>
	public class ContentServiceInstall : ServiceInstallBase
	{
		private const string SCHEMA_SCRIPT = "ContentSchema.sql";
		private const string SPROC_SCRIPT = "ContentSprocs.sql";

		public ContentServiceInstall()
		{
		}

		protected override void OnCreateSchema()
		{
			RunScript(SCHEMA_SCRIPT);
		}

		protected override void OnCreateStoredProcedures()
		{
			RunScript(SPROC_SCRIPT);
		}

		protected override void OnInitializeMasterData()
		{
			base.OnInitializeMasterData();

			long adminRole = Roles.GetRoleBySystemName(CoreServiceInstall.ADMIN_ROLE_SYS_NAME).Id;
			Roles.AddPermission(Permission.SystemPermission.ContentRead, "Content Read", adminRole);
			Roles.AddPermission(Permission.SystemPermission.ContentPublish, "Content Publish", adminRole);
			Roles.AddPermission(Permission.SystemPermission.ContentClear, "Content Clear", adminRole);
			Roles.AddPermission(Permission.SystemPermission.ContentCategoryAdd, "Content Category Add", adminRole);
			Roles.AddPermission(Permission.SystemPermission.ContentCategoryUpdate, "Content Category Update", adminRole);
			Roles.AddPermission(Permission.SystemPermission.ContentCategoryDelete, "Content Category Delete", adminRole);
			Roles.AddPermission(Permission.SystemPermission.LibraryInfoUpdate, "Library Info Update", adminRole);
		}

		protected override void OnInitializeData()
		{
			base.OnInitializeData();
			ContentStore.ContentChanged();
		}

		/// <summary>
		/// Runs a script of this assembly through the core's script runner.
		/// </summary>
		private static void RunScript(string name)
		{
			string path = Path.Combine(Path.GetTempPath(), "Connectivity.Content." + Guid.NewGuid().ToString("N") + "." + name);
			using (Stream script = Assembly.GetExecutingAssembly().GetManifestResourceStream("Connectivity.Content.Scripts." + name))
			using (FileStream file = File.Create(path))
			{
				script.CopyTo(file);
			}
			try
			{
				SQLScript.ExecuteScript(path);
			}
			finally
			{
				File.Delete(path);
			}
		}
	}
}
