/*
 * Runs the e-mail job over SOAP against the shared server fixture and checks its mail and database
 * effects. Each test inserts its users straight into the system database with a random
 * six-character suffix, so names and addresses differ between runs. It then subscribes and signals
 * events in-process as Administrator, triggers the job with ExecuteJob, and polls the mails
 * captured by the fixture's SMTP listener. Finally it counts the remaining SignaledEvent rows with
 * SQL.
 */
using System;
using System.Collections;
using System.Threading;
using System.Xml;
using Xunit;

using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Services;
using static Connectivity.Core.Operations.Tests.OperationsServer;

namespace Connectivity.Core.Operations.Tests
{
	// JobService over SOAP: the configured handlers, and the e-mail job turning the signaled events of
	// EventService into one mail per subscribed user (022's EventEmailHandler_Entity, System.Net.Mail).
	[Collection("server")]
	public class JobTests
	{
		public const string EntityCategory = "3905C0BC-21AF-447C-A395-99B00D7ED918";
		const string EmailJob = "2695f9b4-9d64-4405-921e-14f7a9a0916c";
		const string ReplicationJob = "d313d634-da61-4d7e-b750-cb07e20998e9";
		readonly OperationsServer m_server;

		public JobTests(OperationsServer server)
		{
			m_server = server;
		}

		[Fact]
		public void The_email_job_mails_each_subscriber_once_and_removes_the_handled_events()
		{
			// Comparing arrays checks both the two ids and their order.
			Assert.Equal(new[] { EmailJob, ReplicationJob }, Attributes(m_server.Call("JobService.asmx", JobNs, "GetAllJobs", ""), "Job", "Id").ToArray());

			string suffix = Guid.NewGuid().ToString("N").Substring(0, 6);
			// The INSERT and SELECT LAST_INSERT_ID() run as one command, so the scalar returned is
			// the new row's id, used as the subscriber's user id.
			long ann = Convert.ToInt64(m_server.Scalar("INSERT INTO " + m_server.SystemDatabase + ".UserGroup (Name, FirstName, LastName, Email, CreateDate) " +
				"VALUES ('ann" + suffix + "', 'Ann', 'Able', 'ann" + suffix + "@localhost', UTC_TIMESTAMP()); SELECT LAST_INSERT_ID()"));
			// Bob signals the events: the mail names him.
			long bob = Convert.ToInt64(m_server.Scalar("INSERT INTO " + m_server.SystemDatabase + ".UserGroup (Name, FirstName, LastName, CreateDate) " +
				"VALUES ('bob" + suffix + "', 'Bob', 'Baker', UTC_TIMESTAMP()); SELECT LAST_INSERT_ID()"));
			EventService events = new EventService();
			using (SystemPrincipal.Assign(SignIn("Administrator", "")))
			{
				// The subscription and Bob's two signals use the same category and argument
				// values, so both events match Ann's subscription.
				events.CreateSubscription(EntityCategory, 1, 501, 0, ann);
				events.SignalEvent(EntityCategory, 1, 501, 0, bob, "Bracket " + suffix, "File", null);
				// The same event signaled twice must appear twice in the one mail (checked below),
				// not merged.
				events.SignalEvent(EntityCategory, 1, 501, 0, bob, "Bracket " + suffix, "File", null);
				// Nobody subscribed to entity 502: its event stays for a later run.
				events.SignalEvent(EntityCategory, 1, 502, 0, 2, "Plate " + suffix, "File", null);
			}

			m_server.Call("JobService.asmx", JobNs, "ExecuteJob", "<jobId>" + EmailJob + "</jobId>");
			string mail = null;
			// The iterator sleeps 100 ms after each miss, so the loop waits at most about 5
			// seconds for the mail to reach the listener.
			for (int i = 0; i < 50 && mail == null; i++, Thread.Sleep(100))
				mail = m_server.Mails.Find(m => m.Contains("To: ann" + suffix + "@localhost"));
			Assert.NotNull(mail);
			// Both events must arrive in a single mail to Ann, not one mail per event.
			Assert.Single(m_server.Mails.FindAll(m => m.Contains("To: ann" + suffix + "@localhost")));
			Assert.Contains("Subject: Vault event notification", mail);
			Assert.Contains("Ann Able", mail);
			// Splitting on a phrase yields one more piece than its occurrences: two occurrences
			// give three pieces, and 3 - 1 = 2.
			Assert.Equal(2, mail.Split(new[] { "Object: Bracket " + suffix }, StringSplitOptions.None).Length - 1);
			Assert.Equal(2, mail.Split(new[] { "User: Bob Baker" }, StringSplitOptions.None).Length - 1);
			Assert.Contains("EntityDataCommandRequest.aspx?", mail);
			// The unsubscribed 502 event's object name must not leak into Ann's mail.
			Assert.DoesNotContain("Plate", mail);

			using (SystemPrincipal.Assign(SignIn("Administrator", "")))
			{
				// The general subscription stays; the events mailed are gone, the other is left (marked).
				Assert.True(events.SubscriptionExists(EntityCategory, 1, 501, 0, ann));
				// Both 501 rows were mailed, so none remain.
				Assert.Equal(0L, Convert.ToInt64(m_server.Scalar("SELECT COUNT(*) FROM " + m_server.SystemDatabase + ".SignaledEvent WHERE EntityId = 501")));
				Assert.Equal(1L, Convert.ToInt64(m_server.Scalar("SELECT COUNT(*) FROM " + m_server.SystemDatabase + ".SignaledEvent WHERE EntityId = 502")));
			}

			// JobErrCodes.JobIdNotFound (603); a job id that is no Guid is refused before any job runs.
			Assert.Equal("603", m_server.Fault("JobService.asmx", JobNs, "ExecuteJob", "<jobId>" + Guid.Empty + "</jobId>"));
			// Only the fault status is asserted here; its error code is not checked.
			m_server.Fault("JobService.asmx", JobNs, "ExecuteJob", "<jobId>job</jobId>");
		}

		[Fact]
		public void The_email_job_removes_the_handled_events_of_each_of_a_users_subscriptions()
		{
			string suffix = Guid.NewGuid().ToString("N").Substring(0, 6);
			long cy = Convert.ToInt64(m_server.Scalar("INSERT INTO " + m_server.SystemDatabase + ".UserGroup (Name, FirstName, LastName, Email, CreateDate) " +
				"VALUES ('cy" + suffix + "', 'Cy', 'Cole', 'cy" + suffix + "@localhost', UTC_TIMESTAMP()); SELECT LAST_INSERT_ID()"));
			EventService events = new EventService();
			using (SystemPrincipal.Assign(SignIn("Administrator", "")))
			{
				// One user, two subscriptions, both signaled before the job runs.
				events.CreateSubscription(EntityCategory, 1, 601, 0, cy);
				// A second subscription for the same user, so one job run has to handle events
				// from two subscriptions.
				events.CreateSubscription(EntityCategory, 1, 602, 0, cy);
				events.SignalEvent(EntityCategory, 1, 601, 0, 2, "Gear " + suffix, "File", null);
				events.SignalEvent(EntityCategory, 1, 602, 0, 2, "Axle " + suffix, "File", null);
			}

			m_server.Call("JobService.asmx", JobNs, "ExecuteJob", "<jobId>" + EmailJob + "</jobId>");
			string mail = null;
			// Same bounded poll as the first test, about 5 seconds at most.
			for (int i = 0; i < 50 && mail == null; i++, Thread.Sleep(100))
				mail = m_server.Mails.Find(m => m.Contains("To: cy" + suffix + "@localhost"));
			Assert.NotNull(mail);
			Assert.Contains("Object: Gear " + suffix, mail);
			// Both objects in one mail show the job gathers all of a user's subscriptions into
			// that mail.
			Assert.Contains("Object: Axle " + suffix, mail);

			// Both events were mailed, so both are gone.
			Assert.Equal(0L, Convert.ToInt64(m_server.Scalar("SELECT COUNT(*) FROM " + m_server.SystemDatabase + ".SignaledEvent WHERE EntityId IN (601, 602)")));
		}
	}
}
