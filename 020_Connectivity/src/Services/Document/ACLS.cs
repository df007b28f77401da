/*
 * Wraps security-service ACL calls for one security context. Each method sends entity ids, and ACE
 * arrays taken from Acl objects, and turns the replies into Acl objects or restriction arrays.
 * UpdateACL writes the server's reply back into the caller's Acl, so later use of that Acl sees
 * the state the server returned.
 */
using Connectivity.Proxies.Security;
using ACL = Connectivity.Proxies.Security.SecurityServiceProxy.ACL;
using SecRestric = Connectivity.Proxies.Security.SecurityServiceProxy.SecRestric;
using Connectivity.Proxies.Utils;

namespace Connectivity.Services.Document
{
    public sealed class Acls : Server.Base
    {
        internal Acls(SecurityContext securityContext)
            : base(securityContext)
        {
        }

        public void UpdateACL(long entityId, Acl acl)
        {
            ACL serverState = SecurityServiceMethods.UpdateACL(SecurityContext, entityId, acl.ServerState.ACEArray);
            acl.UpdateAcl(serverState);
        }

        public SecRestric[] GetACLUpdateRestrictions(long entityId, Acl acl)
        {            
            return SecurityServiceMethods.GetACLUpdateRestrictions(SecurityContext, entityId, acl.ServerState.ACEArray);
        }

        public Acl[] GetACLsByEntityIds(long[] entityIds)
        {
            // Results are matched to entityIds by position, and a null entry stays null. For
            // example, ids {10, 20} with replies {state, null} give {Acl for 10, null}.
            ACL[] serverState = SecurityServiceMethods.GetACLsByEntityIds(SecurityContext, entityIds);
            Acl[] acl = new Acl[serverState.Length];
            for (int i = 0; i < serverState.Length; i++)
            {
                ACL state = serverState[i];
                if (state == null)
                {
                    acl[i] = null;
                }
                else
                {
                    Acl aclObject = new Acl(entityIds[i], state);
                    acl[i] = aclObject;
                }
            }
            return acl;


        }

        public FolderAccessPermisLookUp GetAllAccessPermissionsAndGroups()
        {	        
            return new FolderAccessPermisLookUp(SecurityServiceMethods.GetAllAccessPermissionsAndGroups(SecurityContext));
        }
    }
}
