/*
 * Wraps server security proxy records for permission definitions and groups, and builds a lookup
 * that maps between group names and permission lists. The lookup's constructor walks the server's
 * definition and group arrays once, in order, wrapping each entry. During that pass it records two
 * groups: the first with no permissions as the fallback, and the first whose read, write and
 * delete entries are all set as the default. Later calls either turn a permission list into a
 * group name by comparing Value flags position by position, or turn a name into that group's
 * permissions, using the fallback group when nothing matches.
 */
using System;
using System.Collections;
using System.Globalization;

namespace Connectivity.Services.Document
{
	#region Management Access Permission Class

	/// <summary>
	/// Read-only view over one server definition; each property reads the wrapped object on every
	/// access rather than keeping a copy of the value.
	/// </summary>
	public class AccessPermissionDef
	{
		private Connectivity.Proxies.Security.SecurityServiceProxy.AccessPermisDef m_serverState;

		internal AccessPermissionDef(Connectivity.Proxies.Security.SecurityServiceProxy.AccessPermisDef accessPermissionDef)
		{
			m_serverState = accessPermissionDef;
		}


		public long Id
		{
			get
			{
				return m_serverState.Id;
			}
		}

		public string Name
		{
			get
			{
				return m_serverState.Name;
			}
		}

		public string Descr
		{
			get
			{
				return m_serverState.Descr;
			}
		}

	}


	public class AccessPermissionGroup
	{
		private Connectivity.Proxies.Security.SecurityServiceProxy.AccessPermisGrp m_serverState;

		internal AccessPermissionGroup(Connectivity.Proxies.Security.SecurityServiceProxy.AccessPermisGrp accessPermissionGroup)
		{
			m_serverState = accessPermissionGroup;
		}

		public long Id
		{
			get
			{
				return m_serverState.Id;
			}
		}

		public string Name
		{
			get
			{
				return m_serverState.Name;
			}
		}

		public string Descr
		{
			get
			{
				return m_serverState.Descr;
			}
		}

		/// <summary>
		/// Builds a new list on every read, wrapping each server entry in a new AccessPermission in
		/// server order, which the positional match in GetAccessPermisGroupName depends on; a null
		/// server array gives an empty list.
		/// </summary>
		public ArrayList PermisArray
		{
			get
			{
				ArrayList ar = new ArrayList();

				if (m_serverState.PermisArray != null)
				{
					for (int i = 0; i < m_serverState.PermisArray.Length; i++)
					{
						ar.Add(new AccessPermission(m_serverState.PermisArray[i]));
					}
				}
				return ar;
			}
		}
	}


	public class FolderAccessPermisLookUp
	{
		/// <summary>
		/// Ids looked up in each group's permission list to find the default group.
		/// </summary>
		private const long READ_BIT_ID = 1;
		private const long WRITE_BIT_ID = 2;
		private const long DELETE_BIT_ID = 3;

		internal FolderAccessPermisLookUp(Connectivity.Proxies.Security.SecurityServiceProxy.AccessPermisAndGrp accessPermisAndGrps)
		{
			init(accessPermisAndGrps);
		}

		private void init(Connectivity.Proxies.Security.SecurityServiceProxy.AccessPermisAndGrp accessPermisAndGrps)
		{

            m_accessPermisDefs = new ArrayList();

			AccessPermissionDef adef;

			foreach (Connectivity.Proxies.Security.SecurityServiceProxy.AccessPermisDef defs in accessPermisAndGrps.DefArray)
			{
				adef = new AccessPermissionDef(defs);
				m_accessPermisDefs.Add(adef);
			}
			

      
			m_accessPermisGroups = new ArrayList();

			AccessPermissionGroup agrp;
            AccessPermission apermis_read = null,  apermis_write = null, apermis_delete = null;

			foreach (Connectivity.Proxies.Security.SecurityServiceProxy.AccessPermisGrp grps in accessPermisAndGrps.GrpArray)
			{
				agrp = new AccessPermissionGroup(grps);
				m_accessPermisGroups.Add(agrp);

				// Only the first group with an empty permission list becomes the fallback; later
				// empty groups are just added to the list.
				if (m_unknownAccessPermisGroup == null && agrp.PermisArray.Count == 0)
				{
					m_unknownAccessPermisGroup = agrp;
				}

                // The search stops once a default is found; the three slots are reset for each
                // group so flags from an earlier group cannot carry over.
                if (m_defaultAccessPermisGroup == null)
                {
                    apermis_read =  null; apermis_write =  null; apermis_delete =  null;

                    // If an id appears more than once in a group, the last entry with that id is
                    // the one kept.
                    foreach (AccessPermission permis in agrp.PermisArray)
                    {
                        if (permis.Id == READ_BIT_ID)
                        {
                            apermis_read = permis;
                        }
                        else if (permis.Id == WRITE_BIT_ID)
                        {
                            apermis_write = permis;
                        }
                        else if (permis.Id == DELETE_BIT_ID)
                        {
                            apermis_delete = permis;
                        }
                    }

                    // For example, a group with read and write true but delete false, or with no
                    // delete entry at all, is not chosen as default.
                    if (apermis_read != null && apermis_read.Value &&
                        apermis_write != null && apermis_write.Value &&
                        apermis_delete != null && apermis_delete.Value)
                    {
                        m_defaultAccessPermisGroup = agrp;
                    }
                }
			}
		}

       
		
		private ArrayList m_accessPermisDefs;

		public ArrayList AccessPermisGroups
		{
			get
			{
				return m_accessPermisGroups;
			}
		}
		
		private ArrayList m_accessPermisGroups;

		public ArrayList AccessPermisDefs
		{
			get
			{
				return m_accessPermisDefs;
			}
		}
		
		private AccessPermissionGroup m_unknownAccessPermisGroup;
        private AccessPermissionGroup m_defaultAccessPermisGroup;

		/// <summary>
		/// With the flag true, groups with empty permission lists are skipped, which includes the
		/// fallback group.
		/// </summary>
		public ArrayList GetAllAccessPermisGroupNames(bool bIncludeIfHasPermissions)
		{
			ArrayList aGroupNames = new ArrayList();

			foreach (AccessPermissionGroup group in m_accessPermisGroups)
			{
				if (bIncludeIfHasPermissions)
				{
					if (group.PermisArray.Count > 0)
					{
						aGroupNames.Add(group.Name);
					}
				}
				else
				{
					aGroupNames.Add(group.Name);
				}
			}
			
			return aGroupNames;
		}

		public string GetAccessPermisGroupName(ArrayList accessPermis, out bool bUnknown)
		{
			AccessPermission[] arPermis = (AccessPermission[])accessPermis.ToArray(typeof(AccessPermission));

			AccessPermissionGroup group = null;

			for (int i = 0; i < m_accessPermisGroups.Count; i++)
			{
				group = (AccessPermissionGroup)m_accessPermisGroups[i];

				AccessPermission[] arGroup = (AccessPermission[])group.PermisArray.ToArray(typeof(AccessPermission));

				// For example, group flags [true,false] match caller flags [true,false,true],
				// since extra caller entries are ignored, but not caller flags [true]; groups are
				// tried in list order and the first match wins.
				bool bResultOK = arGroup.Length > 0 && arGroup.Length <= arPermis.Length;

				// Comparison is by position and length of the group's list; the caller's list must
				// be in the same order and at least as long, or the group does not match. A group
				// with no permissions never matches here.
				for (int j = 0; bResultOK && j < arGroup.Length; j++)
				{
					if (arGroup[j].Value != arPermis[j].Value)
					{
						bResultOK = false;
						break;
					}
				}

				if (bResultOK)
				{
					bUnknown = false;
					return group.Name;
				}
			}

			// No group matched, so the fallback group's name is returned and flagged.
			bUnknown = true;
			return m_unknownAccessPermisGroup.Name;
		}


		public ArrayList GetAccessPermissions(string groupName, out bool bUnknown)
		{
			AccessPermissionGroup group = null;

			// Name match ignores case. If no name matches, the fallback group is selected, and
			// if there is none an empty list is returned.
			for (int i = 0; i < m_accessPermisGroups.Count; i++)
			{
				AccessPermissionGroup candidate = (AccessPermissionGroup)m_accessPermisGroups[i];
				if (String.Compare(candidate.Name, groupName, true, CultureInfo.InvariantCulture) == 0)
				{
					group = candidate;
					break;
				}
			}

			if (group == null)
			{
				group = m_unknownAccessPermisGroup;
			}

			// bUnknown is also true when the given name matches the fallback group itself.
			if (group == m_unknownAccessPermisGroup)
			{
				bUnknown = true;
			}
			else
			{
				bUnknown = false;
			}

            return group != null ? group.PermisArray : new ArrayList();
		}

        /// <summary>
        /// Each call returns a freshly built list, so changes to it do not affect the default
        /// group.
        /// </summary>
        public ArrayList GetDefaultPermissions()
        {
            return m_defaultAccessPermisGroup.PermisArray;
        }
	}

	#endregion

}
