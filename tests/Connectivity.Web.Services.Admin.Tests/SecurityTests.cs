/*
 * Exercises SecurityService sign-in and sign-out over SOAP against the collection's AdminServer.
 * The Ticket and UserId from a sign-in are wrapped by Header into a SecurityHeader in the
 * namespace of whichever service is called next. Each test then checks which calls pass and which
 * faults come back, compared by their error code. The last test signs into a vault it has just
 * added and shows that each ACL call answers the facility fault.
 */
using System.Xml;
using Xunit;
using static Connectivity.Web.Services.Admin.Tests.AdminServer;

namespace Connectivity.Web.Services.Admin.Tests
{
	// SecurityService: sign-in, the returned SecurityHeader on later calls, sign-out, the ACL calls
	// behind the ObjectBasedSecurity facility (no key: refused).
	[Collection("server")]
	public class SecurityTests
	{
		readonly AdminServer m_server;

		public SecurityTests(AdminServer server)
		{
			m_server = server;
		}

		[Fact]
		public void SignIn2_header_authenticates_the_next_calls_and_a_wrong_password_is_refused()
		{
			// The same sign-in answer can be wrapped for any service; here it is wrapped in
			// AdminService's namespace.
			string header = Header(AdminNs, m_server.SignIn("Administrator", ""));
			XmlDocument users = m_server.Call("AdminService.asmx", AdminNs, "GetAllUsers", "", header);
			Assert.Contains("Administrator", Attributes(users, "User", "Name"));
			Assert.Contains("Guest", Attributes(users, "User", "Name"));

			// SecurityErrCodes.InvalidUserPassword (301): the password does not match; an unknown user likewise.
			Assert.Equal("301", m_server.Fault("SecurityService.asmx", SecurityNs, "SignIn2", "<userName>Administrator</userName><userPassword>wrong</userPassword>"));
			// An unknown user gets the same code as a wrong password, so the fault does not tell
			// the two cases apart.
			Assert.Equal("301", m_server.Fault("SecurityService.asmx", SecurityNs, "SignIn2", "<userName>nobody</userName><userPassword></userPassword>"));
			// No header: the anonymous principal may not call it (CoreErrCodes.TransactionInvalidPrincipal).
			Assert.Equal("106", m_server.Fault("AdminService.asmx", AdminNs, "GetAllUsers", ""));
		}

		[Fact]
		public void SignOut_answers_an_emptied_header_that_no_longer_authenticates()
		{
			// SignOut answers the header it cleared: an empty ticket and user id 0.
			XmlDocument answer = m_server.Call("SecurityService.asmx", SecurityNs, "SignOut", "", Header(SecurityNs, m_server.SignIn("Administrator", "")));
			Assert.Equal("", Text(answer, "Ticket"));
			Assert.Equal("0", Text(answer, "UserId"));

			// SecurityErrCodes.BadAuthenticationToken (300).
			string emptied = "<Ticket></Ticket><UserId>0</UserId>";
			// Sending back exactly what SignOut returned is refused as a bad token (300), not
			// treated like a call with no header at all (106).
			Assert.Equal("300", m_server.Fault("AdminService.asmx", AdminNs, "GetAllRoles", "", Header(AdminNs, emptied)));
		}

		[Fact]
		public void SignIn_into_a_vault_and_the_ACL_calls_refused_behind_the_facility_check()
		{
			// The vault is added with a header in the KnowledgeVault namespace. The sign-in into
			// it then passes the vault name as a third argument, and its header is built for
			// SecurityService.
			m_server.Call("KnowledgeVaultService.asmx", VaultNs, "AddKnowledgeVault", "<vaultName>acl_" + m_server.Suffix + "</vaultName>",
				Header(VaultNs, m_server.SignIn("Administrator", "")));
			// Every ACL call below carries this vault-bound header, not the plain system sign-in.
			string vaultHeader = Header(SecurityNs, m_server.SignIn("Administrator", "", "acl_" + m_server.Suffix));

			// SecurityErrCodes.FeatureNotAvailable (309) with the facility's name: ObjectBasedSecurity has no key here.
			XmlDocument answer;
			// Soap is used rather than Fault so the whole answer is kept, and the fault's param,
			// the facility name, can be read as well as its code.
			m_server.Soap("SecurityService.asmx", SecurityNs, "GetACLsByEntityIds", "<entityIds>" + Longs(1, 2) + "</entityIds>", out answer, vaultHeader);
			Assert.Equal("309", Text(answer, "errorcode"));
			Assert.Equal("ObjectBasedSecurity", Text(answer, "param"));
			// The remaining ACL calls, with and without entries, stop at the same facility check.
			Assert.Equal("309", m_server.Fault("SecurityService.asmx", SecurityNs, "GetAllAccessPermissionsAndGroups", "", vaultHeader));
			Assert.Equal("309", m_server.Fault("SecurityService.asmx", SecurityNs, "UpdateACL", "<entityId>1</entityId><entries/>", vaultHeader));
			Assert.Equal("309", m_server.Fault("SecurityService.asmx", SecurityNs, "GetACLUpdateRestrictions", "<entityId>1</entityId><entries/>", vaultHeader));

			// A vault that does not exist: the vault database can't be opened (CoreErrCodes.TransactionManagementError).
			Assert.Equal("108", m_server.Fault("SecurityService.asmx", SecurityNs, "SignIn", "<userName>Administrator</userName><userPassword></userPassword><knowledgeVault>novault_" + m_server.Suffix + "</knowledgeVault>"));
		}
	}
}
