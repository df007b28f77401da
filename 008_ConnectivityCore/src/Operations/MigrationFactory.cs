/*
 * Builds the ordered chain of migrations that moves a database from one schema version to another.
 * The definitions are deserialized once, in the static constructor, from Migrations.xml in the
 * configured scripts folder. Each request keeps the applicable ones, indexes them by start
 * version, and walks from the start version to the target by following each migration's ToVersion.
 */
using System;
using System.IO;
using System.Collections;
using System.Xml.Serialization;
using Connectivity.Core.Objects;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Util;

namespace Connectivity.Core.Operations
{
	internal class MigrationFactory
	{

		#region "Private Members"

			private static string MIGRATIONS_XML;
			private static Migrations m_configuredMigrations = null;

		#endregion

		#region "Constructors"

			/// <summary>
			/// An exception here, such as one from a missing or malformed file, makes the type
			/// initializer fail, and every later use of the class then throws.
			/// </summary>
			static MigrationFactory()
			{
				MIGRATIONS_XML = "Migrations.xml";
				GetConfiguredMigrations();
			}

			private MigrationFactory()
			{
			}

		#endregion

		#region "Private Methods"

			private static void GetConfiguredMigrations()
			{
				string fullFileName = Path.Combine(DatabaseConfiguration.Instance().SystemMigrateScriptsStore, MIGRATIONS_XML); 
				MigrationDeserializer deserializer = new MigrationDeserializer();
                m_configuredMigrations = deserializer.Deserialize(fullFileName); 
			}

			/// <summary>
			/// Reloads the file if the stored definitions are null. Migration.Applicable decides
			/// which entries qualify; sections only group them.
			/// </summary>
			private static Hashtable GetAvailableMigrations(VaultVersion fromVersion, VaultVersion toVersion, KnowledgeDatabaseType kdbType)
			{
				Hashtable availableMigrations = new Hashtable();

				if (m_configuredMigrations == null)
				{
					GetConfiguredMigrations();
				}

				foreach (Section section in m_configuredMigrations.Sections)
				{
					foreach (Migration migration in section.Migrations)
					{
						if (migration.Applicable(fromVersion,toVersion,kdbType))
						{
                            AddMigration(availableMigrations, migration);
						}
					}
				}

				return availableMigrations;
			}


			/// <summary>
			/// Keeps one migration per start version, preferring the one that reaches furthest.
			/// With 1→2 stored, a 1→3 replaces it, while a later 1→2 would be ignored. Two
			/// migrations with the same start and end raise a configuration error.
			/// </summary>
			private static void AddMigration(Hashtable migrations, Migration newmigration)
			{
				Migration prevmigration = migrations[newmigration.FromVersion] as Migration;
				if (prevmigration != null)
				{
					if (prevmigration.ToVersion == newmigration.ToVersion)
					{
						throw new CoreException(CoreErrCodes.MigrationXmlError, new String[] {"Only one migration can be defined for a single version transition"});
					}
					else if (prevmigration.ToVersion > newmigration.ToVersion)
					{
						return;
					}
				}
				migrations[newmigration.FromVersion] = newmigration;
			}

		#endregion

		#region "Public Methods"

			/// <summary>
			/// Equal versions give an empty list, and a downgrade throws. Example: stored 1→3 and
			/// 3→4 with target 4 yield both, in that order. A gap throws MigrationPathNotFound
			/// naming the original start version, not the version where the walk stopped.
			/// </summary>
			public static ArrayList GetMigrations(VaultVersion fromVersion, VaultVersion toVersion, KnowledgeDatabaseType kdbType)
			{
				// Keeps the start version for error messages, because fromVersion is advanced by
				// the walk.
				VaultVersion from = fromVersion;
				
				if (fromVersion > toVersion)
				{
					throw new CoreException(CoreErrCodes.MigrationPathNotFound, new String[] {from.ToString()});
				}

				ArrayList listOfMigrations = new ArrayList();

				Hashtable availableMigrations = GetAvailableMigrations(fromVersion, toVersion, kdbType);

				while (fromVersion < toVersion)
				{
					Migration currentmigration = availableMigrations[fromVersion] as Migration;
					if (currentmigration == null)
					{
						throw new CoreException(CoreErrCodes.MigrationPathNotFound, new String[] {from.ToString()});
					}
					fromVersion = currentmigration.ToVersion;
					listOfMigrations.Add(currentmigration);
				}

				return listOfMigrations;
			}

			/// <summary>
			/// Same walk as GetMigrations, but returns false instead of throwing for a downgrade or
			/// a gap.
			/// </summary>
			public static bool IsThereAMigrationPath(VaultVersion fromVersion, VaultVersion toVersion, KnowledgeDatabaseType kdbType)
			{
				if (fromVersion > toVersion) { return false; }
				
				bool isthere = true;
				Hashtable availableMigrations = GetAvailableMigrations(fromVersion, toVersion, kdbType);

				while (fromVersion < toVersion)
				{
					Migration currentmigration = availableMigrations[fromVersion] as Migration;
					if (currentmigration == null)
					{
						isthere = false;
						break;
					}
					fromVersion = currentmigration.ToVersion;
				}

				return isthere;
			}
		#endregion
	}
}
