/*
 * Calls the knowledge library service proxy against a ClientServer fixture shared by the class.
 * Partitions and libraries are added, looked up in every way the service offers, and then deleted.
 * Anonymous additions and additions with a blank name are checked for their error codes.
 */
using System;
using System.Web.Services.Protocols;
using ClientLibraries.Tests;
using Connectivity.Proxies.Security;
using Connectivity.Proxies.Utils;
using CreateVault.KnowledgeLibrary;
using Xunit;

namespace CreateVault.KnowledgeLibrary.Tests
{
	public class KnowledgeLibraryTests : IClassFixture<ClientServer>
	{
		readonly ClientServer m_server;

		public KnowledgeLibraryTests(ClientServer server)
		{
			m_server = server;
		}

		/// <summary>
		/// Points the proxy at the fixture's host. A signed-in service signs in as Administrator
		/// with an empty password on every call and copies the user id and ticket into the security
		/// header, while an anonymous one sends no header.
		/// </summary>
		KnowledgeLibraryService Service(bool signedIn)
		{
			KnowledgeLibraryService service = new KnowledgeLibraryService();
			service.Url = SecurityUtilities.AdjustWebMethodUrlHostName(service.Url, m_server.Host);
			if (signedIn)
			{
				SecurityContext context = SecurityServiceMethods.SignIn(m_server.Host, "Administrator", "", null);
				service.SecurityHeaderValue = new SecurityHeader();
				service.SecurityHeaderValue.UserId = context.UserID;
				service.SecurityHeaderValue.Ticket = context.Ticket;
			}
			return service;
		}

		[Fact]
		public void Libraries_and_partitions_are_added_found_and_deleted()
		{
			KnowledgeLibraryService service = Service(true);
			service.AddLibraryPartition("P1", "Partition one");
			service.AddLibraryPartition("P2", "Partition two");
			service.AddLibraryPartitionUpdateAssociation("P1", "P2");
			LibraryPartition p1 = Array.Find(service.GetAllLibraryPartitions(), p => p.Id == "P1");
			Assert.Equal("Partition one", p1.DispName);
			// Associating P1 with P2 shows up as P2 in P1's update associations.
			Assert.Equal(new[] { "P2" }, p1.UpdateAssocArray);

			Guid guid = Guid.NewGuid();
			KnowledgeLibrary added = service.AddKnowledgeLibrary("Lib1", guid, "P1");
			Assert.Equal(guid, added.LibraryGuid);
			// Assert.Single needs exactly one result from each lookup: by id, by guid and
			// partition, by partition, and by name.
			Assert.Equal(added.Id, Assert.Single(service.FindKnowledgeLibrariesByIds(new[] { added.Id })).Id);
			Assert.Equal(added.Id, Assert.Single(service.FindKnowledgeLibraries(new[] { guid }, "P1")).Id);
			Assert.Equal(added.Id, Assert.Single(service.FindKnowledgeLibrariesByPartitionId("P1")).Id);
			Assert.Equal(added.Id, Assert.Single(service.FindKnowledgeLibrariesByNames(new[] { "Lib1" })).Id);
			Assert.Contains(service.GetAllKnowledgeLibraries(), l => l.Name == "Lib1");
			Assert.Equal(CompatStatus.EqualToSystem, service.GetSiteCompatibilityWithKnowledgeLibrary("Lib1").Status);

			KnowledgeLibrary second = service.AddKnowledgeLibrary("Lib2", Guid.NewGuid(), "P1");
			service.DeleteLibraryById(second.Id);
			service.DeleteLibraryByName("Lib1");
			// An empty result may come back as null, which is taken as an empty array.
			Assert.Empty(service.FindKnowledgeLibrariesByPartitionId("P1") ?? new KnowledgeLibrary[0]);
		}

		[Fact]
		public void Adding_needs_a_sign_in_and_a_name()
		{
			// CoreErrCodes.TransactionInvalidPrincipal: no security header, no principal.
			SoapException anonymous = Assert.Throws<SoapException>(() => Service(false).AddKnowledgeLibrary("Anon", Guid.NewGuid(), "P1"));
			Assert.Equal("106", SoapExceptionParser.GetErrorCode(anonymous));
			// CoreErrCodes.IllegalNullParam.
			SoapException blank = Assert.Throws<SoapException>(() => Service(true).AddKnowledgeLibrary(" ", Guid.NewGuid(), null));
			Assert.Equal("155", SoapExceptionParser.GetErrorCode(blank));
		}
	}
}
