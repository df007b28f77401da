/*
 * Drives AdminService over SOAP as the administrator through the shared AdminServer fixture. One
 * test covers users, roles and permissions; the other covers groups, nesting, group roles and
 * vault access. The constructor signs in and wraps the ticket in an AdminService SecurityHeader,
 * which Call and Fault attach to each request. Call asserts HTTP 200 and Fault asserts HTTP 500
 * and returns the error code. Every created name carries the fixture's Suffix, so repeated runs
 * and other tests on the same server do not collide.
 */
using System.Xml;
using Xunit;
using static Connectivity.Web.Services.Admin.Tests.AdminServer;

namespace Connectivity.Web.Services.Admin.Tests
{
	// AdminService over SOAP as the administrator: users and roles, groups and membership.
	[Collection("server")]
	public class AdminTests
	{
		const string Admin = "AdminService.asmx";
		readonly AdminServer m_server;
		readonly string m_header;

		public AdminTests(AdminServer server)
		{
			m_server = server;
			// xUnit builds a new instance for each test, so each test signs in again and gets its
			// own ticket.
			m_header = Header(AdminNs, server.SignIn("Administrator", ""));
		}

		XmlDocument Call(string method, string body)
		{
			return m_server.Call(Admin, AdminNs, method, body, m_header);
		}

		string Fault(string method, string body)
		{
			return m_server.Fault(Admin, AdminNs, method, body, m_header);
		}

		/// <summary>
		/// The vault and license arrays are sent empty; with no roles given, Longs yields an empty
		/// roleIdArray. The echoed name and a non-system flag are checked before the Id attribute
		/// is parsed.
		/// </summary>
		long AddUser(string name, string password, params long[] roles)
		{
			XmlDocument answer = Call("AddUser", "<userName>" + name + "</userName><password>" + password + "</password><firstName>F</firstName>" +
				"<lastName>" + name + "</lastName><email>" + name + "@localhost</email><isActive>true</isActive><roleIdArray>" + Longs(roles) + "</roleIdArray><vaultIdArray/><licenseIdArray/>");
			Assert.Equal(name, Attribute(answer, "AddUserResult", "Name"));
			Assert.Equal("false", Attribute(answer, "AddUserResult", "IsSys"));
			return long.Parse(Attribute(answer, "AddUserResult", "Id"));
		}

		long AddGroup(string name)
		{
			// The group is made active with no roles or vaults, and its new id is parsed from the
			// answer's Id attribute.
			XmlDocument answer = Call("AddGroup", "<groupName>" + name + "</groupName><isActive>true</isActive><emailDL>" + name + "@localhost</emailDL><roleIdArray/><vaultIdArray/>");
			Assert.Equal(name, Attribute(answer, "AddGroupResult", "Name"));
			return long.Parse(Attribute(answer, "AddGroupResult", "Id"));
		}

		[Fact]
		public void Users_and_roles()
		{
			string ann = "ann_" + m_server.Suffix, bob = "bob_" + m_server.Suffix;
			// ann starts with role 1 and bob with none, so their role and permission lists differ
			// below.
			long annId = AddUser(ann, "a1", 1);
			long bobId = AddUser(bob, "b1");
			// The first set holds every user on the server, so this checks that the three names
			// are among them.
			Assert.Subset(new System.Collections.Generic.HashSet<string>(Attributes(Call("GetAllUsers", ""), "User", "Name")),
				new System.Collections.Generic.HashSet<string> { ann, bob, "Administrator" });
			// CoreErrCodes.UserAlreadyExists (143).
			Assert.Equal("143", Fault("AddUser", "<userName>" + ann + "</userName><password>x</password><firstName/><lastName/><email/><isActive>true</isActive><roleIdArray/><vaultIdArray/><licenseIdArray/>"));

			// Roles: the seeded Administrator role and its permissions; given and taken.
			Assert.Contains("Administrator", Attributes(Call("GetAllRoles", ""), "Role", "Name"));
			Assert.Equal(new[] { "1" }, Attributes(Call("GetRolesByUserId", "<userId>" + annId + "</userId>"), "Role", "Id").ToArray());
			// The seeded Administrator role has a system name: a system role.
			Assert.Equal(new[] { "true" }, Attributes(Call("GetRolesByUserId", "<userId>" + annId + "</userId>"), "Role", "IsSys").ToArray());
			Assert.Empty(Attributes(Call("GetRolesByUserId", "<userId>" + bobId + "</userId>"), "Role", "Id"));
			int rolePermissions = Attributes(Call("GetPermissionsByRoleId", "<roleId>1</roleId>"), "Permis", "Id").Count;
			Assert.True(rolePermissions > 20);
			// Role 1 is ann's only role, so her permission count must equal the role's.
			Assert.Equal(rolePermissions, Attributes(Call("GetPermissionsByUserId", "<userId>" + annId + "</userId>"), "Permis", "Id").Count);
			Call("AddUserRole", "<userId>" + bobId + "</userId><roleId>1</roleId>");
			// After the grant, bob's info shows role 1 under the name Administrator.
			Assert.Equal(new[] { "Administrator" }, Attributes(Call("GetUserInfoByUserId", "<userId>" + bobId + "</userId>"), "Roles", "Name").ToArray());
			Call("DeleteUserRole", "<userId>" + bobId + "</userId><roleId>1</roleId>");
			Assert.Empty(Attributes(Call("GetPermissionsByUserId", "<userId>" + bobId + "</userId>"), "Permis", "Id"));
			// Text returns null only when no GetAllLicensesResult element exists; an empty element
			// would give "".
			Assert.Null(Text(Call("GetAllLicenses", ""), "GetAllLicensesResult"));

			// Updates: info (name, active), details, password.
			Call("UpdateUserInfo", "<userId>" + bobId + "</userId><userName>" + bob + "x</userName><firstName>Bo</firstName><lastName>B</lastName><email>b@localhost</email>" +
				"<isActive>false</isActive><roleIdArray/><vaultIdArray/><licenseIdArray/>");
			// Reads bob back by id, because the update changed his name and set him inactive.
			XmlDocument bobAnswer = Call("GetUserByUserId", "<userId>" + bobId + "</userId>");
			Assert.Equal(bob + "x", Attribute(bobAnswer, "GetUserByUserIdResult", "Name"));
			Assert.Equal("false", Attribute(bobAnswer, "GetUserByUserIdResult", "IsActive"));
			Call("UpdateUser", "<userId>" + annId + "</userId><firstName>Ann</firstName><lastName>Lee</lastName><email>ann@example.invalid</email>");
			Assert.Equal("ann@example.invalid", Attribute(Call("GetUserInfoByUserId", "<userId>" + annId + "</userId>"), "User", "Email"));
			Call("UpdatePassword", "<userId>" + annId + "</userId><password>a2</password>");
			// The new password signs in; the old one is then refused with the server's error code.
			Assert.Contains("<UserId>" + annId + "</UserId>", m_server.SignIn(ann, "a2"));
			Assert.Equal("301", m_server.Fault("SecurityService.asmx", SecurityNs, "SignIn2", "<userName>" + ann + "</userName><userPassword>a1</userPassword>"));
			// CoreErrCodes.InvalidUserId (154): no such user.
			Assert.Equal("154", Fault("GetUserInfoByUserId", "<userId>999999</userId>"));
		}

		[Fact]
		public void Groups_and_membership()
		{
			string g1 = "g1_" + m_server.Suffix, g2 = "g2_" + m_server.Suffix;
			long g1Id = AddGroup(g1);
			long g2Id = AddGroup(g2);
			long carlId = AddUser("carl_" + m_server.Suffix, "c1");
			long danId = AddUser("dan_" + m_server.Suffix, "d1");

			Assert.Equal(g1, Attribute(Call("GetGroupById", "<groupId>" + g1Id + "</groupId>"), "GetGroupByIdResult", "Name"));
			Assert.Equal(g2Id.ToString(), Attribute(Call("GetGroupByName", "<groupName>" + g2 + "</groupName>"), "GetGroupByNameResult", "Id"));
			// The names are expected in the same order as the ids sent; 443 checks the same for
			// names to ids.
			Assert.Equal(new[] { g1, g2 }, Attributes(Call("GetGroupsByIds", "<groupIdArray>" + Longs(g1Id, g2Id) + "</groupIdArray>"), "Group", "Name").ToArray());
			Assert.Equal(new[] { g1Id.ToString(), g2Id.ToString() }, Attributes(Call("GetGroupsByNames", "<groupNameArray>" + Strings(g1, g2) + "</groupNameArray>"), "Group", "Id").ToArray());
			Assert.Subset(new System.Collections.Generic.HashSet<string>(Attributes(Call("GetAllGroups", ""), "Group", "Name")),
				new System.Collections.Generic.HashSet<string> { "Everyone", g1, g2 });

			// Members: users and a group in g1.
			Call("AddUsersToGroup", "<userIdArray>" + Longs(carlId, danId) + "</userIdArray><parentGroupId>" + g1Id + "</parentGroupId>");
			Call("AddGroupToGroup", "<groupId>" + g2Id + "</groupId><parentGroupId>" + g1Id + "</parentGroupId>");
			Assert.Equal(2, Attributes(Call("GetMemberUsersByGroupId", "<groupId>" + g1Id + "</groupId>"), "User", "Id").Count);
			Assert.Equal(new[] { g2 }, Attributes(Call("GetMemberGroupsByGroupId", "<groupId>" + g1Id + "</groupId>"), "Group", "Name").ToArray());
			// Text reads only the first long element, so this checks the first child id, not that
			// it is the only one.
			Assert.Equal(g2Id.ToString(), Text(Call("GetChildGroupIdsByGroupId", "<groupId>" + g1Id + "</groupId>"), "long"));
			Assert.Equal(g1Id.ToString(), Text(Call("GetParentGroupIdsByGroupId", "<groupId>" + g2Id + "</groupId>"), "long"));
			XmlDocument info = Call("GetGroupInfoByGroupId", "<groupId>" + g1Id + "</groupId>");
			Assert.Equal(2, Attributes(info, "Users", "Id").Count);
			Assert.Equal(new[] { g2 }, Attributes(info, "Groups", "Name").ToArray());
			// One Group element is expected for each of the two ids.
			Assert.Equal(2, Attributes(Call("GetGroupInfosByGroupIds", "<groupIdArray>" + Longs(g1Id, g2Id) + "</groupIdArray>"), "Group", "Id").Count);
			// CoreErrCodes.CircularReference (158): g1 into its own member g2.
			Assert.Equal("158", Fault("AddGroupToGroup", "<groupId>" + g1Id + "</groupId><parentGroupId>" + g2Id + "</parentGroupId>"));

			Call("DeleteUserFromGroup", "<userId>" + carlId + "</userId><parentGroupId>" + g1Id + "</parentGroupId>");
			Assert.Equal(new[] { danId.ToString() }, Attributes(Call("GetMemberUsersByGroupId", "<groupId>" + g1Id + "</groupId>"), "User", "Id").ToArray());
			Call("DeleteGroupFromGroup", "<groupId>" + g2Id + "</groupId><parentGroupId>" + g1Id + "</parentGroupId>");
			Assert.Empty(Attributes(Call("GetMemberGroupsByGroupId", "<groupId>" + g1Id + "</groupId>"), "Group", "Id"));
			// The array forms add g2 back and remove it again, leaving g1 with no member groups.
			Call("AddGroupsToGroup", "<groupIdArray>" + Longs(g2Id) + "</groupIdArray><parentGroupId>" + g1Id + "</parentGroupId>");
			Call("DeleteGroupsFromGroup", "<groupIdArray>" + Longs(g2Id) + "</groupIdArray><parentGroupId>" + g1Id + "</parentGroupId>");
			Call("AddUserToGroup", "<userId>" + carlId + "</userId><parentGroupId>" + g2Id + "</parentGroupId>");
			// carl already left g1 above, yet the call with both ids still succeeds, and it
			// removes dan.
			Call("DeleteUsersFromGroup", "<userIdArray>" + Longs(carlId, danId) + "</userIdArray><parentGroupId>" + g1Id + "</parentGroupId>");
			Assert.Empty(Attributes(Call("GetMemberUsersByGroupId", "<groupId>" + g1Id + "</groupId>"), "User", "Id"));
			// carl's membership in g2 is untouched by the removals from g1.
			Assert.Equal(new[] { carlId.ToString() }, Attributes(Call("GetMemberUsersByGroupId", "<groupId>" + g2Id + "</groupId>"), "User", "Id").ToArray());

			// Roles and vaults of a group; its info updated.
			Call("AddGroupRole", "<groupId>" + g2Id + "</groupId><roleId>1</roleId>");
			// carl has no role of his own, so these permissions can reach him only through g2's
			// role.
			Assert.True(Attributes(Call("GetPermissionsByUserId", "<userId>" + carlId + "</userId>"), "Permis", "Id").Count > 20);
			Call("DeleteGroupRole", "<groupId>" + g2Id + "</groupId><roleId>1</roleId>");
			Assert.Empty(Attributes(Call("GetPermissionsByUserId", "<userId>" + carlId + "</userId>"), "Permis", "Id"));
			// The vault takes the suffix in its name, and the vault service needs a header in its
			// own namespace.
			XmlDocument vault = m_server.Call("KnowledgeVaultService.asmx", VaultNs, "AddKnowledgeVault", "<vaultName>grp_" + m_server.Suffix + "</vaultName>",
				Header(VaultNs, m_server.SignIn("Administrator", "")));
			long vaultId = long.Parse(Attribute(vault, "AddKnowledgeVaultResult", "Id"));
			Call("AddGroupToVault", "<groupId>" + g2Id + "</groupId><vaultId>" + vaultId + "</vaultId>");
			// carl reaches the vault through g2.
			Assert.Contains("<UserId>" + carlId + "</UserId>", m_server.SignIn("carl_" + m_server.Suffix, "c1", "grp_" + m_server.Suffix));
			Call("DeleteGroupFromVault", "<groupId>" + g2Id + "</groupId><vaultId>" + vaultId + "</vaultId>");
			// SecurityErrCodes.UserNotVaultMember (302).
			Assert.Equal("302", m_server.Fault("SecurityService.asmx", SecurityNs, "SignIn", "<userName>carl_" + m_server.Suffix + "</userName><userPassword>c1</userPassword><knowledgeVault>grp_" + m_server.Suffix + "</knowledgeVault>"));
			// The update sends role 1 and only dan as member users, with empty vault and group
			// arrays. The answer returns the renamed group with dan as its only user, even though
			// dan was removed from g1 above.
			XmlDocument updated = Call("UpdateGroupInfo", "<groupId>" + g1Id + "</groupId><groupName>" + g1 + "x</groupName><emailDL>x@localhost</emailDL><isActive>false</isActive>" +
				"<roleIdArray>" + Longs(1) + "</roleIdArray><vaultIdArray/><userIdArray>" + Longs(danId) + "</userIdArray><groupIdArray/>");
			Assert.Equal(g1 + "x", Attribute(updated, "Group", "Name"));
			Assert.Equal("false", Attribute(updated, "Group", "IsActive"));
			Assert.Equal(new[] { danId.ToString() }, Attributes(updated, "Users", "Id").ToArray());
		}
	}
}
