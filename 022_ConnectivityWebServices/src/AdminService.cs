/*
 * Exposes user, role, permission, license and group administration as SOAP web methods, each a
 * thin wrapper over one shared core AdminService object. ASP.NET fills the securityHeader field
 * from the incoming SOAP header before each method runs, but the methods themselves never read it.
 * Each method passes its arguments unchanged to the matching core call and wraps any core objects
 * it gets back in serializable web objects such as User, Role, Group and GroupInfo. The group and
 * member lookups build their arrays here and return null, not an empty array, when the core result
 * is null or empty. Any exception is rethrown as the SOAP exception that ExceptionEncoder builds
 * from it and the current HTTP context.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml.Serialization;

using Connectivity.Web.Services.Objects;
using Connectivity.Core.Services;
using Connectivity.Core.Security;
using Connectivity.Core.Exceptions;
using License = Connectivity.Web.Services.Objects.License;


namespace Connectivity.Web.Services
{
	using Core = Connectivity.Core;
	/// <summary>
	///		Summary description for AdminService.
	/// </summary>
	[WebService(Namespace="http://AutodeskDM/Services/AdminService/01/02/2007/")]
	public class AdminService : WebService
	{
		/// <summary>
		/// Static, so it is created once when the type is first used and shared by every request.
		/// ASP.NET makes a new AdminService object for each call, so any state kept by the core
		/// service is common to all callers and threads.
		/// </summary>
		protected static Connectivity.Core.Services.AdminService	adminService = new Connectivity.Core.Services.AdminService();
		
		protected const string m_ServiceName = "AdminService";
		protected const string m_ServiceSignatureChange = "01/02/2007";
		/// <summary>
		/// Holds the same string as the Namespace in the WebService attribute above; changing one
		/// without the other makes the two disagree.
		/// </summary>
		public const string	UriUID = "http://AutodeskDM/Services/AdminService/01/02/2007/"; 

		/// <summary>
		/// Public so the SoapHeader attributes can bind it by name; every web method here declares
		/// it with Direction In, so it is only read from requests and never sent back.
		/// </summary>
		public Connectivity.Core.Security.SecurityHeader	securityHeader;

		/// <summary>
		/// The designer hook it calls is empty, so construction does no work beyond the base class.
		/// </summary>
		public AdminService()
		{
			//CODEGEN: This call is required by the ASP.NET Web Services Designer
			InitializeComponent();
		}

		#region Component Designer generated code
		//Required by the Web Services Designer 
		private IContainer components = null;
		
		private void InitializeComponent()
		{

		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// components starts as null and nothing here assigns it, so in practice only
			// base.Dispose does any work.
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);		
		}

		#endregion
		#region User Function

		/// <summary>
		/// Every web method in this class carries the same pair of attributes, so the security
		/// header is bound before the body runs.
		/// </summary>
		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public User[] GetAllUsers()
		{
			try
			{
				// The conversion of the core list into web User objects happens in
				// Objects.User.ToArray, so what an empty result turns into is decided there, not
				// here.
				return Objects.User.ToArray(adminService.GetAllUsers());
			}
			catch(Exception e)
			{
				// The same catch appears in every method, so a caller always gets a SOAP fault
				// built by ExceptionEncoder, never a raw .NET exception.
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Role[] GetAllRoles()
		{
			try
			{
				return Role.ToArray(adminService.GetAllRoles());
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Role[] GetRolesByUserId(long userId)
		{
			try
			{
				// Passes the user id straight through; an id that matches no user is handled by
				// the core layer, whose exception would come back as a SOAP fault.
				return Role.ToArray(adminService.GetRolesByUserId(userId));
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Permis[] GetPermissionsByRoleId(long roleId)
		{
			try
			{
				return Permis.ToArray(adminService.GetPermissionsByRoleId(roleId));
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Permis[] GetPermissionsByUserId(long userId)
		{
			try
			{
				// Same shape as GetPermissionsByRoleId, but keyed by user rather than role; both
				// convert through Permis.ToArray.
				return Permis.ToArray(adminService.GetPermissionsByUserId(userId));
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void	AddUserRole(
			long	userId,
			long	roleId)
		{
			try
			{
				// Returns nothing, so success is known only from the absence of a SOAP fault.
				adminService.AddUserRole(userId, roleId);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void	DeleteUserRole(
			long	userId,
			long	roleId)
		{
			try
			{
				adminService.DeleteUserRole(userId, roleId);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public User	AddUser(
			string		userName,
			string		password,
			string		firstName,
			string		lastName,
			string		email,
			bool		isActive,
			long[]		roleIdArray,  
			long[]		vaultIdArray,
			long[]		licenseIdArray)
		{
			try
			{
				// The core layer creates the user, including its role, vault and license links
				// from the three id arrays, and returns the stored record.
				Core.Objects.User newUser = adminService.AddUser(userName, password, firstName, lastName, email, isActive, roleIdArray, vaultIdArray, licenseIdArray);
				// The stored record is wrapped so the reply carries the server's values, such as
				// the new id, not just what the caller sent.
				Objects.User webUser = new Objects.User(newUser);
				return webUser;
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void	UpdateUserInfo(
			long		userId,
			string		userName,
			string		firstName,
			string		lastName,
			string		email,
			bool		isActive,
			long[]		roleIdArray,  
			long[]		vaultIdArray,
			long[]		licenseIdArray)
		{
			try
			{
				// Unlike AddUser this takes no password; passwords change only through
				// UpdatePassword.
				adminService.UpdateUserInfo(userId, userName, firstName, lastName, email, isActive, roleIdArray, vaultIdArray, licenseIdArray);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void	UpdateUser(
			long		userId,
			string		firstName,
			string		lastName,
			string		email)
		{
			try
			{
				// A narrower update than UpdateUserInfo: only names and email are passed, so user
				// name, active flag and role, vault and license links are not sent to the core.
				adminService.UpdateUser(userId, firstName, lastName, email);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void	UpdatePassword(
			long		userId,
			string		password)
		{
			try
			{
				adminService.UpdatePassword(userId, password);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}


		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public License[] GetAllLicenses()
		{
			try
			{
				return License.ToArray(adminService.GetAllLicenses());
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public UserInfo	GetUserInfoByUserId(
			long	userId)
		{
			try
			{
				// Wraps the core user info in the web UserInfo type, which is what SOAP serializes
				// back.
				return new UserInfo(adminService.GetUserInfoByUserId(userId));
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Objects.User		GetUserByUserId(
			long	userId)
		{
			try
			{
				return new Objects.User(adminService.GetUserByUserId(userId));
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		#endregion

		#region Group Function
		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Group	AddGroup(
			string		groupName,
			bool		isActive,
			string		emailDL,
			long[]		roleIdArray,
			long[]		vaultIdArray )
		{
			try
			{
				// The new group record from the core is wrapped at once, so the reply reflects
				// what was stored.
				return new Group(adminService.AddGroup(groupName, isActive, emailDL, roleIdArray, vaultIdArray));
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Group	GetGroupById(
			long	groupId)
		{
			try
			{
				// GetGroupById and GetGroupByName call two overloads of the same core GetGroup,
				// one keyed by long id and one by name.
				return new Group(adminService.GetGroup(groupId));
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Group	GetGroupByName(
			string	groupName)
		{
			try
			{
				return new Group(adminService.GetGroup(groupName));
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public GroupInfo GetGroupInfoByGroupId(
			long	groupId)
		{
			try
			{
				return new GroupInfo(adminService.GetGroupInfo(groupId));
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public GroupInfo[] GetGroupInfosByGroupIds(
			long[]	groupIdArray)
		{
			try
			{
				// Each element of the returned ArrayList is cast to the core GroupInfo type; an
				// element of another type would throw InvalidCastException, which ends up as a
				// SOAP fault.
				ArrayList groupInfos = adminService.GetGroupInfos(groupIdArray);
				// Example: three infos from the core give an array of length three with each one
				// wrapped in order; zero infos or a null list give null, not an empty array.
				if(groupInfos != null && groupInfos.Count >0)
				{
					GroupInfo[] webGroupInfos = new GroupInfo[groupInfos.Count];
				
					for(int i=0; i<groupInfos.Count; i++)
					{
						webGroupInfos[i] = new GroupInfo((Connectivity.Core.Objects.GroupInfo)groupInfos[i]);
					}
					return webGroupInfos;
				}		
				return null;	
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Group[]	GetAllGroups()
		{
			try
			{
				// The core returns an untyped ArrayList, so each entry is cast to the core Group
				// before it is wrapped.
				ArrayList coreGroups = adminService.GetAllGroups();
				if(coreGroups != null && coreGroups.Count >0)
				{
					Group[] objects = new Group[coreGroups.Count];
				
					for(int i=0; i<coreGroups.Count; i++)
					{
						objects[i] = new Group((Core.Objects.Group)coreGroups[i]);
					}
					return objects;
				}		
				return null;	
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Group[]	GetGroupsByIds(long[] groupIdArray)
		{
			try
			{
				// GetGroupsByIds and GetGroupsByNames use two overloads of the core GetGroups, one
				// taking long ids and one taking names, and convert the results the same way.
				ArrayList coreGroups = adminService.GetGroups(groupIdArray);
				if(coreGroups != null && coreGroups.Count >0)
				{
					Group[] objects = new Group[coreGroups.Count];
				
					for(int i=0; i<coreGroups.Count; i++)
					{
						objects[i] = new Group((Core.Objects.Group)coreGroups[i]);
					}
					return objects;
				}		
				return null;	
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Group[]	GetGroupsByNames(string[] groupNameArray)
		{
			try
			{
				ArrayList coreGroups = adminService.GetGroups(groupNameArray);
				if(coreGroups != null && coreGroups.Count >0)
				{
					Group[] objects = new Group[coreGroups.Count];
				
					for(int i=0; i<coreGroups.Count; i++)
					{
						objects[i] = new Group((Core.Objects.Group)coreGroups[i]);
					}
					return objects;
				}		
				return null;	
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public GroupInfo UpdateGroupInfo(
			long	groupId,
			string	groupName,
			string	emailDL,
			bool	isActive,
			long[]	roleIdArray,
			long[]	vaultIdArray,
			long[]	userIdArray,
			long[]	groupIdArray)
		{
			try
			{
				// Besides name, email and flag, this passes the full role, vault, member-user and
				// member-group id arrays in one core call and returns the resulting GroupInfo.
				return new GroupInfo(adminService.UpdateGroup(groupId, groupName, emailDL, isActive, roleIdArray, vaultIdArray, userIdArray, groupIdArray));
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}


		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Group[]	GetMemberGroupsByGroupId(
			long	groupId)
		{
			try
			{
				// Lists the groups the core reports as children of this group, wrapped as web
				// Group objects, with null for none.
				ArrayList coreGroups = adminService.GetGroupChildGroups(groupId);
				if(coreGroups != null && coreGroups.Count >0)
				{
					Group[] objects = new Group[coreGroups.Count];
				
					for(int i=0; i<coreGroups.Count; i++)
					{
						objects[i] = new Group((Core.Objects.Group)coreGroups[i]);
					}
					return objects;
				}		
				return null;	
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public User[] GetMemberUsersByGroupId(
			long	groupId)
		{
			try
			{
				// Same conversion as the group lists, but each entry is cast to the core User and
				// wrapped as a web User.
				ArrayList coreUsers = adminService.GetGroupChildUsers(groupId);
				if(coreUsers != null && coreUsers.Count >0)
				{
					User[] objects = new User[coreUsers.Count];
				
					for(int i=0; i<coreUsers.Count; i++)
					{
						objects[i] = new User((Core.Objects.User)coreUsers[i]);
					}
					return objects;
				}		
				return null;	
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void	AddGroupRole(
			long	groupId,
			long	roleId)
		{
			try
			{
				adminService.AddGroupRole(groupId, roleId);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void	DeleteGroupRole(
			long	groupId,
			long	roleId)
		{
			try
			{
				adminService.DeleteGroupRole(groupId, roleId);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void	AddGroupToVault(
			long	groupId,
			long	vaultId)
		{
			try
			{
				// Links a group to a vault; DeleteGroupFromVault below removes the same link with
				// the same pair of ids.
				adminService.AddGroupToVault(groupId, vaultId);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void	DeleteGroupFromVault(
			long	groupId,
			long	vaultId)
		{
			try
			{
				adminService.DeleteGroupFromVault(groupId, vaultId);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void	AddUserToGroup(
			long	userId,
			long	parentGroupId)
		{
			try
			{
				adminService.AddUserToGroup(userId, parentGroupId);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void	AddUsersToGroup(
			long[]	userIdArray,
			long	parentGroupId)
		{
			try
			{
				// The whole id array goes to the core in one call rather than being looped over
				// here, so how a partly bad array is handled is up to the core.
				adminService.AddUsersToGroup(userIdArray, parentGroupId);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void	DeleteUserFromGroup(
			long	userId,
			long	parentGroupId)
		{
			try
			{
				adminService.DeleteUserFromGroup(userId, parentGroupId);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void	DeleteUsersFromGroup(
			long[]	userIdArray,
			long	parentGroupId)
		{
			try
			{
				adminService.DeleteUsersFromGroup(userIdArray, parentGroupId);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void 	AddGroupToGroup(
			long	groupId,
			long	parentGroupId)
		{
			try
			{
				// Nests groupId inside parentGroupId; the argument order is child first, parent
				// second, as in the user-to-group methods.
				adminService.AddGroupToGroup(groupId, parentGroupId);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void	AddGroupsToGroup(
			long[]	groupIdArray,
			long	parentGroupId)
		{
			try
			{
				adminService.AddGroupsToGroup(groupIdArray, parentGroupId);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void 	DeleteGroupFromGroup(
			long	groupId,
			long	parentGroupId)
		{
			try
			{
				adminService.DeleteGroupFromGroup(groupId, parentGroupId);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void	DeleteGroupsFromGroup(
			long[]	groupIdArray,
			long	parentGroupId)
		{
			try
			{
				adminService.DeleteGroupsFromGroup(groupIdArray, parentGroupId);
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public long[] GetChildGroupIdsByGroupId(
			long	groupId)
		{
			try
			{
				// Uses the core's effective child-group lookup, which is a different core call
				// from the one GetMemberGroupsByGroupId makes, and returns only ids.
				ArrayList effectiveChildGroupIds = adminService.GetGroupEffectiveChildGroupIds(groupId);
				// ToArray with typeof(long) copies the boxed ids into a typed long array that the
				// SOAP serializer can write.
				return (long[])effectiveChildGroupIds.ToArray(typeof(long));
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}


		[WebMethod]
		[SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public long[]	GetParentGroupIdsByGroupId(
			long	groupId)
		{
			try
			{
				ArrayList effectiveParentGroupIds = adminService.GetGroupEffectiveParentGroupIds(groupId);
				// Mirrors GetChildGroupIdsByGroupId, asking the core for effective parent group
				// ids instead and returning them as a long array.
				return (long[])effectiveParentGroupIds.ToArray(typeof(long));
			}
			catch(Exception e)
			{
				throw (new ExceptionEncoder(e)).ToSoapException(Context);
			}
		}

		#endregion


	}
}
