/*
 * Gives the explorer one static gateway to the component service. Each wrapper method forwards to
 * ComponentServices, which reads the ComponentServices of a service object that ComponentService
 * builds lazily. That object is cached in a static field together with the security context it was
 * created with. It is rebuilt whenever the current vault connection reports a different context,
 * so callers need no setup call and always reach the service for the connection current at call
 * time. GetProperties is the only wrapper with its own logic: it returns an empty list for empty
 * id arrays without calling the service.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

using DevExpress.Utils;
using DevExpress.XtraTreeList;
using DevExpress.XtraTreeList.Nodes;

using Connectivity.BOM.BOMInterfaces;
using Connectivity.Explorer.Framework;
using Connectivity.Application.VaultBase;

using Connectivity.Proxies.Component;
using ComponentServiceProxy = Connectivity.Proxies.Component.ComponentServiceProxy;
using Connectivity.Proxies.Utils;
using Connectivity.Services.Component;

namespace Connectivity.Explorer.Component
{
	public static class Components
	{        
        #region Component Services Private Interface

        /// <summary>
        /// Cached service instance; it is null until ComponentService is first read and is replaced
        /// whenever the security context changes.
        /// </summary>
        private static Connectivity.Services.Component.Service m_componentService = null;
        /// <summary>
        /// Security context the cached service was built with; ComponentService compares it with
        /// the connection's current context on every read.
        /// </summary>
        private static SecurityContext m_securityContext = null;
        /// <summary>
        /// Attached as BeginCall to each newly built service; its body is empty, so it adds no
        /// behaviour to calls.
        /// </summary>
        static void BeginCall(object sender, EventArgs e)
        {
        }
        #endregion

        /// <summary>
        /// Every read goes through ComponentService, so the result belongs to the service for the
        /// current context; a reference kept across a context change would still point at the old
        /// service's object.
        /// </summary>
        public static Connectivity.Services.Component.Components ComponentServices
        {
            get
            {
                return ComponentService.ComponentServices;
            }
        }
        #region Component Services Private Interface
        internal static Connectivity.Services.Component.Service ComponentService
        {
            get
            {
                // Read on every access, so a new login or reconnection is picked up without any
                // explicit reset.
                SecurityContext sc = VaultExplorerAppBase.Instance.VaultManager.Connection.SecurityContext;
                // Rebuilds on first use or when the connection holds a different SecurityContext
                // object; the service built for the earlier context is dropped from the cache.
                if ((m_componentService == null) || (m_securityContext != sc))
                {
                    m_securityContext = sc;
                    Connectivity.Services.Component.Factory factory = new ComponentFactory();
                    m_componentService = new Connectivity.Services.Component.Service(factory, m_securityContext);
                    // The handler is set again on each rebuilt service, because a new service does
                    // not get the handler from the one it replaces.
                    m_componentService.BeginCall = new EventHandler(BeginCall);
                }

                return m_componentService;
            }
        }
        #endregion

        public static ArrayList GetAllPropertyDefinitions()
        {
            return ComponentServices.GetAllComponentPropertyDefinitions();
        }
        public static ArrayList GetAllPropertyDefinitionsExtended()
        {
            return ComponentServices.GetAllComponentPropertyDefinitionsExtended();
        }

        /// <summary>
        /// Returns a new empty list without calling the service when either array is empty, e.g.
        /// three component ids and zero property definition ids give no service call; a null array
        /// throws when its Length is read.
        /// </summary>
        public static ArrayList GetProperties(long[] componentIds, long[] propertyDefIds)
        {
            if ((componentIds.Length == 0)
                || (propertyDefIds.Length == 0))
            {
                return new ArrayList();
            }

            return ComponentServices.GetComponentProperties(componentIds, propertyDefIds);
        }

        public static ArrayList GetComponentBOMByFileVersionIds(long[] fileVersionIds)
        {
            return ComponentServices.GetComponentBOMByFileVersionIds(fileVersionIds);
        }

        public static ArrayList GetComponentListByFileVersionIds(long[] fileVersionIds)
        {
            return ComponentServices.GetComponentListByFileVersionIds(fileVersionIds);
        }

        public static ArrayList GetComponentBOMByComponenentIds(long[] componentIds, ComponentServiceProxy.CompBOMViewOptions options)
        {
            return ComponentServices.GetComponentBOMByComponentIds(componentIds, options);
        }

        
       
        public static void SetPropertyDefinitionDisplayName(long propertyDefinitionId, string displayName)
        {
            ComponentServices.SetPropertyDefinitionDisplayName(propertyDefinitionId, displayName);
        }

        public static ArrayList FindComponentsBySearchConditions(Connectivity.Services.Component.Component.SearchCondition[] searchConditions, bool requestLatestOnly)
        {
            return ComponentServices.FindComponentsBySearchConditions(searchConditions, requestLatestOnly);
        }

        public static ArrayList FindComponentsAndBOMBySearchConditionsAndFileIds(Connectivity.Services.Component.Component.SearchCondition[] searchConditions, bool requestLatestOnly, long[] fileIds, ComponentServiceProxy.CompBOMViewOptions options, out long[] componentSearchHits)
        {
            // componentSearchHits is filled by the service call and handed straight back to the
            // caller, next to the returned list.
            return ComponentServices.FindComponentsAndBOMBySearchConditionsAndFileIds(searchConditions, requestLatestOnly, fileIds, options, out componentSearchHits);
        }

        public static Connectivity.Services.Document.Folder GetExtractionTemplateFolder()
        {
            return ComponentServices.GetExtractionTemplateFolder();
        }

        public static void SetExtractionTemplateFolder(long folderId)
        {
            ComponentServices.SetExtractionTemplateFolder(folderId);
        }

        public static List<Connectivity.Services.Component.FilePath>[] GetAssociatedFilePathsByComponents( System.Collections.ArrayList components, Connectivity.Proxies.Component.ComponentServiceProxy.ComponentAssociationRelationEnum relation, bool recurse,bool includeHidden)
        {
            return ComponentServices.GetAssociatedFilePathsByComponents(components, relation, recurse, includeHidden);
        }
	}
}
