using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Xunit;

using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Services;
using static Connectivity.Core.Operations.Tests.OperationsServer;

namespace Connectivity.Core.Operations.Tests
{
	// The core PropertyService's constraints in a vault, and ConfigService's settings kept in the
	// system database, in-process as a caller signed in to the vault makes them; its web.config
	// settings in the site's application.
	[Collection("server")]
	public class ConstraintConfigTests
	{
		readonly OperationsServer m_server;

		public ConstraintConfigTests(OperationsServer server)
		{
			m_server = server;
		}

		long Insert(string vault, string sql)
		{
			return Convert.ToInt64(m_server.Scalar("USE `" + vault + "`; " + sql + "; SELECT LAST_INSERT_ID()"));
		}

		[Fact]
		public void Constraints_are_tested_against_the_tip_iterations_of_their_entity_types()
		{
			string vault = m_server.Vault("pc");
			// A part type of file iterations, a text property and one part whose tip iteration holds "PN-000042".
			long type = Insert(vault, "INSERT INTO EntityType (Name, RequiredBySystem, EntityClassId) VALUES ('Part', 0, 10)");
			long def = Convert.ToInt64(m_server.Scalar("USE `" + vault + "`; INSERT INTO PropertyDef (EntityClassId, SourceId, FriendlyName, SystemName, DataType) VALUES (10, 2, 'Part Number', 'PartNumber', 'nvarchar'); SELECT PREVIOUS VALUE FOR PropertyIdSeq"));
			long master = Insert(vault, "INSERT INTO Entity (EntityClassId, EntityTypeId, CreateDate, CreateUserId) VALUES (9, " + type + ", UTC_TIMESTAMP(), 2)");
			long iteration = Insert(vault, "INSERT INTO Entity (EntityClassId, EntityTypeId, CreateDate, CreateUserId) VALUES (10, " + type + ", UTC_TIMESTAMP(), 2)");
			Insert(vault, "INSERT INTO Iteration (IterationId, MasterId, IterationNumber) VALUES (" + iteration + ", " + master + ", 1);" +
				"INSERT INTO Master (MasterId, TipIterationId, TipCommittedIterationId) VALUES (" + master + ", " + iteration + ", " + iteration + ");" +
				"INSERT INTO Property (EntityId, PropertyDefId, Value) VALUES (" + iteration + ", " + def + ", 'PN-000042')");
			Func<long> violations = () => Convert.ToInt64(m_server.Scalar("SELECT COUNT(*) FROM `" + vault + "`.PropConstraintViolation WHERE MasterId = " + master));

			PropertyService properties = new PropertyService(EntityClass.FileIteration);
			using (SystemPrincipal.Assign(SignIn("Administrator", "", vault)))
			{
				Assert.Equal(def, properties.FindPropertyDefinition(def).Id);

				// A default constraint (all types): the value is 9 long.
				PropertyConstraint longest = properties.AddPropertyConstraint(def, -1, PropertyConstraintType.MaximumLength, "5");
				Assert.Equal(1L, violations());
				properties.UpdatePropertyConstraint(longest.Id, "20");
				Assert.Equal(0L, violations());

				// A constraint of the part type shadows the default one for parts, until it is deleted.
				PropertyConstraint typed = properties.AddPropertyConstraint(def, type, PropertyConstraintType.MaximumLength, "3");
				Assert.Equal(1L, violations());
				Iteration tip = new Iteration(iteration, DateTime.UtcNow, 2, "Administrator", true, master, 1, "", type, true);
				PropertyConstraintFailure failure = Assert.IsType<PropertyConstraintFailure>(Assert.Single(properties.TestConstraints(new List<Iteration> { tip })));
				Assert.Equal(typed.Id, failure.PropertyConstraintId);
				properties.DeletePropertyConstraint(typed.Id);
				Assert.Equal(0L, violations());

				// CorePropertyErrCodes.InvalidConstraintExpression, InvalidPropertyConstraintEntityTypeId; CoreErrCodes.BadId.
				Assert.Equal(CorePropertyErrCodes.InvalidConstraintExpression, Assert.Throws<EncodableException>(() => properties.AddPropertyConstraint(def, -1, PropertyConstraintType.Case, "Shouting")).Code);
				Assert.Equal(CorePropertyErrCodes.InvalidPropertyConstraintEntityTypeId, Assert.Throws<EncodableException>(() => properties.AddPropertyConstraint(def, 0, PropertyConstraintType.MaximumLength, "3")).Code);
				Assert.Equal(CoreErrCodes.BadId, Assert.Throws<CoreException>(() => properties.DeletePropertyConstraint(typed.Id)).Code);
			}
		}

		// Files the document service adds have no entity type: a default constraint (all types) is
		// tested against them, when it is added and in a batch of their tip iterations.
		[Fact]
		public void A_default_constraint_is_tested_against_the_files_the_document_service_added()
		{
			const string DocNs = "http://AutodeskDM/Services/Document/01/02/2007/";
			string vault = m_server.Vault("fc");
			string header = m_server.Header(DocNs, "Administrator", "", vault);
			string root = Attributes(m_server.Call("DocumentService.asmx", DocNs, "GetFolderRoot", "", header), "GetFolderRootResult", "Id")[0];
			Func<string, int, System.Xml.XmlDocument> add = (name, size) => m_server.Call("DocumentService.asmx", DocNs, "AddFile", "<folderId>" + root + "</folderId><fileName>" + name +
				"</fileName><comment /><lastWrite>2024-05-01T10:00:00Z</lastWrite><dependFileIds /><dependSources /><attachFileIds /><attachSources /><fileClassification>None</fileClassification>" +
				"<hidden>false</hidden><fileContents>" + Convert.ToBase64String(new byte[size]) + "</fileContents>", header);
			add("small.ipt", 5);
			System.Xml.XmlDocument large = add("large.ipt", 20);
			long master = long.Parse(Attributes(large, "AddFileResult", "MasterId")[0]), iteration = long.Parse(Attributes(large, "AddFileResult", "Id")[0]);
			// The file's size, as indexing stored it (a derived definition).
			long size = Convert.ToInt64(m_server.Scalar("SELECT PropertyDefId FROM `" + vault + "`.PropertyDef WHERE SourceId = 2 AND SystemName = 'FileSize'"));
			Func<string> violations = () => Convert.ToString(m_server.Scalar("SELECT GROUP_CONCAT(MasterId) FROM `" + vault + "`.PropConstraintViolation"));

			PropertyService properties = new PropertyService(EntityClass.FileIteration);
			using (SystemPrincipal.Assign(SignIn("Administrator", "", vault)))
			{
				PropertyConstraint largest = properties.AddPropertyConstraint(size, -1, PropertyConstraintType.MaximumValue, "10");
				Assert.Equal(master.ToString(), violations());
				Iteration tip = new Iteration(iteration, DateTime.UtcNow, 2, "Administrator", true, master, 1, "", null, true);
				Assert.Equal(largest.Id, Assert.IsType<PropertyConstraintFailure>(Assert.Single(properties.TestConstraints(new List<Iteration> { tip }))).PropertyConstraintId);
				properties.DeletePropertyConstraint(largest.Id);
				Assert.Equal("", violations());
			}
		}

		[Fact]
		public void The_incremental_backup_setting_stays_off_behind_its_facility_check()
		{
			ConfigService config = new ConfigService();
			using (SystemPrincipal.Assign(SignIn("Administrator", "")))
			{
				Assert.True(config.GetDefaultIncrementalBackupRestoreConfiguration());
				// IncrementalBackupRestore is a facility without a key here: the setting reads false
				// and a write is ignored (no option is stored).
				config.SetIncrementalBackupRestoreConfiguration(true);
				Assert.False(config.GetIncrementalBackupRestoreConfiguration());
				Assert.Equal(0L, Convert.ToInt64(m_server.Scalar("SELECT COUNT(*) FROM " + m_server.SystemDatabase + ".KnowledgeOption WHERE OptionName = 'IncrementalBackupRestoreEnabled'")));
			}
		}

		[Fact]
		public void A_web_config_setting_is_read_set_and_read_back_in_the_sites_application()
		{
			// The site's application (ASP.NET's domain over the server's site folder, as the web host
			// makes it) runs the calls: there the web services' folder is the site's.
			InSite site = InSite.Open(m_server.SiteFolder);
			string webConfig = Path.Combine(m_server.SiteFolder, "web.config");

			Assert.Equal(new[] { "600", "900" }, site.SetExecutionTimeout("Administrator", "", "900"));
			Assert.Contains("executionTimeout=\"900\"", File.ReadAllText(webConfig));
			// The first write keeps the file as it was (web.config.def, the defaults).
			Assert.Contains("executionTimeout=\"600\"", File.ReadAllText(webConfig + ".def"));
			Assert.Equal(new[] { "900", "600" }, site.SetExecutionTimeout("Administrator", "", "600"));
		}
	}
}
