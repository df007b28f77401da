/*
 * Drives EventService and WorkflowService in the test process against the shared server. Each call
 * runs under a principal assigned from SignIn for the length of its using block, either
 * system-only or in a vault. The event test takes one signal from subscription through signaling,
 * marking, clearing and deletion. The workflow tests register the definitions from Workflow.xml
 * under a unique name. They then create, activate and advance a case, checking which routing
 * members may run which activities.
 */
using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Xml;
using Xunit;

using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Services;
using static Connectivity.Core.Operations.Tests.OperationsServer;

namespace Connectivity.Core.Operations.Tests
{
	// EventService and WorkflowService/WorkflowDefinition in-process, signed in as the code signs in.
	[Collection("server")]
	public class EventWorkflowTests
	{
		/// <summary>
		/// The "server" collection's shared OperationsServer, handed in by xUnit.
		/// </summary>
		readonly OperationsServer m_server;

		public EventWorkflowTests(OperationsServer server)
		{
			m_server = server;
		}

		[Fact]
		public void Events_are_signaled_marked_cleared_and_subscribed_per_signal()
		{
			// A fixed category lets the count query below see only this test's rows.
			const string category = "0A1B2C3D-0000-4000-8000-00000000AA01";
			EventService events = new EventService();
			using (SystemPrincipal.Assign(SignIn("Administrator", "")))
			{
				// The same five arguments identify one subscription across these calls.
				Assert.False(events.SubscriptionExists(category, 7, 70, 0, 2));
				events.CreateSubscription(category, 7, 70, 0, 2);
				// Creating the same subscription twice leaves one row, as the count shows.
				events.CreateSubscription(category, 7, 70, 0, 2);
				Assert.True(events.SubscriptionExists(category, 7, 70, 0, 2));
				Assert.Equal(1L, Convert.ToInt64(m_server.Scalar("SELECT COUNT(*) FROM " + m_server.SystemDatabase + ".EventSubscription WHERE EventCategoryId = '" + category + "'")));

				// Users to notify get a subscription to this one signal.
				NameValuePairs properties = new NameValuePairs();
				properties.Pairs.Add(new NameValuePair("State", "Released"));
				// User 3 is listed to notify, so a subscription tied to this signal is made for
				// user 3.
				events.SignalEventAndNotifyUsers(category, 7, 71, 0, 2, "Shaft", "File", properties, new ArrayList { 3L });
				// Returns the signal and marks it as handed out.
				ArrayList signaled = events.GetSignaledEventsAndMarkForProcess(category);
				SignaledEvent signal = Assert.IsType<SignaledEvent>(Assert.Single(signaled));
				Assert.Equal("Shaft", signal.EntityName);
				Assert.Equal("Released", ((NameValuePair)Assert.Single(signal.Properties)).Val);
				Assert.True(events.SubscriptionExistsForEventSignal(category, 7, 71, 0, 3, signal.EventSignaledID));
				// Marked: not handed out again until the mark is cleared.
				Assert.Empty(events.GetSignaledEventsAndMarkForProcess(category));
				// Clearing the mark lets GetSignaledSubscriptionsAndMarkForProcess pick the signal
				// up with its subscription.
				events.ClearMarkForProcessing(signal.EventSignaledID);
				SignaledSubscriptionsWithEvents withEvents = events.GetSignaledSubscriptionsAndMarkForProcess(category);
				EventSubscription subscription = Assert.IsType<EventSubscription>(Assert.Single(withEvents.SignaledSubscriptions));
				Assert.Equal(3L, subscription.UserID);
				Assert.Equal(signal.EventSignaledID, subscription.EventSignaledID);
				Assert.Single(withEvents.SignaledEvents);

				// Removes the signal's subscription, the signal, then the base subscription,
				// leaving nothing for the checks below.
				events.DeleteSubscriptionForEventSignal(category, 7, 71, 0, 3, signal.EventSignaledID);
				events.DeleteSignaledEvent(signal.EventSignaledID);
				events.DeleteSubscriptions(category, 7, 70, 0, 2);
				Assert.False(events.SubscriptionExists(category, 7, 70, 0, 2));
				Assert.False(events.SubscriptionExistsForEventSignal(category, 7, 71, 0, 3, signal.EventSignaledID));

				// CoreErrCodes.IllegalNullParam: a signal needs a category, an entity name and type.
				Assert.Equal(CoreErrCodes.IllegalNullParam, Assert.Throws<CoreException>(() => events.SignalEvent(category, 7, 71, 0, 2, " ", "File", null)).Code);
				// An empty category is refused the same way.
				Assert.Equal(CoreErrCodes.IllegalNullParam, Assert.Throws<CoreException>(() => events.CreateSubscription("", 7, 70, 0, 2)).Code);
			}
		}

		[Fact]
		public void A_registered_workflow_runs_a_case_in_a_vault_from_state_to_state()
		{
			string vault = m_server.Vault("wf");
			// A random suffix is needed because a name registers only once and the server is
			// shared between tests.
			string name = "Review " + Guid.NewGuid().ToString("N").Substring(0, 6);
			XmlDocument definitions = new XmlDocument();
			definitions.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Workflow.xml"));
			((XmlElement)definitions.SelectSingleNode("/Workflows/Workflow")).SetAttribute("Name", name);
			// One stream serves both registrations; its Position is reset before each read.
			MemoryStream stream = new MemoryStream();
			definitions.Save(stream);

			WorkflowService workflows = new WorkflowService();
			User guest;
			using (SystemPrincipal.Assign(SignIn("Administrator", "")))
			{
				// Looking up the Guest user needs a transaction on the system database.
				using (new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem))
					guest = Users.GetUserBySystemName("Guest");
				stream.Position = 0;
				Assert.True(workflows.RegisterWorkflowDefinitions(stream));
				// A name is registered once.
				stream.Position = 0;
				// Registering the same name again fails as a database error.
				Assert.Equal(CoreErrCodes.DatabaseError, Assert.Throws<CoreException>(() => workflows.RegisterWorkflowDefinitions(stream)).Code);
				Assert.Equal(CoreErrCodes.IllegalNullParam, Assert.Throws<CoreException>(() => workflows.RegisterWorkflowDefinitions(" ")).Code);
			}

			// Case work happens inside the vault, so the second sign-in names it.
			using (SystemPrincipal.Assign(SignIn("Administrator", "", vault)))
			{
				Workflow workflow = workflows.GetWorkflow(name);
				Assert.Equal(name, workflow.Name);
				WorkflowRouting routing = workflows.GetWorkflowRouting(workflow, "Standard");
				// The Standard routing is the workflow's default.
				Assert.Equal(routing.Id, workflow.DefaultRouting);

				// Entity id 9001 ties the case to an entity, and GetWorkflowCaseByEntity finds it
				// by that id later.
				WorkflowCase workflowCase = workflows.ActivateWorkflowCase(workflows.CreateWorkflowCase(workflow, routing, 9001));
				Assert.Equal(workflow.InitialState, workflowCase.CurrentStateId);
				WorkflowCaseRoutingMember member = workflows.GetWorkflowCaseRoutingMember(workflowCase, SystemIdentity.CurrentIdentity.User);
				// The signed-in Administrator is user 2.
				Assert.Equal(2L, member.UserId);

				WorkflowActivity submit = workflows.GetWorkflowCaseActivity(workflowCase, "Submit");
				workflowCase = workflows.ExecuteWorkflowCaseActivity(workflowCase, member, submit);
				Assert.Equal(submit.NextStateId, workflowCase.CurrentStateId);
				WorkflowActivity approve = workflows.GetWorkflowCaseActivity(workflowCase, "Approve");
				// WorkflowErrCodes.ActionDenied: an activity none of the member's roles may run (the Guest
				// is an Author only), an activity of another state.
				WorkflowCaseRoutingMember author = workflows.GetWorkflowCaseRoutingMember(workflowCase, guest);
				// The Guest's routing roles do not allow Approve, so the call is refused.
				Assert.Equal(WorkflowErrCodes.ActionDenied, Assert.Throws<WorkflowException>(() => workflows.ExecuteWorkflowCaseActivity(workflowCase, author, approve)).Code);
				workflows.ExecuteWorkflowCaseActivity(workflowCase, member, approve);
				Assert.Equal(approve.NextStateId, workflows.GetWorkflowCaseByEntity(9001).CurrentStateId);
				Assert.NotEqual(submit.NextStateId, approve.NextStateId);
				// Submit belongs to the earlier state, so it is refused once the case is approved.
				Assert.Equal(WorkflowErrCodes.ActionDenied, Assert.Throws<WorkflowException>(() => workflows.ExecuteWorkflowCaseActivity(workflowCase, member, submit)).Code);
				// A refused activity leaves the case in the approved state.
				Assert.Equal(approve.NextStateId, workflows.GetWorkflowCaseByEntity(9001).CurrentStateId);
			}
		}

		[Fact]
		public void A_user_added_through_AdminService_is_a_routing_member_and_moves_a_case()
		{
			string vault = m_server.Vault("wf");
			string suffix = Guid.NewGuid().ToString("N").Substring(0, 6), name = "Review " + suffix, ann = "ann_" + suffix;
			// Swaps the workflow name and the Guest member for the new user in the XML text, so
			// ann takes the Guest's place in the routing.
			string xml = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Workflow.xml"))
				.Replace("\"Review\"", "\"" + name + "\"").Replace("\"Guest\"", "\"" + ann + "\"");
			WorkflowService workflows = new WorkflowService();
			AdminService admin = new AdminService();
			using (SystemPrincipal.Assign(SignIn("Administrator", "")))
			{
				long vaultId;
				using (new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem))
					vaultId = KnowledgeVaults.GetKnowledgeVault(vault).Id;
				// Adds ann with access to the vault by its id, so the vault sign-in below
				// succeeds.
				admin.AddUser(ann, "a1", "Ann", "A", "", true, null, new[] { vaultId }, null);
				Assert.True(workflows.RegisterWorkflowDefinitions(new MemoryStream(Encoding.UTF8.GetBytes(xml))));
			}
			using (SystemPrincipal.Assign(SignIn(ann, "a1", vault)))
			{
				Workflow workflow = workflows.GetWorkflow(name);
				WorkflowCase workflowCase = workflows.ActivateWorkflowCase(workflows.CreateWorkflowCase(workflow, workflows.GetWorkflowRouting(workflow, "Standard"), 9002));
				WorkflowCaseRoutingMember member = workflows.GetWorkflowCaseRoutingMember(workflowCase, SystemIdentity.CurrentIdentity.User);
				WorkflowActivity submit = workflows.GetWorkflowCaseActivity(workflowCase, "Submit");
				// Ann, signed in to the vault with her own password, is a routing member allowed
				// to run Submit.
				Assert.Equal(submit.NextStateId, workflows.ExecuteWorkflowCaseActivity(workflowCase, member, submit).CurrentStateId);
			}
		}
	}
}
