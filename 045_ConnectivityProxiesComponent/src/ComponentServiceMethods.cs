/*
 * Each call builds a new ComponentService proxy for the context, points it at the context's host
 * and fills its security header from the context's user and ticket. It then runs the named web
 * method through SyncWebService, which finds the proxy method by name and by its count of non-out
 * parameters. When the server refuses the ticket with code 300 and a re-sign-in is registered, the
 * call is repeated once with the new ticket. Results come back as object and are cast here to the
 * web method's return type.
 */
using System;
using Connectivity.Proxies.Component.ComponentServiceProxy;
using Connectivity.Proxies.Utils;

namespace Connectivity.Proxies.Component
{
	/// <summary>
	/// Calls of the component service (ComponentService.asmx) under a SecurityContext.
	/// </summary>
	public class ComponentServiceMethods
	{
		/// <summary>
		/// The context must not be null, since its RemoteHost is read before anything else; an
		/// empty RemoteHost leaves the proxy's own URL. The header object is created before
		/// UpdateSecurityHeaderValue, which copies UserId and Ticket into it.
		/// </summary>
		static public ComponentService GetService(SecurityContext secCtxt)
		{
			ComponentService service = new ComponentService(secCtxt);
			service.Url = SecurityUtilities.AdjustWebMethodUrlHostName(service.Url, secCtxt.RemoteHost);
			service.Timeout = SecurityUtilities.GetWebMethodTimeout(service.Timeout);
			service.SecurityHeaderValue = new SecurityHeader();
			service.UpdateSecurityHeaderValue();
			return service;
		}

		/// <summary>
		/// A fresh wrapper per call, so no state is kept between calls except the context itself.
		/// </summary>
		static private SyncWebService GetSyncService(SecurityContext secCtxt)
		{
			return new SyncWebService(GetService(secCtxt));
		}

		static public CompBOM GetComponentBOMByFileIds(SecurityContext secCtxt, long[] fileVersionIds, CompBOMViewOptions options)
		{
			// The name must match a public method of the proxy taking exactly two non-out
			// arguments, or MissingMethodException is thrown.
			return (CompBOM)GetSyncService(secCtxt).CallMethod("GetComponentBOMByFileIds", fileVersionIds, options);
		}

		static public CompBOM GetComponentBOMByComponentIds(SecurityContext secCtxt, long[] componentIds, CompBOMViewOptions options)
		{
			return (CompBOM)GetSyncService(secCtxt).CallMethod("GetComponentBOMByComponentIds", componentIds, options);
		}

		static public PropInst[] GetComponentProperties(SecurityContext secCtxt, long[] componentIds, long[] propertyDefIds)
		{
			return (PropInst[])GetSyncService(secCtxt).CallMethod("GetComponentProperties", componentIds, propertyDefIds);
		}

		static public PropDef[] GetAllComponentPropertyDefinitions(SecurityContext secCtxt)
		{
			return (PropDef[])GetSyncService(secCtxt).CallMethod("GetAllComponentPropertyDefinitions");
		}

		static public PropDef[] GetAllComponentPropertyDefinitionsExtended(SecurityContext secCtxt)
		{
			return (PropDef[])GetSyncService(secCtxt).CallMethod("GetAllComponentPropertyDefinitionsExtended");
		}

		static public Folder GetExtractionTemplateFolder(SecurityContext secCtxt)
		{
			return (Folder)GetSyncService(secCtxt).CallMethod("GetExtractionTemplateFolder");
		}

		static public void SetExtractionTemplateFolder(SecurityContext secCtxt, long folderId)
		{
			// Whatever the web method returns is discarded.
			GetSyncService(secCtxt).CallMethod("SetExtractionTemplateFolder", folderId);
		}

		static public void SetPropertyDefinitionDisplayName(SecurityContext secCtxt, long propertyDefinitionId, string displayName)
		{
			GetSyncService(secCtxt).CallMethod("SetPropertyDefinitionDisplayName", propertyDefinitionId, displayName);
		}

		static public Comp[] FindComponentsBySearchConditions(SecurityContext secCtxt, SrchCond[] conditions, bool latestOnly)
		{
			return (Comp[])GetSyncService(secCtxt).CallMethod("FindComponentsBySearchConditions", conditions, latestOnly);
		}

		static public CompBOM FindComponentsAndBOMBySearchConditionsAndFileIds(SecurityContext secCtxt, SrchCond[] conditions, bool latestOnly,
			long[] fileIds, CompBOMViewOptions options, out long[] componentSearchHits)
		{
			// Preset to a one-slot array: SyncWebService replaces it with the out values in order
			// only when the method has out parameters; otherwise slot 0 stays null and
			// componentSearchHits comes back null.
			object outArgs = new object[1];
			CompBOM bom = (CompBOM)GetSyncService(secCtxt).CallMethod("FindComponentsAndBOMBySearchConditionsAndFileIds",
				new object[] { conditions, latestOnly, fileIds, options }, ref outArgs);
			componentSearchHits = (long[])((object[])outArgs)[0];
			return bom;
		}

		static public CompFilePathArray[] GetAssociatedFilePathsByComponentIds(SecurityContext secCtxt, long[] componentIds,
			ComponentAssociationRelationEnum relation, bool recurse, bool includeHidden)
		{
			return (CompFilePathArray[])GetSyncService(secCtxt).CallMethod("GetAssociatedFilePathsByComponentIds", componentIds, relation, recurse, includeHidden);
		}
	}
}
