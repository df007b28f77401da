using System;
using System.Collections;
using System.IO;
using System.Web.Hosting;
using System.Xml;

using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Services;

namespace CoreOperationsExample
{
	// 008's calls that have no web caller, made as the code makes them: a sign-in through SecurityService,
	// the token assigned to the thread (SystemPrincipal), then each service through a variable (its
	// [ServiceAPI] sink runs the transaction and the permission check).
	//   CoreOperationsExample.exe [user [password [vault [site web.config]]]]
	// The database is the one App.config names (the server's, scripts/server.sh). Without a vault the
	// vault-side calls (workflow cases, property constraints) are left out.
	public static class Program
	{
		// The category of entity events (022's EventEmailHandler_Entity handles it).
		const string EntityCategory = "3905C0BC-21AF-447c-A395-99B00D7ED918";

		public static int Main(string[] args)
		{
			string user = args.Length > 0 ? args[0] : "Administrator";
			string password = args.Length > 1 ? args[1] : "";
			string vault = args.Length > 2 && args[2].Length > 0 ? args[2] : null;
			string baseDir = AppDomain.CurrentDomain.BaseDirectory;
			string webConfig = args.Length > 3 ? args[3] : Path.Combine(baseDir, "../../../../022_ConnectivityWebServices/site/web.config");

			// As the web services' SecurityExtension does for a call without a ticket: an anonymous
			// principal for the sign-in itself.
			SecurityService security = new SecurityService();
			Token token;
			using (SystemPrincipal.Assign())
				token = security.SignIn(user, password);
			using (SystemPrincipal.Assign(token))
			{
				long userId = SystemIdentity.CurrentIdentity.User.Id;
				Console.WriteLine("signed in: " + user + " (" + userId + ")");
				Events(userId);
				WorkflowDefinitions(Path.Combine(baseDir, "Workflow.xml"));
				Configuration(webConfig, user, password);
				Maintenance();
			}
			if (vault != null)
			{
				Token vaultToken;
				using (SystemPrincipal.Assign())
					vaultToken = security.SignIn(user, password, vault);
				using (SystemPrincipal.Assign(vaultToken))
				{
					Console.WriteLine("signed in to vault " + vault);
					WorkflowCase();
					Constraints();
					VaultMaintenance();
				}
			}
			return 0;
		}

		static void Events(long userId)
		{
			EventService events = new EventService();
			events.CreateSubscription(EntityCategory, 1, 42, 0, userId);
			Console.WriteLine("subscription exists: " + events.SubscriptionExists(EntityCategory, 1, 42, 0, userId));
			NameValuePairs properties = new NameValuePairs();
			properties.Pairs.Add(new NameValuePair("Comment", "example"));
			events.SignalEvent(EntityCategory, 1, 42, 0, userId, "Example object", "Document", properties);
			SignaledSubscriptionsWithEvents signaled = events.GetSignaledSubscriptionsAndMarkForProcess(EntityCategory);
			Console.WriteLine("signaled subscriptions: " + signaled.SignaledSubscriptions.Count + ", events: " + signaled.SignaledEvents.Count);
			foreach (SignaledEvent signal in signaled.SignaledEvents)
			{
				Console.WriteLine("  event " + signal.EventSignaledID + " on " + signal.EntityName + " (" + signal.EntityType + ")");
				events.DeleteSignaledEvent(signal.EventSignaledID);
			}
			events.DeleteSubscriptions(EntityCategory, 1, 42, 0, userId);
			Console.WriteLine("subscription exists after delete: " + events.SubscriptionExists(EntityCategory, 1, 42, 0, userId));
		}

		// The example's workflow, registered under a name of this run (a name is registered once).
		static string WorkflowName = "Review " + DateTime.UtcNow.ToString("yyyyMMddHHmmss");

		static void WorkflowDefinitions(string file)
		{
			XmlDocument definitions = new XmlDocument();
			definitions.Load(file);
			((XmlElement)definitions.SelectSingleNode("/Workflows/Workflow")).SetAttribute("Name", WorkflowName);
			MemoryStream stream = new MemoryStream();
			definitions.Save(stream);
			stream.Position = 0;
			WorkflowService workflows = new WorkflowService();
			Console.WriteLine("workflow " + WorkflowName + " registered: " + workflows.RegisterWorkflowDefinitions(stream));
		}

		static void WorkflowCase()
		{
			WorkflowService workflows = new WorkflowService();
			Workflow workflow = workflows.GetWorkflow(WorkflowName);
			WorkflowRouting routing = workflows.GetWorkflowRouting(workflow, "Standard");
			Console.WriteLine("workflow " + workflow.Name + ", routing " + routing.Name);
			long entityId = DateTime.UtcNow.Ticks % 1000000;
			WorkflowCase workflowCase = workflows.CreateWorkflowCase(workflow, routing, entityId);
			workflowCase = workflows.ActivateWorkflowCase(workflowCase);
			Console.WriteLine("case " + workflowCase.Id + " state " + workflowCase.CurrentStateId);
			WorkflowCaseRoutingMember member = workflows.GetWorkflowCaseRoutingMember(workflowCase, SystemIdentity.CurrentIdentity.User);
			WorkflowActivity submit = workflows.GetWorkflowCaseActivity(workflowCase, "Submit");
			workflowCase = workflows.ExecuteWorkflowCaseActivity(workflowCase, member, submit);
			Console.WriteLine("after Submit: state " + workflows.GetWorkflowCaseByEntity(entityId).CurrentStateId);
		}

		static void Configuration(string webConfig, string user, string password)
		{
			ConfigService config = new ConfigService();
			Console.WriteLine("incremental backup/restore: " + config.GetIncrementalBackupRestoreConfiguration() +
				" (default " + config.GetDefaultIncrementalBackupRestoreConfiguration() + ")");
			config.SetIncrementalBackupRestoreConfiguration(false);
			Console.WriteLine("incremental backup/restore after set: " + config.GetIncrementalBackupRestoreConfiguration());

			// The web.config settings are read and written in the web services' folder: the site's
			// application's (ASP.NET's domain over a site folder, as the web host makes it; Mono maps a
			// web configuration to its folder only in such a domain). Here a site of the example's own:
			// a copy of the site's web.config, the example's assemblies as its bin/.
			string folder = Path.Combine(Path.GetTempPath(), "CoreOperationsExample");
			string bin = Path.Combine(folder, "bin");
			Directory.CreateDirectory(bin);
			File.Copy(webConfig, Path.Combine(folder, "web.config"), true);
			File.Delete(Path.Combine(folder, "web.config.def"));
			foreach (string file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory))
				if (file.EndsWith(".dll") || file.EndsWith(".exe"))
					File.Copy(file, Path.Combine(bin, Path.GetFileName(file)), true);
			SiteConfiguration site = (SiteConfiguration)ApplicationHost.CreateApplicationHost(typeof(SiteConfiguration), "/AutodeskDM/Services", folder);
			site.Show(user, password);
		}

		// ConfigService's web.config settings, called in the site's application after a sign-in there.
		public class SiteConfiguration : MarshalByRefObject
		{
			public void Show(string user, string password)
			{
				SecurityService security = new SecurityService();
				Token token;
				using (SystemPrincipal.Assign())
					token = security.SignIn(user, password);
				using (SystemPrincipal.Assign(token))
				{
					ConfigService config = new ConfigService();
					EmailConfiguration email = config.GetEmailConfiguration();
					Console.WriteLine("e-mail: " + email.EnableEmailNotification + " " + email.SmtpServerName + ":" + email.SmtpServerPort + " from " + email.EmailFrom);
					ImpersonatingUser impersonating = config.GetImpersonatingUser();
					Console.WriteLine("impersonating user: " + (impersonating == null ? "none" : impersonating.UserName));
					Console.WriteLine("remote database server: " + config.GetRemoteDatabaseConfiguration().Enabled);
					Console.WriteLine("execution timeout: " + config.GetConnectionParameter().ExecutionTimeout + " s");
					config.SetConnectionParameter(new ConnectionParameter("900"));
					Console.WriteLine("execution timeout after set: " + config.GetConnectionParameter().ExecutionTimeout + " s (default " + config.GetDefaultConnectionParameter().ExecutionTimeout + " s)");
				}
			}
		}

		static void Constraints()
		{
			// A text property of file iterations (the document part's), as the vault defines them.
			PropertyDefinition text = null;
			using (new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault))
				foreach (PropertyDefinition definition in PropertyDefinitions.GetPropertyDefinitions(EntityClass.FileIteration, PropertyDefinitions.GetOptions.Default))
					if (text == null && string.Compare(definition.DataType, "nvarchar", true) == 0)
						text = definition;
			if (text == null)
			{
				Console.WriteLine("constraints: the vault has no text property of file iterations");
				return;
			}
			PropertyService properties = new PropertyService(EntityClass.FileIteration);
			PropertyConstraint constraint = properties.AddPropertyConstraint(text.Id, -1, PropertyConstraintType.MaximumLength, "200");
			Console.WriteLine("constraint " + constraint.Id + " on " + text.SystemName + ": " + constraint.ConstraintType + " " + constraint.ConstraintExpression);
			constraint = properties.UpdatePropertyConstraint(constraint.Id, "250");
			Console.WriteLine("constraint updated: " + constraint.ConstraintExpression);
			properties.DeletePropertyConstraint(constraint.Id);
			Console.WriteLine("constraint deleted");
		}

		static void VaultMaintenance()
		{
			KnowledgeMasterService master = new KnowledgeMasterService();
			Console.WriteLine("vault indexes fragmented: " + master.IsDBIndexesFragmented());
			KnowledgeVaultService vaults = new KnowledgeVaultService();
			foreach (VaultSite site in vaults.GetAllVaultSites(Environment.MachineName))
				Console.WriteLine("vault " + site.DatabaseName + " at " + site.Server + ": " + site.RootPath + ", database " + vaults.GetVaultDatabaseSize(site.DatabaseName) + " bytes");
		}

		static void Maintenance()
		{
			KnowledgeMasterService master = new KnowledgeMasterService();
			Console.WriteLine("system database size: " + master.GetKnowledgeMasterDBSize());
			Console.WriteLine("days since last backup: " + master.GetNumberOfDaysSinceLastBackup());
			foreach (Site site in master.GetAllSites())
				Console.WriteLine("site " + site.Server);
		}
	}
}
